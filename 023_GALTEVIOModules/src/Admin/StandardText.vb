' Maintains standard text entries in tStandardText, identified by TextName, for a grid editor.
' getDataTable returns the company's entries, updateData saves one entry and writes the returned
' key into data, and deleteData removes one by key, treating a negative result as an error.
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class StandardText
  Inherits GridEntryBase


  Public Sub New()
    tableName = "tStandardText"
    primaryKeyField = "StandardTextKey"
    idField = "TextName"
    dataItemParm = "TextName"
  End Sub

  Public Overrides Function deleteData(ByVal key As Long) As Boolean

    d.RemoveParameters(False)
    d.AddParameter("@StandardTextKey", key, 0, 0)
    d.ExecNonQuery("sptStandardTextDelete")
    If d.ReturnValue < 0 Then
      appendError("Standard Text could not be deleted.", "delete", CStr(key), "")
      Return False
    Else
      Return True
    End If

  End Function

  Public Overrides Function getDataTable(Optional ByVal key As Int64 = 0, Optional ByVal id As String = "") As DataTable
    d.RemoveParameters(False)
    ' Only CompanyKey is sent, so the key and id arguments do not affect the result.
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    Return d.ExecuteDataTable("sptStandardTextGet")
  End Function

  Public Overrides Function getDataSet(ByVal key As Int64, ByRef tables As Array) As DataSet
  End Function

  Public Overrides Function updateData(ByVal dataItem As ASObject) As Int64
    Dim key As Int64

    Try
      d.RemoveParameters(False)
      d.AddParameter("@StandardTextKey", u.OverrideBlank(dataItem("StandardTextKey"), 0, ""), 0, 0)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@Type", u.DBValue(dataItem("Type")), 0, 0)
      d.AddParameter("@TextName", u.DBValue(dataItem("TextName")), 0, 0)
      d.AddParameter("@StandardText", u.DBValue(dataItem("StandardText")), 0, 0)
      d.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""), 0, 0)
      d.AddParameter("@BelowSignature", u.OverrideBlank(dataItem("BelowSignature"), 0, ""), 0, 0)
      d.ExecNonQuery("sptStandardTextUpdate")
      ' ReturnValue is stored as the key without a failure check. Only an exception makes the
      ' method add a row error and return -1.
      key = d.ReturnValue

      data(primaryKeyField) = key

    Catch ex As Exception
      appendError(ex.Message, "row", "", "")
      key = -1
    End Try

    Return key

  End Function

End Class
End Namespace
