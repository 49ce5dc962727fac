' Receives uploaded files on a mobile page and routes them by the form field "type". Report and
' login logos must use this company's names. Avatars are saved to a temporary folder, then shrunk
' into the logos folder. Company and user menu backgrounds are stored under FileRoot, and company
' logos are renamed per company. Any other type is saved under report_files. Only the first file
' of the upload is used, and rejected input is reported through appendError.
Imports System.Web
Imports System.IO
Imports System.Drawing

Namespace WJAPP.Modules.Common
Partial Public Class fileUpload
	Inherits Framework.MobilePage

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			If initRequest(True) Then

				Dim uploadFiles As HttpFileCollection = Request.Files

				' A missing or unrecognised type falls to the Else branch and is saved as a
				' temporary file.
				Select Case u.OverrideBlank(Request.Form("type")).ToLower
					Case "reportlogo"
						' All companies share the logos folder, so a report or login logo takes only this company's names,
						' the ones the remove calls delete: ReportLogo<companyKey>, ReportLogo<companyKey>-<GL company key>
						' and LargeLogo<companyKey>.
						Dim logoName As String = IO.Path.GetFileNameWithoutExtension(u.OverrideBlank(Request.Form("uploadFileName"), uploadFiles(0).FileName)).ToLower
						' For company 42, "ReportLogo42.png", "LargeLogo42.jpg" and
						' "reportlogo42-7.png" pass. "reportlogo42-x.png" fails, because the Like
						' pattern needs a digit right after the hyphen.
						If logoName <> "reportlogo" & companyKey AndAlso logoName <> "largelogo" & companyKey AndAlso Not logoName Like "reportlogo" & companyKey & "-#*" Then
							appendError("Invalid File Name", "", 0L, "")
						ElseIf u.GetAppSetting("CommonFilePath").Length = 0 AndAlso u.GetAppSetting("LogoFolder").Length = 0 AndAlso u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
							Response.Write(writeFile(uploadFiles, Server.MapPath("../logos").Replace("WJAPP", "dorlemex1053")))
						Else
							Response.Write(writeFile(uploadFiles, u.LogosFolder()))
						End If
					Case "avatar"
						' The temp file must be saved first, because makeAvatar reads it from the
						' same report_files subfolder and then deletes it.
						writeTempFile(uploadFiles)
						makeAvatar(Request.Form("folder"), uploadFiles(0).FileName, u.OverrideBlank(Request.Form("userKey"), userKey, ""))
					Case "companymenu"
						writeFile(uploadFiles, u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "\backgroundImages\company")
					Case "companylogo"
						' For company 42, an upload named "a.png" is stored as "42small." followed
						' by whatever u.FileExtension returns, and the name is returned in data.
						Dim fileName As String = companyKey & "small." & u.FileExtension(uploadFiles(0).FileName)
						Response.Write(writeFile(uploadFiles, u.LogosFolder(), fileName))
						data("fileName") = fileName
					Case "usermenu"
						writeFile(uploadFiles, u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "\backgroundImages\user_" & userKey)
					Case Else
						writeTempFile(uploadFiles)
				End Select
			End If
		Catch ex As Exception
			Response.Write(ex.Message)
		End Try
	End Sub

	Private Function writeFile(ByVal MyFileCollection As HttpFileCollection, ByVal folderName As String, Optional ByVal fileName As String = "") As String
		' The name is taken from the fileName argument, then the uploadFileName form field, then
		' the uploaded file's own name. GetFileName drops any folder part.
		fileName = IO.Path.GetFileName(u.OverrideBlank(fileName, u.OverrideBlank(Request.Form("uploadFileName"), MyFileCollection.Item(0).FileName)))
		Dim wildCard As String = IO.Path.GetFileNameWithoutExtension(fileName) & ".*"
		If u.allowedFileType(fileName, "|jpg|jpeg|png|gif|csv|ofx|qbo|qfx|txt|xml|ics|", "aspx|asp|exe|dll") Then
			If Not IO.Directory.Exists(folderName) Then IO.Directory.CreateDirectory(folderName)
			Dim fileNamePath As String = folderName & "\" & wildCard
			' Every file with the same base name is deleted first, so uploading "ReportLogo42.png"
			' also removes an older "ReportLogo42.jpg".
			For Each existingFile As String In IO.Directory.GetFiles(folderName, wildCard)
				IO.File.Delete(existingFile)
			Next
			MyFileCollection.Item(0).SaveAs(folderName & "\" & fileName)
			' Returns the saved path, or "" when the file type is rejected.
			Return folderName & "\" & fileName
		Else
			appendError("Invalid File Type", "", 0L, "")
			Return ""
		End If
	End Function

	Private Sub writeTempFile(ByVal MyFileCollection As HttpFileCollection)
		Dim reportPath = Server.MapPath("~/report_files")
		Dim folderRef As String = u.OverrideBlank(Request.Form("folder"))
		' An empty folder field means report_files itself. A ResolveUnderRoot result of "" is
		' treated as a folder outside that root and rejected.
		Dim folderName As String = If(folderRef.Length = 0, reportPath, u.ResolveUnderRoot(reportPath, folderRef))
		If folderName.Length = 0 Then
			appendError("Invalid Folder", "", 0L, "")
			Return
		End If
		' FileInfo.Name keeps only the last part of a client name that includes a path.
		Dim fileName = New FileInfo(MyFileCollection.Item(0).FileName).Name
		If u.allowedFileType(fileName, "|jpg|jpeg|png|gif|csv|ofx|qbo|qfx|txt|xml|ics|", "aspx|asp|exe|dll") Then
			If Not IO.Directory.Exists(folderName) Then IO.Directory.CreateDirectory(folderName)
			MyFileCollection.Item(0).SaveAs(folderName & "\" & fileName)
		Else
			appendError("Invalid File Type", "", 0L, "")
		End If
	End Sub

	Private Sub makeAvatar(path As String, filename As String, key As Long, Optional type As String = "User")
		filename = New FileInfo(filename).Name
		Dim reportPath = Server.MapPath("~/report_files")
		Dim UserLogoFolder = u.LogosFolder()
		Dim folderName As String = u.ResolveUnderRoot(reportPath, u.OverrideBlank(path))
		' The folder must lie strictly below report_files, because it is deleted after the resize
		' and report_files itself must never be removed.
		If folderName.TrimEnd("\"c).Length <= IO.Path.GetFullPath(reportPath).TrimEnd("\"c).Length Then
			Return
		End If
		' Changing another user's avatar needs the adminemployee right on that tUser record.
		If key <> userKey AndAlso permissions.checkAccess(companyKey, "tUser", key, "adminemployee") = False Then
			appendError("Access Denied", "", 0L, "")
			Return
		End If

		Dim FullPath As String = u.EndsWith(folderName, "\") & filename
		Try
			If IO.File.Exists(FullPath) Then
				Using myBitmap As New Bitmap(FullPath)
				' From this page type is always "User", which gives a fixed 50 by 50 image without
				' keeping the aspect ratio.
				Dim maxWidth As Integer = IIf(type = "Company", myBitmap.Width, 50)
				Dim maxHeight As Integer = IIf(type = "Company", myBitmap.Height, 50)
				If type = "Company" Then
					filename = type.ToLower & key.ToString & ".jpg"
					Dim myRatio As Double = maxWidth / maxHeight
					' Company logos keep their ratio within 225 by 170. For example, 200 by 400
					' has ratio 0.5, so the height is capped at 170 and the width becomes 85.
					If maxWidth > 225 Then
						maxWidth = 225
						maxHeight = maxWidth / myRatio
					End If
					If maxHeight > 170 Then
						maxHeight = 170
						maxWidth = maxHeight * myRatio
					End If
					d.RemoveParameters(False)
					d.AddParameter("@CustomLogo", filename, 0, 0)
					d.AddParameter("@CompanyKey", key, 0, 0)
					d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET CustomLogo = @CustomLogo WHERE CompanyKey = @CompanyKey", True)
				Else
					filename = "avatar" & type & key.ToString & ".jpg"
				End If
				Using myBitmapResized As New Bitmap(maxWidth, maxHeight)
				Using myGraphic As Graphics = Graphics.FromImage(myBitmapResized)
				myGraphic.DrawImage(myBitmap, 0, 0, myBitmapResized.Width + 1, myBitmapResized.Height + 1)
				End Using
				If IO.File.Exists(u.EndsWith(UserLogoFolder, "\") & filename) Then IO.File.Delete(u.EndsWith(UserLogoFolder, "\") & filename)
				myBitmapResized.Save(u.EndsWith(UserLogoFolder, "\") & filename, System.Drawing.Imaging.ImageFormat.Jpeg)
				myBitmap.Dispose()
				myBitmapResized.Dispose()
				End Using
				End Using

				' Directory.Delete without recursion throws when other files remain in the folder,
				' and the error is then reported as "-2".
				IO.File.Delete(FullPath)
				IO.Directory.Delete(folderName)
			End If
		Catch ex As Exception
			appendError("-2", "", 0L, "")
		End Try
	End Sub

End Class
End Namespace
