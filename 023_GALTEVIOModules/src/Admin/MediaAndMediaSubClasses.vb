' Holds two grid-entry classes for media setup data, both working through stored procedures.
' MediaDayPart follows the usual single-row pattern: get by key, delete by key, and save with the
' returned key written back into data. MediaAttributes instead loads all attributes and their
' values for the company and kind in one DataSet, and saves a batch of attribute changes and value
' changes in a single updateData call. Within that call, attributes are saved before values, and
' newKeys carries the keys of newly inserted attributes over to the values that point at them.
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine
Imports System.Collections
Imports GALTEVIO.Framework

Namespace Admin
Public Class MediaDayPart
    Inherits GridEntryBase


    ''' <summary>
    ''' No dataItemParm is set here, unlike some sibling classes.
    ''' </summary>
    Public Sub New()
        tableName = "tMediaDayPart"
        primaryKeyField = "MediaDayPartKey"
        idField = "MediaDayPartID"
    End Sub

    ''' <summary>
    ''' A negative return from the delete procedure records the message with the action and key, and
    ''' returns False.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean

        d.RemoveParameters()
        d.AddParameter("@MediaDayPartKey", key)
        d.ExecNonQuery("sptMediaDayPartDelete")
        If d.ReturnValue < 0 Then
            appendError("This Media Day Part could not be deleted.", "delete", key)
            Return False
        End If
        Return True
    End Function


    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
        d.RemoveParameters()
        d.AddParameter("@MediaDayPartKey", key)
        Return d.ExecuteDataTable("sptMediaDayPartGet")
    End Function

    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

    End Function

    ''' <summary>
    ''' A blank MediaDayPartKey or MediaDayKey is sent as 0. A return of zero or more is the saved
    ''' key, and -1 means a duplicate; an exception records its message and returns -1.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@MediaDayPartKey", u.OverrideBlank(dataItem.Item("MediaDayPartKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@POKind", u.DBValue(dataItem.Item("POKind")))
            d.AddParameter("@DayPartID", u.DBValue(dataItem.Item("DayPartID")))
            d.AddParameter("@TimeRange", u.DBValue(dataItem.Item("TimeRange")))
            d.AddParameter("@Description", u.DBValue(dataItem.Item("Description")))
            d.AddParameter("@Prime", u.DBValue(dataItem.Item("Prime")))
            d.AddParameter("@Active", u.DBValue(dataItem.Item("Active")))
            d.AddParameter("@MediaDayKey", u.OverrideBlank(dataItem.Item("MediaDayKey"), 0))
            d.ExecNonQuery("sptMediaDayPartUpdate")
            Select Case d.ReturnValue
                Case Is >= 0
                Case -1
                    appendError("A duplicate Media Daypart is preventing this record from being saved.")
            End Select
            ' The key is written back even when it is negative.
            data.Item(primaryKeyField) = d.ReturnValue
            Return d.ReturnValue
        Catch ex As Exception
            appendError(ex.Message)
            Return -1
        End Try
    End Function
End Class
''' <summary>
''' Only the key and ID field names are set; there is no table name, because every read and write
''' goes through its own attribute or value procedures.
''' </summary>
Public Class MediaAttributes
    Inherits GridEntryBase

    ''' <summary>
    ''' Maps a client-side negative attribute key, as a string, to the key the save procedure
    ''' returned. It lives as long as this instance, so entries from earlier batches are kept.
    ''' </summary>
    Dim newKeys As New ASObject
    Public Sub New()
        primaryKeyField = "MediaAttributeKey"
        idField = "AttributeName"
    End Sub

    Public Overrides Function deleteData(ByVal key As Long) As Boolean

    End Function

    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable

    End Function

    ''' <summary>
    ''' The key argument is not used; rows are filtered by company and by POKind from parms, with a
    ''' blank kind sent as 0. The tables array names the two result sets in order, "attributes" then
    ''' "attrvalues". If the call throws, the message is recorded, an empty DataSet is returned and
    ''' tables is left unchanged.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

        Dim ds As New DataSet
        Dim items As New ArrayList
        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@POKind", u.OverrideBlank(parms.Item("POKind"), 0))
            ds = d.ExecuteDataset("sptMediaAttributeGetAll")
            items.Add("attributes")
            items.Add("attrvalues")
            tables = items.ToArray()
        Catch ex As Exception
            appendError(ex.Message)
        End Try
        Return ds
    End Function

    Public Overrides Function updateAll(ByVal request As ASObject) As ASObject

    End Function

    ''' <summary>
    ''' Each of the attributes and attrValues sections and their updatedItems, insertedItems and
    ''' deletedItems arrays is optional. Attribute updates and inserts run before any value is
    ''' saved, so a value that points at a new attribute can be re-keyed from newKeys. Failures from
    ''' each row are appended as errors, and processing carries on with the next row.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Dim attrData As ASObject = CType(dataItem.Item("attributes"), ASObject)
        If IsNothing(attrData) = False Then

            If IsNothing(attrData.Item("updatedItems")) = False Then
                For item As Long = 0 To CType(attrData.Item("updatedItems"), Array).Length - 1
                    updateAttr(CType(CType(attrData.Item("updatedItems"), Array).GetValue(item), ASObject))
                Next
            End If
            If IsNothing(attrData.Item("insertedItems")) = False Then
                For item As Long = 0 To CType(attrData.Item("insertedItems"), Array).Length - 1
                    updateAttr(CType(CType(attrData.Item("insertedItems"), Array).GetValue(item), ASObject))
                Next
            End If
            If IsNothing(attrData.Item("deletedItems")) = False Then
                For item As Long = 0 To CType(attrData.Item("deletedItems"), Array).Length - 1
                    deleteAttribute(CType(CType(attrData.Item("deletedItems"), Array).GetValue(item), ASObject))
                Next
            End If
        End If

        ' Runs after the whole attribute section, so newKeys already holds every key inserted in
        ' this batch.
        Dim attrValueData As ASObject = CType(dataItem.Item("attrValues"), ASObject)
        If IsNothing(attrValueData) = False Then
            If IsNothing(attrValueData.Item("updatedItems")) = False Then
                For item As Long = 0 To CType(attrValueData.Item("updatedItems"), Array).Length - 1
                    updateAttrValues(CType(CType(attrValueData.Item("updatedItems"), Array).GetValue(item), ASObject))
                Next
            End If
            If IsNothing(attrValueData.Item("insertedItems")) = False Then
                For item As Long = 0 To CType(attrValueData.Item("insertedItems"), Array).Length - 1
                    updateAttrValues(CType(CType(attrValueData.Item("insertedItems"), Array).GetValue(item), ASObject))
                Next
            End If
            If IsNothing(attrValueData.Item("deletedItems")) = False Then
                For item As Long = 0 To CType(attrValueData.Item("deletedItems"), Array).Length - 1
                    deleteAttrValue(CType(CType(attrValueData.Item("deletedItems"), Array).GetValue(item), ASObject))
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' A negative return records a general error but does not stop the batch.
    ''' </summary>
    Private Sub updateAttr(ByVal Item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@MediaAttributeKey", u.OverrideBlank(Item.Item("MediaAttributeKey"), 0))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@AttributeName", u.DBValue(Item.Item("AttributeName")))
        d.AddParameter("@POKind", u.OverrideBlank(Item("POKind"), 0))
        d.ExecNonQuery("sptMediaAttributeUpdate")
        If (d.ReturnValue < 0) Then
            Me.appendError("A unknown error has occurred for Media Attributes")
        End If
        ' Example: a new attribute sent with key -3 is saved, the procedure returns 57, and
        ' newKeys("-3") becomes 57. The return is stored even if it is negative.
        If u.OverrideBlank(Item.Item("MediaAttributeKey"), 0) < 0 Then
            newKeys.item(u.OverrideBlank(Item.Item("MediaAttributeKey"), 0).ToString) = d.ReturnValue
        End If
    End Sub

    ''' <summary>
    ''' Example: a value row with MediaAttributeKey -3 is rewritten to 57 before its parameters are
    ''' built. A negative key with no newKeys entry is replaced by whatever lookup returns and then
    ''' sent as 0 if blank.
    ''' </summary>
    Private Sub updateAttrValues(ByVal Item As ASObject)
        d.RemoveParameters()
        If u.OverrideBlank(Item.Item("MediaAttributeKey"), 0) < 0 Then
            Item.Item("MediaAttributeKey") = newKeys.Item(u.OverrideBlank(Item.Item("MediaAttributeKey"), 0).ToString)
        End If
        d.AddParameter("@MediaAttributeValueKey", u.OverrideBlank(Item.Item("MediaAttributeValueKey"), 0))
        d.AddParameter("@MediaAttributeKey", u.OverrideBlank(Item.Item("MediaAttributeKey"), 0))
        d.AddParameter("@ValueName", u.DBValue(Item.Item("ValueName")))
        d.ExecNonQuery("sptMediaAttributeValueUpdate")
        If (d.ReturnValue < 0) Then
            Me.appendError("A unknown error has occurred for Media Attribute Values")
        End If
    End Sub

    ''' <summary>
    ''' A negative return is reported as attribute values still being in use.
    ''' </summary>
    Sub deleteAttribute(ByVal Item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@MediaAttributeKey", u.OverrideBlank(Item.Item("MediaAttributeKey"), 0))
        d.ExecNonQuery("sptMediaAttributeDelete")
        If (d.ReturnValue < 0) Then
            Me.appendError("Attribute values are in use and cannot be deleted.")
        End If
    End Sub

    ''' <summary>
    ''' A negative return records the same in-use message that attribute deletes use.
    ''' </summary>
    Sub deleteAttrValue(ByVal Item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@MediaAttributeValueKey", u.OverrideBlank(Item.Item("MediaAttributeValueKey"), 0))
        d.ExecNonQuery("sptMediaAttributeValueDelete")
        If (d.ReturnValue < 0) Then
            Me.appendError("Attribute values are in use and cannot be deleted.")
        End If
    End Sub

End Class
End Namespace
