' Serves admin setup requests for a company: notification delivery options, system notification
' switches, logo and desktop menu images, and visual, regional and report preferences. Each public
' method calls initRequest first and returns at once if it fails; most then check an admin right
' before writing. Every write goes through the shared helper d: its parameters are cleared, the
' company key is added, and a stored procedure or parameterized SQL against tPreference is run.
' The notification methods also pass a readable summary to f.LogEvent under "System Setup".
' loadVisualAppearances fills data with preferences, culture, company and fonts, and
' updateVisualAppearances writes the same preferences back.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Modules.Admin
Imports System.IO.Compression
Imports System.Globalization

Namespace WJAPP.Modules.Admin
    Partial Public Class Company
        Inherits RemoteObjectHandler


        ''' <summary>
        ''' Saves how one notification type is delivered, then logs the change; unlike the logo
        ''' methods it checks no right after initRequest.
        ''' </summary>
        Public Function updateEmailOption(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            ' d is shared by every method here, so its parameter list is cleared before each
            ' command to keep parameters from an earlier call out of this one.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@NotificationID", parms("optionID"))
            ' A blank option is stored as 0.
            d.AddParameter("@SendOption", OverrideBlank(parms("option"), 0))
            d.ExecNonQuery("sptEmailOptionUpdate")

            Dim optionID As String = ""
            Dim option0 As String = ""

            Dim arrEvents As New ArrayList()
            Dim events As String = ""

            ' Maps the request's option ID to a label for the log; an unknown ID leaves optionID
            ' empty, so the message reads "Notifications for  were set to ...".
            Select Case parms("optionID")
                Case "dailyEmails"
                    optionID = "Daily Emails"
                Case "newItems"
                    optionID = "New Records"
                Case "approvals"
                    optionID = "Approvals"
                Case "conversations"
                    optionID = "Conversations"
            End Select

            Dim Option1 As String = parms("optionID")

            ' Only "0", "1" and "2" produce a message; a blank option is saved as 0 above but
            ' matches no case here, so an empty string is logged.
            Select Case parms("option")
                Case "0"
                    option0 = "Notifications for " & optionID & " were set to 'Email Only'"
                Case "1"
                    option0 = "Notifications for " & optionID & " were set to 'System Message Only'"
                Case "2"
                    option0 = "Notifications for " & optionID & " were set to 'Both - Email and System Message'"
            End Select

            arrEvents.Add(option0)

            ' Exactly one entry was added above, so this test always passes and Join returns that
            ' single message unchanged.
            If arrEvents.Count > 0 Then
                events = String.Join(", ", arrEvents.ToArray()).ToString()
                f.LogEvent(companyKey, userKey, "System Setup", 0, "Change", 0, events, "", "", 0)
            End If

            Return response

        End Function

        ''' <summary>
        ''' Turns system notifications on or off for the single entity described by the request's
        ''' item, then logs it using the item's Label.
        ''' </summary>
        Public Function updateRTN(ByVal request As ASObject)
            If Not initRequest(request) Then Return setResponse()

            Dim item As ASObject = parms("item")
            Dim mdlName As String
            Dim arrEvents As New ArrayList()
            Dim events As String = ""

            ' Without an item nothing is written or logged.
            If item Is Nothing Then Return setResponse()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Entity", OverrideBlank(item("Entity")))
            ' A blank tagged value is saved as 0, meaning off.
            d.AddParameter("@Enabled", OverrideBlank(item("tagged"), 0))
            d.ExecNonQuery("sptPreferenceRTNUpdate")

            mdlName = CStr(item("Label"))

            ' Any tagged value other than 1 is logged as Off.
            If item("tagged") = 1 Then
                arrEvents.Add("The System Notifications for '" & mdlName & "' has been turned On")
            Else
                arrEvents.Add("The System Notifications for '" & mdlName & "' has been turned Off")
            End If

            If arrEvents.Count > 0 Then
                events = String.Join(", ", arrEvents.ToArray()).ToString()
                f.LogEvent(companyKey, userKey, "System Setup", 0, "Change", 0, events, "", "", 0)
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Switches system notifications for every entity at once by passing "all" as the entity to
        ''' the same procedure used by updateRTN.
        ''' </summary>
        Public Function updateRTNAll(ByVal request As ASObject)

            If Not initRequest(request) Then Return setResponse()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Entity", "all")
            ' A blank taggedAll counts as False before DBBoolValue converts it for the database.
            d.AddParameter("@Enabled", DBBoolValue(OverrideBlank(parms("taggedAll"), False)))

            d.ExecNonQuery("sptPreferenceRTNUpdate")

            Dim toggleALL As Boolean
            Dim arrEvents As New ArrayList()
            Dim events As String = ""

            ' The log text is built from the request value, with a blank treated as False.
            toggleALL = OverrideBlank(parms("taggedAll"), False)

            ' The log text follows the request value rather than anything read back from the
            ' database.
            If toggleALL = True Then
                arrEvents.Add("The System Notifications have been turned On")
            Else
                arrEvents.Add("The System Notifications have been turned Off")
            End If

            If arrEvents.Count > 0 Then
                events = String.Join(", ", arrEvents.ToArray()).ToString()
                f.LogEvent(companyKey, userKey, "System Setup", 0, "Change", 0, events, "", "", 0)
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Compares old and new check box values, with blanks as 0: old 1 and new 0 give " was
        ''' UnChecked", while equal values or 0 to 1 give " was Checked". The leading space lets the
        ''' result follow a field label.
        ''' </summary>
        Private Function formatCheckBoxMessage(oldVal As Object, newVal As Object) As String
            If OverrideBlank(oldVal, 0) > OverrideBlank(newVal, 0) Then
                Return " was UnChecked"
            Else
                Return " was Checked"
            End If
        End Function

        ''' <summary>
        ''' Loads everything the visual appearance screen needs into data; reading requires
        ''' adminsetup_acctinfo, while saving needs adminsetup_globaloptionslists.
        ''' </summary>
        Public Function loadVisualAppearances(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not hasRight("adminsetup_acctinfo") Then Return setResponseAccessDenied()

            Dim cultureID As Integer

            ' packageSetup runs only while loaded("loaded") is false, so repeated loads skip it.
            If Not loaded("loaded") Then
                packageSetup(data, "", "adminsetup_templates", "UseBillingTitles")
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' Preferences are read first because the culture below is taken from them.
            data("preferences") = d.ExecuteASObject("sptPreferenceGetWJ")
            'localized datatable
            cultureID = OverrideBlank(data("preferences")("Culture"), 1033)

            ' A blank Culture falls back to 1033.
            Dim cultureInfo As DataRow = getCultureForID(cultureID)

            data("culture") = getASObjectFromDataRow(cultureInfo)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            data("company") = d.ExecuteASObject("sptCompanyGet")

            data.Add("fonts", f.getFontList())

            Return response
        End Function

        ''' <summary>
        ''' Builds one DataRow describing a culture's LCID, English name and short date and time
        ''' patterns. The row takes the table's columns but is never added to its Rows.
        ''' </summary>
        Private Function getCultureForID(cultureID As Integer) As DataRow
            Dim cultureTable As New DataTable()
            With cultureTable
                .Columns.Add(New DataColumn("data"))   'data value is the LCID
                .Columns.Add(New DataColumn("label"))
                .Columns.Add(New DataColumn("ShortDatePattern"))
                .Columns.Add(New DataColumn("TimePattern"))
            End With
            Dim culture As Globalization.CultureInfo = ci(cultureID)
            Dim drCulture As DataRow = cultureTable.NewRow
            drCulture.Item("data") = culture.LCID
            drCulture.Item("label") = culture.EnglishName
            drCulture.Item("ShortDatePattern") = culture.DateTimeFormat.ShortDatePattern
            ' TimePattern holds the short time pattern, not the long one.
            drCulture.Item("TimePattern") = culture.DateTimeFormat.ShortTimePattern
            Return drCulture
        End Function

        ''' <summary>
        ''' Deletes the login logo files and clears LargeLogo. Both steps share one Try, so if
        ''' deleting the files throws, the column is left unchanged and only the error message is
        ''' appended.
        ''' </summary>
        Public Function removeLoginLogo(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
            Try
                ' The file name pattern here is "LargeLogo" plus the key, while the company logo
                ' uses the key plus "small" and the report logo "ReportLogo" plus the key.
                DeleteLogoFiles("LargeLogo" & companyKey)
                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                Dim sSQL As String = "Update tPreference Set LargeLogo = null"
                sSQL += " Where CompanyKey = @companyKey"
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Same steps as removeLoginLogo, for the small company logo.
        ''' </summary>
        Public Function removeCompanyLogo(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
            Try
                ' Matches the name saveCompanyLogo stores, the company key followed by "small".
                DeleteLogoFiles(companyKey & "small")
                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                Dim sSQL As String = "Update tPreference Set SmallLogo = null"
                sSQL += " Where CompanyKey = @companyKey"
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Same steps as removeLoginLogo, for the report logo.
        ''' </summary>
        Public Function removeReportLogo(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
            Try
                DeleteLogoFiles("ReportLogo" & companyKey)
                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                Dim sSQL As String = "Update tPreference Set ReportLogo = null"
                sSQL += " Where CompanyKey = @companyKey"
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Stores the chosen menu image and sets DesktopImageSetting to 'company' in one statement,
        ''' so the image and its setting change together.
        ''' </summary>
        Public Function saveCompanyMenu(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

            d.RemoveParameters()
            d.AddParameter("@companyMenu", parms("companyMenu"))
            d.AddParameter("@companyKey", companyKey)

            Dim sSQL As String
            sSQL = "Update tPreference Set DesktopImage = @companyMenu, DesktopImageSetting='company'"
            sSQL += " Where CompanyKey = @companyKey"

            d.ExecNonQuery(CommandType.Text, sSQL, True)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Stores a name built from the company key rather than the uploaded file's own name: for
        ''' key 42 and "brand.png" it saves "42small.png" when FileExtension returns "png".
        ''' </summary>
        Public Function saveCompanyLogo(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
            Dim sSQL As String
            Dim strFileName As String = parms("companyLogo")
            strFileName = companyKey & "small." & FileExtension(strFileName)

            d.RemoveParameters()
            d.AddParameter("@fileName", strFileName)
            d.AddParameter("@companyKey", companyKey)
            sSQL = "Update tPreference Set SmallLogo = @fileName Where CompanyKey = @companyKey"
            d.ExecNonQuery(CommandType.Text, sSQL, True)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Stores the login logo name as sent, with OverrideBlank applied to a blank value.
        ''' </summary>
        Public Function saveLoginLogo(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
            d.RemoveParameters()
            d.AddParameter("@loginLogo", OverrideBlank(parms("loginLogo")))
            d.AddParameter("@companyKey", companyKey)
            Dim sSQL As String = "Update tPreference Set LargeLogo = @loginLogo "
            sSQL += "Where CompanyKey = @companyKey"
            d.ExecNonQuery(CommandType.Text, sSQL, True)
            Return setResponse()
        End Function

        ''' <summary>
        ''' The report logo name is passed on without OverrideBlank, unlike saveLoginLogo.
        ''' </summary>
        Public Function saveReportLogo(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
            d.RemoveParameters()
            d.AddParameter("@reportLogo", parms("reportLogo"))
            d.AddParameter("@companyKey", companyKey)
            Dim sSQL As String = "Update tPreference Set ReportLogo = @reportLogo "
            sSQL += "Where CompanyKey = @companyKey"
            d.ExecNonQuery(CommandType.Text, sSQL, True)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes every visual, regional and report preference in one procedure call. Missing
        ''' values take defaults, and database errors are appended to the response instead of
        ''' thrown.
        ''' </summary>
        Public Function updateVisualAppearances(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

            Dim prefs As ASObject = parms("preferences")

            'localized datatable
            Dim nCulture As Integer = OverrideBlank(prefs("Culture"), 1033)

            Dim strApplicationName As String = OverrideBlank(prefs("ApplicationName"))

            Dim nTimeZoneIndex As Integer = OverrideBlank(prefs("TimeZoneIndex"), 35)

            Try

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ReportFont", OverrideBlank(prefs("ReportFont"), "Arial"))
                d.AddParameter("@ReportTitleFontSize", OverrideBlank(prefs("ReportTitleFontSize"), 8))
                d.AddParameter("@ReportConditionsFontSize", OverrideBlank(prefs("ReportConditionsFontSize"), 8))
                d.AddParameter("@ReportTopLabelsFontSize", OverrideBlank(prefs("ReportTopLabelsFontSize"), 8))
                d.AddParameter("@ReportGroupFontSize", OverrideBlank(prefs("ReportGroupFontSize"), 8))
                d.AddParameter("@ReportDetailFontSize", OverrideBlank(prefs("ReportDetailFontSize"), 8))
                d.AddParameter("@ReportSubTotalFontSize", OverrideBlank(prefs("ReportSubTotalFontSize"), 8))
                d.AddParameter("@ReportGrandTotalFontSize", OverrideBlank(prefs("ReportGrandTotalFontSize"), 8))
                d.AddParameter("@ReportPageFooterFontSize", OverrideBlank(prefs("ReportPageFooterFontSize"), 8))
                d.AddParameter("@Culture", nCulture)
                d.AddParameter("@ApplicationName", strApplicationName)
                d.AddParameter("@DesktopImageSetting", OverrideBlank(prefs("DesktopImageSetting"), "none"))
                d.AddParameter("@DesktopImageIndex", OverrideBlank(prefs("DesktopImageIndex"), 2))
                d.AddParameter("@DesktopLogoPosition", OverrideBlank(prefs("DesktopLogoPosition"), 0))
                d.AddParameter("@ShowClientPortalLogo", OverrideBlank(prefs("ShowClientPortalLogo"), 0))
                d.AddParameter("@TimeZoneIndex", nTimeZoneIndex)
                ' LanguageID is sent as a VarChar of length 10 through DBValue, with no default of
                ' its own.
                d.AddParameter("@LanguageID", SqlDbType.VarChar, 10, DBValue(prefs("LanguageID")))
                d.AddParameter("@Theme", OverrideBlank(prefs("Theme"), 1))

                ' The colour and dark mode values use DBValue instead of OverrideBlank, so no
                ' default is put in for them.
                d.AddParameter("@AppBackgroundColor", DBValue(prefs("AppBackgroundColor")))
                d.AddParameter("@AppBarColor", DBValue(prefs("AppBarColor")))
                d.AddParameter("@AppMenuColor", DBValue(prefs("AppMenuColor")))
                d.AddParameter("@AppAccentColor", DBValue(prefs("AppAccentColor")))
                d.AddParameter("@AppBodyColor", DBValue(prefs("AppBodyColor")))

                d.AddParameter("@AppDarkMode", DBValue(prefs("AppDarkMode")))

                d.ExecNonQuery("sptPreferenceUpdateVisualApp")
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            ' Returns response directly, unlike the logo methods, which return setResponse().
            Return response

        End Function

    End Class
End Namespace
