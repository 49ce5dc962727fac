' Builds a purchase order listing grouped by vendor and then by voucher, with localized captions
' and title. The constructor loads translated labels, and ReportStart applies the layout. Each
' voucher header resets the shared htPCurrencyID table, each detail line adds its currency to it,
' and the voucher footer reads it. This order must hold for the footer to see only the current
' voucher's currencies.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section
Namespace Reports.StandardReports
Public Class rptPOList
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The JSON maps control names to a string key and captions per language. Entries with
        ' empty braces carry no translation.
        loadLanguage("{'Field37':{'FR':'Montant ouvert','stringKey':34489,'text':'Open Amount','ES':'Importe abierto','DE':'Offener Betrag'},'Field36':{'FR':'Ligne','stringKey':34490,'text':'Line','ES':'Línea','DE':'Linie'},'Field43':{'FR':'Coût net','stringKey':34491,'text':'Net Cost','ES':'Coste neto','DE':'Nettokosten'},'Field42':{'FR':'UOM (UOM)','stringKey':34492,'text':'UOM','ES':'Uom','DE':'UOM'},'Field33':{},'Field32':{},'Field40':{'FR':'Quantité','stringKey':34493,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'Field53':{},'Field55':{},'TextBox1':{},'Field10':{},'S_36024':{'text':'Purchase Order Listing','DE':'Bestellliste','stringKey':36024,'ES':'Listado de pedidos de compra','FR':'Liste des ordres d’achat'},'Field52':{},'txtBillableCost':{},'txtDueDate':{},'txtSubject':{},'Field19':{},'Field26':{},'Project':{},'Field20':{},'Field22':{},'TaskID':{},'Field41':{'FR':'Coût unitaire','stringKey':34494,'text':'Unit Cost','ES':'Costo unitario','DE':'Stückkosten'},'txtVendorName':{},'Field48':{},'Field39':{'FR':'ID de tâche','stringKey':34495,'text':'Task ID','ES':'ID de tarea','DE':'Aufgaben-ID'},'Field38':{'FR':'Projet','stringKey':34496,'text':'Project','ES':'Proyecto','DE':'Projekt'},'Field44':{'FR':'Montant brut','stringKey':34497,'text':'Gross Amount','ES':'Importe bruto','DE':'Bruttobetrag'},'Field51':{}}")
    End Sub

    Private Sub rptPOList_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The title string pairs key 36024 with its English text, the same key as the S_36024
        ' entry loaded in the constructor.
        setLayout(Me, localize("|36024|Purchase Order Listing|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub VendorHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles VendorHeader.Format
        Try
            ' Vendor ID 1001 with a null name renders as "1001 - NO Name".
            Me.txtVendorName.Text = m.OverrideNull(Fields("VendorID").Value, "NO ID") & " - " & _
                m.OverrideNull(Fields("VendorName").Value, "NO Name")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub VoucherHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles VoucherHeader.Format
        ' The due date and its label are hidden or shown together.
        If IsDBNull(Fields("DueDate").Value) Then
            Me.txtDueDate.Visible = False
            Me.lblDueDate.Visible = False
        Else
            Me.txtDueDate.Visible = True
            Me.lblDueDate.Visible = True
        End If

        ' Clearing here starts a fresh currency set for each voucher.
        htPCurrencyID.Clear()

        ' Re-shown because the previous voucher's footer may have hidden it.
        Me.txtBillableCost.Visible = True
    End Sub

    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim strLinePCurrencyID As String = Me.Fields("LinePCurrencyID").Value.ToString.Trim()

        ' Trimmed keys make "USD " and "USD" count once.
        If Not (htPCurrencyID.ContainsKey(strLinePCurrencyID)) Then
            htPCurrencyID.Add(strLinePCurrencyID, strLinePCurrencyID)
        End If
    End Sub

    Private Sub VoucherFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles VoucherFooter.Format
        ' Lines in USD, USD and EUR give a count of 2. A voucher whose lines span several
        ' currencies therefore shows no billable cost.
        If htPCurrencyID.Count > 1 Then
            Me.txtBillableCost.Visible = False
        End If
    End Sub

End Class
End Namespace
