' Calendar types, each with a name, color and display order, are handled the same way as calendar
' resources. The constructor sets the key and name fields for GridEntryBase, and the overrides
' call the sptCalendarType procedures for delete, list and save with a fresh parameter set each
' time.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient

Namespace Admin
    Public Class CalendarType
        Inherits GridEntryBase

        Public Sub New()
            tableName = "tCalendarResource"
            primaryKeyField = "CalendarTypeKey"
            idField = "TypeName"
            dataItemParm = "TypeName"
        End Sub

        ''' <summary>
        ''' Failure is any negative return value, which records a delete error with the key.
        ''' </summary>
        Public Overrides Function deleteData(ByVal key As Long) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@CalendarTypeKey", key, 0, 0)
            d.ExecNonQuery("sptCalendarTypeDelete")
            If d.ReturnValue < 0 Then
                appendError("This Calendar Type could not be deleted.", "delete", key, "")
                deleteData = False
            Else
                deleteData = True
            End If
        End Function

        Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
            d.RemoveParameters(False)
            ' The key and id arguments are not sent; the list is narrowed only by company.
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            getDataTable = d.ExecuteDataTable("sptCalendarTypeGet")
        End Function

        Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As Array) As DataSet
        End Function

        Public Overrides Function updateData(ByVal dataItem As Com.TheSilentGroup.Fluorine.ASObject) As Long
            Try
                d.RemoveParameters(False)

                ' CalendarTypeKey and DisplayOrder go through OverrideBlank with 0 as the
                ' fallback, the name and color through DBValue.
                d.AddParameter("@CalendarTypeKey", u.OverrideBlank(dataItem.Item("CalendarTypeKey"), 0, ""), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@TypeName", u.DBValue(dataItem.Item("TypeName")), 0, 0)
                d.AddParameter("@TypeColor", u.DBValue(dataItem.Item("TypeColor")), 0, 0)
                d.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem.Item("DisplayOrder"), 0, ""), 0, 0)

                d.ExecNonQuery("sptCalendarTypeUpdate")

                Dim key As Long
                key = d.ReturnValue
                ' The return value is stored under CalendarTypeKey and returned as is; an
                ' exception is recorded and gives -1.
                data(primaryKeyField) = key

                updateData = key
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
                updateData = -1
            End Try
        End Function

    End Class
End Namespace
