' Declares part of an ActiveReports section report that derives from the project's report base
' class, holding a public starting-year field and the text box controls that the report's other
' partial code can use.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

''' <summary>
''' Summary description for rptPNMonthlyHours.
''' </summary>
Partial Public Class rptPNMonthlyHours
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Public, so code outside the report can set it before the report runs; as a Short it holds
    ''' values only up to 32767.
    ''' </summary>
    Public miStartingYear As Short

    ''' <summary>
    ''' Public, unlike the other text boxes, so outside code can reach this control directly;
    ''' WithEvents lets Handles clauses bind its events.
    ''' </summary>
    Public WithEvents txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox

End Class
