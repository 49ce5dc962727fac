' Code-behind for the attachment upload frame of one entity. On GET it reads the entity from the
' query string and fills the protected fields for the form: target URL, folder, and for the Amazon
' server types a key, policy and signature. On POST it lists the files now in the posted folder,
' renames any Amazon file whose name differs from its safe form, and inserts each listed file
' through sptAttachmentInsertWebDav. The company's WebDAV options, loaded first, choose the branch
' in both cases.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.u
Imports com.TheSilentGroup.Fluorine

Namespace CommonPages
Partial Public Class webDAV_attachment_add
    Inherits Page
    Protected url As String
    Protected attachmentFolder As String = ""
    Protected formOnSubmit As String = ""
    ''' <summary>
    ''' These defaults serve the plain form post. The Box branch clears formTarget, uses a "button"
    ''' type, and sets boxUpload() as the submit handler.
    ''' </summary>
    Protected formTarget As String = "uploadFrame"
    Protected uploadButtonType As String = "submit"
    Protected msPostActionField As String = ""
    Protected msPostActionValue As String = ""
    Protected mbRefreshCaller As Boolean
    Protected opt As WebDAVServerOptions
    Protected onSubmit As String = "formSubmit()"
    Protected folderPath As String = ""
    Protected folderID As String = ""
    Protected entity As String = ""
    Protected entityKey As String = ""
    ''' <summary>
    ''' Set only when either Amazon flag is on, and both Amazon branches depend on it.
    ''' </summary>
    Protected amazonWD As AmazonWebDAV
    Protected key As String = ""
    Protected policy As String = ""
    Protected signature As String = ""
    Protected amazonRedirect As String = ""
    Protected boxAccessToken As String = ""


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ClientVendorAllowed = True
        InitPage()

        opt = f.GetWebDAVServerOptions(s.CompanyKey)

        If opt.isAmazon Or opt.isDORLEMEXAmazon Then
            amazonWD = AmazonWebDAV.getAmazonWD(s.UserKey, s.CompanyKey, Server, opt)
        End If
        ' A POST is treated as the callback after an upload has finished, so it records files
        ' instead of preparing the form.
        If System.Web.HttpContext.Current.Request.HttpMethod.ToUpper = "POST" Then 'a normal file upload, not from box.com
            folderPath = OverrideBlank(Request.Form("folderPath"))
            folderID = OverrideBlank(Request.Form("folderID"))
            entity = OverrideBlank(Request.Form("entity"))
            entityKey = OverrideBlank(Request.Form("entityKey"))
            Dim aryBoxAttachments As Array

			Select Case opt.type
				Case WebDAV.ServerType.Box
					Dim box As New BoxWebDav(s.UserKey, s.CompanyKey, Server, opt)
					' Box lists the folder by its ID, while the other types list it by path.
					aryBoxAttachments = box.getFolderItems(box.formatPath("", folderID))
				Case WebDAV.ServerType.Mac, WebDAV.ServerType.[Nothing]
					Dim mac As New MacWebDAV(s.UserKey, s.CompanyKey, Server, opt)
					aryBoxAttachments = mac.getAttachmentList(folderPath)
				' Types of 100 and above are the DORLEMEX servers on AWS, the same as the GET
				' branch.
				Case WebDAV.ServerType.Amazon, Is >= 100
					aryBoxAttachments = amazonWD.getAttachments(folderPath)
			End Select
			For Each boxAttachment As ASObject In aryBoxAttachments
				If opt.isAmazon Or opt.isDORLEMEXAmazon Then
					' The file is renamed only when its name differs from safeFileName's result.
					' The insert still passes the listed name together with the useSafeFileName
					' flag.
					If boxAttachment("Name") <> WebDAV.safeFileName(CStr(boxAttachment("Name")), opt) Then
						amazonWD.renameFile(amazonWD.pathEndsWith("attachments") & amazonWD.pathEndsWith(folderPath) & boxAttachment("Name"), WebDAV.safeFileName(CStr(boxAttachment("Name")), opt))
					End If
				End If
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", s.CompanyKey)
				d.AddParameter("@AssociatedEntity", entity)
				d.AddParameter("@EntityKey", entityKey)
				d.AddParameter("@AddedBy", s.UserKey)
				d.AddParameter("@FileName", OverrideBlank(boxAttachment("Name")))
				d.AddParameter("@Comments", DBNull.Value)
				d.AddParameter("@Path", folderPath)
				d.AddParameter("@FileID", DBValue(OverrideBlank(boxAttachment("ID"))))
				d.AddParameter("@SafeFileName", opt.useSafeFileName)
				d.ExecNonQuery("sptAttachmentInsertWebDav")
			Next
		Else
			'otherwise just a standard page load.  Get the info we need to open this Frame!
			entity = OverrideBlank(Request.QueryString("AssociatedEntity"))
			entityKey = OverrideBlank(Request.QueryString("EntityKey"))
			' The post-action field name defaults to "PostAction" when PAF is absent.
			msPostActionField = OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = OverrideBlank(Request.QueryString("PA"))
			attachmentFolder = WebDAV.getAttachmentFolder(entity, entityKey)

			Select Case opt.type
				Case WebDAV.ServerType.Mac, WebDAV.ServerType.[Nothing]
					url = u.EndsWith(opt.serverURL) & "attachments/" & attachmentFolder & "?a=" & s.Authentication & "&us=true"
					folderPath = attachmentFolder
				Case WebDAV.ServerType.Box
					onSubmit = ""
					folderPath = "attachments/" & attachmentFolder
					Dim box As New BoxWebDav(s.UserKey, s.CompanyKey, System.Web.HttpContext.Current.Server, opt)
					folderID = box.createAttachmentFolder(attachmentFolder)
					'check callback api call for attachments and assets folders
					If folderID = "-1" Then
						Dim browser As New FileBrowser
						Dim remoteRequest = New RemoteObjectRequest(s.CompanyKey, s.UserKey)
						With remoteRequest
							.clearParams()
							.addParam("webDAVServerOptions", opt.optionsString)
							.addParam("path", folderPath)
						End With
						Dim folderResponse As ASObject
						folderResponse = browser.getFolder(remoteRequest)
						folderID = OverrideBlank(folderResponse("folderID"))
					End If
					url = ""
					formOnSubmit = "boxUpload()"
					' folderPath drops the "attachments/" prefix again once the Box folder ID is
					' known.
					folderPath = attachmentFolder
					formTarget = ""
					uploadButtonType = "button"
					boxAccessToken = box.getCurrentAccessCode()
				Case WebDAV.ServerType.Amazon 'Public AWS WebDAV server
					url = "https://" & amazonWD.URL & "/" & amazonWD.bucketName
					key = "attachments/" & attachmentFolder
					folderPath = attachmentFolder
					' The policy and signature are computed for this exact key.
					Dim policyInfo As AmazonPolicy = amazonWD.calcAmazonPolicy(key)
					policy = policyInfo.policy
					signature = policyInfo.signature
				Case Is >= 100 'DORLEMEX WebDAV server running on AWS
					' DORLEMEX uses a bucket-first host name, and its key starts with the server's
					' path prefix.
					url = "https://" & amazonWD.bucketName & "." & amazonWD.URL
					' The cast requires amazonWD to be a DORLEMEXAmazonWebDAV whenever the type is
					' 100 or more.
					key = u.EndsWith(DirectCast(amazonWD, DORLEMEXAmazonWebDAV).pathPrefix, "/") & "attachments/" & attachmentFolder
					folderPath = attachmentFolder
					Dim policyInfo As AmazonPolicy = amazonWD.calcAmazonPolicy(key)
					policy = policyInfo.policy
					signature = policyInfo.signature
			End Select
		End If
	End Sub

End Class
End Namespace
