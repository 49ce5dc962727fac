' Serves as the single HTTP endpoint through which WebDAV clients and conversion tools call the
' server. Page_Load reads a method name, checks the caller, runs one private handler and then
' sends the collected response. Handlers share the page's companyKey, userKey, parms and
' oResponse; most of them put values or tables into oResponse for sendResponse. The Box, Amazon
' and download-path handlers instead write plain text straight to Response and end the request.
' Login runs through authenticate, which tries a session ticket first and falls back to digest
' credentials, using getProjectPath and validatePathFromAuth to map the requested path onto
' client, project and subfolder.
Imports System.Web.Services
Imports WJAPI
Imports GALTEVIO.Framework
Imports System.IO
Imports System.Web
Imports System.Xml.Serialization


Namespace WJAPP.Services
    ''' <summary>
    ''' Implements IWebDavService, so getSecurity, updateSecurityPath and deleteSecurityPath can be
    ''' called directly as well as through the dispatcher. The two path methods still read parms and
    ''' companyKey, so they depend on request state that has already been set up.
    ''' </summary>
    Public Class WebDAV
        Inherits WJAPP.Framework.MobilePage
        Implements GALTEVIO.Framework.IWebDavService

        'The Page_Load function manages all requests for the web service
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Any non-empty code value marks a Box OAuth redirect. It goes to boxAuth and skips
            ' initRequest, the dispatcher and sendResponse, so boxAuth has to write all of its own
            ' output.
            If u.OverrideBlank(Request("code")).Length > 0 Then
                boxAuth()
            Else
                Dim checkUserKey As Boolean = True
                ' These methods can be reached without a user key because they run before or
                ' during login or only return fixed data. With checkUserKey False, the company
                ' active check below is skipped as well.
                If u.OverrideBlank(Request("m")) = "getServerOptions" _
                        Or u.OverrideBlank(Request("m")) = "authenticate" _
                        Or u.OverrideBlank(Request("m")) = "verifyDigest" _
                        Or u.OverrideBlank(Request("m")) = "checkVersion" _
                        Or u.OverrideBlank(Request("m")) = "testConnection" _
                        Or u.OverrideBlank(Request("m")) = "getBoxDownloadPath" Then
                    checkUserKey = False
                End If
                ' When initRequest reports failure, the handler stops here and this method sends
                ' no response.
                If Not initRequest(checkUserKey) Then Exit Sub

                If checkUserKey Then
                    ' For checked requests that carry a company, the company row must exist and
                    ' have Active = 1. Otherwise the request ends silently without reaching
                    ' sendResponse. A companyKey of 0 skips this check entirely.
                    If companyKey > 0 Then
                        d.RemoveParameters()
                        d.AddParameter("@CompanyKey", companyKey)
                        Dim dr As DataRow = d.ExecuteDataRow("sptCompanyGetInfo")
                        If dr Is Nothing Then Exit Sub
                        If u.OverrideNull(dr("Active"), 0L) <> 1 Then Exit Sub
                    End If
                End If

                ' methodName is compared case-sensitively with the names below. An unknown name
                ' runs no handler but still falls through to sendResponse.
                Select Case methodName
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
                    Case "verifyDigest"
                        verifyDigest()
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
                    Case "getAttachmentURL"
                        getAttachmentURL()
                End Select

                ' Handlers that call Response.End never reach this line, because Response.End
                ' stops the request.
                sendResponse()
            End If
        End Sub
        ''' <summary>
        ''' Starts a log entry for one WebDAV request. sptWebDavLogInsert returns the new key
        ''' through the output parameter, and it goes back as logKey. logUser and logResponse must
        ''' later be given that key to update the same entry.
        ''' </summary>
        Private Sub logRequest()
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Method", u.OverrideBlank(parms.Item("method")))
            d.AddParameter("@URL", u.OverrideBlank(parms.Item("url")))
            d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
            d.ExecNonQuery("sptWebDavLogInsert")
            oResponse.Item("logKey") = u.OverrideBlank(d.GetParameterValue("@WebDavLogKey"))
        End Sub
        ''' <summary>
        ''' Attaches the current company and user to the existing log entry named by the logKey that
        ''' logRequest returned earlier.
        ''' </summary>
        Private Sub logUser()
            d.RemoveParameters()
            d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, u.cGUID(u.OverrideBlank(parms.Item("logKey"))))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("sptWebDavLogUpdateUser")
        End Sub
        ''' <summary>
        ''' Records the response code for the log entry named by logKey. The responseCode parameter
        ''' is read with a 0 fallback argument.
        ''' </summary>
        Private Sub logResponse()
            d.RemoveParameters()
            d.AddParameter("@WebDavLogKey", SqlDbType.UniqueIdentifier, u.cGUID(u.OverrideBlank(parms.Item("logKey"))))
            d.AddParameter("@ResponseCode", u.DBValue(u.OverrideBlank(parms.Item("responseCode"), 0L)))
            d.ExecNonQuery("sptWebDavLogUpdateResponse")
        End Sub
        Public Function getSecurity(ByVal userKey As Long, ByVal projectNumber As String, ByVal path As String, Optional ByVal nullPath As Boolean = False) As DataTable Implements GALTEVIO.Framework.IWebDavService.getSecurity
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ProjectNumber", projectNumber)
            d.AddParameter("@Path", IIf(nullPath, DBNull.Value, path))
            Return d.ExecuteDataTable("sptWebDavSecurityGet")
        End Function
        ''' <summary>
        ''' Request wrapper around the public overload: it reads all four arguments from parms and
        ''' adds the resulting table to the response.
        ''' </summary>
        Private Sub getSecurity()
            addTable(getSecurity(u.OverrideBlank(parms.Item("userKey"), 0L), u.OverrideBlank(parms.Item("projectNumber")), u.OverrideBlank(parms.Item("path")), u.OverrideBlank(parms.Item("nullPath"), False)))
        End Sub
        ''' <summary>
        ''' Moves or copies security entries from originalPath to newPath within one project of the
        ''' current company. isCopy is passed to sptWebDavSecurityUpdatePath to choose between the
        ''' two, and it is False when absent.
        ''' </summary>
        Public Sub updateSecurityPath() Implements GALTEVIO.Framework.IWebDavService.updateSecurityPath
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectNumber", u.OverrideBlank(parms.Item("projectNumber")))
            d.AddParameter("@OriginalPath", u.OverrideBlank(parms.Item("originalPath")))
            d.AddParameter("@NewPath", u.OverrideBlank(parms.Item("newPath")))
            d.AddParameter("@IsCopy", u.DBBoolValue(u.OverrideBlank(parms.Item("isCopy"), False)))
            d.ExecNonQuery("sptWebDavSecurityUpdatePath")
        End Sub
        Public Sub deleteSecurityPath() Implements GALTEVIO.Framework.IWebDavService.deleteSecurityPath
            ' Logs the company, project and path before the delete, so each security deletion can
            ' be traced afterwards.
            u.logDebug("deleteSecurityLine: companyKey=" & companyKey.ToString & ", projectNumber = " & u.OverrideBlank(parms.Item("projectNumber")) & ", path = " & u.OverrideBlank(parms.Item("path")))
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectNumber", u.OverrideBlank(parms.Item("projectNumber")))
            d.AddParameter("@Path", u.OverrideBlank(parms.Item("path")))
            d.ExecNonQuery("sptWebDavSecurityDeletePath")
        End Sub
        ''' <summary>
        ''' Records a file stored on the WebDAV server as an attachment of the given entity. The
        ''' company's server options are read only to pass useSafeFileName to the insert, and
        ''' Comments is always stored as NULL.
        ''' </summary>
        Private Sub addAttachment()
            Dim serverOptions As WebDAVServerOptions = getWebDAVServerOptions(companyKey)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@AssociatedEntity", u.OverrideBlank(parms.Item("entity")))
            d.AddParameter("@EntityKey", u.OverrideBlank(parms.Item("entityKey")))
            d.AddParameter("@AddedBy", userKey)
            d.AddParameter("@FileName", u.OverrideBlank(parms.Item("fileName")))
            d.AddParameter("@Comments", DBNull.Value)
            d.AddParameter("@Path", u.OverrideBlank(parms.Item("path")))
            d.AddParameter("@Size", u.OverrideBlank(parms.Item("size"), 0L))
            d.AddParameter("@SafeFileName", serverOptions.useSafeFileName)
            d.ExecNonQuery("sptAttachmentInsertWebDav")
        End Sub
        ''' <summary>
        ''' Clients compare their own version with this required version string, which is returned
        ''' without a user key check.
        ''' </summary>
        Private Sub checkVersion()
            oResponse.Item("requiredVersion") = "1.0.4.8"
        End Sub
        ''' <summary>
        ''' Lets a client confirm that the service is reachable. It runs without a user key check.
        ''' </summary>
        Private Sub testConnection()
            oResponse.Item("success") = "true"
        End Sub
        ''' <summary>
        ''' Lists active, unlocked companies with no OwnerCompanyKey whose UsingWebDav flag equals
        ''' the usingWebDav parameter. Because of the LEFT JOIN with ISNULL, a company with no
        ''' tPreference row counts as 0 and appears when usingWebDav is 0.
        ''' </summary>
        Private Sub getConversionCompanies()
            d.RemoveParameters()
            addTable(d.ExecuteDataTable(CommandType.Text, "SELECT c.CompanyKey FROM tCompany c (nolock) LEFT JOIN tPreference p (nolock) ON c.CompanyKey = p.CompanyKey WHERE c.Active = 1 AND ISNULL(c.Locked, 0) = 0 AND c.OwnerCompanyKey IS NULL AND ISNULL(p.UsingWebDav, 0) = " & u.OverrideBlank(parms.Item("usingWebDav"), 0L).ToString))
        End Sub
        ''' <summary>
        ''' Sets UsingWebDav to 1 or 0 from setActive. An activateCompanyKey of 0 applies it to
        ''' every active, unlocked company with no owner, which is the same set
        ''' getConversionCompanies filters. Any other key targets that one company. Companies
        ''' without a tPreference row are unaffected, because this is an UPDATE.
        ''' </summary>
        Private Sub activateWebDavFromConversion()
            Dim activateCompanyKey As Long = u.OverrideBlank(parms.Item("activateCompanyKey"), 0L)
            Dim usingWebDav As Boolean = u.OverrideBlank(parms.Item("setActive"), False)
            Dim updateSQL As String = "UPDATE tPreference SET UsingWebDav = " & IIf(usingWebDav, "1", "0") & " WHERE CompanyKey"
            If activateCompanyKey = 0 Then
                updateSQL &= " IN (SELECT CompanyKey FROM tCompany (nolock) WHERE Active = 1 AND ISNULL(Locked, 0) = 0 AND OwnerCompanyKey IS NULL)"
            Else
                updateSQL &= " = " & activateCompanyKey
            End If

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, updateSQL, True)
        End Sub
        ''' <summary>
        ''' The four result sets are read by position, so sptWebDavGetConversionData must keep
        ''' returning them in this order: folders, security, files, attachments. A Nothing dataset
        ''' adds no tables.
        ''' </summary>
        Private Sub getConversionData()
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim ds As DataSet = d.ExecuteDataset("sptWebDavGetConversionData")
            If Not ds Is Nothing Then
                addTable(ds.Tables(0), "folders")
                addTable(ds.Tables(1), "security")
                addTable(ds.Tables(2), "files")
                addTable(ds.Tables(3), "attachments")
            End If
        End Sub
        ''' <summary>
        ''' Runs sptLinkUpdateWebDavLinks with no parameters, so nothing here limits it to the
        ''' caller's company.
        ''' </summary>
        Private Sub updateLinks()
            d.RemoveParameters()
            d.ExecNonQuery("sptLinkUpdateWebDavLinks")
        End Sub
        ''' <summary>
        ''' Finalizes conversion for the companyKey given in parms, not for the caller's own
        ''' companyKey.
        ''' </summary>
        Private Sub finalizeConversion()
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", u.OverrideBlank(parms.Item("companyKey"), 0L))
            d.ExecNonQuery("sptWebDavFinalizeConversion")
        End Sub
        ''' <summary>
        ''' Stores the WebDAV absolute and relative paths on one tDAFolder row chosen by folderKey.
        ''' A missing folderKey gives the condition FolderKey = 0.
        ''' </summary>
        Private Sub updateFolderPath()
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, _
                           "UPDATE tDAFolder " & _
                           "SET WebDavPath = " & u.SQLValue(u.OverrideBlank(parms.Item("webDAVPath"))) & ", " & _
                           "WebDavRelativePath = " & u.SQLValue(u.OverrideBlank(parms.Item("webDAVRelativePath"))) & " " & _
                           "WHERE FolderKey = " & u.OverrideBlank(parms.Item("folderKey"), 0L), True)
        End Sub
        ''' <summary>
        ''' Sets size and date added on the attachment in the caller's company whose path matches
        ''' regardless of case, and reports whether that row existed. Both sides are upper-cased, so
        ''' a requested /Docs/a.pdf matches a stored /DOCS/A.PDF.
        ''' </summary>
        Private Sub setAttSize()
            Dim attExists As Boolean = True
            Dim sql As String = "SELECT AttachmentKey FROM tAttachment (nolock) WHERE CompanyKey = " & companyKey & " AND UPPER(Path) = @Path"
            d.RemoveParameters()
            d.AddParameter("@Path", u.OverrideBlank(parms.Item("path")).ToUpper)
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
            ' An empty lookup does not stop the update below; that UPDATE then changes no row, and
            ' attExists is returned as False.
            If dt.Rows.Count = 0 Then
                attExists = False
            End If
            sql = "UPDATE tAttachment SET Size = " & u.OverrideBlank(parms.Item("size"), 0L) & ", DateAdded = '" & u.getSQLDate(parms.Item("dateAdded"), False) & "' WHERE CompanyKey = " & companyKey & " AND UPPER(Path) = @Path"
            ' The parameters were cleared after the lookup, so @Path is added again for the
            ' UPDATE's own condition.
            d.RemoveParameters()
            d.AddParameter("@Path", u.OverrideBlank(parms.Item("path")).ToUpper)
            d.ExecNonQuery(CommandType.Text, sql, True)
            oResponse.Item("attExists") = attExists
        End Sub
        ''' <summary>
        ''' Returns the key, file name and path of every attachment in the caller's company, with no
        ''' further filter.
        ''' </summary>
        Private Sub getAttList()
            d.RemoveParameters()
            addTable(d.ExecuteDataTable(CommandType.Text, "SELECT AttachmentKey, FileName, Path FROM tAttachment (nolock) WHERE CompanyKey = " & companyKey.ToString))
        End Sub
        ''' <summary>
        ''' Renames one attachment chosen only by attachmentKey.
        ''' </summary>
        Private Sub updateAttachmentFileName()
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "UPDATE tAttachment SET FileName = " & u.SQLValue(u.OverrideBlank(parms.Item("fileName"))) & " WHERE AttachmentKey = " & u.OverrideBlank(parms.Item("attachmentKey"), 0L), True)
        End Sub
        ''' <summary>
        ''' Lists the project numbers and names for the caller's company.
        ''' </summary>
        Private Sub getProjects()
            d.RemoveParameters()
            addTable(d.ExecuteDataTable(CommandType.Text, "SELECT ProjectNumber, ProjectName FROM tProject (nolock) WHERE CompanyKey = " & companyKey.ToString))
        End Sub
        ''' <summary>
        ''' Writes one entity's folder and file rights on a path through sptWebDavSecurityUpdate.
        ''' ModifyFolderSecurity is always sent as 0, whatever the request says.
        ''' </summary>
        Private Sub updateSecurityFromConversion()
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms.Item("projectKey")))
            d.AddParameter("@Entity", u.OverrideBlank(parms.Item("entity")))
            d.AddParameter("@EntityKey", u.OverrideBlank(parms.Item("entityKey"), 0L))
            d.AddParameter("@Path", u.OverrideBlank(parms.Item("path")))
            d.AddParameter("@AddFolder", u.OverrideBlank(parms.Item("addFolder"), 0L))
            d.AddParameter("@DeleteFolder", u.OverrideBlank(parms.Item("deleteFolder"), 0L))
            d.AddParameter("@RenameMoveFolder", u.OverrideBlank(parms.Item("renameMoveFolder"), 0L))
            d.AddParameter("@ViewFolder", u.OverrideBlank(parms.Item("viewFolder"), 0L))
            d.AddParameter("@ModifyFolderSecurity", 0L)
            d.AddParameter("@AddFile", u.OverrideBlank(parms.Item("addFile"), 0L))
            d.AddParameter("@UpdateFile", u.OverrideBlank(parms.Item("updateFile"), 0L))
            d.AddParameter("@DeleteFile", u.OverrideBlank(parms.Item("deleteFile"), 0L))
            d.AddParameter("@RenameMoveFile", u.OverrideBlank(parms.Item("renameMoveFile"), 0L))
            d.ExecNonQuery("sptWebDavSecurityUpdate")
            ' The procedure's return value is taken as the security key that the folder right rows
            ' are then pointed at.
            Dim securityKey As Long = d.ReturnValue
            d.RemoveParameters()
            ' Folder right rows are matched by folderKey, the old entity name and entityKey. Only
            ' the entity name is sent as a parameter.
            d.AddParameter("@Entity", u.OverrideBlank(parms.Item("oldEntity")))
            d.ExecNonQuery(CommandType.Text, "UPDATE tDAFolderRight SET WebDavSecurityKey = " & securityKey.ToString & " WHERE FolderKey = " & u.OverrideBlank(parms.Item("folderKey"), 0L).ToString & " AND Entity = @Entity AND EntityKey = " & u.OverrideBlank(parms.Item("entityKey"), 0L).ToString, True)
        End Sub
        Private Sub initSecurityFromConversion()
            d.RemoveParameters()
            ' When allCompanies is True, the procedure receives -1 in place of the caller's
            ' company key.
            d.AddParameter("@CompanyKey", IIf(u.OverrideBlank(parms.Item("allCompanies"), False), -1, companyKey))
            d.ExecNonQuery("sptWebDavSecurityInitDefault")
        End Sub
        ''' <summary>
        ''' Writes either the new WebDAV path or the conversion log on one tDAFile row, never both.
        ''' A non-empty webDavPath sets WebDavPath; otherwise conversionLog is stored, even when it
        ''' is empty.
        ''' </summary>
        Private Sub updateFileForConversion()
            Dim webDavPath As String = u.OverrideBlank(parms.Item("webDavPath"))
            Dim conversionLog As String = u.OverrideBlank(parms.Item("conversionLog"))
            Dim SQL As String = "UPDATE tDAFile SET"
            If webDavPath.Length > 0 Then
                SQL &= " WebDavPath = " & u.SQLValue(webDavPath)
            Else
                SQL &= " WebDavConversionLog = " & u.SQLValue(conversionLog)
            End If
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, SQL & " WHERE FileKey = " & u.OverrideBlank(parms.Item("fileKey"), 0L).ToString, True)
        End Sub
        ''' <summary>
        ''' Same pattern for tAttachment: a non-empty path parameter replaces Path; otherwise
        ''' conversionLog is written to the attachment.
        ''' </summary>
        Private Sub updateAttachmentForConversion()
            Dim webDavPath As String = u.OverrideBlank(parms.Item("path"))
            Dim conversionLog As String = u.OverrideBlank(parms.Item("conversionLog"))
            Dim SQL As String = "UPDATE tAttachment SET"
            If webDavPath.Length > 0 Then
                SQL &= " Path = " & u.SQLValue(webDavPath)
            Else
                SQL &= " WebDavConversionLog = " & u.SQLValue(conversionLog)
            End If
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, SQL & " WHERE AttachmentKey = " & u.OverrideBlank(parms.Item("attachmentKey"), 0L).ToString, True)
        End Sub
        ''' <summary>
        ''' Marks one project's files as archived. This handler only ever sets the flag to 1.
        ''' </summary>
        Private Sub setProjectArchive()
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "UPDATE tProject SET FilesArchived = 1 WHERE ProjectKey = " & u.OverrideBlank(parms.Item("projectKey"), 0L).ToString, True)
        End Sub
        ''' <summary>
        ''' Looks up a client company under ownerCompanyKey by client ID and returns that single
        ''' row, converted through u.getASObjectFromDataRow, as clientRow.
        ''' </summary>
        Private Sub getSafeClientNames()
            d.RemoveParameters()
            d.AddParameter("@OwnerCompanyKey", u.OverrideBlank(parms.Item("ownerCompanyKey"), 0L))
            d.AddParameter("@ClientID", u.OverrideBlank(parms.Item("clientID")))
            oResponse.Item("clientRow") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptCompanyGetForWebDav"))
        End Sub
        ''' <summary>
        ''' Same lookup for a project, by company key and project number, returned as projectRow.
        ''' </summary>
        Private Sub getSafeProjectNames()
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", u.OverrideBlank(parms.Item("companyKey"), 0L))
            d.AddParameter("@ProjectNumber", u.OverrideBlank(parms.Item("projectNumber")))
            oResponse.Item("projectRow") = u.getASObjectFromDataRow(d.ExecuteDataRow("sptProjectGetForWebDav"))
        End Sub
        ''' <summary>
        ''' Passes the folder sync for one project to WebDAVFileSync, which is handed oResponse and
        ''' can write into it directly. A positive result is treated as an error code and passed to
        ''' appendError. A result of 0 or below adds nothing.
        ''' </summary>
        Private Sub syncWebDAVFilesPerProject()
            Dim WebDAVFileSync As New GALTEVIO.Framework.WebDAVFileSync

            Dim result As Long = 0

            With WebDAVFileSync
                ' projectKey is passed from parms as received, with no fallback applied.
                .projectKey = parms.Item("projectKey")
                .companyKey = companyKey
                .userKey = userKey
                .response = oResponse
            End With

            result = WebDAVFileSync.updateFoldersPerProject()

            If result > 0 Then
                appendError(result)
            End If
        End Sub
        ''' <summary>
        ''' Uses the same WebDAVFileSync setup as syncWebDAVFilesPerProject and adds the table from
        ''' getProjectKeyList to the response.
        ''' </summary>
        Private Sub getProjectKeyList()
            Dim WebDAVFileSync As New GALTEVIO.Framework.WebDAVFileSync

            With WebDAVFileSync
                .projectKey = parms.Item("projectKey")
                .companyKey = companyKey
                .userKey = userKey
                .response = oResponse
            End With

            addTable(WebDAVFileSync.getProjectKeyList)
        End Sub
        Private Sub getBoxDownloadPath()
            ' Writes the BoxDownloadPath app setting, or the literal folder shown when the setting
            ' is blank, as bare text. It then ends the request, so the caller gets a path rather
            ' than the usual response.
            Response.Write(u.EndsWith(u.OverrideBlank(u.GetAppSetting("BoxDownloadPath"), "C:\Evrebex\TempBoxFiles\"), "\"))
            Response.End()
        End Sub
        ''' <summary>
        ''' Looks up a WebDAV server by name and returns its client and project folder settings as
        ''' an options string. Only those four fields and the server key come from the row; type is
        ''' fixed to Other and the remaining strings are empty. When no server matches,
        ''' serverOptions is left out of the response.
        ''' </summary>
        Private Sub getServerOptions()
            d.RemoveParameters()
            d.AddParameter("@Name", u.OverrideBlank(parms.Item("serverName")))
            Dim dr As DataRow = d.ExecuteDataRow("sptWebDavServerGetByName")
            If Not dr Is Nothing Then
                Dim serverOptions As New WebDAVServerOptions("", u.OverrideNull(dr("ClientFolder")), u.OverrideNull(dr("ClientSep")), u.OverrideNull(dr("ProjectFolder")), u.OverrideNull(dr("ProjectSep")), GALTEVIO.Framework.WebDAV.ServerType.Other, "", "", "", "", "", u.OverrideNull(dr("WebDavServerKey"), 0L))
                oResponse.Item("serverOptions") = serverOptions.optionsString
            End If
        End Sub
        ''' <summary>
        ''' Authenticates a WebDAV request and, on success, returns the user, the company and the
        ''' security for the requested path. A non-empty ticket is tried first, and the method
        ''' returns early only when that ticket grants a session. Every other case, including a
        ''' ticket that fails to parse, falls through to digest authentication below.
        ''' </summary>
        Private Sub authenticate()
            Dim authFromHeaders As Boolean = u.OverrideBlank(parms.Item("authFromHeaders"), False)
            Dim DORLEMEXAuthentication As String = u.OverrideBlank(parms.Item("DORLEMEXAuthentication"))
            Dim relativePath As String = u.OverrideBlank(parms.Item("relativePath"))
            If DORLEMEXAuthentication.Length > 0 Then
                Dim sessionAuthentication As Boolean = False
                ' These locals shadow the page's userKey and companyKey, so the page fields stay
                ' unchanged while the ticket is checked.
                Dim userKey As Long = 0
                Dim companyKey As Long = 0
                Dim extra As String = ""
                Dim hasExtra As Boolean = False

                If AuthTicket.IsV2(DORLEMEXAuthentication) Then
                    Dim parsedTicket As AuthTicket.Claims = Nothing
                    ' New-format tickets are parsed against the scopes listed. authFromHeaders is
                    ' kept only when the ticket's scope is exactly webdavserver.
                    If AuthTicket.TryParseV2(DORLEMEXAuthentication, "webdav,session,webdavserver", parsedTicket) Then
                        sessionAuthentication = True
                        authFromHeaders = authFromHeaders AndAlso String.Equals(parsedTicket.Scope, "webdavserver", StringComparison.Ordinal)
                        userKey = parsedTicket.UserKey
                        companyKey = parsedTicket.CompanyKey
                        extra = parsedTicket.Extra
                        hasExtra = extra.Length > 0
                    End If
                Else
                    ' Older tickets are the result of u.Decrypt split on |. Field 1 is the user
                    ' key, field 2 the company key, field 3 an optional timestamp and field 4 an
                    ' optional path restriction; field 0 is not read here. With fewer than three
                    ' fields, sessionAuthentication stays False.
                    Dim decryptedAuthentication As String = u.Decrypt(DORLEMEXAuthentication, True)
                    Dim DORLEMEXAuthArray As String() = decryptedAuthentication.Split("|")
                    If DORLEMEXAuthArray.Length >= 3 Then
                        If authFromHeaders Then
                            ' A header-based request must carry the timestamp field; without it,
                            ' authentication fails at once.
                            If DORLEMEXAuthArray.Length < 4 Then
                                setAuthenticateResponse(False)
                                Exit Sub
                            End If
                            Dim legacyTimestampEpoch As Long = u.OverrideBlank(DORLEMEXAuthArray(3), 0&)
                            Dim serverNow As Date = Now()
                            serverNow = serverNow.ToUniversalTime
                            serverNow = serverNow.AddMinutes(15)
                            Dim serverEpoch As Long = serverNow.Ticks
                            ' The stamp is compared in ticks with UTC now plus 15 minutes. It
                            ' fails when it lies more than 15 minutes in the future, or when it is
                            ' a server stamp more than 15 minutes old. AndAlso binds tighter than
                            ' OrElse, so the age test applies only to server stamps: a server
                            ' stamp 20 minutes old fails, while one 10 minutes old passes.
                            If legacyTimestampEpoch > serverEpoch OrElse AuthTicket.IsServerStamp(legacyTimestampEpoch) AndAlso serverNow.AddMinutes(-30).Ticks > legacyTimestampEpoch Then
                                setAuthenticateResponse(False)
                                Exit Sub
                            End If
                            ' Once the checks pass, header authentication stays on only if the
                            ' stamp is a server stamp.
                            authFromHeaders = AuthTicket.IsServerStamp(legacyTimestampEpoch)
                        End If

                        userKey = u.OverrideBlank(DORLEMEXAuthArray(1), 0L)
                        companyKey = u.OverrideBlank(DORLEMEXAuthArray(2), 0L)
                        ' A fifth field is taken as the path restriction. hasExtra is set even
                        ' when that field is empty, but validatePathFromAuth accepts any request
                        ' path for an empty restriction.
                        If DORLEMEXAuthArray.Length >= 5 Then
                            extra = u.OverrideBlank(DORLEMEXAuthArray(4))
                            hasExtra = True
                        End If
                        ' AuthTicket.LegacyAllowed decides whether a legacy ticket still grants a
                        ' session for this user and company.
                        sessionAuthentication = AuthTicket.LegacyAllowed("v1-webdav", userKey, companyKey)
                        ' a stamp that reads as a date is the ticket's expiry, in UTC
                        Dim legacyExpiry As Date
                        ' A past expiry revokes a session that LegacyAllowed granted. A stamp that
                        ' does not parse as a date leaves the result unchanged.
                        If DORLEMEXAuthArray.Length >= 4 AndAlso Date.TryParse(DORLEMEXAuthArray(3), legacyExpiry) AndAlso legacyExpiry < Now.ToUniversalTime Then sessionAuthentication = False
                    End If
                End If

                If sessionAuthentication Then
                    Dim MacWebDAVSecurity As New GALTEVIO.Framework.MacWebDAVSecurity(Me)
                    ' getProjectPath runs here and, as a side effect, also writes isReview and
                    ' isAttachment into the response.
                    MacWebDAVSecurity.init(userKey, companyKey, getProjectPath(), authFromHeaders)
                    If hasExtra Then
                        ' With a path restriction, the requested relativePath must match it
                        ' exactly before any success is reported.
                        If Not validatePathFromAuth(extra, relativePath) Then
                            ' Show Error
                            setAuthenticateResponse(False)
                            Exit Sub
                        End If
                    End If
                    setAuthenticateResponse(True, userKey, companyKey)
                    ' Security is resolved for fileName under relativePath, with ~ passed as the
                    ' root marker.
                    Dim securityItem As GALTEVIO.Framework.SecurityItem = MacWebDAVSecurity.getSecurityForPath(u.OverrideBlank(parms.Item("fileName")), "~", u.OverrideBlank(parms.Item("relativePath")))
                    If hasExtra Then
                        ' For restricted tickets, the resolved item is replaced by one that
                        ' carries only the project key, the path and viewFolder. None of the other
                        ' rights of the resolved item are copied to the client.
                        Dim hiddenSecurity As New SecurityItem(Nothing)
                        ' Show Hidden Row
                        hiddenSecurity.projectKey = securityItem.projectKey
                        hiddenSecurity.path = securityItem.path
                        hiddenSecurity.viewFolder = securityItem.viewFolder
                        securityItem = hiddenSecurity
                    End If
                    oResponse.Item("security") = securityItem.row
                    Exit Sub
                End If
            End If

            ' Fallback: digest credentials built from the forwarded authorization header, the
            ' remote address and the HTTP method.
            Dim MacWebDAVDigestAuthentication As New GALTEVIO.Framework.MacWebDAVDigestAuthentication(u.OverrideBlank(parms.Item("digestAuthorizationHeader")), u.OverrideBlank(parms.Item("requestRemoteAddr")), u.OverrideBlank(parms.Item("requestHTTPMethod")))
            With MacWebDAVDigestAuthentication
                If .authenticated() Then
                    setAuthenticateResponse(True, .userKey, .companyKey)
                    Dim MacWebDAVSecurity As New GALTEVIO.Framework.MacWebDAVSecurity(Me)
                    MacWebDAVSecurity.init(.userKey, .companyKey, getProjectPath)
                    oResponse.Item("security") = MacWebDAVSecurity.getSecurityForPath(u.OverrideBlank(parms.Item("fileName")), "~", u.OverrideBlank(parms.Item("relativePath"))).row
                Else
                    setAuthenticateResponse(False)
                    ' On failure, the nonce is returned so the client can answer a fresh
                    ' challenge.
                    oResponse.Item("nonce") = .nonceValue
                End If
            End With
        End Sub
        ''' <summary>
        ''' Checks digest credentials without a remote address. On success it returns ha1 along with
        ''' the user and company.
        ''' </summary>
        Private Sub verifyDigest()
            Dim MacWebDAVDigestAuthentication As New GALTEVIO.Framework.MacWebDAVDigestAuthentication(u.OverrideBlank(parms.Item("digestAuthorizationHeader")), "", u.OverrideBlank(parms.Item("requestHTTPMethod")))
            If MacWebDAVDigestAuthentication.authenticated Then
                setAuthenticateResponse(True, MacWebDAVDigestAuthentication.userKey, MacWebDAVDigestAuthentication.companyKey)
                oResponse.Item("ha1") = MacWebDAVDigestAuthentication.ha1
            Else
                setAuthenticateResponse(False)
            End If
        End Sub
        ''' <summary>
        ''' userKey and companyKey are set only on success, so a failed response carries nothing but
        ''' authenticated = False.
        ''' </summary>
        Private Sub setAuthenticateResponse(ByVal authenticated As Boolean, Optional ByVal userKey As Long = 0, Optional ByVal companyKey As Long = 0)
            oResponse.Item("authenticated") = authenticated
            If authenticated Then
                oResponse.Item("userKey") = userKey
                oResponse.Item("companyKey") = companyKey
            End If
        End Sub
        ''' <summary>
        ''' Splits relativePath on / and skips segments up to and including the first one equal to
        ''' the active folder name or archive, noting whether an attachments or reviews segment came
        ''' before it. The segments after that point are read as client, project folder and
        ''' sub-path, or as project folder and sub-path when the server has no client folder.
        ''' Attachment and review paths leave projectPath empty.
        ''' </summary>
        Private Function getProjectPath() As GALTEVIO.Framework.ProjectPath
            Dim serverOptions As New GALTEVIO.Framework.WebDAVServerOptions(u.OverrideBlank(parms.Item("serverOptions")))
            Dim relativePath As String = u.OverrideBlank(parms.Item("relativePath"))
            Dim projectPath As New ProjectPath
            Dim isAttachment As Boolean = False
            Dim isReview As Boolean = False
            Dim pathArray As String() = relativePath.Split("/")
            If pathArray.Length > 0 Then
                Dim p As Integer = 0
                Dim activeFound As Boolean = False
                ' p ends one past the matching segment. If no segment matches, p equals the
                ' segment count, and the length checks below leave projectPath empty.
                While Not activeFound And p < pathArray.Length
                    If pathArray(p).ToLower = GALTEVIO.Framework.WebDAV.ACTIVE_FOLDER Or pathArray(p).ToLower = "archive" Then
                        activeFound = True
                    End If
                    If Not activeFound Then
                        If pathArray(p).ToLower = "attachments" Then
                            isAttachment = True
                        End If
                        ' A reviews segment counts only when no attachments segment was seen
                        ' before it.
                        If Not isAttachment Then
                            If pathArray(p).ToLower = "reviews" Then
                                isReview = True
                            End If
                        End If
                    End If
                    p += 1
                End While
                If Not isAttachment And Not isReview Then
                    If Not serverOptions.clientFolder = WebDAVServerOptions.ClientOption.NOT_USED Then 'Start with client
                        ' Example with a client folder: x/archive/C1/P-100/docs/a.pdf stops with p
                        ' = 2. It gives clientID C1, projectFolderName P-100 and path docs/a.pdf.
                        ' archive/C1 has only two segments, fails the check and sets nothing.
                        If pathArray.Length >= p + 2 Then
                            projectPath.clientID = pathArray(p)
                            projectPath.projectFolderName = pathArray(p + 1)
                            ' The project number is derived from the folder name by
                            ' serverOptions.getProjectNumber.
                            projectPath.projectNumber = serverOptions.getProjectNumber(projectPath.projectFolderName)
                            If pathArray.Length >= p + 3 Then
                                Dim path As String = ""
                                For i As Integer = p + 2 To pathArray.Length - 1
                                    If path.Length > 0 Then
                                        path &= "/"
                                    End If
                                    path &= pathArray(i)
                                Next
                                projectPath.path = path
                            End If
                        End If
                    Else
                        ' Without a client folder, the project folder is the first segment after
                        ' the matched one. For example, archive/P-100/docs gives P-100 and the
                        ' path docs.
                        If pathArray.Length >= p + 1 Then
                            projectPath.projectFolderName = pathArray(p)
                            projectPath.projectNumber = serverOptions.getProjectNumber(projectPath.projectFolderName)
                            If pathArray.Length >= p + 2 Then
                                Dim path As String = ""
                                For i As Integer = p + 1 To pathArray.Length - 1
                                    If path.Length > 0 Then
                                        path &= "/"
                                    End If
                                    path &= pathArray(i)
                                Next
                                projectPath.path = path
                            End If
                        End If
                    End If
                End If
            End If
            oResponse.Item("isReview") = isReview
            oResponse.Item("isAttachment") = isAttachment
            Return projectPath
        End Function
        ''' <summary>
        ''' Requires the request path to match the restriction segment by segment, ignoring case,
        ''' with ~ and empty request segments skipped. A request segment also matches once each + is
        ''' read as a space, so My+Folder matches my folder. With the restriction Proj/Docs,
        ''' ~/Proj/Docs passes while ~/Proj/Docs/Sub and ~/Proj both fail. A trailing / in the
        ''' restriction adds an empty segment that no request segment can match.
        ''' </summary>
        Private Function validatePathFromAuth(ByVal pathFromAuth As String, ByVal reqPath As String) As Boolean
            ' This function checks our user has correct rights to path from Link Master
            If pathFromAuth.Length = 0 Then
                Return True
            Else
                Dim reqPathArr As String() = reqPath.Split("/")
                Dim pathFromAuthArr As String() = pathFromAuth.Split("/")

                Dim pathFromAuthIndex As Integer = 0
                Dim currReqPathItem As String
                For i As Integer = 0 To reqPathArr.Length - 1
                    currReqPathItem = u.OverrideBlank(reqPathArr(i))
                    If Not currReqPathItem = "~" And Not currReqPathItem.Length = 0 Then
                        ' Running out of restriction segments while request segments remain means
                        ' the request reaches deeper than the restriction allows.
                        If pathFromAuthIndex >= pathFromAuthArr.Length Then Return False
                        If Not currReqPathItem.ToLower = u.OverrideBlank(pathFromAuthArr(pathFromAuthIndex)).ToLower Then
                            If Not currReqPathItem.Replace("+", " ").ToLower = u.OverrideBlank(pathFromAuthArr(pathFromAuthIndex)).ToLower Then
                                Return False
                            End If
                        End If
                        pathFromAuthIndex += 1
                    End If
                Next
                If pathFromAuthIndex < pathFromAuthArr.Length Then
                    ' Req Path ran out before pathFromAuth, therefore unauthorized
                    Return False
                Else
                    Return True
                End If
            End If
        End Function
        ''' <summary>
        ''' Handles the Box OAuth redirect, whose state carries the caller's auth code and the
        ''' WebDAV server key joined by ~. The auth code must parse for the webdav or session scope.
        ''' If the server row exists it must belong to the same company; a key with no row skips
        ''' that comparison. Only after these checks is Box's code validated for that server.
        ''' </summary>
        Private Sub boxAuth()
            Dim boxCode As String = u.OverrideBlank(Request("code"))
            Dim boxState As String = u.OverrideBlank(Request("state"))
            Dim arState() As String = boxState.Split("~")
            If arState.Length >= 2 Then
                Dim authCode As String = u.OverrideBlank(arState(0))
                Dim webDavServerKey As Long = u.OverrideBlank(arState(1), 0L)

                Dim userKey As Long = 0
                Dim companyKey As Long = 0
                If u.parseAuth(authCode, userKey, companyKey, False, "webdav,session") Then
                    ' The parsed company is copied into the page field so the server's company can
                    ' be compared against it.
                    Me.companyKey = companyKey
                    Dim drServer As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT CompanyKey FROM tWebDavServer (nolock) WHERE WebDavServerKey = " & webDavServerKey)
                    If Not drServer Is Nothing Then
                        Dim serverCompanyKey As Long = u.OverrideNull(drServer("CompanyKey"), 0L)
                        If Me.companyKey <> serverCompanyKey Then
                            Response.Write("Invalid Evrebex credentials")
                            Response.End()
                            Exit Sub
                        End If
                    End If

                    ' Success writes a plain message and ends the request; the failure paths go
                    ' through printEndPage.
                    If BoxWebDav.validateAuthCode(webDavServerKey, boxCode) Then
                        Response.Write("Box authorization successful. You may close this window now.")
                        Response.End()

                    Else
                        printEndPage("Box authorization failed.")
                    End If
                Else
                    'User not authenticated
                    printEndPage("User Authentication Failed")
                End If
            Else
                printEndPage("Not enough data provided for Box Authentication.")
            End If
        End Sub
        ''' <summary>
        ''' Builds a BoxWebDav for the current user and company, with Box options taken from the
        ''' request's WebDavServerKey and the given root path, which is empty by default.
        ''' </summary>
        Private Function getBoxWD(Optional ByVal rootPath As String = "") As BoxWebDav
            Dim boxWDServerOptions As New GALTEVIO.Framework.WebDAVServerOptions("")
            boxWDServerOptions.type = GALTEVIO.Framework.WebDAV.ServerType.Box
            boxWDServerOptions.webDavServerKey = u.OverrideBlank(parms.Item("WebDavServerKey"), 0L)
            boxWDServerOptions.rootPath = rootPath
            Return New BoxWebDav(userKey, companyKey, Server, boxWDServerOptions)
        End Function
        ''' <summary>
        ''' The Box handlers write a labelled plain-text value such as AccessCode: or DownloadLink:
        ''' and end the request, so callers parse the label rather than the usual response.
        ''' </summary>
        Private Sub getBoxAccessCode()
            Dim boxWD As BoxWebDav = getBoxWD()
            Response.Write("AccessCode:" & boxWD.getCurrentAccessCode)
            Response.End()
        End Sub
        Private Sub getBoxDownloadLink()
            Dim boxWD As BoxWebDav = getBoxWD()
            Response.Write("DownloadLink:" & boxWD.getDownloadLink(u.OverrideBlank(parms.Item("fileID"))))
            Response.End()
        End Sub
        Private Function getBoxWebDavOptions() As GALTEVIO.Framework.WebDAVServerOptions
            Dim serverOptions As New GALTEVIO.Framework.WebDAVServerOptions("")
            With serverOptions
                .type = GALTEVIO.Framework.WebDAV.ServerType.Box
                .webDavServerKey = u.OverrideBlank(parms.Item("WebDavServerKey"), 0L)
                .rootPath = u.OverrideBlank(parms.Item("RootPath"))
            End With
            Return serverOptions
        End Function
        ''' <summary>
        ''' Finds the attachments folder under RootPath and creates folderPath inside it. FolderID
        ''' is written only when the returned id is non-empty and not -1. When the folder is missing
        ''' or creation fails, nothing is written and the request goes on to sendResponse.
        ''' </summary>
        Private Sub newBoxAttachmentFolder()
            Dim boxWD As BoxWebDav = getBoxWD()
            Dim attFolder As GALTEVIO.Framework.WebDAVListItem = boxWD.getFolderByPath(boxWD.pathEndsWith(u.OverrideBlank(parms.Item("RootPath"))) & "attachments")
            If Not attFolder Is Nothing Then
                Dim folderID As String = boxWD.newFolder(boxWD.formatPath("", attFolder.id), u.OverrideBlank(parms.Item("folderPath")))
                If folderID.Length > 0 And Not folderID = "-1" Then
                    Response.Write("FolderID:" & folderID)
                    Response.End()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Resolves a folder id through FileBrowser.getFolder for the current company and user,
        ''' rather than through BoxWebDav.
        ''' </summary>
        Private Sub getBoxFolderID()
            Dim rObj As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            With rObj
                .clearParams()
                .addParam("path", u.OverrideBlank(parms.Item("folderPath")))
            End With
            Dim fb As New GALTEVIO.Framework.FileBrowser()
            Dim aso As com.TheSilentGroup.Fluorine.ASObject = fb.getFolder(rObj)
            Response.Write("FolderID:" & u.OverrideBlank(aso.Item("folderID")))
            Response.End()
        End Sub
        Private Sub getBoxFileID()
            ' Unlike the other Box handlers, this one passes the RootPath from parms, and the file
            ' is looked up by folder id and file name under that root.
            Dim boxWD As BoxWebDav = getBoxWD(u.OverrideBlank(parms.Item("RootPath")))
            Response.Write("FileID:" & boxWD.getFileID(u.OverrideBlank(parms.Item("folderID")), u.OverrideBlank(parms.Item("fileName"))))
            Response.End()
        End Sub
        ''' <summary>
        ''' Returns an Amazon download link for a path, using the company's own WebDAV server
        ''' options through getAmazonWD.
        ''' </summary>
        Private Sub getAmazonDownloadLink()
            Dim amazonWD As AmazonWebDAV = getAmazonWD()
            Response.Write("DownloadLink:" & amazonWD.getDownloadLink(u.OverrideBlank(parms.Item("path"))))
            Response.End()
        End Sub
        ''' <summary>
        ''' Writes the settings string from getAllSettings after a fixed label and ends the request.
        ''' </summary>
        Private Sub getDORLEMEXAmazonSettings()
            Dim DORLEMEXAmazonWebDav As New GALTEVIO.Framework.DORLEMEXAmazonWebDAV(userKey, companyKey, Server, getWebDAVServerOptions(companyKey))
            Response.Write("DORLEMEXAmazonSettings:" & DORLEMEXAmazonWebDav.getAllSettings)
            Response.End()
        End Sub
        Private Function getAmazonWD() As AmazonWebDAV
            Return AmazonWebDAV.getAmazonWD(userKey, companyKey, Server, getWebDAVServerOptions(companyKey))
        End Function
        ''' <summary>
        ''' Gathers Amazon details into an ASObject and asks FileBrowser for the attachment URL,
        ''' which is written as plain text. For the hosted variant, the bucket, prefix and token
        ''' come from the stored settings; for a plain Amazon server, the bucket and token come from
        ''' the request. The two checks are independent, so if both flags were set, the second would
        ''' overwrite bucket and key.
        ''' </summary>
        Private Sub getAttachmentURL()
            Dim serverOptions As WebDAVServerOptions = getWebDAVServerOptions(companyKey)
            Dim WebDavServerOptions As New com.TheSilentGroup.Fluorine.ASObject
            If serverOptions.isDORLEMEXAmazon Then
                Dim DORLEMEXAmazonWebDav As New GALTEVIO.Framework.DORLEMEXAmazonWebDAV(userKey, companyKey, Server, getWebDAVServerOptions(companyKey))
                Dim dorlemexAmazonSettings As New DORLEMEXAmazonSettings(DORLEMEXAmazonWebDav.getAllSettings)
                WebDavServerOptions.item("amazonPathPrefix") = dorlemexAmazonSettings.prefix
                WebDavServerOptions.item("amazonBucket") = dorlemexAmazonSettings.bucketName
                With DORLEMEXAmazonWebDav
                    ' The stored token goes through u.Decrypt and is split. Only the access key
                    ' half is copied into the options.
                    .splitAccessKeys(u.Decrypt(dorlemexAmazonSettings.authToken, True))
                    WebDavServerOptions.item("amazonKey") = .accessKey
                End With
            End If
            If serverOptions.isAmazon Then
                Dim amazonWebDAV As New GALTEVIO.Framework.AmazonWebDAV(userKey, companyKey, Server, getWebDAVServerOptions(companyKey))
                WebDavServerOptions.item("amazonBucket") = u.OverrideBlank(parms.Item("amazonBucketName"))
                With amazonWebDAV
                    .splitAccessKeys(u.Decrypt(u.OverrideBlank(parms.Item("webDavAuthToken")), True))
                    WebDavServerOptions.item("amazonKey") = .accessKey
                End With
            End If
            Dim rObj As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            With rObj
                .clearParams()
                .addParam("webDAVServerOptions", WebDavServerOptions)
                .addParam("Path", u.OverrideBlank(parms.Item("path")))
                .addParam("FileName", u.OverrideBlank(parms.Item("fileName")))
                .addParam("FileID", u.OverrideBlank(parms.Item("fileID")))
            End With

            Dim fb As New GALTEVIO.Framework.FileBrowser()
            Dim aso As com.TheSilentGroup.Fluorine.ASObject = fb.getAttachmentURL(rObj)
            Response.Write((aso.Item("attachmentURL")))
            Response.End()
        End Sub
        ''' <summary>
        ''' Parses the pipe-separated settings string in order: auth token, URL, bucket name,
        ''' prefix. With fewer than four fields, every member stays Nothing; fields beyond the
        ''' fourth are ignored.
        ''' </summary>
        Private Class DORLEMEXAmazonSettings
            Public authToken As String
            Public URL As String
            Public bucketName As String
            Public prefix As String
            Sub New(ByVal settings As String)
                Dim arSettings As String() = settings.Split("|")
                If arSettings.Length >= 4 Then
                    Me.authToken = arSettings(0)
                    Me.URL = arSettings(1)
                    Me.bucketName = arSettings(2)
                    Me.prefix = arSettings(3)
                End If
            End Sub
        End Class
    End Class
End Namespace
