' Maps WebDAV request paths onto folders and files below the configured disk root and returns
' library folder, resource or lock-null items for them. GetHierarchyItem builds a disk path from
' the URL path, cuts off any query part and refuses paths that resolve outside the root. It then
' tries a directory, a file, and a file with '+' read as a space, in that order. Each outcome is
' recorded in a path-keyed table exposed through hierarchyList. DORLEMEX must be set before the
' library calls in, because all logging goes through it.
Imports ITHit.WebDAV
Imports ITHit.WebDAV.Server
Imports System.Collections
Imports System.Web
Imports System.Xml
Imports System.IO

Public Class WDEngine
Inherits Engine

    Dim u As New Utilities
    Public DORLEMEX As ObtaVia.DORLEMEXInterface
    Public uploadedFile As IO.FileInfo
    Public tempUploadName As String

    Public uploadError As Boolean = False

    ''' <summary>
    ''' Keyed by normalized disk path; each value says folder or file and whether it existed. Only
    ''' the first record for a path is kept.
    ''' </summary>
    Private _hierarchyItemList As New Hashtable

    Private Sub writeMessage(ByVal message As String, Optional ByVal level As Logger.LogLevel = Logger.LogLevel.Debug)
        Common.writeMessage(message, DORLEMEX, level)
    End Sub

    Public Overrides Function GetHierarchyItem(ByVal path As String) As ITHit.WebDAV.Server.IHierarchyItem
        Dim returnItem As ITHit.WebDAV.Server.IHierarchyItem

        writeMessage("Url  path = " & path)

        Dim diskPath As String = u.EndsWith(Common.DAVFilePath(DORLEMEX), "\")
        Dim rootPath As String = diskPath

        ' Each '/' becomes two backslashes, which addHierarchyItemToList later collapses. For
        ' example, root D:\dav\ with path /docs/a.txt gives D:\dav\\\docs\\a.txt, which is stored
        ' as D:\dav\docs\a.txt.
        diskPath = diskPath & path.Replace("/", "\\")

        If Common.subFolderPath.Length > 0 Then
            writeMessage("SubFolderPath: " & Common.subFolderPath)
            writeMessage("Full path before: " & diskPath)

            diskPath = Common.removeSubFolderPath(DORLEMEX, diskPath, "\")
        End If

        writeMessage("Disc path = " & diskPath)

        Dim test As Integer = diskPath.IndexOf("?"c)

        ' Text from the first '?' onward is dropped so query text is not looked up on disk; a '?'
        ' at index 0 is left in place.
        If test > 0 Then
            Dim test2 As String
            test2 = diskPath.Substring(test)
            diskPath = diskPath.Substring(0, test)
        End If

        ' A path that resolves outside the root, for example through '..' segments, yields
        ' Nothing, just as a missing item does.
        If Not isInsideFolder(rootPath, diskPath) Then
            writeMessage("path outside of root folder: " & diskPath)
            Return Nothing
        End If


        'Return a folder item
        Dim directory As New IO.DirectoryInfo(diskPath)
        If directory.Exists Then

            writeMessage("directory exists: " & diskPath)
            addHierarchyItemToList(diskPath, "folder", True)
            writeMessage("after addHierarchyItemToList")

            returnItem = New Folder(directory, Me)
        Else
            writeMessage("directory does not exist: " & diskPath)
            Dim file As New IO.FileInfo(diskPath)
            If file.Exists Then
                writeMessage("file exists: " & diskPath)
                addHierarchyItemToList(diskPath, "file", True)
                writeMessage("after addHierarchyItemToList")

                ' Files carrying the Temporary attribute are returned as LockNull items rather
                ' than as ordinary resources.
                If (file.Attributes And IO.FileAttributes.Temporary) <> 0 Then
                    writeMessage("returning LockNull")
                    returnItem = New LockNull(file, Me)
                Else
                    'Return a resource item
                    writeMessage("returning new resource file")
                    returnItem = New Resource(file, Me)
                End If
            Else
                ' Second try, reading each '+' as a space as form encoding does. The table entry
                ' below still uses the path with '+'.
                file = New IO.FileInfo(diskPath.Replace("+", " "))
                If file.Exists Then
                    writeMessage("file exists after + replace: " & diskPath)
                    addHierarchyItemToList(diskPath, "file", True)
                    writeMessage("after addHierarchyItemToList")
                    If (file.Attributes And IO.FileAttributes.Temporary) <> 0 Then
                        writeMessage("returning LockNull")
                        returnItem = New LockNull(file, Me)
                    Else
                        'Return a resource item
                        writeMessage("returning new resource file")
                        returnItem = New Resource(file, Me)
                    End If
                Else
                    writeMessage("file does not exists")
                    ' Missing items are recorded too, with exists False, and the caller receives
                    ' Nothing.
                    addHierarchyItemToList(diskPath, "file", False)
                    writeMessage("after addHierarchyItemToList")
                    writeMessage("returning Nothing")
                    returnItem = Nothing

                End If

            End If
        End If

        Return returnItem

    End Function

    Public Overrides ReadOnly Property License() As String
        Get
            Return "<?xml version='1.0' encoding='utf-8'?><License><Data><Product>IT Hit WebDAV Server .Net v2</Product><LicensedTo><![CDATA[Sample Licensee]]></LicensedTo><Quantity>1</Quantity><IssueDate><![CDATA[Monday, May 02, 2011]]></IssueDate><ExpirationDate><![CDATA[]]></ExpirationDate><Type>Redistribution</Type></Data><Signature><![CDATA[YOUR_LICENSE_SIGNATURE]]></Signature></License>"
        End Get
    End Property

    Public ReadOnly Property hierarchyList() As Hashtable
        Get
            Return _hierarchyItemList
        End Get
    End Property

    ''' <summary>
    ''' Both paths are made full and their trailing separators are trimmed, then compared without
    ''' regard to case. The candidate passes if it equals the root or starts with the root plus a
    ''' separator, so root D:\dav accepts D:\dav\x but not D:\dav2\x. Any path that GetFullPath
    ''' rejects counts as outside.
    ''' </summary>
    Private Function isInsideFolder(ByVal rootPath As String, ByVal candidatePath As String) As Boolean
        Try
            Dim root As String = IO.Path.GetFullPath(rootPath).TrimEnd("\"c, IO.Path.DirectorySeparatorChar)
            Dim full As String = IO.Path.GetFullPath(candidatePath).TrimEnd("\"c, IO.Path.DirectorySeparatorChar)
            Return full.Equals(root, StringComparison.OrdinalIgnoreCase) OrElse full.StartsWith(root & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collapses doubled backslashes and turns slashes into backslashes so that one item maps to
    ''' one key. Any exception is swallowed, so GetHierarchyItem carries on.
    ''' </summary>
    Private Sub addHierarchyItemToList(ByVal fullPath As String, ByVal type As String, ByVal exists As Boolean)

        Try

            fullPath = fullPath.Replace("\\\", "\")
            fullPath = fullPath.Replace("\\", "\")
            fullPath = fullPath.Replace("/", "\")

            If Not _hierarchyItemList.Contains(fullPath) Then
                _hierarchyItemList.Add(fullPath, New HierarchyListItem(type, exists))
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class
