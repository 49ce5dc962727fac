Namespace Reports.Framework

    ''' <summary>
    ''' Date-range choices the client sends (IODateRange, BCDateRange), numbered as the report
    ''' scheduler numbers them: -1 is a custom range between two dates and 0 is no range, which
    ''' takes in all dates (so Blank and All are the same value).
    ''' </summary>
    Public Enum DateRangeValues
        Between = -1
        Blank = 0
        All = 0
        Today = 1
        ThisWeek = 2
        ThisWeekToDate = 3
        ThisMonth = 4
        ThisMonthToDate = 5
        ThisQuarter = 6
        ThisQuarterToDate = 7
        ThisYear = 8
        ThisYearToDate = 9
        Yesterday = 10
        LastWeek = 11
        LastWeekToDate = 12
        LastMonth = 13
        LastMonthToDate = 14
        LastQuarter = 15
        LastQuarterToDate = 16
        LastYear = 17
        LastYearToDate = 18
        NextWeek = 19
        Next4Weeks = 20
        NextMonth = 21
        NextQuarter = 22
        NextYear = 23
    End Enum

End Namespace

Namespace Reports.Framework.ReportServices

    ''' <summary>The dynamic reports' dateRangeValue option: 0 (NONE) is no range, as in DateRangeValues.</summary>
    Public Enum DateRangeType
        NONE = 0
    End Enum

End Namespace
