' Shows one expense report for approval and lets its approver approve or reject it. On the first
' request the envelope key from the query string drives GetData, which fills the header fields. On
' a postback ReadForm restores the posted values, ProcessApprovalAction hands them to the expense
' report module, and GetData runs again so the page shows the saved state. Hidden fields added at
' the end of Page_Load carry the mobile flag, owner key and envelope number into the next
' postback. GetList binds the two grids on every request.
Imports GALTEVIO.Framework

Namespace Approval
    Public Class approve_expensereport
        Inherits GALTEVIO.Framework.Page


        Protected mlExpenseEnvelopeKey As Long
        Protected msEnvelopeNumber As String
        Protected mdteStartDate As String
        Protected mdteEndDate As String
        Protected miStatus As Integer
        Protected mlVoucherKey As Long
        Protected msApprovalComments As String
        Protected mcTotal As Double
        Protected msFirstName As String
        Protected msLastName As String
        Protected msPaid As String
        Protected mlApproverKey As Long
        Protected msApproverName As String
        Protected mlExpenseUserKey As Long
        Protected miMode As Short
        Protected msSourceName As String
        Protected mbMobile As Boolean
        Protected PageList As GALTEVIO.Framework.Controls.DataGrid
        Protected PageList2 As GALTEVIO.Framework.Controls.DataGrid

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            InitPage()

            ' Get the parent keys
            mlExpenseEnvelopeKey = OverrideBlank(QS("ExpenseEnvelopeKey"), 0)

            ' Check Security
            f.platinumRedirect(s.CompanyKey, Response, Framework.Functions.redirectEntity.Expense, mlExpenseEnvelopeKey)

            If Not IsPostBack Then
                ' The plain query string value is tried first, then QS, then 0; any nonzero result
                ' turns on the mobile layout.
                mbMobile = OverrideBlank(Request.QueryString("mobile"), OverrideBlank(QS("mobile"), 0)) <> 0

                ' With no key, GetData is skipped, so the report fields keep their defaults and
                ' only the close script and status message take effect.
                If mlExpenseEnvelopeKey = 0 Then
                    ' Expense Report Envelope Key is a must.
                    msStatus = "No Data Returned"
                    CloseForm()
                Else
                    GetData() ' basic form
                    mbAddMode = False
                End If
            Else
                ' ReadForm has to run before the action so that the posted comments, envelope
                ' number and owner key reach ProcessApprovalAction.
                ReadForm()

                Select Case msCommandButton
                    Case "Approve"
                        ' On failure the errors have already been appended, so the window stays
                        ' open. On success the close script is queued, but the rest of the page is
                        ' still built.
                        If ProcessApprovalAction("Approve") Then
                            msStatus = "(Approved)"
                            CloseForm()
                        End If
                    Case "Reject"
                        If ProcessApprovalAction("Reject") Then
                            msStatus = "(Rejected)"
                            CloseForm()
                        End If
                End Select

                ' Reloading after the action picks up the new status, and it also replaces
                ' msApprovalComments with the stored value.
                GetData() ' basic form

                ctlFormButtons.StatusMsg = msStatus
            End If

            With ctlFormTabs
                ' The Approve and Reject actions are offered only when the signed-in user is the
                ' approver loaded by GetData. With a zero key the approver key stays 0, so no
                ' actions are added.
                If mlApproverKey = s.UserKey Then
                    .AddAction("Approve", "Submit('Approve');", "#")
                    .AddAction("Reject", "Submit('Reject');", "#")
                End If
            End With

            With ctlFormTabs
                ' In mobile mode the tabs are hidden, and Approve and Reject become form buttons.
                ' These are added whether or not the approver check passed.
                If mbMobile Then
                    .Visible = False
                    ctlFormButtons.AddButton("Approve")
                    ctlFormButtons.AddButton("Reject")
                Else
                    .Theme = mlTheme
                    If s.ClientVendorLogin Then .CCSection = GALTEVIO.Framework.Controls.CCSection.Client Else .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff

                    .AddCrumb("Approve Expense Report", "")
                End If
            End With


            ' ReadForm reads mobile, ExpenseUserKey and EnvelopeNumber back from these hidden
            ' fields on the next postback.
            AddField("ExpenseEnvelopeKey", mlExpenseEnvelopeKey)
            AddField("mobile", mbMobile)

            AddField("ExpenseUserKey", mlExpenseUserKey)
            AddField("EnvelopeNumber", msEnvelopeNumber)

            GetList()

        End Sub

        Private Sub CloseForm()

            ' Close the window.
            AddScript("WindowClose", "window.close();")
        End Sub

        Private Sub ReadForm()

            GetButton("Save", "CommandButton")

            msApprovalComments = OverrideBlank(Request.Form("ApprovalComments"), "")

            msEnvelopeNumber = OverrideBlank(Request.Form("EnvelopeNumber"), "")

            mbMobile = OverrideBlank(Request.Form("mobile"), "")

            ' This is the key of the report's owner, which ProcessApprovalAction sends as UserKey.
            mlExpenseUserKey = OverrideBlank(Request.Form("ExpenseUserKey"), 0L, "")
        End Sub

        Private Function ValidateForm() As Boolean

            ' The form counts as valid only while u reports no errors.
            If u.ErrorCount > 0 Then Return False

            Return True
        End Function

        Private Sub GetData()

            d.RemoveParameters(False)
            ' spvExpenseReportGet takes a single parameter; the first returned row supplies all
            ' the header fields.
            d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, mlExpenseEnvelopeKey, 0S, 0S)
            row = d.ExecuteDataRow("spvExpenseReportGet")

            ' When no row is returned, the data errors are stored as HTML and the fields keep
            ' their earlier values.
            If d.Populated Then

                mlExpenseEnvelopeKey = OverrideNull(row.Item("ExpenseEnvelopeKey"), 0L)
                msEnvelopeNumber = OverrideNull(row.Item("EnvelopeNumber"), "")
                mdteStartDate = OverrideNull(row.Item("StartDate"), "")
                mdteEndDate = OverrideNull(row.Item("EndDate"), "")
                msFirstName = OverrideNull(row.Item("FirstName"), "")
                msLastName = OverrideNull(row.Item("LastName"), "")
                msApprovalComments = OverrideNull(row.Item("ApprovalComments"), "")
                mlVoucherKey = OverrideNull(row.Item("VoucherKey"), 0L)
                miStatus = OverrideNull(row.Item("Status"), 0L)
                ' Paid shows "Yes" only when the value is exactly 1. A null becomes 0, and 0 or
                ' any other value shows "No".
                Dim niPaid As Short = OverrideNull(row.Item("Paid"), 0L)
                mlApproverKey = OverrideNull(row.Item("ApprUserKey"), 0L)
                ' The approver's first and last names are joined with a single space.
                msApproverName = OverrideNull(row.Item("ApprFirstName")) & " " & OverrideNull(row.Item("ApprLastName"))


                mlExpenseUserKey = OverrideNull(row.Item("UserKey"), 0L)

                If niPaid = 1 Then
                    msPaid = "Yes"
                Else : msPaid = "No"
                End If
            Else
                msErrors = d.ErrorsHTML()
            End If

        End Sub

        Private Sub GetList()

            d.RemoveParameters(False)
            ' The parameter set is used for both calls. The first grid lists the rows from the
            ' same procedure as GetData, and the second grid gets the per-type summary.
            d.AddParameter("@ExpenseEnvelopeKey", mlExpenseEnvelopeKey, 0S, 0S)

            PageList.Theme = mlTheme
            PageList.s = s
            PageList.DataSource = d.ExecuteDataView("spvExpenseReportGet")
            PageList.DataBind()

            PageList2.Theme = mlTheme
            PageList2.s = s
            PageList2.DataSource = d.ExecuteDataView("spvExpenseReportTypeSummary")
            PageList2.DataBind()

        End Sub

        ''' <summary>
        ''' Sends the report's key, number, comments and owner key to the module's approve, reject
        ''' or unapprove call. It returns False and appends every error message when the response
        ''' has an "errors" entry, and True otherwise.
        ''' </summary>
        Private Function ProcessApprovalAction(ByVal Action As String) As Boolean

            Dim oExpenseReport As New GALTEVIO.Modules.ExpenseReport.ExpenseReport
            Dim oRequest As New RemoteObjectRequest(s.CompanyKey, s.UserKey)
            Dim oResponse As New com.TheSilentGroup.Fluorine.ASObject()

            oRequest.addParam("ExpenseEnvelopeKey", mlExpenseEnvelopeKey)
            oRequest.addParam("EnvelopeNumber", msEnvelopeNumber)
            oRequest.addParam("ApprovalComments", msApprovalComments)
            oRequest.addParam("UserKey", mlExpenseUserKey)

            Select Case Action
                Case "Approve"
                    oResponse = oExpenseReport.approve(oRequest)
                Case "Reject"
                    oResponse = oExpenseReport.reject(oRequest)
                Case "Unapprove"
                    oResponse = oExpenseReport.unapprove(oRequest)
            End Select

            If oResponse.Item("errors") IsNot Nothing Then
                ' Each element of the errors array is read as an object, and its "message" is
                ' appended for display.
                Dim oErrors As Array = oResponse.Item("errors").toArray()
                Dim oError As New com.TheSilentGroup.Fluorine.ASObject
                For Each oError In oErrors
                    AppendError(oError.Item("message"))
                Next

                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Turns a status code from 1 to 4 into its label, for example 4 gives "Approved". Any
        ''' other code falls out of the Select and returns Nothing.
        ''' </summary>
        Protected Function StatusName(ByVal Status As Short) As String

            Select Case Status
                Case 1
                    Return "Unsubmitted"
                Case 2
                    Return "Submitted"
                Case 3
                    Return "Rejected"
                Case 4
                    Return "Approved"
            End Select

        End Function

    End Class
End Namespace
