' Builds an HTML e-mail body for an expense report from keys in the request's query string. On
' first load, Page_Load reads the user, company and envelope keys and an action code. It stops
' quietly when any key is zero or the company does not match the loaded user's. Otherwise it picks
' a message and an edit link by action and sets the theme. Then it calls GetData for the envelope
' header and GetList to bind the two grids. The Protected fields hold the values the page shows.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Common


Namespace ExpenseReport
    Public Class email_expensereport
        Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' Envelope key from the query string; zero means absent and ends Page_Load before any data
        ''' is read.
        ''' </summary>
        Protected mlExpenseEnvelopeKey As Long
        Protected mlUserKey As Long
        Protected msUserName As String
        Protected mlCompanyKey As Long
        Protected msEnvelopeNumber As String
        Protected mdteStartDate As String
        Protected mdteEndDate As String
        Protected miStatus As Integer
        Protected mlVoucherKey As Long
        Protected mdteDateCreated As String
        Protected mdteDateSubmitted As String
        Protected mdteDateApproved As String
        Protected msApprovalComments As String
        Protected miDownloaded As Integer
        Protected miSource As Short
        Protected msSourceName As String
        Protected mcTotal As Double
        Protected mbAllowEdit As Boolean
        Protected tblReceipts As System.Web.UI.HtmlControls.HtmlTable
        Protected msFirstName As String
        Protected msLastName As String
        ''' <summary>
        ''' Set only in GetData: 1 when any of WIPPost, Billed or Paid is 1, otherwise 0.
        ''' </summary>
        Protected miLocked As Short = 0
        Protected miWIPPost As Short = 0
        Protected miBilled As Short = 0
        Protected miPaid As Short = 0
        Protected msApproverName As String
        Private miLinkSource As Short
        Protected lVoucherKey As Long
        Protected msVoucherNumber As String
        Protected PageList As GALTEVIO.Framework.Controls.DataGrid
        Protected PageList2 As GALTEVIO.Framework.Controls.DataGrid
        Protected miAction As Short
        Protected msEditLink As String
        Protected msMessage As String

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            UsingCalendar = True

            ' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
            ' keys are read from that link alone, never from a plain query string or a post.
            If IsPostBack Then Exit Sub
            DualModeQS = False
            ' The 0 default on each key feeds the zero check below, so a blank or missing key is
            ' treated as absent.
            mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
            mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
            miAction = u.OverrideBlank(QS("Action"), 0)

            mlExpenseEnvelopeKey = u.OverrideBlank(QS("ExpenseEnvelopeKey"), 0)
            ' Any zero key exits with the grids unbound and the message and link empty.
            If mlUserKey = 0 Or mlCompanyKey = 0 Or mlExpenseEnvelopeKey = 0 Then
                Exit Sub
            End If

            ' The user must be loaded first, because the check below compares the link's company
            ' key with that user's company.
            s.Load("user", mlUserKey)

            ' A mismatch ends the page before any expense data is queried, so one company's link
            ' cannot show another company's report.
            If mlCompanyKey <> s.CompanyKey Then
                Exit Sub
            End If

            ' Action 1 points the approver to the mobile approval portal, while actions 2 to 4
            ' point the submitter to the report editor on default.aspx; any other code leaves
            ' msMessage and msEditLink empty.
            Select Case miAction
                Case 1
                    msMessage = "This expense report has been sent for your approval"
                    msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") + "mobile/content_portal.aspx", "ContentSource=../approval/approve_expensereport.aspx&ExpenseEnvelopeKey=" & Me.mlExpenseEnvelopeKey)
                Case 2
                    msMessage = "This expense report has been approved"
                    msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") + "default.aspx", "actionid=mainExpReportEdit&actionkey=" & Me.mlExpenseEnvelopeKey)
                Case 3
                    msMessage = "This expense report has been rejected"
                    msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") + "default.aspx", "actionid=mainExpReportEdit&actionkey=" & Me.mlExpenseEnvelopeKey)
                Case 4
                    msMessage = "This expense report has been approved and is ready to be paid"
                    msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") + "default.aspx", "actionid=mainExpReportEdit&actionkey=" & Me.mlExpenseEnvelopeKey)
            End Select


            ' The theme must be set before GetList, which copies mlTheme onto both grids.
            mlTheme = s.Theme
            msStyle = "../styles.aspx?CK=" & s.CompanyKey

            ' Get basic info needed to control page settings
            GetData()

            GetList()

        End Sub

        ''' <summary>
        ''' Reads one envelope row through sptExpenseEnvelopeGet and copies it into the page fields,
        ''' replacing the user and company keys taken from the query string with the stored ones. If
        ''' no row comes back, the data layer's error HTML goes to msErrors and the fields keep
        ''' their defaults.
        ''' </summary>
        Private Sub GetData()

            ' get list
            d.RemoveParameters()
            d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, Me.mlExpenseEnvelopeKey)
            row = d.ExecuteDataRow("sptExpenseEnvelopeGet")

            If d.Populated Then

                mlUserKey = u.OverrideNull(row("UserKey"), 0)
                msUserName = u.OverrideNull(row("UserName"))
                mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
                msEnvelopeNumber = u.OverrideNull(row("EnvelopeNumber"), "")
                mdteStartDate = u.OverrideNull(row("StartDate"), "")
                mdteEndDate = u.OverrideNull(row("EndDate"), "")
                miStatus = u.OverrideNull(row("Status"), 0)
                mlVoucherKey = u.OverrideNull(row("VoucherKey"), 0)
                mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
                msFirstName = u.OverrideNull(row("FirstName"), "")
                msLastName = u.OverrideNull(row("LastName"), "")
                msApproverName = u.OverrideNull(row("ApproverName"), "")
                mdteDateSubmitted = u.OverrideNull(row("DateSubmitted"), "")
                mdteDateApproved = u.OverrideNull(row("DateApproved"), "")
                msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
                miDownloaded = u.OverrideNull(row("Downloaded"), 0)
                mcTotal = u.OverrideNull(row("TotalCost"), 0.0, 2)
                miWIPPost = u.OverrideNull(row("WIPPost"), 0)
                miBilled = u.OverrideNull(row("Billed"), 0)
                miPaid = u.OverrideNull(row("Paid"), 0)
                msVoucherNumber = u.OverrideNull(row("InvoiceNumber"))

                ' For example, WIPPost 0, Billed 1 and Paid 0 give miLocked = 1; only all three at
                ' a value other than 1 give 0.
                If miWIPPost = 1 Or miBilled = 1 Or miPaid = 1 Then
                    miLocked = 1
                Else
                    miLocked = 0
                End If

            Else
                msErrors = d.ErrorsHTML
            End If

        End Sub

        ''' <summary>
        ''' Clearing parameters first drops the typed parameter left by GetData; the same envelope
        ''' key then drives both procedures, with line items bound to PageList and the per-type
        ''' summary bound to PageList2.
        ''' </summary>
        Private Sub GetList()

            ' get list
            d.RemoveParameters()
            d.AddParameter("@ExpenseEnvelopeKey", Me.mlExpenseEnvelopeKey)

            ' Each grid gets the session and theme before DataBind so it renders with the
            ' company's styling.
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.DataSource = d.ExecuteDataView("spvExpenseReportGet")
            PageList.DataBind()

            PageList2.s = s
            PageList2.Theme = mlTheme
            PageList2.DataSource = d.ExecuteDataView("spvExpenseReportTypeSummary")
            PageList2.DataBind()

        End Sub

        ''' <summary>
        ''' Maps status codes 1 to 4 to labels; for any other value no case assigns the result, so
        ''' the function returns Nothing, for example StatusName(5).
        ''' </summary>
        Protected Function StatusName(ByVal Status As Short) As String

            Select Case Status

                Case 1
                    StatusName = "Unsubmitted"
                Case 2
                    StatusName = "Submitted"
                Case 3
                    StatusName = "Rejected"
                Case 4
                    StatusName = "Approved"

            End Select

        End Function

    End Class

End Namespace
