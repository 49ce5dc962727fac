' Lists servers for administrators and saves batches of server rows sent by the client, with every
' entry point except deleteData gated by the sys_admin right. updateData wraps the incoming lines
' in a DataManager and lets the inherited updateDM route each row by ServerKey: new and changed
' rows go to updateLine, and removed rows go to deleteLine. updateLine returns the key the
' database reports for each saved row, and updateDM's result is sent back as keyMap.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.JaldeLio
    Public Class ServersX
        Inherits GALTEVIO.Framework.TransactionEntryBase

        Public Function loadServers(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            'Check For User Right 
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            d.RemoveParameters()
            d.AddParameter("@Admin", 1)
            d.AddParameter("@Active", 0)
            addTable(d.ExecuteDataTable("sptServerGetList"), "list")

            Return setResponse()
        End Function

        Public Overrides Function updateData(request As ASObject) As ASObject ' Override does not provide for a report
            If Not initRequest(request) Then Return response
            'Check For User Right 
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            Dim DM As New GALTEVIO.Framework.DataManager(parms("lines"))
            ' The same updateLine callback is passed for both new and changed rows. A new row with
            ' a blank ServerKey reaches the procedure with key 0.
            data("keyMap") = updateDM(DM, "lines", "ServerKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)
            Return setResponse()
        End Function
        Private Function updateLine(item As ASObject) As Long
            ' Key starts as the incoming ServerKey, or 0 when blank, and is returned unchanged if
            ' the save fails.
            Dim Key As Long = OverrideBlank(item("ServerKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@ServerKey", SqlDbType.Int, 16, OverrideBlank(item.Item("ServerKey"), 0))
            d.AddParameter("@ServerName", SqlDbType.VarChar, 200, DBValue(item.Item("ServerName")))
            d.AddParameter("@ServerID", SqlDbType.VarChar, 50, DBValue(item.Item("ServerID")))
            d.AddParameter("@Address", SqlDbType.VarChar, 500, DBValue(item.Item("Address")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(item.Item("Active")))
            d.AddParameter("@IncludeInBilling", SqlDbType.TinyInt, 16, DBValue(item.Item("IncludeInBilling")))
            d.AddParameter("@CheckWebsite", SqlDbType.TinyInt, 16, DBValue(item.Item("CheckWebsite")))
            d.AddParameter("@Port", SqlDbType.Int, 16, item.Item("Port"))
            d.AddParameter("@UseSSL", SqlDbType.TinyInt, 16, item.Item("UseSSL"))
            ' The secondary connection fields are always sent as a null address, port 0 and SSL
            ' off, whatever the item holds.
            d.AddParameter("@SecondaryAddress", SqlDbType.VarChar, 500, DBNull.Value)
            d.AddParameter("@SecondaryPort", SqlDbType.Int, 16, 0)
            d.AddParameter("@SecondaryUseSSL", SqlDbType.TinyInt, 16, 0)
            d.AddParameter("@HostedServer", SqlDbType.TinyInt, 16, DBValue(item.Item("HostedServer")))
            ' The session's userKey and the fixed component name are passed along with every save.
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "wjapp")

            d.ExecNonQuery("sptServerUpdate")
            ' A negative return code reports error -800 against the row. Otherwise the code is
            ' taken as the saved row's key, so a row sent as 0 that comes back as 42 returns 42.
            If d.ReturnValue < 0 Then
                appendError("-800", "row", OverrideBlank(item("ServerKey"), 0), "NJAdmin")
            Else
                Key = d.ReturnValue
            End If
            Return Key
        End Function
        ''' <summary>
        ''' Calling this directly only returns a response and touches no data; in this class, rows
        ''' are removed through deleteLine during updateData.
        ''' </summary>
        Public Overrides Function deleteData(request As ASObject) As ASObject
            Return setResponse()
        End Function
        Public Sub deleteLine(item As ASObject)
            d.RemoveParameters()
            d.AddParameter("@ServerKey", item.Item("ServerKey"))
            d.ExecNonQuery("sptServerDelete")
            ' A negative return code from the delete procedure reports error -801 for that row's
            ' key.
            If d.ReturnValue < 0 Then
                appendError("-801", "row", OverrideBlank(item("ServerKey"), 0), "NJAdmin")
            End If
        End Sub
    End Class
End Namespace
