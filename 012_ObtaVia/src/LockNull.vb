Imports System.IO
Imports ITHit.WebDAV.Server
Imports ITHit.WebDAV.Server.Response
''' <summary>
''' A lock-null item refuses copy, move, property updates and delete with NotAllowed.
''' </summary>
Public Class LockNull
    Inherits HierarchyItem
    Implements ILockNull

    ' Lock null resource is a file with 0 length and PermanentLock property.
    Public Sub New(ByVal fileSystemInfo As FileSystemInfo, ByVal engine As WDEngine)
        MyBase.New(fileSystemInfo, engine)
    End Sub

    ' Copies current item to another folder.
    Public Overrides Function CopyTo(ByVal folder As IFolder, ByVal destName As String, ByVal deep As Boolean) As WebDAVResponse
        Return New NotAllowedResponse()
    End Function

    ' Moves current item to another location.
    Public Overrides Function MoveTo(ByVal folder As IFolder, ByVal destName As String) As WebDAVResponse
        Return New NotAllowedResponse()
    End Function

    ' Sets or removes the values of a specified set of properties.
    Public Overrides Function UpdateProperties(ByVal setProps As [Property](), ByVal delProps As [Property]()) As WebDAVResponse
        Return New NotAllowedResponse
    End Function

    ' Converts Lock null resource to folder during the MKCOL.
    Public Function ConvertToFolder() As WebDAVResponse Implements ILockNull.ConvertToFolder
        ' The client must send a token for one of this item's locks. This method only reports
        ' Created; it changes nothing on disk itself.
        If Not ClientHasToken Then
            Return New LockedResponse()
        End If

        Return New CreatedResponse
    End Function

    ' Converts Lock null resource to a regular file during the PUT.
    Public Function ConvertToResource() As WebDAVResponse Implements ILockNull.ConvertToResource
        ' This follows the same token rule as ConvertToFolder. Created is returned without writing
        ' a file here.
        If Not ClientHasToken Then
            Return New LockedResponse()
        End If

        Return New CreatedResponse
    End Function

    ' Deletes current item.
    Public Overrides Function Delete() As WebDAVResponse
        Return New NotAllowedResponse()
    End Function
End Class
