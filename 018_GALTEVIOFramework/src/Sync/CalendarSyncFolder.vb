' Holds one folder's key, name, colour, view and edit rights, load flag and calendar-or-activity
' type as plain fields.
Namespace Sync

    Public Class CalendarSyncFolder
        Public CMFolderKey As Long
        Public folderName As String = ""
        Public folderColor As String = ""
        Public canView As Boolean
        Public canEdit As Boolean
        Public folderLoaded As Boolean
        Public folderType As folderTypes
        Public Enum folderTypes
            CALENDAR_FOLDER
            ACTIVITY_FOLDER
        End Enum

    End Class
End Namespace
