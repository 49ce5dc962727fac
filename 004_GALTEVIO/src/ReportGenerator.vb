''' <summary>
''' Defines integer codes for export targets, starting at zero, and report modes, starting at one.
''' </summary>
Public Class ReportGenerator

    Public Enum ExportFormats As Integer
        ScreenOnly = 0
        OLAP = 1
        PDF = 2
        HTML = 3
        XLS = 4
    End Enum

    Public Enum Mode As Integer
        Listing = 1
        DynamicReport = 2
        CustomReport = 3
        StandardReport = 4
    End Enum

End Class
