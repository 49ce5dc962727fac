Option Explicit On

Namespace Reports.Framework

    Public Class ExcelSum
        Inherits ExcelFormula

        Public Sub New(ByVal cell As GrapeCity.SpreadBuilder.Cells.DDCell)
            MyBase.New(cell)
        End Sub

        Public Sub add(ByVal val As Double)
            'add the passed value to the total
            _value += val
        End Sub

    End Class

End Namespace
