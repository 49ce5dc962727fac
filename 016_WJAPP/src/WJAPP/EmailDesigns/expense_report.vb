' Gathers an expense envelope's owner, line items and totals for an approval-workflow email.
' Page_Load reads the Action request value to choose the message and comment label, ends the
' response when the user, company or envelope key is zero, then builds a link to the report and a
' link to the approvals list. It reads the envelope for the submitter's name, then the report
' lines, summing cost, billable amount, both taxes and taxed total across them before loading a
' per-type summary. StatusName turns a numeric status into its label.
Namespace WJAPP.EmailDesigns
Public Class expense_report
	Inherits EmailBase

	Protected dtReport, dtSummary As System.Data.DataTable

	Protected totalCost As Double = 0
	Protected totalGross As Double = 0
	Protected tax1Amount As Double = 0
	Protected tax2Amount As Double = 0
	Protected totalAmountWithTax As Double = 0
	Protected fullName As String

	Protected expenseEnvelopeKey As Int64
	Protected envelopeNumber As String
	Protected action As Int16
	Protected editLink As String
	Protected erLink As String
	Protected message As String
	Protected commentLabel As String = ""

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '  Required by the Web Form Designer.
        InitializeComponent()
    End Sub

    '	 Required method for Designer support - do not modify
    '	 the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        ' Action 1 is sent for approval, 2 approved, 3 rejected, 4 unapproved and 5 approved and
        ' ready to pay; only 2, 3 and 4 set a comment label, and other values leave message empty.
        action = u.OverrideBlank(io.Item("Action"), 0, "")

        expenseEnvelopeKey = key
        If userKey = 0 Or companyKey = 0 Or expenseEnvelopeKey = 0 Then
            u.logDebug("[EXPENSE REPORT EMAIL] Missing UserKey , CompanyKey or ExpeneseEnvelopeKey")
            responseEnd()
        End If

        emailHeading = "|36544|Expense Report|"

        Select Case action
            Case 1
                message = "|36545|This expense report has been sent for your approval|"
            Case 2
                commentLabel = "|36546|Approval |"
                message = "|36547|This expense report has been approved|"
            Case 3
                commentLabel = "|36548|Rejection |"
                message = "|36549|This expense report has been rejected|"
            Case 4
                commentLabel = "|36550|UnApproved |"
                message = "|36551|This expense report has been unapproved|"
            Case 5
                message = "|36552|This expense report has been approved and is ready to be paid|"
        End Select


        erLink = appLink("user.expenses.edit", expenseEnvelopeKey, "", -1, 0, "", "")
        editLink = appLink("approvals.expensereports.list", expenseEnvelopeKey, "", -1, 0, "", "")

        d.RemoveParameters(False)
        d.AddParameter("@ExpenseEnvelopeKey", SqlDbType.Int, 16, expenseEnvelopeKey, 0, 0)
        row = d.ExecuteASObject("sptExpenseEnvelopeGet")

        If Not row Is Nothing Then
            ' The name is FirstName, a space, then LastName; fullName stays Nothing when the
            ' envelope is not found.
            fullName = row("FirstName") + " " + row("LastName")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ExpenseEnvelopeKey", expenseEnvelopeKey, 0, 0)
        dtReport = d.ExecuteDataTable("spvExpenseReportGet")

        If dtReport.Rows.Count > 0 Then

            ' Each line's amounts add into the running totals, so two lines with ActualCost 10.25
            ' and 4.75 give totalCost 15.00.
            For Each reportRow As Object In dtReport.Rows
                totalCost += u.OverrideNull(reportRow("ActualCost"), 0, 2)
                totalGross += u.OverrideNull(reportRow("BillableCost"), 0, 2)
                tax1Amount += u.OverrideNull(reportRow("SalesTax1Amount"), 0, 2)
                tax2Amount += u.OverrideNull(reportRow("SalesTax2Amount"), 0, 2)
                totalAmountWithTax += u.OverrideNull(reportRow("TotalAmountWithTax"), 0, 2)
            Next


            ' No RemoveParameters call comes before this query, so it runs with the
            ' @ExpenseEnvelopeKey parameter still set on d; when the report has no lines dtSummary
            ' stays Nothing.
            dtSummary = d.ExecuteDataTable("spvExpenseReportTypeSummary")
        End If

    End Sub

    ''' <summary>
    ''' Maps status 1 to 4 to Unsubmitted, Submitted, Rejected and Approved; any other value returns
    ''' an empty string.
    ''' </summary>
    Protected Function StatusName(ByVal Status As Int16) As String
        Dim s = String.Empty
        Select Case Status
            Case 1
                s = "Unsubmitted"
            Case 2
                s = "Submitted"
            Case 3
                s = "Rejected"
            Case 4
                s = "Approved"
        End Select
        Return s
    End Function
End Class
End Namespace
