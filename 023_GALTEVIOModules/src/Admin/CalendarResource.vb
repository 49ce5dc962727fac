' Calendar resources are kept as named per-company records: the constructor points GridEntryBase
' at the resource table and key, and the overrides run the sptCalendarResource procedures for
' delete, list and save, each starting from a cleared parameter set.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace Admin
    Public Class CalendarResource
        Inherits GridEntryBase

        Public Sub New()
            tableName = "tCalendarResource"
            primaryKeyField = "CalendarResourceKey"
            idField = "ResourceName"
            dataItemParm = "ResourceName"
        End Sub

        ''' <summary>
        ''' A negative return value is treated as failure and logged against the key; anything else
        ''' is success.
        ''' </summary>
        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@CalendarResourceKey", key, 0, 0)
            d.ExecNonQuery("sptCalendarResourceDelete")
            If d.ReturnValue < 0 Then
                appendError("This Calendar Resource could not be deleted.", "delete", key, "")
                deleteData = False
            Else
                deleteData = True
            End If
        End Function

        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
            d.RemoveParameters(False)
            ' Only the company key is sent, so the key and id arguments do not change the result.
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            getDataTable = d.ExecuteDataTable("sptCalendarResourceGet")
        End Function

        Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet
        End Function

        Public Overrides Function updateData(ByVal dataItem As Com.TheSilentGroup.Fluorine.ASObject) As Long
            Try
                d.RemoveParameters(False)

                d.AddParameter("@CalendarResourceKey", u.OverrideBlank(dataItem.Item("CalendarResourceKey"), 0, ""), 0, 0)
                d.AddParameter("@ResourceName", u.DBValue(dataItem.Item("ResourceName")), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)

                d.ExecNonQuery("sptCalendarResourceUpdate")

                Dim key As Long
                key = d.ReturnValue
                ' Unlike BillingItem, no return value is singled out: whatever comes back is
                ' stored under CalendarResourceKey and returned, and an exception yields -1 with
                ' its message recorded.
                data(primaryKeyField) = key

                updateData = key
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
                updateData = -1
            End Try
        End Function

    End Class
End Namespace
