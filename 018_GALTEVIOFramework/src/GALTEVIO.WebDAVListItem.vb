' Holds one folder or file entry from a WebDAV listing, along with its children, and turns it into
' a keyed ASObject row for the client. getRowObject writes the type text and a sort number for
' every entry, and adds the date, size, thumbnail links, download link and parent id only for
' files. hasChildren and fileCount read the children array, and uid joins the type text with the
' name.
Imports com.TheSilentGroup
Public Class WebDAVListItem

    Public id As String
    Public name As String
    Public type As ListItemType
    Public lastModified As Date
    Public size As Long
    Public smallThumbnail As String = ""
    Public mediumThumbnail As String = ""
    Public largeThumbnail As String = ""
    Public downloadURL As String = ""
    Public children() As WebDAVListItem
    Public parentID As String = ""

    Public Enum ListItemType
        FOLDER
        FILE
    End Enum

    ''' <summary>
    ''' Folder rows carry only ID, Name, Type and Sort, so client code reading a folder row must not
    ''' expect the file-only keys.
    ''' </summary>
    Public Function getRowObject() As Fluorine.ASObject
        Dim so As New Fluorine.ASObject
        so("ID") = id
        so("Name") = name
        so("Type") = getItemType(type)
        so("Sort") = getSort(type)
        If type = ListItemType.FILE Then
            so("LastModified") = lastModified
            so("Size") = size
            so("SmallThumbnail") = smallThumbnail
            so("MediumThumbnail") = mediumThumbnail
            so("LargeThumbnail") = largeThumbnail
            so("DownloadURL") = downloadURL
            so("ParentID") = parentID
        End If
        Return so
    End Function

    ''' <summary>
    ''' A null array and an empty array both count as having no children.
    ''' </summary>
    Public ReadOnly Property hasChildren() As Boolean
        Get
            If (children Is Nothing) Then
                Return False
            Else
                Return children.Length > 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only direct children whose type is FILE are counted; folders and anything nested deeper are
    ''' not, and the result is 0 when there are no children.
    ''' </summary>
    Public ReadOnly Property fileCount() As Integer
        Get
            If hasChildren Then
                Dim count As Integer = 0
                For Each c As WebDAVListItem In children
                    If c.type = ListItemType.FILE Then
                        count += 1
                    End If
                Next
                Return count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Two entries with the same type text and name give the same uid, whatever their id or parent.
    ''' </summary>
    Public ReadOnly Property uid() As String
        Get
            Return getItemType(type) & "_" & name
        End Get
    End Property

    Private Function getItemType(ByVal type As ItemType) As String
        Select Case type
            Case Framework.ItemType.Purchase
                Return "folder"
            Case Framework.ItemType.Print
                Return "resource"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Turns the listing's type text back into the enum; any text other than "folder" or "resource"
    ''' returns -1, which matches neither FOLDER (0) nor FILE (1).
    ''' </summary>
    Public Function getListItemType(ByVal type As String) As WebDAVListItem.ListItemType
        Select Case type
            Case "folder"
                Return WebDAVListItem.ListItemType.FOLDER
            Case "resource"
                Return WebDAVListItem.ListItemType.FILE
            Case Else
                'not sure this ever happens
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' The case that returns 1 sorts after every other case, and all other cases share 0.
    ''' </summary>
    Private Function getSort(ByVal type As ItemType) As Short
        Select Case type
            Case Framework.ItemType.Purchase
                Return 0
            Case Framework.ItemType.Print
                Return 1
            Case Else
                Return 0
        End Select
    End Function

End Class
