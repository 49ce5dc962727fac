' Lists the signed-in client user's invoices, open or paid, and on a Print postback renders one
' invoice as a report. On a Print postback it reads the invoice's layout key and then picks a
' designer layout report or the standard billing invoice report. The sort expression and the
' open/paid choice travel through the posted _sort and Open form fields, so each postback rebuilds
' the list as the user left it. The visibility filter always admits invoices where the user is
' primary contact, and each granted right widens it. OpenList renders the open/paid dropdown from
' the same miOpen value the query uses.
Namespace Client

Public Class invoice_list
    Inherits GALTEVIO.Framework.ReportPage

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Sort expression for the grid; it is replaced from the posted _sort field and written back
    ''' with AddField so it survives the next post.
    ''' </summary>
    Protected msSort As String = "InvoiceNumber"
    ''' <summary>
    ''' 1 lists open invoices and any other value lists paid ones; it drives both the query and
    ''' OpenList.
    ''' </summary>
    Protected miOpen As Short = 1
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid
    Protected mlInvoiceKey As Long
    ''' <summary>
    ''' Stays 0 unless the Print branch finds a layout on the invoice, and 0 routes printing to the
    ''' standard report.
    ''' </summary>
    Protected mlLayoutKey As Long = 0
    Protected miUserRights As Integer
    Protected mlClientKey As Long
    Protected mlParentCompanyKey As Long


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here

        Dim sSQL As String
        Dim sWhere As String

        ClientVendorAllowed = True
        InitPage("client_invoices")

        If IsPostBack = True Then

            GetButton("Save")

            If msCommandButton = "Print" Then
                mlInvoiceKey = u.OverrideBlank(Request.Form("InvoiceKey"), 0L)
                sSQL = " Select ISNULL(LayoutKey, 0) as LayoutKey" _
                      & " from tInvoice (nolock)" _
                      & " where InvoiceKey = " & mlInvoiceKey
                d.RemoveParameters()
                Row = d.ExecuteDataRow(CommandType.Text, sSQL)
                If d.Populated = True Then
                    mlLayoutKey = u.OverrideNull(Row("LayoutKey"), 0L)
                End If

                ' The designer report needs both the NewLayoutDesign lab and a layout; a NULL
                ' LayoutKey comes back as 0 through ISNULL and falls to the standard report. The
                ' two reports take differently named parameters.
                If hasLab("NewLayoutDesign") And mlLayoutKey > 0 Then
                    AddParam("invoiceKey", mlInvoiceKey)
                    RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Invoice, True)
                Else
                    AddParam("InvoiceKeys", u.OverrideBlank(Request.Form("InvoiceKey"), 0L))
                    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice, True)
                End If


            End If

            ' These reads run on every postback, including after Print, so the list below is
            ' rebuilt with the user's choices.
            msSort = u.OverrideBlank(Request.Form("_sort"))
            miOpen = CType(u.OverrideBlank(Request.Form("Open"), 1L), Short)
        End If


        mlClientKey = s.Session("ClientVendorKey")
        Row = f.GetCompanyRow(mlClientKey)
        ' The parent company key is used only by the parent-company right below.
        mlParentCompanyKey = u.OverrideNull(Row("ParentCompanyKey"), 0L)
        sWhere = ""


        ' Base filter: status 4 invoices of the session's company. The visibility tests that
        ' follow form one parenthesised OR group, closed before Order By.
        sSQL = "Select InvoiceKey, InvoiceNumber, InvoiceDate, DueDate, BilledAmount, OpenAmount" _
             & " From vInvoice" _
             & " where InvoiceStatus = 4 " _
             & "AND CompanyKey = " & s.CompanyKey

        ' Any nonzero OpenAmount counts as open, negative balances included; paid means exactly
        ' zero.
        If miOpen = 1 Then
            sSQL += " AND OpenAmount <> 0 "
        Else
            sSQL += " AND OpenAmount = 0 "
        End If


        ' With only client_viewinvoicecompany granted, the group reads (PrimaryContactKey = user
        ' OR ClientKey = client).
        sSQL += "AND ((PrimaryContactKey = " & s.UserKey & ")"

        If s.Right("client_viewinvoicecompany") Then
            sSQL += " OR (ClientKey = " & mlClientKey & ")"
        End If

        If s.Right("client_viewinvoiceparentcompany") Then
            sSQL += " OR (ClientKey = " & mlParentCompanyKey & ")"
        End If

        If s.Right("client_viewinvoicechildcompany") Then
            ' Child companies are those whose ParentCompanyKey equals the client's key.
            sSQL += " OR (ClientKey in (Select CompanyKey from tCompany where ParentCompanyKey = " & mlClientKey & "))"
        End If

        If s.Right("client_invoicesassigned") Then
            sSQL += " OR (ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey = " & s.UserKey & "))"
        End If

        ' The query orders by due date, while the grid is given msSort separately.
        sSQL += ") Order By DueDate"

        PageList.DataSource = d.ExecuteDataView(CommandType.Text, sSQL)
        PageList.Sort = msSort
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataBind()


        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = Framework.Controls.CCSection.Client
            .AddCrumb("Invoices")
        End With

        AddField("_sort", msSort)

    End Sub


    ''' <summary>
    ''' Returns both options with the one whose value matches miOpen marked selected.
    ''' </summary>
    Protected Function OpenList() As String
        Return u.DDSetSelected("<option value='1'>Open Invoices</option>" _
                                & "<option value='0'>Paid Invoices</option>", miOpen)

    End Function

End Class
End Namespace
