' Exports grid data sent by the client to a spreadsheet: an optional bold title row from label, a
' bold header row from each column's headerText, then one row per data record, read through each
' column's dataField.
Option Explicit On

Namespace Reports.Framework

    Public Class ExportData
        Inherits ExcelBuilderBase

        Protected Overrides Sub buildSheet()
            reportName = "Export"

            Dim label As String = u.OverrideBlank(parms("label"))
            Dim columns As Array = parms("columns")
            Dim data As Array = parms("data")

            Dim rowNumber As Integer
            ' rowNumber starts at 0, so with a label the headers land on row 1 and the data starts
            ' on row 2.
            If label.Length > 0 Then
                With xl.addCell(rowNumber, 0, label)
                    .FontBold = True
                    .FontSize = 12
                End With
                rowNumber += 1
            End If

            Dim c, d As com.TheSilentGroup.Fluorine.ASObject
            Dim columnNumber As Short
            Dim value As String
            ' Spreadsheet columns follow positions in the columns array, so a Nothing entry or a
            ' blank header leaves an empty column and later columns stay aligned with their data.
            For columnNumber = 0 To columns.Length - 1
                c = columns(columnNumber)
                If Not c Is Nothing Then
                    value = u.OverrideBlank(c("headerText"))
                    If value.Length > 0 Then
                        With xl.addCell(rowNumber, columnNumber, value)
                            .FontBold = True
                        End With
                    End If
                End If
            Next
            ' The header row is used up even when no column has header text.
            rowNumber += 1

            Dim f As String

            Dim row As Long
            For row = 0 To data.Length - 1
                For columnNumber = 0 To columns.Length - 1
                    c = columns(columnNumber)
                    If Not c Is Nothing Then
                        f = u.OverrideBlank(c("dataField"))
                        If f.Length > 0 Then
                            d = data(row)
                            If Not d Is Nothing Then
                                ' Checkbox fields print Yes only for the value "1"; anything else,
                                ' including blank, prints No.
                                If u.OverrideBlank(c("dataType")) = "checkbox" Then
                                    If u.OverrideBlank(d(f)) = "1" Then
                                        value = "Yes"
                                    Else
                                        value = "No"
                                    End If
                                Else
                                    value = u.OverrideBlank(d(f))
                                End If
                                If value.Length > 0 Then xl.addCell(rowNumber, columnNumber, value)
                            End If
                        End If
                    End If
                Next
                ' A Nothing record still moves to the next row and leaves a blank line.
                rowNumber += 1
            Next
        End Sub

    End Class

End Namespace
