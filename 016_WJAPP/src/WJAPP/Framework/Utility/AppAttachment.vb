' Serves remote-object requests about file attachments kept on a company's file server: it builds
' download links, issues Amazon S3 upload form fields, and matches attachment rows in the database
' against the files actually on the server. Each public entry point first calls initRequest, which
' loads the inherited parms, response, companyKey and userKey, and then ends with setResponse or
' setResponseAccessDenied. All queries in a request share the inherited data object d, so each
' query clears its parameters before adding its own. syncAllAttachmentNames runs
' syncAttachmentNames once per company, through a new AppAttachment and a request built for that
' company's administrator.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Configuration


Namespace WJAPP.Framework.Utility

	Public Class AppAttachment
		Inherits RemoteObjectHandler

		'''<exclude/>
		Public Function downloadAttachment(ByVal request As ASObject) As ASObject
			' Primarily called via URLHandler

			If initRequest(request, True, False) Then
				Dim url As String = ""
				' A blank or missing AttachmentKey becomes 0, which skips the lookup and returns
				' an empty url.
				Dim key As Long = OverrideBlank(parms("AttachmentKey"), 0L, "")
				If key > 0 Then
					Dim path As String = ""
					Dim file As String = ""
					Dim fileId As String = ""

					'Get the WebDAV options parameter, if set
					Dim serverOptions As WebDAVServerOptions
					' Options passed with the request take precedence over the company's stored
					' server options.
					If (OverrideBlank(parms("optionsString"))).Length > 0 Then
						serverOptions = New WebDAVServerOptions(OverrideBlank(parms("optionsString")))
					Else
						'get company options
						serverOptions = f.GetWebDAVServerOptions(companyKey, 0L)
					End If

					'Get File and  Path
					d.RemoveParameters(False)
					d.AddParameter("@AttachmentKey", key, 0, 0)
					' The attachment row supplies the folder path, file name and any cached
					' FileID. A missing row, or a row owned by another company, is denied before
					' any link is built.
					Dim dr As DataRow = d.ExecuteDataRow("sptAttachmentGet")
					If Not dr Is Nothing Then
						path = OverrideNull(dr("Path"))
						file = OverrideNull(dr("FileName"))
						fileId = OverrideNull(dr("FileID"))
						Dim CompanyKey1 As Double = OverrideNull(dr("CompanyKey"))
						If CompanyKey1 <> companyKey Then
							Return setResponseAccessDenied() 'Wrong Company
						End If
					Else
						Return setResponseAccessDenied()
					End If

					' The server type decides how the link is formed. In the WebDAV case, path
					' "a/b" and file "x y.pdf" escape to "a%2Fb%2Fx%20y.pdf", and restoring "%2F"
					' gives "a/b/x%20y.pdf" under "attachments/". The "a" query value is the
					' encrypted string "0|" plus the company key.
					Select Case serverOptions.type
						Case WebDAV.ServerType.WebDAVRW, WebDAV.ServerType.WebDAVRO
							url = EndsWith(serverOptions.serverURL, "/") & "attachments/" & Uri.EscapeDataString(EndsWith(path, "/") & file).Replace("%2F", "/") & "?a=" & Encrypt("0|" & companyKey, True, False, False)
						Case WebDAV.ServerType.Box
							Dim box As New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, serverOptions, Nothing)
							' When no FileID is cached, it is resolved by finding the file inside
							' its folder under attachments. A found ID is saved, so later
							' downloads skip this lookup. If the folder or file is not found,
							' getDownloadLink still receives the blank ID.
							If OverrideBlank(fileId) = "" Then
								'get fileId
								Dim item As WebDAVListItem = box.getFolderByPath(box.pathEndsWith("attachments", False) & path, True)
								If Not item Is Nothing Then
									fileId = box.getFileID(item.id, file)
									If OverrideBlank(fileId) <> "" Then
										UpdateAttachmentFileID(key, fileId)
									End If
								End If
								url = box.getDownloadLink(fileId, False, False)
							Else
								url = box.getDownloadLink(fileId, False, False)
							End If
						Case WebDAV.ServerType.DropBox
							' The Dropbox case URL-encodes the whole relative path, slashes
							' included, unlike the WebDAV case.
							url = DropBoxWebDAV.downloadURL("attachments/" & System.Web.HttpContext.Current.Server.UrlEncode(EndsWith(path, "/") & file), serverOptions)
						' Amazon and every type value of 100 or above share the S3 download path.
						Case WebDAV.ServerType.Amazon, Is >= CType(100, WebDAV.ServerType)
							Dim s3 As AmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey, System.Web.HttpContext.Current.Server, serverOptions, Nothing)
							url = s3.getDownloadLink("attachments/" & EndsWith(path, "/") & file, False, False)
					End Select
				End If

				' url stays empty when the key is not positive or the server type matches no case.
				response("url") = url
				Return setResponse()
			Else
				Return response
			End If
		End Function

		'''<exclude/>
		Public Function createBoxAttachmentFolder(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) Then
				Dim box As New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, f.GetWebDAVServerOptions(companyKey, 0L), Nothing)
				' Creates the folder named by attachmentFolder on the company's Box server and
				' returns its ID.
				response("folderID") = box.createAttachmentFolder(OverrideBlank(parms("attachmentFolder")), True)
				Return setResponse()
			Else
				Return response
			End If
		End Function

		'''<exclude/>
		Public Function getAmazonSecurity(ByVal request As ASObject) As ASObject
			' Generate authorization form post fields for uploading files to Amazon S3.
			' Project key is optional, but required to check upload directory security

			If initRequest(request, True, False) Then
				Dim amazonKey As String = OverrideBlank(parms("amazonKey"))
				If amazonKey.EndsWith("/") And (amazonKey.Length > 1) Then
					amazonKey = amazonKey.Substring(0, amazonKey.Length - 1)
				End If

				Dim serverOptions As New WebDAVServerOptions(OverrideBlank(parms("serverOptions")))
				Dim s3 As AmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey, System.Web.HttpContext.Current.Server, serverOptions, Nothing)

				Dim uploadDirectory As String = amazonKey & "/" ' New key will be appended to requested directory
				Dim authFormPostFields As Dictionary(Of String, String) = s3.generatePresignedPostFields(uploadDirectory, 10)

				' The signed fields are written to response before the folder check below runs.
				response("amazonUploadURL") = s3.s3UploadURL
				response("v4Algorithm") = authFormPostFields("X-Amz-Algorithm")
				response("v4Credential") = authFormPostFields("X-Amz-Credential")
				response("v4Date") = authFormPostFields("X-Amz-Date")
				response("v4Policy") = authFormPostFields("Policy")
				response("v4Signature") = authFormPostFields("X-Amz-Signature")

				' check upload directory
				Dim uploadDirectoryAttachmentFolder As String = OverrideBlank(parms("fileName"))
				Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0L, "")
				' The directory check runs only when both a project key and a file name are given.
				' Otherwise the fields are returned unchecked.
				If projectKey > 0 And uploadDirectoryAttachmentFolder.Length > 0 Then
					Dim webDavInfo As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)
					Dim amazonPath As String = EndsWith(amazonKey, "/")
					' When the project has an S3 path prefix, the requested key must start with it
					' (ordinal, case-sensitive) or access is denied. The prefix is then removed
					' from amazonPath so that it can be compared with the project path.
					If webDavInfo("amazonPathPrefix").Length > 0 Then
						amazonPath = amazonPath.Replace(webDavInfo("amazonPathPrefix"), "")
						If Not amazonKey.StartsWith(CStr(webDavInfo("amazonPathPrefix")), StringComparison.Ordinal) Then
							Return setResponseAccessDenied() ' wrong project
						End If
					End If
					Dim w As AmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey,
	System.Web.HttpContext.Current.Server, response, projectKey,
	serverOptions,
	OverrideBlank(webDavInfo("projectNumber")), OverrideBlank(webDavInfo("projectName")),
	OverrideBlank(webDavInfo("clientID")), OverrideBlank(webDavInfo("clientName")), CShort(OverrideBlank(webDavInfo("projectFilesArchived"))))
					Dim projectPath As String = EndsWith(OverrideBlank(webDavInfo("projectPath")).ToLower, "/")
					' Both sides are lowercased for the comparison. For example, projectPath "p1/"
					' and amazonPath "p1/docs/" give folderPath "docs", which is used for the
					' security lookup and the listing.
					If amazonPath.ToLower.StartsWith(projectPath) Then
						Dim folderPath As String
						If (amazonPath.Length < projectPath.Length) Then
							folderPath = amazonPath
						Else
							folderPath = amazonPath.Substring(projectPath.Length).TrimEnd("/"c)
						End If
						Dim security As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, folderPath)
						' A user without the updateFile right may upload new names but not one
						' that matches an existing file ("resource") in the folder, compared
						' case-insensitively.
						If Not security.updateFile Then
							' test for same file name
							Dim items As Array = w.getFolderItems(folderPath, False, False)
							For Each item As ASObject In items
								If item("Type") = "resource" Then
									If OverrideBlank(item("Name")).ToLower = uploadDirectoryAttachmentFolder.ToLower() Then
										' do not disclose permission for file but deny directory
										Return setResponseAccessDenied() ' blocked by preferences (no file access)
									End If
								End If
							Next
						End If
					End If
				End If

				Return setResponse()
			Else
				Return response
			End If
		End Function


		'''<exclude/>
		Public Function syncBoxAttachments(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) Then
				Dim box As New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, f.GetWebDAVServerOptions(companyKey, 0L), Nothing)
				response("syncBoxAttachmentsSuccess") = box.syncAttachments()
				Return setResponse()
			Else
				Return response
			End If
		End Function


		'''<exclude/>
		Public Function syncAttachmentNames(ByVal request As ASObject) As ASObject
			' Primarily called via URLHandler

			If initRequest(request, True, False) Then
				Dim query As String = ""

				'Get the WebDAV options parameter, if set
				Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, 0L)
				' Box companies skip the per-file check: every attachment row of the company is
				' marked Verified = 3, and the method returns.
				If serverOptions.type = WebDAV.ServerType.Box Then
					query = "UPDATE tAttachment SET Verified = 3 WHERE CompanyKey = " & companyKey
					d.ExecNonQuery(CommandType.Text, query, True)
					Return setResponse()
				End If

				Dim sync As ASObject = CType(parms("sync"), ASObject)
				Dim AttDate As String = OverrideBlank(sync("AttDate"))
				' Without sync.AttDate, nothing is checked and an empty success is returned.
				If AttDate.Length = 0 Then
					Return setResponse()
				End If

				Dim w As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, response, serverOptions.optionsString)

				' Only unverified rows (Verified null or 0) added on or after AttDate are
				' examined.
				query = "SELECT * FROM tAttachment (NOLOCK) WHERE CompanyKey = " & companyKey.ToString &
				 " AND ISNULL(Verified, 0) = 0 AND DateAdded >= @AttDate"
				d.RemoveParameters(False)
				d.AddParameter("@AttDate", AttDate, 0, 0)
				Dim fileList As Array = getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, query), False)
				Dim AttachmentCount As Long = fileList.Length
				Dim RenameCount As Long = 0
				Dim Path As String
				Dim FileName As String
				' Verified codes set below: 1 means renamed to the server's name, 5 means the name
				' matched, 4 means a zero or missing size, and 2 means the path was empty or the
				' folder listing was empty.
				For Each fileInfo As Object In fileList
					Path = OverrideBlank(fileInfo("Path"))
					FileName = OverrideBlank(fileInfo("FileName"))
					Dim found As Boolean = False

					'Folder
					If Path.Length > 0 Then
						Dim items As Array = w.getFolderItems(EndsWith("attachments", "/") & Path, "", True, False)
						If items.Length > 0 Then
							Dim foundName As String
							' Each listed item updates every company row sharing this Path, so
							' with several files in a folder the last item's outcome stands.
							' RenameCount counts items, not rows; a folder holding two differently
							' named files adds 2.
							For Each item As ASObject In items
								' Check for a similar file name
								foundName = OverrideBlank(item("Name"))
								Dim foundSize As Integer = OverrideBlank(item("Size"), 0L, "")
								' A size of 0, or a missing size, is treated as the file not
								' existing.
								If foundSize > 0 Then
									If foundName.ToLower <> FileName.ToLower Then
										' Update filename in table
										query = "UPDATE tAttachment SET Verified = 1, FileName = @FileName WHERE CompanyKey = " & companyKey & " AND Path = @Path"
										d.RemoveParameters(False)
										d.AddParameter("@FileName", foundName, 0, 0)
										d.AddParameter("@Path", Path, 0, 0)
										d.ExecNonQuery(CommandType.Text, query, True)
										found = True
										RenameCount += 1
									Else
										' Name found and verified
										query = "UPDATE tAttachment SET Verified = 5 WHERE CompanyKey = " & companyKey & " AND Path = @Path"
										d.RemoveParameters(False)
										d.AddParameter("@Path", Path, 0, 0)
										d.ExecNonQuery(CommandType.Text, query, True)
										found = True
									End If
								Else
									' File does not exist
									query = "UPDATE tAttachment SET Verified = 4 WHERE CompanyKey = " & companyKey & " AND Path = @Path"
									d.RemoveParameters(False)
									d.AddParameter("@Path", Path, 0, 0)
									d.ExecNonQuery(CommandType.Text, query, True)
									found = True
								End If
							Next
						End If
					End If

					If Not found Then
						' Not found
						query = "UPDATE tAttachment SET Verified = 2 WHERE CompanyKey = " & companyKey & " AND Path = @Path"
						d.RemoveParameters(False)
						d.AddParameter("@Path", Path, 0, 0)
						d.ExecNonQuery(CommandType.Text, query, True)
					End If
				Next
				response("message") = "Updated " & RenameCount.ToString & " file names out of " & AttachmentCount.ToString & " attachments"
				Return setResponse()
			Else
				Return response
			End If
		End Function

		'''<exclude/>
		Public Function syncAllAttachmentNames(ByVal request As ASObject) As ASObject
			' Primarily called via URLHandler

			If initRequest(request, True, False) Then
				' The request must carry pw.PW equal to the fixed string, or nothing runs.
				If OverrideBlank(parms("pw")("PW")) <> "PASSWORD_PLACEHOLDER" Then
					Return setResponseAccessDenied()
				End If

				' Selects active companies that still have unverified attachments.
				Dim query As String = "SELECT DISTINCT a.CompanyKey FROM tAttachment a (NOLOCK) INNER JOIN tCompany c ON a.CompanyKey = c.CompanyKey " &
				 " WHERE c.Active = 1 AND ISNULL(a.Verified, 0) = 0"
				d.RemoveParameters(False)
				Dim companies As DataTable = d.ExecuteDataTable(CommandType.Text, query)
				If d.Populated Then
					Dim user As DataTable
					For Each company As DataRow In companies.Rows
						Dim cKey As Long = OverrideNull(company("CompanyKey"), 0L)
						query = "SELECT UserKey FROM tUser (NOLOCK) WHERE Active = 1 AND Administrator = 1 AND CompanyKey = " & cKey.ToString
						d.RemoveParameters(False)
						user = d.ExecuteDataTable(CommandType.Text, query)
						' Companies without an active administrator are skipped. Otherwise the
						' first returned administrator is used.
						If user.Rows.Count > 0 Then
							Dim uKey As Long = OverrideNull(user.Rows(0)("UserKey"), 0L)
							Dim attachments As New AppAttachment
							' A fresh request carries the company and user keys plus the caller's
							' sync parameter, so the inner initRequest runs under that company.
							Dim r As New RemoteObjectRequest(cKey, uKey)
							r.clearParams()
							r.addParam("sync", parms("sync"))
							' A failure in one company is swallowed so the loop continues. The
							' inner responses are not copied into this response.
							Try
								attachments.syncAttachmentNames(r)
							Catch ex As Exception
							End Try
						End If
					Next
				End If

				Return setResponse()
			Else
				Return response
			End If
		End Function

		Public Function updateFoldersPerProject(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) Then
				' WebDAVFileSync writes into this request's response. A positive result is
				' reported as an error whose text is that number.
				Dim sync As New WebDAVFileSync
				Dim result As Long = 0
				With sync
					.projectKey = parms("projectKey")
					.companyKey = companyKey
					.userKey = userKey
					.response = response
				End With
				result = sync.updateFoldersPerProject()
				If result > 0 Then
					appendError(CStr(result), "row", "", "")
				End If
				Return setResponse()
			Else
				Return response
			End If
		End Function
		Public Function updateFoldersPerCompany(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) Then
				' Same as the per-project update, but without a project key, so it works across
				' the whole company.
				Dim sync As New WebDAVFileSync
				Dim result As Long = 0
				With sync
					.companyKey = companyKey
					.userKey = userKey
					.response = response
				End With
				result = sync.updateFoldersPerCompany()
				If result > 0 Then
					appendError(CStr(result), "row", "", "")
				End If
				Return setResponse()
			Else
				Return response
			End If
		End Function
		Public Function getProjectKeyList(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) Then
				Dim sync As New WebDAVFileSync
				Dim result As DataTable = sync.getProjectKeyList()
				' The table from WebDAVFileSync is returned to the caller as data("list").
				data("list") = getArrayFromDataTable(result)
				Return setResponse()
			Else
				Return response
			End If
		End Function

		Public Function updateImageTag(ByVal request As ASObject) As ASObject
			If initRequest(request, True, False) Then
				Dim imageTag As String = OverrideBlank(parms("imageTag"))
				Dim attachmentKey As String = OverrideBlank(parms("attachmentKey"))

				Try
					d.RemoveParameters(False)
					d.AddParameter("@AttachmentKey", DBValue(attachmentKey), 0, 0)
					' The company check applies only when the attachment row exists. When no row
					' is found, the check is skipped and the tag update below still runs.
					Dim dr As DataRow = d.ExecuteDataRow("sptAttachmentGet")
					If Not dr Is Nothing Then
						Dim CompanyKey1 As Double = OverrideNull(dr("CompanyKey"))
						If CompanyKey1 <> companyKey Then
							Return setResponseAccessDenied() 'Wrong Company
						End If
					End If

					d.RemoveParameters(False)
					d.AddParameter("@AttachmentKey", DBValue(attachmentKey), 0, 0)
					d.AddParameter("@ImageTag", DBValue(imageTag), 0, 0)
					d.ExecNonQuery("sptAttachmentUpdateImageTag")
				Catch ex As Exception
					appendError(ex.Message, "row", "", "")
				End Try

				Return setResponse()
			Else
				Return response
			End If
		End Function

		''' <summary>
		''' Uses its own DAL instead of the inherited d, so calling it from downloadAttachment does
		''' not clear that method's parameters. It stores a Box file ID so later downloads of the
		''' attachment can skip the folder lookup.
		''' </summary>
		Public Sub UpdateAttachmentFileID(AttachmentKey As Long, FileID As String)
			Dim d As New DAL
			d.RemoveParameters(False)
			d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
			d.AddParameter("@FileID", FileID, 0, 0)
			d.ExecNonQuery("sptAttachmentUpdateFileID")
		End Sub
	End Class
End Namespace
