' Declares the fields of one part of a partial report class: public settings and a data source
' that outside code can assign, and text boxes that the class's other parts fill, with one set of
' measures repeated under several prefixes.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptTimeAnalysisExtended
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public notToWrap As Boolean
    Public sDate1, sDate2, sDate3 As String

    Public currencyType As String
    Public currencyTypeShort As String

    ''' <summary>
    ''' WithEvents lets methods in other parts of the class handle this box's events through Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents txtActualHours2 As TextBox

    ''' <summary>
    ''' Public, so a caller can assign the OLE DB data source before the report runs.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Field2 As TextBox
    Private Field3 As TextBox
    Private Field4 As TextBox
    Private Field5 As TextBox
    Private Field6 As TextBox
    Private Field7 As TextBox
    Private Field13 As TextBox
    Private Field14 As TextBox
    Private Field15 As TextBox


    Public txtHeader1 As TextBox

    Public txtHeader2 As TextBox

    Private txtPercNonBillable As TextBox

    Public txtDetail As TextBox

    ''' <summary>
    ''' The sets declared below repeat these six measures under other prefixes, using TotalHours or
    ''' GrandTotalHours where this set uses ActualHours.
    ''' </summary>
    Private txtNonBillableHours, txtBillableHours, txtPercBillable, txtActualHours, txtCostAmount, txtGrossAmount As TextBox
    Private txtGF2PercNonBillable As TextBox
    Private txtGF2NonBillableHours, txtGF2BillableHours, txtGF2PercBillable, txtGF2TotalHours, txtGF2CostAmount, txtGF2GrossAmount As TextBox
    Private txtGF1PercNonBillable As TextBox
    Private txtGF1NonBillableHours, txtGF1BillableHours, txtGF1PercBillable, txtGF1TotalHours, txtGF1CostAmount, txtGF1GrossAmount As TextBox
    Private txtGrandTotalPercNonBillable As TextBox
    Private txtGrandTotalNonBillableHours, txtGrandTotalBillableHours, txtGrandTotalPercBillable, txtGrandTotalHours, txtGrandTotalCostAmount As TextBox
    Private txtGrandTotalGrossAmount As TextBox
End Class
End Namespace
