' Answers remote requests for project and campaign file folders: listing and counting folders,
' searching files, file history, upload and email notifications, deleting, moving or copying
' items, copying files between projects, and editing folder security. Every public method first
' calls initRequest and stops early when it fails. Otherwise it reads its inputs from parms, works
' through WebDAVUtils, FileBrowser, WebDAV objects or stored procedures run through the shared d
' helper, puts results into data, and ends with setResponse. Campaigns share the project key space
' as negative numbers: a key below zero is access-checked as tCampaign with its sign flipped, and
' several methods negate a positive key when a campaign flag is sent. Errors from delegated file
' operations are copied into the response with appendError rather than thrown.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
''' <summary>Provides file management functions for projects and campaigns, including WebDAV integration</summary>
Public Class Files : Inherits RemoteObjectHandler

    ''' <summary>
    ''' Builds everything a folder view needs in one response: a record-level access check,
    ''' folder-level security for the path, the users assigned to the project for upload
    ''' notification, a header describing the project or campaign, and the folder listing itself.
    ''' </summary>
    Public Function initList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' The sign of the key selects the record type, so -42 is checked as tCampaign key 42 and
        ' 42 as tProject key 42.
        Dim projectKey As Int64 = u.OverrideBlank(parms("ProjectKey"), 0, "")
        Dim folderPath As String = u.OverrideBlank(parms("folderPath"))

        If projectKey < 0 Then
            If Not checkAccess("tCampaign", projectKey * -1, "", True) Then Return setResponseAccessDenied()
        Else
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
        End If

        ' Folder security is looked up only after the record check passes, so the caller needs
        ' both record access and viewFolder on this exact path to get a listing.
        Dim securityItem As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, folderPath)

        If securityItem.viewFolder = False Then
            Return setResponseAccessDenied()
        End If
        ' The projectFiles settings package is added to data only when loaded() reports it is not
        ' already present.
        If Not loaded() Then
            packageSetup(data, "", "adminUserSettings", "", "projectFiles")
        End If

        data("security") = securityItem.row

        ' d keeps its parameters between calls, so they are cleared first and only @ProjectKey
        ' reaches spProjectLoadAssignedUsers.
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        data("fileUploadNotify") = d.ExecuteDataTable("spProjectLoadAssignedUsers")

        Dim projectInfo As New ASObject
        ' Both record types are mapped onto the same five keys so the caller reads one shape. For
        ' a campaign, ProjectKey stays negative and CampaignID fills ProjectNumber. A key of
        ' exactly 0 is not greater than zero, so it takes the campaign branch.
        If projectKey > 0 Then
            Dim projectRow As DataRow = f.GetProjectRow(parms("ProjectKey"))
            projectInfo("ProjectKey") = projectRow("ProjectKey")
            projectInfo("ProjectNumber") = projectRow("ProjectNumber")
            projectInfo("ProjectName") = projectRow("ProjectName")
            projectInfo("ClientName") = projectRow("ClientName")
            projectInfo("ClientKey") = projectRow("ClientKey")
        Else
            Dim campaignRow As DataRow = f.GetCampaignRow(projectKey * -1)
            projectInfo("ProjectKey") = projectKey
            projectInfo("ProjectNumber") = campaignRow("CampaignID")
            projectInfo("ProjectName") = campaignRow("CampaignName")
            projectInfo("ClientName") = campaignRow("ClientFullName")
            projectInfo("ClientKey") = campaignRow("ClientKey")
        End If
        data("project") = projectInfo

        ' A failure while listing is caught and reported as error -973 carrying the project key,
        ' so the security, notification and header data already placed in data still go back with
        ' the response.
        Try

            data("folder") = WebDAVUtils.getFolder(request, companyKey, userKey, projectKey, folderPath)


        Catch ex As Exception
            appendError("-973", "row", CStr(projectKey), "projects")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns counts for the named subfolders under folderPath. Only the record-level access check
    ''' is made here; the counting itself is done by WebDAVUtils.getFolderCounts.
    ''' </summary>
    Public Function getFolderCounts(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim projectKey As Int64 = u.OverrideBlank(parms("ProjectKey"), 0, "")
        Dim folderPath As String = u.OverrideBlank(parms("folderPath"))
        ' folderNames is passed through unchanged as the list of folders to count.
        Dim folders As Array = parms("folderNames")


        If projectKey < 0 Then
            If Not checkAccess("tCampaign", projectKey * -1, "", True) Then Return setResponseAccessDenied()
        Else
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
        End If

        Try
            data("counts") = WebDAVUtils.getFolderCounts(request, companyKey, userKey, projectKey, folderPath, folders)
        Catch ex As Exception
            appendError("-973", "row", CStr(projectKey), "projects")
        End Try
        Return setResponse()

    End Function

    ''' <summary>
    ''' Prepares the search screen only: it loads the projectFiles settings package on first use.
    ''' The search itself is run by searchFiles.
    ''' </summary>
    Public Function initSearch(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        If Not loaded() Then
            packageSetup(data, "", "adminUserSettings", "", "projectFiles")
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Combines the company's sort setup for projectFiles (default value and list of allowed
    ''' values) with the sort order this user saved through saveSortOrder.
    ''' </summary>
    Private Function getSortOrder() As ASObject

        Dim returnValue As New ASObject
        Dim appSession As New AppSession("user", userKey)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GroupID", "projectFiles")
        d.AddParameter("@SettingsOnly", 1)
        Dim dv As DataView = d.ExecuteDataView("sptAppSettingGetSetup")
        ' The filter keeps only the SortOrder setting, so dv(0) below is the first row remaining
        ' after filtering.
        dv.RowFilter = "SessionID = 'SortOrder'"

        ' The default value and value list are read only when d reports that the query returned
        ' rows; otherwise those two keys are left off the result.
        If d.Populated Then
            returnValue("DefaultValue") = dv(0)("DefaultValue")
            returnValue("ValueList") = dv(0)("ValueList")
        End If

        ' The user's choice is read from the projectFiles group of the per-user AppSession under
        ' the same SortOrder key that saveSortOrder writes.
        returnValue("UserSort") = u.OverrideBlank(appSession.getSettings(userKey, "projectFiles")("projectFiles")("SortOrder"))

        Return returnValue

    End Function

    ''' <summary>
    ''' Stores the fields string under SortOrder in the user's projectFiles AppSession group, where
    ''' getSortOrder reads it back as UserSort.
    ''' </summary>
    Public Function saveSortOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim appSession As New AppSession("user", userKey)
        appSession.setValue("SortOrder", u.OverrideBlank(parms("fields")), "projectFiles")
        Return setResponse()

    End Function


    ''' <summary>
    ''' Loads the history rows for one FileKey and converts their Modified column to the user's
    ''' local time before adding the table to the response as "table".
    ''' </summary>
    Public Function loadFileHistory(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@FileKey", parms("FileKey"))
        Dim dt As DataTable = d.ExecuteDataTable("sptWebDavFileHistoryGet")

        u.TableToLocalTime(dt, "Modified", 0, userKey)

        Me.addTable(dt, "table")


        Return setResponse()

    End Function

    ''' <summary>
    ''' Completes an upload through FileBrowser.uploadComplete, then sends notifications only when
    ''' the request carries a non-empty emailToList.
    ''' </summary>
    Public Function uploadComplete(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileHandler As New FileBrowser
        fileHandler.uploadComplete(request)
        'Check if we need to email anyone
        If Not parms("emailToList") Is Nothing Then
            If parms("emailToList").length > 0 Then
                'Provide necessary params
                request("parameters")("userName") = permissions.FullName
                request("parameters")("userEmail") = userEmail
                fileHandler.uploadNotify(request)
            End If
        End If
        Return setResponse()

    End Function

    ''' <summary>
    ''' Follows the same flow as uploadComplete, except that Action is set to 99 in the request
    ''' parameters before FileBrowser.uploadComplete sees the request.
    ''' </summary>
    Public Function emailFiles(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileHandler As New FileBrowser
        request("parameters")("Action") = 99
        fileHandler.uploadComplete(request)
        'Check if we need to email anyone
        If Not parms("emailToList") Is Nothing Then
            If parms("emailToList").length > 0 Then
                'Provide necessary params
                request("parameters")("userName") = permissions.FullName
                request("parameters")("userEmail") = userEmail
                fileHandler.uploadNotify(request)
            End If
        End If
        Return setResponse()


    End Function

    ''' <summary>
    ''' Deletes a single file described by items (Path, ProjectKey, campaign flag, FileName). Unlike
    ''' deleteFiles, the project and folder fields for the delete are taken from
    ''' WebDAVUtils.getFolder's result rather than from values sent in the request.
    ''' </summary>
    Public Function deleteFilesGlobal(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileObject As New FileBrowser
        Dim paramObject As New RemoteObjectRequest(companyKey, userKey)
        Dim items As ASObject = parms("items")
        Dim projectInfo As New ASObject
        Dim folderPath As String = ""

        folderPath = items("Path").ToString()

        ' Removes one leading slash, so "/Docs/Sub" becomes "Docs/Sub". A path without a leading
        ' slash is left unchanged, and "//a" becomes "/a".
        If folderPath.IndexOf("/") = 0 Then
            folderPath = folderPath.Substring(1, Len(folderPath) - 1)
        End If
        Dim projectKey As Int64 = u.OverrideBlank(items("ProjectKey"), 0, "")

        ' When the campaign flag is set the key is negated, so 42 becomes -42. There is no sign
        ' guard here, so an already negative key would flip back to positive.
        If u.OverrideBlank(items("campaign"), False, "") Then
            projectKey = projectKey * -1
        End If

        projectInfo = WebDAVUtils.getFolder(request, companyKey, userKey, projectKey, folderPath)

        paramObject.clearParams()
        paramObject.addParam("folderID", u.OverrideBlank(projectInfo("path")))
        paramObject.addParam("itemID", u.OverrideBlank(projectInfo("id")))
        paramObject.addParam("itemType", "resource")
        paramObject.addParam("path", u.OverrideBlank(projectInfo("path")))
        paramObject.addParam("projectKey", projectKey)
        paramObject.addParam("projectNumber", projectInfo("projectNumber"))
        paramObject.addParam("projectName", projectInfo("projectName"))
        paramObject.addParam("clientID", projectInfo("clientID"))
        paramObject.addParam("clientName", projectInfo("clientName"))
        paramObject.addParam("officeKey", u.OverrideBlank(projectInfo("officeKey"), 0, ""))
        paramObject.addParam("webDAVServerOptions", projectInfo("settings")("webDAVServerOptions"))
        paramObject.addParam("itemName", items("FileName"))
        paramObject.addParam("projectFilesArchived", u.OverrideBlank(projectInfo("projectFilesArchived"), 0, ""))

        ' FileBrowser signals refusal through its accessDenied property rather than through the
        ' returned object, so that property is checked before the response errors.
        Dim deleteResponse As ASObject = fileObject.delete(paramObject)

        If fileObject.accessDenied Then
            Return setResponseAccessDenied()
        Else
            ' Both branches end in setResponse; the error branch only adds the message taken from
            ' the delete response first.
            If responseErrorsExist(deleteResponse) Then
                appendError(getResponseErrorMessage(deleteResponse))
                Return setResponse()
            Else
                Return setResponse()
            End If
        End If

    End Function

    ''' <summary>
    ''' Deletes each entry in items one at a time. Project-level fields come straight from the
    ''' request and are shared by all entries, while ID, Type and Name vary per entry. The loop
    ''' stops at the first access denial or error, and entries deleted before that point stay
    ''' deleted.
    ''' </summary>
    Public Function deleteFiles(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileObject As New FileBrowser
        Dim paramObject As New RemoteObjectRequest(companyKey, userKey)
        Dim fileList As Object() = parms("items")


        Dim projectKey As Int64 = u.OverrideBlank(parms("projectKey"), 0, "")

        ' The campaign flag negates the key without a sign guard, the same rule deleteFilesGlobal
        ' uses.
        If u.OverrideBlank(parms("campaign"), False, "") Then
            projectKey = projectKey * -1
        End If


        For Each fileItem As Object In fileList
            ' The same paramObject is reused for every entry, so its values are cleared before the
            ' next entry's set is added.
            paramObject.clearParams()
            paramObject.addParam("folderID", u.OverrideBlank(parms("folderPath")))
            paramObject.addParam("itemID", u.OverrideBlank(fileItem("ID")))
            ' "resource" is passed as the fallback type, which is also the itemType
            ' deleteFilesGlobal always sends.
            paramObject.addParam("itemType", u.OverrideBlank(fileItem("Type"), "resource"))
            paramObject.addParam("path", parms("path"))
            paramObject.addParam("projectKey", projectKey)
            paramObject.addParam("projectNumber", parms("projectNumber"))
            paramObject.addParam("projectName", parms("projectName"))
            paramObject.addParam("clientID", parms("clientID"))
            paramObject.addParam("clientName", parms("clientName"))
            paramObject.addParam("officeKey", u.OverrideBlank(parms("officeKey"), 0, ""))
            paramObject.addParam("webDAVServerOptions", parms("webDAVServerOptions"))
            paramObject.addParam("itemName", fileItem("Name"))
            paramObject.addParam("projectFilesArchived", u.OverrideBlank(parms("projectFilesArchived"), 0, ""))

            Dim deleteResponse As ASObject = fileObject.delete(paramObject)

            If fileObject.accessDenied Then
                Return setResponseAccessDenied()
            Else
                If responseErrorsExist(deleteResponse) Then
                    appendError(getResponseErrorMessage(deleteResponse))
                    Return setResponse()
                End If
            End If

        Next

        Return setResponse()

    End Function

    ''' <summary>
    ''' Moves one folder, FolderToMove, from Path to MoveTo within a project or campaign. The server
    ''' options and folderID come from WebDAVUtils.initWebdav, while itemID and newFolderID are sent
    ''' empty.
    ''' </summary>
    Public Function moveFolder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim Path As String = parms("Path")
        Dim MoveTo As String = parms("MoveTo")
        ' ProjectKey is converted directly with no fallback value, unlike the other handlers.
        Dim projectKey As Int64 = parms("ProjectKey")
        Dim FolderToMove As String = parms("FolderToMove")

        If u.OverrideBlank(parms("campaign"), False, "") Then
            projectKey = projectKey * -1
        End If

        ' The "Top Level" label maps to an empty destination path, which denotes the root.
        If MoveTo = "Top Level" Then
            MoveTo = ""
        End If

        Dim webdavOptions As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)
        Dim fileHandler As New FileBrowser
        Dim paramObject As New RemoteObjectRequest(companyKey, userKey)

        paramObject.addParam("path", Path)
        paramObject.addParam("webDAVServerOptions", webdavOptions("webDAVServerOptions"))
        paramObject.addParam("folderID", webdavOptions("folderID"))
        paramObject.addParam("itemType", "folder")
        paramObject.addParam("itemName", FolderToMove)
        paramObject.addParam("itemID", "")
        paramObject.addParam("newPath", MoveTo)
        paramObject.addParam("newFolderID", "")
        paramObject.addParam("projectKey", projectKey)

        Dim moveResponse As ASObject = fileHandler.move(paramObject)

        ' A move error is appended to the response, but control still reaches setResponse, so the
        ' caller gets the message alongside a normal response.
        If fileHandler.accessDenied Then
            Return setResponseAccessDenied()
        Else
            If responseErrorsExist(moveResponse) Then
                appendError(getResponseErrorMessage(moveResponse))
            End If
        End If

        Return setResponse()

    End Function


    ''' <summary>
    ''' Moves or copies each selected item to MoveTo, depending on moveOrCopy (default "move"). The
    ''' destination folder ID is resolved once from FolderList, and each item then gets its own
    ''' FileBrowser. Item errors are collected and the loop continues; only an access denial stops
    ''' it.
    ''' </summary>
    Public Function moveMulti(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim SelectedItems As Array = parms("SelectedItems")
        Dim folderList As Array = parms("FolderList")
        Dim Path As String = parms("Path")
        Dim MoveTo As String = parms("MoveTo")
        Dim projectKey As Int64 = parms("ProjectKey")
        Dim moveOrCopy As String = u.OverrideBlank(parms("moveOrCopy"), "move")

        ' Only positive keys are negated, so with the campaign flag 42 becomes -42 and -42 stays
        ' -42.
        If u.OverrideBlank(parms("campaign"), False, "") And projectKey > 0 Then
            projectKey = projectKey * -1
        End If

        Dim webdavOptions As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)

        ' "Top Level" is blanked only for non-Amazon server types. For Amazon the literal label
        ' stays in MoveTo and is also the value matched against FolderList paths below.
        If webdavOptions("webdavType") <> WebDAV.ServerType.Amazon And MoveTo = "Top Level" Then
            MoveTo = ""
        End If

        ' newFolderID stays Nothing when no FolderList entry has a Path equal to MoveTo; when
        ' several match, the first one wins.
        Dim newFolderID As String = Nothing

        For i As Integer = 0 To folderList.Length - 1
            Dim objFolder As ASObject = folderList(i)
            If objFolder("Path") = MoveTo Then
                newFolderID = objFolder("ID")
                Exit For
            End If
        Next

        For i As Integer = 0 To SelectedItems.Length - 1
            Dim objItem As ASObject = SelectedItems(i)

            Dim relativePath As String = ""

            ' A new FileBrowser per item means accessDenied is read from an object that has
            ' handled only this item's move.
            Dim fileHandler As New FileBrowser
            Dim paramObject As New RemoteObjectRequest(companyKey, userKey)

            paramObject.addParam("path", Path)
            paramObject.addParam("webDAVServerOptions", webdavOptions("webDAVServerOptions"))
            paramObject.addParam("folderID", webdavOptions("folderID"))
            paramObject.addParam("itemType", u.OverrideBlank(objItem("Type")))
            paramObject.addParam("itemName", u.OverrideBlank(objItem("Name")))
            paramObject.addParam("itemID", objItem("ID"))
            paramObject.addParam("newPath", MoveTo)
            paramObject.addParam("newFolderID", newFolderID)
            paramObject.addParam("projectKey", projectKey)
            paramObject.addParam("moveOrCopy", moveOrCopy)
            ' The item's own overwrite value is passed first. The request-level overwrite value,
            ' itself falling back to 0, is supplied as the fallback.
            paramObject.addParam("overwrite", u.OverrideBlank(objItem("overwrite"), u.OverrideBlank(parms("overwrite"), 0, ""), ""))

            Dim secondResponse As ASObject = fileHandler.move(paramObject)

            If fileHandler.accessDenied Then
                Return setResponseAccessDenied()
            Else
                If responseErrorsExist(secondResponse) Then
                    appendError(getResponseErrorMessage(secondResponse))
                End If
                ' Besides formal errors, any non-blank "message" in the move response is also
                ' surfaced to the caller as an error.
                If u.OverrideBlank(secondResponse("message")).Length > 0 Then
                    appendError(CStr(secondResponse("message")))
                End If
            End If
        Next

        Return setResponse()

    End Function

    ''' <summary>
    ''' initRequest is called with the extra flags True and False, and on failure the method returns
    ''' setResponse instead of response. The copying itself is done by Setup.copyRequestAttachments.
    ''' </summary>
    Public Function copyRequestAttachments(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return setResponse()
        End If

        Dim setupObject As New Setup
        setupObject.copyRequestAttachments(request)

        Return setResponse()

    End Function


    ''' <summary>
    ''' Builds one security row per security group for the folder at path. Three layers are merged,
    ''' keyed by EntityKey: company-wide rows (ProjectKey 0), then project rows for the top folder
    ''' (blank Path), then rows for the exact current path. Each later layer replaces the earlier
    ''' one and keeps the replaced row's WebDavSecurityKey as ParentKey. Groups with no row at all
    ''' get a placeholder whose permissions are all 0.
    ''' </summary>
    Public Function loadSecurity(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim controller As String = ""
        Dim method As String = ""
        Dim pkField As String = ""
        Dim table As String = "filesSecurityDetail"
        Dim fkField As String = ""

        packageSetup(data, controller, method, pkField, table, fkField)

        d.RemoveParameters()
        d.AddParameter("@List", "tSecurityGroup")
        d.AddParameter("@CheckTime", DBNull.Value)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        ' dt is a member field and holds every security group returned by spInitLoad. It is used
        ' further down to add placeholders for groups that have no saved security.
        dt = d.ExecuteDataTable("spInitLoad")

        Dim browser As New FileBrowser

        Dim groups As ASObject = browser.getFullSecurityList(request)
        Dim currentPath As String = u.OverrideBlank(parms("path"))
        Dim securityTable As DataTable = groups("data")("table")

        Dim objSortedData As New ArrayList

        Dim intWebDavSecurityKey As Int64 = 0

        Dim alGroups As New ASObject

        For Each r As DataRow In securityTable.Rows
            ' Company-wide rows are loaded first so that project and path rows can replace them
            ' and record their keys as ParentKey.
            If u.OverrideBlank(r("ProjectKey"), 0, "") = 0 Then
                alGroups(r("EntityKey").ToString) = u.getASObjectFromDataRow(r)
            End If
        Next
        ' At the top level only project rows with a blank Path apply. Inside a folder, blank-path
        ' rows and rows for the current path both apply.
        If currentPath.Length = 0 Then
            'Top Level
            For Each r As DataRow In securityTable.Rows
                If u.OverrideBlank(r("ProjectKey"), 0, "") <> 0 And u.OverrideBlank(r("Path")).ToString.Length = 0 Then
                    Dim itemRow As ASObject = u.getASObjectFromDataRow(r)
                    If Not alGroups(r("EntityKey").ToString) Is Nothing Then
                        itemRow("ParentKey") = alGroups(r("EntityKey").ToString)("WebDavSecurityKey")
                    End If
                    ' This replaces any company row for the same group, keeping the replaced row's
                    ' key in ParentKey.
                    alGroups(r("EntityKey").ToString) = itemRow
                End If
            Next
        Else
            For Each r As DataRow In securityTable.Rows
                If u.OverrideBlank(r("ProjectKey"), 0, "") <> 0 Then
                    If u.OverrideBlank(r("Path")).ToString.Length = 0 Then
                        Dim itemRow As ASObject = u.getASObjectFromDataRow(r)
                        If Not alGroups(r("EntityKey").ToString) Is Nothing Then
                            itemRow("ParentKey") = alGroups(r("EntityKey").ToString)("WebDavSecurityKey")
                        End If
                        alGroups(r("EntityKey").ToString) = itemRow
                    Else
                        ' The stored Path is compared with the upper-cased current path. Rows are
                        ' handled in table order, so a blank-path row that comes after a matching
                        ' path row for the same group replaces it.
                        If u.OverrideBlank(r("Path")) = currentPath.ToUpper Then
                            Dim aso As ASObject = u.getASObjectFromDataRow(r)
                            If Not alGroups(r("EntityKey").ToString) Is Nothing Then
                                aso("ParentKey") = alGroups(r("EntityKey").ToString)("WebDavSecurityKey")
                            End If
                            alGroups(r("EntityKey").ToString) = aso
                        End If
                    End If
                End If
            Next
        End If

        ' Placeholder keys count down from -1001 (first missing group -1001, next -1002), which
        ' gives each placeholder a distinct negative key.
        Dim lngSecGroupKey As Long = -1000

        Dim asoSecurity As ASObject
        Dim aso1 As ASObject = New ASObject
        Dim blnMissing As Boolean
        Dim intSecurityGroupKey As Long

        For Each r As DataRow In dt.Rows
            blnMissing = False
            aso1 = u.getASObjectFromDataRow(r)
            intSecurityGroupKey = u.OverrideBlank(aso1("SecurityGroupKey"), 0, "")
            ' The lookup uses the string form of the group key, matching how EntityKey values were
            ' written into alGroups above.
            If alGroups.Contains(intSecurityGroupKey.ToString()) Then
                blnMissing = False
            Else
                blnMissing = True
            End If
            If blnMissing Then
                lngSecGroupKey = lngSecGroupKey - 1
                asoSecurity = New ASObject
                asoSecurity("WebDavSecurityKey") = lngSecGroupKey
                asoSecurity("ProjectKey") = u.OverrideBlank(parms("projectKey"), 0, "")
                asoSecurity("CompanyKey") = companyKey
                asoSecurity("Entity") = "tSecurityGroup"
                asoSecurity("EntityKey") = u.OverrideBlank(aso1("SecurityGroupKey"), 0, "")

                asoSecurity("UserName") = u.OverrideBlank(aso1("GroupName"))

                asoSecurity("AddFolder") = 0
                asoSecurity("DeleteFolder") = 0
                asoSecurity("RenameMoveFolder") = 0
                asoSecurity("ViewFolder") = 0
                asoSecurity("ModifyFolderSecurity") = 0
                asoSecurity("AddFile") = 0
                asoSecurity("DeleteFile") = 0
                asoSecurity("RenameMoveFile") = 0
                asoSecurity("UpdateFile") = 0
                asoSecurity("Path") = ""
                asoSecurity("DisplayPath") = ""

                alGroups(u.OverrideBlank(aso1("SecurityGroupKey"), 0, "")) = asoSecurity
            End If

        Next

        ' Each entry's value is the per-group row. The array follows alGroups' enumeration order,
        ' and no sorting is applied here.
        For Each sect As Object In alGroups
            objSortedData.Add(sect.value)
        Next

        data("list") = objSortedData.ToArray

        Return setResponse()


    End Function

    ''' <summary>
    ''' Passes the request to FileBrowser.updateSecurity. The response is built from this object's
    ''' state, and the call's return value is not used.
    ''' </summary>
    Public Function saveSecurity(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileManagement As New FileBrowser

        fileManagement.updateSecurity(request)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Passes the request to FileBrowser.archiveToggle; as with saveSecurity, the response comes
    ''' from this object's state.
    ''' </summary>
    Public Function toggleFileArchive(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileManagement As New FileBrowser

        fileManagement.archiveToggle(request)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Passes the request to FileBrowser.clearSecurity; as with saveSecurity, the response comes
    ''' from this object's state.
    ''' </summary>
    Public Function clearFileSecurity(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim fileManagement As New FileBrowser

        fileManagement.clearSecurity(request)

        Return setResponse()
    End Function


    ''' <summary>
    ''' Lists folders from the root (empty path), with True passed as the last argument to
    ''' getFolder. The campaign flag negates only positive keys, the same rule as moveMulti. A
    ''' failure is reported as error -973.
    ''' </summary>
    Public Function getFolders(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim projectKey As Int64 = u.OverrideBlank(parms("ProjectKey"), 0, "")
        If u.OverrideBlank(parms("campaign"), False, "") And projectKey > 0 Then
            projectKey = projectKey * -1
        End If

        Try
            data("folders") = WebDAVUtils.getFolder(request, companyKey, userKey, projectKey, "", True)
        Catch ex As Exception
            appendError("-973", "row", CStr(projectKey), "projects")
        End Try
        Return setResponse()

    End Function

    ''' <summary>
    ''' Walks the folder tree recursively and appends every "resource" item to the fileList passed
    ''' in. All recursion levels share that one list, and the returned result wraps the same list.
    ''' initRequest runs again on each recursive call.
    ''' </summary>
    Public Function getAllFilesForProject(ByVal request As ASObject, ByVal projectKey As Int64, ByVal path As String, ByVal fileList As ArrayList) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim folderInfo As New ASObject
        Dim result As New ASObject
        folderInfo = WebDAVUtils.getFolder(request, companyKey, userKey, projectKey, path, False)
        For Each item As ASObject In folderInfo("items")
            ' Subfolder paths are built by joining with "/": path "A" and folder "B" give "A/B",
            ' and at the root they give just "B".
            If u.OverrideBlank(item("Type")) = "folder" Then
                'has root level items
                getAllFilesForProject(request, projectKey,
                                      IIf(u.OverrideBlank(path).Length > 0, path + "/" + item("Name"), item("Name")),
                                      fileList)

            Else
                If u.OverrideBlank(item("Type")) = "resource" Then fileList.Add(item)
            End If
        Next
        result("fileList") = fileList


        Return result

    End Function


    ''' <summary>
    ''' Returns 0 when initRequest fails, so a failed request and an empty folder give the same
    ''' value.
    ''' </summary>
    Public Function getFileCount(ByVal request As ASObject, ByVal projectKey As Int64, Optional ByVal path As String = "") As Int64

        'Returned the number of files for a specific project key
        If Not initRequest(request) Then
            Return 0
        End If

        Return WebDAVUtils.getFileCount(request, companyKey, userKey, projectKey, path)

    End Function

    ''' <summary>
    ''' Copies selected files and folders from a source project or campaign (entityKey, srcPath)
    ''' into a destination project (projectKey, destPath). Each side's office key selects its WebDAV
    ''' server options. If the two server URLs differ, an error is added and nothing is copied.
    ''' </summary>
    Public Function copyFilesToProject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim isCampaign As Boolean = u.OverrideBlank(parms("isCampaign"), False, "")
        Dim entityKey As Int64 = u.OverrideBlank(parms("entityKey"), 0, "")
        Dim srcPath As String = u.OverrideBlank(parms("srcPath"))
        Dim srcFiles As Array = parms("srcFiles")
        Dim projectKey As Int64 = u.OverrideBlank(parms("projectKey"), 0, "")
        Dim destPath As String = u.OverrideBlank(parms("destPath"))
        Dim destID As String = u.OverrideBlank(parms("destID"))
        Dim projectRow As DataRow
        Dim sourceOfficeKey As Int64
        Dim destOfficeKey As Int64

        If isCampaign Then
            ' Campaign keys are made negative: 7 becomes -7, and -7 stays -7.
            entityKey = If(entityKey < 0, entityKey, entityKey * -1)
        End If

        ' The destination project's office key is stored in sourceOfficeKey, and the source
        ' project's in destOfficeKey below. The settings are then built from the opposite keys, so
        ' WebDAVSourceSettings belongs to the source and webDAVDestSettings to the destination.
        projectRow = f.GetProjectRow(projectKey)
        If Not projectRow Is Nothing Then
            sourceOfficeKey = u.OverrideNull(projectRow.Item("OfficeKey"), 0)
        End If

        destOfficeKey = 0

        ' A campaign source keeps office key 0, so the company-level server options are used for
        ' it.
        If Not isCampaign Then
            Dim sourceProjectRow As DataRow
            sourceProjectRow = f.GetProjectRow(entityKey)
            If Not sourceProjectRow Is Nothing Then
                destOfficeKey = u.OverrideNull(sourceProjectRow.Item("OfficeKey"), 0)
            End If
        End If

        Dim WebDAVSourceSettings As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, destOfficeKey)
        Dim webDAVDestSettings As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, sourceOfficeKey)

        If WebDAVSourceSettings.serverURL <> webDAVDestSettings.serverURL Then
            appendError("The WebDAV server URL for the project is different from the campaign being copied, so the files could not be copied to the project", "row", "", "")
        Else

            ' The source connection is opened for entityKey. The destination connection is opened
            ' for projectKey and is also given entityKey as its last argument.
            Dim webDAVSource As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, entityKey, "", 0)
            Dim webDAVDest As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, projectKey, "", entityKey)

            Dim serverSrcPath As String = webDAVSource.getFullPath(srcPath)
            Dim serverDestPath As String = webDAVDest.getFullPath(destPath)

            For Each item As ASObject In srcFiles
                d.RemoveParameters()
                If item("Type") = "folder" Then
                    'We need to create the folder if it does not exist or is hidden.
                    If webDAVDestSettings.isAmazon = True Or webDAVDestSettings.isDORLEMEXAmazon = True Then
                        webDAVDest.newFolder(u.EndsWith(serverDestPath, "/"), u.OverrideBlank(item("Name")), "", False)
                    End If
                    webDAVDest.copyFolder(u.EndsWith(serverSrcPath, "/") & u.OverrideBlank(item("Name")), u.OverrideBlank(item("ID")), u.OverrideBlank(item("Name")), u.EndsWith(serverDestPath, "/") & u.OverrideBlank(item("Name")), u.OverrideBlank(item("ID")))
                Else
                    webDAVDest.copyFile(serverSrcPath, u.OverrideBlank(item("ID")), u.OverrideBlank(item("Name")), serverDestPath, destID)
                    ' @FileName is added only for files. Every item, folders included, then runs
                    ' the history procedure with @Type "file".
                    d.AddParameter("@FileName", u.OverrideBlank(item("Name")))
                End If
                d.AddParameter("@SourceProjectKey", entityKey)
                d.AddParameter("@DestProjectKey", projectKey)
                d.AddParameter("@SourcePath", srcPath)
                d.AddParameter("@DestPath", destPath)
                d.AddParameter("@Type", "file")
                d.ExecNonQuery("sptWebDavFileHistoryUpdateFileSize")
                ' For folders, the folder's security entries are also copied from the source key
                ' to the destination project with sptWebDavSecurityCopyProject.
                If item("Type") = "folder" Then
                    d.RemoveParameters()
                    d.AddParameter("@ProjectKey", entityKey)
                    d.AddParameter("@CopyToProjectKey", projectKey)
                    d.AddParameter("@SourcePath", item("Name"))
                    d.AddParameter("@DestPath", destPath)
                    d.ExecNonQuery("sptWebDavSecurityCopyProject")
                End If
            Next


        End If

        Return setResponse()

    End Function

    ''' <summary>Searches a user's company for files that match the given search params in the project passed</summary>
    ''' <param name="request">Passed in from client, request ASObject contains parameters and params used to populate return error ASObject</param>
    ''' <returns>Success, Params, Errors, Data(Table)</returns>
    Public Function searchFiles(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' -2 is the fallback project key when none is sent, and searchLocation falls back to
        ' "all".
        Dim projectKey As Int64 = u.OverrideBlank(parms("projectKey"), -2, "")
        Dim searchLocation As String = u.OverrideBlank(parms("searchLocation"), "all")
        Dim searchText As String = u.OverrideBlank(parms("searchText"))
        ' The size arrives in kilobytes and is sent in bytes, so 5 becomes 5120.
        Dim fileSize As Int64 = u.OverrideBlank(parms("fileSize"), 0, "") * 1024 'converting file size in kb to bytes
        ' When no date is sent, the cutoff falls back to one day after the current time.
        Dim olderThan As Date = u.OverrideBlank(parms("olderThan"), Date.Now.AddDays(1), "")
        Dim resultList As ArrayList = New ArrayList
        Dim returnItem As ASObject = New ASObject

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@SearchLocation", searchLocation)
        d.AddParameter("@SearchText", searchText)
        d.AddParameter("@FileSize", fileSize)
        d.AddParameter("@OlderThan", olderThan)

        dt = d.ExecuteDataTable("sptWebDavFileSearch")

        ' For each matching row, the time is converted, server settings are loaded and access is
        ' checked. Rows the user cannot view are dropped, and CanDelete is returned with each row
        ' that remains. WebDAV setup and folder security are looked up again for every row.
        For Each row As DataRow In dt.Rows

            u.RowToLocalTime(row, "LastModified", timeZoneIndex)

            Dim webdavServer As WebDAV = getWebDAV(CLng(row("ProjectKey")))
            Dim settings As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, row("ProjectKey"))
            Dim webSec As WebDAVSecurityItem
            returnItem = New ASObject
            returnItem("CanView") = True
            returnItem("CanDelete") = True
            returnItem("settings") = settings

            ' A row is hidden if either the record-level check or the folder's viewFolder fails.
            ' CanDelete depends only on the folder's deleteFile permission.
            If CLng(row("ProjectKey")) < 0 Then
                If Not checkAccess("tCampaign", row("ProjectKey") * -1, "", True) Then
                    returnItem("CanView") = False
                End If
            Else
                If Not checkAccess("tProject", row("ProjectKey")) Then
                    returnItem("CanView") = False
                End If
            End If
            webSec = WebDAVUtils.getFolderSecurity(companyKey, userKey, row("ProjectKey"), row("Path"))
            If Not webSec.viewFolder Then
                returnItem("CanView") = False
            End If
            If Not webSec.deleteFile Then
                returnItem("CanDelete") = False
            End If
            returnItem("FileKey") = u.OverrideBlank(row("FileKey"), "")
            returnItem("ProjectKey") = u.OverrideBlank(row("ProjectKey"), 0, "")
            returnItem("ProjectNumber") = u.OverrideBlank(row("ProjectNumber"), "")
            returnItem("ProjectName") = ""
            ' ProjectName is left blank when the search is limited to the current project.
            If Not searchLocation = "current" Then
                returnItem("ProjectName") = u.OverrideBlank(row("ProjectName"), "")
            End If
            returnItem("Path") = u.OverrideBlank(row("Path"), "")
            returnItem("FileName") = u.OverrideBlank(row("FileName"), "")
            returnItem("Description") = u.OverrideBlank(row("Description"), "")
            returnItem("FileSize") = u.OverrideBlank(row("FileSize"), 0, "")
            returnItem("LastModified") = row("LastModified")
            ' Only Amazon-type servers get an ID, which holds a download link built from
            ' OriginalPath plus FileName. For other server types ID is not set.
            If webdavServer.serverOptions.isDORLEMEXAmazon Or webdavServer.serverOptions.isAmazon Then
                returnItem("ID") = webdavServer.getDownloadLink(webdavServer.pathEndsWith(webdavServer.setPath(CStr(row("OriginalPath"))), False) & row("FileName"), False, True)
            End If

            If returnItem("CanView") Then
                resultList.Add(returnItem)
            End If
        Next

        data("list") = resultList.ToArray
        Return setResponse()

    End Function

    ''' <summary>
    ''' A key of 0 builds a WebDAV object on the company default options with no project. Any other
    ''' key uses that key's options.
    ''' </summary>
    Private Function getWebDAV(ByVal projectKey As Int64) As WebDAV

        If Not projectKey = 0 Then
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, projectKey, loadServerOptions(projectKey).optionsString)
        End If

        'Typically this function will be isolated from other calls; therefore, no response.  Provide default parameters.
        Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, loadServerOptions().optionsString)

    End Function

    ''' <summary>
    ''' The office key is read only for positive keys whose project row exists. Campaign (negative)
    ''' keys and unknown projects use office 0, which gives the company-level server options.
    ''' </summary>
    Private Function loadServerOptions(Optional ByVal projectKey As Int64 = 0) As WebDAVServerOptions

        Dim functionsHelper As New Functions
        Dim officeKey As Int64 = 0

        If projectKey > 0 Then
            Dim projectRow As DataRow = functionsHelper.GetProjectRow(projectKey)
            If Not projectRow Is Nothing Then
                officeKey = u.OverrideNull(projectRow.Item("OfficeKey"), 0)
            End If
        End If

        Return functionsHelper.GetWebDAVServerOptions(companyKey, officeKey)

    End Function

    ''' <summary>
    ''' Checks record access and viewFolder on the path, then uses BoxWebDav to resolve the folder
    ''' by path and the file ID by name within that folder, and returns that file's download link.
    ''' </summary>
    Public Function getSearchResultURLForBox(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim intProjectKey As Int64 = u.OverrideBlank(parms("projectKey"))
        Dim strFileName As String = u.OverrideBlank(parms("fileName"))
        Dim strFolderPath As String = u.OverrideBlank(parms("path"))

        If intProjectKey < 0 Then
            If Not checkAccess("tCampaign", intProjectKey * -1, "", True) Then Return setResponseAccessDenied()
        Else
            If Not checkAccess("tProject", intProjectKey) Then Return setResponseAccessDenied()
        End If
        If Not WebDAVUtils.getFolderSecurity(companyKey, userKey, intProjectKey, strFolderPath).viewFolder Then Return setResponseAccessDenied()

        'ensures webDAV is properly initialized
        Dim asoProject As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, intProjectKey)

        ' The server options are rebuilt from the options string for this key, so a campaign key
        ' falls back to the office 0 options.
        Dim objSettings As New WebDAVServerOptions(loadServerOptions(intProjectKey).optionsString)
        Dim webdavBox As BoxWebDav
        Dim objFolder As WebDAVListItem
        Dim strFileID As String

        webdavBox = New BoxWebDav(userKey, companyKey, HttpContext.Current.Server, response, intProjectKey, objSettings, u.OverrideBlank(asoProject("projectNumber")), u.OverrideBlank(asoProject("projectName")), u.OverrideBlank(asoProject("clientID")), u.OverrideBlank(asoProject("clientName")), u.OverrideBlank(asoProject("projectFilesArchived")))

        ' The file ID is looked up inside the resolved folder, so the same file name in a
        ' different folder gives a different link.
        objFolder = webdavBox.getFolderByPath(strFolderPath, True)
        strFileID = webdavBox.getFileID(objFolder.id, strFileName)

        data("downloadLink") = webdavBox.getDownloadLink(strFileID, False, False)

        Return setResponse()

    End Function

End Class
End Namespace
