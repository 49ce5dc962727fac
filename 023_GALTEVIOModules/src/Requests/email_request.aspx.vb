' Builds the HTML body of a notification e-mail about one project request: its header fields, a
' status name, an edit link, and every spec sheet with its custom fields. Page_Load takes user,
' company, request and action keys from the encrypted link, loads the session for that user, and
' stops without data if any key is zero or the company differs. GetData fills the request fields
' and zeroes mlRequestKey when the request belongs to another company, which makes Page_Load skip
' GetSpecs. The single moCF control is reconfigured and reloaded for every render by GetHeaderCF
' and GetCF, so each call sees only the field set it just loaded.
Namespace Requests
Partial Class email_request
	Inherits GALTEVIO.Framework.Page

	Protected mlRequestKey As Long
	Protected mlCompanyKey As Long
	Protected mlClientKey As Long
	Protected mlRequestDefKey As Long
	Protected mlCustomFieldKey As Long
	Protected msRequestID As String
	Protected miStatus As Integer
	Protected miCancelled As Integer
	Protected mlEnteredByKey As Long
	Protected msRequestedBy As String
	Protected msNotifyEmail As String
	Protected msClient As String
	Protected msStatusName As String

	Protected msRequestName As String
	Protected msSubject As String
	Protected msProjectDescription As String
	Protected mlClientProjectNumber As String
	Protected mdtePRDueDate As String
	Protected msSpecs As String

	Protected mlApprovalStepUserKey As Long
	Protected mlApprovalStepKey As Long
	Protected mlAssignedUserKey As Long

	Protected mlDisplayOrder As Long
	Protected mdteDateActivated As String
	Protected mdteDueDate As String
	Protected mdteDateCompleted As String
	Protected miAction As Integer
	Protected msComments As String = ""
	Protected msLastComments As String = ""
	Protected miActiveUser As Integer
	Protected miCompletedUser As Integer
	Private rStep As DataRowView

	Private rRequest As DataRow

	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Private moCF As New GALTEVIO.Framework.Controls.CustomFields
	Protected mlUserKey As Long
	Protected msEditLink As String = ""
	Protected msMessage As String

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		moCF.Session = s
		' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
		' keys are read from that link alone, never from a plain query string or a post.
		If IsPostBack Then Exit Sub
		DualModeQS = False
		mlUserKey = u.OverrideBlank(QS("UserKey"), 0, "")
		mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0, "")
		mlRequestKey = u.OverrideBlank(QS("RequestKey"), 0, "")
		miAction = u.OverrideBlank(QS("Action"), 0, "")

		' get the request and check permissions so URL doesn't give away confidential ID
		If mlUserKey = 0 Or mlCompanyKey = 0 Or (mlRequestKey = 0) Then
			Exit Sub
		End If

		' The session is loaded as the given user so that s.CompanyKey, s.Theme and the
		' custom-field rendering reflect that user. The company check below depends on this load.
		s.Load("user", mlUserKey)

		If mlCompanyKey <> s.CompanyKey Then
			Exit Sub
		End If

		' create edit link
		msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=mainApprovalProjectRequest&actionkey=" & mlRequestKey)
		If Not msEditLink.StartsWith("http://") And Not msEditLink.StartsWith("https://") Then
			msEditLink = "http://" & msEditLink
		End If

		mlTheme = s.Theme
		msStyle = "../styles.aspx?CK=" & s.CompanyKey

		GetData()
		If mlRequestKey = 0 Then
			Exit Sub
		End If
		GetSpecs()

	End Sub

	Private Sub GetData()
		' all Request Info
		d.RemoveParameters()
		d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey)
		row = d.ExecuteDataRow("sptRequestGet")

		' The company is checked again against the stored request, not just the URL key, so a
		' valid user and company cannot expose another company's request.
		If d.Populated AndAlso u.OverrideNull(row.Item("CompanyKey"), 0) <> s.CompanyKey Then
			mlRequestKey = 0
			Exit Sub
		End If

		' Only a company mismatch zeroes the key. When no row is found, the key stays set,
		' msErrors carries the data errors, and Page_Load still calls GetSpecs.
		If d.Populated Then
			mlRequestKey = u.OverrideNull(row.Item("RequestKey"), 0)
			mlCompanyKey = u.OverrideNull(row.Item("CompanyKey"), 0)
			mlClientKey = u.OverrideNull(row.Item("ClientKey"), 0)
			mlRequestDefKey = u.OverrideNull(row.Item("RequestDefKey"), 0)
			mlCustomFieldKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
			msRequestID = u.OverrideNull(row.Item("RequestID"), "")
			miStatus = u.OverrideNull(row.Item("Status"), 0)
			miCancelled = u.OverrideNull(row.Item("Cancelled"), 0)
			mlEnteredByKey = u.OverrideNull(row.Item("EnteredByKey"), 0)
			msRequestedBy = u.OverrideNull(row.Item("RequestedBy"), "")
			msNotifyEmail = u.OverrideNull(row.Item("NotifyEmail"), "")

			msSubject = u.OverrideNull(row.Item("Subject"), "")
			mlClientProjectNumber = u.OverrideNull(row.Item("ClientProjectNumber"), "")
			msProjectDescription = u.OverrideNull(row.Item("ProjectDescription"), "")
			mdtePRDueDate = u.OverrideNull(row.Item("DueDate"), "")

			' Status 1 is split by the Cancelled flag. A status outside 1 to 4, or a Cancelled
			' value other than 0 or 1, leaves msStatusName unset.
			Select Case miStatus
				Case 1
					Select Case miCancelled
						Case 0
							msStatusName = "Not Sent for Approval"
						Case 1
							msStatusName = "Cancelled"
					End Select

				Case 2 : msStatusName = "Sent for Approval"
				Case 3 : msStatusName = "Rejected"
				Case 4 : msStatusName = "Approved"
			End Select

			msClient = u.OverrideNull(row.Item("CustomerID")) & " - " & u.OverrideNull(row.Item("CompanyName"))

		Else
			msErrors = d.ErrorsHTML
		End If

	End Sub

	Private Sub GetSpecs()
		d.RemoveParameters()
		d.AddParameter("@Entity", "ProjectRequest")
		d.AddParameter("@EntityKey", mlRequestKey)
		Dim ds As DataView = d.ExecuteDataView("sptSpecSheetGetList")

		If d.Populated Then

			For Each row As DataRowView In ds
				' Subject and description are HTML-encoded before being wrapped in headings, and
				' GetCF appends that sheet's custom fields. With two sheets, msSpecs holds two
				' heading pairs, each followed by its field table.
				msSpecs &= "<h4>" & Server.HtmlEncode(Convert.ToString(row("Subject"))) & "</h4><h5>" & Server.HtmlEncode(Convert.ToString(row("Description"))) & "</h5>" & GetCF(row)
			Next
		End If
	End Sub


#Region " custom field functions"

	Protected Function GetHeaderCF() As String

		moCF.Session = s
		' The request's own field-set instance renders header fields, separate from the per-sheet
		' keys used in GetCF.
		moCF.ObjectFieldSetKey = u.OverrideBlank(mlCustomFieldKey, 0, "")
		moCF.GetData()
		moCF.AddTableTags = True

		Return moCF.RenderForDisplay(s)
	End Function

	Protected Function GetCF(ByVal row As DataRowView) As String
		moCF.Session = s
		' A spec sheet without a CustomFieldKey maps to key 0.
		moCF.ObjectFieldSetKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
		moCF.LabelWidth = 150
		moCF.InputWidth = 350
		moCF.GetData()
		moCF.AddTableTags = True

		Return moCF.RenderForDisplay(s)
	End Function

#End Region

End Class
End Namespace
