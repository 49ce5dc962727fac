' Holds one user's identity, rights, preferences and session settings, and answers permission
' questions for server calls. The constructors can load the user row and, when no company key is
' given, take the company from that row. Rights are cached in one ASObject: loadRights fills it in
' bulk, getRight adds missing entries one at a time, and hasRight and checkAccess read through it.
' packageSetup gathers session values, settings, preferences, rights and counts into an "init"
' object on the caller's data. One DAL instance is reused by most methods, so each clears its
' parameter list before adding its own.
Imports com.TheSilentGroup.Fluorine
Public Class Rights

  Public Const ACCESS_CLIENT = "CLIENT"
  ' The following Constants identify data access levels classes to the API's
  ' These are the primary key tables for entities
  Public Const ACCESS_ACTIVITY = "tActivity"
  Public Const ACCESS_MENU = "tAppMenu"
  Public Const ACCESS_BILLINGWORKSHEET = "tBilling"
  Public Const ACCESS_CALENDAR_REPORT = "tCalendarReport"
  Public Const ACCESS_CALENDAR_TYPE = "tCalendarType"
  Public Const ACCESS_CAMPAIGN = "tCampaign"
  Public Const ACCESS_CC_ENTRY = "tCCEntry"
  Public Const ACCESS_RECEIPT = "tCheck"
  Public Const ACCESS_COMPANY = "tCompany"
  Public Const ACCESS_COMPANY_MEDIA = "tCompanyMedia"
  Public Const ACCESS_DEPOSIT = "tDeposit"
  Public Const ACCESS_ESTIMATE = "tEstimate"
  Public Const ACCESS_EXPENSE_ENVELOPE = "tExpenseEnvelope"
  Public Const ACCESS_FORECAST = "tForecast"
  Public Const ACCESS_GLACCOUNT = "tGLAccount"
  Public Const ACCESS_GLACCOUNTREC = "tGLAccountRec"
  Public Const ACCESS_GLCLASS = "tClass"
  Public Const ACCESS_GLCOMPANY = "tGLCompany"
  Public Const Access_GLBudget = "tGLBudget"
  Public Const ACCESS_INVOICE = "tInvoice"
  Public Const ACCESS_JE = "tJournalEntry"
  Public Const ACCESS_LISTING = "tReport"
  Public Const ACCESS_OPPORTUNITY = "tLead"
  Public Const ACCESS_MARKETINGLIST = "tMarketingList"
  Public Const ACCESS_MEDIA_ESTIMATE = "tMediaEstimate"
  Public Const ACCESS_MEDIA_PLAN = "tMediaPlan"
  Public Const ACCESS_MEDIA_PLAN_VENDOR = "tMediaPlanVendor"
  Public Const ACCESS_MEDIA_PLAN_DETAIL = "tMediaPlanDetail"
  Public Const ACCESS_MEDIA_PLAN_VOUCHER = "tMediaPlanVoucher"
  Public Const ACCESS_MEDIA_PLAN_VOUCHER_DETAIL = "tMediaPlanVoucherDtl"
  Public Const ACCESS_PAYMENT = "tPayment"
  Public Const ACCESS_PROJECT = "tProject"
  Public Const ACCESS_PO = "tPurchaseOrder"
  Public Const ACCESS_PO_TYPE = "tPurchaseOrderType"
  Public Const ACCESS_QUOTE = "tQuote"
  Public Const ACCESS_REQUEST = "tRequest"
  Public Const ACCESS_REQUEST_DEF = "tRequestDef"
  Public Const ACCESS_RETAINER = "tRetainer"
  Public Const ACCESS_DELIVERABLE = "tReviewDeliverable"
  Public Const ACCESS_REVIEWROUND = "tReviewRound"
  Public Const ACCESS_SECURITY_GROUP = "tSecurityGroup"
  Public Const ACCESS_TASK = "tTask"
  ''' <summary>
  ''' ACCESS_TASK_USER and ACCESS_TASKASSIGNMENT hold the same table name, so both identify the same
  ''' entity.
  ''' </summary>
  Public Const ACCESS_TASK_USER = "tTaskUser"
  Public Const ACCESS_TASKASSIGNMENT = "tTaskUser"
  Public Const ACCESS_TIME = "tTime"
  Public Const ACCESS_TIMESHEET = "tTimesheet"
  Public Const ACCESS_USER = "tUser"
  Public Const ACCESS_CONTACT = "tUser_Contact"
  Public Const ACCESS_LEAD = "tUserLead"
  Public Const ACCESS_EMPLOYEE = "tUser_Employee"
  Public Const ACCESS_VOUCHER = "tVoucher"
  Public Const ACCESS_CC_VOUCHER = "vPayment"
  Public Const ACCESS_PLAID_ITEM = "tPlaidItem"
  Public Const ACCESS_FORM = "tForm"
  Public Const ACCESS_FORM_DEF = "tFormDef"
  Public Const ACCESS_CHANGE = "tChange"
  Public Const ACCESS_CHECK_EMPLOYEE = "tUser_Employee_Check"
  Public Const ACCESS_ADDRESS = "tAddress"

  ''' <summary>
  ''' Shared by loadRights, getRight, loadPreferences, loadCompanyCount and checkAccess. Each calls
  ''' RemoveParameters before adding parameters, so values from an earlier call are not sent again.
  ''' </summary>
  Private d As New DAL
  Private u As New Utilities

  ''' <summary>
  ''' Rights cache keyed by RightID with Boolean values. It is never cleared, so entries from
  ''' earlier loads stay and later loads overwrite them.
  ''' </summary>
  Private right As New ASObject
  Private _userKey, _companyKey As Long
  Private _prefs As DataRow
  ''' <summary>
  ''' Lower-cased Customizations preference, fetched on the first hasCustomization call. While it is
  ''' empty it is fetched again on each call.
  ''' </summary>
  Dim mods As String = ""
  ''' <summary>
  ''' Stays Nothing when a constructor is called with loadUser False. printCulture, Culture and
  ''' TimeZoneIndex then fall back to company or app settings.
  ''' </summary>
  Public user As DataRow
  Dim asUser As New ASObject

  Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal loadUser As Boolean = True)
    _userKey = userKey
    _companyKey = companyKey
    If loadUser Then getUserRow(_userKey)
  End Sub

  ''' <summary>
  ''' No company key is set here, so _companyKey stays 0 unless getUserRow derives it from the user
  ''' row.
  ''' </summary>
  Public Sub New(ByVal userKey As Long, Optional ByVal loadUser As Boolean = True)
    _userKey = userKey
    If loadUser Then getUserRow(_userKey)
  End Sub

  Public Function loadRights(Optional ByVal rightIDs As String = "", Optional ByVal setGroup As String = "") As ASObject
    ' "all" means no filter.
    If rightIDs = "all" Then rightIDs = ""
    ' The list is wrapped in pipes so that only whole IDs match. For example, "A,B" becomes
    ' "|A|B|", which matches "|A|" but not "|AB|".
    If rightIDs.Length > 0 Then rightIDs = "|" & rightIDs.Replace(",", "|") & "|"


    d.RemoveParameters(False)
    d.AddParameter("@UserKey", _userKey, 0, 0)
    d.AddParameter("@SetGroup", u.DBValue(setGroup), 0, 0)


    Dim dt As DataTable = d.ExecuteDataTable("sptRightsLoadAll")
    If rightIDs.Length > 0 Then
      ' Only load requested rights
      For Each dr As DataRow In dt.Rows
        If rightIDs.IndexOf("|" & dr("RightID") & "|") > -1 Then
          ' A null Allowed value becomes 0, so that right is cached as False rather than left out.
          right(dr("RightID")) = (u.DBBool(u.OverrideNull(dr("Allowed"), 0)))
        End If
      Next
    Else
      ' Load all rights
      For Each dr As DataRow In dt.Rows
        right(dr("RightID")) = u.DBBool(u.OverrideNull(dr("Allowed"), 0))
      Next
    End If

    Return right

  End Function

  Public Function loadAllRights() As ASObject
    ' Passes an empty filter, so every returned row is cached, and sends "all" as the set group to
    ' the procedure.
    Return loadRights("", "all")
  End Function

  'System, Accounting, Planning, Forms
  Public Function hasRight(ByVal rights As String, Optional ByVal anyRight As Boolean = True) As Boolean
    If rights.Length = 0 Then Return False
    rights = rights.Replace(",", "|")
    Dim rightArray() As String = rights.Split("|")
    Dim hornbook As Boolean = True
    For Each r As String In rightArray
      ' And does not short-circuit, so getRight runs even when anyRight is False. That fills the
      ' cache before the next line reads right(r) directly.
      If getRight(r) And anyRight Then Return True
      If Not right(r) Then hornbook = False
    Next
    Return hornbook
  End Function

  Public Function getRight(ByVal rightID As String) As Boolean
    ' A cached entry, True or False, avoids a database call.
    If right.ContainsKey(rightID) Then Return right(rightID)

    d.RemoveParameters(False)
    d.AddParameter("@UserKey", _userKey, 0, 0)
    d.AddParameter("@RightID", u.DBValue(rightID), 0, 0)
    d.ExecNonQuery("sptRightAssignedGet")
    ' The procedure's return value becomes a Boolean and is cached, so a denied right is not
    ' queried again.
    right(rightID) = u.DBBool(d.ReturnValue)

    Return right(rightID)

  End Function

  Public Function hasCustomization(ByVal modName As String) As Boolean
    Dim f As New Functions

    If mods.Length = 0 Then mods = f.GetPreference(_companyKey, "Customizations")
    modName = modName.ToLower
    mods = mods.ToLower

    ' This is a substring test on the lower-cased text. For example, "abc" matches a preference of
    ' "xabcy", so one module name can match part of another.
    If mods.IndexOf(modName) > -1 Then Return True


    Return False
  End Function

  Private Sub getUserRow(ByVal userKey As Long)
    ' A local DAL keeps the shared instance's parameter list untouched.
    Dim d As New DAL
    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
    user = d.ExecuteDataRow("sptUserGet")
    ' asUser is filled only when a row came back. Otherwise it stays an empty ASObject, which the
    ' user property getters read from.
    If d.Populated Then asUser = u.getASObjectFromDataRow(user, False)
    If _companyKey = 0 Then
      ' Uses OwnerCompanyKey first and falls back to CompanyKey.
      _companyKey = u.OverrideNull(user("OwnerCompanyKey"), u.OverrideNull(user("CompanyKey")))
    End If
  End Sub

  Public ReadOnly Property CompanyKey() As Long
    Get
      Return _companyKey
    End Get
  End Property

  Public ReadOnly Property FullName() As String
    Get
      Return u.OverrideNull(asUser("UserName"))
    End Get
  End Property 'Full Name

  Public ReadOnly Property UserFullName() As String
    Get
      Return u.OverrideNull(asUser("UserFullName"))
    End Get
  End Property

  Public ReadOnly Property Email() As String
    Get
      Return u.OverrideNull(asUser("Email"))
    End Get
  End Property 'E-mail

  Public ReadOnly Property Admin() As Boolean
    Get
      Return u.DBBool(asUser("Administrator"))
    End Get
  End Property 'Admin

  Public ReadOnly Property ClientLogin() As Boolean
    Get
      Return u.DBBool(asUser("ClientVendorLogin"))
    End Get
  End Property

  Public ReadOnly Property userASObject() As ASObject
    Get
      Return asUser
    End Get
  End Property

  Public ReadOnly Property Pref() As DataRow
    Get
      ' Loaded lazily on first access for _companyKey. Any later loadPreferences call replaces the
      ' cached row.
      If _prefs Is Nothing Then loadPreferences(_companyKey)
      Return _prefs
    End Get
  End Property 'System Preferences

  ''' <summary>
  ''' Always fetches the full preference row into _prefs. It returns only the requested
  ''' comma-separated columns that exist, skips unknown names, and returns an empty ASObject when no
  ''' list is given.
  ''' </summary>
  Public Function loadPreferences(ByVal companyKey As Long, Optional ByVal preferences As String = "") As ASObject
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    _prefs = d.ExecuteDataRow("sptPreferenceGetWJ")

    Dim returnPref As New ASObject
    If preferences.Length > 0 Then
      Dim prefs As New ArrayList(preferences.Split(","))
      For Each column As String In prefs
        If _prefs.Table.Columns.Contains(column) Then
          returnPref(column) = _prefs(column)
        End If
      Next
    End If

    Return returnPref
  End Function

  ''' <summary>
  ''' Makes one procedure call per comma-separated count ID. Each count is reduced to a flag: 1 when
  ''' SelectedCount is above zero, and 0 when it is zero, blank or null.
  ''' </summary>
  Public Function loadCompanyCount(ByVal companyKey As Long, ByVal currentUserKey As Long, Optional ByVal countIDs As String = "") As ASObject
    Dim countInfo As New ASObject
    If countIDs.Length > 0 Then
      Dim counts As New ArrayList(countIDs.Split(","))
      For Each column As String In counts
        d.RemoveParameters(False)
        d.AddParameter("@List", column, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", currentUserKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("spInitCountLoad")
        If u.OverrideBlank(dr("SelectedCount"), 0, "") > 0 Then
          countInfo(column) = 1
        Else
          countInfo(column) = 0
        End If
      Next
    End If
    Return countInfo
  End Function

  Public ReadOnly Property printCulture() As Integer
    Get
      If Not IsNothing(user) Then
        ' Uses the user's print culture, defaulting to LCID 1033. Without a user row it falls back
        ' to the company preference Culture.
        Return u.OverrideNull(user("PrintCulture"), 1033)
      Else
        Return u.OverrideNull(Pref("Culture"), 1033)
      End If
    End Get
  End Property

  Public ReadOnly Property Culture() As Integer
    Get
      If Not IsNothing(user) Then
        Return u.OverrideNull(user("Culture"), 1033)
      Else
        Return u.OverrideNull(Pref("Culture"), 1033)
      End If
    End Get
  End Property

  Public ReadOnly Property shortDayMonthFormat As String
    Get
      ' If the culture's month-day pattern starts with "M" and its separator is "/", the result is
      ' "M/d". Otherwise it is "d/M" with that culture's separator.
      If u.ci(Culture).DateTimeFormat.MonthDayPattern.StartsWith("M") Then Return "M" & u.ci(Culture).DateTimeFormat.DateSeparator & "d"
      Return "d" & u.ci(Culture).DateTimeFormat.DateSeparator & "M"
    End Get
  End Property

  Public ReadOnly Property TimeZoneIndex As Long
    Get
      ' Uses the user's TimeZone, then the SystemTimeZoneIndex app setting, then 35 when that
      ' setting is blank.
      If _userKey > 0 AndAlso Not user Is Nothing Then Return u.OverrideNull(user("TimeZone"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, ""))
      Return u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, "")
    End Get
  End Property

  Public ReadOnly Property TodayISO As String
    Get
      ' Gives today's date in the user's time zone as an ISO date with a midnight time part.
      Return u.FormatISODate(u.ToLocalTime(Now, TimeZoneIndex, -1, #1/1/1900#, False), False) & "T00:00:00"
    End Get
  End Property

  Public Sub packageSetup(ByVal data As ASObject,
                          Optional ByVal sessionIDs As String = "",
                          Optional ByVal rights As String = "",
                          Optional ByVal pref As String = "",
                          Optional ByVal settingsGroups As String = "",
                          Optional ByVal companyCounts As String = "")

    ' In most cases the following initialization packages will be used to initialize Flex variables.
    Dim init As New ASObject

    ' Session values are stored in the session store on the server
    ' Settings are session values saved in user record.
    Dim sess As AppSession = Nothing
    If data Is Nothing Then data = New ASObject

    If sessionIDs.Length > 0 Then

      ' Session values are stored on server
      sess = New AppSession(CStr(_userKey))
      ' Session IDs are passed through to AppSession.getValues with no group.
      init("session") = sess.getValues(sessionIDs, "")
    Else
      ' Create a default ASObject session if no session entries are requested.
      init("session") = New ASObject
    End If

    ' If requested, get a list of settingsGroups
    ' and merge settings into session object.
    If settingsGroups.Length > 0 Then
      ' Reuses the session object created above when session IDs were also requested.
      If sess Is Nothing Then sess = New AppSession(CStr(_userKey))
      u.mergeASObjects(sess.getSettings(_userKey, settingsGroups), init("session"))
      ' If settings group is requested, this will set at least a container for the group
      For Each gotGroup As String In settingsGroups.Split("|")
        If init("session")(gotGroup) Is Nothing Then init("session")(gotGroup) = New ASObject
      Next
    End If


    ' If a preference list is sent, alway set of the user's company preferences
    ' Preferences will only be load for requesting companyKey is a user's administrative company
    Dim comp As Long = _companyKey

    ' Once a user row is loaded, the user's owner company (or home company, or 0) replaces
    ' _companyKey for preferences and counts.
    If Not user Is Nothing Then comp = u.OverrideNull(user("OwnerCompanyKey"), u.OverrideNull(user("CompanyKey"), 0))

    If pref.Length > 0 Then
      ' This also replaces the cached _prefs row with comp's preferences.
      init("prefs") = loadPreferences(comp, pref)
    Else
      init("prefs") = New ASObject
    End If

    If rights.Length > 0 Then
      ' loadRights returns the whole cache, so rights cached earlier appear alongside the
      ' requested ones.
      init("rights") = loadRights(rights)
    Else
      init("rights") = New ASObject
    End If

    If companyCounts.Length > 0 Then
      init("counts") = loadCompanyCount(comp, _userKey, companyCounts)
    Else
      init("counts") = New ASObject
    End If


    ' The package is stored within the init object
    data("init") = init

  End Sub

  Public Function getGroupSettings(ByVal groupID As String) As ASObject
    Dim sess As New AppSession(CStr(_userKey))
    Return sess.getSettings(_userKey, groupID)
  End Function

  Public Function getSettings(ByVal sessionIDs As String, Optional ByVal groupID As String = "") As ASObject
    Dim sess As New AppSession(CStr(_userKey))
    Return sess.getValues(sessionIDs, groupID)
  End Function


  ''' <summary>
  ''' Checks rights first, then entity access. When no right list is given and no entity with a key
  ''' or GUID is given, it returns True.
  ''' </summary>
  Public Function checkAccess(ByVal companyKey As Long, Optional ByVal entity As String = "", Optional ByVal entityKey As Long = 0, Optional ByVal rightList As String = "", Optional ByVal anyRight As Boolean = True, Optional ByVal allowGuest As Boolean = False, Optional ByVal allowClient As Boolean = False, Optional ByVal entityGuid As String = "") As Boolean
    ' Check for rights
    If rightList.Length > 0 Then
      If Not hasRight(rightList, anyRight) Then Return False
    End If

    ' The entity check runs only when an entity name is given together with a positive key or a
    ' non-empty GUID.
    If entity.Length > 0 And (entityKey > 0 Or entityGuid.Length > 0) Then
      d.RemoveParameters(False)
      d.AddParameter("UserKey", _userKey, 0, 0)
      d.AddParameter("CompanyKey", companyKey, 0, 0)
      d.AddParameter("Entity", entity, 0, 0)
      d.AddParameter("EntityKey", entityKey, 0, 0)
      d.AddParameter("EntityGuid", u.DBValue(entityGuid), 0, 0)
      ' The guest and client flags are sent as numeric values of their Boolean arguments.
      d.AddParameter("Guest", CLng(u.DBBoolValue(allowGuest)), 0, 0)
      d.AddParameter("ClientVendorLogin", CLng(u.DBBoolValue(allowClient)), 0, 0)
      d.ExecNonQuery("spCheckAccess")
      ' Any procedure return value other than 1 denies access.
      If d.ReturnValue <> 1 Then Return False
    End If

    Return True
  End Function

End Class
