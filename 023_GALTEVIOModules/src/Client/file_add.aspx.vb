' Serves a client-side page that uploads a new file into a project folder, stores its revision
' settings and attributes, and emails the project members the user picks. Page_Load sets up the
' page and fills the notification grid with the project's assigned users. On postback it either
' redirects on Cancel or reads the form and hands the upload to the DigitalAssets File object.
' Once AddFile returns a positive key, it runs UpdateAttributes, NotifyUsers, the event log and
' SetDefaults in that order, because each reads mlFileKey, moFile or the comment fields set
' earlier in the same request. ClientFolderDD renders the client folder choices as an indented
' option list.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Enumerations
Imports GALTEVIO.Framework.Controls
Imports WebSupergoo.ABCUpload6
Imports GALTEVIO.Modules.DigitalAssets

Namespace Client
Public Class file_add

	Inherits GALTEVIO.Framework.DAPage

	Protected msFolderName As String
	Protected msFileName As String
	''' <summary>
	''' Holds 0 or 1. On postback it comes from the TrackRevisions form value through DBBool, and on
	''' first load it comes from the company preference in SetDefaults.
	''' </summary>
	Protected miTrackRevisions As Short = 0
	Protected mlRevisionsToKeep As Long
	Protected msDescription As String
	Protected msVersionComments As String
	Protected msNotificationComment As String
	Protected NotifyList As GALTEVIO.Framework.Controls.DataGrid
	''' <summary>
	''' Set to 1 when mlRevisionsToKeep is zero or less and to 0 otherwise, so a stored count of 0
	''' means every revision is kept.
	''' </summary>
	Protected miKeepAll As Short = 1

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		ClientVendorAllowed = True
		DualModeQS = True
		InitPage("client_dafiles", "")

		' A blank or missing ProjectKey in the query string becomes 0.
		glProjectKey = OverrideBlank(QS("ProjectKey", False), 0L, "")

		LoadProjectHeader("project", False, "")
		LoadObjects(False)
		LoadClientSideNav(1, True, False)
		AddField("ProjectKey", glProjectKey)
		AddField("FolderKey", mlFolderKey)

		' add breadcrumb
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
            .AddCrumb("Project - " & f.GetProjectNumber(glProjectKey), "")
        End With

		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
		NotifyList.Sort = "LastName"
		' Only users with an email are listed, which matches NotifyUsers skipping rows whose Email
		' is null.
		NotifyList.RowFilter = "Email is not null"
		NotifyList.DataSource = d.ExecuteDataView("sptProjectGetAssignedUsers")
		NotifyList.DataBind()

		' Set Command Buttons
		ctlFormButtons.AddButton("Upload File", "CommandButton", "Button", "SendFile();")
		ctlFormButtons.AddButton("Cancel")
        AddSecondButton()

		' See if the page is loading
		If IsPostBack Then
			GetButton("Save", "CommandButton")

			If msCommandButton = "Cancel" Then
				Response.Redirect(BuildLink("project_files.aspx", "ProjectKey=" & glProjectKey & "&FolderKey=" & mlFolderKey, False))
			Else

				' A blank value becomes 0, which is the "Not Visible to Clients" option that
				' ClientFolderDD always puts first.
				mlClientFolderKey = OverrideBlank(Request.Form("ClientFolderKey"), 0L, "")
				miTrackRevisions = CShort(DBBool(Request.Form("TrackRevisions")))
				mlRevisionsToKeep = OverrideBlank(Request.Form("RevisionsToKeep"), 0L, "The number of version to keep was not a valid number")
				msDescription = OverrideBlank(Request.Form("Description"))
				msVersionComments = OverrideBlank(Request.Form("VersionComments"))
				msNotificationComment = OverrideBlank(Request.Form("NotificationComment"))

				Dim oUpload As New Upload
				Try
					Dim oFile As UploadedFile = oUpload.Files("UploadFile")

					' Negative counts are clamped, so an entered -3 is stored as 0.
					If mlRevisionsToKeep < 0 Then
						mlRevisionsToKeep = 0
					End If

					' A checked chkVersions overrides any entered count with 0, the same value
					' SetDefaults reads as keep-all.
					If DBBool(Request.Form("chkVersions")) Then
						mlRevisionsToKeep = 0
					End If

					If oUpload.Files.Count = 0 Then
						ErrorAdd("You did not select a file to upload")
					Else
						' The upload counts as not received if the first posted file is empty or
						' if no file arrived under the field name UploadFile.
						If Request.Files(0).ContentLength = 0 Or oFile Is Nothing Then
							ErrorAdd("Your file was not received")
						Else
							moFile = New GALTEVIO.Modules.DigitalAssets.File(s)
							' AddFile returns the new file key. A value above 0 means success, and
							' otherwise moFile.ErrorText carries the reason shown to the user.
							mlFileKey = moFile.AddFile(mlFolderKey, oFile, mlClientFolderKey, DBBool(miTrackRevisions), mlRevisionsToKeep, msDescription, msVersionComments)

							If mlFileKey > 0 Then
								' UpdateAttributes and NotifyUsers both use mlFileKey and moFile,
								' so they can only run after AddFile has succeeded.
								UpdateAttributes()
								NotifyUsers()
								f.LogEvent(s, "FileVersion", moFile.CurrentVersionKey, "File Added", glProjectKey, msVersionComments, "", "", 0L)
								ctlFormButtons.StatusMsg = "Your file was added"
								' SetDefaults clears the description and comment fields so the
								' form comes back empty for the next upload. It runs after
								' NotifyUsers because the email body reads those same fields.
								SetDefaults()
								mlFileKey = moFile.FileKey
							Else
								ErrorAdd(moFile.ErrorText)
							End If
						End If
					End If
				Finally
					' The Finally block disposes the upload object even when AddFile throws.
					oUpload.Dispose()
				End Try
			End If

		Else
			' On first load the revision settings come from the company preferences and the text
			' fields start empty.
			SetDefaults()
		End If
	End Sub

	Protected Sub SetDefaults()
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		row = d.ExecuteDataRow("sptPreferenceGet")
		' When no preference row is returned, the revision fields keep whatever values they
		' already hold.
		If d.Populated Then
			miTrackRevisions = CShort(OverrideNull(row("TrackRevisions"), 0L))
			mlRevisionsToKeep = OverrideNull(row("RevisionsToKeep"), 0L)
		End If

		msDescription = ""
		msNotificationComment = ""
		msVersionComments = ""

		' For example, a preference of 5 gives miKeepAll 0, while 0 gives miKeepAll 1.
		If mlRevisionsToKeep > 0 Then
			miKeepAll = 0
		Else
			miKeepAll = 1
		End If

		AddScript("1", "FlipRevisionsToKeep();" & "FlipRevisionsToKeep2();")
	End Sub

	''' <summary>
	''' Builds the option list from the "Not Visible to Clients" entry plus the folder tree starting
	''' at parent key 0, then marks mlClientFolderKey as selected with DDSetSelected.
	''' </summary>
	Protected Function ClientFolderDD() As String
		Dim sDD As String = "<option value='0'>Not Visible to Clients</option>"

        Dim oClientFolder As New GALTEVIO.Modules.DigitalAssets.ClientFolder(s)
        Dim dv As DataView
        dv = oClientFolder.GetFolders(glProjectKey)
        ' A copy of the table is passed so the row filters applied during recursion never change
        ' the view returned by GetFolders.
        sDD += BuildClientFolderDD(0, dv.Table.Copy.DefaultView, 0)

		ClientFolderDD = DDSetSelected(sDD, mlClientFolderKey)
	End Function

	''' <summary>
	''' Walks the folder tree depth-first, emitting each child sorted by name followed by its own
	''' children. Every recursive call gets a fresh copy of the table's view because resetting
	''' RowFilter on the view being enumerated would disturb this loop. Each level adds five dots of
	''' indent, so a folder at Level 2 is prefixed with 10 dots. Folder names are HTML-encoded, but
	''' keys are written as they are.
	''' </summary>
	Private Function BuildClientFolderDD(ParentFolderKey As Long, dv As DataView, Level As Long) As String
		Dim sDD As String = ""
		dv.RowFilter = "ParentFolderKey = " & ParentFolderKey
		dv.Sort = "FolderName"
		Dim drv As DataRowView
		For Each drv In dv
			sDD &= "<option value='" & drv("ClientFolderKey") & "'>" & "".PadLeft(CInt(Level * 5), "."c) & HttpUtility.HtmlEncode(CStr(OverrideNull(drv("FolderName")))) & "</option>"
			sDD &= BuildClientFolderDD(CLng(drv("ClientFolderKey")), dv.Table.Copy.DefaultView, Level + 1)
		Next
		drv = Nothing
		dv = Nothing
		BuildClientFolderDD = sDD
	End Function

	''' <summary>
	''' Lists the attribute values that can be edited for files. For each one whose posted checkbox
	''' "Attribute" plus its key reads true, it inserts a link between that value and the new file.
	''' </summary>
	Private Sub UpdateAttributes()
		Dim dv As DataView
		Dim drv As DataRowView

		d.RemoveParameters(False)
		d.AddParameter("@AttributeEntity", "File", 0, 0)
		d.AddParameter("@AttributeEntityKey", s.CompanyKey, 0, 0)
		d.AddParameter("@Entity", "File", 0, 0)
		d.AddParameter("@EntityKey", mlFileKey, 0, 0)
		dv = d.ExecuteDataView("sptAttributeEntityValueGetEditList")
		For Each drv In dv
			If DBBool(Request.Form("Attribute" & drv("AttributeValueKey"))) Then
				' Parameters are cleared before each insert because the data object d is shared
				' with the list query above.
				d.RemoveParameters(False)
				d.AddParameter("@Entity", "File", 0, 0)
				d.AddParameter("@EntityKey", mlFileKey, 0, 0)
				d.AddParameter("@AttributeValueKey", drv("AttributeValueKey"), 0, 0)
				d.ExecNonQuery("sptAttributeEntityValueInsert")
			End If
		Next
	End Sub

	''' <summary>
	''' Re-queries the project's assigned users. For each user whose "User" plus UserKey checkbox
	''' was posted true and who has an email, it builds an HTML message and sends it. One SMTP
	''' object is reused for every message, with one recipient per message.
	''' </summary>
	Private Sub NotifyUsers()
		Dim drProject As DataRow = f.GetProjectRow(glProjectKey)
		Dim sProjectNumber As String
		Dim sProjectName As String

		If drProject IsNot Nothing Then
			sProjectNumber = OverrideNull(drProject("ProjectNumber"), "")
			sProjectName = OverrideNull(drProject("ProjectName"), "")
		End If

		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
		Dim oAssignedUsers As DataView = d.ExecuteDataView("sptProjectGetAssignedUsers")
		Dim drAssignedUser As DataRowView

		Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)
		For Each drAssignedUser In oAssignedUsers
			If DBBool(Request.Form("User" & drAssignedUser("UserKey"))) Then
				If Not IsDBNull(drAssignedUser("Email")) Then
					oSMTP.AddTo(drAssignedUser("Email"), OverrideNull(drAssignedUser("FirstName")) & " " & OverrideNull(drAssignedUser("LastName")))
					oSMTP.Subject = "File Addition Notification for " & sProjectNumber & " - " & sProjectName
					oSMTP.From = s.UserEmail

					Dim sMessage As String
					sMessage = "<html><head><STYLE>"
					sMessage = sMessage & ".formbody { BACKGROUND: #3366cc; FONT: 10px Verdana, Geneva, Arial, Helvetica, sans-serif }"
					sMessage = sMessage & ".formedit { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
					sMessage = sMessage & ".formlabel { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; PADDING-LEFT: 5px }"
					sMessage = sMessage & ".listtopborder { BACKGROUND: #3366cc; COLOR: #ffffff; FONT: bold 11px Geneva, Arial, Helvetica, sans-serif; MARGIN: 0px; PADDING-LEFT: 5px }"
					sMessage = sMessage & ".listheader { COLOR: #ff9933; FONT: bold 12px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
					sMessage = sMessage & "</STYLE></head><body><table border=0 cellspacing=0 cellpadding=0 width=100%>"
					sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'>"
					sMessage = sMessage & s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName") & " has added " & moFile.FileName
					sMessage = sMessage & " to Project " & sProjectNumber & " - " & sProjectName
					sMessage = sMessage & "</td></tr>"

					' Users whose ClientVendorLogin is 0 get a link to the file detail page, and
					' all others get a download link. Both links go through content_portal.aspx
					' with a ContentSource parameter.
					If drAssignedUser("ClientVendorLogin") = 0 Then
						'Send link to open in content portal
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><a href=""" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_detail.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & """>Click here to view the file details</a></td></tr>"
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20' nowrap>Copy & paste this address into your browser if the above link does not work:<br />" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_detail.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & "</td></tr>"
					Else
						'Contact Vendor - Send link to download file
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><a href=""" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_download.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & """>Click here to download this file</a></td></tr>"
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20' nowrap>Copy & paste this address into your browser if the above link does not work:<br />" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_download.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & "</td></tr>"
					End If

					' Each optional section is added only when its text is non-empty, and CRLF
					' line breaks become <br> tags.
					If msNotificationComment.Length > 0 Then
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'>"
						sMessage = sMessage & Replace(msNotificationComment, vbCrLf, "<br>")
						sMessage = sMessage & "</td></tr>"
					End If

					If msDescription.Length > 0 Then
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><b>File Description</b><br>"
						sMessage = sMessage & Replace(msDescription, vbCrLf, "<br>")
						sMessage = sMessage & "</td></tr>"
					End If

					If msVersionComments.Length > 0 Then
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><b>Version Comments</b><br>"
						sMessage = sMessage & Replace(msVersionComments, vbCrLf, "<br>")
						sMessage = sMessage & "</td></tr>"
					End If

					sMessage = sMessage & "</table></body></html>"

					oSMTP.SetHTMLBody(sMessage)
					' The recipients are cleared right after sending so that the next user's mail
					' does not also go to this user.
					oSMTP.SendMail("", "", 0L)
					'clear out the recipients collection so it is available for the next user
					oSMTP.Recipients.Clear()
				End If
			End If
		Next
	End Sub
End Class
End Namespace
