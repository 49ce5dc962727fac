''' <summary>
''' Names the report classes (004) pass to FormatDate for its date-format argument.
''' </summary>
Partial Public Class Utilities

    ''' <summary>Date formats of FormatDate: 0 is the culture's short date, 1 its long date.</summary>
    Public Enum DateType
        DateOnly = 0
        DateTimeShort = 0
    End Enum

    ''' <summary>Date formats of FormatDate, as the report conditions name them.</summary>
    Public Enum DateFormatEnum
        DateOnly = 0
    End Enum

    ''' <summary>Date formats of FormatDate; SQLString is the form SQL Server reads in any culture.</summary>
    Public Enum FormatDateTypes
        [Date] = 0
        SQLString = 2
    End Enum

End Class
