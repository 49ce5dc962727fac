Namespace Reports.Framework.Platinum

    Partial Public Class ReportingManager

        ''' <summary>
        ''' Option values of the report filters: -1 (the client's "all") selects everything, 0 is a
        ''' blank key, -2 (ZERO_VALUES_MINUS_2) asks for the rows with no key, and a key list is
        ''' split on commas and shown joined by ", ".
        ''' </summary>
        Private Const ALL_VALUES As Long = -1
        Private Const NO_VALUES As Long = 0
        Private Const ZERO_VALUES As Long = 0
        Private Const ZERO_VALUES_MINUS_2 As Long = -2
        Private Const blankString As String = ""
        Private Const COMMA As String = ","
        Private Const COMMA_SPACE As String = ", "

    End Class

End Namespace
