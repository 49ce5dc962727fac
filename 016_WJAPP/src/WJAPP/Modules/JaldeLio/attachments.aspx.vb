' Serves and accepts file attachments on the admin site, after requiring the AdminSite setting to
' be "1" and positive user and company keys. A request with Download=1 looks up the attachment row
' by key and streams the stored file inline. Any other request takes the first posted file,
' sanitizes its name with safeFileName and rejects it through blockedExtension. It then stores the
' file either as a release file under ReleaseFilePath\ReleaseID, inside a database transaction, or
' as an entity attachment in a folder named after the new attachment key. The new key is written
' back as the response body, and exceptions are appended to a log file by writemsg.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace WJAPP.Modules.JaldeLio
	Public Class attachments
		Inherits WJAPP.Framework.MobilePage

		''' <summary>
		''' Matched against the lowercased extension after trailing dots and spaces are trimmed, so
		''' ".ASPX" and "x.aspx." both count as blocked.
		''' </summary>
		Private Shared ReadOnly BLOCKED_EXTENSIONS As String() = New String() {
	".aspx", ".ashx", ".asmx", ".asax", ".ascx", ".axd", ".svc", ".config",
	".cshtml", ".vbhtml", ".asp", ".shtml", ".cer", ".soap", ".rem", ".php"
}

		Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			readAuthentication("")
			If u.GetAppSetting("AdminSite") <> "1" OrElse userKey <= 0 OrElse companyKey <= 0 Then
				Response.StatusCode = 401
				Response.End()
				Exit Sub
			End If

			Try
				'Download
				If u.OverrideBlank(Request.QueryString("Download"), 0L, "") = 1 Then
					Dim AttachmentKey As Long = u.OverrideBlank(Request.QueryString("AttachmentKey"), 0L, "")
					If AttachmentKey = 0 Then
						Response.Write("Invalid File")
						Exit Sub
					End If
					d.RemoveParameters(False)
					d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
					Dim attachment As DataRow = d.ExecuteDataRow("sptAttachmentGet")
					If d.Populated Then
						' Files sit in a folder named after the attachment key; for example, key
						' 42 with FileName report.pdf maps to AttachmentFilePath\42\report.pdf. If
						' the row or the file is missing, the response body stays empty.
						Dim FilePath As String = u.GetAppSetting("AttachmentFilePath") & "\" & AttachmentKey & "\" & attachment("FileName")
						Dim oFInfo As FileInfo = New FileInfo(FilePath)
						If oFInfo.Exists Then
							Dim fStream = oFInfo.OpenRead()
							' The buffer's upper bound is Length - 1, so it holds exactly Length
							' bytes, and a single Read call fills it.
							Dim fileBinary(fStream.Length - 1) As Byte
							Dim Writtenbytes As Long = fStream.Read(fileBinary, 0, fStream.Length)
							fStream.Close()
							Response.ClearContent()
							Response.Buffer = True
							Response.ContentType = u.MimeType(u.FileExtension(attachment("FileName")))
							Response.AddHeader("Content-Length", oFInfo.Length)
							' An inline disposition asks the browser to display the file instead
							' of saving it, while still suggesting the stored name.
							Response.AddHeader("Content-Disposition", "inline; filename=""" & attachment("FileName") & """")
							Response.BinaryWrite(fileBinary)
							Response.Flush()
							Response.Close()
							Response.End()
						End If
					End If
				Else
					Dim oFile As System.Web.HttpFileCollection
					oFile = Request.Files

					' Only the first posted file, oFile(0), is used; with no file posted that
					' index fails and the outer Catch logs the exception.
					Dim Entity As String = u.OverrideBlank(Request.Form("Entity"))
					Dim EntityKey As Long = u.OverrideBlank(Request.Form("EntityKey"), 0L, "")
					' The name is sanitized before the extension check, so the check and the
					' stored file use the same name.
					Dim fileName As String = safeFileName(oFile(0).FileName)
					Dim AttachmentKey As Long
					Dim releaseFile As Boolean = u.OverrideBlank(Request.Form("release"), False, "")

					If blockedExtension(fileName) Then
						Response.Write("Invalid File")
						Exit Sub
					End If

					If releaseFile Then
						Dim ReleaseID As String = u.OverrideBlank(Request.Form("ReleaseID"))
						Dim ReleaseType As Long = u.OverrideBlank(Request.Form("ReleaseType"), 0L, "")
						Dim InstallOrder As Long = u.OverrideBlank(Request.Form("InstallOrder"), 0L, "")
						' ReleaseID must be 1 to 50 letters, digits, dots, underscores or hyphens
						' with no "..", and ResolveUnderRoot must return a path for
						' ReleaseID\fileName under the release root; otherwise an error is
						' recorded and nothing is written.
						If Not Regex.IsMatch(ReleaseID, "^[A-Za-z0-9._-]{1,50}$") OrElse ReleaseID.Contains("..") OrElse u.ResolveUnderRoot(u.GetAppSetting("ReleaseFilePath"), ReleaseID & "\" & fileName).Length = 0 Then
							u.ErrorAdd("Invalid release ID")
							Exit Sub
						End If
						Dim FilePath As String = u.EndsWith(u.GetAppSetting("ReleaseFilePath"), "\") & ReleaseID
						FilePath = u.EndsWith(FilePath, "\")
						' ErrorCount also picks up any earlier errors, so any recorded error stops
						' the request before database work begins.
						If u.FileExists(FilePath & fileName, True) Then u.ErrorAdd("A file with this name already exists for this release")
						If u.ErrorCount > 0 Then Exit Sub
						' The row is inserted before the file is saved; a failed SaveAs rolls the
						' row back, and the commit happens only after the save succeeds.
						d.BeginTransaction()
						d.RemoveParameters(False)
						d.AddParameter("@ReleaseKey", SqlDbType.Int, 16, u.DBValue(EntityKey), 0, 0)
						d.AddParameter("@FileName", SqlDbType.VarChar, 300, u.DBValue(fileName), 0, 0)
						d.AddParameter("@Type", SqlDbType.SmallInt, 16, u.DBValue(ReleaseType), 0, 0)
						d.AddParameter("@InstallOrder", SqlDbType.Int, 16, u.DBValue(InstallOrder), 0, 0)
						d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
						d.ExecNonQuery("sptReleaseFilesInsert")
						If d.ErrorCount = 0 Then
							' A negative return means the procedure refused the insert; only -1
							' gets a message, and in every refused case AttachmentKey stays 0.
							If d.ReturnValue < 0 Then
								If d.ReturnValue = -1 Then
									u.ErrorAdd("This value could not be added")
								End If
								d.RollbackTransaction()
							Else
								Try
									oFile(0).SaveAs(FilePath & fileName)
								Catch ex As Exception
									d.RollbackTransaction()
									u.ErrorAdd("The file could not be saved")
									Exit Sub
								End Try
								' The new key is read from the output parameter before the commit.
								AttachmentKey = d.GetParameterValue("@oIdentity")
								d.CommitTransaction()
							End If
						Else
							d.RollbackTransaction()
						End If
					Else
						' Entity attachments need both an entity name and a nonzero key; otherwise
						' nothing is stored and 0 is written back.
						If Entity.Length > 0 And EntityKey <> 0 Then
							d.RemoveParameters(False)
							d.AddParameter("@FileName", CObj(fileName), 0, 0)
							d.AddParameter("@Entity", CObj(Entity), 0, 0)
							d.AddParameter("@EntityKey", EntityKey, 0, 0)
							d.AddParameter("@FileSize", CLng(oFile(0).ContentLength), 0, 0)
							d.AddIdentity("@oIdentity")
							d.ExecNonQuery("sptAttachmentInsert")
							' No transaction wraps this insert, so the row stays even if the key's
							' folder check fails and the file is not saved.
							AttachmentKey = d.GetIdentity("@oIdentity")
							If u.FolderExists(u.GetAppSetting("AttachmentFilePath") & "\" & AttachmentKey, True) Then
								oFile(0).SaveAs(u.GetAppSetting("AttachmentFilePath") & "\" & AttachmentKey & "\" & fileName)
							End If
						End If
					End If
					Response.Write(AttachmentKey)
				End If
			Catch exp As Exception
				writemsg(exp.Message)
			End Try
		End Sub

		''' <summary>
		''' Appends a timestamped line to msg.wjlog in the parent folder of the page; errors while
		''' writing are ignored.
		''' </summary>
		Private Sub writemsg(message As String)
			Dim sw As StreamWriter = New StreamWriter(u.EndsWith(Server.MapPath("../"), "\") & "msg.wjlog", True)
			Try
				sw.WriteLine(Now.ToString & " " & message)
				sw.Close()
			Catch

			End Try
		End Sub

		Private Shared Function blockedExtension(fileName As String) As Boolean
			Return Array.IndexOf(BLOCKED_EXTENSIONS, Path.GetExtension(fileName.TrimEnd("."c, " "c)).ToLowerInvariant()) >= 0
		End Function

		Private Shared Function safeFileName(fileName As String) As String
			' Every character other than letters, digits, underscore, dot and hyphen becomes "_";
			' for example, "my file (1).pdf" becomes "my_file__1_.pdf" before dot runs are
			' collapsed.
			Return replaceMultipleDots(Regex.Replace(fileName, "[^a-zA-Z0-9_.-]", "_"))
		End Function

		'Collapse the first run of consecutive periods, and any run of the same length, into a single period
		Private Shared Function replaceMultipleDots(fileName As String) As String
			' Worked example: "a..b....c" has its first run at index 1 with length 2, so
			' Replace("..", ".") turns it into "a.b..c", and the four-dot run becomes two dots.
			Dim firstDotIndex As Integer = fileName.IndexOf("..")
			If firstDotIndex < 0 Then Return fileName
			Dim dotRunEnd As Integer = fileName.Length
			For i As Integer = firstDotIndex To fileName.Length - 1
				If fileName.Substring(i, 1) <> "." Then
					dotRunEnd = i
					Exit For
				End If
			Next
			Dim replaceLength As Integer = dotRunEnd - firstDotIndex
			Dim replacement As String = New String("."c, replaceLength)
			Return fileName.Replace(replacement, ".")
		End Function
	End Class
End Namespace
