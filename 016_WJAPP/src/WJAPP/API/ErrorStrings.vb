' Loads error message tables once from the app's core/js/Strings.js script and looks up a message
' by entity name and error number. createMsgObj splits the script on each
' "ValidationManager.addStrings" marker, takes a quoted entity key from each section and parses
' the rest as JSON. getErrorString reads through errMsgs, which builds the table on first access.
Imports GALTEVIO.Framework
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Module ErrorStrings

    Private _errMsgs As ASObject

    ReadOnly Property errMsgs As ASObject
        Get
            ' The file is read only on first access, so that first call needs a live
            ' HttpContext.Current to resolve the path.
            If _errMsgs Is Nothing Then _errMsgs = createMsgObj()
            Return _errMsgs
        End Get
    End Property

    Private Function createMsgObj() As ASObject
        Dim utils As New Utilities()
        Dim jsStringsPath As String = HttpContext.Current.Server.MapPath("~/" + utils.AppFolder() + "core/js/Strings.js")
        Dim contentText As String = IO.File.ReadAllText(jsStringsPath)
        Dim sections() As String = contentText.Split(New String() {"ValidationManager.addStrings"}, StringSplitOptions.RemoveEmptyEntries)

        Dim errorList As String = ""
        Dim errors As New Hashtable
        Dim parser As New GALTEVIO.Framework.Converters.WJsonSerializer
        Dim key As String
        Dim current As ASObject = Nothing
        Dim errObj As New ASObject

        For Each ssection In sections
            If (ssection.Length >= 3) Then
                ' Any section that fails to parse is silently skipped, so one malformed entry does
                ' not stop the rest from loading.
                Try
                    ' The key starts at index 2 and runs to the next quote, so a section beginning
                    ' "('orders'" gives ind 8 and key "orders".
                    Dim ind As Integer = ssection.IndexOf("'", 2)
                    key = ssection.Substring(2, ind - 2)
                    If ssection.Length >= ind + 2 Then
                        current = parser.DeserializeObject(ssection.Substring(ind + 2))
                    End If
                    If Not current Is Nothing Then
                        errObj(key) = current
                    End If
                Catch ex As Exception
                End Try
            End If
        Next

        Return errObj

    End Function

    Function getErrorString(ByVal entity As String, ByVal errNumber As Integer) As String

        Dim obj As ASObject = errMsgs(entity)
        If (Not obj Is Nothing) Then
            Dim utils As New Utilities()
            ' Messages are keyed by the number's string form, so 404 is read as "404".
            Return utils.OverrideBlank(obj(errNumber.ToString()))
        Else
            ' An entity with no loaded table yields an empty string, not an error.
            Return ""
        End If

    End Function

End Module
End Namespace
