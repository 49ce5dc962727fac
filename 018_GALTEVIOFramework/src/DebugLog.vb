Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager

''' <summary>
''' Collects timed debug text for one request. Once the request runs past the threshold, the text is
''' saved on every later addition.
''' </summary>
Public Class DebugLog

    Dim debugStart As DateTime 'keep track of when log started
    Dim userKey As Long
    Dim method As String = ""
    Dim secondsToForceLog As Integer = 45
    Dim logElapsedTime As Boolean = True
    Dim saveToDB As Boolean = True
    Dim useMilliseconds As Boolean = False

    Dim DBLogKey As Long

    Public forceDebug As Boolean = False
    Dim _debugString As String = ""

    Private milestone As DateTime = Nothing 'milestone allows us to see time from last milestone

    Public Sub New(userKey As Long, method As String, Optional ByVal secondsToForceLog As Integer = 45, Optional logElapsedTime As Boolean = True, Optional saveToDB As Boolean = True, Optional ByVal useMilliseconds As Boolean = False)
        debugStart = Now
        Me.userKey = userKey
        Me.method = method
        Me.secondsToForceLog = secondsToForceLog
        Me.logElapsedTime = logElapsedTime
        Me.saveToDB = saveToDB
        Me.useMilliseconds = useMilliseconds
    End Sub

    ReadOnly Property debugString As String
        Get
            Return _debugString
        End Get
    End Property

    'this shows elapsed time since debug log was started
    Private Function elapsedSec() As Integer
        ' A tick is 100 ns, so there are 10,000,000 per second. Conversion to Integer rounds, so
        ' 126,000,000 ticks gives 13.
        Return (Now.Ticks - debugStart.Ticks) / 10000000
    End Function

    'this shows elapsed time from starting the debug log or the last Milestone
    Private Function elapsedMilliSec(Optional ByVal useMilestone As Boolean = False) As Integer
        'by default we diff against debugStart
        If milestone = Nothing Then
            ' An unset DateTime equals Nothing, so the first call measures from debugStart.
            milestone = debugStart
        End If

        ' 10,000 ticks per millisecond. Passing True restarts the interval, so each entry shows
        ' the time since the previous one.
        Dim milliSec As Integer = (Now.Ticks - milestone.Ticks) / 10000

        'if milestone flag is set to true, set the milestone to now
        If useMilestone Then
            milestone = Now
        End If

        Return milliSec
    End Function

    'add string to debugString and save log if forced to or it's been over the allowed amount of time (ie. 45 seconds)
    Public Sub addDebugText(ByVal msg As String, Optional ByVal forceSave As Boolean = False)
        addText(msg)

        'force save if necessary
        If forceDebug Or forceSave Or elapsedSec() > secondsToForceLog Then
            saveDebugLog()
        End If

    End Sub

    Private Sub addText(ByVal msg As String)
        'if we want to log how long it took to run then
        If logElapsedTime Then
            _debugString &= msg & "(" & IIf(useMilliseconds, elapsedMilliSec(True), elapsedSec) & ");"
        Else
            _debugString &= msg
        End If
    End Sub

    Private Sub saveDebugLog()
        If Not saveToDB Then
            Exit Sub
        End If

        Dim u As New Utilities
        Dim da As New DAL
        da.RemoveParameters()
        da.AddParameter("@UserKey", userKey)
        da.AddParameter("@Method", method)
        da.AddParameter("@TranTime", debugStart)
        da.AddParameter("@CompleteTime", SqlDbType.DateTime, Now)
        ' Duration is always whole seconds, even when entries use milliseconds.
        da.AddParameterDec("@Duration", elapsedSec)

        ' The full text so far is sent on each save, not only what was added since the last save.
        da.AddParameter("@Parameters", debugString)
        da.AddParameter("@DBLogKey", u.DBValue(DBLogKey))
        da.ExecNonQuery("sptDBLogLongRequest")

        ' The key returned here is sent with any later save of this log.
        DBLogKey = da.ReturnValue()
    End Sub

End Class
