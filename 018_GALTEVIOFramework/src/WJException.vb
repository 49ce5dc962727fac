''' <summary>
''' The error codes a remoting response carries. A release build of the billing worksheet's mass change
''' reports any exception as WJERR_UNEXPECTED through response.setError (ResponseErrors).
''' </summary>
Public Class WJException
    Inherits Exception

    Public Const WJERR_UNEXPECTED As Integer = 1

End Class

''' <summary>
''' Puts a WJException code into a response's errors list, in the same row form as
''' RemoteObjectHandler.appendError. The texts are English only, so the locale does not change them.
''' </summary>
Public Module ResponseErrors

    Private ReadOnly messages As New Dictionary(Of Integer, String) From {
        {WJException.WJERR_UNEXPECTED, "An unexpected error occurred."}}

    <System.Runtime.CompilerServices.Extension()>
    Public Sub setError(ByVal response As com.TheSilentGroup.Fluorine.ASObject, ByVal code As Integer, ByVal locale As Integer)
        If Not response.ContainsKey("errors") Then response("errors") = New ArrayList
        Dim row As New com.TheSilentGroup.Fluorine.ASObject
        row.Add("message", messages(code))
        row.Add("entity", "row")
        row.Add("rowIndex", "")
        row.Add("errorType", code.ToString())
        CType(response("errors"), ArrayList).Add(row)
    End Sub

End Module
