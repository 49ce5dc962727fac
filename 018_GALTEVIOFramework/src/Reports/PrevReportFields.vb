' Remembers the latest value of each report field by name so later rows can be compared with an
' earlier one. SaveRow adds or overwrites each field's value, and the default Item property reads
' it back.
Imports DataDynamics.ActiveReports


Namespace Reports

    Public Class PrevReportFields

        Private moPrevFields As New Hashtable

#Region " Save Row "
        Sub SaveRow(ByRef fields As DataDynamics.ActiveReports.FieldCollection)

            Dim field As DataDynamics.ActiveReports.Field

            For Each field In fields
                ' Names missing from the current row keep the value from the last row that had
                ' them.
                If moPrevFields.ContainsKey(field.Name) Then
                    moPrevFields(field.Name) = field.Value
                Else
                    moPrevFields.Add(field.Name, field.Value)
                End If
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Returns Nothing for any name no saved row has held, including before the first SaveRow
        ''' call.
        ''' </summary>
        Default ReadOnly Property Item(ByVal key As String) As Object
            Get
                If moPrevFields.ContainsKey(key) Then
                    Return moPrevFields(key)
                Else
                    Return Nothing
                End If
            End Get
        End Property

    End Class

End Namespace
