''' <summary>
''' The value and lookup helpers the report classes call by plain name (or as Helper.X): each hands
''' on to the same member of the framework's Utilities or Functions, one instance per thread.
''' </summary>
Friend Module Helper

    ''' <summary>
    ''' Each thread gets its own Utilities, created on first use by the utilities property. A
    ''' ThreadStatic field takes no initializer, because an initializer would run on one thread only
    ''' and leave the field Nothing on every other thread.
    ''' </summary>
    <ThreadStatic> Private _utilities As GALTEVIO.Framework.Utilities
    ''' <summary>
    ''' Functions gets the same per-thread, lazily created instance, and it serves the Get…Name and
    ''' Get…Row lookups below; the two instances are independent, so a thread may hold one without
    ''' the other.
    ''' </summary>
    <ThreadStatic> Private _functions As GALTEVIO.Framework.Functions

    ''' <summary>
    ''' Creates the thread's Utilities on the first read and returns that same instance afterwards;
    ''' no lock is needed because the field is never shared across threads. Every value helper in
    ''' this module goes through here.
    ''' </summary>
    Private ReadOnly Property utilities As GALTEVIO.Framework.Utilities
        Get
            If _utilities Is Nothing Then _utilities = New GALTEVIO.Framework.Utilities
            Return _utilities
        End Get
    End Property

    ''' <summary>
    ''' Same lazy per-thread creation as utilities, for the helpers that take a key and return a
    ''' name, code, row or server options.
    ''' </summary>
    Private ReadOnly Property functions As GALTEVIO.Framework.Functions
        Get
            If _functions Is Nothing Then _functions = New GALTEVIO.Framework.Functions
            Return _functions
        End Get
    End Property

    ''' <summary>Kinds of value passed where OverrideNull takes its decimal places: Decimal is the usual two.</summary>
    Public Enum DataType
        ''' <summary>
        ''' Its value equals the RoundTo default of OverrideNull and OverrideBlank, so passing
        ''' DataType.Decimal as the rounding argument gives the same call as leaving it out.
        ''' </summary>
        [Decimal] = 2
    End Enum

    ''' <summary>
    ''' Date patterns as the layouts name them, passed where FormatDate takes the culture.
    ''' EEEEMMMMdyyyy (weekday, month name, day, year) is the long date of the session's culture,
    ''' so it stands for culture -1 and the call asks for the long date.
    ''' </summary>
    Public Enum DateFormatEnum
        ''' <summary>
        ''' Because -1 is also FormatDate's Culture default, FormatDate(x,
        ''' DateFormatEnum.EEEEMMMMdyyyy) and FormatDate(x) make the same call to Utilities, both
        ''' with iDateFormat 0.
        ''' </summary>
        EEEEMMMMdyyyy = -1
    End Enum

    ''' <summary>
    ''' VB picks among these overloads by the second argument's type, and the result takes that type
    ''' (String with no fallback). An Integer literal such as -1 widens to both Long and Double, and
    ''' Long wins because Long widens to Double. A Double result therefore needs a Double fallback
    ''' such as 0.0.
    ''' </summary>
    Public Function OverrideNull(ByVal oValue As Object) As String
        Return utilities.OverrideNull(oValue)
    End Function

    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As String) As String
        Return utilities.OverrideNull(oValue, oOverride)
    End Function

    ''' <summary>
    ''' RoundTo is handed to Utilities unchanged; its default of 2 is the value that
    ''' DataType.Decimal and DBDataTypeEnum.Number hold.
    ''' </summary>
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Double, Optional ByVal RoundTo As Short = 2) As Double
        Return utilities.OverrideNull(oValue, oOverride, RoundTo)
    End Function

    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Long) As Long
        Return utilities.OverrideNull(oValue, oOverride)
    End Function

    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Date) As Date
        Return utilities.OverrideNull(oValue, oOverride)
    End Function

    ''' <summary>
    ''' A fallback that widens to none of the typed overloads, such as a Boolean, lands here. The
    ''' result stays Object, so the caller converts it.
    ''' </summary>
    Public Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Object) As Object
        Return utilities.OverrideNull(oValue, oOverride)
    End Function

    ''' <summary>
    ''' OverrideBlank chooses its overload the same way as OverrideNull; the numeric, Date and
    ''' Boolean forms also carry an optional sErrMsg that is passed on unchanged.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object) As String
        Return utilities.OverrideBlank(sValue)
    End Function

    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As String) As String
        Return utilities.OverrideBlank(sValue, sOverride)
    End Function

    ''' <summary>
    ''' APAccruedOrderDetail calls this form with -1 for each key option and then sends a -1 result
    ''' as DBNull, so the Long returned here is what that comparison checks.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Long, Optional ByVal sErrMsg As String = "") As Long
        Return utilities.OverrideBlank(sValue, sOverride, sErrMsg)
    End Function

    ''' <summary>
    ''' Both optionals are positional, so a caller that wants only RoundTo must name it or supply
    ''' sErrMsg first.
    ''' </summary>
    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Double, Optional ByVal sErrMsg As String = "", Optional ByVal RoundTo As Short = 2) As Double
        Return utilities.OverrideBlank(sValue, sOverride, sErrMsg, RoundTo)
    End Function

    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Date, Optional ByVal sErrMsg As String = "") As Date
        Return utilities.OverrideBlank(sValue, sOverride, sErrMsg)
    End Function

    Public Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Boolean, Optional ByVal sErrMsg As String = "") As Boolean
        Return utilities.OverrideBlank(sValue, sOverride, sErrMsg)
    End Function

    Public Function DBValue(ByVal oValue As Object) As Object
        Return utilities.DBValue(oValue)
    End Function

    ''' <summary>
    ''' MediaBilling calls DBValue(parms("ClientKey"), 0); the Integer literal widens to Long and
    ''' selects this overload.
    ''' </summary>
    Public Function DBValue(ByVal oValue As Object, ByVal AltNullVal As Long) As Object
        Return utilities.DBValue(oValue, AltNullVal)
    End Function

    Public Function DBBool(ByVal Val As Object) As Boolean
        Return utilities.DBBool(Val)
    End Function

    ''' <summary>
    ''' The values and FailReturn are all Object, so the caller must convert the result; the default
    ''' FailReturn is a boxed Double 0.0.
    ''' </summary>
    Public Function SafeDiv(ByVal Val1 As Object, ByVal Val2 As Object, Optional ByVal FailReturn As Object = 0.0) As Object
        Return utilities.SafeDiv(Val1, Val2, FailReturn)
    End Function

    ''' <summary>
    ''' Culture and iDateFormat are passed on as integers; DateFormatEnum values fit the Culture
    ''' argument because the enum converts to Integer.
    ''' </summary>
    Public Function FormatDate(ByVal Val As Object, Optional ByVal Culture As Integer = -1, Optional ByVal iDateFormat As Integer = 0) As String
        Return utilities.FormatDate(Val, Culture, iDateFormat)
    End Function


    Public Function SQLEscape(ByVal value As Object) As String
        Return utilities.SQLEscape(value)
    End Function

    Public Function DBSafe(ByVal sParam As String) As String
        Return utilities.DBSafe(sParam)
    End Function

    Public Function GetAppSetting(ByVal sKey As String) As String
        Return utilities.GetAppSetting(sKey)
    End Function

    ''' <summary>
    ''' This returns a String rather than a Boolean, so it is not String.EndsWith; the result comes
    ''' from Utilities.
    ''' </summary>
    Public Function EndsWith(ByVal sString As String, Optional ByVal EndingString As String = "\") As String
        Return utilities.EndsWith(sString, EndingString)
    End Function

    ''' <summary>
    ''' CultureIndex -1 matches the defaults of FormatDate and the ToLocalDate helpers, so calls
    ''' without an index all pass -1 to Utilities.
    ''' </summary>
    Public Function ci(Optional ByVal CultureIndex As Integer = -1) As CultureInfo
        Return utilities.ci(CultureIndex)
    End Function

    Public Function BuildLink(ByVal sPageName As String, ByVal sQS As String, Optional ByVal AddCheckDirty As Boolean = False) As String
        Return utilities.BuildLink(sPageName, sQS, AddCheckDirty)
    End Function

    Public Function ValueExists(ByVal sValue As Object) As Boolean
        Return utilities.ValueExists(sValue)
    End Function

    Public Function ToLocalDate(ByVal Val As Object, Optional ByVal CultureIndex As Integer = -1) As String
        Return utilities.ToLocalDate(Val, CultureIndex)
    End Function

    Public Function ToLocalDateTime(ByVal Val As String, Optional ByVal CultureIndex As Integer = -1) As String
        Return utilities.ToLocalDateTime(Val, CultureIndex)
    End Function

    Public Function StripHTML(ByVal source As Object, Optional ByVal trimResult As Boolean = False, Optional ByVal decodeEntities As Boolean = False) As String
        Return utilities.StripHTML(source, trimResult, decodeEntities)
    End Function

    Public Function getSQLDate(ByVal inDate As Date, Optional ByVal includeTime As Boolean = False) As String
        Return utilities.getSQLDate(inDate, includeTime)
    End Function

    ''' <summary>
    ''' oDataView is ByRef, so whatever Utilities leaves in it is what the caller's variable holds
    ''' afterwards. The three overloads differ only in the trailing names and filter they forward.
    ''' </summary>
    Public Sub RollupValues(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String)
        utilities.RollupValues(oDataView, sKeyField, sParentKeyField, sRollupFieldName)
    End Sub

    Public Sub RollupValues(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal sParentRollupFieldName As String)
        utilities.RollupValues(oDataView, sKeyField, sParentKeyField, sRollupFieldName, sParentRollupFieldName)
    End Sub

    Public Sub RollupValues(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal sParentRollupFieldName As String, ByVal sFilter As String)
        utilities.RollupValues(oDataView, sKeyField, sParentKeyField, sRollupFieldName, sParentRollupFieldName, sFilter)
    End Sub

    ''' <summary>
    ''' Each lookup below takes a key and returns what Functions returns, using the thread's single
    ''' Functions instance.
    ''' </summary>
    Public Function GetCompanyName(ByVal lCompanyKey As Long) As String
        Return functions.GetCompanyName(lCompanyKey)
    End Function

    Public Function GetUserName(ByVal lUserKey As Long) As String
        Return functions.GetUserName(lUserKey)
    End Function

    Public Function GetGLCompanyName(ByVal GLCompanyKey As Long) As String
        Return functions.GetGLCompanyName(GLCompanyKey)
    End Function

    Public Function GetStatusName(ByVal lProjectStatusKey As Long) As String
        Return functions.GetStatusName(lProjectStatusKey)
    End Function

    Public Function GetDivisionName(ByVal lClientDivisionKey As Long) As String
        Return functions.GetDivisionName(lClientDivisionKey)
    End Function

    Public Function GetProjectTypeName(ByVal lProjectTypeKey As Long) As String
        Return functions.GetProjectTypeName(lProjectTypeKey)
    End Function

    Public Function GetBillingGroupCode(ByVal lBillingGroupKey As Long) As String
        Return functions.GetBillingGroupCode(lBillingGroupKey)
    End Function

    Public Function GetClientDivisionName(ByVal lClientDivisionKey As Long) As String
        Return functions.GetClientDivisionName(lClientDivisionKey)
    End Function

    Public Function GetClassName(ByVal lClassKey As Long) As String
        Return functions.GetClassName(lClassKey)
    End Function

    Public Function GetAccountName(ByVal lGLAccountKey As Long) As String
        Return functions.GetAccountName(lGLAccountKey)
    End Function

    Public Function GetOfficeName(ByVal lOfficeKey As Long) As String
        Return functions.GetOfficeName(lOfficeKey)
    End Function

    Public Function GetGLCompanyRow(ByVal GLCompanyKey As Long) As DataRow
        Return functions.GetGLCompanyRow(GLCompanyKey)
    End Function

    Public Function GetCompanyRow(ByVal lCompanyKey As Long) As DataRow
        Return functions.GetCompanyRow(lCompanyKey)
    End Function

    Public Function GetUserRow(ByVal lUserKey As Long) As DataRow
        Return functions.GetUserRow(lUserKey)
    End Function

    Public Function GetPreferenceRow(ByVal CompanyKey As Long) As DataRow
        Return functions.GetPreferenceRow(CompanyKey)
    End Function

    Public Function GetSalesTaxName(ByVal lSalesTaxKey As Long) As String
        Return functions.GetSalesTaxName(lSalesTaxKey)
    End Function

    Public Function GetDepartmentName(ByVal lDepartmentKey As Long) As String
        Return functions.GetDepartmentName(lDepartmentKey)
    End Function

    Public Function GetClientProductName(ByVal lClientProductKey As Long) As String
        Return functions.GetClientProductName(lClientProductKey)
    End Function

    Public Function GetProjectName(ByVal lProjectKey As Long) As String
        Return functions.GetProjectName(lProjectKey)
    End Function

    Public Function GetCampaignName(ByVal lCampaignKey As Long) As String
        Return functions.GetCampaignName(lCampaignKey)
    End Function

    ''' <summary>
    ''' OverrideIfBlank defaults to -1 and is handed on together with the company key and the
    ''' invoice number.
    ''' </summary>
    Public Function ValidInvoice(ByVal CompanyKey As Long, ByVal InvoiceNumber As String, Optional ByVal OverrideIfBlank As Long = -1) As Long
        Return functions.ValidInvoice(CompanyKey, InvoiceNumber, OverrideIfBlank)
    End Function

    Public Function DBDateValue(ByVal oValue As Object, Optional ByVal ShortDate As Boolean = False) As Object
        Return utilities.DBDateValue(oValue, ShortDate)
    End Function

    Public Function getArrayFromDataTable(ByVal dt As DataTable) As Array
        Return utilities.getArrayFromDataTable(dt)
    End Function

    ''' <summary>
    ''' All three arguments are optional and passed on as given; ctx defaults to Nothing, so any use
    ''' of the current request is left to Utilities.
    ''' </summary>
    Public Function LogoPath(Optional ByVal rootPath As String = "", Optional ByVal reportLogo As String = "", Optional ByVal ctx As System.Web.HttpContext = Nothing) As String
        Return utilities.LogoPath(rootPath, reportLogo, ctx)
    End Function

    Public Function FileExists(ByVal sFilePath As String) As Boolean
        Return utilities.FileExists(sFilePath)
    End Function

    Public Function GetWebDAVServerOptions(ByVal companyKey As Long, Optional ByVal officeKey As Long = 0) As GALTEVIO.Framework.WebDAVServerOptions
        Return functions.GetWebDAVServerOptions(companyKey, officeKey)
    End Function

End Module
