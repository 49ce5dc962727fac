' Remembers the field values of the most recent row passed to SaveRow, keyed by field name, so
' report code can read a field's previous-row value through the default indexer.
Imports GrapeCity.ActiveReports.Data

Namespace Modules.Reports.SourceFiles
Public Class PrevReportFields
   Private moPrevFields As New Hashtable

   Public Sub SaveRow(ByRef fields As FieldCollection)
      Dim loField As Field
      For Each loField In fields
         ' Existing names are overwritten and new ones added, so a name absent from later rows
         ' keeps its older value.
         If moPrevFields.ContainsKey(loField.Name) Then
            moPrevFields(loField.Name) = loField.Value
         Else
            moPrevFields.Add(loField.Name, loField.Value)
         End If
      Next
   End Sub

   Default Public ReadOnly Property Item(key As String) As Object
      Get
         If moPrevFields.ContainsKey(key) Then
            Return moPrevFields(key)
         Else
            ' A name never saved reads as Nothing instead of raising an error.
            Return Nothing
         End If
      End Get
   End Property

End Class
End Namespace
