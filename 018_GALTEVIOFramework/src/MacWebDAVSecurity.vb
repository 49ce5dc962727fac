''' <summary>
''' Resolves a user's rights on a path the Mac WebDAV server asks about, through the web service
''' that serves it (IWebDavService.getSecurity).
''' </summary>
Public Class MacWebDAVSecurity
    Private u As New Utilities
    Private service As IWebDavService
    Private userKey As Long
    Private companyKey As Long
    Private fromDORLEMEX As Boolean
    Private pp As ProjectPath

    Public Sub New(ByVal service As IWebDavService)
        Me.service = service
    End Sub

    ''' <summary>
    ''' Must run before getSecurityForPath. fromDORLEMEX: the request was signed by the
    ''' application, which has enforced the rights already.
    ''' </summary>
    Public Sub init(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal projPath As ProjectPath = Nothing, Optional ByVal fromDORLEMEX As Boolean = False)
        Me.userKey = userKey
        Me.companyKey = companyKey
        Me.fromDORLEMEX = fromDORLEMEX
        pp = If(projPath, New ProjectPath)
    End Sub

    ''' <summary>
    ''' Rights on the path ("~": the project path). Outside a project, the root may only be viewed
    ''' and the special folders get all rights but deleting; relativePath is the request path under
    ''' the WebDAV root.
    ''' </summary>
    Public Function getSecurityForPath(Optional ByVal fileName As String = "", Optional ByVal path As String = "~", Optional ByVal relativePath As String = "") As SecurityItem
        If fromDORLEMEX Then Return allAccess()

        If path = "~" And pp.projectNumber = "" Then
            relativePath = u.OverrideBlank(relativePath).ToLower.TrimStart("/"c)
            Dim si As New SecurityItem()
            If relativePath = "" Then
                si.viewFolder = True
            ElseIf relativePath.StartsWith("attachments") Or relativePath.StartsWith("reviews") Or relativePath.StartsWith(WebDAV.ACTIVE_FOLDER) Or relativePath.StartsWith("archive") Then
                si = allAccess()
                si.deleteFile = False
                si.deleteFolder = False
            End If
            Return si
        End If

        If path = "~" Then path = pp.path
        If fileName.Length > 0 AndAlso fileName.Length <= path.Length Then path = path.Substring(0, path.Length - fileName.Length)
        Dim rows As Array = RemoteObjectRequest.getArrayFromDataTable(service.getSecurity(userKey, pp.projectNumber, path), False)
        Return New SecurityItem(If(rows.Length > 0, CType(rows(0), ASObject), Nothing))
    End Function

    Private Function allAccess() As SecurityItem
        Dim row As New ASObject
        row("AllAccess") = True
        Return New SecurityItem(row)
    End Function
End Class
