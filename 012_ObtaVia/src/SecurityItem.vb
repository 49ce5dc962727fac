' Holds one set of folder and file permission flags, filled from a row object keyed by column
' names. Both constructors go through init. A row marked AllAccess sets every permission flag to
' True and leaves projectKey and path at their defaults. Any other row copies each flag, the
' project key and the path from its own columns. The companyDefault property then reports whether
' the item is a non-all-access entry with no project key.
Imports com.TheSilentGroup.Fluorine

Public Class SecurityItem
    Private u As New Utilities

    Public allAccess As Boolean
    Public projectKey As Long
    Public path As String = ""

    Public addFolder As Boolean
    Public deleteFolder As Boolean
    Public renameMoveFolder As Boolean
    Public viewFolder As Boolean
    Public modifyFolderSecurity As Boolean

    Public addFile As Boolean
    Public updateFile As Boolean
    Public deleteFile As Boolean
    Public renameMoveFile As Boolean

    ''' <summary>
    ''' Builds a one-field row so the all-access case can reuse init; when allAccess is False the
    ''' row stays empty, so every flag ends up False.
    ''' </summary>
    Public Sub New(ByVal allAccess As Boolean)
        'This overload will create the item when the user has all access enabled on the folder
        Dim row As New ASObject
        If allAccess Then row("AllAccess") = True
        init(row)
    End Sub

    ''' <summary>
    ''' Passing no row skips init's body, leaving all flags False, projectKey 0 and path empty.
    ''' </summary>
    Public Sub New(Optional ByVal row As ASObject = Nothing)
        init(row)
    End Sub

    Private Sub init(Optional ByVal row As ASObject = Nothing)
        If Not row Is Nothing Then
            ' A missing or blank AllAccess value counts as False, which sends the row down the
            ' per-column branch.
            allAccess = u.DBBool(u.OverrideBlank(row("AllAccess"), False))

            If allAccess Then
                addFolder = True
                deleteFolder = True
                renameMoveFolder = True
                viewFolder = True
                modifyFolderSecurity = True

                addFile = True
                updateFile = True
                deleteFile = True
                renameMoveFile = True

            Else
                ' A blank ProjectKey becomes 0, and companyDefault reads that as having no
                ' project.
                projectKey = u.OverrideBlank(row("ProjectKey"), 0)
                path = u.OverrideBlank(row("Path"))

                addFolder = u.DBBool(u.OverrideBlank(row("AddFolder"), False))
                deleteFolder = u.DBBool(u.OverrideBlank(row("DeleteFolder"), False))
                renameMoveFolder = u.DBBool(u.OverrideBlank(row("RenameMoveFolder"), False))
                viewFolder = u.DBBool(u.OverrideBlank(row("ViewFolder"), False))
                modifyFolderSecurity = u.DBBool(u.OverrideBlank(row("ModifyFolderSecurity"), False))

                addFile = u.DBBool(u.OverrideBlank(row("AddFile"), False))
                updateFile = u.DBBool(u.OverrideBlank(row("UpdateFile"), False))
                deleteFile = u.DBBool(u.OverrideBlank(row("DeleteFile"), False))
                renameMoveFile = u.DBBool(u.OverrideBlank(row("RenameMoveFile"), False))
            End If
        End If
    End Sub

    'Property
    Public ReadOnly Property companyDefault() As Boolean
        Get
            ' True only when all access is off and projectKey is 0; an all-access item gives False
            ' even though its key is also 0.
            Return Not allAccess And projectKey = 0
        End Get
    End Property

End Class
