Imports com.TheSilentGroup.Fluorine
Imports Newtonsoft.Json

Public MustInherit Class ThirdPartyWebDAV
    Inherits WebDAVBase

    ''' <summary>
    ''' Both constructors throw this message when authenticate returns False, so the failure reads
    ''' the same whatever the server type.
    ''' </summary>
    Public Const AUTHENTICATION_ERROR As String = "There was a problem with the authentication on this server"

    ''' <summary>
    ''' Shared by every instance. While it holds 6, its starting value, log writes nothing. Any
    ''' other value sends messages to Utilities.logError.
    ''' </summary>
    Public Shared logLevel As Int16 = 6

    ''' <summary>
    ''' This initializer runs after MyBase.New and before authenticate is called in the
    ''' constructors, so authenticate can already use d.
    ''' </summary>
    Protected d As New DAL

#Region "Overidden Methods"
    ''' <summary>
    ''' Create a PDF Thumbnail
    ''' </summary>
    ''' <param name="entityKey"></param>
    ''' <param name="filePath"></param>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Overrides Function createPDFThumbnail(ByVal entityKey As Integer, ByVal filePath As String, ByVal fileName As String) As ASObject

    ''' <summary>
    ''' Reformat the path to match requirements.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Public MustOverride Overrides Function formatPath(ByVal path As String, Optional ByVal id As String = "") As String

    ''' <summary>
    ''' Create a new folder
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="folderName"></param>
    ''' <param name="relativePath"></param>
    ''' <param name="ignoreError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Overrides Function newFolder(ByVal path As String, ByVal folderName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal ignoreError As Boolean = False) As String

    ''' <summary>
    ''' Delete file from server
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="relativePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Overrides Function deleteFile(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean

    ''' <summary>
    ''' Delete Folder from server.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="relativePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Overrides Function deleteFolder(ByVal path As String, Optional ByVal relativePath As Boolean = True) As Boolean

    ''' <summary>
    ''' Return an array of WebDAVListItem
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="createMissingFolder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Overrides Function getFolderItems(ByVal path As String, Optional ByVal createMissingFolder As Boolean = True, Optional ByVal ignoreGeneralErrors As Boolean = False) As Array


    Protected MustOverride Overrides Function internalMoveCopy(ByVal mode As WebDAVBase.moveCopyMode, ByVal type As String, ByVal srcPath As String, ByVal newPath As String, Optional ByVal itemName As String = "", Optional ByVal overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional ByVal deep As Boolean = True, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As WebDAVBase.InternalMoveCopyResponse

    Public MustOverride Overrides Function renameFile(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean
    Public MustOverride Overrides Function renameFolder(ByVal path As String, ByVal newName As String, Optional ByVal relativePath As Boolean = True, Optional ByVal skipLogging As Boolean = False) As Boolean

    ''' <summary>
    ''' get the attachments list from webdav.
    ''' </summary>
    Public MustOverride Overrides Function getAttachmentList(Optional ByVal [entity] As String = "", Optional ByVal entityKey As String = "") As Array

    ''' <summary>
    ''' Remove all files from the internal review folder.
    ''' </summary>
    ''' <param name="reviewDeliverableKey"></param>
    ''' <param name="reviewRoundKey"></param>
    Public MustOverride Overrides Sub clearReviewFolder(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long)

    ''' <summary>
    ''' Generate Review File
    ''' 
    ''' This function can be called two wways.
    ''' ByFilePath: Full file path.
    ''' or 
    ''' ByURL: Just send the URL
    ''' 
    ''' For example, uploading can send a Filepath, while "Field Comments" send the URL link to the file.
    ''' 
    ''' </summary>
    ''' <param name="reviewDeliverableKey"></param>
    ''' <param name="reviewRoundKey"></param>
    ''' <param name="filePath">file path</param>
    ''' <param name="isURL">if True, filePath will be considered as a URL Link.</param>
    ''' <param name="reviewRoundFileKey">key to use if bookmarking is turned on.</param>
    ''' <param name="prevResponse"></param>
    ''' <returns></returns>
    Public MustOverride Overrides Function generateReviewFile(ByVal reviewDeliverableKey As Long, ByVal reviewRoundKey As Long, ByVal filePath As String, ByVal isURL As Boolean, ByVal reviewRoundFileKey As Long, ByVal prevResponse As GenerateReviewResponse) As GenerateReviewResponse

    ''' <summary>
    ''' Primitive Keyword Search in Attachments.
    ''' </summary>
    ''' <param name="searchText"></param>
    ''' <param name="searchAllProjects"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Overrides Function search(ByVal searchText As String, Optional ByVal searchAllProjects As Boolean = False) As Array
#End Region

    ''' <summary>
    ''' Signing in happens during construction. An object that exists has passed authenticate;
    ''' otherwise New throws and no instance is returned.
    ''' </summary>
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As Web.HttpServerUtility, ByVal serverOptions As WebDAVServerOptions, Optional ByRef response As ASObject = Nothing)
        MyBase.New(userKey, companyKey, server, serverOptions, response)
        ' authenticate is called from this constructor, before the derived class's field
        ' initializers and constructor body run. Overrides must not rely on state those set.
        If Not authenticate() Then Throw New Exception(AUTHENTICATION_ERROR)
    End Sub

    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByRef server As Web.HttpServerUtility, ByRef response As ASObject, ByVal projectKey As Long, ByVal serverOptions As WebDAVServerOptions, Optional ByVal projectNumber As String = "", Optional ByVal projectName As String = "", Optional ByVal clientID As String = "", Optional ByVal clientName As String = "", Optional ByVal projectFilesArchived As Short = -1)

        MyBase.New(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)

        ' Same rule as the other constructor: the base sets up project details first, then sign-in
        ' runs, so authenticate can use them.
        If Not authenticate() Then Throw New Exception(AUTHENTICATION_ERROR)

    End Sub

    ''' <summary>
    ''' Return the item object of an item exists in the list.
    ''' </summary>
    ''' <param name="folder"></param>
    ''' <param name="name"></param>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function getItem(ByRef folder As WebDAVListItem, ByVal name As String, ByVal type As WebDAVListItem.ListItemType) As WebDAVListItem

        ' Returns Nothing when the folder is Nothing, has no children, or holds no item with that
        ' name and type.
        If Not folder Is Nothing Then
            If folder.hasChildren Then

                For Each item As WebDAVListItem In folder.children

                    ' The name match ignores case, so "Report.PDF" and "report.pdf" are treated as
                    ' the same item. Type must match exactly, so a file and a folder with the same
                    ' name stay distinct.
                    If item.type = type And item.name.ToLower = name.ToLower Then

                        ' The first match in children order wins, so duplicates differing only in
                        ' case yield the earlier one.
                        Return item

                    End If

                Next

            End If

        End If

        Return Nothing

    End Function

#Region "Webdav Helper Functions"


    ''' <summary>
    ''' Authenticate with the server
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected MustOverride Function authenticate() As Boolean

#End Region

#Region "URL Helper Functions"

    ''' <summary>
    ''' Set path is different for DropBox than the other webdavs.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function setPath(ByVal path As String) As String
        ' path is joined to the root exactly as given. Nothing here strips a slash from its start.
        Return u.EndsWith(rootPath, "/") & path
    End Function

#End Region

    ''' <summary>
    ''' Goes through the shared log, so the same logLevel gate applies to every instance.
    ''' </summary>
    Protected Overrides Sub writeToLog(ByVal msg As String)
        log(msg)
    End Sub

    Public Shared Sub log(ByVal msg As String)
        ' With the default of 6 this exits at once, and no Utilities object is created.
        If logLevel = 6 Then Exit Sub
        Dim u As New Utilities
        u.logError(msg)
    End Sub


End Class
