' Serves reason maintenance. loadReasons returns sptReasonGetList as a table named list, and
' updateData passes the edited lines to updateDM keyed by ReasonKey. Both entry points require
' sys_admin after initRequest.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.JaldeLio
Public Class ReasonsX
    Inherits TransactionEntryBase

    Public Function loadReasons( _
            ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        If Not hasRight("sys_admin") Then Return setResponseAccessDenied()

        d.RemoveParameters()

        Me.addTable(d.ExecuteDataTable("sptReasonGetList"), "list")

        Return setResponse()
    End Function


    Public Overrides Function updateData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        If Not hasRight("sys_admin") Then Return setResponseAccessDenied()

        Dim dmCases As New GALTEVIO.Framework.DataManager(parms("lines"))
        ' updateLine fills both the insert and the update slots, so sptReasonUpdate handles new
        ' and changed rows alike. deleteLine handles removals.
        response("keyMap") = updateDM(dmCases, "lines", "ReasonKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)

        Return setResponse()
    End Function


    Private Function updateLine(ByVal item As ASObject) As Long
        ' id starts from the value taken from ReasonKey, so a failed call returns that value
        ' rather than a negative number. For example, key 7 failing appends -600 and returns 7,
        ' while success returns the procedure's return value.
        Dim id As Long = u.OverrideBlank(item("ReasonKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@ReasonKey", SqlDbType.Int, 16, u.OverrideBlank(item("ReasonKey"), 0))
        d.AddParameter("@ReasonDesc", SqlDbType.VarChar, 500, u.DBValue(item("ReasonDesc")))
        d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Active"), 0))
        d.ExecNonQuery("sptReasonUpdate")

        If d.ReturnValue < 0 Then
            appendError("-600", "row", CStr(u.OverrideBlank(item("ReasonKey"), 0)), "NJAdmin")
        Else
            ' success - get primary key
            id = d.ReturnValue
        End If
        Return id
    End Function

    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        Return setResponse()
    End Function

    Public Sub deleteLine(ByVal item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@ReasonKey", item("ReasonKey"))
        d.ExecNonQuery("sptReasonDelete")
        ' Only negative returns are reported, as code -601 against the reason key.
        If d.ReturnValue < 0 Then
            appendError("-601", "row", CStr(u.OverrideBlank(item("ReasonKey"), 0)), "NJAdmin")
        End If
    End Sub


End Class
End Namespace
