' Builds a spreadsheet from the column definitions and data rows sent with the request. It writes
' an optional bold title row, then a bold header row from each column's headerText, then one row
' per data item with each column's dataField value placed under its header.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Reports
Namespace Reports
Public Class ExportData
    Inherits ExcelBuilderBase

    Protected Overrides Sub buildSheet()
        Dim cell As DataDynamics.SpreadBuilder.Cells.DDCell
        reportName = "Export"
        Dim label As String = u.OverrideBlank(parms("label"))
        Dim columns As Array = parms("columns")
        Dim data As Array = parms("data")
        ' Rows start at 0, so the title, if any, takes row 0 and the headers follow it.
        Dim rowNum As Int32
        Dim colNum As Int16
        Dim col As ASObject
        Dim value As String

        If label.Length > 0 Then
            cell = xl.addCell(rowNum, 0, label)
            cell.FontBold = True
            cell.FontSize = 12
            rowNum += 1
        End If

        ' Missing columns or blank headers leave a gap but keep column positions, so data stays
        ' under the matching header.
        For colNum = 0 To columns.Length - 1
            col = columns(colNum)
            If Not col Is Nothing Then
                value = u.OverrideBlank(col("headerText"))
                If value.Length > 0 Then
                    cell = xl.addCell(rowNum, colNum, value)
                    cell.FontBold = True
                End If
            End If
        Next
        rowNum += 1
        Dim dataRow As ASObject
        For dataNum As Long = 0 To data.Length - 1
            For colNum = 0 To columns.Length - 1
                col = columns(colNum)
                If Not col Is Nothing Then
                    Dim datafield As String = u.OverrideBlank(col("dataField"))
                    If datafield.Length > 0 Then
                        dataRow = data(dataNum)
                        If Not dataRow Is Nothing Then
                            ' Checkbox columns show "Yes" only for the value "1"; anything else,
                            ' including blank, shows "No".
                            If u.OverrideBlank(col("dataType")) = "checkbox" Then
                                If u.OverrideBlank(dataRow(datafield)) = "1" Then
                                    value = "Yes"
                                Else
                                    value = "No"
                                End If

                            Else
                                value = u.OverrideBlank(dataRow(datafield))
                            End If
                            ' Every value goes through the string overload, so numbers are stored
                            ' as text, and empty values leave the cell blank.
                            If value.Length > 0 Then xl.addCell(rowNum, colNum, value)
                        End If
                    End If
                End If

            Next
            ' The row counter advances even for a missing data item, which leaves an empty row.
            rowNum += 1
        Next

    End Sub
End Class
End Namespace
