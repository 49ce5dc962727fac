' Helper routines that turn codes into display labels, look up user, company and account names
' through stored procedures, and build small JavaScript snippets for pages. The larger part keeps
' attachment rows and their stored files in step across Amazon, Box and other WebDAV servers. It
' also checks passwords against a company's policy and checks dates against company block-out
' events. Most methods share the class member d and call RemoveParameters before adding their own
' parameters. DeleteAttachments and CopyAttachments list rows with their own DAL, so the per-item
' methods, which reset the shared d, do not disturb the view being looped over.
Imports System.Data.SqlClient

Imports System.IO
Imports System.Text.RegularExpressions
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports DDay.iCal
Imports DDay.iCal.Extensions
Imports DDay.iCal.Extensions.MSExchange
Imports DDay.iCal.Extensions.Outlook
Imports EWSoftware.PDI
Imports EWSoftware.PDI.Data
Imports nsoftware.IPWorksSSL
Imports System.DirectoryServices
Imports System.Text.RegularExpressions.Regex
Imports Aspose.Pdf
Imports Aspose.Pdf.Generator
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Dynamic
Imports System.Net.Mail
Imports System.Web.Http
Imports System.Web.UI
Imports nsoftware.IPWorks
Imports nsoftware.InPay
Imports com.DnBNetConnect.www.DirectConnect
Imports GALTEVIO.Framework.Functions.VendorMatchKey
Imports System.Web
Imports System.Runtime.CompilerServices
Imports WebsitesScreenshot
Imports Newtonsoft
Imports nsoftware.IPWorksWeb
Imports com.TheSilentGroup.Fluorine

Partial Public Class Functions

	''' <summary>
	''' Maps each GLAccountType member to its display label; a value outside the listed cases falls
	''' through the Select and gets "No Type".
	''' </summary>
	Public Function GLAccountTypeName(ByVal iAccountType As GLAccountType) As String
		Select Case iAccountType
			Case GALTEVIO.Framework.GLAccountType.Bank : Return "Bank"
			Case GALTEVIO.Framework.GLAccountType.AR : Return "Accounts Recievable"
			Case GALTEVIO.Framework.GLAccountType.CurrentAsset : Return "Current Asset"
			Case GALTEVIO.Framework.GLAccountType.FixedAsset : Return "Fixed Asset"
			Case GALTEVIO.Framework.GLAccountType.OtherAsset : Return "Other Asset"
			Case GALTEVIO.Framework.GLAccountType.AP : Return "Accounts Payable"
			Case GALTEVIO.Framework.GLAccountType.CurrentLiability : Return "Current Liability"
			Case GALTEVIO.Framework.GLAccountType.LongTermLiability : Return "Long Term Liability"
			Case GALTEVIO.Framework.GLAccountType.EquityNoClose : Return "Equity - Does not Close"
			Case GALTEVIO.Framework.GLAccountType.EquityClose : Return "Equity - Closes"
			Case GALTEVIO.Framework.GLAccountType.RetainedEarnings : Return "Retained Earnings"
			Case GALTEVIO.Framework.GLAccountType.Income : Return "Income"
			Case GALTEVIO.Framework.GLAccountType.IncomeOther : Return "Other Income"
			Case GALTEVIO.Framework.GLAccountType.COGS : Return "Cost of Goods Sold"
			Case GALTEVIO.Framework.GLAccountType.Expenses : Return "Expenses"
			Case GALTEVIO.Framework.GLAccountType.ExpensesOther : Return "Other Expenses"
		End Select
		Return "No Type"
	End Function

	''' <summary>
	''' Returns -1 unless validation.row("details") is a non-empty array and the project named by
	''' its first element's ProjectKey yields a row; only that first detail row is consulted.
	''' </summary>
	Public Function getGLCompanyFromFirstRowProject(ByRef validation As Validation) As Long
		'Get the first project from validation
		Dim compKey As Long = -1
		With validation
			If Not .row("details") Is Nothing Then
				If TypeOf (.row("details")) Is Array AndAlso CType(.row("details"), Array).Length > 0 Then
					Dim row As ASObject
					row = .row("details")(0)
					' The project key is resolved through ValidProjectNumber with the validation's
					' company key before the project row is fetched.
					Dim projKey As Long = ValidProjectNumber(.companyKey, row("ProjectKey"), -1, 0)
					Dim prj = GetProjectRow(projKey)
					If Not IsNothing(prj) Then
						' A blank GLCompanyKey on the project is given -1 here, so callers see the
						' same value as for a missing project.
						compKey = u.OverrideBlank(prj("GLCompanyKey"), -1, "")
					End If
				End If
			End If
		End With
		Return compKey
	End Function

	''' <summary>
	''' Returns a script block that closes the current browser window when written into a page.
	''' </summary>
	Public Function CloseScript() As String
		Return "<script language=javascript>window.close();</script>"
	End Function

	''' <summary>
	''' Wraps the given JavaScript text in a script element as is; the caller supplies a complete
	''' statement.
	''' </summary>
	Public Function Script(ByVal FunctionCall As String) As String
		Return "<script language=javascript>" & FunctionCall & "</script>"
	End Function

	''' <summary>
	''' Submits the named form in the opener window before closing this one, so the parent page
	''' posts back and refreshes; sFormName must match a form name in the opener's document.
	''' </summary>
	Public Function CloseScript(ByVal sFormName As String) As String
		Dim sScr As String = "<script language=javascript>"
		sScr = sScr & "window.opener.document." & sFormName & ".submit();"
		sScr = sScr & "window.close();</script>"
		Return sScr
	End Function

	''' <summary>
	''' Joins FirstName and LastName with a single space, so a user with only a first name gets a
	''' trailing space; the key guard returns an empty string without calling the procedure.
	''' </summary>
	Public Function UserName(ByVal UserKey As Long) As String
		If u.OverrideBlank(UserKey, 0, "") = 0 Then Return ""
		Dim row As DataRow
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", UserKey, 0, 0)
		row = d.ExecuteDataRow("sptUserGetBasicInfo")
		If d.Populated Then
			Return u.OverrideNull(row("FirstName")) & " " & u.OverrideNull(row("LastName"))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Same pattern as UserName: guard the key, run sptCompanyGet, and return an empty string when
	''' d.Populated is false.
	''' </summary>
	Public Function CompanyName(ByVal CompanyKey As Long) As String
		If u.OverrideBlank(CompanyKey, 0, "") = 0 Then Return ""
		Dim row As DataRow
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
		row = d.ExecuteDataRow("sptCompanyGet")
		If d.Populated Then
			Return u.OverrideNull(row("CompanyName"))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Maps the stored item type codes 0 to 3 to labels; any other code shows as "???".
	''' </summary>
	Public Function ItemTypeName(ByVal ItemType As Short) As String
		Select Case ItemType
			Case 0 : Return "Purchased"
			Case 1 : Return "Print"
			Case 2 : Return "Broadcast"
			Case 3 : Return "Expense Report"
			Case Else : Return "???"
		End Select
	End Function

	''' <summary>
	''' Style 1 (the default) returns the account name, Style 2 returns number and name as in "1000
	''' - Cash", and any other Style returns just the account number.
	''' </summary>
	Public Function AccountName(ByVal GLAccountKey As Long, Optional ByVal Style As Short = 1) As String
		If u.OverrideBlank(GLAccountKey, 0, "") = 0 Then Return ""
		Dim row As DataRow
		d.RemoveParameters(False)
		d.AddParameter("@GLAccountKey", GLAccountKey, 0, 0)
		row = d.ExecuteDataRow("sptGLAccountGet")
		If d.Populated Then
			If Style = 1 Then
				Return u.OverrideNull(row("AccountName"))
			ElseIf Style = 2 Then
				Return u.OverrideNull(row("AccountNumber")) & " - " & u.OverrideNull(row("AccountName"))
			Else
				Return u.OverrideNull(row("AccountNumber"))
			End If
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Emits a JavaScript sort handler that toggles a hidden field and submits the first form.
	''' Clicking field "Name" sets the value to "Name"; clicking "Name" again finds a match and sets
	''' "Name DESC"; a third click compares "Name DESC" with "Name", finds no match and resets it to
	''' "Name".
	''' </summary>
	Public Function SortScript(ByVal sFuncName As String, ByVal HiddenFieldName As String) As String
		Dim sScr As String = "<script language=javascript>function " & sFuncName & "(fld) {"
		sScr = sScr & "if(document.forms[0]." & HiddenFieldName & ".value==fld){"
		sScr = sScr & "document.forms[0]." & HiddenFieldName & ".value=fld+' DESC';"
		sScr = sScr & "} else {"
		sScr = sScr & "document.forms[0]." & HiddenFieldName & ".value=fld;}"
		sScr = sScr & "document.forms[0].submit();}</script>"
		Return sScr
	End Function

	''' <summary>
	''' Returns True for every company key, so the attachment methods below always take their WebDAV
	''' branch.
	''' </summary>
	Public Function usingWebDAV(ByVal companyKey As Long) As Boolean
		Return True
	End Function
	''' <summary>
	''' Moves an attachment to a new entity and path, then, for Amazon-style servers, rewrites the
	''' stored inline image tag to point at the new location. Returns the rewritten tag, or an empty
	''' string when no rewrite happened: no server passed, a non-Amazon server, no attachment row,
	''' an empty tag, or no src attribute.
	''' </summary>
	Public Function UpdateAttachmentEntity(ByVal AttachmentKey As Long, ByVal EntityKey As Long, ByVal Path As String, Optional ByVal wd As WebDAV = Nothing) As String
		Dim d As New DAL
		Dim sNewImageTag As String = ""
		d.RemoveParameters(False)
		d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
		d.AddParameter("@EntityKey", EntityKey, 0, 0)
		d.AddParameter("@Path", Path, 0, 0)
		' The path is updated before the image tag is rebuilt, so the stored Path and the URL
		' placed in the tag refer to the same location.
		d.ExecNonQuery("sptAttachmentUpdateEntity")
		If Not wd Is Nothing Then
			If Not wd.serverOptions Is Nothing Then
				If wd.serverOptions.isAmazon OrElse wd.serverOptions.isDORLEMEXAmazon Then
					'We need to update the image link in any inline images
					'since the Path has changed! (With Amazon)
					d.RemoveParameters(False)
					d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
					Dim rw As DataRow = d.ExecuteDataRow("sptAttachmentGet")
					If Not rw Is Nothing Then
						Dim sImageTag As String = u.OverrideNull(rw("ImageTag"))
						If sImageTag.Length() > 0 Then
							Dim sFileName As String = u.OverrideNull(rw("FileName"))
							Dim sFileID As String = u.OverrideNull(rw("FileID"))
							Dim sImageParms As String = ""
							'Get width from the tag so we can use it in the new tag (since we are generating a new expiring link)
							Dim mParms As Match = Regex.Match(sImageTag, "&width=[^&""]*")
							If mParms.Success Then
								sImageParms = mParms.Value()
							End If
							Dim sPrefix As String = ""
							' Only a DORLEMEXAmazonWebDAV inner server contributes a path prefix,
							' ending in "/", ahead of "attachments/"; other Amazon servers use no
							' prefix.
							Dim amz As DORLEMEXAmazonWebDAV = TryCast(wd.wd, DORLEMEXAmazonWebDAV)
							If Not amz Is Nothing Then
								sPrefix = u.EndsWith(amz.pathPrefix, "/")
							End If
							Dim sNew As String = wd.getAttachmentURL(sPrefix & "attachments/" & Path, sFileName, sFileID) _
							  & sImageParms
							Dim mSource As Match = Regex.Match(sImageTag, "src=""[^""]*""")
							If mSource.Success Then
								' Only the src attribute's text is replaced, so any other
								' attributes in the tag stay as stored.
								sNewImageTag = sImageTag.Replace(mSource.Value, "src=""" & sNew & """")

								d.RemoveParameters(False)
								d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
								d.AddParameter("@ImageTag", sNewImageTag, 0, 0)
								d.ExecNonQuery("sptAttachmentUpdateImageTag")
							End If
						End If
					End If
				End If
			End If
		End If
		Return sNewImageTag
	End Function
	''' <summary>
	''' Deletes every attachment linked to the given entity, one at a time through DeleteAttachment;
	''' each item's Boolean result is not checked, so a failed delete does not stop the loop.
	''' </summary>
	Public Sub DeleteAttachments(ByVal Entity As String, ByVal EntityKey As Long, ByVal CompanyKey As Long, ByVal userKey As Long)
		Dim d As New DAL
		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, Entity, 0, 0)
		d.AddParameter("@EntityKey", SqlDbType.Int, EntityKey)
		Dim dv As DataView = d.ExecuteDataView("sptAttachmentGetEntityList")
		Dim row As DataRowView
		If d.Populated Then
			For Each row In dv
				DeleteAttachment(row("AttachmentKey"), CompanyKey, userKey)
			Next
		End If
		dv.Dispose()
		dv = Nothing
		row = Nothing
	End Sub

	''' <summary>
	''' Removes the attachment row inside a transaction and commits it only after the stored folder
	''' is removed; if the server delete fails, the transaction is rolled back and False is
	''' returned. A key of 0 returns True without doing anything.
	''' </summary>
	Public Function DeleteAttachment(ByVal AttachmentKey As Long, ByVal CompanyKey As Long, ByVal userKey As Long) As Boolean
		If AttachmentKey = 0 Then Return True
		Dim sPath As String = ""
		Dim sFileID As String = ""
		Dim fi = New ASObject
		d.RemoveParameters(False)
		d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
		' Path and FileID are read before the delete, since the row is gone afterwards and both
		' are needed to locate the stored files.
		Dim row As DataRow = d.ExecuteDataRow("sptAttachmentGet")
		If Not row Is Nothing Then
			sPath = u.OverrideNull(row("Path"))
			fi("ID") = u.OverrideNull(row("FileID"))
		End If
		d.RemoveParameters(False)
		d.BeginTransaction()
		d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
		d.ExecNonQuery("sptAttachmentDelete")
		If usingWebDAV(CompanyKey) Then
			' With no stored path there is nothing to remove remotely, so the row deletion is
			' committed at once.
			If sPath = "" Then
				d.CommitTransaction()
				Return True
			End If
			'remove from webDAV
			Dim webDAVClient As WebDAV = New WebDAV(userKey, CompanyKey, System.Web.HttpContext.Current.Server, Nothing, GetWebDAVServerOptions(CompanyKey, 0).optionsString)
			Dim trace As New StackTrace()
			Dim stackFrames As StackFrame() = trace.GetFrames()
			Dim sStack As String = ""
			For Each frame As StackFrame In stackFrames
				Dim methodInfo As System.Reflection.MethodBase = frame.GetMethod()
				sStack = sStack + "Method: " + methodInfo.Name + " in: " + methodInfo.ReflectedType.FullName + vbNewLine
			Next
			Dim ParentID As String = ""
			' Box addresses items by ID, so the parent folder ID is looked up from the file's
			' FileID; other server types pass an empty ParentID.
			If webDAVClient.serverOptions.isBox Then
				ParentID = webDAVClient.getFileInfo(fi)("ParentID")
			End If
			' The whole "attachments/<Path>" folder is removed, not a single file; for servers
			' other than Amazon the WebDAV server URL is put in front of it.
			Dim fnAll As String = "attachments/" & sPath

			If Not webDAVClient.serverOptions.isAmazon And Not webDAVClient.serverOptions.isDORLEMEXAmazon Then
				fnAll = webDAVClient.pathEndsWith(webDAVClient.webDAVServerURL, False) & fnAll
			End If
			If Not webDAVClient.deleteFolder(fnAll, ParentID, False) Then
				d.RollbackTransaction()
				Return False
			End If
		Else
			'Get the company's attachment root folder
			Dim s As String = u.EndsWith(u.GetAppSetting("FileRoot"), "\")
			'Get all of the attachment files to delete (will return the file with the most current update date first)
			Dim aFiles() As String = Directory.GetFiles(s & CompanyKey & "\Attachments\", AttachmentKey & ".*")
			Try
				For Each sFile As String In aFiles
					File.Delete(sFile)
				Next
			Catch ex As Exception
				d.RollbackTransaction()
				Return False
			End Try
		End If
		d.CommitTransaction()
		Return True
	End Function

	''' <summary>
	''' Copies every attachment of one entity to another by calling CopyAttachment for each listed
	''' row; the per-item results are not checked.
	''' </summary>
	Public Sub CopyAttachments(ByVal fromEntity As String, ByVal fromEntityKey As Long, ByVal toEntity As String, ByVal toEntityKey As Long, ByVal companyKey As Long, ByVal userKey As Long)
		Dim d As New DAL
		d.RemoveParameters(False)
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, fromEntity, 0, 0)
		d.AddParameter("@EntityKey", SqlDbType.Int, fromEntityKey)
		Dim dv As DataView = d.ExecuteDataView("sptAttachmentGetEntityList")
		Dim row As DataRowView
		If d.Populated Then
			For Each row In dv
				CopyAttachment(row("AttachmentKey"), toEntity, toEntityKey, companyKey, userKey)
			Next
		End If
		dv.Dispose()
		dv = Nothing
		row = Nothing
	End Sub
	''' <summary>
	''' Copies one attachment to another entity: it creates the target entity's folder, copies the
	''' file into it, and inserts a new attachment row. Returns 0 when the source row is not found.
	''' Returns -1 when copyFile reports failure or any step in the WebDAV branch throws.
	''' </summary>
	Public Function CopyAttachment(ByVal AttachmentKey As Long, ByVal toEntity As String, ByVal toEntityKey As Long, ByVal companyKey As Long, ByVal userKey As Long) As Long
		Dim sID As Long
		Dim sPath As String = ""
		Dim sPathFrom As String = ""
		Dim FileName As String = ""
		Dim ext As String = ""
		Dim sRoot As String = ""
		Dim newFn As String = ""
		Dim newPath As String = ""
		Dim sFileID As String = ""
		Dim Comments As String = ""
		d.RemoveParameters(False)
		d.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
		Dim addedby As Long
		Dim Size As Long
		Dim row As DataRow = d.ExecuteDataRow("sptAttachmentGet")
		If Not row Is Nothing Then
			addedby = u.OverrideNull(row("AddedBy"), 0)
			FileName = u.OverrideNull(row("FileName"), "")
			Comments = u.OverrideNull(row("Comments"), "")
			sPathFrom = u.OverrideNull(row("Path"))
			sFileID = u.OverrideNull(row("FileID"))
			Size = u.OverrideNull(row("Size"), 0)
		Else
			Return 0
		End If
		If usingWebDAV(companyKey) Then
			Try
				Dim serverOptions As WebDAVServerOptions = GetWebDAVServerOptions(companyKey, 0)
				'we now need a destination folder
				Dim webDAVApi As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, serverOptions.optionsString)
				Dim entFolder As String = WebDAV.getAttachmentFolder(toEntity, toEntityKey)
				Dim newSubFn As String = ""
				' The parent of the new folder depends on the provider. Amazon uses the bare
				' "attachments" path. Box first resolves the attachments folder to get its ID as
				' the parent. Other servers put the WebDAV server URL in front of "attachments".
				Select Case True
					Case serverOptions.isAmazon, serverOptions.isDORLEMEXAmazon
						newSubFn = webDAVApi.newFolder(webDAVApi.pathEndsWith("attachments", False), entFolder, "", False, False)
					Case serverOptions.isBox
						Dim boxApi As BoxWebDav = New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, serverOptions, Nothing)
						Dim atfolder As GALTEVIO.Framework.WebDAVListItem = boxApi.getFolderByPath(webDAVApi.pathEndsWith("attachments", False), True)
						Dim atfolderParent As String = atfolder.id
						'Box.NET
						newSubFn = webDAVApi.newFolder(webDAVApi.pathEndsWith(webDAVApi.serverOptions.rootPath, False) &
						  webDAVApi.pathEndsWith("attachments", False), entFolder, atfolderParent, False, False)
					Case Else
						newSubFn = webDAVApi.newFolder(webDAVApi.pathEndsWith(webDAVApi.webDAVServerURL, False) & "attachments", entFolder, "", False, False)
				End Select

				' The source is the old row's Path under attachments and the target is the new
				' entity folder, with REPLACE so an existing file of the same name is overwritten;
				' a False result from copyFile returns -1 before any row is inserted.
				Select Case True
					Case serverOptions.isAmazon, serverOptions.isDORLEMEXAmazon
						If Not webDAVApi.copyFile(webDAVApi.pathEndsWith("attachments", False) & sPathFrom, sFileID, FileName, webDAVApi.pathEndsWith("attachments", False) & entFolder, newSubFn, WebDAV.OverwriteOption.REPLACE, False) Then Return -1
					Case serverOptions.isBox
						If Not webDAVApi.copyFile(webDAVApi.pathEndsWith("attachments", False) & sPathFrom, sFileID, FileName, webDAVApi.pathEndsWith("attachments", False) & entFolder, newSubFn, WebDAV.OverwriteOption.REPLACE, False) Then Return -1
					Case Else
						If Not webDAVApi.copyFile(webDAVApi.pathEndsWith(webDAVApi.webDAVServerURL, False) & webDAVApi.pathEndsWith("attachments", False) & sPathFrom, sFileID, FileName, webDAVApi.pathEndsWith(webDAVApi.webDAVServerURL, False) & webDAVApi.pathEndsWith("attachments", False) & entFolder, newSubFn, WebDAV.OverwriteOption.REPLACE, False) Then Return -1
				End Select
				Dim newFileID As String = ""
				' Box keeps its own file IDs, so the copied file is found by scanning the new
				' folder for an item with the same name; if several match, the last one wins. For
				' other providers newFileID stays empty.
				If serverOptions.type = WebDAV.ServerType.BOX_NET Then
					'box.net - get the file ID
					Dim boxFiles As BoxWebDav = New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, serverOptions, Nothing)
					Dim allFiles As Array = boxFiles.getFolderItems(boxFiles.formatPath("", newSubFn), True, False)
					For Each fi As ASObject In allFiles
						If u.OverrideBlank(fi("Name")) = FileName Then
							newFileID = u.OverrideBlank(fi("ID"))
						End If
					Next
				End If
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@AssociatedEntity", toEntity, 0, 0)
				d.AddParameter("@EntityKey", toEntityKey, 0, 0)
				d.AddParameter("@AddedBy", addedby, 0, 0)
				d.AddParameter("@FileName", FileName, 0, 0)
				d.AddParameter("@Comments", Comments, 0, 0)
				d.AddParameter("@Path", entFolder, 0, 0)
				d.AddParameter("@FileID", u.DBValue(newFileID), 0, 0)
				d.AddParameter("@Size", Size, 0, 0)
				d.AddParameter("@SafeFileName", serverOptions.useSafeFileName, 0, 0)
				' The new row reuses the source's AddedBy, Comments and Size, together with the
				' server's useSafeFileName setting.
				d.ExecNonQuery("sptAttachmentInsertWebDav")
			Catch ex As Exception
				Return -1
			End Try

		Else 'not using WebDAV
			Dim f = LCase(FileName)
			'Get the file extension
			Dim e As String = u.FileExtension(f)

			Dim sFolder = u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey.ToString & "\Attachments\"

			Dim sFileName As String = sFolder & AttachmentKey & "." & e

			If u.FileExists(sFileName) Then
				d.BeginTransaction()
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@AssociatedEntity", toEntity, 0, 0)
				d.AddParameter("@EntityKey", toEntityKey, 0, 0)
				d.AddParameter("@AddedBy", addedby, 0, 0)
				d.AddParameter("@FileName", FileName, 0, 0)
				d.AddParameter("@Comments", Comments, 0, 0)
				d.AddIdentity("@oIdentity")
				d.ExecNonQuery("sptAttachmentInsert")
				sID = d.GetIdentity("@oIdentity")
				If sID > 0 Then
					Dim newFilePath As String = sFolder & sID & "." & e
					Try
						Dim newFile As New FileInfo(sFileName)
						newFile.CopyTo(newFilePath)
						d.CommitTransaction()
					Catch ex As Exception
						d.RollbackTransaction()
						Return -1
					End Try
				End If

			End If

		End If
		Return sID

	End Function

	''' <summary>
	''' Checks a password against the preferences of the user's logged-in company. Returns 0 when
	''' every enabled rule passes. Returns -1 when the user or preferences cannot be read, or when
	''' any rule fails, and sErrMsg collects one HTML line-broken message per failed rule.
	''' </summary>
	Public Function ValidatePasswordFormat(ByVal sPassword As String, ByVal sUserID As String, ByVal lUserKey As Long, ByRef sErrMsg As String) As Integer

		Dim bNumber As Boolean
		Dim bLetter As Boolean
		Dim bSpecial As Boolean
		Dim bUpperCase As Boolean
		Dim bLowerCase As Boolean
		Dim bSimilarToUserID As Boolean

		Dim lPos As Long
		Dim iReturn As Integer = 0
		sErrMsg = ""
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", SqlDbType.Int, lUserKey)
		Dim dr As DataRow
		Dim lCompanyKey As Long
		Try
			dr = d.ExecuteDataRow("sptUserGetInfo")
			' The password rules are per company, so the company comes from the user's
			' LoggedCompanyKey rather than from a parameter.
			lCompanyKey = dr("LoggedCompanyKey")
		Catch ex As Exception
			sErrMsg = "Invalid user information"
			Return -1
		End Try

		d.RemoveParameters(False)
		Dim iRequireNumbers As Integer, iRequireLetters As Integer, iLength As Integer, iRequireSpecial As Integer, iRequireUpperCase As Integer, iRequireLowerCase As Integer, iMustBeDifferent As Integer
		Try
			dr = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & lCompanyKey)
			' Each Pwd* flag is compared with exactly 1 below, so only the value 1 turns a rule
			' on; null or blank settings count as 0.
			iRequireNumbers = u.OverrideNull(dr("PwdRequireNumbers"), 0)
			iRequireLetters = u.OverrideNull(dr("PwdRequireLetters"), 0)
			iLength = u.OverrideNull(dr("PwdMinLength"), 0)
			iRequireSpecial = u.OverrideBlank(dr("PwdRequireSpecialChars"), 0, "")
			iRequireUpperCase = u.OverrideBlank(dr("PwdRequireCapital"), 0, "")
			iRequireLowerCase = u.OverrideBlank(dr("PwdRequireLowerCase"), 0, "")
			iMustBeDifferent = u.OverrideBlank(dr("PwdNotSimilarToUserID"), 0, "")
		Catch ex As Exception
			sErrMsg = "Invalid user information"
			Return -1
		End Try

		' A minimum length of 0 turns the length rule off.
		If iLength > 0 And sPassword.Length() < iLength Then
			sErrMsg = sErrMsg & "The password should be at least " & iLength & " characters long<br>"
			iReturn = -1
		End If

		'Validate Passwords contain at least one numeric
		If iRequireNumbers = 1 Then
			' Each character rule below stops at the first qualifying character. When a rule is
			' off, its flag is set True so the final checks pass; when it is on, an empty password
			' leaves the flag False.
			For lPos = 0 To Len(sPassword) - 1
				If Char.IsNumber(sPassword, lPos) Then
					bNumber = True
					Exit For
				End If
			Next
		Else
			bNumber = True
		End If

		'Validate Passwords contain at least one symbol
		If iRequireSpecial = 1 Then
			For lPos = 0 To (sPassword.Length() - 1)
				If Char.IsLetterOrDigit(sPassword, lPos) = False Then
					bSpecial = True
					Exit For
				End If
			Next
		Else
			bSpecial = True
		End If

		'Validate Passwords contain at least one Capital Letter
		If iRequireUpperCase = 1 Then
			For lPos = 0 To (sPassword.Length() - 1)
				If Char.IsUpper(sPassword, lPos) = True Then
					bUpperCase = True
					Exit For
				End If
			Next
		Else
			bUpperCase = True
		End If


		'Validate Passwords contain at least one Lower Case
		If iRequireLowerCase = 1 Then
			For lPos = 0 To (sPassword.Length() - 1)

				If Char.IsLower(sPassword, lPos) = True Then
					bLowerCase = True
					Exit For
				End If
			Next
		Else
			bLowerCase = True
		End If

		'Validate password is not similar to userid
		If iMustBeDifferent = 1 Then
			Dim userIDLeft As String
			Dim userIDRight As String
			' For IDs longer than four characters, the first four and last four characters are
			' also tested: for "jsmith99" a password containing "jsmi" or "th99" fails. Shorter
			' IDs are tested whole. Contains is case-sensitive.
			If sUserID.Length() > 4 Then
				userIDLeft = sUserID.Substring(0, 4)
				userIDRight = sUserID.Substring(sUserID.Length() - 4, 4)
			Else
				userIDLeft = sUserID
				userIDRight = sUserID
			End If

			If sPassword.Contains(sUserID) = False And sPassword.Contains(userIDLeft) = False And sPassword.Contains(userIDRight) = False Then
				bSimilarToUserID = True
			End If
		Else
			bSimilarToUserID = True

		End If


		'Validate Passwords contains at least one alpha character.
		If iRequireLetters = 1 Then
			For lPos = 0 To Len(sPassword) - 1
				If Char.IsLetter(sPassword, lPos) = True Then
					bLetter = True
					Exit For
				End If
			Next
		Else
			bLetter = True
		End If

		' All failed rules are reported together, not just the first, so the user sees every
		' reason at once.
		If bNumber = False Then
			sErrMsg = sErrMsg & "Passwords must include at least one number<br />"
			iReturn = -1
		End If
		If bLetter = False Then
			sErrMsg = sErrMsg & "Passwords must include at least one letter<br />"
			iReturn = -1
		End If
		If bSpecial = False Then
			sErrMsg = sErrMsg & "Passwords must include at least one special (non-alphanumeric) character (e.g. ""#"", ""@"", ""$"", etc.)<br />"
			iReturn = -1
		End If
		If bUpperCase = False Then
			sErrMsg = sErrMsg & "Password must include at least one capital letter<br />"
			iReturn = -1
		End If
		If bLowerCase = False Then
			sErrMsg = sErrMsg & "Passwords must include at least one lower case letter<br />"
			iReturn = -1
		End If
		If bSimilarToUserID = False Then
			sErrMsg = sErrMsg & "Passwords may not be similar to the User ID<br />"
			iReturn = -1
		End If

		Return iReturn

	End Function
	''' <summary>
	''' Returns False when dteDate falls on any day covered by a company block-out event from
	''' sptCalendarGetBlockOutOnSchedule, else True; the time of day in dteDate is ignored.
	''' </summary>
	Public Function ValidCompanyDate(ByVal lCompanyKey As Long, ByVal dteDate As Date) As Boolean

		Dim sDate As String
		Dim col As New Collections.Hashtable
		col.Clear()

		Dim dEventStart As Date, dEventEnd As Date, dCurrentDate As Date, lEndTime As Long, lLengthInDays As Long
		d.RemoveParameters(False)
		d.AddParameter("@Entity", "Company", 0, 0)
		d.AddParameter("@EntityKey", lCompanyKey, 0, 0)
		Dim dv As DataView = d.ExecuteDataView("sptCalendarGetBlockOutOnSchedule")
		Dim iTimeZoneIndex As Short
		For Each row As DataRowView In dv
			' A null TimeZoneIndex falls back to 35 before the start and end are converted with
			' ToLocalTime.
			iTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"), 35)

			dEventStart = ToLocalTime(row("EventStart"), iTimeZoneIndex, -1, #1/1/1900#)
			dEventEnd = ToLocalTime(row("EventEnd"), iTimeZoneIndex, -1, #1/1/1900#)
			' The length in minutes is divided by 1440 and stored in a Long, so VB rounds half to
			' even: 2160 minutes (1.5) gives 2 days, while 720 minutes (0.5) gives 0, which the
			' next check raises to 1.
			lLengthInDays = DateDiff(DateInterval.Minute, dEventStart, dEventEnd)
			lLengthInDays = lLengthInDays / 1440
			If lLengthInDays <= 0 Then
				lLengthInDays = 1
			End If

			' The start is cut back to midnight and the end set to start plus days minus one, so a
			' 3-day event starting 1/10 blocks 1/10, 1/11 and 1/12 regardless of its clock times.
			dEventStart = CType(dEventStart.ToShortDateString(), Date)
			lEndTime = lLengthInDays
			dEventEnd = DateAdd(DateInterval.Day, lEndTime - 1, dEventStart)
			dCurrentDate = dEventStart
			Do Until dCurrentDate > dEventEnd
				sDate = dCurrentDate.ToShortDateString()
				' Dates are keyed by their short date string, so overlapping events add each day
				' only once, and the check below compares dteDate in the same format.
				If Not col.ContainsKey(sDate) Then
					col.Add(sDate, sDate)
				End If

				dCurrentDate = DateAdd(DateInterval.Day, 1, dCurrentDate)
			Loop
		Next

		sDate = dteDate.ToShortDateString()
		If col.ContainsKey(sDate) Then
			'Can't use this date - it's blocked out
			Return False
		Else
			Return True
		End If
	End Function


End Class
