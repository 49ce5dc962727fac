''' <summary>
''' Works out a user's rights on a calendar event and exposes them through public fields. For an
''' existing event, with calendarKey above zero, one stored procedure fills the fields through
''' output parameters. In that case editLevel becomes 2 for edit, 1 for view-only and 0 otherwise.
''' For a new event only editLevel is set: to 2 when no folder is given, or to the folder's calendar
''' rights when one is.
''' </summary>
Public Class EventRights

    ''' <summary>
    ''' Stays 0 under the parameterless constructor.
    ''' </summary>
    Public editLevel As Integer = 0
    Public isPublic As Boolean = False
    Public actualFolderName As String = ""
    Public userCMFolderKey As Long = 0
    Public userFolderName As String = ""
    Public attendeeStatus As Long = 0
    Public attendeeComments As String = ""
    Public organizerFolderKey As Long = 0

    ''' <summary>
    ''' Stored before getFolderRights runs, because that lookup reads it.
    ''' </summary>
    Private userKey As Long

    Public Sub New()
        'no action
    End Sub
    Public Sub New(ByVal calendarKey As Long, ByVal userKey As Long, Optional ByVal folderKey As Long = 0)
        Dim dj As DAL
        Dim u As Utilities
        Me.userKey = userKey
        If (calendarKey > 0) Then
            'get event rights on existing event
            dj = New DAL
            u = New Utilities
            'input params
            dj.RemoveParameters()
            dj.AddParameter("@CalendarKey", calendarKey)
            dj.AddParameter("@UserKey", userKey)
            'out params
            dj.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
            dj.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
            dj.AddParameter("@IsPublic", SqlDbType.TinyInt, ParameterDirection.Output)
            dj.AddParameter("@ActualFolderName", SqlDbType.VarChar, ParameterDirection.Output, 200)
            dj.AddParameter("@UserCMFolderKey", SqlDbType.Int, ParameterDirection.Output)
            dj.AddParameter("@UserFolderName", SqlDbType.VarChar, ParameterDirection.Output, 200)
            dj.AddParameter("@OrganizerKey", SqlDbType.Int, ParameterDirection.Output)
            dj.AddParameter("@AttendeeStatus", SqlDbType.SmallInt, ParameterDirection.Output)
            dj.AddParameter("@AttendeeComments", SqlDbType.VarChar, ParameterDirection.Output, 500)
            dj.AddParameter("@OrganizerFolderKey", SqlDbType.Int, ParameterDirection.Output)
            dj.ExecNonQuery("spCalendarManagerGetEventRights")
            'set return values
            If u.OverrideNull(dj.GetParameterValue("@CanEdit"), 0) = 1 Then
                Me.editLevel = 2
            Else
                If u.OverrideNull(dj.GetParameterValue("@CanView"), 0) = 1 Then
                    Me.editLevel = 1
                Else
                    Me.editLevel = 0
                End If
            End If
            Me.isPublic = (u.OverrideNull(dj.GetParameterValue("@IsPublic"), 0) = 1)
            Me.actualFolderName = u.OverrideNull(dj.GetParameterValue("@ActualFolderName"))
            Me.userCMFolderKey = u.OverrideNull(dj.GetParameterValue("@UserCMFolderKey"), 0)
            Me.userFolderName = u.OverrideNull(dj.GetParameterValue("@UserFolderName"))
            Me.attendeeStatus = u.OverrideNull(dj.GetParameterValue("@AttendeeStatus"), 0)
            Me.attendeeComments = u.OverrideNull(dj.GetParameterValue("@AttendeeComments"))
            Me.organizerFolderKey = u.OverrideNull(dj.GetParameterValue("@OrganizerFolderKey"), 0)
        Else
            'check edit rights on folder
            If folderKey = 0 Then
                Me.editLevel = 2
            Else
                getFolderRights(folderKey)
            End If
        End If

    End Sub

    Private Sub getFolderRights(ByVal folderKey As Long)
        Me.editLevel = MobileCalendarManager.getCalendarRights(Me.userKey, folderKey)
    End Sub
End Class
