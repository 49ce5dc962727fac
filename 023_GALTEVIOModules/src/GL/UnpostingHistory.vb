' Reads filter criteria from a remoting request, turns them into stored-procedure parameters, and
' returns the unpost-log rows for the current company as a table named "table" in the response.
Imports com.TheSilentGroup.Fluorine

Namespace GL
Public Class UnpostingHistory
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Public Function getData(ByVal request As ASObject) As ASObject
        ' If initialization fails, the prepared response is returned at once and no query runs.
        If initRequest(request, True, False) = False Then Return response

        Dim criteria As ASObject = parms.Item("criteria")

        ' A blank or zero DateRange clears both dates, so any dates sent with it are not used.
        If u.OverrideBlank(criteria.Item("DateRange"), 0, "") = 0 Then
            criteria.Item("StartDate") = Nothing
            criteria.Item("EndDate") = Nothing
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)

        Dim entity As String = u.OverrideBlank(criteria.Item("Entity"))
        ' An entity of "-1" is sent as DBNull rather than as a value.
        If entity = "-1" Then
            d.AddParameter("@Entity", DBNull.Value, 0, 0)
        Else
            d.AddParameter("@Entity", entity, 0, 0)
        End If

        d.AddParameter("@ReferenceNumber", u.OverrideBlank(criteria.Item("ReferenceNumber")), 0, 0)
        d.AddParameter("@StartDate", u.DBDateValue(criteria.Item("StartDate"), False), 0, 0)
        d.AddParameter("@EndDate", u.DBDateValue(criteria.Item("EndDate"), False), 0, 0)
        d.AddParameter("@VendorKey", u.DBValue(u.OverrideBlank(criteria.Item("VendorKey"), 0, ""), 0), 0, 0)
        d.AddParameter("@ClientKey", u.DBValue(u.OverrideBlank(criteria.Item("ClientKey"), 0, ""), 0), 0, 0)
        ' The stored procedure's result is added to the response before it is built.
        MyBase.addTable(d.ExecuteDataTable("sptTransactionUnpostLogGetList"), "table", "")
        Return setResponse()
    End Function
End Class
End Namespace
