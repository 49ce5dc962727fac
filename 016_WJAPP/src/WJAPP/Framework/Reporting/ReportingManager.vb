Imports System.Collections.Generic
Imports System.Math
Imports System.Runtime.Remoting
Imports System.Text
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Reports

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Dim conv As New GALTEVIO.Framework.Converters.WJsonSerializer
    Public views As ASObject 'Flex Views
    Private searches As ASObject 'Flex Searches
    Dim timeFields As String = "" 'Listing of Fields that are timeFields (Time Fields have unique conditioning)

    Public restrictWhereClause As String ' Passed in from GetTransactions for Report Manager to limit what the user is allowed to see in GetSimpleTransViewResults
    Public userFields() As String ' Passed in from GetTransactions for Add/EditSimpleView for Report Manager to restrict available fields
    Public userGroupBy() As String ' Passed in from GetTransactions for Add/EditSimpleView for Report Manager to restrict which fields can be grouped by
    Public dbFields As New Hashtable ' Passed into GetSimpleTransViewResults by GetTransactions so UI can modify what shows up for various fields
    Public dynamicConditions As String ' Conditions passed in by GetTransactions called by Schedulers

    Public culture As Long ' Passed in to GetTransactions or GetSimpleTransViewResults so UI can format dates/numbers per user's culture preference
    Public glCompanyLogo As String = ""

    Private exportType As Integer


    ''' <summary>
    ''' 100 is only the initial capacity; the list grows past it.
    ''' </summary>
    Private sorts As New SortedList(100)

    Private rptDef As ASObject
    Private rptOptions As ASObject ' Passed out from GetSimpleTransViewResults
    Private rptFields As Object ' Passed out from GetSimpleTransViewResults
    Private rptGroups As Object ' Passed out from GetSimpleTransViewResults
    Private rptConditions As Object ' Passed out from GetSimpleTransViewResults
    Private rptView As ASObject
    Private rptViewName As String
    Private rptHideFields() As String
    'Data Table that holds transaction data
    Private dt As DataTable 'Used in GetTransactionsReportData

    'Standard Reports
    Private reportID As String
    Private reportKey As Long
    Private reportCount As Long ' Passed to GetSimpleTransViewReportData so UI can do something after running report
    Private CF_Entities As New Hashtable 'Was used to attach Custom Fields to the Query (if needed) in GetTransVarianceReportData (now only GetCustomReportData)
    Private rptCalcTrans As New Hashtable 'Was used the same as above as well
    Private rptAllFields As System.Xml.XmlNode

    Private sql, sqlSelect, sqlFrom, sqlWhere, sqlGroupBy, sqlOrderByGroups, sqlOrderBy As StringBuilder
    Private rptOH As ObjectHandle
    Private rptExec As GALTEVIO.Reports.Framework.DynamicReportBase
    Private s As AppSession

    Private condDisplay As New StringBuilder

    'because we use rpt widely to avoid the has sasm complications
    Protected rpt As Object

    Private timeZoneIndex As Long

    Private schemaObj As New Hashtable
    Private schemaArr As New ArrayList
    Private customFieldArr As New ArrayList

    Private isDynamicReport As Boolean
    Private searchText As String
    Private searchFields As String
    Dim val As Object

    Private useCF1 As Boolean = False
    Private cfFields1 As New Hashtable
    Private cfPrefix1 As String
    Private cfRootTable1 As String
    Private cfRootKeyField1 As String
    Private cfKeyField1 As String
    Private cfEntity1 As String
    Private cfLabel1 As String

    Private useCF2 As Boolean = False
    Private cfFields2 As New Hashtable
    Private cfPrefix2 As String
    Private cfRootTable2 As String
    Private cfRootKeyField2 As String
    Private cfKeyField2 As String
    Private cfEntity2 As String
    Private cfLabel2 As String

    Private useCF3 As Boolean = False
    Private cfFields3 As New Hashtable
    Private cfPrefix3 As String
    Private cfRootTable3 As String
    Private cfRootKeyField3 As String
    Private cfKeyField3 As String
    Private cfEntity3 As String
    Private cfLabel3 As String

    Private hideFields As String

    Private useTimelineFields As Boolean = False
    Private arrTLSegment As New ArrayList

    Private customDMAUnited As Boolean = False

    'Standard Report Type Constants
    Const kListings As String = "Listings"
    Const kDynamicReports As String = "DynamicReports"
    Const kCustomReports As String = "CustomReports"
    Const kStandardReports As String = "StandardReports"

    Private reportFont As String = "Arial"
    Private reportTitleFontSize As Short = 12
    Private reportConditionsFontSize As Short = 10
    Private reportTopLabelsFontSize As Short = 8
    Private reportGroupFontSize As Short = 8
    Private reportDetailFontSize As Short = 8
    Private reportSubTotalFontSize As Short = 8
    Private reportGrandTotalFontSize As Short = 8
    Private reportPageFooterFontSize As Short = 8


    Const MONTH_TO_DATE_CONDITION = " BETWEEN  (CONVERT (CHAR(4), DATEPART(yy, @@@GETDATE@@@)) + '-' + CONVERT (CHAR(2), DATEPART(mm, @@@GETDATE@@@)) + '-01') AND @@@GETDATE@@@"
    ''' <summary>
    ''' Year-to-date starts at January 1 of the year taken from the same token.
    ''' </summary>
    Const YEAR_TO_DATE_CONDITION = " BETWEEN  (CONVERT (CHAR(4), DATEPART(yy, @@@GETDATE@@@)) + '-01-01') AND @@@GETDATE@@@"
    ''' <summary>
    ''' These are instance fields, so "today" is taken from the server clock when the manager is
    ''' constructed and written with the current culture's short date pattern.
    ''' </summary>
    Dim TODAY_CONDITION As String = " = '" & Now.ToShortDateString & "'"
    Dim ON_OR_AFTER_TODAY_CONDITION As String = " >= '" & Now.ToShortDateString & "'"
    ''' <summary>
    ''' Comparing with less than tomorrow's date keeps rows whose time falls later today.
    ''' </summary>
    Dim ON_OR_BEFORE_TODAY_CONDITION As String = " < '" & Now.AddDays(1).ToShortDateString & "'"
    Dim YESTERDAY_CONDITION As String = " = '" & Now.AddDays(-1).ToShortDateString & "'"

    ''' <summary>
    ''' Each custom field slot pairs one temporary table with its own index name; keep the numbers
    ''' matched.
    ''' </summary>
    Const CF_TABLE1 As String = "#cf1"
    Const CF_TABLE1IDX As String = "tempcfidx1"
    Const CF_TABLE2 As String = "#cf2"
    Const CF_TABLE2IDX As String = "tempcfidx2"
    Const CF_TABLE3 As String = "#cf3"
    Const CF_TABLE3IDX As String = "tempcfidx3"

    Dim NUMERIC_INTEGER As String = "0"
    ''' <summary>
    ''' The section after the semicolon formats negatives, so -1234.5 shows as (1,234.50).
    ''' </summary>
    Dim NUMERIC_RATE_2 As String = "#,##0.00;(#,##0.00)"
    Dim NUMERIC_RATE_3 As String = "#,##0.000;(#,##0.000)"
    Dim NUMERIC_RATE_4 As String = "#,##0.0000;(#,##0.0000)"
    Dim DATE_OUTPUT_FORMAT As String = "d"
    Dim TIME_OUTPUT_FORMAT As String = "h:mm tt"
    Dim DATETIME_OUTPUT_FORMAT As String = " M/d/yyyy h:mm tt"
    Dim IsAPI As Boolean = False
    Dim ApiObject As Object
    Public Sub New()
        ' The XML files are read again whenever the application slot is empty or the
        ' ForceViewReload setting holds any non-blank value, so while that setting is set every
        ' new instance rereads both files.
        If IsNothing(HttpContext.Current.Application("defaultSearches")) Or OverrideBlank(GetAppSetting("ForceViewReload")).Length > 0 Then
            Dim XMLPath As String = EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\")
            ' Only the existence of platinum\Searches.xml is checked; once it exists, Views.xml is
            ' also read from the platinum folder.
            If FileExists(EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\") & "platinum\Searches.xml") Then XMLPath &= "platinum\" 'If using Platinum Templates we need to load searches and views from the platinum folder
            searches = XMLToASObject(XMLPath & "Searches.xml", True) 'Simple Searches List
            views = XMLToASObject(XMLPath & "Views.xml", True) 'Simple View Deffinitions List
            HttpContext.Current.Application.UnLock() 'Unlock to be safe so we can set again
            ' These application-wide entries are what every later instance reads in the Else
            ' branch, so all users share the same searches and views.
            HttpContext.Current.Application("defaultSearches") = searches 'Searches List (For what user sees in the main screen that they can tweek and lists they can create)
            HttpContext.Current.Application("views") = views 'Application Wide views
            HttpContext.Current.Application.Lock()
        Else
            ' Same application-state objects as loaded above, shared with every other request
            ' rather than per user.
            searches = HttpContext.Current.Application("defaultSearches") 'Get Searches from the Global Application Varaible
            views = HttpContext.Current.Application("views") 'Get views from the Global Application Varaible
        End If
    End Sub
End Class
End Namespace
