' Loads, saves and deletes media broadcast length rows through stored procedures, one row per
' call. The constructor sets the table, key and ID field names. updateData writes the key returned
' by the save procedure back into data under primaryKeyField.
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine


Namespace Admin
Public Class MediaBroadcastLength
    Inherits GridEntryBase


    Public Sub New()
        tableName = "tMediaBroadcastLength"
        primaryKeyField = "MediaBroadcastLengthKey"
        idField = "BroadcastLengthID"
    End Sub

    ''' <summary>
    ''' Any negative return means the delete failed, so the message is recorded with the action and
    ''' key, and False is returned.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
		d.RemoveParameters()
		d.AddParameter("@MediaBroadcastLengthKey", key)
		d.ExecNonQuery("sptMediaBroadcastLengthDelete")
        If d.ReturnValue < 0 Then
            appendError("This Media Media Broadcast could not be deleted.", "delete", key)
            Return False
        End If
        Return True

    End Function


    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@MediaBroadcastLengthKey", key)
        Return d.ExecuteDataTable("sptMediaBroadcastLengthGet")
    End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

    End Function

    ''' <summary>
    ''' A blank key or BroadcastLength is sent as 0. A return of zero or more is the saved key, and
    ''' -1 means a duplicate; an exception records its message and returns -1 without writing to
    ''' data.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@MediaBroadcastLengthKey", u.OverrideBlank(dataItem.Item("MediaBroadcastLengthKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@POKind", u.DBValue(dataItem.Item("POKind")))
            d.AddParameter("@BroadcastLengthID", u.DBValue(dataItem.Item("BroadcastLengthID")))
            d.AddParameter("@BroadcastLength", u.OverrideBlank(dataItem.Item("BroadcastLength"), 0))
            d.AddParameter("@Description", u.DBValue(dataItem.Item("Description")))
            d.AddParameter("@Active", u.DBValue(dataItem.Item("Active")))
            d.ExecNonQuery("sptMediaBroadcastLengthUpdate")
            Select Case d.ReturnValue
                Case Is >= 0
                Case -1
                    appendError("A duplicate Media Broadcast Length is preventing this record from being saved.")
            End Select
            ' Stored even when negative, so a duplicate leaves -1 in the key field.
            data.Item(primaryKeyField) = d.ReturnValue
            Return d.ReturnValue
        Catch ex As Exception
            appendError(ex.Message)
            Return -1
        End Try
    End Function
End Class
End Namespace
