' Wraps a SpreadBuilder workbook with a single worksheet, so report code can place values by row
' and column index and save the result as an OOXML file. init must run first, because it creates
' the workbook and sheet that every other member uses. After that, cells are written with addCell,
' sized with the pixel-based setters, merged and saved. addSumCell and addAvgCell wrap a blank,
' formatted cell in ExcelSum or ExcelAvg objects.
Option Explicit On
Namespace Reports.Framework

    Public Class ExcelBuilder

        Private wb As GrapeCity.SpreadBuilder.Workbook
        Private sheet As GrapeCity.SpreadBuilder.DDSheet

        ''' <summary>
        ''' When positive, this size is applied to every cell written by either addCell overload;
        ''' the default of -1 leaves the workbook default.
        ''' </summary>
        Public globalFontSize As Integer = -1

        Public Sub init()
            wb = New GrapeCity.SpreadBuilder.Workbook
            wb.FileFormat = GrapeCity.SpreadBuilder.FileFormat.OOXML
            sheet = wb.Sheets.AddNew
        End Sub

        Public Sub setColumnWidth(ByVal column As Integer, ByVal pixels As Integer)
            ' Sizes are in twips, 15 per pixel at 96 dpi, so 100 pixels becomes 1500.
            sheet.Columns(column).Width = pixels * 15
        End Sub

        Public Sub setRowHeight(ByVal row As Integer, ByVal pixels As Integer)
            sheet.Rows(row).Height = pixels * 15
        End Sub

        Public Function addCell(ByVal row As Integer,
                                ByVal column As Integer,
                                ByVal value As Double,
                                Optional ByVal numberFormat As String = "",
                                Optional ByVal showIfZero As Boolean = False,
                                Optional ByVal fontBold As Boolean = False) As GrapeCity.SpreadBuilder.Cells.DDCell
            Dim cell As GrapeCity.SpreadBuilder.Cells.DDCell = getCell(row, column)

            ' A zero value leaves the cell empty unless showIfZero is set, but the number format
            ' and font are applied either way. FontBold is always assigned, so passing False
            ' clears bold on a cell that was already bold.
            If showIfZero Or value <> 0 Then cell.SetValue(value)
            If numberFormat.Length > 0 Then cell.NumberFormat = numberFormat
            If globalFontSize > 0 Then cell.FontSize = globalFontSize
            cell.FontBold = fontBold

            Return cell
        End Function

        Public Function addCell(ByVal row As Integer,
                                ByVal column As Integer,
                                ByVal value As String,
                                Optional ByVal fontBold As Boolean = False) As GrapeCity.SpreadBuilder.Cells.DDCell
            Dim cell As GrapeCity.SpreadBuilder.Cells.DDCell = getCell(row, column)

            ' Text is written even when it is empty, unlike the zero rule in the numeric overload.
            cell.SetValue(value)
            If globalFontSize > 0 Then cell.FontSize = globalFontSize
            cell.FontBold = fontBold

            Return cell
        End Function

        Public Function getCell(ByVal row As Integer, ByVal column As Integer) As GrapeCity.SpreadBuilder.Cells.DDCell
            Return sheet.Cell(row, column)
        End Function

        Public Sub mergeCells(ByVal row As Integer,
                              ByVal column As Integer,
                              ByVal numberOfRowsToMerge As Short,
                              ByVal numberOfColumnsToMerge As Short,
                              Optional ByVal center As Boolean = False)
            Dim cell As GrapeCity.SpreadBuilder.Cells.DDCell = getCell(row, column)
            ' The anchor cell spans the given counts of rows and columns. Centring sets only the
            ' anchor's horizontal alignment.
            cell.Merge(numberOfRowsToMerge, numberOfColumnsToMerge)
            If center Then
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
            End If
        End Sub

        Public Sub mergeCells(ByVal cell As GrapeCity.SpreadBuilder.Cells.DDCell,
                              ByVal numberOfRowsToMerge As Short,
                              ByVal numberOfColumnsToMerge As Short,
                              Optional ByVal center As Boolean = False)
            cell.Merge(numberOfRowsToMerge, numberOfColumnsToMerge)
            If center Then
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
            End If
        End Sub

        Public Sub save(ByVal path As String)
            wb.Save(path)
        End Sub

        Public Function addSumCell(ByVal row As Integer,
                                   ByVal column As Integer,
                                   Optional ByVal numberFormat As String = "0.0",
                                   Optional ByVal fontBold As Boolean = True) As ExcelSum
            'create a cell that sums its values.  The agent provides update values with the "add" method
            'see ExcelSum
            Dim s As New ExcelSum(addCell(row, column, 0D, numberFormat, False))
            s.cell.FontBold = fontBold
            Return s
        End Function

        Public Function addAvgCell(ByVal row As Integer,
                                   ByVal column As Integer,
                                   Optional ByVal numberFormat As String = "0.0",
                                   Optional ByVal fontBold As Boolean = True) As ExcelAvg
            'create a cell that averages values.  The agent provides update values with the "addItem" method.
            'optionally, a boolean can be passed with the value, indicating that it shouldn't be counted in the divisor
            'see ExcelAvg
            Dim a As New ExcelAvg(addCell(row, column, 0D, numberFormat, False))
            a.cell.FontBold = fontBold
            Return a
        End Function

    End Class

End Namespace
