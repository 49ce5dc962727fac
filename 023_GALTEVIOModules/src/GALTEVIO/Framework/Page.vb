' Base page for the site's web forms. It gives derived pages shared data-access, session, utility
' and function objects, plus script, hidden-field and time-zone helpers. InitPage must run early
' in each request: it checks the installation's registration, resolves the user from an auth
' token, loads and checks the session and rights, then reads the post-back state. QS decodes an
' encrypted "QS" parameter into a per-request hashtable. SetProject resolves the current project
' and saves it to the session. PreRender pushes the add-mode flag and collected errors to the
' client. Unload saves the session and releases the helpers, so they must not be used after
' unload.
Imports GALTEVIO.Modules
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework.CommonFunctions
Imports System.Xml
Imports System.Web.HttpContext
Imports System.Web.HttpApplication
Imports GALTEVIO.Framework.Constants
Imports System.Web
Imports System.Security.Cryptography
Imports System.IO
Imports GALTEVIO.Framework.Controls.FormTabs
Imports nsoftware.InEBank
Imports GALTEVIO.Framework.Controls
Imports Google.Api.Ads.Dfp.v201705

Namespace Global.GALTEVIO.Framework
Public Class Page
	Inherits System.Web.UI.Page

	' Common .NET class initializations
	Protected d As New DAL                  ' data access object
	''' <summary>The data access object under the name the attachment pages (and the mobile site's pages) use.</summary>
	Protected ReadOnly Property db As DAL
		Get
			Return d
		End Get
	End Property
	''' <summary>The data access object and the session under the names the request wizard pages use.</summary>
	Protected ReadOnly Property moDBLocal As DAL
		Get
			Return d
		End Get
	End Property
	''' <summary>
	''' Returns the same DBSession instance s that oSession returns, so changes made through either
	''' name are one session.
	''' </summary>
	Protected ReadOnly Property mcSession As DBSession
		Get
			Return s
		End Get
	End Property
	''' <summary>The utilities, data access and session objects under the names the lead e-mail page uses.</summary>
	Protected ReadOnly Property oUtils As Utilities
		Get
			Return u
		End Get
	End Property
	Protected ReadOnly Property oData As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property oSession As DBSession
		Get
			Return s
		End Get
	End Property
	''' <summary>The data access object and the utilities under the names the data exchange, worksheet, WebDAV, site admin and attachment pages use.</summary>
	Protected ReadOnly Property moDBHelper As DAL
		Get
			Return d
		End Get
	End Property
	''' <summary>
	''' moDBO, moDBUtility, DataAccess, oCN, acsSystemList, SQL and moData each return the same DAL
	''' instance d, so parameters added through one alias are seen through all of them; after
	''' Page_Unload they all return Nothing.
	''' </summary>
	Protected ReadOnly Property moDBO As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property moDBUtility As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property DataAccess As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property oCN As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property acsSystemList As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property SQL As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property moData As DAL
		Get
			Return d
		End Get
	End Property
	Protected ReadOnly Property Util As Utilities
		Get
			Return u
		End Get
	End Property
    ''' <summary>
    ''' The session shared by every alias property and given to u in InitPage; it is saved and then
    ''' set to Nothing in Page_Unload.
    ''' </summary>
    Public s As New DBSession
	Protected f As New Functions          ' function object - cache reduction
	Protected u As New Utilities          ' utilities object

	' Global variables
	Protected row As DataRow    ' primary record DataRow variable
	''' <summary>
	''' Set by derived pages; this class only declares it.
	''' </summary>
	Protected msListingPage As String       ' primary listing page
	''' <summary>
	''' Read from the posted AddMode field in InitPage and written back as the AddMode hidden field
	''' in PreRender, so the flag survives each post.
	''' </summary>
	Protected mbAddMode As Boolean
	Protected msErrors As String
	Protected msStatus As String = ""
	''' <summary>
	''' Filled by GetButton, which SetProject calls before checking for "GO".
	''' </summary>
	Protected msCommandButton As String 'the clicked button being passed into the page
	Protected msStyle As String
	''' <summary>
	''' Copied from the session theme in InitPage and passed to the form tabs in SetProject.
	''' </summary>
	Protected mlTheme As Long = 0
	''' <summary>
	''' The posted PostAction value read in InitPage; InitPage then renders the field again as
	''' empty.
	''' </summary>
	Protected msPostAction As String
	Protected mlRecordCount As Long = 0

	Protected WithEvents ctlFormButtons As FormButtons 'the upper form buttons
	Protected WithEvents ctlFormButtons2 As FormButtons 'the lower form buttons
    Protected WithEvents ctlFormTabs As GALTEVIO.Framework.Controls.FormTabs 'the tabs and url browsing tools

    ''' <summary>
    ''' May be Nothing on pages without an error box; PreRender checks for that before moving
    ''' collected errors into it.
    ''' </summary>
    Protected ctlErrorBox As ErrorBox
    ''' <summary>
    ''' Decoded key/value pairs of the encrypted QS parameter; stays Nothing until the first QS call
    ''' runs BuildQS, then holds for the rest of the request.
    ''' </summary>
    Private mhQS As Hashtable
    Protected Header As System.Web.UI.WebControls.PlaceHolder
    Protected Header1 As GALTEVIO.Modules.CommonPages.header
    ''' <summary>
    ''' Derived pages set this to True before calling InitPage to let client/vendor logins in;
    ''' otherwise such users are sent to the no-rights page.
    ''' </summary>
    Protected ClientVendorAllowed As Boolean = False
    ''' <summary>
    ''' True only when a QS token was present and decrypted to non-empty text; decides whether QS
    ''' reads the hashtable or the plain query string.
    ''' </summary>
    Private mbUseQS As Boolean
    ''' <summary>
    ''' With True, QS falls back to Request.QueryString when there is no QS token; with False, only
    ''' the decoded hashtable is read, so plain query string keys come back blank.
    ''' </summary>
    Protected DualModeQS As Boolean = True

    ''' <summary>
    ''' Project fields filled by SetProject from the project row and written into the session at its
    ''' end.
    ''' </summary>
    Protected glProjectKey As Long
    Protected gsProjectNumber As String
    Protected gsProjectName As String

    ''' <summary>
    ''' Set to True before InitPage so that it registers the calendar format and creation scripts.
    ''' </summary>
    Protected UsingCalendar As Boolean = False
    ''' <summary>
    ''' Starts at -1 so the first ShowCal call uses index 0 and later calls count up from there.
    ''' </summary>
    Protected miCalendarIndex As Integer = -1
    Protected miTaskLookupRestrict As TaskRestriction = TaskRestriction.NoRestrictions
    ''' <summary>
    ''' Filled by ValidateRegistration on failure and passed to the registration page in InitPage's
    ''' redirect.
    ''' </summary>
    Protected msRegistrationError As String

    'FlashConstants
    Protected msPageTitle As String
    Protected msRequiredMajorVersion As String = "9"
    Protected msRequiredMinorVersion As String = "0"
    Protected msRequiredRevision = "0"
    Protected msFlashAppName As String
    Protected msFlashAppSrc As String
    Protected msFlashVars As String
    ''' <summary>
    ''' Read once per page instance from the running assembly's version.
    ''' </summary>
    Protected msAppVersion As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    Protected mbDebugMode As Boolean = True
    ''' <summary>
    ''' List identifiers. A few values differ from their constant names: LIST_tUserTimesheets is
    ''' "timesheets" and LIST_companyBlockOutDays is "companyBlockoutDays". Use the constants rather
    ''' than retyping the strings.
    ''' </summary>
    Protected Const LIST_tUser As String = "tUser"
    Protected Const LIST_currentUser As String = "currentUser"
    Protected Const LIST_tItem As String = "tItem"
    Protected Const LIST_tService As String = "tService"
    Protected Const LIST_tGLAccount As String = "tGLAccount"
    Protected Const LIST_tClass As String = "tClass"
    Protected Const LIST_tOffice As String = "tOffice"
    Protected Const LIST_tDepartment As String = "tDepartment"
    Protected Const LIST_tGLCompany As String = "tGLCompany"
    Protected Const LIST_tProjectStatus As String = "tProjectStatus"
    Protected Const LIST_tProjectBillingStatus As String = "tProjectBillingStatus"
    Protected Const LIST_tProjectType As String = "tProjectType"
    Protected Const LIST_tClient As String = "tClient"
    Protected Const LIST_tVendor As String = "tVendor"
    Protected Const LIST_tSecurityGroup As String = "tSecurityGroup"
    Protected Const LIST_tRptSecurityGroup As String = "tRptSecurityGroup"
    Protected Const LIST_preferences As String = "preferences"
    Protected Const LIST_timePreferences As String = "timePreferences"
    Protected Const LIST_strings As String = "strings"
    Protected Const LIST_tReport As String = "tReport"
    Protected Const LIST_tReportGroup As String = "tReportGroup"
    Protected Const LIST_dynamicReports As String = "dynamicReports"
    Protected Const LIST_widgets As String = "widgets"
    Protected Const LIST_timeZones As String = "timeZones"
    Protected Const LIST_tClientDivision As String = "tClientDivision"
    Protected Const LIST_tClientProduct As String = "tClientProduct"
    Protected Const LIST_listings As String = "listings"
    Protected Const LIST_tFormTemplate As String = "tFormTemplate"
    Protected Const LIST_cfFieldSets As String = "cfFieldSets"
    Protected Const LIST_tCampaign As String = "tCampaign"
    Protected Const LIST_tLaborBudget As String = "tLaborBudget"
    Protected Const LIST_LeadOutcome As String = "tLeadOutcome"
    Protected Const LIST_LeadStage As String = "tLeadStage"
    Protected Const LIST_LeadStatus As String = "tLeadStatus"
    Protected Const LIST_CompanyType As String = "tCompanyType"
    Protected Const LIST_PaymentTerms As String = "tPaymentTerms"
    Protected Const LIST_CheckMethod As String = "tCheckMethod"
    Protected Const LIST_RequestDef As String = "tRequestDef"
    Protected Const LIST_PurchaseOrderType As String = "tPurchaseOrderType"
    Protected Const LIST_StandardText As String = "tStandardText"
    Protected Const LIST_ActionLogActions As String = "ActionLogActions"
    Protected Const LIST_ActionLogSection As String = "ActionLogSection"
    Protected Const LIST_tTimeRateSheet As String = "tTimeRateSheet"
    Protected Const LIST_tTimeRateSheetDetail As String = "tTimeRateSheetDetail"
    Protected Const LIST_tItemRateSheet As String = "tItemRateSheet"
    Protected Const LIST_tItemRateSheetDetail As String = "tItemRateSheetDetail"
    Protected Const LIST_tWorkType As String = "tWorkType"
    Protected Const LIST_tTaskAssignmentType As String = "tTaskAssignmentType"
    Protected Const LIST_tMasterTask As String = "tMasterTask"
    Protected Const LIST_tContactDatabase As String = "tContactDatabase"
    Protected Const LIST_tSkill As String = "tSkill"
    Protected Const LIST_tSkillSpecialty As String = "tSkillSpecialty"
    Protected Const LIST_tCalendarType As String = "tCalendarType"
    Protected Const LIST_tTeam As String = "tTeam"
    Protected Const LIST_companyBlockOutDays As String = "companyBlockoutDays"
    Protected Const LIST_tUserService As String = "tUserService"
    Protected Const LIST_tUserTimesheets As String = "timesheets"
    Protected Const LIST_tViewSecurityGroup As String = "tViewSecurityGroup"
    Protected Const LIST_tDistributionGroup = "tDistributionGroup"
	Protected Const LIST_tSource = "tSource"
	Protected Const LIST_tActivityType = "tActivityType"
	Protected Const LIST_tCMFolderCompany = "tCMFolderCompany"
	Protected Const LIST_tCMFolderContact = "tCMFolderContact"
	Protected Const LIST_tCMFolderLead = "tCMFolderLead"
	Protected Const LIST_tCMFolderOpportunity = "tCMFolderOpportunity"
	Protected Const LIST_tCMFolderActivity = "tCMFolderActivity"
	Protected Const LIST_tCalendarResource = "tCalendarResource"

	''' <summary>
	''' The three action words for list item changes, in the same form as AddListItemChangeScript's
	''' action argument.
	''' </summary>
	Protected Const LIST_ITEM_INSERT As String = "insert"
	Protected Const LIST_ITEM_UPDATE As String = "update"
	Protected Const LIST_ITEM_DELETE As String = "delete"

	''' <summary>
	''' Writes the fixed text HERE straight into the response output at the point of the call.
	''' </summary>
	Protected Sub rw()
		Response.Write("HERE")
	End Sub

	Protected Sub rw(ByVal sText As String)
		Response.Write(sText)
	End Sub

	''' <summary>
	''' Errors gathered here are turned into HTML in PreRender and added to ctlErrorBox when that
	''' control exists.
	''' </summary>
	Protected Sub AppendError(ByVal sError As String) 'allows us to collect errors within any cfc or page or anything that extends this page
		u.ErrorAdd(sError)
	End Sub

	''' <summary>
	''' Call this after ctlFormButtons.Buttons is set up; both button controls must be assigned or
	''' this throws a NullReferenceException.
	''' </summary>
	Protected Sub AddSecondButton()
		ctlFormButtons2.Buttons = ctlFormButtons.Buttons
	End Sub

	''' <summary>
	''' Precedence is the posted PostAction, then the posted button field, then NoValue, trimmed.
	''' For example, an empty PostAction and CommandButton "Delete " give "Delete"; nothing posted
	''' gives "Save".
	''' </summary>
	Protected Function GetButton(Optional ByVal NoValue As String = "Save", Optional ByVal ButtonName As String = "CommandButton") As String
		msCommandButton = u.OverrideBlank(Request.Form("PostAction"), u.OverrideBlank(Request.Form(ButtonName), NoValue)).Trim
		Return msCommandButton
	End Function

	''' <summary>
	''' The key includes the field name, so focusing different fields registers separate scripts.
	''' The null test skips the call when the first form has no such element. FieldName is used as a
	''' JavaScript property name and must be a valid identifier.
	''' </summary>
	Protected Sub SetFocus(ByVal FieldName As String)
		Dim scriptString As String = "<script language=""javascript"">"
		scriptString = scriptString & "if(document.forms[0]." & FieldName & "!=null){"
        scriptString = scriptString & "document.forms[0]." & FieldName & ".focus();}"
        scriptString = scriptString & "</script>"
        RegisterStartupScript("SetFocus_" & FieldName, scriptString)
	End Sub

	''' <summary>
	''' Startup scripts render at the end of the form, after its elements exist. ASP.NET keeps only
	''' the first script registered under a given key.
	''' </summary>
	Protected Sub AddScript(ByVal Key As String, ByVal Script As String)
		RegisterStartupScript(Key, "<script language=""javascript"">" & Script & "</script>")
	End Sub

	''' <summary>
	''' Client script blocks render near the top of the form, before its controls, so code here runs
	''' before markup that depends on it.
	''' </summary>
	Protected Sub AddBeginScript(ByVal Key As String, ByVal Script As String)
		RegisterClientScriptBlock(Key, "<script language=""javascript"">" & Script & "</script>")
	End Sub

	Protected Sub AddCloseScript()
		AddScript("close", "window.close();")
	End Sub

	''' <summary>
	''' This helper and the four below call a function on window.opener, so they only work in a
	''' popup opened by a page that defines that function. Each uses a fixed key, so only its first
	''' call in a request takes effect. Text arguments are placed inside single quotes as given.
	''' </summary>
	Protected Sub AddRefreshListScript(ByVal list As String)
		AddScript("refresh", "window.opener.reloadList('" & list & "');")
	End Sub

	Protected Sub AddRaiseEventScript(ByVal actionID As String)
		AddScript("raiseEvent", "window.opener.raiseEvent('" & actionID & "');")
	End Sub

	''' <summary>
	''' A keyValue left at its default is sent as '0'.
	''' </summary>
	Protected Sub AddListItemChangeScript(ByVal action As String, ByVal keyField As String, Optional ByVal keyValue As Long = 0)
		AddScript("listItemChange", "window.opener.listItemChange('" & action & "','" & keyField & "','" & keyValue.ToString() & "');")
	End Sub

	Protected Sub AddShowStatusScript(ByVal msg As String)
		AddScript("showStatus", "window.opener.showStatus('" & msg & "');")
	End Sub

	Protected Sub AddErrorShowAlertScript(ByVal msg As String)
		AddScript("errorShowAlert", "window.opener.errorShowAlert('" & msg & "');")
	End Sub

	''' <summary>
	''' InitPage uses this to render PostAction empty; PreRender uses it for AddMode and noprompt.
	''' </summary>
	Protected Sub AddField(ByVal Key As String, Optional ByVal Value As String = "")
		RegisterHiddenField(Key, Value)
	End Sub
	' Encoded text for a table cell; a blank value gives a non-breaking space.
	Protected Function HtmlOrSpace(ByVal value As Object) As String
		Dim sValue As String = u.OverrideNull(value, "")
		If sValue.Length = 0 Then Return "&nbsp;"
		Return Server.HtmlEncode(sValue)
	End Function

	''' <summary>
	''' If an organizer zone is given and differs from the target, the time is first converted in
	''' the organizer's zone. The offset difference between the two zones, measured at
	''' daylightCheckDate, is then added. The 1900 sentinel means "use dteTime". If the delta is
	''' zero, or no organizer zone is given, conversion uses TimeZoneIndex alone. An unknown index
	''' returns dteTime unchanged.
	''' </summary>
	Function ToLocalTime(ByVal dteTime As DateTime, ByVal TimeZoneIndex As Integer, Optional ByVal organizerTimeZoneIndex As Integer = -1, Optional daylightCheckDate As DateTime = #1/1/1900 12:00:00 AM#) As DateTime
		Dim arrTimeZones() As Win32TimeZone
		Dim hmTimeZones As New Hashtable()
		Dim simpleTimeZone As Win32TimeZone
        Dim timeZoneDelta As TimeSpan

		If organizerTimeZoneIndex >= 0 And organizerTimeZoneIndex <> TimeZoneIndex Then
			If (daylightCheckDate = #1/1/1900 12:00:00 AM#) Then
				daylightCheckDate = dteTime
			End If
			' Delta is target offset minus organizer offset: with organizer +1:00 and target
			' -5:00, the organizer-local time is moved back six hours.
			timeZoneDelta = getTimeZoneDelta(daylightCheckDate, organizerTimeZoneIndex, TimeZoneIndex)
			If timeZoneDelta.Ticks <> 0 Then
				Return ToLocalTime(dteTime, organizerTimeZoneIndex).Add(timeZoneDelta)
			End If
		End If

		' The zone table is built once and kept in Application state keyed by Index; when indexes
		' repeat, the first zone listed wins. ToUTCTime, TimeZoneName and getTimeZoneDelta read
		' and fill the same table.
		If Application("TimeZones") Is Nothing Then
			arrTimeZones = TimeZones.GetTimeZones()
			For Each simpleTimeZone In arrTimeZones
				If Not hmTimeZones.ContainsKey(simpleTimeZone.Index) Then
					hmTimeZones.Add(simpleTimeZone.Index, simpleTimeZone)
				End If
			Next
			Application("TimeZones") = hmTimeZones
		Else
			hmTimeZones = CType(Application("TimeZones"), Hashtable)
		End If

		If hmTimeZones.ContainsKey(TimeZoneIndex) Then
			simpleTimeZone = CType(hmTimeZones(TimeZoneIndex), Win32TimeZone)
		Else
			Return dteTime
		End If

		ToLocalTime = simpleTimeZone.ToLocalTime(dteTime)
		simpleTimeZone = Nothing
	End Function

	''' <summary>
	''' Converts from the zone's local time to UTC; an index missing from the cached table returns
	''' the input unchanged.
	''' </summary>
	Function ToUTCTime(ByVal dteTime As DateTime, ByVal TimeZoneIndex As Integer) As DateTime
		Dim arrTimeZones() As Win32TimeZone
		Dim hmTimeZones As New Hashtable()
		Dim simpleTimeZone As Win32TimeZone

		If Application("TimeZones") Is Nothing Then
			arrTimeZones = TimeZones.GetTimeZones()
			For Each simpleTimeZone In arrTimeZones
				If Not hmTimeZones.ContainsKey(simpleTimeZone.Index) Then
					hmTimeZones.Add(simpleTimeZone.Index, simpleTimeZone)
				End If
			Next
			Application("TimeZones") = hmTimeZones
		Else
			hmTimeZones = CType(Application("TimeZones"), Hashtable)
		End If

		If hmTimeZones.ContainsKey(TimeZoneIndex) Then
			simpleTimeZone = CType(hmTimeZones(TimeZoneIndex), Win32TimeZone)
		Else
			Return dteTime
		End If

		' Whether daylight saving applies is decided from the input time itself, not from the
		' current date.
		ToUTCTime = simpleTimeZone.ToUniversalTime(dteTime, simpleTimeZone.IsDaylightSavingTime(dteTime))
		simpleTimeZone = Nothing
	End Function

	''' <summary>
	''' Gives "???" for an index not in the table. The name is picked for the server's current time,
	''' so whether it shows the standard or daylight name depends on today, not on any stored date.
	''' </summary>
	Function TimeZoneName(ByVal TimeZoneIndex As Integer) As String
		Dim arrTimeZones() As Win32TimeZone
		Dim hmTimeZones As New Hashtable()
		Dim simpleTimeZone As Win32TimeZone

		If Application("TimeZones") Is Nothing Then
			arrTimeZones = TimeZones.GetTimeZones()
			For Each simpleTimeZone In arrTimeZones
				If Not hmTimeZones.ContainsKey(simpleTimeZone.Index) Then
					hmTimeZones.Add(simpleTimeZone.Index, simpleTimeZone)
				End If
			Next
			Application("TimeZones") = hmTimeZones
		Else
			hmTimeZones = CType(Application("TimeZones"), Hashtable)
		End If

		If hmTimeZones.ContainsKey(TimeZoneIndex) Then
			simpleTimeZone = CType(hmTimeZones(TimeZoneIndex), Win32TimeZone)
		Else
			Return "???"
		End If

		TimeZoneName = simpleTimeZone.GetNameLocalTime(Now())
	End Function

	''' <summary>
	''' Returns zone 2's offset minus zone 1's offset. Each offset is daylight or standard,
	''' whichever applies to that zone on dte. Either index missing gives a zero span, which
	''' ToLocalTime treats as "no adjustment".
	''' </summary>
	Function getTimeZoneDelta(ByVal dte As DateTime, ByVal timeZoneIndex1 As Integer, ByVal timeZoneIndex2 As Integer) As TimeSpan
		Dim arrTimeZones() As Win32TimeZone
		Dim hmTimeZones As New Hashtable()
		Dim simpleTimeZone1 As Win32TimeZone
		Dim simpleTimeZone2 As Win32TimeZone
		Dim timeOffset1 As TimeSpan
		Dim timeOffset2 As TimeSpan

		If Application("TimeZones") Is Nothing Then
			arrTimeZones = TimeZones.GetTimeZones()
			For Each simpleTimeZone1 In arrTimeZones
				If Not hmTimeZones.ContainsKey(simpleTimeZone1.Index) Then
					hmTimeZones.Add(simpleTimeZone1.Index, simpleTimeZone1)
				End If
			Next
			Application("TimeZones") = hmTimeZones
		Else
			hmTimeZones = CType(Application("TimeZones"), Hashtable)
		End If

		If hmTimeZones.ContainsKey(timeZoneIndex1) Then
			simpleTimeZone1 = CType(hmTimeZones(timeZoneIndex1), Win32TimeZone)
		Else
			Return New TimeSpan(0)
		End If

		If hmTimeZones.ContainsKey(timeZoneIndex2) Then
			simpleTimeZone2 = CType(hmTimeZones(timeZoneIndex2), Win32TimeZone)
		Else
			Return New TimeSpan(0)
		End If

		If simpleTimeZone1.IsDaylightSavingTime(dte) Then
			timeOffset1 = simpleTimeZone1.DaylightOffset
		Else
			timeOffset1 = simpleTimeZone1.StandardOffset
		End If

		If simpleTimeZone2.IsDaylightSavingTime(dte) Then
			timeOffset2 = simpleTimeZone2.DaylightOffset
		Else
			timeOffset2 = simpleTimeZone2.StandardOffset
		End If

        ' For example, zone 1 resolving to +1:00 and zone 2 to -5:00 give -6:00; zones on
        ' different daylight rules can differ by an hour depending on dte.
        Return timeOffset2 - timeOffset1
	End Function

	''' <summary>
	''' Joins the short date and short time strings of the current culture and parses them back.
	''' Anything the short time format leaves out (such as seconds in most cultures) is lost.
	''' </summary>
	Function ConcatDateTime(ByVal DatePart As DateTime, ByVal TimePart As DateTime) As DateTime
		Dim sDatePart As String = u.OverrideBlank(DatePart.ToShortDateString())
		Dim sTimePart As String = u.OverrideBlank(TimePart.ToShortTimeString())
		If (sDatePart.Length > 0 And sTimePart.Length > 0) Then
			Return CType(sDatePart & " " & sTimePart, DateTime)
		End If
		Return DateTime.MinValue
	End Function

	''' <summary>
	''' Both strings must parse as dates; otherwise DateTime.MinValue is returned instead of
	''' throwing.
	''' </summary>
	Function ConcatDateTime(ByVal DatePart As String, ByVal TimePart As String) As DateTime
		If IsDate(DatePart) And IsDate(TimePart) Then
			Return ConcatDateTime(CType(DatePart, DateTime), CType(TimePart, DateTime))
		End If
		Return DateTime.MinValue
	End Function

	'management function to make sure session and other standard settings are set
	Protected Overridable Sub InitPage(Optional ByVal RightID As String = "", Optional ByVal authToken As String = "")
		Dim lUserKey As Long = 0
		Dim lCompanyKey As Long = 0

        ' View state is turned off for every page that calls InitPage.
        EnableViewState = False

		' Registration failure skips all user handling and goes to the registration page with the
		' error text.
		If ValidateRegistration() Then

			'capture the user agent
			Dim sUserAgent As String = Request.UserAgent

			' The token comes from the "a" request value (query, form, cookies or server
			' variables) or from authToken. It is stored back in the "a" cookie so later requests
			' carry it, and parseAuth fills the user and company keys from it.
			If u.OverrideNull(Request("a"), authToken).Length > 0 Then
				Dim auth As String = u.OverrideBlank(Request("a"), authToken)
				If auth.Length = 0 Then
					Response.Redirect(u.BuildLink(u.EndsWith(Request.ApplicationPath, "/") & "mobile/default.aspx", "LastPage=" & Replace(Request.RawUrl, "&", "|"), False))
				End If
				Response.Cookies("a").Value = auth
				u.parseAuth(auth, lUserKey, lCompanyKey)
			End If

			' Without a user key the request goes to the mobile login page. "&" in the current URL
			' is replaced by "|" so the whole URL travels as the single LastPage parameter.
			' Response.Redirect with one argument ends the request, so the code below does not
			' run.
			If lUserKey = 0 Then
                Response.Redirect(u.BuildLink(u.EndsWith(Request.ApplicationPath, "/") & "mobile/default.aspx", "LastPage=" & Replace(Request.RawUrl, "&", "|"), False))
			End If

			'load the session user
			s.Load("user", lUserKey)

			' An empty session for a known user is rebuilt from the stored login settings and then
			' loaded again.
			If s.Count() = 0 And lUserKey > 0 Then
				Dim oLogin As New GALTEVIO.Framework.CommonFunctions.Login(GALTEVIO.Modules.About.getVersion())
				oLogin.LoadSettings(lUserKey, False)
				s.Load("user", lUserKey)
			End If
			' Gives the utilities object the loaded session so its own calls see the current user.
			u.s = s

			' normally, RightID will be a DB right name. It can be a list, separated with pipes at which point
			' we will allow bypass if they have at least one of those rights
            If Len(RightID) > 0 Then
				If InStr(RightID, "|") <> 0 Then
					Dim a As String() = RightID.Split("|")
					Dim i As Int16
					Dim bHasRight As Boolean = False
					For i = 0 To a.Length - 1
						If s.Right(a(i)) Then
							bHasRight = True
						End If
					Next
					If Not bHasRight Then
						Response.Redirect(u.EndsWith(Request.ApplicationPath, "/") & "commonpages/norights.aspx")
					End If
				Else
					If Not s.Right(RightID) Then
						Response.Redirect(u.EndsWith(Request.ApplicationPath, "/") & "commonpages/norights.aspx")
					End If
				End If
			End If

			If s.ClientVendorLogin And Not ClientVendorAllowed Then
				Response.Redirect(u.EndsWith(Request.ApplicationPath, "/") & "commonpages/norights.aspx")
			End If

			' A session still empty after the reload also goes to login; otherwise the theme and a
			' company-specific stylesheet URL are set.
			If s.Count() = 0 Then
				Response.Redirect(u.BuildLink(u.EndsWith(Request.ApplicationPath, "/") & "mobile/default.aspx", "LastPage=" & Replace(Request.RawUrl, "&", "|"), False))
			Else
				mlTheme = s.Theme
				msStyle = "../styles.aspx?CK=" & s.CompanyKey
			End If

            'check for postActions
            msPostAction = u.OverrideBlank(Request.Form("PostAction"))
            ' The posted "True"/"False" text becomes a Boolean here, and PreRender writes it back
            ' the same way.
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
            AddField("PostAction", "")

			If UsingCalendar Then
                Dim sFormat As String = u.CalControlDateFormat()
                ' The format goes into a begin block so CAL_INIT is set before the calendar
                ' markup. The secondary format is the same with every "Y" lowercased; for example
                ' "MM/dd/YYYY" becomes "MM/dd/yyyy".
                AddBeginScript("dteexp", "CAL_INIT.dataformat = '" & sFormat & "';" & "CAL_INIT.secondarydataformat = '" & u.Replace(sFormat, "Y", "y") & "';")
				' Runs as a startup script so every calendar declared in the form exists before
				' create() is called.
				AddScript("dteiterate", "for (var n = 0; n < A_CALENDARS.length; n++) {A_CALENDARS[n].create();}")
			End If
		Else
			Response.Redirect(u.EndsWith(Request.ApplicationPath, "/") & "registration.aspx?RegistrationError=" & msRegistrationError)
			Response.End()
		End If
	End Sub

	''' <summary>
	''' Without ForceQS, a post-back reads only Request.Form(Key). ForceQS makes post-backs use the
	''' QS token or query string as well. For example, a GET of "?ProjectKey=5" with no QS token
	''' returns "5" while DualModeQS is True.
	''' </summary>
	Protected Function QS(ByVal Key As String, Optional ByVal ForceQS As Boolean = False) As String
		If ForceQS Then
			If mhQS Is Nothing Then
				BuildQS()
			End If
            If DualModeQS Then
                If mbUseQS Then
                    Return u.OverrideBlank(mhQS(Key))
                Else
                    Return u.OverrideBlank(Request.QueryString(Key))
                End If
            Else
				Return u.OverrideBlank(mhQS(Key))
			End If
		Else
            ' On post-back, values come from posted form fields, so pages must repost any keys
            ' they need.
            If IsPostBack Then
                Return u.OverrideBlank(Request.Form(Key))
            End If
            If mhQS Is Nothing Then
                BuildQS()
            End If
            If DualModeQS Then
                If mbUseQS Then
                    Return u.OverrideBlank(mhQS(Key))
                Else
                    Return u.OverrideBlank(Request.QueryString(Key))
                End If
            Else
                Return u.OverrideBlank(mhQS(Key))
            End If
        End If
	End Function

    ''' <summary>
    ''' Reads QS from the form on post-back and from the query string otherwise, so pages must carry
    ''' the token in a form field to keep it across posts.
    ''' </summary>
    Private Sub BuildQS()
        mhQS = New Hashtable()

        Dim sQS As String
        If IsPostBack Then
            sQS = u.OverrideBlank(Request.Form("QS"))
        Else
            sQS = u.OverrideBlank(Request.QueryString("QS"))
        End If

        If Len(sQS) > 0 Then
            mbUseQS = True
            ' build the querystring
            Dim sData As String = u.Decrypt(sQS, True)
            If sData.Length > 0 Then
                Dim a As String() = sData.Split("&")
                Dim i As Int16
                For i = 0 To a.Length - 1
                    ' This local s is a string that hides the session field of the same name
                    ' inside the loop.
                    Dim s As String = u.OverrideBlank(a(i))
                    Dim n As Long = InStr(s, "=")
                    If n > 0 Then
                        ' If a key repeats, the first value is kept; pieces without "=" are
                        ' ignored.
                        If Not mhQS.Contains(Left(s, n - 1)) Then
                            mhQS.Add(Left(s, n - 1), Replace(Mid(s, n + 1), "|", "&")) 'convert to hashtable
                        End If
                    End If
                Next
            Else
                mbUseQS = False
            End If
        Else
            mbUseQS = False
        End If
	End Sub

    ''' <summary>
    ''' A non-empty cached AppRegistrationKey returns True at once, so the full check runs only
    ''' until a result is cached. The decrypted key holds pipe-separated fields: machine name,
    ''' maximum users, company count, subscription flag (1 means subscription) and stop date.
    ''' </summary>
    Function ValidateRegistration() As Boolean
        Try

            Dim bSubscription As Boolean
            If Len(Application("AppRegistrationKey")) > 0 Then Return True
            ' A development install is marked registered with no user limit (-1) and skips every
            ' other check.
            If u.GetAppSetting("InstallLocation") = "Development" Then
                Application.Lock()
                Application("AppRegistrationKey") = "REGISTERED"
                Application("MaxUserCount") = -1
                Application.UnLock()

                Return True
            End If

            Dim e As New Encryptor()
            Dim sReg As String = e.Decrypt(u.GetAppSetting("RegistrationKey"), "<registration-passphrase>")
            Dim n As Int16
            Dim nMaxUserCount As Int16 = -1
            ' An empty decryption result or a key without any "|" is rejected as invalid.
            If sReg.Length = 0 Then
                msRegistrationError = "Invalid Registration Code"
                Return False
            End If
            n = InStr(sReg, "|")
            If n = 0 Then
                msRegistrationError = "Invalid Registration Code"
                Return False
            End If

            Dim bOK As Boolean = True
            Dim a As String() = sReg.Split("|")
            If a.Length >= 4 Then
                If CType(a(3), Integer) = 1 Then
                    bSubscription = True
                Else
                    bSubscription = False
                End If
            End If

            Dim sRegDate As String
            Dim dtRegDate As DateTime
            ' A missing or empty stop date means yesterday for a subscription, which forces the
            ' server check below, and ten years ahead otherwise. A non-date value fails.
            If a.Length >= 5 Then
                sRegDate = a(4)
                If sRegDate.Length = 0 Then
                    If bSubscription Then
                        dtRegDate = Now().AddDays(-1)
                    Else
                        dtRegDate = Now.AddYears(10)
                    End If
                ElseIf Not IsDate(sRegDate) Then
                    msRegistrationError = "Invalid Stop Date"
                    Return False
                Else
                    dtRegDate = CType(sRegDate, DateTime)
                End If
            Else
                If bSubscription Then
                    dtRegDate = Now().AddDays(-1)
                Else
                    dtRegDate = Now.AddYears(10)
                End If
            End If

            ' A subscription is checked with the admin server from five days before its stop date
            ' onward, including after the date has passed.
            If bSubscription Then
                'If its a subscription and is within 5 days of the registered date then we check on the admin servers
                If Now() >= dtRegDate.AddDays(-5) Then
                    Try
                        Dim xml As New Chilkat.Xml()
                        Dim ReqDoc As New Chilkat.Xml()
                        ReqDoc.LoadXml("<Request></Request>")
                        ReqDoc.AddAttribute("Action", "ValidateSubscription")

                        If IsNothing(ReqDoc) Then
                            LogError("1 Request is Nothing")
                        End If

                        If IsNothing(u.GetAppSetting("InstallLocation")) Then
                            LogError("2 Location is Nothing")
                        End If

                        ' The request carries the install location as SiteID; the server signals
                        ' an error by returning any child elements.
                        ReqDoc.NewChild2("SiteID", u.GetAppSetting("InstallLocation"))

                        Try
                            xml.LoadXml(HTTPService.Send("http://admin.product.example/services.aspx", "xml=" & ReqDoc.GetXml(), HTTPService.HTTPMethod.HTTP_POST))

                            If (IsNothing(xml)) Then
                                LogError("3 Not able to make Request " & vbCrLf & ReqDoc.LastErrorText)
                                msRegistrationError = "Unable to connect to the Creative Manager Admin server."
                                bOK = False
                            Else
                                If xml.NumChildren > 0 Then
                                    LogError(xml.GetXml())
                                    msRegistrationError = xml.GetXml()
                                    bOK = False
                                Else
                                    ' On success the stop date becomes the later of the old date
                                    ' and now, plus 30 days. For example, a date three days past
                                    ' becomes today plus 30. The key is then rebuilt from the
                                    ' first three fields, the subscription flag and the new date.
                                    If dtRegDate < Now() Then
                                        dtRegDate = Now()
                                    End If
                                    dtRegDate = dtRegDate.AddDays(30)
                                    sReg = ""
                                    Dim i As Integer
                                    For i = 0 To 2
                                        If sReg.Length > 0 Then sReg = sReg & "|"
                                        sReg = sReg & a(i)
                                    Next

                                    If bSubscription Then
                                        sReg = u.EndsWith(sReg, "|") & "1"
                                    Else
                                        sReg = u.EndsWith(sReg, "|") & "0"
                                    End If

                                    sReg = u.EndsWith(sReg, "|") & dtRegDate.ToShortDateString()

                                    Try
                                        ' The renewed key is encrypted and written over the
                                        ' RegistrationKey setting in web.config. ASP.NET restarts
                                        ' the application when that file changes. Any failure here
                                        ' is swallowed and validation continues with the new date.
                                        Dim sConfigFile As String = u.EndsWith(u.MapPath("../"), "\") & "web.config"

                                        If u.FileExists(sConfigFile) Then
                                            Dim xml2 As New XmlDocument()
                                            xml2.Load(sConfigFile)
                                            Dim xmlAppSettings As XmlNode = xml2.GetElementsByTagName("appSettings").Item(0)
                                            Dim xmlListAppSettings As XmlNodeList = xmlAppSettings.ChildNodes()
                                            Dim xmlNodeAppSetting As XmlNode
                                            For i = 0 To xmlListAppSettings.Count
                                                xmlNodeAppSetting = xmlListAppSettings(i)
                                                If Not IsNothing(xmlNodeAppSetting) Then
                                                    If xmlNodeAppSetting.Name = "add" Then
                                                        Dim key As String = u.XMLGetAttrValue(xmlNodeAppSetting, "key")
                                                        If key = "RegistrationKey" Then
                                                            xmlNodeAppSetting.Attributes.RemoveNamedItem("value")
                                                            u.XMLSetAttrValue(xml2, xmlNodeAppSetting, "value", e.Encrypt(sReg, "<registration-passphrase>"))
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            xml2.Save(sConfigFile)
                                        End If
                                    Catch exUpdate As Exception
                                    End Try

                                    nMaxUserCount = -1
                                End If
                            End If

                        Catch ex As Exception
                            ' A failed request fails validation unless the key has exactly five
                            ' fields with a non-empty stop date; then it passes with no user
                            ' limit.
                            LogError("Request Error:" & ex.Message)
                            msRegistrationError = "Unable to connect to the Creative Manager Admin server."
                            bOK = False
                            If a.Length = 5 Then
                                If a(4).Length > 0 Then
                                    nMaxUserCount = -1
                                    bOK = True
                                End If
                            End If
                        End Try
                    Catch ex As Exception
                        msRegistrationError = "Unable to connect to the Creative Manager Admin server."
                        LogError(ex.Message & ex.StackTrace)
                        bOK = False
                    End Try
                End If
            End If



			'validate the date
			If Now() > dtRegDate Then
				Application.Lock()
				Application("AppRegistrationKey") = ""
				Application("MaxUserCount") = 0
				Application.UnLock()
				msRegistrationError = "You have exceeded the stop working date of: " & dtRegDate.ToShortDateString()
                Return False
			End If

			' The first field must equal the server's machine name, compared without case.
			If Server.MachineName.ToUpper = a(0).ToUpper Then
				' validate company count
				Dim nCompanyCount As Int16
				' A two-field key allows one company. A count of 0 or less skips the company
				' check, which counts companies with no owner company.
				If a.Length = 2 Then
					nCompanyCount = 1
				Else
					nCompanyCount = CShort(a(2))
				End If
				If nCompanyCount > 0 Then
					d.RemoveParameters()
					Dim dRowX As DataRow = d.ExecuteDataRow(CommandType.Text, "Select Count(*) as CompCount from tCompany Where OwnerCompanyKey IS NULL")
                    If u.OverrideNull(dRowX("CompCount"), 0L) > nCompanyCount Then
						msRegistrationError = "You have exceeded your maximum company count of: " & nCompanyCount
                        bOK = False
                    End If
                End If

				' validate user count
				If CType(a(1), Integer) > -1 Then
					d.RemoveParameters()
					Dim dRowX As DataRow = d.ExecuteDataRow(CommandType.Text, "Select Count(*) as CompCount from tUser Where UserID is not null and Active = 1 and ISNULL(ClientVendorLogin, 0) = 0")
					If Not u.OverrideNull(dRowX("CompCount"), 0L) > u.OverrideBlank(a(1), 0L) Then
                        nMaxUserCount = u.OverrideBlank(a(1), 0L)
                    Else
                        msRegistrationError = "You have exceeded your max user count of: " & u.OverrideBlank(a(1), 0L)
                        bOK = False
                    End If
                End If
            Else
                msRegistrationError = "The Machine ID does not match the registration key."
                bOK = False
            End If

            ' The optional UserLevels setting decrypts to "level:max" pairs separated by "|". Each
            ' level's active user count must not exceed its max.
            Dim sUserLevelRights As String = e.Decrypt(u.GetAppSetting("UserLevels"), "<registration-passphrase>")
            If sUserLevelRights.Length() > 0 Then
                Dim a2 As String() = sUserLevelRights.Split("|")
                ' This loop variable s is a string and hides the session field.
                For Each s As String In a2
                    Dim a3 As String() = s.Split(":")
                    Dim nRightLevel As Int16 = u.OverrideBlank(a3(0), 0L)
                    Dim nMaxUserLevelCount As Long = u.OverrideBlank(a3(1), 0L)
                    d.RemoveParameters()
                    Dim dRowX As DataRow = d.ExecuteDataRow(CommandType.Text, "Select Count(*) as CompCount from tUser Where UserID is not null and Active = 1 and ISNULL(ClientVendorLogin, 0) = 0 and RightLevel = " & nRightLevel)
                    If nMaxUserLevelCount < u.OverrideNull(dRowX("CompCount"), 0L) Then
                        msRegistrationError = "You have exceeded the max users at Level " & nRightLevel & " of: " & nMaxUserLevelCount
                        bOK = False
                    End If
                Next
            End If

            ' Success caches the registration and the user limit for later requests; any failure
            ' clears both so the next request checks again.
            If bOK Then
                Application.Lock()
                Application("AppRegistrationKey") = "REGISTERED"
                Application("MaxUserCount") = nMaxUserCount
                Application.UnLock()
                Return True
            End If

            Application.Lock()
            Application("AppRegistrationKey") = ""
            Application("MaxUserCount") = 0
            Application.UnLock()

            Return False
        Catch ex As Exception
            ' An unexpected exception is logged and fails validation without changing the cached
            ' values.
            LogError(ex.Message & ex.StackTrace)
            Return False

        End Try

	End Function

	''' <summary>
	''' Resolves the current project and returns its row, which is also left in the row field.
	''' Posting "GO" looks the project up by the number in the PN form field. Otherwise the key
	''' comes from QS, then from the session. The chosen key and number are saved to the session at
	''' the end.
	''' </summary>
	Public Function SetProject(Optional ByVal FallbackPage As String = "", Optional ByVal ShowProjectLookup As Boolean = True) As DataRow
		GetButton("Save")
		If msCommandButton = "GO" Then
			s.SetValue("TaskView_Collapsed", "")
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, u.OverrideBlank(Request.Form("PN")))
			row = d.ExecuteDataRow("sptProjectGetByNumber")
			If d.Populated Then
				glProjectKey = CType(row("ProjectKey"), Long)
				gsProjectName = u.OverrideNull(row("ProjectName"))
				gsProjectNumber = row("ProjectNumber")
                ' When a fallback page is given and the looked-up project differs from the
                ' ProjectKey in QS, the page reloads at FallbackPage with the new key.
                If FallbackPage.Length > 0 And glProjectKey <> u.OverrideBlank(QS("ProjectKey"), 0L) Then
                    Response.Redirect(u.BuildLink(FallbackPage, "ProjectKey=" & glProjectKey))
                End If
                With ctlFormTabs
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Project
                    .Theme = mlTheme
                    .ProjectNumber = gsProjectNumber
                    .AddCrumb(gsProjectName)
                End With
            Else
                ' An unknown project number sends the user to the project list with the number
                ' they typed.
                Response.Redirect(u.BuildLink("../project/projects.aspx", "PN=" & u.OverrideBlank(Request.Form("PN"))))
            End If
		Else
				glProjectKey = u.OverrideBlank(QS("ProjectKey"), 0L)
				' With no key in QS or session, users with adminCreateProject go to the project
				' list and others to the dashboard.
				If glProjectKey = 0 Then
					If s.ProjectKey = 0 Then
						If s.Right("adminCreateProject") Then
                            Response.Redirect("../project/projects.aspx")
                        Else
                            Response.Redirect("../commonpages/dashboard_c.aspx")
                        End If
					Else
						glProjectKey = s.ProjectKey
					End If
				ElseIf glProjectKey <> s.ProjectKey Then
					s.SetValue("TaskView_Collapsed", "")
				End If

				d.RemoveParameters()
				d.AddParameter("@ProjectKey", SqlDbType.Int, glProjectKey)
				d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
                d.AddParameter("@Administrator", SqlDbType.TinyInt, s.Session("LoggedAdministrator", 0L))
                row = d.ExecuteDataRow("sptProjectGetWithRights")
				If d.Populated Then
                    ' A project from another company is not shown; the user goes back to the
                    ' project list.
                    If s.CompanyKey <> row("CompanyKey") Then
                        Response.Redirect("../project/projects.aspx")
                    Else
                        gsProjectName = u.OverrideNull(row("ProjectName"))
                        gsProjectNumber = row("ProjectNumber")
                        If ShowProjectLookup Then
                            With ctlFormTabs
                                .CCSection = GALTEVIO.Framework.Controls.CCSection.Project
                                .Theme = mlTheme
                                .ProjectNumber = gsProjectNumber
                                .AddCrumb(gsProjectName)
                            End With
                        End If
                    End If
				Else
                    Response.Redirect("../project/projects.aspx")
                End If
		End If
		s.SetValue("ProjectKey", glProjectKey)
		s.SetValue("ProjectNumber", gsProjectNumber)
		s.Save()
		Return row
	End Function

	''' <summary>
	''' Loads the shared header user control with view state off and adds it to the Header
	''' placeholder, which must be assigned before this call.
	''' </summary>
	Protected Sub LoadProjectHeader(ByVal PageID As String, Optional ByVal bIsClient As Boolean = False, Optional ByVal HelpPath As String = "")

		Dim h As Modules.CommonPages.header = LoadControl("../commonpages/header.ascx")
		h.EnableViewState = False
		Header.Controls.Add(h)

	End Sub

    ''' <summary>
    ''' Runs for every page. It renders AddMode, moves collected errors into the error box, and adds
    ''' a hidden noprompt=1 field when no upper button has the value "Save". Errors in the button
    ''' scan are swallowed.
    ''' </summary>
    Protected Overridable Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        AddField("AddMode", CType(mbAddMode, String))
        If u.ErrorCount > 0 And Not ctlErrorBox Is Nothing Then
            ctlErrorBox.AddError(u.ErrorGetHTML())
        End If
        Try
            If Not IsNothing(ctlFormButtons) Then
                Dim bFoundSave As Boolean = False
                If Not IsNothing(ctlFormButtons.Buttons) Then
                    Dim bcs As FormButtons.ButtonSettings
                    For j As Integer = 0 To ctlFormButtons.Buttons.Count - 1
                        bcs = CType(ctlFormButtons.Buttons.Item(j), FormButtons.ButtonSettings)
                        If Trim(bcs.Value) = "Save" Then
                            bFoundSave = True
                        End If
                    Next
                End If
                If Not bFoundSave Then
                    AddField("noprompt", CType(1, String))
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing unless the SendErrorReports setting is non-empty. It does not clear the server
    ''' error, so ASP.NET's normal error handling still follows.
    ''' </summary>
    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
        Dim objErr As Exception = Server.GetLastError()
        Dim sMsg As String
        Dim sInstallLocation As String = u.GetAppSetting("InstallLocation")
        If u.OverrideBlank(u.GetAppSetting("SendErrorReports")).Length = 0 Then Return
        Try
            sMsg = sMsg & "Location: " & sInstallLocation & vbCrLf
            sMsg = sMsg & "DLL Version: " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() & vbCrLf
            sMsg = sMsg & "Message: " & objErr.Message & vbCrLf
            sMsg = sMsg & "Time: " & Now() & vbCrLf
            sMsg = sMsg & "Base Stack: " & objErr.StackTrace & vbCrLf
            ' URL, form body, referrer and the pending SQL parameters of d are included to help
            ' reproduce the failing request.
            sMsg = sMsg & "Query String: " & System.Web.HttpContext.Current.Request.Url.ToString() & vbCrLf
            sMsg = sMsg & "Form: " & System.Web.HttpContext.Current.Request.Form.ToString() & vbCrLf
            If Not IsNothing(Request.UrlReferrer) Then
                sMsg = sMsg & "Referrer: " & Request.UrlReferrer.PathAndQuery & vbCrLf
            End If

            If Not d Is Nothing Then
                If d.Parameters.Count > 0 Then
                    sMsg &= "Parameters:" & vbCrLf
                    Dim p As SqlClient.SqlParameter
                    For Each p In d.Parameters
                        sMsg &= p.ParameterName & ": " & p.Value & vbCrLf
                    Next
                End If
            End If
        Catch ex2 As Exception
        End Try


        ' These lines run outside the try block, after the parameter listing.
        sMsg &= vbCrLf & "Command Text: " & d.CommandText
        sMsg &= vbCrLf & "Company Key: " & s.CompanyKey
        sMsg &= vbCrLf & "User Key: " & s.UserKey
        sMsg &= vbCrLf & "User ID: " & s.Session("LoggedUserID")
        sMsg &= vbCrLf & "Company Name: " & s.Session("LoggedCompanyName")
        sMsg &= vbCrLf & "User Name: " & s.UserName
        sMsg &= vbCrLf & "Email: " & s.UserEmail & vbCrLf

        ' In development the report is written into the response. Elsewhere it is appended to
        ' Errors.wjlog in the parent folder and e-mailed, and any file errors are added to the
        ' message.
        If sInstallLocation = "Development" Then
            Response.Write(sMsg)
        Else
            Try
                Dim sw As New StreamWriter(u.EndsWith(Server.MapPath("../"), "\") & "Errors.wjlog", True)
                Try
                    sw.WriteLine(sMsg)
                    sw.Close()
                Catch exx As Exception
                    sMsg &= exx.Message
                Finally
                    sw = Nothing
                End Try
                sMsg &= Request.ApplicationPath
            Catch sx As Exception
                sMsg &= sx.Message
            End Try


            Dim sEmail = "error.reports@support.example"
            If sEmail.Length > 0 Then
                Dim smtp As New GALTEVIO.Framework.SMTP(s.CompanyKey)
                With smtp
                    .AddTo("systemerrors@support.example")
                    .Subject = "System Error: " & sInstallLocation
                    .Body = sMsg
                    .From = "system@product.example"
                    .SendMail()
                End With
            End If
        End If
    End Sub

	''' <summary>
	''' Appends a timestamped line to Errors.wjlog in the parent folder. If that file cannot be
	''' opened, it uses the current folder.
	''' </summary>
	Protected Sub LogError(ByVal msg As String)
		Dim sw As StreamWriter
		Try
            sw = New StreamWriter(u.EndsWith(Server.MapPath("../"), "\") & "Errors.wjlog", True)
        Catch
            sw = New StreamWriter(u.EndsWith(Server.MapPath("./"), "\") & "Errors.wjlog", True)
		End Try
		Try
			sw.WriteLine(Now.ToString() & " " & msg)
			sw.Close()
		Finally
			sw = Nothing
		End Try
	End Sub

	''' <summary>
	''' True if the company has the lab or the session holds a true LAB_&lt;id&gt; flag. VB's Or
	''' evaluates both sides, so f.hasLab is always called.
	''' </summary>
	Protected Function hasLab(ByVal labID As String) As Boolean
		Return f.hasLab(s.CompanyKey, labID) Or u.OverrideBlank(u.DBBool(s.Session("LAB_" & labID)), False)
	End Function

	''' <summary>
	''' Saves the session before releasing the helpers. Every helper field is Nothing afterwards, so
	''' no code may use d, u, s or f past this point.
	''' </summary>
	Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
		s.Save()
		d.Dispose()
		f.Dispose()
		d = Nothing
		u = Nothing
		s = Nothing
		f = Nothing

	End Sub

	''' <summary>
	''' Each call gives the next calendar index starting at 0 and returns what u.ShowCal builds;
	''' pages using it should set UsingCalendar so InitPage registers the calendar scripts.
	''' </summary>
	Function ShowCal(ByVal sTextbox As String)
		miCalendarIndex += 1
		Return u.ShowCal(miCalendarIndex, sTextbox, "CAL_INIT")
	End Function

	''' <summary>
	''' This and the wrappers below pass straight to RemoteObjectRequest, using "table" as the
	''' default table name.
	''' </summary>
	Protected Function getDataTable(ByVal response As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal tableName As String = "table") As DataTable
		Return RemoteObjectRequest.getDataTable(response, tableName)
	End Function

	Protected Function getDataRow(ByVal response As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal tableName As String = "table") As DataRow
		Return RemoteObjectRequest.getDataRow(response, tableName)
	End Function

	Protected Function getASObjectFromFirstRow(ByVal response As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal tableName As String = "table") As com.TheSilentGroup.Fluorine.ASObject
		Return RemoteObjectRequest.getASObjectFromFirstRow(response, tableName)
	End Function

	Protected Function getArrayFromDataTable(ByVal dt As DataTable) As Array
		Return RemoteObjectRequest.getArrayFromDataTable(dt)
	End Function

	Protected Function getArrayFromDataTable(ByVal response As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal tableName As String = "table") As Array
		Return RemoteObjectRequest.getArrayFromDataTable(response, tableName)
	End Function

	Protected Function responseErrorsExist(ByVal response As com.TheSilentGroup.Fluorine.ASObject) As Boolean
		Return RemoteObjectRequest.responseErrorsExist(response)
	End Function

	Protected Function getResponseErrorMessage(ByVal response As com.TheSilentGroup.Fluorine.ASObject) As String
		Return RemoteObjectRequest.getResponseErrorMessage(response)
	End Function

	Protected Function getASObjectFromDataRow(ByVal row As DataRow) As com.TheSilentGroup.Fluorine.ASObject
		Return RemoteObjectRequest.getASObjectFromDataRow(row)
	End Function

	Protected Function getASObjectFromDataRow(ByVal tbl As DataTable) As com.TheSilentGroup.Fluorine.ASObject
		Return RemoteObjectRequest.getASObjectFromDataRow(tbl)
	End Function

	Protected Function getASObjectFromDataRows(ByVal listOfRows As ArrayList) As com.TheSilentGroup.Fluorine.ASObject
		Return RemoteObjectRequest.getASObjectFromDataRows(listOfRows)
	End Function

End Class
End Namespace
