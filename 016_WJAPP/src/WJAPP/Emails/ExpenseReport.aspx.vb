' Builds the body of an expense report email from query-string values. Page_Load reads the user,
' company and envelope keys plus an action code, and only writes a debug log entry if any key is
' zero. Otherwise it picks a status message for the action and builds an encrypted edit link. It
' then calls GetData for the envelope header and GetList for the line items and the per-type
' summary. The results are kept in protected fields and tables the page markup can read, and
' StatusName turns a status number into a label.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Data
Imports GALTEVIO.Framework.Tables

Namespace WJAPP.Emails
Public Class ExpenseReport
    Inherits Framework.MobilePage

    Protected mlExpenseEnvelopeKey As Long
    Protected mlUserKey As Long
    Protected msUserName As String
    Protected mlCompanyKey As Long
    Protected msEnvelopeNumber As String
    ''' <summary>
    ''' Dates from the envelope row are held as strings, with an empty string when the column is
    ''' null.
    ''' </summary>
    Protected mdteStartDate As String
    Protected mdteEndDate As String
    Protected miStatus As Integer
    Protected mlVoucherKey As Long
    Protected mdteDateCreated As String
    Protected mdteDateSubmitted As String
    Protected mdteDateApproved As String
    Protected msApprovalComments As String
    Protected miDownloaded As Integer
    Protected miSource As Int16
    Protected msSourceName As String
    Protected mcTotal As Double
    Protected mbAllowEdit As Boolean
    Protected msFirstName, msLastName As String
    ''' <summary>
    ''' Set to 1 by GetData when any of miWIPPost, miBilled or miPaid is 1; it stays 0 when no
    ''' envelope row is found.
    ''' </summary>
    Protected miLocked As Int16 = 0
    Protected miWIPPost As Int16 = 0
    Protected miBilled As Int16 = 0
    Protected miPaid As Int16 = 0
    Protected msApproverName As String
    Protected lVoucherKey As Long
    Protected msVoucherNumber As String

    Protected dtReport As DataTable
    Protected dtSummary As DataTable
    ''' <summary>
    ''' Running sums built by GetList over every line-item row; they start at 0 and are only added
    ''' to.
    ''' </summary>
    Protected mcTotalCost As Double = 0
    Protected mcTotalGross As Double = 0

    Protected miAction As Short
	Protected msEditLink As String
    Protected msMessage As String
    Protected msErrors As String

    Protected rRight As Rights

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 0 is passed as the fallback for each key, so a missing key is caught by the zero check
        ' below.
        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        miAction = CShort(u.OverrideBlank(QS("Action", False), 0, ""))
        mlExpenseEnvelopeKey = u.OverrideBlank(QS("ExpenseEnvelopeKey", False), 0, "")

        ' All three keys must be non-zero; if any is 0 nothing is loaded and the page fields keep
        ' their defaults.
        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlExpenseEnvelopeKey = 0 Then
            u.logDebug("[EXPENSE REPORT EMAIL] Missing UserKey , CompanyKey or ExpeneseEnvelopeKey")
        Else
            rRight = New GALTEVIO.Framework.Rights(mlUserKey, True)
            Dim sQS As String = String.Empty
            ' Action selects the message text, e.g. Action=3 gives the rejected message; any value
            ' outside 1 to 5, including the 0 fallback, leaves msMessage empty.
            Select Case miAction
                Case 1
                    msMessage = "This expense report has been sent for your approval"
                Case 2
                    msMessage = "This expense report has been approved"
                Case 3
                    msMessage = "This expense report has been rejected"
                Case 4
                    msMessage = "This expense report has been unapproved"
                Case 5
                    msMessage = "This expense report has been approved and is ready to be paid"
                    msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "default.aspx", "actionid=mainExpReportEdit&actionkey=" & mlExpenseEnvelopeKey, False)
            End Select
            ' The action id and envelope key reach the edit link only inside the encrypted QS
            ' value; the host part depends on the InstallLocation setting.
            sQS = u.Encrypt("aid=user.expenses.edit&k=" & mlExpenseEnvelopeKey, True, False, False)
            ' InstallLocation is compared in upper case, so "Development" or "development" also
            ' selects the localhost link.
            If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                msEditLink = "http://localhost/WJAPP?QS=" & sQS
            Else
                msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & sQS
            End If
            GetData()
            GetList()
        End If
    End Sub

    Private Sub GetData()
        d.RemoveParameters(False)
        d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, mlExpenseEnvelopeKey, 0, 0)
        r = d.ExecuteDataRow("sptExpenseEnvelopeGet")
        If d.Populated Then
            ' UserKey and CompanyKey from the row replace the query-string values read in
            ' Page_Load.
            mlUserKey = u.OverrideNull(r("UserKey"), 0)
            msUserName = u.OverrideNull(r("UserName"))
            mlCompanyKey = u.OverrideNull(r("CompanyKey"), 0)
            msEnvelopeNumber = u.OverrideNull(r("EnvelopeNumber"), "")
            mdteStartDate = u.OverrideNull(r("StartDate"), "")
            mdteEndDate = u.OverrideNull(r("EndDate"), "")
            miStatus = u.OverrideNull(r("Status"), 0)
            mlVoucherKey = u.OverrideNull(r("VoucherKey"), 0)
            mdteDateCreated = u.OverrideNull(r("DateCreated"), "")
            msFirstName = u.OverrideNull(r("FirstName"), "")
            msLastName = u.OverrideNull(r("LastName"), "")
            msApproverName = u.OverrideNull(r("ApproverName"), "")
            mdteDateSubmitted = u.OverrideNull(r("DateSubmitted"), "")
            mdteDateApproved = u.OverrideNull(r("DateApproved"), "")
            msApprovalComments = u.OverrideNull(r("ApprovalComments"), "")
            miDownloaded = u.OverrideNull(r("Downloaded"), 0)

            ' mcTotal takes the stored TotalCost, separate from the mcTotalCost sum that GetList
            ' builds from the line items.
            mcTotal = u.OverrideNull(r("TotalCost"), 0, 2)
            miWIPPost = u.OverrideNull(r("WIPPost"), 0)
            miBilled = u.OverrideNull(r("Billed"), 0)
            miPaid = u.OverrideNull(r("Paid"), 0)
            msVoucherNumber = u.OverrideNull(r("InvoiceNumber"))
            ' Example: WIPPost 0, Billed 1 and Paid 0 give miLocked 1; it stays 0 only when none
            ' of the three equals 1.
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
    ''' Fetches the line items and sums their costs, e.g. ActualCost rows of 10.00 and 5.50 give
    ''' mcTotalCost 15.50; BillableCost adds into mcTotalGross the same way.
    ''' </summary>
    Private Sub GetList()
        d.RemoveParameters(False)
        d.AddParameter("@ExpenseEnvelopeKey", mlExpenseEnvelopeKey, 0, 0)
        dtReport = d.ExecuteDataTable("spvExpenseReportGet")
        For Each r As DataRow In dtReport.Rows
            mcTotalCost = mcTotalCost + u.OverrideNull(r("ActualCost"), 0, 2)
            mcTotalGross = mcTotalGross + u.OverrideNull(r("BillableCost"), 0, 2)
        Next

        ' No parameters are removed or added before this call, so it runs with the same
        ' @ExpenseEnvelopeKey parameter set up for spvExpenseReportGet.
        dtSummary = d.ExecuteDataTable("spvExpenseReportTypeSummary")
    End Sub

    ''' <summary>
    ''' Maps status codes 1 to 4 to labels; any other value, such as 0 or 5, returns an empty
    ''' string.
    ''' </summary>
    Protected Function StatusName(ByVal Status As Int16) As String
        StatusName = String.Empty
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
