' Serves a client-side page that uploads a new version of an existing file, optionally checks it
' in, and emails the project members the user picks. Page_Load sets up the page and notification
' grid, then sends the user back to the project file list unless moFile grants FileRight.Change.
' On first load it only decides whether to offer check-in. On postback it passes the upload to
' moFile.UpdateVersion and, on success, notifies users, logs the update, checks the file in if
' asked, and redirects. NotifyUsers reads the comment fields that Page_Load stores, so those must
' be read from the form first.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.Enumerations
Imports WebSupergoo.ABCUpload6
Imports GALTEVIO.Modules.DigitalAssets

Namespace Client
Public Class file_newversion

	Inherits GALTEVIO.Framework.DAPage

	Protected msFolderName As String
	Protected msFileName As String
	Protected miTrackRevisions As Short = 0
	Protected mlRevisionsToKeep As Long
	Protected msDescription As String
	Protected msVersionComments As String
	''' <summary>
	''' True only when the file is checked out and it was checked out by the current user.
	''' </summary>
	Protected mbShowCheckin As Boolean
	Protected NotifyList As GALTEVIO.Framework.Controls.DataGrid
	Protected msNotificationComment As String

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
		InitPage("client_dafiles", "")

		glProjectKey = OverrideBlank(QS("ProjectKey", False), 0L, "")

		LoadProjectHeader("project", False, "")
		LoadObjects(False)
		LoadClientSideNav(106, True, False)
		AddField("ProjectKey", glProjectKey)
		AddField("FileKey", mlFileKey)

		' add breadcrumb
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
            .AddCrumb("Project - " & f.GetProjectNumber(glProjectKey), "")
        End With

		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
		NotifyList.Sort = "LastName"
		NotifyList.RowFilter = "Email is not null"
		NotifyList.DataSource = d.ExecuteDataView("sptProjectGetAssignedUsers")
		NotifyList.DataBind()

		' Set Command Buttons
		ctlFormButtons.AddButton("Upload File", "CommandButton", "Button", "SendFile();")
		ctlFormButtons.AddButton("Cancel")
        AddSecondButton()

		' The redirect happens before any postback handling, so a user without Change rights never
		' reaches the upload code.
		If moFile.HasRight(FileRight.Change) = False Then
			Response.Redirect(BuildLink("../client/project_files.aspx", "ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False))
		End If

		' See if the page is loading
		If Not IsPostBack Then
			' Both conditions must hold, so a file checked out by someone else does not offer
			' check-in.
			If moFile.CheckedOut And moFile.CheckedOutByUser Then
				mbShowCheckin = True
			Else
				mbShowCheckin = False
			End If
		Else
			msVersionComments = OverrideBlank(Request.Form("VersionComments"))
			msNotificationComment = OverrideBlank(Request.Form("NotificationComment"))
			Dim oUpload As New Upload
			Try
				Dim oFile As UploadedFile = oUpload.Files("UploadFile")

				' A missing UploadFile field is reported the same way as posting no files at all.
				If oUpload.Files.Count = 0 Or oFile Is Nothing Then
					ErrorAdd("You did not select a file to upload")
				Else
					If oFile.ContentLength = 0 Then
						ErrorAdd("Your file was not received")
					Else
						' UpdateVersion returning True means the version was saved. On False,
						' moFile.ErrorText is shown and the page stays on the form.
						If moFile.UpdateVersion(oFile, msVersionComments, 1) Then
							NotifyUsers()
							f.LogEvent(s, "FileVersion", moFile.CurrentVersionKey, "File Updated", glProjectKey, msVersionComments, "", "", 0L)

							'Check in file if requested
							If DBBool(Request.Form("CheckInFile")) Then
								' Check-in is done and logged after the update event, so the log
								' records "File Updated" before "File Checked In".
								moFile.CheckIn(mlFileKey, s.UserKey)
								f.LogEvent(s, "FileVersion", moFile.CurrentVersionKey, "File Checked In", glProjectKey, "", "", "", 0L)
							End If

							' After a successful upload the user is sent to the project file list
							' instead of seeing this form again.
							Response.Redirect(BuildLink("../client/project_files.aspx", "ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False))
						Else
							ErrorAdd(moFile.ErrorText)
						End If
					End If
				End If
			Finally
				' The Finally block disposes the upload object whether or not UpdateVersion
				' succeeds or throws.
				oUpload.Dispose()
			End Try
		End If
	End Sub

	''' <summary>
	''' Sends one HTML mail per selected user who has an email, reusing one SMTP object. The subject
	''' is fixed, and the project number and name come from the page-level gsProjectNumber and
	''' gsProjectName.
	''' </summary>
	Private Sub NotifyUsers()
		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
		Dim oAssignedUsers As DataView = d.ExecuteDataView("sptProjectGetAssignedUsers")
		Dim drAssignedUser As DataRowView

		Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)
		For Each drAssignedUser In oAssignedUsers
			If DBBool(Request.Form("User" & drAssignedUser("UserKey"))) Then
				If Not IsDBNull(drAssignedUser("Email")) Then
					oSMTP.AddTo(drAssignedUser("Email"), OverrideNull(drAssignedUser("FirstName")) & " " & OverrideNull(drAssignedUser("LastName")))
					oSMTP.Subject = "File Update Notification"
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
					sMessage = sMessage & s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName") & " has updated " & moFile.FileName
					sMessage = sMessage & " to Project " & gsProjectNumber & " - " & gsProjectName
					sMessage = sMessage & "</td></tr>"

					' Users whose ClientVendorLogin is 0 get the file detail link, and all others
					' get the download link. Both links go through content_portal.aspx.
					If drAssignedUser("ClientVendorLogin") = 0 Then
						'Send link to open in content portal
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><a href=""" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_detail.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & """>Click here to view the file details</a></td></tr>"
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20' nowrap>Copy & paste this address into your browser if the above link does not work:<br />" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_detail.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & "</td></tr>"
					Else
						'Contact Vendor - Send link to download file
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><a href=""" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_download.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & """>Click here to download this file</a></td></tr>"
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20' nowrap>Copy & paste this address into your browser if the above link does not work:<br />" & BuildLink(EndsWith(GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../da/file_download.aspx&ProjectKey=" & glProjectKey & "&FileKey=" & mlFileKey, False) & "</td></tr>"
					End If

					' Comment sections are added only when non-empty, with CRLF line breaks turned
					' into <br> tags.
					If msNotificationComment.Length > 0 Then
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'>"
						sMessage = sMessage & Replace(msNotificationComment, vbCrLf, "<br>")
						sMessage = sMessage & "</td></tr>"
					End If

					If msVersionComments.Length > 0 Then
						sMessage = sMessage & "<tr><td class='formlabel' width='100%' height='20'><b>Version Comments</b><br>"
						sMessage = sMessage & Replace(msVersionComments, vbCrLf, "<br>")
						sMessage = sMessage & "</td></tr>"
					End If

					sMessage = sMessage & "</table></body></html>"

					oSMTP.SetHTMLBody(sMessage)
					' Recipients are cleared after each send so every message reaches only its own
					' user.
					oSMTP.SendMail("", "", 0L)
					' clear out the recipients collection so it is available for the next user
					oSMTP.Recipients.Clear()
				End If
			End If
		Next
	End Sub

End Class
End Namespace
