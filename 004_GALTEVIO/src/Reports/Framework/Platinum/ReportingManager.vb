' Holds report-building state and loads the search, view and report definitions from XML files.
' The constructor reads Searches.xml and Views.xml into ASObject trees and caches them in ASP.NET
' application state, so later instances reuse the cached pair unless the ForceViewReload setting
' is non-blank. The reports property loads Reports.xml on first read. All three files come from
' the application root, or from its platinum subfolder when platinum\Searches.xml exists there.
' The remaining fields hold per-report settings, SQL fragments and output formats.
Imports System.Text
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Web
Imports System.Collections

Imports System.Runtime.Remoting
Imports System.Web
Imports System.Web.UI
Imports System.Math
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework.Platinum.DataCleanseCalculation

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Platinum
Imports GALTEVIO.Framework.Converters
Imports System.Xml
Imports System.Collections.Generic

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager : Inherits GALTEVIO.Framework.RemoteObjectHandler

    Private conv As New WJsonSerializer

    Public views As ASObject

    Private searches As ASObject

    Private _reports As ASObject

    Public Property reports As ASObject
        Get
            ' Loads Reports.xml lazily, once per instance. The folder test checks for
            ' platinum\Searches.xml rather than Reports.xml, so if the site root has
            ' platinum\Searches.xml, the file read is platinum\Reports.xml.
            If _reports Is Nothing Then
                Dim mainPath As String = EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\")
                If FileExists(EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\") + "platinum\Searches.xml") Then mainPath += "platinum\"
                _reports = XMLToASObject(mainPath + "Reports.xml", True)
            End If
            Return _reports
        End Get
        Set(ByVal value As ASObject)
            ' Assigning Nothing makes the next Get reload Reports.xml from disk.
            _reports = value
        End Set
    End Property

    ''' <summary>
    ''' These are the string values that identify a graph type; "Key" stands for key metrics.
    ''' </summary>
    Public Const GRAPH_TYPE_BAR As String = "Bar"
    Public Const GRAPH_TYPE_LINE As String = "Line"
    Public Const GRAPH_TYPE_PIE As String = "Pie"
    Public Const GRAPH_TYPE_KEY_METRICS As String = "Key"

    Private timeFields As String = ""
    Private dateFields As String = ""
    Private decryptFields As String = ""
    Private colorField As String = ""
    Private maskFields As String = ""

    Public restrictWhereClause As String
    Public userFields() As String
    Public userGroupBy() As String
    Public dbFields As New Hashtable
    Public dynamicConditions As String
    Public culture As Long
    Public glCompanyLogo As String = ""
    Public dfltCFEntity As String = "General"
    Private exportType As Integer
    Private autoPrint As Boolean = False
    Private sorts As New Collections.SortedList(100)

    Private rptDef As ASObject
    Private rptOptions As ASObject
    Private rptView As ASObject
    Private rptViewName As String
    Private rptHideFields() As String
    Private reportID As String
    Private reportKey As Long
    Private calendarReportKey As Long
    Private scheduleReportName As String = ""
    Private reportCount As Long
    Private CF_Entities As New Hashtable
    Private Dynamic_EntityFlds As New Hashtable
    Private rptCalcTrans As New Hashtable
    Private rptAllFields As XmlNode
    ''' <summary>
    ''' These builders are only declared here and stay Nothing until assigned, unlike condDisplay
    ''' below, which is created with the instance.
    ''' </summary>
    Private sql, sqlSelect, sqlFrom, sqlWhere, sqlGroupBy, sqlOrderByGroups, sqlOrderBy As StringBuilder

    Private rptOH As ObjectHandle
    Private rptExec As DynamicReportBase
    Private s As AppSession
    Private condDisplay As StringBuilder = New StringBuilder
    Private timeZoneIndex As Long
    Private schemaObj As New Hashtable
    Private schemaArr As New ArrayList
    Private customFieldArr As New ArrayList
    Private calcAfterFields As New ArrayList
    Private calcAfterWhere As New ArrayList
    Private isDynamicReport As Boolean
    Private searchText As String
    Private searchFields As String
    Private searchFieldOptions As String
    Private bUTCTimeLocalized As Boolean = False
    Private bUTCDateLocalized As Boolean = False
    ''' <summary>
    ''' MAX_CF also sets reportConditionsFontSize below, so changing it changes that font size as
    ''' well.
    ''' </summary>
    Private Const MAX_CF As Integer = 10
    Private cfDir() As CFDirection = newCFDirections()
    Private hideFields As String
    Private columnInfo As New ASObject
    Private currentUserClientLogin As Boolean = False
    Private currentClientLoginCompanyKey As Long
    Private currentClientLoginParentCompanyKey As Long
    Private currentClientLoginCompanyIsParent As Boolean = False
    Private useTimelineFields As Boolean = False
    Private arrTLSegment As New ArrayList
    Private customDMAUnited As Boolean = False
    Private Const kListings As String = "Listings"
    Private Const kDynamicReports As String = "DynamicReports"
    Private Const kCustomReports As String = "CustomReports"
    Private Const kStandardReports As String = "StandardReports"

    Private reportFont As String = "Arial"
    Private reportTitleFontSize As Int16 = 12
    ''' <summary>
    ''' This takes MAX_CF's value of 10, not a separate font constant.
    ''' </summary>
    Private reportConditionsFontSize As Int16 = MAX_CF
    Private reportTopLabelsFontSize As Int16 = 8
    Private reportGroupFontSize As Int16 = 8
    Private reportDetailFontSize As Int16 = 8
    Private reportSubTotalFontSize As Int16 = 8
    Private reportGrandTotalFontSize As Int16 = 8
    Private reportPageFooterFontSize As Int16 = 8
#Region "Constants"
    Private Users_Today As DateTime

    Private MONTH_TO_DATE_CONDITION As String
    Private YEAR_TO_DATE_CONDITION As String
    Private TODAY_CONDITION As String
    Private ON_OR_AFTER_TODAY_CONDITION As String
    Private AFTER_TODAY_CONDITION As String
    Private ON_OR_BEFORE_TODAY_CONDITION As String
    Private BEFORE_TODAY_CONDITION As String
    Private YESTERDAY_CONDITION As String
    Private TOMORROW_CONDITION As String
#End Region


    'PRIVATE WITH GLOBAL CONSTANTS
    Private NUMERIC_INTEGER As String = "n0"
    ''' <summary>
    ''' These are .NET standard numeric formats: "n2" shows group separators and two decimals, so
    ''' 1234.5 becomes 1,234.50 in en-US.
    ''' </summary>
    Private NUMERIC_RATE_2 As String = "n2"
    Private NUMERIC_RATE_3 As String = "n3"
    Private NUMERIC_RATE_4 As String = "n4"
    ''' <summary>
    ''' "d" and "t" are the culture's short date and short time patterns.
    ''' </summary>
    Private DATE_OUTPUT_FORMAT As String = "d"
    Private TIME_OUTPUT_FORMAT As String = "t"
    ''' <summary>
    ''' This is a custom pattern with a leading space, which appears in the output. It gives day and
    ''' month without leading zeros and a 12-hour clock with AM/PM.
    ''' </summary>
    Private DATETIME_OUTPUT_FORMAT As String = " M/d/yyyy h:mm tt"
    Private IsAPI As Boolean = False
    Private UseCalcCaption As Boolean = False
    Private fullNameCond As New Dictionary(Of String, String)
    Private apiReportCFMaximum As Integer = 0

    Private andOr As String = ""


    ''' <summary>
    ''' Shared by all instances. HashSet(Of String) compares case-sensitively by default, so a
    ''' lookup finds "Int32" only if it is lowered first.
    ''' </summary>
    Private Shared ReadOnly numericConditionTypes As New HashSet(Of String)({"numeric", "number", "decimal", "money", "int32", "int64", "single", "double"})

    Private Const RUN_SQL_SESSION As String = "ReportRunSQL"
    Private Const RUN_SQL_KEEP As Integer = 50




    ''' <summary>
    ''' "Or" does not short-circuit, so GetAppSetting is read on every construction. The files are
    ''' reloaded when nothing is cached or when ForceViewReload is non-blank. With that setting on,
    ''' every new instance rereads both files from disk.
    ''' </summary>
    Public Sub New()
        If IsNothing(HttpContext.Current.Application("defaultSearches")) Or OverrideBlank(GetAppSetting("ForceViewReload")).Length > 0 Then
            Dim mainPath As String = EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\")
            If FileExists(EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\") + "platinum\Searches.xml") Then mainPath += "platinum\"
            searches = XMLToASObject(mainPath + "Searches.xml", True)
            views = XMLToASObject(mainPath + "Views.xml", True)
            ' The lock keeps other requests from reading application state between the two writes,
            ' so searches and views are stored as a pair.
            HttpContext.Current.Application.Lock()
            HttpContext.Current.Application("defaultSearches") = searches
            HttpContext.Current.Application("views") = views
            HttpContext.Current.Application.UnLock()
        Else
            ' Each instance gets the same cached objects, so changing searches or views here
            ' changes them for every later request.
            searches = CType(HttpContext.Current.Application("defaultSearches"), ASObject)
            views = CType(HttpContext.Current.Application("views"), ASObject)
        End If
    End Sub

    ''' <summary>
    ''' Passing True reads both files from a fixed local folder and skips the application cache.
    ''' Passing False does no loading, so the cache must already be filled by the parameterless
    ''' constructor, or both fields end up Nothing.
    ''' </summary>
    Public Sub New(ByVal forTest As Boolean)
        If forTest Then
            Dim mainPath As String = "C:\Evrebex\web\WJAPP\"
            searches = XMLToASObject(mainPath + "Searches.xml", True)
            views = XMLToASObject(mainPath + "Views.xml", True)
        Else
            searches = CType(HttpContext.Current.Application("defaultSearches"), ASObject)
            views = CType(HttpContext.Current.Application("views"), ASObject)
        End If
    End Sub
End Class
End Namespace
