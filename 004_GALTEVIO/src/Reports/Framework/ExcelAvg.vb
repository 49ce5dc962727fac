Option Explicit On

Namespace Reports.Framework

    Public Class ExcelAvg
        Inherits ExcelFormula

        Private total As Double
        Private count As Integer

        Public Sub New(ByVal cell As GrapeCity.SpreadBuilder.Cells.DDCell)
            MyBase.New(cell)
        End Sub

        Public Sub addItem(ByVal val As Double)
            'add to the total and the divisor
            total += val
            count += 1
        End Sub

        Public Sub addItem(ByVal val As Double,
                           ByVal addToCount As Boolean)
            'add to the total
            total += val
            'add to the divisor only if indicated
            If addToCount Then count += 1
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
