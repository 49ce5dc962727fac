' Serves as one request endpoint for WebDAV clients: Page_Load reads a method name, runs the
' matching handler, then sends the response that handlers filled through oResponse and addTable. A
' request carrying a code query parameter skips that dispatch and goes to boxAuth, which completes
' a Box authorization from the encrypted state. The handlers cover request logging, folder and
' file security, conversion of existing folders, files and attachments, authentication of WebDAV
' connections by encrypted ticket or digest, and Box and Amazon storage lookups. Storage handlers
' write plain text and call Response.End, which stops the page, so sendResponse does not run for
' them. Database handlers call RemoveParameters(False) on the shared oCN before adding their own
' parameters.
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Net
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Services
Public Class WebDAV
  Inherits GALTEVIO.Framework.MobilePage
  Implements GALTEVIO.Framework.IWebDavService

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    ' A non-empty code query parameter marks a storage authorization callback, handled by boxAuth
    ' with no initRequest or sendResponse, so its only output is the plain text boxAuth writes.
    If (OverrideBlank(Request("code"))).Length > 0 Then
      boxAuth()
    Else
      Dim skipUserAuth1 As Boolean = True

      ' The eight methods listed here pass False to initRequest and every other method passes
      ' True, so a new method that must be treated like getUser or authenticate has to be added
      ' here as well as to the Select.
      If OverrideBlank(Request("m")) = "getUser" _
        Or OverrideBlank(Request("m")) = "getServerOptions" _
        Or OverrideBlank(Request("m")) = "authenticate" _
        Or OverrideBlank(Request("m")) = "checkVersion" _
        Or OverrideBlank(Request("m")) = "testConnection" _
        Or OverrideBlank(Request("m")) = "getProjectKeyList" _
        Or OverrideBlank(Request("m")) = "syncWebDAVFilesPerProject" _
        Or OverrideBlank(Request("m")) = "getBoxDownloadPath" Then
        skipUserAuth1 = False
      End If

      ' When initRequest returns False nothing further runs, sendResponse included.
      If Not initRequest(skipUserAuth1) Then Exit Sub

      ' An unknown method name matches no case and falls through to sendResponse with whatever
      ' initRequest left in the response.
      Select Case methodName

        Case "getUser"
          getUser()

        Case "logRequest"
          logRequest()

        Case "logUser"
          logUser()

        Case "logResponse"
          logResponse()

        Case "getSecurity"
          getSecurity()

        Case "updateSecurityPath"
          updateSecurityPath()

        Case "deleteSecurityPath"
          deleteSecurityPath()

        Case "addAttachment"
          addAttachment()

        Case "checkVersion"
          checkVersion()

        Case "testConnection"
          testConnection()

        Case "getBoxDownloadPath"
          getBoxDownloadPath()

        Case "getConversionCompanies"
          getConversionCompanies()

        Case "getConversionData"
          getConversionData()

        Case "updateFolderPath"
          updateFolderPath()

        Case "updateSecurityFromConversion"
          updateSecurityFromConversion()

        Case "initSecurityFromConversion"
          initSecurityFromConversion()

        Case "updateFileForConversion"
          updateFileForConversion()

        Case "updateAttachmentForConversion"
          updateAttachmentForConversion()

        Case "activateWebDavFromConversion"
          activateWebDavFromConversion()

        Case "setProjectArchive"
          setProjectArchive()

        Case "getSafeClientNames"
          getSafeClientNames()

        Case "getSafeProjectNames"
          getSafeProjectNames()

        Case "updateLinks"
          updateLinks()

        Case "finalizeConversion"
          finalizeConversion()

        Case "setAttSize"
          setAttSize()

        Case "getAttList"
          getAttList()

        Case "updateAttachmentFileName"
          updateAttachmentFileName()

        Case "getProjects"
          getProjects()

        Case "getServerOptions"
          getServerOptions()

        Case "authenticate"
          authenticate()

        Case "getBoxAccessCode"
          getBoxAccessCode()

        Case "getBoxDownloadLink"
          getBoxDownloadLink()

        Case "getBoxFolderID"
          getBoxFolderID()

        Case "getBoxFileID"
          getBoxFileID()

        Case "newBoxAttachmentFolder"
          newBoxAttachmentFolder()

        Case "getAmazonDownloadLink"
          getAmazonDownloadLink()

        Case "getDORLEMEXAmazonSettings"
          getDORLEMEXAmazonSettings()

        Case "getProjectKeyList"
          getProjectKeyList()

        Case "syncWebDAVFilesPerProject"
          syncWebDAVFilesPerProject()

      End Select

      ' Reached only by handlers that return normally; those that call Response.End stop the
      ' request first, and newBoxAttachmentFolder gets here only when it wrote no folder id.
      sendResponse()

    End If

  End Sub

  ''' <summary>
  ''' Looks up a user by the userID parameter and returns its keys as authcode, ock and ck, with
  ''' null columns sent as 0; when no row comes back none of these fields are set.
  ''' </summary>
  Private Sub getUser()
    Dim dr As DataRow

    oCN.RemoveParameters(False)
    oCN.AddParameter("@UserID", OverrideBlank(parms("userID")), 0, 0)
    dr = oCN.ExecuteDataRow("sptUserGetByID")
    If Not dr Is Nothing Then
      oResponse("authcode") = OverrideNull(dr("UserKey"), 0)
      oResponse("ock") = OverrideNull(dr("OwnerCompanyKey"), 0)
      oResponse("ck") = OverrideNull(dr("CompanyKey"), 0)
    End If
  End Sub

  ''' <summary>
  ''' Inserts a log row for one WebDAV request and returns its generated key as logKey; logUser and
  ''' logResponse take that key back to complete the same row.
  ''' </summary>
  Private Sub logRequest()
    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    oCN.AddParameter("@UserKey", userKey, 0, 0)
    oCN.AddParameter("@Method", OverrideBlank(parms("method")), 0, 0)
    oCN.AddParameter("@URL", OverrideBlank(parms("url")), 0, 0)

    ' Output parameter read after the call through GetParameterValue, so it must be added before
    ' ExecNonQuery.
    oCN.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)

    oCN.ExecNonQuery("sptWebDavLogInsert")
    oResponse("logKey") = OverrideBlank(oCN.GetParameterValue("@WebDavLogKey"))
  End Sub

  ''' <summary>
  ''' Attaches the current company and user keys to the log row named by the logKey parameter.
  ''' </summary>
  Private Sub logUser()
    oCN.RemoveParameters(False)
    d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, u.cGUID(OverrideBlank(parms("logKey"))))
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    oCN.AddParameter("@UserKey", userKey, 0, 0)
    oCN.ExecNonQuery("sptWebDavLogUpdateUser")
  End Sub

  ''' <summary>
  ''' Stores a response code on the log row from logRequest; a missing responseCode parses to 0
  ''' before DBValue sees it.
  ''' </summary>
  Private Sub logResponse()
    oCN.RemoveParameters(False)
    d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, u.cGUID(OverrideBlank(parms("logKey"))))
    oCN.AddParameter("@ResponseCode", DBValue(OverrideBlank(parms("responseCode"), 0, ""), 0), 0, 0)
    oCN.ExecNonQuery("sptWebDavLogUpdateResponse")
  End Sub

  ''' <summary>
  ''' Returns the security rows for a user, project number and path; with nullPath True the path
  ''' argument is ignored and sent as a database null.
  ''' </summary>
  Public Function getSecurity( _
    ByVal userKey As Long, _
    ByVal projectNumber As String, _
    ByVal path As String, _
    Optional ByVal nullPath As Boolean = False _
  ) As DataTable Implements GALTEVIO.Framework.IWebDavService.getSecurity

    oCN.RemoveParameters(False)
    oCN.AddParameter("@UserKey", userKey, 0, 0)
    oCN.AddParameter("@ProjectNumber", projectNumber, 0, 0)
    oCN.AddParameter("@Path", IIf(nullPath, DBNull.Value, path), 0, 0)

    Return oCN.ExecuteDataTable("sptWebDavSecurityGet")

  End Function

  ''' <summary>
  ''' Request-facing overload: reads the four values from parms, with userKey defaulting to 0 and
  ''' nullPath to False, and adds the result under the name table.
  ''' </summary>
  Private Sub getSecurity()
    addTable(getSecurity(OverrideBlank(parms("userKey"), 0, ""), OverrideBlank(parms("projectNumber")), OverrideBlank(parms("path")), OverrideBlank(parms("nullPath"), False, "")), "table", "", True)
  End Sub

  ''' <summary>
  ''' Moves or copies the security of a path inside a project of the current company to a new path;
  ''' isCopy defaults to False when missing.
  ''' </summary>
  Public Sub updateSecurityPath() Implements GALTEVIO.Framework.IWebDavService.updateSecurityPath

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    oCN.AddParameter("@ProjectNumber", OverrideBlank(parms("projectNumber")), 0, 0)
    oCN.AddParameter("@OriginalPath", OverrideBlank(parms("originalPath")), 0, 0)
    oCN.AddParameter("@NewPath", OverrideBlank(parms("newPath")), 0, 0)
    d.AddParameter("@IsCopy", u.DBBoolValue(OverrideBlank(parms("isCopy"), False, "")), 0, 0)
    oCN.ExecNonQuery("sptWebDavSecurityUpdatePath")
  End Sub

  ''' <summary>
  ''' Removes the security of one path in a project of the current company, after writing the values
  ''' to the debug log.
  ''' </summary>
  Public Sub deleteSecurityPath() Implements GALTEVIO.Framework.IWebDavService.deleteSecurityPath

    u.logDebug("deleteSecurityLine: companyKey=" & companyKey.ToString & ", projectNumber = " & OverrideBlank(parms("projectNumber")) & ", path = " & OverrideBlank(parms("path")))

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    oCN.AddParameter("@ProjectNumber", OverrideBlank(parms("projectNumber")), 0, 0)
    oCN.AddParameter("@Path", OverrideBlank(parms("path")), 0, 0)
    oCN.ExecNonQuery("sptWebDavSecurityDeletePath")

  End Sub

  ''' <summary>
  ''' Registers a file as an attachment of the given entity, added by the current user; the
  ''' company's server options supply the SafeFileName flag, Comments is always null and a missing
  ''' size becomes 0.
  ''' </summary>
  Private Sub addAttachment()
    Dim serverOptions As WebDAVServerOptions

    serverOptions = f.GetWebDAVServerOptions(companyKey, 0)

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    oCN.AddParameter("@AssociatedEntity", OverrideBlank(parms("entity")), 0, 0)
    oCN.AddParameter("@EntityKey", OverrideBlank(parms("entityKey")), 0, 0)
    oCN.AddParameter("@AddedBy", userKey, 0, 0)
    oCN.AddParameter("@FileName", OverrideBlank(parms("fileName")), 0, 0)
    oCN.AddParameter("@Comments", DBNull.Value, 0, 0)
    oCN.AddParameter("@Path", OverrideBlank(parms("path")), 0, 0)
    oCN.AddParameter("@Size", OverrideBlank(parms("size"), 0, ""), 0, 0)
    oCN.AddParameter("@SafeFileName", serverOptions.useSafeFileName, 0, 0)
    oCN.ExecNonQuery("sptAttachmentInsertWebDav")

  End Sub

  Private Sub checkVersion()
    oResponse("requiredVersion") = "1.0.4.1"
  End Sub

  ''' <summary>
  ''' Touches no database, so success here only shows that initRequest passed.
  ''' </summary>
  Private Sub testConnection()
    oResponse("success") = "true"
  End Sub

  ''' <summary>
  ''' Lists active, unlocked companies without an owner company whose UsingWebDav equals usingWebDav
  ''' (0 when missing); the LEFT JOIN with ISNULL counts a company with no preference row as 0, so
  ''' it is listed when usingWebDav is 0.
  ''' </summary>
  Private Sub getConversionCompanies()

    oCN.RemoveParameters(False)
    addTable(oCN.ExecuteDataTable(CommandType.Text, "SELECT c.CompanyKey FROM tCompany c (nolock) LEFT JOIN tPreference p (nolock) ON c.CompanyKey = p.CompanyKey WHERE c.Active = 1 AND ISNULL(c.Locked, 0) = 0 AND c.OwnerCompanyKey IS NULL AND ISNULL(p.UsingWebDav, 0) = " & OverrideBlank(parms("usingWebDav"), 0, "").ToString), "table", "", True)

  End Sub

  ''' <summary>
  ''' Turns UsingWebDav on or off: activateCompanyKey 0, also the value when it is missing, targets
  ''' every active, unlocked company without an owner, and any other value targets that company
  ''' alone. Being an UPDATE, it only changes companies that already have a tPreference row.
  ''' </summary>
  Private Sub activateWebDavFromConversion()
    Dim activateCompanyKey As Long
    Dim activate As Boolean
    Dim SQL As String

    activateCompanyKey = OverrideBlank(parms("activateCompanyKey"), 0, "")
    activate = OverrideBlank(parms("setActive"), False, "")
    ' For example, setActive true with activateCompanyKey 42 builds "UPDATE tPreference SET
    ' UsingWebDav = 1 WHERE CompanyKey = 42".
    SQL = "UPDATE tPreference SET UsingWebDav = " & IIf(activate, "1", "0") & " WHERE CompanyKey"
    If activateCompanyKey = 0 Then
      SQL &= " IN (SELECT CompanyKey FROM tCompany (nolock) WHERE Active = 1 AND ISNULL(Locked, 0) = 0 AND OwnerCompanyKey IS NULL)"
    Else
      SQL &= " = " & activateCompanyKey
    End If

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery(CommandType.Text, SQL, True)

  End Sub

  ''' <summary>
  ''' The procedure must return at least four result sets, in the order folders, security, files,
  ''' attachments; each is sent under that name, and fewer tables make the indexing throw.
  ''' </summary>
  Private Sub getConversionData()

    Dim ds As DataSet

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    ds = oCN.ExecuteDataset("sptWebDavGetConversionData")
    If Not ds Is Nothing Then
      addTable(ds.Tables(0), "folders", "", True)
      addTable(ds.Tables(1), "security", "", True)
      addTable(ds.Tables(2), "files", "", True)
      addTable(ds.Tables(3), "attachments", "", True)
    End If
  End Sub

  ''' <summary>
  ''' Runs the link update procedure with no parameters, so nothing here limits it to the current
  ''' company.
  ''' </summary>
  Private Sub updateLinks()

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery("sptLinkUpdateWebDavLinks")

  End Sub

  ''' <summary>
  ''' Takes the company from the companyKey request parameter rather than the companyKey of this
  ''' request's context; a missing value gives 0.
  ''' </summary>
  Private Sub finalizeConversion()

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", OverrideBlank(parms("companyKey"), 0, ""), 0, 0)
    oCN.ExecNonQuery("sptWebDavFinalizeConversion")

  End Sub

  ''' <summary>
  ''' Stores the full and relative WebDAV paths on one folder row chosen by folderKey, which
  ''' defaults to 0 when missing.
  ''' </summary>
  Private Sub updateFolderPath()

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery(CommandType.Text, "UPDATE tDAFolder SET WebDavPath = " & SQLValue(OverrideBlank(parms("webDAVPath")), False) & ", WebDavRelativePath = " & SQLValue(OverrideBlank(parms("webDAVRelativePath")), False) & " WHERE FolderKey = " & OverrideBlank(parms("folderKey"), 0, ""), True)

  End Sub

  ''' <summary>
  ''' Reports in attExists whether any attachment of the current company had this path before the
  ''' update, then sets size and date on every row with that path. Paths compare case-insensitively
  ''' through UPPER on both sides, and single quotes are doubled so the path stays one string
  ''' literal.
  ''' </summary>
  Private Sub setAttSize()
    Dim attExists As Boolean
    Dim SQL As String
    Dim dt As DataTable

    attExists = True
    SQL = "SELECT AttachmentKey FROM tAttachment (nolock) WHERE CompanyKey = " & companyKey & " AND UPPER(Path) = '" & OverrideBlank(parms("path")).ToUpper.Replace("'", "''") & "'"
    dt = d.ExecuteDataTable(CommandType.Text, SQL)
    If dt.Rows.Count = 0 Then attExists = False

    ' dateAdded must be present and parseable, because CDate throws otherwise; the update runs
    ' even when the lookup found no row, and then it changes nothing.
    SQL = "UPDATE tAttachment SET Size = " & OverrideBlank(parms("size"), 0, "") & ", DateAdded = '" & u.getSQLDate(CDate(parms("dateAdded")), False) & "' WHERE CompanyKey = " & companyKey & " AND UPPER(Path) = '" & OverrideBlank(parms("path")).ToUpper.Replace("'", "''") & "'"
    oCN.RemoveParameters(False)
    d.ExecNonQuery(CommandType.Text, SQL, True)

    oResponse("attExists") = attExists

  End Sub

  ''' <summary>
  ''' Returns key, file name and path of every attachment of the current company.
  ''' </summary>
  Private Sub getAttList()
    oCN.RemoveParameters(False)
    addTable(oCN.ExecuteDataTable(CommandType.Text, "SELECT AttachmentKey, FileName, Path FROM tAttachment (nolock) WHERE CompanyKey = " & companyKey.ToString), "table", "", True)

  End Sub

  ''' <summary>
  ''' Renames one attachment chosen by attachmentKey, which defaults to 0.
  ''' </summary>
  Private Sub updateAttachmentFileName()

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery(CommandType.Text, "UPDATE tAttachment SET FileName = " & SQLValue(OverrideBlank(parms("fileName")), True) & " WHERE AttachmentKey = " & OverrideBlank(parms("attachmentKey"), 0, ""), True)

  End Sub

  ''' <summary>
  ''' Returns number and name of every project of the current company.
  ''' </summary>
  Private Sub getProjects()
    oCN.RemoveParameters(False)
    addTable(oCN.ExecuteDataTable(CommandType.Text, "SELECT ProjectNumber, ProjectName FROM tProject (nolock) WHERE CompanyKey = " & companyKey.ToString), "table", "", True)
  End Sub

  ''' <summary>
  ''' Writes one converted security row through sptWebDavSecurityUpdate and takes the procedure's
  ''' return value as the new security key. ModifyFolderSecurity is always 0, and the other rights
  ''' default to 0 when missing.
  ''' </summary>
  Private Sub updateSecurityFromConversion()
    Dim webDavSecurityKey As Long

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", companyKey, 0, 0)
    oCN.AddParameter("@ProjectKey", OverrideBlank(parms("projectKey")), 0, 0)
    oCN.AddParameter("@Entity", OverrideBlank(parms("entity")), 0, 0)
    oCN.AddParameter("@EntityKey", OverrideBlank(parms("entityKey"), 0, ""), 0, 0)
    oCN.AddParameter("@Path", OverrideBlank(parms("path")), 0, 0)
    oCN.AddParameter("@AddFolder", OverrideBlank(parms("addFolder"), 0, ""), 0, 0)
    oCN.AddParameter("@DeleteFolder", OverrideBlank(parms("deleteFolder"), 0, ""), 0, 0)
    oCN.AddParameter("@RenameMoveFolder", OverrideBlank(parms("renameMoveFolder"), 0, ""), 0, 0)
    oCN.AddParameter("@ViewFolder", OverrideBlank(parms("viewFolder"), 0, ""), 0, 0)
    oCN.AddParameter("@ModifyFolderSecurity", 0, 0, 0)
    oCN.AddParameter("@AddFile", OverrideBlank(parms("addFile"), 0, ""), 0, 0)
    oCN.AddParameter("@UpdateFile", OverrideBlank(parms("updateFile"), 0, ""), 0, 0)
    oCN.AddParameter("@DeleteFile", OverrideBlank(parms("deleteFile"), 0, ""), 0, 0)
    oCN.AddParameter("@RenameMoveFile", OverrideBlank(parms("renameMoveFile"), 0, ""), 0, 0)

    oCN.ExecNonQuery("sptWebDavSecurityUpdate")
    webDavSecurityKey = oCN.ReturnValue

    oCN.RemoveParameters(False)
    ' The folder right is found by its old entity name in oldEntity but by the same entityKey the
    ' procedure got. For example, key 17, folderKey 5, oldEntity "Group" and entityKey 3 set
    ' WebDavSecurityKey 17 on the right of Group 3 in folder 5.
    oCN.ExecNonQuery(CommandType.Text, "UPDATE tDAFolderRight SET WebDavSecurityKey = " & webDavSecurityKey.ToString & " WHERE FolderKey = " & OverrideBlank(parms("folderKey"), 0, "").ToString & " AND Entity = '" & OverrideBlank(parms("oldEntity")).Replace("'", "''") & "' AND EntityKey = " & OverrideBlank(parms("entityKey"), 0, "").ToString, True)

  End Sub

  ''' <summary>
  ''' With allCompanies true the procedure receives -1 in place of the current company key;
  ''' otherwise it gets only the current company.
  ''' </summary>
  Private Sub initSecurityFromConversion()

    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", IIf(OverrideBlank(parms("allCompanies"), False, ""), -1, companyKey), 0, 0)
    oCN.ExecNonQuery("sptWebDavSecurityInitDefault")

  End Sub

  ''' <summary>
  ''' Each call updates one column of a file row: a non-empty webDavPath is stored as its WebDAV
  ''' path, otherwise conversionLog is stored and the path stays as it was.
  ''' </summary>
  Private Sub updateFileForConversion()

    Dim webDavPath As String
    Dim conversionLog As String
    Dim SQL As String

    webDavPath = OverrideBlank(parms("webDavPath"))
    conversionLog = OverrideBlank(parms("conversionLog"))
    SQL = "UPDATE tDAFile SET"
    If webDavPath.Length > 0 Then
      SQL &= " WebDavPath = " & SQLValue(webDavPath, False)
    Else
      SQL &= " WebDavConversionLog = " & SQLValue(conversionLog, False)
    End If

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery(CommandType.Text, SQL & " WHERE FileKey = " & OverrideBlank(parms("fileKey"), 0, "").ToString, True)

  End Sub

  ''' <summary>
  ''' Same rule for attachments: a non-empty path parameter replaces Path, and an empty one records
  ''' conversionLog instead.
  ''' </summary>
  Private Sub updateAttachmentForConversion()

    Dim webDAVPath As String
    Dim conversionLog As String
    Dim SQL As String

    webDAVPath = OverrideBlank(parms("path"))
    conversionLog = OverrideBlank(parms("conversionLog"))
    SQL = "UPDATE tAttachment SET"
    If webDAVPath.Length > 0 Then
      SQL &= " Path = " & SQLValue(webDAVPath, False)
    Else
      SQL &= " WebDavConversionLog = " & SQLValue(conversionLog, False)
    End If

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery(CommandType.Text, SQL & " WHERE AttachmentKey = " & OverrideBlank(parms("attachmentKey"), 0, "").ToString, True)

  End Sub

  ''' <summary>
  ''' Sets FilesArchived on one project; a missing projectKey becomes 0.
  ''' </summary>
  Private Sub setProjectArchive()

    oCN.RemoveParameters(False)
    oCN.ExecNonQuery(CommandType.Text, "UPDATE tProject SET FilesArchived = 1 WHERE ProjectKey = " & OverrideBlank(parms("projectKey"), 0, "").ToString, True)

  End Sub

  ''' <summary>
  ''' Looks up a client company under the given owner company by client ID and returns the converted
  ''' row as clientRow.
  ''' </summary>
  Private Sub getSafeClientNames()
    oCN.RemoveParameters(False)
    oCN.AddParameter("@OwnerCompanyKey", OverrideBlank(parms("ownerCompanyKey"), 0, ""), 0, 0)
    oCN.AddParameter("@ClientID", OverrideBlank(parms("clientID")), 0, 0)
    oResponse("clientRow") = getASObjectFromDataRow(oCN.ExecuteDataRow("sptCompanyGetForWebDav"))
  End Sub

  ''' <summary>
  ''' Looks up a project by the companyKey and projectNumber request parameters and returns the
  ''' converted row as projectRow.
  ''' </summary>
  Private Sub getSafeProjectNames()
    oCN.RemoveParameters(False)
    oCN.AddParameter("@CompanyKey", OverrideBlank(parms("companyKey"), 0, ""), 0, 0)
    oCN.AddParameter("@ProjectNumber", OverrideBlank(parms("projectNumber")), 0, 0)
    oResponse("projectRow") = getASObjectFromDataRow(oCN.ExecuteDataRow("sptProjectGetForWebDav"))
  End Sub

  ''' <summary>
  ''' Runs the folder sync for one project through WebDAVFileSync, which gets the response object
  ''' and can add its own output; projectKey is required, because CLng throws on a missing value.
  ''' </summary>
  Private Sub syncWebDAVFilesPerProject()
    Dim lookProjectKey As Long
    Dim result As Long
    Dim webDAVFiles As GALTEVIO.Framework.WebDAVFileSync

    webDAVFiles = New WebDAVFileSync
    result = 0
    lookProjectKey = CLng(parms("projectKey"))

    'First update folders
    With webDAVFiles
      .projectKey = lookProjectKey
      .companyKey = companyKey
      .userKey = userKey
      .response = oResponse
    End With

    ' A positive result is reported through appendError as text; zero or a negative result leaves
    ' the response as the sync built it.
    result = webDAVFiles.updateFoldersPerProject()

    If result > 0 Then
      appendError(CStr(result), "", 0, "")
    End If

  End Sub

  ''' <summary>
  ''' Same setup as syncWebDAVFilesPerProject, but returns the sync object's project key list under
  ''' the name table.
  ''' </summary>
  Private Sub getProjectKeyList()
    Dim webDAVFiles As WebDAVFileSync
    Dim lookProjectKey As Long

    webDAVFiles = New WebDAVFileSync
    lookProjectKey = CLng(parms("projectKey"))

    With webDAVFiles
      .projectKey = lookProjectKey
      .companyKey = companyKey
      .userKey = userKey
      .response = oResponse
    End With

    addTable(webDAVFiles.getProjectKeyList(), "table", "", True)

  End Sub

  ''' <summary>
  ''' Writes the BoxDownloadPath setting, or a built-in folder when the setting is blank, as bare
  ''' text, then ends the response so no structured reply follows.
  ''' </summary>
  Private Sub getBoxDownloadPath()

    Response.Write(EndsWith(OverrideBlank(GetAppSetting("BoxDownloadPath"), "C:\Evrebex\TempBoxFiles\"), "\"))
    Response.End()

  End Sub

  ''' <summary>
  ''' Finds a server record by serverName and returns its options string, built from the record's
  ''' client and project folder settings with type Generic and every other option blank; with no row
  ''' the serverOptions field is not set.
  ''' </summary>
  Private Sub getServerOptions()
    Dim options As WebDAVServerOptions
    Dim dr As DataRow

    oCN.RemoveParameters(False)
    oCN.AddParameter("@Name", OverrideBlank(parms("serverName")), 0, 0)
    dr = oCN.ExecuteDataRow("sptWebDavServerGetByName")
    If Not dr Is Nothing Then
      options = New WebDAVServerOptions("", OverrideNull(dr("ClientFolder")), OverrideNull(dr("ClientSep")), OverrideNull(dr("ProjectFolder")), OverrideNull(dr("ProjectSep")), GALTEVIO.Framework.WebDAV.ServerType.Generic, "", "", "", "", "", OverrideNull(dr("WebDavServerKey"), 0))
      oResponse("serverOptions") = options.optionsString
    End If

  End Sub

  ''' <summary>
  ''' Decides whether a WebDAV request is allowed. An encrypted ticket with at least three
  ''' pipe-separated fields is checked first: field 1 is the user key, field 2 the company key,
  ''' field 3 a stamp and field 4 an optional path. A missing ticket, or one with fewer fields,
  ''' falls back to digest authentication, which returns a nonce when it fails.
  ''' </summary>
  Private Sub authenticate()
    Dim authFromHeaders As Boolean
    Dim dorlemexAuthString As String
    Dim relativePath As String
    Dim digestAuth As GALTEVIO.Framework.MacWebDAVDigestAuthentication
    Dim decryptString As String
    Dim splitAuth() As String
    Dim security As GALTEVIO.Framework.MacWebDAVSecurity
    Dim refreshDate As Long
    Dim nowTicks As Long
    Dim nowDatetime As Date
    Dim expiryDate As Date

    authFromHeaders = OverrideBlank(parms("authFromHeaders"), False, "")
    dorlemexAuthString = OverrideBlank(parms("DORLEMEXAuthentication"))
    relativePath = OverrideBlank(parms("relativePath"))

    If dorlemexAuthString.Length > 0 Then
      decryptString = Decrypt(dorlemexAuthString, True, False)
      splitAuth = decryptString.Split("|")
      If splitAuth.Length >= 3 Then

        ' With authFromHeaders the ticket needs the stamp field, read as ticks. Any stamp more
        ' than 15 minutes ahead of UTC now is refused, and a server stamp older than 15 minutes is
        ' also refused. At 12:00 UTC nowDatetime is 12:15, so stamps after 12:15 fail and server
        ' stamps before 11:45 fail.
        If authFromHeaders Then
          If splitAuth.Length < 4 Then
            setAuthenticateResponse(False)
            Exit Sub
          Else
            refreshDate = OverrideBlank(splitAuth(3), 0, "")
            nowDatetime = Now
            nowDatetime = nowDatetime.ToUniversalTime()
            nowDatetime = nowDatetime.AddMinutes(15)
            nowTicks = nowDatetime.Ticks
            ' AndAlso binds tighter than OrElse, so the age limit applies only to server stamps
            ' while the future limit applies to every stamp.
            If refreshDate > nowTicks OrElse AuthTicket.IsServerStamp(refreshDate) AndAlso nowDatetime.AddMinutes(-30).Ticks > refreshDate Then
              setAuthenticateResponse(False)
              Exit Sub
            End If
            ' From here authFromHeaders holds whether the stamp is a server stamp, and
            ' security.init receives that value.
            authFromHeaders = AuthTicket.IsServerStamp(refreshDate)
          End If
        End If
        ' a stamp that reads as a date is the ticket's expiry, in UTC
        If splitAuth.Length >= 4 AndAlso Date.TryParse(splitAuth(3), expiryDate) AndAlso expiryDate < Now.ToUniversalTime Then
          setAuthenticateResponse(False)
          Exit Sub
        End If

        ' Security is set up before the path check below, so getProjectPath has already written
        ' isReview and isAttachment even when the ticket is then refused.
        security = New GALTEVIO.Framework.MacWebDAVSecurity(Me)
        security.init(OverrideBlank(splitAuth(1), 0, ""), OverrideBlank(splitAuth(2), 0, ""), getProjectPath(), authFromHeaders)

        ' A fifth field ties the ticket to one path, and relativePath must match it segment by
        ' segment or the request is refused.
        If splitAuth.Length >= 5 Then
          If Not validatePathFromAuth(OverrideBlank(splitAuth(4)), relativePath) Then
            setAuthenticateResponse(False)
            Exit Sub
          End If
        End If

        setAuthenticateResponse(True, OverrideBlank(splitAuth(1), 0, ""), OverrideBlank(splitAuth(2), 0, ""))
        oResponse("security") = security.getSecurityForPath(OverrideBlank(parms("fileName")), "~", OverrideBlank(parms("relativePath"))).row
      Else
        'Fall back to digest authentication
        digestAuth = New GALTEVIO.Framework.MacWebDAVDigestAuthentication(OverrideBlank(parms("digestAuthorizationHeader")), OverrideBlank(parms("requestRemoteAddr")), OverrideBlank(parms("requestHTTPMethod")))
        ' Same digest handling as the no-ticket branch below: success returns the keys and the
        ' path's security, failure returns a new nonce.
        With digestAuth
          If .authenticated() Then
            setAuthenticateResponse(True, .userKey, .companyKey)
            security = New GALTEVIO.Framework.MacWebDAVSecurity(Me)
            security.init(.userKey, .companyKey, getProjectPath(), False)
            oResponse("security") = security.getSecurityForPath(OverrideBlank(parms("fileName")), "~", OverrideBlank(parms("relativePath"))).row
          Else
            setAuthenticateResponse(False)
            oResponse("nonce") = .nonceValue()
          End If
        End With
      End If
    Else
      'Fall back to digest authentication
      digestAuth = New GALTEVIO.Framework.MacWebDAVDigestAuthentication(OverrideBlank(parms("digestAuthorizationHeader")), OverrideBlank(parms("requestRemoteAddr")), OverrideBlank(parms("requestHTTPMethod")))
      With digestAuth
        If .authenticated() Then
          setAuthenticateResponse(True, .userKey, .companyKey)
          security = New GALTEVIO.Framework.MacWebDAVSecurity(Me)
          security.init(.userKey, .companyKey, getProjectPath(), False)
          oResponse("security") = security.getSecurityForPath(OverrideBlank(parms("fileName")), "~", OverrideBlank(parms("relativePath"))).row
        Else
          setAuthenticateResponse(False)
          oResponse("nonce") = .nonceValue()
        End If
      End With
    End If
  End Sub

  ''' <summary>
  ''' Only an accepted request gets userKey and companyKey in the response; a refused one carries
  ''' just authenticated False.
  ''' </summary>
  Private Sub setAuthenticateResponse(ByVal authenticated As Boolean, Optional ByVal userKey As Long = 0, Optional ByVal companyKey As Long = 0)
    oResponse("authenticated") = authenticated
    If authenticated Then
      oResponse("userKey") = userKey
      oResponse("companyKey") = companyKey
    End If
  End Sub

  ''' <summary>
  ''' Splits relativePath into client ID, project folder, project number and sub-path. Segments are
  ''' scanned up to the active folder or "archive"; an attachments or reviews segment before that
  ''' marker sets its flag and skips project parsing. After the marker a client segment is read only
  ''' when clientFolder is not -1. For example, "~/archive/ClientA/P100/Docs/Sub" with a client
  ''' folder gives clientID ClientA, folder P100 and path Docs/Sub.
  ''' </summary>
  Private Function getProjectPath() As GALTEVIO.Framework.ProjectPath
    Dim serverOptions As GALTEVIO.Framework.WebDAVServerOptions
    Dim relativePath As String
    Dim isReview As Boolean
    Dim isAttachment As Boolean
    Dim relPathSplit() As String
    Dim projectPath As GALTEVIO.Framework.ProjectPath

    serverOptions = New GALTEVIO.Framework.WebDAVServerOptions(OverrideBlank(parms("serverOptions")))
    relativePath = OverrideBlank(parms("relativePath"))
    projectPath = New GALTEVIO.Framework.ProjectPath
    isAttachment = False
    isReview = False
    relPathSplit = relativePath.Split("/")

    If relPathSplit.Length > 0 Then
      Dim y As Integer = 0
      Dim stopParsing As Boolean = False

      ' y ends one past the marker segment; with no marker y equals the segment count, and the
      ' length checks below then leave every field empty.
      Do Until stopParsing Or y >= relPathSplit.Length
        If relPathSplit(y).ToLower = GALTEVIO.Framework.WebDAV.ACTIVE_FOLDER Or relPathSplit(y).ToLower = "archive" Then 'Also stop at the archived folder
          stopParsing = True
        End If

        If Not stopParsing Then
          If relPathSplit(y).ToLower = "attachments" Then
            isAttachment = True
          End If

          ' Once attachments has been seen, a later reviews segment no longer sets isReview, so a
          ' path is never flagged as both.
          If Not isAttachment Then
            If relPathSplit(y).ToLower = "reviews" Then
              isReview = True
            End If
          End If
        End If

        y = y + 1
      Loop

      If Not isAttachment And Not isReview Then
        If serverOptions.clientFolder <> -1 Then
          If relPathSplit.Length >= (y + 2) Then
            projectPath.clientID = relPathSplit(y)
            projectPath.projectFolderName = relPathSplit(y + 1)
            ' The project number is derived from the folder name by the server options, not read
            ' from the path.
            projectPath.projectNumber = serverOptions.getProjectNumber(projectPath.projectFolderName)
            If relPathSplit.Length >= (y + 3) Then
              Dim pathString As String = ""

              For n As Integer = y + 2 To relPathSplit.Length - 1
                If pathString.Length > 0 Then pathString += "/"
                pathString += relPathSplit(n)
              Next

              projectPath.path = pathString
            End If
          End If
        Else
          If relPathSplit.Length > y Then
            projectPath.projectFolderName = relPathSplit(y)
            projectPath.projectNumber = serverOptions.getProjectNumber(projectPath.projectFolderName)

            If relPathSplit.Length >= (y + 2) Then
              Dim pathString As String = ""

              For n As Integer = y + 1 To relPathSplit.Length - 1
                If pathString.Length > 0 Then pathString += "/"
                pathString += relPathSplit(n)
              Next

              projectPath.path = pathString
            End If
          End If
        End If
      End If
    End If

    ' Written on every call, which is how authenticate reports these flags whatever its outcome.
    oResponse("isReview") = isReview
    oResponse("isAttachment") = isAttachment

    Return projectPath
  End Function

  ''' <summary>
  ''' Accepts the request path only if its non-empty segments other than "~" equal the ticket's
  ''' segments one for one, ignoring case and reading "+" in the request as a space; an empty ticket
  ''' path accepts every request. Ticket "ClientA/Proj 1" accepts "~/ClientA/Proj+1/" but refuses
  ''' "~/ClientA" (too few) and "~/ClientA/Proj 1/Docs" (too many).
  ''' </summary>
  Private Function validatePathFromAuth(ByVal pathFromAuth As String, ByVal reqPath As String) As Boolean

    If pathFromAuth.Length = 0 Then Return True

    Dim reqPath2() As String = reqPath.Split("/")
    Dim pathFromAuth2() As String = pathFromAuth.Split("/")
    Dim current As Integer = 0
    Dim part As String

    For i As Integer = 0 To reqPath2.Length - 1
      part = OverrideBlank(reqPath2(i))
      If part <> "~" And part.Length > 0 Then
        If current >= pathFromAuth2.Length Then Return False
        If part.ToLower <> OverrideBlank(pathFromAuth2(current)).ToLower Then
          If part.Replace("+", " ").ToLower <> OverrideBlank(pathFromAuth2(current)).ToLower Then Return False
        End If
        current = current + 1
      End If
    Next

    ' Ticket segments left over after all request segments matched mean the request names a parent
    ' of the allowed path.
    If current < pathFromAuth2.Length Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Handles the authorization callback. The state parameter holds an encrypted ticket and a server
  ''' key separated by "~", and field 2 of the decrypted ticket is the company key, as in
  ''' authenticate. That key is compared with the server record's company before validateAuthCode is
  ''' asked to accept the code; malformed state or a refused code ends with nothing written.
  ''' </summary>
  Private Sub boxAuth()
    Dim authCode As String
    Dim state As String
    Dim splitState() As String
    Dim encryptedString As String
    Dim webDavServerKey As Long
    Dim decryptString As String
    Dim splitDecrypt() As String
    Dim companyKey2 As Long

    authCode = OverrideBlank(Request("code"))
    state = OverrideBlank(Request("state"))
    splitState = state.Split("~")
    If splitState.Length >= 2 Then

      encryptedString = OverrideBlank(splitState(0))
      webDavServerKey = OverrideBlank(splitState(1), 0, "")
      decryptString = Decrypt(encryptedString, True, False)
      splitDecrypt = decryptString.Split("|")
      If splitDecrypt.Length >= 3 Then
        ' Sets the page's companyKey, which the comparison below reads.
        Me.companyKey = OverrideBlank(splitDecrypt(2), 0, "")

        'Make sure company key passed back in state and the company key in the webDavServer record match
        Dim dr As DataRow = oCN.ExecuteDataRow(CommandType.Text, "SELECT CompanyKey FROM tWebDavServer (nolock) WHERE WebDavServerKey = " & webDavServerKey)
        ' When no server row is found the comparison is not made and validation follows directly.
        If Not dr Is Nothing Then
          companyKey2 = OverrideNull(dr("CompanyKey"), 0)
          If companyKey <> companyKey2 Then
            Response.Write("Invalid Evrebex credentials")
            Response.End()
            Exit Sub
          End If
        End If

        If BoxWebDav.validateAuthCode(webDavServerKey, authCode) Then
          Response.Write("Box authorization successful. You may close this window now.")
          Response.End()
        End If

      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds a Box client for the current user and company, with the server key from WebDavServerKey
  ''' (0 when missing) and an optional root path.
  ''' </summary>
  Private Function getBoxWD(Optional ByVal rootPath As String = "") As BoxWebDav
    Dim options As WebDAVServerOptions

    options = New WebDAVServerOptions("")
    With options
      .type = GALTEVIO.Framework.WebDAV.ServerType.Box
      .webDavServerKey = OverrideBlank(parms("WebDavServerKey"), 0, "")
      .rootPath = rootPath
    End With

    Return New BoxWebDav(userKey, companyKey, Context.Server, options)
  End Function

  ''' <summary>
  ''' Writes the current access code as bare text after an AccessCode: prefix, then ends the
  ''' response.
  ''' </summary>
  Private Sub getBoxAccessCode()
    Dim boxWD As BoxWebDav

    boxWD = getBoxWD()

    Response.Write("AccessCode:" & boxWD.getCurrentAccessCode(""))
    Response.End()
  End Sub

  Private Sub getBoxDownloadLink()
    Dim boxWD As BoxWebDav

    boxWD = getBoxWD()

    Response.Write("DownloadLink:" & boxWD.getDownloadLink(OverrideBlank(parms("fileID")), False))
    Response.End()
  End Sub

  ''' <summary>
  ''' Builds the same Box options as getBoxWD, but takes the root path from RootPath and returns the
  ''' options without creating a client.
  ''' </summary>
  Private Function getBoxWebDavOptions() As WebDAVServerOptions
    Dim webDavOptions As WebDAVServerOptions

    webDavOptions = New WebDAVServerOptions("")
    With webDavOptions
      .type = GALTEVIO.Framework.WebDAV.ServerType.Box
      .webDavServerKey = OverrideBlank(parms("WebDavServerKey"), 0, "")
      .rootPath = OverrideBlank(parms("RootPath"))
    End With

    Return webDavOptions

  End Function

  ''' <summary>
  ''' Creates folderPath inside the attachments folder under RootPath and writes its id; if that
  ''' folder is missing or the new id is empty or "-1", nothing is written and the request goes on
  ''' to sendResponse.
  ''' </summary>
  Private Sub newBoxAttachmentFolder()
    Dim boxWD As BoxWebDav
    Dim folder As GALTEVIO.Framework.WebDAVListItem
    Dim folderID As String

    boxWD = getBoxWD()
    folder = boxWD.getFolderByPath(boxWD.pathEndsWith(OverrideBlank(parms("RootPath")), False) & "attachments", False)
    If Not folder Is Nothing Then
      folderID = boxWD.newFolder(boxWD.formatPath("", folder.id), OverrideBlank(parms("folderPath")), True, False)
      If folderID.Length > 0 And folderID <> "-1" Then
        Response.Write("FolderID:" & folderID)
        Response.End()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Resolves folderPath through FileBrowser.getFolder, passing company and user in a
  ''' RemoteObjectRequest, and writes the folderID field of the result.
  ''' </summary>
  Private Sub getBoxFolderID()
    Dim remoteRequest As RemoteObjectRequest
    Dim controller As FileBrowser
    Dim folder As ASObject

    remoteRequest = New RemoteObjectRequest(companyKey, userKey)
    With remoteRequest
      .clearParams()
      .addParam("path", OverrideBlank(parms("folderPath")))
    End With

    controller = New FileBrowser
    folder = controller.getFolder(remoteRequest)
    Response.Write("FolderID:" & OverrideBlank(folder("folderID")))
    Response.End()
  End Sub

  ''' <summary>
  ''' Looks up a file by name inside folderID with the client rooted at RootPath and writes the id
  ''' exactly as returned.
  ''' </summary>
  Private Sub getBoxFileID()
    Dim boxWD As BoxWebDav
    Dim fileID As String

    boxWD = getBoxWD(OverrideBlank(parms("RootPath")))
    fileID = boxWD.getFileID(OverrideBlank(parms("folderID")), OverrideBlank(parms("fileName")))
    Response.Write("FileID:" & fileID)
    Response.End()
  End Sub

  ''' <summary>
  ''' Writes a download link for path from the Amazon client built for the company and the requested
  ''' project.
  ''' </summary>
  Private Sub getAmazonDownloadLink()
    Dim amazonWD As AmazonWebDAV

    amazonWD = getAmazonWD()

    Response.Write("DownloadLink:" & amazonWD.getDownloadLink(OverrideBlank(parms("path")), False))
    Response.End()
  End Sub

  ''' <summary>
  ''' Uses the company's server options with project 0 and writes all settings as one prefixed
  ''' string.
  ''' </summary>
  Private Sub getDORLEMEXAmazonSettings()
    Dim amazonWD As DORLEMEXAmazonWebDAV

    amazonWD = New DORLEMEXAmazonWebDAV(userKey, companyKey, Context.Server, f.GetWebDAVServerOptions(companyKey, 0))

    Response.Write("DORLEMEXAmazonSettings:" & amazonWD.getAllSettings)
    Response.End()
  End Sub

  ''' <summary>
  ''' Options come from the company and the ProjectKey parameter, converted with CInt and defaulting
  ''' to 0 when missing.
  ''' </summary>
  Private Function getAmazonWD() As AmazonWebDAV
    Dim webDavOptions As WebDAVServerOptions

    webDavOptions = f.GetWebDAVServerOptions(companyKey, CInt(OverrideBlank(parms("ProjectKey"), 0, "")))

    Return AmazonWebDAV.getAmazonWD(userKey, companyKey, Context.Server, webDavOptions)
  End Function

End Class
End Namespace
