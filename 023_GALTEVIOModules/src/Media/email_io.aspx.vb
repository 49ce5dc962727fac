' Renders the body of an e-mail about one insertion order for a given user and company. Page_Load
' checks the user, company and order keys from the link and stops unless all are nonzero and the
' company matches s.CompanyKey after s.Load. It then chooses a message, and an approval link for
' action 1 only. GetData copies the order row into the Protected fields, and LoadCF uses the
' custom field and type keys from that row to load moCF for display. GetList binds the detail
' lines sorted by order date, line number and adjustment number.
Imports System.Data.SqlClient
Imports System.Web

Namespace Media
Partial Class email_io
	Inherits Framework.Page

  ''' <summary>
  ''' Holds the link's key until GetData replaces it with the row's own key.
  ''' </summary>
  Protected mlPurchaseOrderKey As Long
  Protected mlCompanyKey As Long

	' General Info
	Protected miPOKind As Integer
	''' <summary>
	''' Used by LoadCF only while the order has no custom field key.
	''' </summary>
	Protected mlPurchaseOrderTypeKey As Long
	Protected msPurchaseOrderNumber As String
	Protected mlProjectKey As Long
	Protected mlTaskKey As Long
	Protected mlItemKey As Long

	' Vendor Info
	Protected mlVendorKey As Long
	Protected msContact As String
  Protected mdteDateCreated As String

	' Approving Info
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
	''' <summary>
	''' A value of 0 sends LoadCF to the order type's header field set and marks UpdateCF's first
	''' save.
	''' </summary>
	Protected mlCustomFieldKey As Long
  Protected mlHeaderTextKey As Long
	Protected mlFooterTextKey As Long
	Protected mlClassKey As Long

	'display fields
	Protected msVendorID As String
	Protected msVendorName As String
	Protected msProjectNumber As String
	Protected msTaskID As String
	Protected msItemID As String
	Protected msClassID As String
	Protected msLastUpdateBy As String
	Protected msPurchaseOrderType As String
	Protected msApprovedByName As String

	'Totals
	Protected mcNetAmount As Double
	Protected mcGrossAmount As Double
	Protected mcAppliedNet As Double

	Protected msStationID As String
	Protected msStationName As String

  Protected moCF As New Framework.Controls.CustomFields
  Protected msCustomFields As String

	Protected mlUserKey As Long
	''' <summary>
	''' Values 1, 2 and 3 set the message; any other value leaves both msMessage and msEditLink at
	''' Nothing.
	''' </summary>
	Protected miAction As Integer

	Protected msMessage As String
	Protected msEditLink As String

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
		DualModeQS = False
		mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
		mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
		miAction = u.OverrideBlank(QS("Action", False), 0, "")

		mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")

		' A zero key ends the page with every field still at its default.
		If mlUserKey = 0 Or mlCompanyKey = 0 Or mlPurchaseOrderKey = 0 Then
			Exit Sub
		End If

		s.Load("user", mlUserKey, False)

		' The company in the link must match the company of the user just loaded, or no order data
		' is read.
		If mlCompanyKey <> s.CompanyKey Then
			Exit Sub
		End If

		mlTheme = s.Theme
		msStyle = "../styles.aspx?CK=" & mlCompanyKey

		Select Case miAction
			Case 1
				msMessage = "An Insertion Order has been sent to you for your approval."
				' For order 345 the portal link carries
				' ContentSource=../approval/approve_io.aspx&PurchaseOrderKey=345.
				msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../approval/approve_io.aspx&PurchaseOrderKey=" & mlPurchaseOrderKey, False)
			Case 2
				msMessage = "This Insertion Order has been approved"
				msEditLink = ""
			Case 3
				msMessage = "This Insertion Order has been rejected"
				msEditLink = ""
		End Select

		' GetData must run first because LoadCF reads keys it sets. RenderForDisplay follows
		' moCF.GetData, and GetList relies on mlTheme assigned above.
		GetData()
    LoadCF()
    msCustomFields = moCF.RenderForDisplay(s, False)
    GetList()

		End Sub

	''' <summary>
	''' When d.Populated is false no field is touched, so the keys from the link stay in place.
	''' </summary>
	Private Sub GetData()
		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")
		If d.Populated Then
			' The redirect ends the response by default, so a row owned by another company is
			' never copied into the fields.
			If row("CompanyKey") <> s.CompanyKey Then
				Response.Redirect("po.aspx")
			End If
			mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)

			' General Info
			miPOKind = 1	' Media
			mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
			msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
			msPurchaseOrderType = u.OverrideNull(row("PurchaseOrderTypeName"), "General")

			msProjectNumber = u.OverrideNull(row("ProjectNumber"))
			msTaskID = u.OverrideNull(row("TaskID"))
			msItemID = u.OverrideNull(row("ItemID"))
			msClassID = u.OverrideNull(row("ClassID"))

			' Vendor Info
			msVendorID = u.OverrideNull(row("VendorID"))
			msVendorName = u.OverrideNull(row("CompanyName"))
			mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
			msContact = u.OverrideNull(row("Contact"), "")
      mdteDateCreated = u.OverrideNull(row("DateCreated"), "")


			' Approving Info
			mdtePODate = u.OverrideNull(row("PODate"), "")
			mdteDueDate = u.OverrideNull(row("DueDate"), "")
			msOrderedBy = u.OverrideNull(row("OrderedBy"), "")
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

			'Totals
			mcNetAmount = u.OverrideNull(row("TotalCost"), 0, 2)
			mcGrossAmount = u.OverrideNull(row("BillableCost"), 0, 2)
			mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)

			msStationID = u.OverrideNull(row("StationID"), "")

			msStationName = u.OverrideNull(row("StationName"), "")


		End If
	End Sub


  ''' <summary>
  ''' The six UserDate columns take their headers from s.LangS under MediaPrint1 to MediaPrint6, and
  ''' any column with empty text is removed before DataBind.
  ''' </summary>
  Private Sub GetList()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)

    Me.PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
    ' Lines appear by DetailOrderDate, then LineNumber, then AdjustmentNumber; the names must
    ' match columns in the returned view.
    Me.PageList.Sort = "DetailOrderDate, LineNumber, AdjustmentNumber"
    PageList.s = s
    PageList.Theme = mlTheme

    If Len(s.LangS("MediaPrint1")) > 0 Then
      PageList.GetDataItem("UserDate1").HeaderText = s.LangS("MediaPrint1")
    Else
      PageList.RemoveItem("UserDate1")
    End If

    If Len(s.LangS("MediaPrint2")) > 0 Then
      PageList.GetDataItem("UserDate2").HeaderText = s.LangS("MediaPrint2")
    Else
      PageList.RemoveItem("UserDate2")
    End If

    If Len(s.LangS("MediaPrint3")) > 0 Then
      PageList.GetDataItem("UserDate3").HeaderText = s.LangS("MediaPrint3")
    Else
      PageList.RemoveItem("UserDate3")
    End If

    If Len(s.LangS("MediaPrint4")) > 0 Then
      PageList.GetDataItem("UserDate4").HeaderText = s.LangS("MediaPrint4")
    Else
      PageList.RemoveItem("UserDate4")
    End If

    If Len(s.LangS("MediaPrint5")) > 0 Then
      PageList.GetDataItem("UserDate5").HeaderText = s.LangS("MediaPrint5")
    Else
      PageList.RemoveItem("UserDate5")
    End If

    If Len(s.LangS("MediaPrint6")) > 0 Then
      PageList.GetDataItem("UserDate6").HeaderText = s.LangS("MediaPrint6")
    Else
      PageList.RemoveItem("UserDate6")
    End If

    PageList.DataBind()

  End Sub

  ''' <summary>
  ''' A nonzero CustomFieldKey becomes ObjectFieldSetKey. Otherwise, a type key above 0, such as 7,
  ''' supplies that type's HeaderFieldSetKey as FieldSetKey. With both keys at 0, moCF.GetData runs
  ''' with neither key assigned.
  ''' </summary>
  Private Sub LoadCF()


    moCF.Session = s
    If mlCustomFieldKey = 0 Then
      If mlPurchaseOrderTypeKey > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
        Dim row As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
        moCF.FieldSetKey = u.OverrideNull(row("HeaderFieldSetKey"), 0)
      End If
    Else
      moCF.ObjectFieldSetKey = mlCustomFieldKey
    End If

    moCF.GetData()

  End Sub

  ''' <summary>
  ''' A successful UpdateFromForm replaces mlCustomFieldKey with moCF.ObjectFieldSetKey; a failed
  ''' one reports moCF.ErrorString through AppendError.
  ''' </summary>
  Private Sub UpdateCF()
    Dim bFirstTimeThrough As Boolean

    ' Captured before the save, since the save overwrites mlCustomFieldKey.
    If mlCustomFieldKey = 0 Then
      bFirstTimeThrough = True
    End If

    If moCF.UpdateFromForm(False, True) Then
      mlCustomFieldKey = moCF.ObjectFieldSetKey

      ' The order row gets the new key only on the first save, so later loads use the order's own
      ' field set.
      If bFirstTimeThrough Then
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set CustomFieldKey = " & mlCustomFieldKey & " Where PurchaseOrderKey = " & mlPurchaseOrderKey, True)
      End If
    Else
      AppendError(moCF.ErrorString)
    End If

  End Sub

  ' Status
  Public Function StatusName() As String
    ' Statuses 1 to 4 have labels; anything else returns Nothing.
    Select Case miStatus
      Case 1
        Return "Not Sent For Approval"
      Case 2
        Return "Sent for Approval"
      Case 3
        Return "Rejected"
      Case 4
        Return "Approved"
    End Select
  End Function

End Class
End Namespace
