' Two accumulating formula cells: ExcelSum adds each value into the inherited total, while
' ExcelAvg keeps its own total and count and reports their mean, which is 0 before any item is
' added, so 3, 4 and 8 give 5.
Namespace Reports
Public Class ExcelSum
    Inherits ExcelFormula

    Public Sub New(cell As DataDynamics.SpreadBuilder.Cells.DDCell)
        MyBase.New(cell)
    End Sub

    Public Sub add(val As Double)
        _value += val
    End Sub

End Class

Public Class ExcelAvg
    Inherits ExcelFormula
    Private total As Double
    Private count As Integer

    Public Sub New(cell As DataDynamics.SpreadBuilder.Cells.DDCell)
        MyBase.New(cell)
    End Sub
    Public Sub addItem(val As Double)
        total += val
        count += 1
    End Sub

    Public Overrides ReadOnly Property value As Double
        Get
            If count = 0 Then
                Return 0
            Else
                Return total / count
            End If
        End Get
    End Property
End Class

End Namespace
