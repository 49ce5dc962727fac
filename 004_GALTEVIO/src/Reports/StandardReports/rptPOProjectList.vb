' Formats a purchase-order report grouped by project, and hides a project's billable-cost total or
' the grand total when the lines under it use more than one currency. Each detail line adds its
' currency to two tables, and the project and report footers then check how many entries each
' table holds. The per-project table depends on each project header running before that project's
' detail lines.
Namespace Reports.StandardReports
Partial Public Class rptPOProjectList
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Set of currencies seen in the current project, emptied at each project header.
    ''' </summary>
    Dim htPCurrencyID As New Hashtable
    ''' <summary>
    ''' Set of currencies seen across the whole report, never cleared.
    ''' </summary>
    Dim htPCurrencyID2 As New Hashtable

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'Field37':{'FR':'Montant ouvert','stringKey':34498,'text':'Open Amount','ES':'Importe abierto','DE':'Offener Betrag'},'Field40':{'FR':'Quantité','stringKey':34501,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'Field43':{'FR':'Coût net','stringKey':34499,'text':'Net Cost','ES':'Coste neto','DE':'Nettokosten'},'Field42':{'FR':'UOM (UOM)','stringKey':34500,'text':'UOM','ES':'Uom','DE':'UOM'},'Field33':{},'txtPONumber':{},'Field53':{},'Field55':{},'TextBox1':{},'TextBox2':{},'txtProjectBillableCost':{},'TextBox3':{},'Field36':{'FR':'Ligne','stringKey':34502,'text':'Line','ES':'Línea','DE':'Linie'},'Field52':{},'txtSubject':{},'txtTotalBillableCost':{},'Field56':{'FR':'Numéro PO','stringKey':34503,'text':'PO Number','ES':'Número de pedido','DE':'PO-Nummer'},'Field19':{},'txtProjectName':{},'txtVendor':{},'Field26':{},'Project':{},'Field20':{},'Field10':{},'Field41':{'FR':'Coût unitaire','stringKey':34504,'text':'Unit Cost','ES':'Costo unitario','DE':'Stückkosten'},'S_36025':{'text':'Purchase Orders By Project','DE':'Bestellungen nach Projekt','stringKey':36025,'ES':'Pedidos de compra por proyecto','FR':'Commandes d’achat par projet'},'Field39':{'FR':'ID de tâche','stringKey':34505,'text':'Task ID','ES':'ID de tarea','DE':'Aufgaben-ID'},'Field38':{'FR':'Fournisseur','stringKey':34506,'text':'Vendor','ES':'Proveedor','DE':'Anbieter'},'Field44':{'FR':'Montant brut','stringKey':34507,'text':'Gross Amount','ES':'Importe bruto','DE':'Bruttobetrag'},'Field51':{}}")
    End Sub

    Private Sub rptPOProjectList_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        Call setLayout(Me, localize("|36025|Purchase Orders By Project|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub ProjectHeader_Format(sender As Object, e As EventArgs) Handles ProjectHeader.Format

        Try
            ' If a field is missing or null, the error is swallowed and the label keeps its
            ' previous text.
            txtProjectName.Text = Me.Fields("ProjectNumber").Value.ToString.Trim & " - " & Me.Fields("ProjectName").Value.ToString.Trim
        Catch ex As Exception

        End Try

        ' The reset and re-show are needed because the previous project's footer may have hidden
        ' the total.
        htPCurrencyID.Clear()
        txtProjectBillableCost.Visible = True
    End Sub

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        txtVendor.Text = Me.Fields("VendorID").Value.ToString.Trim & " - " & Me.Fields("VendorName").Value.ToString.Trim
        txtPONumber.Text = Me.Fields("PurchaseOrderNumber").Value.ToString.Trim
        ' An empty currency value still counts as one distinct currency.
        Dim strPCurrencyID As String = Me.Fields("LinePCurrencyID").Value.ToString.Trim

        ' Key and value are the same, so the table acts as a set of distinct codes.
        If htPCurrencyID.ContainsKey(strPCurrencyID) = False Then
            htPCurrencyID.Add(strPCurrencyID, strPCurrencyID)
        End If

        If htPCurrencyID2.ContainsKey(strPCurrencyID) = False Then
            htPCurrencyID2.Add(strPCurrencyID, strPCurrencyID)
        End If

    End Sub

    Private Sub ProjectFooter_Format(sender As Object, e As EventArgs) Handles ProjectFooter.Format
        ' With USD and EUR lines the count is 2 and the project total is hidden, while a single
        ' currency leaves it shown.
        If htPCurrencyID.Count > 1 Then
            txtProjectBillableCost.Visible = False
        End If
    End Sub

    Private Sub ReportFooter_Format(sender As Object, e As EventArgs) Handles ReportFooter.Format
        ' Nothing makes the grand total visible again, so once hidden it stays hidden.
        If htPCurrencyID2.Count > 1 Then
            txtTotalBillableCost.Visible = False
        End If
    End Sub
End Class
End Namespace
