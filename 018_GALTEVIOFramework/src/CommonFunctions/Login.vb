' Handles the remote login calls: signing in, changing or resetting a password, and loading
' per-user session data such as the culture, lab flags and pending system messages. login checks
' registration and credentials, then LoadSettings copies the user's record and the company
' preferences into the shared DBSession s. LoadSettings then hands off to LoadSecurity, which
' writes a separate "rights" session. Password reset takes two calls: the first stores a SHA-256
' hash of a random token and emails a link carrying the raw token, and the second finds the stored
' hash and sets the new password. Authenticated calls pass True to initRequest and return its
' response unchanged when that check fails.
Option Explicit On
Imports System.Security.Cryptography
Imports System.BitConverter
Imports System.Text
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace CommonFunctions
<ServerOnly()>  _
Public Class Login
    Inherits RemoteObjectHandler
    ''' <summary>
    ''' Session that LoadSettings fills and saves and that LoadSecurity reads from; it is public, so
    ''' callers can read the loaded values after login.
    ''' </summary>
    Public s As DBSession = New DBSession
    Protected msLogoImage As String
    Protected mlRequestCompanyKey As Long
    Protected msRequestColor As String
    Protected msUserID As String
    Protected msPassword As String
    Protected msNewPassword As String
    Protected msConfirmPassword As String
    ''' <summary>
    ''' Set by login and SavePassword from the looked-up user; LoadSettings uses this field, not its
    ''' UserKey argument, to build the authentication token and the encrypted key it returns, so it
    ''' must be set before LoadSettings runs.
    ''' </summary>
    Public mlUserKey As Long
    Protected msErrorReturnPage As String
    Protected msErrStr As String = ""
    Private mbAdmin As Boolean
    Private mbClientLogin As Boolean
    Private mlSecurityGroupKey As Long
    Private mlIconHeight, mlIconPaddingRight, mlIconWidth As Short
    Protected mbLostSession As Boolean
    ''' <summary>
    ''' Cleared at the start of login and SavePassword, and set to 2 when SavePassword finds no
    ''' password.
    ''' </summary>
    Protected mlErr As Short = 0
    Protected miIsLogin As Integer = 1
    Private msCustomizations As String
    ''' <summary>
    ''' Passed to validateLogin during login; it stays an empty string when the parameterless
    ''' constructor is used.
    ''' </summary>
    Private version As String = ""

    Public Sub New(ByVal version As String)
        Me.version = version
    End Sub
    Public Sub New()

    End Sub

    Public Function loadSession(request As ASObject) As ASObject
        ' Any exception in the steps below is logged and turned into one generic error, but the
        ' method still stamps the end time and returns the response.
        Try
            If Not (initRequest(request, True)) Then Return response

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            ' All session rows for the current user go back to the client under "sessions".
            Dim tbl = d.ExecuteDataTable("sptSessionGetAll")
            CType(data, Hashtable).Add("sessions", tbl)

            ' This local DBSession hides the field s, so the culture and portal query string come
            ' from a freshly loaded copy of the user's session, not from whatever LoadSettings
            ' left in the field.
            Dim s As DBSession = New DBSession()
            s.Load("user", userKey)

            CType(data, Hashtable).Add("culture", loadCulture(s.Culture))
            loadLabs()

            CType(data, Hashtable)("IdleLogout") = u.OverrideBlank(f.GetPreference(companyKey, "IdleLogout"), 0, "")

            ' Builds the portal query string from stored session values, for example
            ' "SiteID=…&CompanyKey=5&UserKey=42&UserID=jdoe&…", and passes it through EncryptQS
            ' before sending it as "portalQS".
            Dim qs As String = "SiteID=" & u.GetAppSetting("InstallLocation")
            qs &= "&CompanyKey=" & s.CompanyKey
            qs &= "&UserKey=" & s.UserKey
            qs &= "&UserID=" & s.Session("LoggedUserID")
            qs &= "&FirstName=" & s.Session("LoggedFirstName")
            qs &= "&LastName=" & s.Session("LoggedLastName")
            qs &= "&Email=" & s.Session("LoggedEmail")
            qs &= "&Admin=" & s.Session("LoggedAdministrator")
            CType(data, Hashtable).Add("portalQS", u.EncryptQS(qs))
        Catch ex As Exception
            u.logError(ex.Message)
            appendError("An error occurred while loading the session")
        End Try
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Rebuilds only the "labs" entry so the client can refresh lab flags without reloading the
    ''' whole session.
    ''' </summary>
    Public Function reloadLabs(request As ASObject) As ASObject
        If Not (initRequest(request, True)) Then Return response
        loadLabs()
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds a map from LabID to HasLab for the company, with 0 passed as the fallback for a null
    ''' HasLab. Hashtable.Add throws on a duplicate key, so two rows with the same LabID, or a
    ''' second call within one request, would raise an exception.
    ''' </summary>
    Private Sub loadLabs()
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        dt = d.ExecuteDataTable("sptLabGetCompanyList")
        Dim o = New ASObject
        If d.Populated Then
            For Each row As DataRow In dt.Rows
                CType(o, Hashtable).Add(row("LabID"), u.OverrideNull(row("HasLab"), 0))
            Next
        End If
        CType(data, Hashtable).Add("labs", o)
    End Sub
    Public Function getCulture(request As ASObject) As ASObject
        If Not (initRequest(request, True)) Then Return response
        ' The culture index comes from the "cultureIndex" parameter, with 1033 as the fallback
        ' argument.
        CType(data, Hashtable).Add("culture", loadCulture(u.OverrideBlank(CType(parms, Hashtable)("cultureIndex"), 1033, "")))
        Return setResponse()
    End Function
    ''' <summary>
    ''' Flattens a culture's date and number formatting into a flat object so the client can format
    ''' values the same way the server does. Name arrays are joined with "|".
    ''' DateTimeFormatInfo.MonthNames has 13 entries, and the last one is empty in most cultures, so
    ''' LongMonthNames ends with a trailing "|" after the twelfth month.
    ''' </summary>
    Public Function loadCulture(ByVal cultureIndex As Integer) As ASObject
        Dim o As ASObject = New ASObject
        ' u.ci turns the integer index into the CultureInfo that every value below is read from.
        Dim ci As System.Globalization.CultureInfo = u.ci(cultureIndex)
        CType(o, Hashtable).Add("ShortDayNames", Join(ci.DateTimeFormat.AbbreviatedDayNames, "|"))
        CType(o, Hashtable).Add("LongDayNames", Join(ci.DateTimeFormat.DayNames, "|"))
        CType(o, Hashtable).Add("ShortMonthNames", Join(ci.DateTimeFormat.AbbreviatedMonthNames, "|"))
        CType(o, Hashtable).Add("LongMonthNames", Join(ci.DateTimeFormat.MonthNames, "|"))
        CType(o, Hashtable).Add("AMDesignator", ci.DateTimeFormat.AMDesignator)
        CType(o, Hashtable).Add("PMDesignator", ci.DateTimeFormat.PMDesignator)
        CType(o, Hashtable).Add("DateSeparator", ci.DateTimeFormat.DateSeparator)
        CType(o, Hashtable).Add("TimeSeparator", ci.DateTimeFormat.TimeSeparator)
        CType(o, Hashtable).Add("ShortDatePattern", ci.DateTimeFormat.ShortDatePattern)
        CType(o, Hashtable).Add("LongDatePattern", ci.DateTimeFormat.LongDatePattern)
        CType(o, Hashtable).Add("ShortTimePattern", ci.DateTimeFormat.ShortTimePattern)
        CType(o, Hashtable).Add("LongTimePattern", ci.DateTimeFormat.LongTimePattern)
        CType(o, Hashtable).Add("CurrencyDecimalDigits", ci.NumberFormat.CurrencyDecimalDigits)
        CType(o, Hashtable).Add("CurrencyDecimalSeparator", ci.NumberFormat.CurrencyDecimalSeparator)
        CType(o, Hashtable).Add("CurrencyGroupSeparator", ci.NumberFormat.CurrencyGroupSeparator)
        CType(o, Hashtable).Add("CurrencyNegativePattern", ci.NumberFormat.CurrencyNegativePattern)
        CType(o, Hashtable).Add("CurrencyPositivePattern", ci.NumberFormat.CurrencyPositivePattern)
        CType(o, Hashtable).Add("CurrencySymbol", ci.NumberFormat.CurrencySymbol)
        CType(o, Hashtable).Add("NegativeSign", ci.NumberFormat.NegativeSign)
        CType(o, Hashtable).Add("NumberDecimalDigits", ci.NumberFormat.NumberDecimalDigits)
        CType(o, Hashtable).Add("NumberDecimalSeparator", ci.NumberFormat.NumberDecimalSeparator)
        CType(o, Hashtable).Add("NumberGroupSeparator", ci.NumberFormat.NumberGroupSeparator)
        CType(o, Hashtable).Add("NumberNegativePattern", ci.NumberFormat.NumberNegativePattern)
        Return o
    End Function
    ''' <summary>
    ''' Signs a user in. Data always carries ErrorString and ErrorCode; 0 means success and 99 means
    ''' the registration check failed. On success LoadSettings fills the session and adds the token
    ''' fields. On failure the error fields and password requirements returned by validateLogin are
    ''' copied across.
    ''' </summary>
    Public Function login(request As ASObject) As ASObject
        initRequest(request)
        Dim AppAlias As String = ""
        mlErr = 0
        CType(data, Hashtable)("ErrorString") = ""
        CType(data, Hashtable)("ErrorCode") = 0
        msUserID = u.OverrideBlank(CType(parms, Hashtable)("UserID"))
        msPassword = u.OverrideBlank(CType(parms, Hashtable)("Password"))
        If (u.OverrideBlank(CType(parms, Hashtable)("Application"))).Length > 0 Then
            AppAlias = " " & CType(parms, Hashtable)("Application")
        End If
        ' Registration is checked before the credentials, so an invalid registration blocks every
        ' login regardless of user.
        If Not ValidateRegistration() Then
            CType(data, Hashtable)("ErrorString") = "Registration Error: " & msRegistrationError
            CType(data, Hashtable)("ErrorCode") = 99
        Else
            Dim f As New Functions
            ' This local response holds validateLogin's result and is separate from the one
            ' returned by setResponse below.
            Dim response As ASObject = f.validateLogin(msUserID, msPassword, version, "", False)
            If CType(response, Hashtable)("ErrorCode") = 0 Then
                ' mlUserKey must be assigned before LoadSettings, because LoadSettings reads the
                ' field to build the Authentication token and the encrypted UserKey.
                mlUserKey = CType(response, Hashtable)("UserKey")
                LoadSettings(mlUserKey)
            Else
                CType(data, Hashtable)("PasswordRequirements") = CType(response, Hashtable)("PasswordRequirements")
                CType(data, Hashtable)("ErrorString") = CType(response, Hashtable)("ErrorString")
                CType(data, Hashtable)("ErrorCode") = CType(response, Hashtable)("ErrorCode")
            End If
        End If
        Return setResponse()
    End Function
    ''' <summary>
    ''' Changes a password for a user who knows the current one. Checks run in a fixed order, and
    ''' the first failure returns with its code: 1 no user ID, 2 no current password, 10 no new
    ''' password, 11 confirmation mismatch, 14 unknown user, 3 wrong current password, 12 bad
    ''' format, 13 password reused. The early returns send back response directly rather than going
    ''' through setResponse.
    ''' </summary>
    Public Function SavePassword(request As ASObject) As ASObject
        Dim NewPassword As String
        Dim ErrDesc As String = ""
        initRequest(request)
        msUserID = u.OverrideBlank(CType(parms, Hashtable)("UserID"))
        msPassword = u.OverrideBlank(CType(parms, Hashtable)("Password"))
        msNewPassword = u.OverrideBlank(CType(parms, Hashtable)("NewPassword"))
        msConfirmPassword = u.OverrideBlank(CType(parms, Hashtable)("ConfirmPassword"))
        CType(data, Hashtable)("ErrorString") = ""
        CType(data, Hashtable)("ErrorCode") = 0
        initRequest(request)
        mlErr = 0
        If Len(msUserID) = 0 Then
            CType(data, Hashtable)("ErrorString") = "A User ID is Required"
            CType(data, Hashtable)("ErrorCode") = 1
            Return response
        Else
            If Len(msPassword) = 0 Then
                appendError("A password is required", "Login", 2)
                mlErr = 2
                CType(data, Hashtable)("ErrorString") = "A password is required"
                CType(data, Hashtable)("ErrorCode") = 2
                Return response
            Else
                If Len(msNewPassword) = 0 Then
                    CType(data, Hashtable)("ErrorString") = "A new password is required"
                    CType(data, Hashtable)("ErrorCode") = 10
                    Return response
                Else
                    ' The comparison is exact and case-sensitive, so "Secret1" and "secret1" count
                    ' as a mismatch (code 11).
                    If msNewPassword <> msConfirmPassword Then
                        CType(data, Hashtable)("ErrorString") = "Your new password entries did not match."
                        CType(data, Hashtable)("ErrorCode") = 11
                        Return response
                    Else
                        Dim f As New Functions
                        d.RemoveParameters()
                        d.AddParameter("@UserID", msUserID)
                        Dim dr As DataRow = d.ExecuteDataRow("sptUserGetByID")
                        If dr Is Nothing Then
                            CType(data, Hashtable)("ErrorString") = "The User ID was not found"
                            CType(data, Hashtable)("ErrorCode") = 14
                            Return response
                        Else
                            ' The current password is checked by decrypting the stored value and
                            ' comparing it with the plain text that was sent.
                            If msPassword <> u.Decrypt(dr("Password")) Then
                                CType(data, Hashtable)("ErrorString") = "The current password does not match the password on file."
                                CType(data, Hashtable)("ErrorCode") = 3
                                Return response
                            Else
                                mlUserKey = dr("UserKey")
                                ' ValidatePasswordFormat signals a failure with a negative result;
                                ' ErrDesc is filled in, but only a fixed message is returned to
                                ' the client.
                                If f.ValidatePasswordFormat(msNewPassword, msUserID, mlUserKey, ErrDesc) < 0 Then
                                    CType(data, Hashtable)("ErrorString") = "Invalid new password format"
                                    CType(data, Hashtable)("ErrorCode") = 12
                                    Return response
                                Else
                                    NewPassword = u.Encrypt(msNewPassword)
                                    d.RemoveParameters()
                                    d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
                                    d.AddParameter("@NewPassword", SqlDbType.VarChar, 500, NewPassword)
                                    d.ExecNonQuery("sptUserUpdatePassword")
                                    ' Return values from sptUserUpdatePassword: -2 means the
                                    ' password was used before (code 13) and -1 means the login
                                    ' information was rejected (code 3). Any other negative value,
                                    ' like success, falls through to a normal return.
                                    If d.ReturnValue < 0 Then
                                        Select Case d.ReturnValue
                                            Case -2
                                                CType(data, Hashtable)("ErrorString") = "This password has already been used"
                                                CType(data, Hashtable)("ErrorCode") = 13
                                                Return response
                                            Case -1
                                                CType(data, Hashtable)("ErrorString") = "Invalid login information"
                                                u.logDebug("Invalid login information - 002")
                                                CType(data, Hashtable)("ErrorCode") = 3
                                                Return response
                                        End Select
                                    End If
                                    setEndTime()
                                    Return response
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies the user's record, company preferences, company strings and security rights into
    ''' sessions. If sptUserGetInfo returns no row, it exits before touching any session or response
    ''' field. setReturnValues False skips the authentication values in the response but still
    ''' rebuilds the session.
    ''' </summary>
    Public Sub LoadSettings(ByVal UserKey As Long, Optional ByVal setReturnValues As Boolean = True)
        Dim Customizations As String = ""
        d.RemoveParameters()
        d.AddParameter("@UserKey", UserKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptUserGetInfo")
        If Not d.Populated Then Exit Sub
        s.Load("user", UserKey)

        If setReturnValues Then
            CType(data, Hashtable)("Authentication") = u.getEncryptedAuthToken(mlUserKey, dr("LoggedCompanyKey"))
            CType(data, Hashtable)("UserKey") = u.Encrypt(mlUserKey)
            ' RequestToken is returned only when the DebugProduction app setting does not evaluate
            ' to true.
            If Not u.OverrideBlank(u.GetAppSetting("DebugProduction"), False, "") Then CType(data, Hashtable)("RequestToken") = u.OverrideBlank(dr("RequestToken"))
        End If
        s.SetValue("LoggedUserKey", dr("UserKey"))
        s.SetValue("LoggedUserID", u.OverrideNull(dr("UserID")))
        s.SetValue("LoggedCompanyKey", dr("LoggedCompanyKey"))
        s.SetValue("LoggedCompanyName", u.OverrideNull(dr("CompanyName")))
        s.SetValue("LoggedCompanyTimeZone", u.OverrideNull(dr("CompanyTimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex")))
        s.SetValue("GLCompanyKey", u.OverrideNull(dr("GLCompanyKey"), 0))
        s.SetValue("LoggedFirstName", u.OverrideNull(dr("FirstName")))
        s.SetValue("LoggedLastName", u.OverrideNull(dr("LastName")))
        s.SetValue("LoggedEmail", u.OverrideNull(dr("Email")))
        s.SetValue("LoggedSecurityGroupKey", u.OverrideNull(dr("SecurityGroupKey"), 0))
        s.SetValue("LoggedSecurityLevel", u.OverrideNull(dr("SecurityLevel"), 1))

        Dim SecurityGroupKey As Long = u.OverrideNull(dr("SecurityGroupKey"), 0)
        s.SetValue("LoggedAdministrator", u.OverrideNull(dr("Administrator"), 0))
        ' Administrator is kept both as the raw column value in the session and as a Boolean,
        ' which LoadSecurity uses to grant every right.
        Dim Administrator As Boolean = u.DBBool(dr("Administrator"))
        s.SetValue("LoggedTimeZoneIndex", u.OverrideNull(dr("TimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex")))
        s.SetValue("LoggedProductVersion", u.OverrideNull(dr("ProductVersion"), "CM"))
        s.SetValue("LoggedOwnerCompanyKey", u.OverrideNull(dr("OwnerCompanyKey")))
        s.SetValue("LoggedWebSite", u.OverrideNull(dr("WebSite")), False)
        s.SetValue("LoggedTimeApprover", u.OverrideNull(dr("TimeApprover"), 0))
        s.SetValue("LoggedBackupApprover", u.OverrideNull(dr("BackupApprover"), 0))
        s.SetValue("LoggedExpenseApprover", u.OverrideNull(dr("ExpenseApprover"), 0))
        s.SetValue("LoggedPOLimit", u.OverrideNull(dr("POLimit"), 0.0, 2))
        s.SetValue("LoggedIOLimit", u.OverrideNull(dr("IOLimit"), 0.0, 2))
        s.SetValue("LoggedBCLimit", u.OverrideNull(dr("BCLimit"), 0.0, 2))
        s.SetValue("LoggedDefaultReminderTime", u.OverrideNull(dr("DefaultReminderTime"), 0))
        s.SetValue("DefaultCMFolderKey", u.OverrideNull(dr("DefaultCMFolderKey"), 0))
        s.SetValue("DefaultCalendarColor", u.OverrideNull(dr("DefaultCalendarColor")))
        s.SetValue("DefaultReminderTime", u.OverrideNull(dr("DefaultReminderTime"), 0))
        s.SetValue("CalendarReminder", u.OverrideNull(dr("CalendarReminder"), 0))
        s.SetValue("QuickMeeting", u.OverrideNull(dr("QuickMeeting"), 0))

        s.SetValue("RequireUserTimeDetails", u.OverrideNull(dr("RequireUserTimeDetails"), 0))
        Dim lClientLogin As Long = u.OverrideNull(dr("ClientVendorLogin"), 0)
        Dim ClientLogin As Boolean
        ' Only a value of exactly 1 counts as a client or vendor login; for example 2 or null
        ' gives False, and that picks the "admin" right set in LoadSecurity.
        If lClientLogin = 1 Then
            s.SetValue("ClientVendorLogin", True)
            ClientLogin = True
        Else
            s.SetValue("ClientVendorLogin", False)
            ClientLogin = False
        End If
        CType(data, Hashtable)("ClientLogin") = u.OverrideNull(dr("ClientVendorLogin"), 0)
        s.SetValue("ClientVendorKey", u.OverrideNull(dr("CompanyKey"), 0))
        s.SetValue("LoggedRateLevel", u.OverrideNull(dr("RateLevel"), 1))
        s.SetValue("ReportLogo", u.OverrideNull(dr("ReportLogo")))
        ' The top logo uses CustomLogo, or SmallLogo when no custom logo is available.
        s.SetValue("TopLogo", u.OverrideNull(dr("CustomLogo"), u.OverrideNull(dr("SmallLogo"))))
        Dim ds As DBSession = New DBSession
        ds.Load("style", s.CompanyKey)
        ' The culture is read from the company's "style" session, with the SystemCulture app
        ' setting and then 1033 given as the nested fallbacks; loadSession later reads it back as
        ' s.Culture.
        s.SetValue("Culture", u.OverrideBlank(ds.Session("Culture"), u.OverrideBlank(u.GetAppSetting("SystemCulture"), 1033, ""), ""))
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", dr("LoggedCompanyKey"))
        ' dr is reused for the preference row, so from here on it no longer holds the user record.
        dr = d.ExecuteDataRow("sptPreferenceGet")
        If d.Populated Then
            s.SetValue("GL_PostToGL", u.OverrideNull(dr("PostToGL"), 0))
            s.SetValue("GL_RequireGLAccounts", u.OverrideNull(dr("RequireGLAccounts"), 0))
            s.SetValue("GL_TrackWIP", u.OverrideNull(dr("TrackWIP"), 0))
            s.SetValue("GL_UseGLCompany", u.OverrideNull(dr("UseGLCompany"), 0))
            s.SetValue("GL_RequireGLCompany", u.OverrideNull(dr("RequireGLCompany"), 0))
            s.SetValue("GL_UseOffice", u.OverrideNull(dr("UseOffice"), 0))
            s.SetValue("GL_RequireOffice", u.OverrideNull(dr("RequireOffice"), 0))
            s.SetValue("GL_UseDepartment", u.OverrideNull(dr("UseDepartment"), 0))
            s.SetValue("GL_RequireDepartment", u.OverrideNull(dr("RequireDepartment"), 0))
            s.SetValue("GL_UseItems", u.OverrideNull(dr("UseItems"), 0))
            s.SetValue("GL_RequireItems", u.OverrideNull(dr("RequireItems"), 0))
            s.SetValue("GL_UseTasks", u.OverrideNull(dr("UseTasks"), 0))
            s.SetValue("GL_RequireTasks", u.OverrideNull(dr("RequireTasks"), 0))
            s.SetValue("GL_UseClasses", u.OverrideNull(dr("UseClass"), 0))
            s.SetValue("GL_RequireClasses", u.OverrideNull(dr("RequireClasses"), 0))
            s.SetValue("GL_GLClosedDate", u.OverrideNull(dr("GLClosedDate")))
            s.SetValue("GL_FirstMonth", u.OverrideNull(dr("FirstMonth"), 1))
            s.SetValue("GL_DefaultClassID", u.OverrideNull(dr("DefaultClassID"), ""))
            s.SetValue("GL_FixedFeeBillingClassDetail", u.OverrideNull(dr("FixedFeeBillingClassDetail"), 1))
            s.SetValue("GL_DefaultExpenseAccountFromItem", u.OverrideNull(dr("DefaultExpenseAccountFromItem"), 0))
            s.SetValue("LoggedRequireRequest", u.OverrideNull(dr("RequireRequest"), 0))
            s.SetValue("LoggedGetItemRate", u.OverrideNull(dr("GetItemRate"), 0))
            s.SetValue("SendAssignmentEmail", u.OverrideNull(dr("SendAssignmentEmail"), 0))
            s.SetValue("RequireMasterTask", u.OverrideNull(dr("RequireMasterTask"), 0))
            s.SetValue("RequireTimeDetails", u.OverrideNull(dr("RequireTimeDetails"), 0))
            s.SetValue("UseMilitaryTime", u.OverrideNull(dr("UseMilitaryTime"), 0))
            s.SetValue("LoggedCustomizations", u.OverrideNull(dr("Customizations")))
            s.SetValue("SystemEmail", u.OverrideNull(dr("SystemEmail")))
            s.SetValue("ForceSystemAsFrom", u.OverrideNull(dr("ForceSystemAsFrom"), 0))
            s.SetValue("UseCompanyFolders", u.OverrideNull(dr("UseCompanyFolders"), 0))
            s.SetValue("UseContactFolders", u.OverrideNull(dr("UseContactFolders"), 0))
            s.SetValue("UseLeadFolders", u.OverrideNull(dr("UseLeadFolders"), 0))
            s.SetValue("UseActivityFolders", u.OverrideNull(dr("UseActivityFolders"), 0))
            s.SetValue("UseOppFolders", u.OverrideNull(dr("UseOppFolders"), 0))
            s.SetValue("RestrictToGLCompany", u.OverrideNull(dr("RestrictToGLCompany"), 0))
            s.SetValue("ShowICTSetup", u.OverrideNull(dr("ShowICTSetup"), 0))
            s.SetValue("MultiCompanyClosingDate", u.OverrideNull(dr("MultiCompanyClosingDate"), 0))
            s.SetValue("MultiCurrency", u.OverrideNull(dr("MultiCurrency"), 0))
            s.SetValue("AllowTransferDate", u.OverrideNull(dr("AllowTransferDate"), 1))
            s.SetValue("UseBillingTitles", u.OverrideNull(dr("UseBillingTitles"), 0))
            s.SetValue("ForcePlatinum", u.OverrideNull(dr("ForcePlatinum"), 0))
        End If
        ' Only the preference row sets msCustomizations. If sptPreferenceGet returned nothing, the
        ' field is blank and LoadSecurity skips its customization pass, so this assignment has to
        ' come before the LoadSecurity call.
        If dr IsNot Nothing Then msCustomizations = u.OverrideNull(dr("Customizations")) Else msCustomizations = ""
        ' This runs without clearing the parameters added for sptPreferenceGet, so @CompanyKey
        ' from that call is still set.
        Dim table = d.ExecuteDataTable("sptStringCompanyGetList")
        Dim stringSession As DBSession = New DBSession
        stringSession.Load("strings", UserKey)
        If d.Populated Then
            For Each dr In table.Rows
                ' Each company string is saved under three keys; for a StringID of "Project" these
                ' are "LangS_Project", "LangP_Project" and "LangDD_Project".
                stringSession.SetValue("LangS_" & u.OverrideNull(dr("StringID")), u.OverrideNull(dr("StringSingular")), True)
                stringSession.SetValue("LangP_" & u.OverrideNull(dr("StringID")), u.OverrideNull(dr("StringPlural")), True)
                stringSession.SetValue("LangDD_" & u.OverrideNull(dr("StringID")), u.OverrideNull(dr("StringDropDown")), True)
            Next
        End If
        stringSession.Save()
        table.Dispose()

        LoadSecurity(s, SecurityGroupKey, Administrator, ClientLogin)
        ' Removes any application-level entry for this user, for example "menu42" for user key 42,
        ' so nothing held from before is used with the newly loaded rights.
        HttpContext.Current.Application.Remove("menu" & UserKey)

        s.Save()
    End Sub

    ''' <summary>
    ''' Writes one Boolean per RightID into a "rights" session keyed by the user. Client logins read
    ''' the "client" right set and everyone else reads "admin". In the CPM product version, a right
    ''' with a CPM flag of 0 is always False, even for administrators. Otherwise a right is True
    ''' when Allowed is 1 or the user is an administrator. Customization sets are applied afterwards
    ''' and overwrite the base values.
    ''' </summary>
    Private Sub LoadSecurity(ByRef s As DBSession, ByVal lSecurityGroupKey As Long, ByVal bAdmin As Boolean, ByVal bClientLogin As Boolean)
        Dim SetGroup As String
        If bClientLogin Then
            SetGroup = "client"
        Else
            SetGroup = "admin"
        End If
        Dim ProductVersion As String = s.ProductVersion
        Dim s2 As DBSession = New DBSession
        s2.msEntity = "rights"
        s2.mlEntityKey = s.UserKey

        d.RemoveParameters()
        d.AddParameter("@EntityType", "Security Group")
        d.AddParameter("@EntityKey", lSecurityGroupKey)
        d.AddParameter("@RightGroup", DBNull.Value)
        d.AddParameter("@SetGroup", SetGroup)
        d.AddParameter("@UserKey", s.UserKey)
        Dim dv As DataView = d.ExecuteDataView("spSecurityGetRights")

        If d.Populated Then
            For Each dr As DataRowView In dv
                If ProductVersion = "CPM" And u.OverrideNull(dr("CPM"), 0) = 0 Then
                    s2.SetValue(dr("RightID"), False)
                Else
                    If dr("Allowed") = 1 Or bAdmin Then
                        s2.SetValue(dr("RightID"), True)
                    Else
                        s2.SetValue(dr("RightID"), False)
                    End If
                End If
            Next
        End If

        ' Customizations is a "|" list; "A|B" runs two lookups with SetGroup "A" and then "B".
        ' Each set that returns rows marks Customizations_<name> as True and sets its rights
        ' straight from Allowed, without the administrator override. A right that appears in both
        ' sets ends up with B's value.
        If msCustomizations.Length > 0 Then
            Dim as1 As String() = Split(msCustomizations, "|")
            Dim customization As String
            For Each customization In as1
                d.RemoveParameters()
                d.AddParameter("@EntityType", "Security Group")
                d.AddParameter("@EntityKey", lSecurityGroupKey)
                d.AddParameter("@RightGroup", DBNull.Value)
                d.AddParameter("@SetGroup", customization)
                d.AddParameter("@UserKey", s.UserKey)
                dv = d.ExecuteDataView("spSecurityGetRights")
                If d.Populated Then
                    s2.SetValue("Customizations_" & customization, True)
                    For Each dr As DataRowView In dv
                        s2.SetValue(dr("RightID"), CBool(u.DBBool(dr("Allowed"))))
                    Next
                End If
            Next
        End If
        s2.Save()
    End Sub

    ''' <summary>
    ''' Returns the company's large logo name before anyone signs in. It uses initRequest without
    ''' the True flag the session methods pass, and it writes LogoName into response itself rather
    ''' than into data.
    ''' </summary>
    Public Function getCompanyLoginSettings(request As ASObject) As ASObject
        initRequest(request)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CType(parms, Hashtable)("CompanyKey"))
        Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGetPhotos")
        If dr IsNot Nothing Then CType(response, Hashtable)("LogoName") = u.OverrideNull(dr("LargeLogo"))
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Runs in two phases chosen by the "Reset" parameter. The first phase looks up a user ID and
    ''' emails a one-time link. The second phase receives the token from that link together with the
    ''' new password. Only the SHA-256 hash of a token is ever sent to the database.
    ''' </summary>
    Public Function resetPassword(request As ASObject) As ASObject
        initRequest(request)

        If u.OverrideBlank(CType(parms, Hashtable)("Reset"), False, "") Then

            ' ===============================================================================================================
            '  PHASE TWO - resetting a password via a token delivered in email
            ' ===============================================================================================================

            Dim tokenHash As String = HashPasswordResetToken(u.OverrideBlank(CType(parms, Hashtable)("Token")))
            ' A missing token gives an empty hash, so no lookup runs; a failed lookup is also
            ' treated as not found, and both cases get the same expired-link message.
            Dim resetRow As DataRow = Nothing
            If tokenHash.Length > 0 Then
                Try
                    d.RemoveParameters()
                    d.AddParameter("@TokenHash", tokenHash)
                    resetRow = d.ExecuteDataRow("sptUserPasswordResetGet")
                Catch ex As Exception
                    resetRow = Nothing
                End Try
            End If
            If resetRow Is Nothing Then
                appendError("This password reset link has expired or has already been used. Please request a new one")
                Return setResponse()
            End If
            ' The company and user come from the stored reset row, not from the request, so the
            ' token alone decides whose password changes.
            companyKey = u.OverrideNull(resetRow("CompanyKey"), 0)
            userKey = u.OverrideNull(resetRow("UserKey"), 0)

            Dim newPassword As String = u.OverrideBlank(CType(parms, Hashtable)("NewPassword"))
            If newPassword.Length = 0 Then
                appendError("New password not specified")
                Return setResponse()
            End If

            Dim ErrDesc As String = ""
            ' The format check runs on the trimmed password and user ID, and on failure ErrDesc is
            ' passed on to the client as the error.
            If f.ValidatePasswordFormat(newPassword.Trim, u.OverrideNull(resetRow("UserID")).Trim, userKey, ErrDesc) < 0 Then
                appendError(ErrDesc)
                Return setResponse()
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@TokenHash", tokenHash)
            d.AddParameter("@NewPassword", SqlDbType.VarChar, 500, u.Encrypt(newPassword))
            ' The same token hash is passed again so the procedure can match the reset row; its
            ' return values -2 (reused password), -1 (expired or used link) and any other negative
            ' number each produce a different error message.
            d.ExecNonQuery("sptUserPasswordResetComplete")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -2
                        appendError("This password has already been used")
                    Case -1
                        appendError("This password reset link has expired or has already been used. Please request a new one")
                    Case Else
                        appendError("An error occurred while resetting your password")
                End Select
            Else
                ' Only a non-negative return from sptUserPasswordResetComplete is logged as a
                ' completed reset.
                f.LogEvent(companyKey, userKey, "Admin Employees", userKey, "Change", 0, "User reset password by requesting an email link")
            End If

        Else

            ' ===============================================================================================================
            '  PHASE ONE - requesting a password to be reset, meaning an email is sent w/a reset link
            ' ===============================================================================================================

            msUserID = u.OverrideBlank(CType(parms, Hashtable)("UserID"))
            If Len(msUserID) = 0 Then
                appendError("You must enter a User ID")
                Return setResponse()
            End If

            ' Unlike the other lookups in this file, this one does not call RemoveParameters
            ' first.
            d.AddParameter("@UserID", msUserID)
            Dim dr As DataRow = d.ExecuteDataRow("sptUserGetByID")
            ' An unknown user ID, a company that disallows resets, and a user with no email all
            ' return without appending an error, just as a sent email does. Only the last two are
            ' logged.
            If dr IsNot Nothing Then
                ' The owner company takes priority, and CompanyKey is used only when no owner is
                ' set; this key decides which AllowPasswordReset preference applies.
                companyKey = u.OverrideNull(dr("OwnerCompanyKey"), u.OverrideNull(dr("CompanyKey"), 0))
                userKey = u.OverrideNull(dr("UserKey"), 0)
                If u.OverrideBlank(f.GetPreference(companyKey, "AllowPasswordReset"), 0, "") = 0 Then
                    f.LogEvent(companyKey, userKey, "Admin Employees", userKey, "Change", 0, "Password reset requested; no email sent because company preferences do not allow a password reset")
                    Return setResponse()
                End If
                Dim toEmail As String = u.OverrideNull(dr("Email"))
                If toEmail.Length = 0 Then
                    f.LogEvent(companyKey, userKey, "Admin Employees", userKey, "Change", 0, "Password reset requested; no email sent because the user has no email address")
                    Return setResponse()
                Else
                    ' sendEmail defaults to True. Passing False skips the email and, after an
                    ' authenticated initRequest, returns the user's keys, email and name.
                    Dim loadPasswordResetForm As Boolean = u.OverrideBlank(CType(parms, Hashtable)("sendEmail"), True, "")
                    If loadPasswordResetForm Then

                        ' CreatePasswordResetToken stores the hash first, and then the raw token
                        ' is placed in the link's io JSON next to ResetPassword "true"; the second
                        ' phase reads it back as the Token parameter.
                        Dim resetLink As String = u.BuildLink(u.AppUrl & "/", "io={""ResetPassword"":""true"", ""Token"":""" & CreatePasswordResetToken(companyKey, userKey) & """}", False)
                        Dim sMessage As String = "<body><style>body{FONT: 10pt Verdana, Geneva, Arial, Helvetica, sans-serif}</style>" & _
                                                 "<div><a href='" & resetLink & "'>Please click this link to reset your Evrebex password</a></div>"

                        Dim mail As SMTP = New SMTP(companyKey, userKey)
                        Dim sLogo As String = ""
                        sLogo = u.AppUrl() + "/default.aspx"
                        With mail
                            .AddTo(toEmail, u.OverrideNull(dr("FirstName")) & " " & u.OverrideNull(dr("LastName")))
                            .SetHTMLBody(sMessage)
                            .Subject = "Evrebex Password Reset Request"
                            .SendMail("", "", 0, False, 0, True, False)
                        End With

                    Else

                        ' else we are in the edit client screen launched from an employee it will return the reset to true or false
                        If Not (initRequest(request, True)) Then Return response
                        CType(data, Hashtable)("requestUserKey") = u.OverrideNull(dr("UserKey"), 0)
                        CType(data, Hashtable)("requestCompanyKey") = u.OverrideNull(dr("OwnerCompanyKey"), u.OverrideNull(dr("CompanyKey"), 0))
                        CType(data, Hashtable)("email") = toEmail
                        CType(data, Hashtable)("name") = u.OverrideNull(dr("FirstName")) & " " & u.OverrideNull(dr("LastName"))

                    End If
                End If
            End If

        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Forces Reset to False so the call always runs the first (email) phase of resetPassword.
    ''' </summary>
    Public Function sendPassword(request As ASObject) As ASObject
        ' leftover from the past, just change this to just call resetPassword
        CType(request, Hashtable)("parameters")("Reset") = False
        Return resetPassword(request)
    End Function

    ''' <summary>
    ''' Creates a 32-byte (256-bit) random token, stores its SHA-256 hash with the company, the user
    ''' and an expiry 24 hours from now in UTC, and returns the Base64Url text. For example, a
    ''' request at 09:00 UTC expires at 09:00 UTC the next day. The caller must send the returned
    ''' value, because the raw token is not kept anywhere.
    ''' </summary>
    Public Function CreatePasswordResetToken(ByVal resetCompanyKey As Long, ByVal resetUserKey As Long) As String
        Dim tokenBytes(31) As Byte
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(tokenBytes)
        End Using
        Dim tokenBase64Url As String = KeyRing.Base64UrlEncode(tokenBytes)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", resetCompanyKey)
        d.AddParameter("@UserKey", resetUserKey)
        d.AddParameter("@TokenHash", HashPasswordResetToken(tokenBase64Url))
        d.AddParameter("@DateExpires", Now.ToUniversalTime.AddHours(24))
        d.ExecNonQuery("sptUserPasswordResetInsert")

        Return tokenBase64Url
    End Function

    ''' <summary>
    ''' Hex-encodes the SHA-256 of the token's UTF-8 bytes. The 32-byte digest becomes "AB-CD-…"
    ''' from BitConverter, and removing the dashes and lowercasing gives 64 hex characters. Storing
    ''' and looking up by the same form keeps the two phases in agreement; empty or null input
    ''' returns "".
    ''' </summary>
    Private Shared Function HashPasswordResetToken(ByVal token As String) As String
        If String.IsNullOrEmpty(token) Then
            Return ""
        End If
        Using sha As SHA256 = SHA256.Create
            Return BitConverter.ToString(sha.ComputeHash(UTF8Encoding.UTF8.GetBytes(token))).Replace("-", "").ToLowerInvariant
        End Using
    End Function

    Public Function getSystemMessages(request As ASObject) As ASObject
        If Not (initRequest(request, True)) Then Return response
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        ' PlainOnly is passed as 0 when reading the user's open system messages.
        d.AddParameter("@PlainOnly", 0)
        addTable(d.ExecuteDataTable("sptSystemMessageGetOpen"))
        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' Saves client-side session values for any entity. With saveAll, the "Data" parameter replaces
    ''' the stored session via sptSessionUpdate. Otherwise each key in UpdatedItems is set on the
    ''' loaded session, which is then saved, so keys that were not sent keep their values. A null or
    ''' empty UpdatedItems writes nothing.
    ''' </summary>
    Public Function saveSessionValues(request As ASObject) As ASObject
        If Not (initRequest(request, True)) Then Return response
        Dim Entity As String = u.OverrideBlank(CType(parms, Hashtable)("Entity"))
        ' EntityKey is read as a string, with 0 passed as the fallback when the parameter is
        ' blank.
        Dim EntityKey As String = u.OverrideBlank(CType(parms, Hashtable)("EntityKey"), 0, "")
        Dim haveAll As Boolean = u.OverrideBlank(CType(parms, Hashtable)("saveAll"), False, "")
        If haveAll Then
            d.RemoveParameters()
            d.AddParameter("@Entity", Entity)
            d.AddParameter("@EntityKey", EntityKey)
            d.AddParameter("@Data", u.OverrideBlank(CType(parms, Hashtable)("Data")))
            d.ExecNonQuery("sptSessionUpdate")
        Else
            Dim items As ASObject = CType(parms, Hashtable)("UpdatedItems")
            If Not items Is Nothing Then
                If items.Count > 0 Then
                    Dim s As DBSession = New DBSession
                    With s
                        .Load(Entity, EntityKey)
                        Dim e As IDictionaryEnumerator = items.GetEnumerator
                        While e.MoveNext
                            Dim i As DictionaryEntry = e.Current
                            .SetValue(i.Key, i.Value)
                        End While
                        .Save()
                    End With
                End If
            End If
        End If
        Return setResponse()
    End Function
End Class
End Namespace
