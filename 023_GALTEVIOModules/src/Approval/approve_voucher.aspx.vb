' Shows one voucher's report and lets the user approve or reject it. On first load the voucher key
' comes from the query string. On postback it comes from the form field written by AddField, and
' the clicked command button picks a status update before a script closes the window. GetList
' reloads the report view on every request, and GetField reads columns from its first row.
Imports System
Imports System.Data
Imports System.Web
Imports Microsoft.VisualBasic
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.sp
Namespace Approval
Public Class approve_voucher
	Inherits GALTEVIO.Framework.Page

	protected mlVoucherKey as Long
    protected miMode as Short
	protected msSourceName As String
    protected msApprovalComments As String

	Protected PageList As GALTEVIO.Framework.Controls.DataGrid

    Protected mdv As DataView
    protected mrow as DataRow

#Region "Web Form Designer Generated Code"

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitPage()
        ' A blank Mode value falls back to 1.
        Me.miMode = u.OverrideBlank(Request("Mode"), 1L, "")
		msListingPage="approval_list.aspx"
		msSourceName="Approvals"

		If IsPostBack = False Then
            ' A missing or blank key becomes 0, which only sets a status message and closes the
            ' window.
            mlVoucherKey = CType(u.OverrideBlank(QS("VoucherKey", False), 0L, ""), Long)
			If mlVoucherKey = 0	Then
				msStatus = "No Data Returned"
				CloseForm()
            Else
                GetData()
				mbAddMode=False
			End If
        Else
			ReadForm()

			' ReadForm trims the posted button value before it is compared here. Any other value,
			' including its "Save" default, makes no update and just reloads.
			Select Case msCommandButton
				Case "Approve"
					Approve()
					' CloseForm only queues a script, so the rest of Page_Load still runs and the
					' page still renders.
					CloseForm()
				Case "Reject"
					Reject()
					CloseForm()
			End Select
			GetData()
		End If


		With ctlFormButtons
			.AddButton(" Approve ")
			.AddButton(" Reject ")
			.StatusMsg = msStatus
		End With


		'Initialize, add tabs and crumb trail
		With ctlFormTabs
			.Theme = mlTheme
			If s.ClientVendorLogin Then
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
			Else
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
			End If
			.AddCrumb(msSourceName, msListingPage)
            .AddCrumb("Vendor Invoice", "")
		End With

        AddSecondButton()
        ' The key is kept in a form field so that ReadForm can read it back on postback, because
        ' member fields are not kept between requests.
        AddField("VoucherKey", CStr(mlVoucherKey))

		' This runs after Approve or Reject as well, so the report is read after any status
		' update.
		GetList()

	End Sub

	private Sub CloseForm()
        AddScript("WindowClose", "window.close();")
	End Sub

	private Sub ClearForm()

	End Sub

	private Sub ReadForm()
		msCommandButton = u.OverrideBlank(Request("CommandButton"),"Save").ToString.Trim
		msApprovalComments = u.OverrideBlank(Request("ApprovalComments"),"")
        mlVoucherKey = u.OverrideBlank(Request.Form("VoucherKey"), 0L, "")
	End Sub

	private Function ValidateForm() As Boolean
		If u.ErrorCount > 0	Then Return False
		Return True
	End Function

	private Sub Cancel()
		CloseForm
	End Sub

	Private Sub GetData()

	End Sub

	'----------------------------------------------------------------
	private Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@VoucherKey", mlVoucherKey, 0, 0)
		mdv = d.ExecuteDataView("sptVoucherGetViewReport")
	End Sub

	''' <summary>
	''' Returns Nothing when the view has no rows. Calling it before GetList has set mdv throws.
	''' </summary>
	Protected Function GetField(ByVal FieldName As String) as Object
		If mdv.Table.Rows.Count > 0	then
			Return mdv.Table.Rows(0).Item(FieldName)
		Else
			'no item selected
		End If
	End Function

    ''' <summary>
    ''' Approve sends status 4 and Reject sends status 3 to the same procedure. Both send today's
    ''' short date string as the approved date, along with the posted comments.
    ''' </summary>
    Private Sub Approve()
        d.RemoveParameters(False)
        d.AddParameter("@VoucherKey", mlVoucherKey, 0, 0)
        d.AddParameter("@Status", 4, 0, 0)
        d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
        d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
        d.ExecNonQuery("sptVoucherUpdateStatus")

        msStatus = "(Approved)"
    End Sub

    Private Sub Reject()
        d.RemoveParameters(False)
        d.AddParameter("@VoucherKey", mlVoucherKey, 0, 0)
        d.AddParameter("@Status", 3, 0, 0)
        d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
        d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)
        d.ExecNonQuery("sptVoucherUpdateStatus")

        msStatus = "(Rejected)"
    End Sub

End Class
End Namespace
