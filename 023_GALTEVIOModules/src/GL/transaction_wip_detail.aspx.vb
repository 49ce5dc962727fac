' Shows the source items behind one WIP posting transaction in four grids: time, expense receipts,
' voucher lines and miscellaneous costs. Each grid is filled by its own call to
' sptWIPPostingDetailGetTransactionList with the same transaction key and a different entity name.
' Each call's Populated result is kept as a show flag, and each view is sorted, bound, then
' disposed. FormatPULink builds a view-icon link per row, based on the row's entity and the user's
' right for it.
Imports System.Web.UI.WebControls
Imports GALTEVIO.Reports
Imports System.Data
Imports GALTEVIO.Framework.Controls

Namespace GL
Partial Class transaction_wip_detail
    Inherits GALTEVIO.Framework.Page

	Protected mlTransactionKey As Long
	Protected mdvTimes As DataView
	Protected mdvExpenses As DataView
	Protected mdvVouchers As DataView
	Protected mdvMiscCosts As DataView
	Protected TimeList As GALTEVIO.Framework.Controls.DataGrid
	Protected ExpenseList As GALTEVIO.Framework.Controls.DataGrid
	Protected VoucherList As GALTEVIO.Framework.Controls.DataGrid
	Protected MiscCostList As GALTEVIO.Framework.Controls.DataGrid
	''' <summary>
	''' The four flags are Protected, so the page markup can read them. Each one holds Populated
	''' from its own query.
	''' </summary>
	Protected mbShowTime As Boolean
	Protected mbShowER As Boolean
	Protected mbShowVC As Boolean
	Protected mbShowMC As Boolean

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage()
		DualModeQS = True

		' A missing TransactionKey becomes 0 and is still passed to all four queries.
		mlTransactionKey = u.OverrideBlank(QS("TransactionKey"), 0)

		d.RemoveParameters()
		d.AddParameter("@TransactionKey", SqlDbType.Int, mlTransactionKey)
		d.AddParameter("@Entity", SqlDbType.VarChar, 100, "tTime")
		mdvTimes = d.ExecuteDataView("sptWIPPostingDetailGetTransactionList")
		' Each flag is read right after its own query and before the next query runs.
		mbShowTime = d.Populated
		' The sort is set before binding, so the grid lists rows in this order.
		mdvTimes.Sort = "ProjectNumber, UserName, WorkDate"

		TimeList.DataSource = mdvTimes
		TimeList.DataBind()
		' After binding, the view is disposed and the field cleared, so nothing later on the page
		' can reuse it; the other three lists follow the same pattern.
		mdvTimes.Dispose()
		mdvTimes = Nothing

		d.RemoveParameters()
		d.AddParameter("@TransactionKey", SqlDbType.Int, mlTransactionKey)
		d.AddParameter("@Entity", SqlDbType.VarChar, 100, "tExpenseReceipt")
		mdvExpenses = d.ExecuteDataView("sptWIPPostingDetailGetTransactionList")
		mbShowER = d.Populated
		mdvExpenses.Sort = "ProjectNumber, UserName, ExpenseDate"

		ExpenseList.DataSource = mdvExpenses
		ExpenseList.DataBind()
		mdvExpenses.Dispose()
		mdvExpenses = Nothing

		d.RemoveParameters()
		d.AddParameter("@TransactionKey", SqlDbType.Int, mlTransactionKey)
		d.AddParameter("@Entity", SqlDbType.VarChar, 100, "tVoucherDetail")
		mdvVouchers = d.ExecuteDataView("sptWIPPostingDetailGetTransactionList")
		mbShowVC = d.Populated
		mdvVouchers.Sort = "VendorName, InvoiceNumber"

		VoucherList.DataSource = mdvVouchers
		VoucherList.DataBind()
		mdvVouchers.Dispose()
		mdvVouchers = Nothing

		d.RemoveParameters()
		d.AddParameter("@TransactionKey", SqlDbType.Int, mlTransactionKey)
		d.AddParameter("@Entity", SqlDbType.VarChar, 100, "tMiscCost")
		mdvMiscCosts = d.ExecuteDataView("sptWIPPostingDetailGetTransactionList")
		mbShowMC = d.Populated
		mdvMiscCosts.Sort = "ProjectNumber, ItemName, ExpenseDate"

		MiscCostList.DataSource = mdvMiscCosts
		MiscCostList.DataBind()
		mdvMiscCosts.Dispose()
		mdvMiscCosts = Nothing

	End Sub

	''' <summary>
	''' Picks the right, the join key column and the script function from the row's Entity. Misc
	''' costs use ProjectKey, expenses use ExpenseEnvelopeKey, time uses TimeSheetKey and vouchers
	''' use VoucherKey. Without the right, the cell gets a non-breaking space. For example,
	''' tVoucherDetail with EntityKey 15 and VoucherKey 7 gives OpenVoucherDetailPU(15,7).
	''' </summary>
	Protected Function FormatPULink(ByVal row As DataRowView) As String

		Dim sReturnValue As String
		Dim sEntity As String = u.OverrideNull(row("Entity"), "")
		Dim lEntityKey As Long = CLng(u.OverrideNull(row("EntityKey"), 0))
		Dim lJoinKey As Long
		Dim sUIDEntityKey As String = CStr(u.OverrideNull(row("UIDEntityKey"), ""))

		Select Case sEntity

			Case "tMiscCost"

				If s.Right("prjMiscExpense") Then

					lJoinKey = CLng(u.OverrideNull(row("ProjectKey"), 0))
					sReturnValue = "<a href=""javascript:OpenMiscCostPU(" & lEntityKey & "," & lJoinKey & ");""><img alt='View' border=0 src='../images/" & CStr(mlTheme) & "/icon_view.gif'></a>"

				Else

					sReturnValue = "&nbsp;"

				End If

			Case "tExpenseReceipt"

				If s.Right("billinguseexpenses") Then

					lJoinKey = CLng(u.OverrideNull(row("ExpenseEnvelopeKey"), 0))
					sReturnValue = "<a href=""javascript:OpenExpenseReceiptPU(" & lEntityKey & "," & lJoinKey & ");""><img alt='View' border=0 src='../images/" & CStr(mlTheme) & "/icon_view.gif'></a>"

				Else

					sReturnValue = "&nbsp;"

				End If

			Case "tTime"

				If s.Right("billingusetimesheet") Then

					lJoinKey = CLng(u.OverrideNull(row("TimeSheetKey"), 0))
					' Time passes UIDEntityKey in single quotes instead of the numeric EntityKey,
					' so the script receives it as a string.
					sReturnValue = "<a href=""javascript:OpenTimePU('" & sUIDEntityKey & "'," & lJoinKey & ");""><img alt='View' border=0 src='../images/" & CStr(mlTheme) & "/icon_view.gif'></a>"

				Else

					sReturnValue = "&nbsp;"

				End If

			Case "tVoucherDetail"

				If s.Right("purch_editvoucher") Then

					lJoinKey = CLng(u.OverrideNull(row("VoucherKey"), 0))
					sReturnValue = "<a href=""javascript:OpenVoucherDetailPU(" & lEntityKey & "," & lJoinKey & ");""><img alt='View' border=0 src='../images/" & CStr(mlTheme) & "/icon_view.gif'></a>"

				Else

					sReturnValue = "&nbsp;"

				End If

		End Select

		Return sReturnValue


	End Function

End Class
End Namespace
