' Builds the report table for a custom-layout profit and loss report and fills its rows from
' key/value entries. It has fixed text and flag columns and one numbered Amount column per
' supplied header. Keys named "amountN" are routed to the matching "AmountN" column.
Namespace Reports.StandardReports

    Public Class FinancialCorporatePLCustomLayout
        Inherits FinancialCorporatePL

        Protected Overrides Sub addTableColumns()
            Dim columns As Array = parms("columnHeaders")
            rpt.columns = columns

            Dim dc As DataColumnCollection = dv.Table.Columns
            dc.Add("Tab", System.Type.GetType("System.String"))
            dc.Add("Section", System.Type.GetType("System.String"))
            dc.Add("Level", System.Type.GetType("System.Int32"))
            dc.Add("Label", System.Type.GetType("System.String"))
            ' Amount columns are numbered from 1, so three headers give Amount1, Amount2 and
            ' Amount3.
            For i As Integer = 0 To columns.Length - 1
                dc.Add("Amount" + (i + 1).ToString, System.Type.GetType("System.Double"))
            Next
            dc.Add("Bold", System.Type.GetType("System.Int32"))
            dc.Add("Border", System.Type.GetType("System.Int32"))
            dc = Nothing
        End Sub

        Protected Overrides Sub SetRowValue(ByRef row As DataRowView, ByVal item As DictionaryEntry)
            ' Entries with a blank value are skipped, which leaves that column at its default
            ' value.
            If u.OverrideBlank(item.Value).Length = 0 Then
                Return
            End If
            Select Case item.Key
                Case "label"
                    row("Label") = u.OverrideBlank(item.Value)
                Case "bold"
                    row("Bold") = u.OverrideBlank(item.Value, 0, "")
                Case "border"
                    row("Border") = u.OverrideBlank(item.Value, 0, "")
                Case Else
                    If u.OverrideBlank(item.Key).StartsWith("amount") Then
                        ' Substring(6) strips the six-character "amount" prefix, so key "amount2"
                        ' writes column "Amount2". The prefix test is case-sensitive, so "Amount2"
                        ' falls through and is ignored.
                        Dim amtcount As Integer = u.OverrideBlank(u.OverrideBlank(item.Key).Substring(6), 0, "")
                        row("Amount" + amtcount.ToString) = u.OverrideBlank(item.Value, 0.0, "", 2)
                    End If
            End Select
        End Sub

    End Class

End Namespace
