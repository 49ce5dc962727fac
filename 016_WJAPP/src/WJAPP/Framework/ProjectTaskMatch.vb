Namespace WJAPP.Framework
''' <summary>
''' Finds the existing task assignment that an imported project-task line updates (EDI.ProcessData):
''' the one with the line's service key and user ID, both compared lower-cased. Each matcher is made
''' from the one of the previous line, so an assignment already matched to an earlier line is not
''' matched again.
''' </summary>
Public Class ProjectTaskMatch
    Public serviceKey As String = ""
    Public useridKey As String = ""
    Private ReadOnly matched As List(Of ASObject)

    Public Sub New(ByVal previous As ProjectTaskMatch)
        matched = If(previous Is Nothing, New List(Of ASObject), previous.matched)
    End Sub

    Public Function ProjectTasksCompare(ByVal existing As ASObject) As Boolean
        If matched.Contains(existing) Then Return False
        If Convert.ToString(existing("ServiceKey")).ToLower <> serviceKey Or Convert.ToString(existing("UserID")).ToLower <> useridKey Then Return False
        matched.Add(existing)
        Return True
    End Function
End Class
End Namespace
