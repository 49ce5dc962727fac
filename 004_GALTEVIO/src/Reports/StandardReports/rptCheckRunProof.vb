' Lays out a check run proof report whose captions are localized when it is constructed. Each
' group header shows one vendor: the vendor ID and name, plus bank details on a second line when
' the group's PAIN field is 1. The text is rebuilt from the current field values every time the
' header is formatted.
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptCheckRunProof
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' Runs after InitializeComponent so the named controls already exist. Entries carrying
        ' text give an English caption, FR, ES and DE translations and a stringKey. Empty entries
        ' belong to data-bound fields.
        loadLanguage("{'lblOpenAmount':{'FR':'Montant ouvert','stringKey':33984,'text':'Open Amount','ES':'Importe abierto','DE':'Offener Betrag'},'Memo':{},'Field30':{'FR':'Vérifier le montant','stringKey':33972,'text':'Check Amount','ES':'Comprobar cantidad','DE':'Prüfbetrag'},'Field33':{'FR':'Adresse','stringKey':33973,'text':'Address','ES':'Dirección','DE':'Adresse'},'InvoiceDate':{},'TextBox10':{'FR':'Mémo','stringKey':33974,'text':'Memo','ES':'memorándum','DE':'Memo'},'Amount':{},'CheckDate':{},'txtConditions':{},'OpenAmount':{},'txtDatePrinted':{},'lblAmountPaid':{'FR':'Montant payé','stringKey':33976,'text':'Amount Paid','ES':'Importe pagado','DE':'Bezahlter Betrag'},'InvoiceDescription':{},'Vendor':{},'txtPageNumber':{'FR':'#','stringKey':33977,'text':'#','ES':'#','DE':'#'},'txtPageCount':{'FR':'M','stringKey':33978,'text':'m','ES':'M','DE':'M'},'AmountPaid':{},'Reference':{},'lblTotalAmount':{'FR':'Vérifier le montant total','stringKey':33979,'text':'Check Amount Total','ES':'Comprobar importe total','DE':'Prüfbetrag insgesamt'},'TotalAmount':{},'DiscountAmount':{},'Field29':{'FR':'Date de vérification','stringKey':33980,'text':'Check Date','ES':'Comprobar fecha','DE':'Prüfdatum'},'Field28':{'FR':'Fournisseur','stringKey':33981,'text':'Vendor','ES':'Proveedor','DE':'Anbieter'},'Address':{},'lblReference':{'FR':'Référence','stringKey':33982,'text':'Reference','ES':'Referencia','DE':'Verweis'},'lblDiscountAmount':{'FR':'Montant d’escompte','stringKey':33983,'text':'Discount Amount','ES':'Importe descuento','DE':'Rabattbetrag'},'OriginalAmount':{},'lblOriginalAmount':{'FR':'Montant original','stringKey':33975,'text':'Original Amount','ES':'Cantidad original','DE':'Ursprünglicher Betrag'},'lblInvoiceDate':{'FR':'Date de la facture','stringKey':33985,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'}}")

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

    End Sub

    ''' <summary>
    ''' Null fields are read as empty strings, or 0 for PAIN. The ID prefix is added only when the
    ''' ID is non-empty: ID "V100" with name "Acme" gives "V100 - Acme", and with no ID just "Acme".
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        Dim VendorString As String = ""

        If OverrideNull(Fields("VendorID").Value, "").Length > 0 Then
            VendorString = OverrideNull(Fields("VendorID").Value, "") & " - " & OverrideNull(Fields("VendorName").Value, "")
        Else
            VendorString = OverrideNull(Fields("VendorName").Value, "")
        End If

        ' With PAIN 1 and null IBAN and BIC, the appended line still reads "IBAN: , BIC: ".
        If OverrideNull(Fields("PAIN").Value, 0L) = 1 Then
            ' Avoids a leading blank line when both the vendor ID and name are empty.
            If VendorString.Length > 0 Then VendorString &= vbCrLf
            VendorString &= "IBAN: " & OverrideNull(Fields("IBAN").Value, "") & ", BIC: " & OverrideNull(Fields("BIC").Value, "")
        End If

        Vendor.Text = VendorString

    End Sub

End Class
End Namespace
