Namespace Purchasing
    ''' <summary>Where a project takes purchase markups from (GetMarkupFrom, Functions.MarkupMode): 4 the item rate sheet, which may give a unit rate.</summary>
    Public Enum MarkupMode As Short
        ItemToExpenseRate = 4
    End Enum
End Namespace
