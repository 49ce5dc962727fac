' Shows one broadcast order for approval and records the approver's decision. Page_Load reads
' PurchaseOrderKey, and on postback ReadForm picks up the comments and CheckCompany loads the
' company and status. Only an order in status 2 is approved (status 4) or rejected (status 3), and
' the close script is then queued. Every request then runs GetData, LoadCF, GetList and
' GetSpecList in that order, since LoadCF depends on the custom field and type keys that GetData
' sets. Approve and Reject both re-read the order afterwards to log the event or email its
' creator.
Imports system.data
Imports system.data.sqlClient
Imports System.Web.UI.WebControls

Namespace Approval
Public Class approve_bc
	Inherits Framework.ReportPage

	Protected mlPurchaseOrderKey As Long
	Protected mlCompanyKey As Long
	Protected miPOKind As Int32
	Protected mlPurchaseOrderTypeKey As Long
	Protected msPurchaseOrderNumber As String

	Protected mlProjectKey As Long
	Protected mlTaskKey As Long
	Protected mlItemKey As Long
	Protected mlVendorKey As Long

	Protected msContact As String
	Protected mdteDateCreated As String
	Protected mdtePODate As String
	Protected mdteDueDate As String
	Protected msOrderedBy As String
	Protected mlRevision As Long
	Protected mdteApprovedDate As String
	Protected mlApprovedByKey As Long
	Protected msApprovalComments As String
	Protected miStatus As Integer
	Protected miClosed As Integer
	Protected miPrinted As Integer
	Protected miDownloaded As Integer
	Protected mdteDateAdded As String
	Protected mdteDateUpdated As String
	Protected mlLastUpdateBy As Long
	Protected mlCustomFieldKey As Long
	Protected mlHeaderTextKey As Long
	Protected mlFooterTextKey As Long
	Protected mlClassKey As Long
	Protected msVendorID As String
	Protected msVendorName As String
	Protected msProjectNumber As String
	Protected msTaskID As String
	Protected msItemID As String
	Protected msClassID As String
	Protected msLastUpdateBy As String
	Protected msPurchaseOrderType As String
	Protected msApprovedByName As String
	''' <summary>
	''' Net, gross and applied amounts come from the TotalCost, BillableCost and AppliedCost
	''' columns.
	''' </summary>
	Protected mcNetAmount As Double
	Protected mcGrossAmount As Double
	Protected mcAppliedNet As Double
	Protected msStationID As String
	Protected msStationName As String

	Protected moCF As New Framework.Controls.CustomFields
	Protected SpecList As Framework.Controls.DataGrid
	''' <summary>
	''' Display text rendered by moCF after LoadCF has chosen and loaded the field set.
	''' </summary>
	Protected msCustomFields As String
	Protected PageList As Framework.Controls.DataGrid

	Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable

	Protected mlUserKey As Long
	Protected miAction As Int32
	Protected msMessage As String
	Protected msEditLink As String
	''' <summary>
	''' Set when the query string carries a non-zero mobile value; the tab strip is hidden in that
	''' case.
	''' </summary>
	Protected mbMobile As Boolean

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		InitPage("", "")

		moCF.Session = s

		mbMobile = (u.OverrideBlank(Request.QueryString("mobile"), 0, "") <> 0)

		mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")

		' CloseForm only queues a window.close() script, so the rest of Page_Load still runs with
		' a key of 0.
		If mlPurchaseOrderKey = 0 Then
			CloseForm()
		End If

		If IsPostBack Then
			ReadForm()
			CheckCompany()
			' The status gate means an order that is already approved or rejected cannot be
			' decided again from a stale page; miStatus here is the value CheckCompany just read.
			If miStatus = 2 Then
				Select Case msCommandButton
					Case "Approve"
						Approve()
						CloseForm()
					Case "Reject"
						Reject()
						CloseForm()
				End Select
			End If
		End If

		With ctlFormButtons
			.AddButton(" Approve ")
			.AddButton(" Reject ")
			.StatusMsg = msStatus
		End With

		With ctlFormTabs
			If mbMobile Then
				.Visible = False
			Else
				.Theme = mlTheme
				.CCSection = Framework.Controls.CCSection.Staff
				.AddCrumb("Broadcast Order", "")
			End If
		End With

		AddSecondButton()
		' GetData must come before LoadCF, which reads mlCustomFieldKey and
		' mlPurchaseOrderTypeKey. After an Approve or Reject the reloaded status is no longer 2,
		' so GetData queues the close script again.
		GetData()
		LoadCF()
		msCustomFields = moCF.RenderForDisplay(s, False)
		GetList()
		GetSpecList()

		AddField("PurchaseOrderKey", mlPurchaseOrderKey)
	End Sub

	Private Sub CloseForm()
		AddScript("WindowClose", "window.close();")
	End Sub
	Private Sub ClearForm()

	End Sub

	Private Sub ReadForm()
		GetButton("Save", "CommandButton")
		msApprovalComments = u.OverrideBlank(Request("ApprovalComments"), "")
		' Replaces the query-string key with the posted PurchaseOrderKey field, which is the name
		' AddField uses at the end of Page_Load.
		mlPurchaseOrderKey = u.OverrideBlank(Request("PurchaseOrderKey").ToString, 0, "")
	End Sub
	''' <summary>
	''' Reads the order before any action, so a user of another company is redirected to the
	''' approval list and the decision is gated on the stored status rather than on anything posted.
	''' </summary>
	Private Sub CheckCompany()
		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
		Dim orow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
		If d.Populated Then
			If orow("CompanyKey") <> s.CompanyKey Then Response.Redirect("approval_list.aspx")
			miStatus = u.OverrideNull(orow("Status"), 0)
		End If
	End Sub
	Private Function ValidateForm() As Boolean
		If u.ErrorCount() > 0 Then Return False

		Return True
	End Function

	Private Sub Cancel()
		CloseForm()
	End Sub
	Private Sub GetData()
		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)

		row = d.ExecuteDataRow("sptPurchaseOrderGet")
		If d.Populated Then
			' Same company check as CheckCompany, applied on every request including the first
			' load.
			If row("CompanyKey") <> s.CompanyKey Then Response.Redirect("approval_list.aspx")

			mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
			' Kind is fixed at 1 rather than read from the row.
			miPOKind = 1
			mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
			msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
			msPurchaseOrderType = u.OverrideNull(row("PurchaseOrderTypeName"), "General")
			' Shows the project as its number and name joined; for example, "1001" and "Spring
			' Run" give "1001 - Spring Run".
			msProjectNumber = u.OverrideNull(row("ProjectNumber")) & " - " & u.OverrideNull(row("ProjectName"))
			msTaskID = u.OverrideNull(row("TaskID"))
			msItemID = u.OverrideNull(row("ItemID"))
			msClassID = u.OverrideNull(row("ClassID"))
			msVendorID = u.OverrideNull(row("VendorID"))
			msVendorName = u.OverrideNull(row("CompanyName"))
			mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
			msContact = u.OverrideNull(row("Contact"), "")
			mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
			mdtePODate = u.OverrideNull(row("PODate"), "")
			mdteDueDate = u.OverrideNull(row("DueDate"), "")
			msOrderedBy = u.OverrideNull(row("OrderedBy"), "")
			msStationID = u.OverrideNull(row("StationID"), "")
			msStationName = u.OverrideNull(row("StationName"), "")
			mlRevision = u.OverrideNull(row("Revision"), 0)
			mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
			mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
			msApprovedByName = u.OverrideNull(row("ApprovedByName"))
			msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
			miStatus = u.OverrideNull(row("Status"), 0)
			miClosed = u.OverrideNull(row("Closed"), 0)
			miPrinted = u.OverrideNull(row("Printed"), 0)
			miDownloaded = u.OverrideNull(row("Downloaded"), 0)
			mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
			mdteDateUpdated = u.OverrideNull(row("DateUpdated"), "")
			mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
			mlHeaderTextKey = u.OverrideNull(row("HeaderTextKey"), 0)
			mlFooterTextKey = u.OverrideNull(row("FooterTextKey"), 0)
			mcNetAmount = u.OverrideNull(row("TotalCost"), 0.0, 2)
			mcGrossAmount = u.OverrideNull(row("BillableCost"), 0.0, 2)
			mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0.0, 2)

			' Any status other than 2 queues the close script, so only orders awaiting approval
			' stay open.
			If miStatus <> 2 Then CloseForm()
		End If
	End Sub
	Private Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
		PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
		PageList.Theme = mlTheme
		PageList.s = s
		PageList.DataBind()
	End Sub

	Private Sub GetSpecList()
		d.RemoveParameters(False)
		d.AddParameter("@EntityKey", mlPurchaseOrderKey, 0, 0)
		' Spec sheets are looked up under the entity code "BO" with the order key.
		d.AddParameter("@Entity", "BO", 0, 0)
		SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")
		SpecList.DataBind()
		SpecList.Dispose()
	End Sub

	''' <summary>
	''' Chooses which custom field set to show: the order's own CustomFieldKey when non-zero,
	''' otherwise the HeaderFieldSetKey of its purchase order type. If both keys are 0, neither
	''' property is set before moCF.GetData runs.
	''' </summary>
	Private Sub LoadCF()
		moCF.Session = s

		If mlCustomFieldKey = 0 Then

			' no custom field set assigned to the row. Use the purchase order type's default set
			If mlPurchaseOrderTypeKey > 0 Then
				' get the purchase order type's custom field set
				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
				Dim oMediaRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
				moCF.FieldSetKey = u.OverrideNull(oMediaRow("HeaderFieldSetKey"), 0)
			End If

		Else
			moCF.ObjectFieldSetKey = mlCustomFieldKey
		End If

		moCF.GetData()
	End Sub

	Private Sub Approve()
		' approve the PO
		Dim msSubj As String = ""
		Dim msPONumber As String = ""

		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
		' Status 4 is written for approval, matching the "(Approved)" message; Reject writes 3
		' through the same procedure.
		d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4, 0, 0)
		d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
		d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)

		d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
		msStatus = "(Approved)"

		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)

		' Re-read after the update to get the order number for the log and subject, and the
		' creator's key for the notice.
		Dim orow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
		msPONumber = u.OverrideNull(orow("PurchaseOrderNumber"))

		' For order "B-17" with comments "ok", the subject is "Broadcast Order B-17 was approved
		' with comments: ok"; empty comments give "Broadcast Order B-17 was approved."
		If Me.msApprovalComments.Length > 0 Then
			msSubj = "Broadcast Order " & msPONumber & " was approved with comments: " & msApprovalComments
		Else
			msSubj = "Broadcast Order " & msPONumber & " was approved."
		End If
		f.LogEvent(s, "Broadcast Order", Me.mlPurchaseOrderKey, "Approved", 0, msSubj, msPONumber, "", 0)

		If Not IsNothing(orow) Then
			' Notifies only a known creator (key above 0) who is not the approving user, so
			' approving your own order sends no mail.
			If u.OverrideNull(orow("CreatedByKey"), 0) > 0 And Not u.OverrideNull(orow("CreatedByKey"), 0) = s.UserKey Then
				' send them a notification that their PO has been approved
				Dim createdBy As DataRow = f.GetUserRow(orow("CreatedByKey"))
				If Not IsNothing(createdBy) Then
					If u.OverrideNull(createdBy("Email")).Length > 0 Then
						Dim smtp As New Framework.SMTP(s, Nothing)
						' The body comes from email_po.aspx with Action=2 and this order's key;
						' nothing is sent unless GetBodyFromPage returns True and the creator has
						' a non-blank email.
						If smtp.GetBodyFromPage(s.CompanyKey, "purchasing", _
						  u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey _
						  & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
							smtp.AddTo(createdBy("Email"), "")

							smtp.Subject = "Your Purchase Order has been approved"
							smtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
							smtp.SendMail("", "", 0)
						End If
					End If
				End If
			End If
		End If

	End Sub

	Private Sub Reject()
		' reject the PO
		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
		' Status 3 marks rejection; unlike Approve, no event is logged here.
		d.AddParameter("@Status", 3, 0, 0)
		d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
		d.AddParameter("@ApprovalComments", msApprovalComments, 0, 0)

		d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
		msStatus = "(Rejected)"

		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
		Dim orow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

		' Same creator rule as Approve: a known creator other than the rejecting user.
		If u.OverrideNull(orow("CreatedByKey"), 0) > 0 And Not u.OverrideNull(orow("CreatedByKey"), 0) = s.UserKey Then
			' send them a notification that their PO has been rejected
			Dim createdBy As DataRow = f.GetUserRow(orow("CreatedByKey"))
			If Not IsNothing(createdBy) Then
				If u.OverrideNull(createdBy("Email")).Length > 0 Then
					Dim smtp As New Framework.SMTP(s, Nothing)
					' The link differs from the one in Approve only in Action=3; mail goes out
					' only when a body is returned.
					If smtp.GetBodyFromPage(s.CompanyKey, "purchasing", _
					  u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey _
					  & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
						smtp.AddTo(createdBy("Email"), "")

						smtp.Subject = "Your Purchase Order has been rejected"
						smtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
						smtp.SendMail("", "", 0)
					End If
				End If
			End If
		End If

	End Sub
End Class
End Namespace
