' Declares the option flags, dates, data views and layout controls of a section report that
' inherits ActiveReportBase. The class is Partial, so the compiler merges these fields with any
' other Partial declaration of the same class. Option Explicit On makes every variable in this
' file need a declaration.
Option Explicit On

Imports GrapeCity.ActiveReports.Export.Word.Section
Imports System.Math
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Data
Imports GALTEVIO.Extensions

Namespace Reports.StandardReports


    Partial Public Class rptBillingWorksheet
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        Public sGroupHeaderBy As String
        Public sGroupHeaderBy2 As String
        Public sGroupBy As String
        Public bUnbilledOnly As Boolean
        ''' <summary>
        ''' StartDate and ThroughDate share one Date declaration and get no initial value, so each
        ''' holds the Date default, midnight on 1 January of year 1, until assigned.
        ''' </summary>
        Public StartDate, ThroughDate As Date
        Public ShowOrders As Boolean
        Public iOnHoldStatus As Integer
        Public bHideProjectNoTrans As Boolean
        Public bHideLabor As Boolean
        Public bHideExpenses As Boolean
        Public bShowTopBudgetSummary As Boolean
        Public iViewCostRate As Integer
        Public notToWrap As Boolean
        Public bIncludeSalesTaxOnInvoices As Boolean
        Public bMultiCurrency As Boolean

        Public customizationSelnorex As Boolean
        Public customizationSideways As Boolean
        Public customizationSpark44 As Boolean

        Public useBillingTitles As Boolean
        ''' <summary>
        ''' dvTrans and dvTransAll are Public DataView fields with no initializer, so each is
        ''' Nothing until some code assigns a view.
        ''' </summary>
        Public dvTrans As System.Data.DataView
        Public dvTransAll As System.Data.DataView
        ''' <summary>
        ''' Unlike dvTrans and dvTransAll, these views are Private, so only code inside this class
        ''' can read or set them.
        ''' </summary>
        Private rptView, rptViewAll As DataView

        Private oRpt As rptProjectCostDetail

        Private mlProjectKey As Long

        ''' <summary>
        ''' WithEvents lets Handles clauses in this class receive events from Line1 and Line2, and
        ''' assigning a new object moves those handlers to it.
        ''' </summary>
        Friend WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Friend WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line

#Region "ActiveReports Designer generated code"
#End Region

        ''' <summary>
        ''' Public members here can be set from outside the class, Protected ones only from this
        ''' class or derived reports, and Private ones only from this class.
        ''' </summary>
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
        Public txtGroupHeader As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Public txtGroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected txtProjectStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected txtCustomerName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Protected txtAccountManagerName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtNetCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private l4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox

        Private Label As GrapeCity.ActiveReports.SectionReportModel.Label

    End Class

End Namespace
