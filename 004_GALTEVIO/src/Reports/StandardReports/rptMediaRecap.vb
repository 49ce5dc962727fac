' Code-behind for the Media Recap section report. The constructor builds the designer controls and
' then passes loadLanguage a table of captions and translations. At report start, the inherited
' print date is copied into a header text box. The group footer Format handlers have empty bodies,
' so each footer renders only what the designer defined.
#Region "Namespace imports"
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
#End Region
Namespace Reports.StandardReports
''' <summary>
''' This is the code behind for the rptMediaRecap report. It
''' derives from ActiveReportBase (which is derived from GrapeCity.ActiveReports.SectionReport).
''' </summary>
Public Class rptMediaRecap
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' InitializeComponent runs first because it creates the controls whose names key the language
    ''' string.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are control names. Caption controls carry stringKey, English text and FR, ES and DE
        ' entries. Data-bound fields such as txtCompanyName or TotalCost1 have empty objects and
        ' no fixed text.
        Me.loadLanguage("{'Field52':{},'Field33':{},'lblTopLabel':{'FR':'Récapitulatif des médias','stringKey':34433,'text':'Media Recap','ES':'Resumen de medios','DE':'Medien-Zusammenfassung'},'txtCompanyName':{},'TextBox19':{'FR':'Numéro de commande','stringKey':34434,'text':'Order Number','ES':'Número de pedido','DE':'Bestellnummer'},'txtDetailName':{},'TextBox1':{'FR':'Montant net','stringKey':34435,'text':'Net Amount','ES':'Importe neto','DE':'Nettobetrag'},'MajorGroup':{},'txtConditions':{},'txtDatePrinted':{},'TotalCost3':{},'txtPageNumber':{'FR':'#','stringKey':34436,'text':'#','ES':'#','DE':'#'},'TextBox17':{},'TotalCost5':{},'TextBox22':{'FR':'Numéro de facture','stringKey':34437,'text':'Invoice Number','ES':'Número de factura','DE':'Rechnungsnummer'},'TextBox23':{'FR':'Montant brut','stringKey':34438,'text':'Gross Amount','ES':'Importe bruto','DE':'Bruttobetrag'},'txtPageCount':{'FR':'M','stringKey':34439,'text':'m','ES':'M','DE':'M'},'TotalCost1':{},'TotalCost2':{},'ClientName1':{},'Field19':{},'TotalCost4':{},'Field26':{},'Field20':{},'txtNameLabel':{'FR':'Client','stringKey':34440,'text':'Client','ES':'Cliente','DE':'Kunde'},'InvoiceTotalAmount8':{},'Field38':{'FR':'Nom','stringKey':34441,'text':'Name','ES':'Nombre','DE':'Namen'},'TextBox2':{},'Field62':{'FR':'Dates','stringKey':34442,'text':'Dates','ES':'Fechas','DE':'Termine'}}")

    End Sub


#Region " Report Events "
    Private Sub rptMediaRecap_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The value is copied once when the report starts, not each time a section formats.
        txtDatePrinted.Text = Me.datePrinted
		
		
    End Sub


#End Region
#Region " Page Header Events "


#End Region

#Region " Group Header Events "
#End Region

#Region " Group Footer Events "
    ''' <summary>
    ''' The Handles clause binds this handler to GroupFooterOrderMonth, whatever the method name
    ''' suggests.
    ''' </summary>
    Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooterOrderMonth.Format
    End Sub

    ''' <summary>
    ''' It is bound to GroupFooter1 through Handles and runs on each format of that footer.
    ''' </summary>
    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
    End Sub
#End Region

#Region " Page Footer Events "
#End Region

End Class
End Namespace
