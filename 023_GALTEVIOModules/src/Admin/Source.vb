' Maintains source records in tSource for a grid editor. getDataTable reads by SourceKey,
' updateData saves one row for the current company and writes the returned key into data, and
' deleteData removes one by key, treating a negative result as an error.
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class Source
  Inherits GridEntryBase


  Public Sub New()
    tableName = "tSource"
    primaryKeyField = "SourceKey"
    idField = "SourceName"
    dataItemParm = "SourceName"
  End Sub

  Public Overrides Function deleteData(ByVal key As Long) As Boolean

    d.RemoveParameters(False)
    d.AddParameter("@SourceKey", key, 0, 0)
    d.ExecNonQuery("sptSourceDelete")
    If d.ReturnValue < 0 Then
      appendError("This Source could not be deleted.", "delete", CStr(key), "")
      Return False
    Else
      Return True
    End If
  End Function

  Public Overrides Function getDataTable(Optional ByVal key As Int64 = 0, Optional ByVal id As String = "") As DataTable
    d.RemoveParameters(False)
    ' Only the key is sent; the id argument is not used.
    d.AddParameter("@SourceKey", key, 0, 0)
    Return d.ExecuteDataTable("sptSourceGet")
  End Function

  Public Overrides Function getDataSet(ByVal key As Int64, ByRef tables As Array) As DataSet
  End Function

  Public Overrides Function updateData(ByVal dataItem As ASObject) As Int64
    Dim key As Int64

    Try
      d.RemoveParameters(False)
      d.AddParameter("@SourceKey", u.OverrideBlank(dataItem("SourceKey"), 0, ""), 0, 0)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@SourceName", u.DBValue(dataItem("SourceName")), 0, 0)
      d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""), 0, 0)
      d.ExecNonQuery("sptSourceUpdate")
      key = d.ReturnValue

      ' No ReturnValue is checked for failure here. Whatever the procedure returns is stored and
      ' handed back, and only an exception makes the method return -1.
      data(primaryKeyField) = key

    Catch ex As Exception
      appendError(ex.Message, "row", "", "")
      key = -1
    End Try

    Return key

  End Function


End Class
End Namespace
