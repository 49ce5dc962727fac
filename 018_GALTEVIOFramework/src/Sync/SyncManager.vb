' Drains the tSyncCalendar queue one row at a time, oldest DateUpdated first, and pushes each
' entry's attendee changes to Google Calendar through GoogleCalDAV. For each row, processSync
' claims it under a per-run processorID and turns pending 'X' attendee actions into deletes. It
' then looks up each attendee's folder and calls deleteEvent or updateEvent when the folder has
' Google sync enabled, and finally deletes the attendee rows and the queue row. The user session
' is loaded lazily, at most once per instance, the first time an attendee with a folder is met.
' TruthItem is a separate property holder that pairs an application-side item with a
' data-store-side item and tracks their keys, deletion flags and sync actions.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports PreMailer.Net
Imports Google.GData.Client
Imports Google.GData.Calendar
Imports Google.GData.Extensions

Namespace Sync
Public Class SyncManager
    Inherits RemoteObjectHandler

    Private userSessionLoaded As Boolean = False

    Public Function processSync(ByVal request As ASObject) As ASObject

        Dim success As Boolean = initRequest(request, True, False)

        ' When initRequest fails, the method stops before touching the queue.
        If success = False Then Return Nothing

        Dim prefError As String = ""
        Dim result As Integer = 1


        Dim r As DataRow
        Dim rFolder As DataRow
        Dim dv As DataView

        ' The timestamp makes this run's claim tag distinct from other runs, so the reset at the
        ' end releases only rows this run claimed.
        Dim processorID As String = "SyncManager.processSync " & Date.Now

        ' The loop ends only when the SELECT finds no unclaimed row. result is 1 while a row
        ' exists, because Top 1 returns at most one row.
        Do While result = 1
            d.RemoveParameters(False)
            r = d.ExecuteDataRow(CommandType.Text, "SELECT Top 1 * FROM tSyncCalendar (NOLOCK) WHERE ISNULL(Processing,0) = 0 ORDER BY DateUpdated")
            If Not r Is Nothing Then
                result = r.Table.Rows.Count
            Else
                result = 0
            End If
            If result > 0 Then
                Try

                    d.RemoveParameters(False)
                    ' Claiming the row keeps the next SELECT from picking it again. If a later
                    ' step throws, the row stays claimed, so the loop moves on instead of retrying
                    ' the same entry forever.
                    ' Only an unclaimed row is taken. If another run claimed it first, it is skipped.
                    If d.ExecNonQuery(CommandType.Text, "UPDATE tSyncCalendar SET Processing = 1, ProcessingID = '" & processorID.Replace("'", "''") & "' WHERE CalendarKey = " & CLng(r("CalendarKey")) & " AND ISNULL(Processing,0) = 0", True) = 0 Then Exit Try

                    d.RemoveParameters(False)
                    ' The 'X' to 'D' conversion has to happen before the attendee fetch, so those
                    ' attendees take the delete branch below.
                    d.ExecNonQuery(CommandType.Text, "UPDATE tSyncCalendarAttendee SET Action = 'D' WHERE Action = 'X' AND CalendarKey = " & CLng(r("CalendarKey")), True)

                    d.RemoveParameters(False)
                    d.AddParameter("CalendarKey", r("CalendarKey"), 0, 0)
                    dv = d.ExecuteDataView("sptSyncCalendarAttendeeGet")
                    If dv.Count > 0 Then
                        For col As Integer = 0 To dv.Count - 1
                            ' Attendees with no positive folder key are skipped and never reach
                            ' Google.
                            If u.OverrideBlank(dv(col)("CMFolderKey"), 0, "") > 0 Then
                                d.RemoveParameters(False)
                                d.AddParameter("CMFolderKey", dv(col)("CMFolderKey"), 0, 0)
                                d.AddParameter("CompanyKey", companyKey, 0, 0)
                                d.AddParameter("FolderOnly", 1, 0, 0)
                                rFolder = d.ExecuteDataRow("sptCMFolderGet")
                                ' The session is loaded here rather than up front, so a run whose
                                ' attendees have no folders never loads it.
                                If userSessionLoaded = False Then
                                    loadSession()
                                End If
                                If u.OverrideNull(rFolder("GoogleSyncFolderKey"), 0) > 0 Then
                                    ' Only direction values 1 and 2 cause a push. Any other value
                                    ' leaves the attendee unsynced, but its queue rows are still
                                    ' deleted below.
                                    If u.OverrideNull(rFolder("GoogleSyncDirection"), 0) = 1 Or u.OverrideNull(rFolder("GoogleSyncDirection"), 0) = 2 Then
                                        ' A delete is driven by the attendee row itself, while an
                                        ' update is driven by the calendar key, so the update
                                        ' reads the event's current data.
                                        If dv(col)("Action") = "D" Then
                                            prefError = u.OverrideBlank(r("GoogleUID"), r("OriginalUID"))
                                            Dim g As New GoogleCalDAV
                                            g.deleteEvent(dv(col), rFolder)

                                        Else
                                            Dim g As New GoogleCalDAV
                                            g.updateEvent(r("CalendarKey"), rFolder)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    d.RemoveParameters(False)
                    ' Attendee rows are removed before their parent queue row. Both deletes run
                    ' whether or not any Google call was made.
                    d.ExecNonQuery(CommandType.Text, "DELETE tSyncCalendarAttendee WHERE CalendarKey = " & CLng(r("CalendarKey")), True)

                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, "DELETE tSyncCalendar WHERE CalendarKey = " & CLng(r("CalendarKey")), True)
                Catch ex As Exception

                End Try

            End If
        Loop


        'reset any stragglers
        d.RemoveParameters(False)
        ' This releases every row this run claimed but did not delete, such as rows whose
        ' processing threw, so a later run can pick them up again.
        d.ExecNonQuery(CommandType.Text, "UPDATE tSyncCalendar SET Processing = 0, ProcessingID = '' WHERE ProcessingID = '" & processorID.Replace("'", "''") & "'", True)

        Return Nothing

    End Function

    ''' <summary>
    ''' This loads the user session for userKey and sets the flag so that processSync calls it only
    ''' once per instance.
    ''' </summary>
    Private Sub loadSession()
        Dim session As New DBSession
        session.Load("user", userKey, False)
        userSessionLoaded = True
    End Sub

End Class
''' <summary>
''' TruthItem holds one item's state on both sides of a sync: the application side (keys, item,
''' deletion, sync action) and the data-store side (IDs, item, deletion, sync action). It also
''' carries a shared uid and the last sync time.
''' </summary>
Public Class TruthItem
    Private _updateAction As Long = 0
    Private _applicationItemKey As Long = 0
    Private _applicationFolderKey As Long = 0
    Private _dataStoreItemID As String = ""
    Private _dataStoreFolderID As String = ""
    Private _applicationDeletion As Short
    Private _dataStoreDeletion As Short
    Private _applicationItemEventStart As Date
    ''' <summary>
    ''' lastSync starts at a fixed early date, not Date.MinValue, so an item that was never synced
    ''' compares as older than any real sync time.
    ''' </summary>
    Private _lastSync As Date = New Date("1901", 1, 1)
    Private _applicationSyncAction As Short = 0
    Private _dataStoreSyncAction As Short = 0

    ''' <summary>
    ''' This field and the one below hold each side's ISyncItem. Either can be Nothing until it is
    ''' assigned, since no default is set.
    ''' </summary>
    Private _applicationItem As ISyncItem
    Private _dataStoreItem As ISyncItem
    Private _uid As String = ""

    Public Property updateAction() As Long
        Get
            Return _updateAction
        End Get
        Set(ByVal value As Long)
            _updateAction = value
        End Set
    End Property

    Public Property applicationItemKey() As Long
        Get
            Return _applicationItemKey
        End Get
        Set(ByVal value As Long)
            _applicationItemKey = value
        End Set
    End Property

    Public Property applicationFolderKey() As Long
        Get
            Return _applicationFolderKey
        End Get
        Set(ByVal value As Long)
            _applicationFolderKey = value
        End Set
    End Property

    Public Property dataStoreItemID() As String
        Get
            Return _dataStoreItemID
        End Get
        Set(ByVal value As String)
            _dataStoreItemID = value
        End Set
    End Property

    Public Property dataStoreFolderID() As String
        Get
            Return _dataStoreFolderID
        End Get
        Set(ByVal value As String)
            _dataStoreFolderID = value
        End Set
    End Property

    Public Property applicationDeletion() As Short
        Get
            Return _applicationDeletion
        End Get
        Set(ByVal value As Short)
            _applicationDeletion = value
        End Set
    End Property

    Public Property dataStoreDeletion() As Short
        Get
            Return _dataStoreDeletion
        End Get
        Set(ByVal value As Short)
            _dataStoreDeletion = value
        End Set
    End Property

    Public Property applicationItemEventStart() As Date
        Get
            Return _applicationItemEventStart
        End Get
        Set(ByVal value As Date)
            _applicationItemEventStart = value
        End Set
    End Property

    Public Property lastSync() As Date
        Get
            Return _lastSync
        End Get
        Set(ByVal value As Date)
            _lastSync = value
        End Set
    End Property

    Public Property applicationSyncAction() As Short
        Get
            Return _applicationSyncAction
        End Get
        Set(ByVal value As Short)
            _applicationSyncAction = value
        End Set
    End Property

    Public Property dataStoreSyncAction() As Short
        Get
            Return _dataStoreSyncAction
        End Get
        Set(ByVal value As Short)
            _dataStoreSyncAction = value
        End Set
    End Property

    Public Property applicationItem() As ISyncItem
        Get
            Return _applicationItem
        End Get
        Set(ByVal value As ISyncItem)
            _applicationItem = value
        End Set
    End Property

    Public Property dataStoreItem() As ISyncItem
        Get
            Return _dataStoreItem
        End Get
        Set(ByVal value As ISyncItem)
            _dataStoreItem = value
        End Set
    End Property

    Public Property uid() As String
        Get
            Return _uid
        End Get
        Set(ByVal value As String)
            _uid = value
        End Set
    End Property

End Class
End Namespace
