' Pairs a spreadsheet cell with a running number; complete writes value into that cell, and
' subclasses may override value to compute it.
Namespace Reports
Public Class ExcelFormula
    Protected _cell As DataDynamics.SpreadBuilder.Cells.DDCell
    Protected _value As Double = 0

    Public Sub New(cell As DataDynamics.SpreadBuilder.Cells.DDCell)
        _cell = cell
    End Sub
    Public ReadOnly Property cell As DataDynamics.SpreadBuilder.Cells.DDCell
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
        cell.SetValue(value)
    End Sub
End Class

End Namespace
