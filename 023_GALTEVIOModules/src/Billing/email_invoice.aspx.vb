' Builds the data for an invoice notification e-mail page from keys read on first load (user,
' company, action, invoice). Page_Load rejects a request unless all three keys are non-zero and
' the loaded user's company matches the company key. It then picks the message text and edit link
' by action and calls GetData. GetData fills the Protected fields that the page markup displays,
' and StatusName turns the loaded status into text. GetData relies on mlCompanyKey being set by
' Page_Load first, because it uses that key to filter the invoice row.
Namespace Billing
Public Class email_invoice
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Comes from the link at first, then GetData replaces it with the key from the loaded row.
    ''' </summary>
    Protected mlInvoiceKey As Long
    ' Company Info
    Protected mlCompanyKey As Long
    Protected msInvoiceNumber As String
    Protected mlProjectKey As Long
    ' Client Info
    Protected mlClientKey As Long
    ' Invoice Dates
    Protected mdteInvoiceDate As String
    Protected mdtePODate As String
    Protected mdteDueDate As String
    Protected msContactName As String

    ''' <summary>
    ''' Holds the text "Yes" or "No", not a flag.
    ''' </summary>
    Protected msAdvanceBill As String

    '/* Approval Information */
    Protected mdteApprovedDate As String
    Protected mlApprovedByKey As Long
    Protected msApprovalComments As String

    Protected miStatus As Integer

    Protected mdteDateUpdated As String
    Protected mlLastUpdateBy As Long

    Protected msClientID As String
    Protected msClientName As String
    Protected msProjectNumber As String
    Protected msApprovedByName As String
    Protected mcNetAmount As Double

    Protected mlUserKey As Long

    'AwaitingApproval=1,Approved=2,Rejected=3
    Protected miAction As Integer

    '/* Page Labels */
    Protected msMessage As String
    Protected msEditLink As String

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
        ' keys are read from that link alone, never from a plain query string or a post.
        If IsPostBack Then Exit Sub
        ' Set before the four QS reads so that all of them are taken the same way.
        DualModeQS = False
        ' A blank value becomes 0, so a missing key fails the check below and the page renders
        ' with its fields unset.
        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        miAction = u.OverrideBlank(QS("Action", False), 0, "")
        mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey", False), 0, "")

        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlInvoiceKey = 0 Then
            Exit Sub
        End If

        ' Loads the session for the user named in the link, so the company check compares the link
        ' against that user's own company.
        Call s.Load("user", mlUserKey, False)
        If mlCompanyKey <> s.CompanyKey Then
            Exit Sub
        End If

        ' The theme and the stylesheet come from that user's session, and the style URL carries
        ' the company key, e.g. key 12 gives "../styles.aspx?CK=12".
        mlTheme = s.Theme
        msStyle = "../styles.aspx?CK=" & mlCompanyKey

        '#################################################################################
        '##################### Populate edit links based on action #######################
        '#################################################################################

        Select Case miAction
            ' Only the approval request (action 1) gets a link, which opens the invoice editor on
            ' the public site. An action other than 1, 2 or 3 leaves both the message and the link
            ' as Nothing.
            Case 1
                msMessage = "A Client Invoice has been sent to you for your approval."
                msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "default.aspx", "actionid=billClientInvoiceEdit&actionkey=" & mlInvoiceKey, False)
            Case 2
                msMessage = "This Client Invoice has been approved"
                msEditLink = ""
            Case 3
                msMessage = "This Client Invoice has been rejected"
                msEditLink = ""
        End Select
        ' Runs for every action once the key and company checks have passed.
        Call GetData()

    End Sub

    ''' <summary>
    ''' Reads one invoice row and copies it into the fields only when the row exists and belongs to
    ''' mlCompanyKey. An invoice of another company leaves every field at its default.
    ''' </summary>
    Private Sub GetData()
        '/* Select the particular client invoice from the database  and display the infromation*/
        With d
            .RemoveParameters(False)
            .AddParameter("@InvoiceKey", SqlDbType.Int, 16, mlInvoiceKey, 0, 0)
            row = .ExecuteDataRow("sptInvoiceGet")

            If d.Populated AndAlso u.OverrideNull(row("CompanyKey"), 0) = mlCompanyKey Then
                mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
                mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
                msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")
                msProjectNumber = u.OverrideNull(row("ProjectNumber"))
                msClientID = u.OverrideNull(row("ClientID"))
                msClientName = u.OverrideNull(row("ClientName"))
                mlClientKey = u.OverrideNull(row("ClientKey"), 0)
                mdteInvoiceDate = u.OverrideNull(row("InvoiceDate"), "")
                mdtePODate = u.OverrideNull(row("PostingDate"), "")
                mdteDueDate = u.OverrideNull(row("DueDate"), "")
                msContactName = u.OverrideNull(row("ContactName"), "")
                mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
                mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
                msApprovedByName = u.OverrideNull(row("ApprovedByName"))
                msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
                miStatus = u.OverrideNull(row("InvoiceStatus"), 0)
                mcNetAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0.0, 2)

                ' A null or 0 AdvanceBill shows "No", and any other value shows "Yes".
                If u.OverrideNull(row("AdvanceBill"), 0) = 0 Then
                    msAdvanceBill = "No"
                Else
                    msAdvanceBill = "Yes"
                End If
            End If
        End With
    End Sub

    '/* Function to determiner the status of the Client Invoice and return the status type.*/
    Public Function StatusName() As String
        Dim lsReturn As String

        ' These numbers are the stored invoice status and differ from the action codes. Here 2 is
        ' sent for approval and 4 is approved, while action 2 means approved. Any other value
        ' returns Nothing.
        Select Case miStatus
            Case 1
                lsReturn = "Not Sent For Approval"
            Case 2
                lsReturn = "Sent for Approval"
            Case 3
                lsReturn = "Rejected"
            Case 4
                lsReturn = "Approved"
        End Select

        Return lsReturn

    End Function

End Class
End Namespace
