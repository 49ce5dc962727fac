' Declares the layout controls of a section report class that inherits ActiveReportBase: a set of
' private ActiveReports TextBox fields and two Line fields. Only declarations appear here, so each
' field starts as Nothing and any code that uses one must assign it first. Being instance fields,
' each report object owns its own set of controls.
Imports GALTEVIO.Reports.Framework, GrapeCity.ActiveReports, GrapeCity.ActiveReports.SectionReportModel, System.ComponentModel

Namespace Reports.StandardReports
    Partial Public Class rptVELTELORChargeabilitySummary
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' Numbered names such as Field2 or TextBox71 say nothing about what a box shows; the
        ''' declared type is the only fact given.
        ''' </summary>
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox71 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' These text boxes carry descriptive names, but in type they are the same as the numbered
        ''' ones.
        ''' </summary>
        Private txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtBillablePercentOfHoursWorked As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private D_TargetBillablePercent As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private D_BillablePercentOfHoursWorked As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Line controls draw a rule in a section rather than show text.
        ''' </summary>
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private TextBox76 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private C_TargetBillablePercent As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' A second rule, of the same type as Line1.
        ''' </summary>
        Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private TextBox77 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    End Class
End Namespace
