' Remembers the latest value of each report field by name, so code running on a later row can read
' what an earlier row held.
Imports GrapeCity.ActiveReports.Data
Imports System.Collections

Namespace Reports.Framework

    Public Class PrevReportFields
        Dim moPrevFields As New Hashtable()

        Public Sub SaveRow(ByRef fields As FieldCollection)
            Dim fld As Field
            For Each fld In fields
                If moPrevFields.ContainsKey(fld.Name) Then
                    moPrevFields.Item(fld.Name) = fld.Value
                Else
                    moPrevFields.Add(fld.Name, fld.Value)
                End If

            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing for a name that SaveRow has never seen, instead of failing.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As Object
            Get
                If moPrevFields.ContainsKey(key) Then
                    Return moPrevFields(key)
                End If
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
