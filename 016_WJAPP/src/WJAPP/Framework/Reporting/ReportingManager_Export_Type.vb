Namespace WJAPP.Framework.Reporting
    ''' <summary>
    ''' The listing's export type as ReportingManager compares it (the exportType field): the ReportRunManager values.
    ''' </summary>
    Public Enum ReportingManager_Export_Type
        Excel = GALTEVIO.Framework.Reports.ReportRunManager.exportType.EXCEL
    End Enum
End Namespace
