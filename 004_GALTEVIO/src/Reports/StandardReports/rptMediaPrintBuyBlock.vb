' Holds one report's page header, detail and footer sections and its public settings with default
' values, and builds the layout in the constructor through InitializeComponent.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Data
Imports GALTEVIO.Framework.Collections
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyBlock
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  ''' <summary>
  ''' Declared WithEvents so that handlers for these sections can attach with Handles clauses.
  ''' </summary>
  Dim WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
  Dim WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
  Dim WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter

#Region " Public Exposed Properties "
  ''' <summary>
  ''' Callers can set these options; the text defaults pass through localize when each instance is
  ''' created.
  ''' </summary>
  Public ReportType As String = localize("|35977|Scheduled|")
  Public CostBase As Byte = 1
  Public ShowInvoices As Boolean = True
  Public GroupByMarket As Boolean = False
  Public BlockSpan As Byte = 1
  Public MediaPrint1 As String = localize("|35978|Order Close|")
  Public MediaPrint2 As String = localize("|35979|Material Close|")
#End Region

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' The disposing branch adds nothing, so all cleanup is left to the base Dispose.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
    End If
    MyBase.Dispose(disposing)
  End Sub

End Class
End Namespace
