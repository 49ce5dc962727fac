' Builds a timeline entry from two times: start hour and minute, minutes between them, and the
' given type string.
Namespace WJAPP.Framework.CommonObjects

Public Class Timeline
    Public Const RED As String = "red"
    Public Const BLUE As String = "blue"
    Public Const BLACK As String = "black"

    Public Shared Function createTimelineObject(ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal type As String) As ASObject
        Dim o As New ASObject
        o("startH") = startTime.Hour()
        o("startM") = startTime.Minute()
        ' Counts minute boundaries crossed, so 9:30 to 11:15 gives 105; an end before the start
        ' gives a negative duration.
        o("duration") = DateDiff(DateInterval.Minute, startTime, endTime)
        o("type") = type
        Return o
    End Function
End Class
End Namespace
