' Fits the tActivityType table into the GridEntryBase grid-editing flow. The constructor names the
' table, key, display and data-item fields, and the overrides load, save and delete rows through
' stored procedures tied to the current companyKey.
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class ActivityType
    Inherits GridEntryBase
    Public Sub New()
        MyBase.New
        tableName = "tActivityType"
        primaryKeyField = "ActivityTypeKey"
        idField = "TypeName"
        dataItemParm = "TypeName"
    End Sub

    ''' <summary>
    ''' Deletes through sptActivityTypeDelete and treats a negative return value as a refusal,
    ''' recording an error against the key and returning False.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Long) As Boolean
        d.RemoveParameters()
        d.AddParameter("@ActivityTypeKey", key)
        d.ExecNonQuery("sptActivityTypeDelete")
        If d.ReturnValue < 0 Then
            appendError("This Activity Type could not be deleted.", "delete", key)
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' key and id are ignored; every activity type for the company is returned.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As System.Data.DataTable


        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Return d.ExecuteDataTable("sptActivityTypeGet")
    End Function


    Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As System.Data.DataSet

    End Function

    ''' <summary>
    ''' Saves one row through sptActivityTypeUpdate, passing 0 when ActivityTypeKey, Active or
    ''' AutoRollDate is blank. The procedure's return value is stored in data under ActivityTypeKey
    ''' and returned. Any exception is recorded against the row, and -1 is returned.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
        Try
            d.RemoveParameters()

            d.AddParameter("@ActivityTypeKey", u.OverrideBlank((dataItem.Item("ActivityTypeKey")), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@TypeName", u.DBValue(dataItem.Item("TypeName")))
            ' standard arguments from the data item.
            d.AddParameter("@Active", u.OverrideBlank((dataItem.Item("Active")), 0))
            d.AddParameter("@AutoRollDate", u.OverrideBlank((dataItem.Item("AutoRollDate")), 0))
            d.AddParameter("@TypeColor", u.DBValue(dataItem.Item("TypeColor")))

            d.ExecNonQuery("sptActivityTypeUpdate")
            Dim lReturn As Long = d.ReturnValue
            data.Item(primaryKeyField) = lReturn

            Return lReturn

        Catch e As Exception
            appendError(e.Message, "row")
            Return -1
        End Try
    End Function
End Class
End Namespace
