Option Explicit On

Namespace Reports.Framework

    Public Class ExcelFormula

        Protected _cell As GrapeCity.SpreadBuilder.Cells.DDCell
        Protected _value As Double = 0

        Public Sub New(ByVal cell As GrapeCity.SpreadBuilder.Cells.DDCell)
            'special object to hold a cell that updates in real time
            _cell = cell
        End Sub

        Public ReadOnly Property cell As GrapeCity.SpreadBuilder.Cells.DDCell
            'return the cell so that attributes that apply to it can be changed
            'example: cell.FontItalic = True
            Get
                Return _cell
            End Get
        End Property

        Public Overridable ReadOnly Property value As Double
            Get
                Return _value
            End Get
        End Property

        Public Sub complete()
            'call this when the real-time update is completed (at the end of report processing)
            cell.SetValue(value)
        End Sub

    End Class

End Namespace
