Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Namespace Purchasing
Public Class email_voucher
	Inherits GALTEVIO.Framework.Page

	Protected mlVoucherKey As Long
	Protected mlCompanyKey As Long
	Protected msInvoiceNumber As String
	Protected mlProjectKey As Long
	Protected mlVendorKey As Long
	Protected mdteInvoiceDate As String
	Protected mdtePODate As String
	Protected mdteDueDate As String
	Protected msOrderedBy As String
	Protected mdteApprovedDate As String
	Protected mlApprovedByKey As Long
	Protected msApprovalComments As String
	Protected miStatus As Integer
	Protected mdteDateAdded As String
	Protected mdteDateUpdated As String
	Protected mlLastUpdateBy As Long
	Protected msVendorID As String
	Protected msVendorName As String
	Protected msProjectNumber As String
	Protected msApprovedByName As String
	Protected mcNetAmount As Double
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
	Protected mlUserKey As Long
	Protected miAction As Integer
	Protected msMessage As String
	Protected msEditLink As String

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
		' keys are read from that link alone, never from a plain query string or a post.
		If IsPostBack Then Exit Sub
		DualModeQS = False
		'*******************************************************************************
		'Check Args
		'  Purpose : Checks required arguments
		'  Inputs  : UserKey, CompanyKey, Action, VoucherKey
		'  Outputs : Exits if arguments are not passed
		'*******************************************************************************
		mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
		mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
		miAction = u.OverrideBlank(QS("Action", False), 0, "")

		mlVoucherKey = CLng(u.OverrideBlank(QS("VoucherKey", False), 0, ""))

		If mlUserKey = 0 Or mlCompanyKey = 0 Or mlVoucherKey = 0 Then
			Exit Sub
		End If

		'load the current user
		s.Load("user", mlUserKey, False)

		'if the company for the loaded user is not the company for this voucher, stop
		If mlCompanyKey <> s.CompanyKey Then
			Exit Sub
		End If

		mlTheme = s.Theme
		msStyle = "../styles.aspx?CK=" & mlCompanyKey

		Select Case miAction
			Case 1
				msMessage = "A Vendor Invoice has been sent to you for your approval."
				msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "default.aspx", "actionid=purchVoucherEdit&actionkey=" & mlVoucherKey, False)
			Case 2
				msMessage = "This Vendor Invoice has been approved"
				msEditLink = ""
			Case 3
				msMessage = "This Vendor Invoice has been rejected"
				msEditLink = ""
		End Select

		GetData()
	End Sub

	Private Sub GetData()
		'Fetches a voucher
		d.RemoveParameters(False)
		d.AddParameter("@VoucherKey", SqlDbType.Int, 16, mlVoucherKey, 0, 0)
		row = d.ExecuteDataRow("sptVoucherGet")

		If d.Populated Then

			If row("CompanyKey") <> s.CompanyKey Then
				Response.Redirect("po.aspx")
			End If

			mlVoucherKey = u.OverrideNull(row("VoucherKey"), 0)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
			msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")
			msProjectNumber = u.OverrideNull(row("ProjectNumber"))
			msVendorID = u.OverrideNull(row("VendorID"))
			msVendorName = u.OverrideNull(row("VendorName"))
			mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
			mdteInvoiceDate = u.OverrideNull(row("InvoiceDate"), "")
			mdtePODate = u.OverrideNull(row("PostingDate"), "")
			mdteDueDate = u.OverrideNull(row("DueDate"), "")
			msOrderedBy = u.OverrideNull(row("CreatedByName"), "")
			mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
			mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
			msApprovedByName = u.OverrideNull(row("ApprovedByName"))
			msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
			miStatus = u.OverrideNull(row("Status"), 0)
			mcNetAmount = u.OverrideNull(row("VoucherTotal"), 0.0, 2)

		End If

	End Sub

	Public Function StatusName() As String
		Select Case miStatus
			Case 1
				StatusName = "Not Sent For Approval"
			Case 2
				StatusName = "Sent for Approval"
			Case 3
				StatusName = "Rejected"
			Case 4
				StatusName = "Approved"
		End Select
	End Function

End Class
End Namespace
