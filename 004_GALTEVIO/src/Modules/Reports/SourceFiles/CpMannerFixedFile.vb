' Defines numbered export format codes and an interface through which fixed-width reports return
' their fields.
Imports System.Data.OleDb
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework

Namespace Modules.Reports.SourceFiles
Public Enum SFReportsExport
   ''' <summary>
   ''' Codes start at 1, so an unset value of 0 matches no format.
   ''' </summary>
   HTML = 1
   PDF = 2
   RTF = 3
   EXCEL = 4
End Enum
End Namespace

Namespace Reports.Framework
Public Interface IFixedWidthReport
    Function getReportFields() As Array
End Interface
End Namespace
