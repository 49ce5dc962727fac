' Thin wrapper over a SpreadBuilder workbook with a single sheet, used to place values, formats,
' sizes and merges by row and column index. init must run first, since every other method reads
' the workbook or sheet it creates, and save writes the result to a file. The sum and average
' helpers return formula objects tied to a cell, whose complete method writes the final number.
Namespace Reports
Public Class ExcelBuilder
    Private wb As DataDynamics.SpreadBuilder.Workbook
    Private sheet As DataDynamics.SpreadBuilder.DDSheet
    ''' <summary>
    ''' Values of 0 or below leave font sizes alone; a positive value is applied to every cell
    ''' written through addCell.
    ''' </summary>
    Public globalFontSize As Integer = -1
    Public Sub init()
        wb = New DataDynamics.SpreadBuilder.Workbook()
        sheet = wb.Sheets.AddNew
    End Sub
    Public Sub setColumnWidth(column As Integer, pixels As Integer)
        ' Pixels are scaled by 15, the twips per pixel at 96 DPI, so 100 px becomes 1500;
        ' setRowHeight does the same for rows.
        sheet.Columns(column).Width = pixels * 15
    End Sub
    Public Sub setRowHeight(row As Integer, pixels As Integer)
        sheet.Rows(row).Height = pixels * 15
    End Sub
    Public Function addCell(row As Integer, column As Integer, value As Double,
                            Optional numberFormat As String = "", Optional showIfZero As Boolean = False) As DataDynamics.SpreadBuilder.Cells.DDCell
        Dim c As DataDynamics.SpreadBuilder.Cells.DDCell = getCell(row, column)
        ' Zero stays blank unless showIfZero is set, but the format and font are still applied, so
        ' a value written later shows formatted.
        If showIfZero Or value <> 0 Then c.SetValue(value)
        If numberFormat.Length > 0 Then c.NumberFormat = numberFormat
        If globalFontSize > 0 Then c.FontSize = globalFontSize
        Return c
    End Function
    Public Function addCell(row As Integer, column As Integer, value As String) As DataDynamics.SpreadBuilder.Cells.DDCell
        Dim c As DataDynamics.SpreadBuilder.Cells.DDCell = getCell(row, column)
        ' Unlike the numeric overload, this one writes any string, even an empty one.
        c.SetValue(value)
        If globalFontSize > 0 Then c.FontSize = globalFontSize
        Return c
    End Function
    Public Function getCell(row As Integer, column As Integer) As DataDynamics.SpreadBuilder.Cells.DDCell
        Return sheet.Cell(row, column)
    End Function
    Public Sub mergeCells(row As Integer, column As Integer, numberOfRowsToMerge As Int16, numberOfColumnsToMerge As Int16,
                          Optional center As Boolean = False)
        Dim c As DataDynamics.SpreadBuilder.Cells.DDCell = getCell(row, column)
        c.Merge(numberOfRowsToMerge, numberOfColumnsToMerge)
        If center Then c.Alignment = DataDynamics.SpreadBuilder.Style.HorzAlignments.Center
    End Sub
    Public Sub mergeCells(cell As DataDynamics.SpreadBuilder.Cells.DDCell, numberOfRowsToMerge As Int16, numberOfColumnsToMerge As Int16,
                          Optional center As Boolean = False)
        cell.Merge(numberOfRowsToMerge, numberOfColumnsToMerge)
        If center Then cell.Alignment = DataDynamics.SpreadBuilder.Style.HorzAlignments.Center
    End Sub
    Public Sub save(path As String)
        wb.Save(path)
    End Sub
    Public Function addSumCell(row As Integer, column As Integer, Optional numberFormat As String = "0.0",
                               Optional fontBold As Boolean = True) As ExcelSum
        ' The cell starts blank with the given format; the caller adds values to the returned
        ' object and then calls complete to write the total.
        Dim s As New ExcelSum(addCell(row, column, 0, numberFormat))
        s.cell.FontBold = fontBold
        Return s
    End Function
    Public Function addAvgCell(row As Integer, column As Integer, Optional numberFormat As String = "0.0",
                               Optional fontBold As Boolean = True) As ExcelAvg
        Dim a As New ExcelAvg(addCell(row, column, 0, numberFormat))
        a.cell.FontBold = fontBold
        Return a
    End Function
End Class
End Namespace
