Namespace Reports.Framework.Enumerations

    ''' <summary>The listing's export types, numbered as ReportRunManager.exportType: 4 is Excel.</summary>
    Public Enum ExportType
        xlsExport = 4
    End Enum

    ''' <summary>A grouping's pageBreak option: 1 starts a new page after each group, 0 none.</summary>
    Public Enum PageBreak
        Breok = 1
    End Enum

End Namespace
