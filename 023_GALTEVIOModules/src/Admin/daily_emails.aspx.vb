' Lets an administrator set, per company, the day and time of four scheduled daily emails (missing
' time, overdue timesheets, budget update, overdue review/approval), plus a weekday frequency for
' the timesheet email. Page_Load reads the company key and time zone index from the session. On
' the first request it loads the stored values through GetData; on postback it runs ReadForm and
' then Update. Update validates the input, converts each local date, hour and minute to UTC, and
' saves it. GetData converts the stored UTC values back to the user's zone. HoursDD, MinsDD and
' MissingTimeSheetFreqDD render dropdowns preselected from the hour, minute and frequency fields
' that ReadForm or GetData filled.
Namespace Admin
	Public Class company_daily_emails
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Company whose preferences are read and written; a value of zero sends the first request
		''' into add mode instead of loading data.
		''' </summary>
		Protected mlCompanyKey As Int64
		''' <summary>
		''' Index of the user's Windows time zone, used both to find its display name and to convert
		''' between local time and UTC.
		''' </summary>
		Protected mlTimeZoneIndex As Int64
		Protected msTimeZone As String

		''' <summary>
		''' Each of the four email settings keeps the same five forms: the stored UTC string, the
		''' local Date, the local date string from the form, and the hour and minute strings that
		''' preselect the dropdowns.
		''' </summary>
		Protected msUTCMissingTime As String
		Protected mdteMissingTime As Date
		Protected msMissingTime As String = ""
		Protected msMissingTimeHour As String
		Protected msMissingTimeMinute As String

		Protected msUTCMissingTimeSheet As String
		Protected mdteMissingTimeSheet As Date
		Protected msMissingTimeSheet As String = ""
		Protected msMissingTimeSheetHour As String
		Protected msMissingTimeSheetMinute As String
		''' <summary>
		''' Weekday filter for the overdue timesheet email: 0 means daily and 1 to 7 mean Sunday to
		''' Saturday, matching the options in MissingTimeSheetFreqDD.
		''' </summary>
		Protected miMissingTimeSheetFreq As Short = 0

		Protected msUTCBudgetUpdate As String
		Protected mdteBudgetUpdate As Date
		Protected msBudgetUpdate As String = ""
		Protected msBudgetUpdateHour As String
		Protected msBudgetUpdateMinute As String

		Protected msUTCMissingApproval As String
		Protected mdteMissingApproval As Date
		Protected msMissingApproval As String = ""
		Protected msMissingApprovalHour As String
		Protected msMissingApprovalMinute As String

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		'Do not delete or move it.
		Private designerPlaceholderDeclaration As System.Object

		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			UsingCalendar = True

			InitPage("adminsetup_acctinfo", "")

			msListingPage = "default.aspx"

			' Both session values must be set before GetTimeZone runs and before ReadForm and
			' Update, which convert times with mlTimeZoneIndex.
			mlCompanyKey = s.CompanyKey
			mlTimeZoneIndex = s.TimeZoneIndex

			GetTimeZone()

			If Not IsPostBack Then
				If (mlCompanyKey = 0) Then
					ClearForm()
					mbAddMode = True
				Else
					GetData()
					mbAddMode = False
				End If
			Else

				' ReadForm also sets msCommandButton and restores mbAddMode from the hidden
				' AddMode field written at the end of this method.
				ReadForm()

				Select Case msCommandButton

					' Save writes only when the page is not in add mode, while any unrecognised
					' button value falls through to Update without that check.
					Case "Save"
						If Not mbAddMode Then
							Update()
						End If
					Case "New"
						ClearForm()
						mbAddMode = True
					Case "Cancel"
						Cancel()
					Case Else
						Update()


				End Select

			End If


			'Call the buttons
			With ctlFormButtons
				.AddButton("  Save  ")
				.AddButton("  Cancel  ")
				.StatusMsg = msStatus
			End With

			' Add hidden field
			AddSecondButton()

			With ctlFormTabs
				.Theme = CShort(mlTheme)
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
				.AddCrumb("Daily Emails", "")
			End With

			' Round-trips the add mode flag so that ReadForm can restore it on the next postback.
			AddField("AddMode", CStr(mbAddMode))

		End Sub

		''' <summary>
		''' Sets msTimeZone by scanning every known Windows time zone for the one whose Index equals
		''' mlTimeZoneIndex; if none matches, msTimeZone keeps its previous value.
		''' </summary>
		Protected Function GetTimeZone() As String

			Dim atz() As GALTEVIO.Framework.Win32TimeZone
			Dim vComparer As New GALTEVIO.Framework.Win32TimeZoneComparer
			Dim tz As GALTEVIO.Framework.Win32TimeZone

			atz = GALTEVIO.Framework.TimeZones.GetTimeZones
			Array.Sort(atz, vComparer)

			For Each tz In atz
				If tz.Index = mlTimeZoneIndex Then
					msTimeZone = tz.DisplayName
				End If
			Next

		End Function

		Private Sub ClearForm()

		End Sub

		Private Sub ReadForm()

			GetButton("Save", "CommandButton")

			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

			' Each setting arrives as a date string plus separate hour and minute dropdown values,
			' which ValidateForm later joins into one local time.
			msMissingTime = u.ToSystemDate(Request.Form("MissingTime"), "", -1)
			msMissingTimeHour = u.OverrideBlank(Request.Form("MissingTimeHour"))
			msMissingTimeMinute = u.OverrideBlank(Request.Form("MissingTimeMinute"))

			msMissingTimeSheet = u.ToSystemDate(Request.Form("MissingTimeSheet"), "", -1)
			msMissingTimeSheetHour = u.OverrideBlank(Request.Form("MissingTimeSheetHour"))
			msMissingTimeSheetMinute = u.OverrideBlank(Request.Form("MissingTimeSheetMinute"))
			' The frequency is converted to Short to match the SmallInt parameter in Update.
			miMissingTimeSheetFreq = CShort(u.OverrideBlank(Request.Form("MissingTimeSheetFreq")))

			msBudgetUpdate = u.ToSystemDate(Request.Form("BudgetUpdate"), "", -1)
			msBudgetUpdateHour = u.OverrideBlank(Request.Form("BudgetUpdateHour"))
			msBudgetUpdateMinute = u.OverrideBlank(Request.Form("BudgetUpdateMinute"))

			msMissingApproval = u.ToSystemDate(Request.Form("MissingApproval"), "", -1)
			msMissingApprovalHour = u.OverrideBlank(Request.Form("MissingApprovalHour"))
			msMissingApprovalMinute = u.OverrideBlank(Request.Form("MissingApprovalMinute"))

		End Sub

		''' <summary>
		''' Only settings with a non-empty date string are checked and converted; a blank date
		''' leaves that setting's UTC string unset for this request.
		''' </summary>
		Private Function ValidateForm() As Boolean


			If msMissingTime.Length > 0 Then
				If Not u.ValidateDate(msMissingTime, "") Then
					u.ErrorAdd("A valid date for Missing Time is required")
					' An invalid date records an error and resets the local date to today without
					' building a UTC value; the error count then makes the function return False,
					' so Update saves nothing.
					mdteMissingTime = CDate(Now.ToShortDateString)
				Else
					mdteMissingTime = CDate(msMissingTime)
					' The local date is joined with the hour and minute, so a date with hour 14
					' and minute 30 parses as that day at 14:30 local time, which ToUTCTime then
					' shifts by the user's zone.
					msUTCMissingTime = CStr(ToUTCTime(Date.Parse(mdteMissingTime.ToShortDateString & " " & msMissingTimeHour & ":" & msMissingTimeMinute), CInt(mlTimeZoneIndex)))
				End If
			End If

			If msMissingTimeSheet.Length > 0 Then
				If Not u.ValidateDate(msMissingTimeSheet, "") Then
					u.ErrorAdd("A valid date for Overdue Timesheets is required")
					mdteMissingTimeSheet = CDate(Now.ToShortDateString)
				Else
					mdteMissingTimeSheet = CDate(msMissingTimeSheet)
					msUTCMissingTimeSheet = CStr(ToUTCTime(Date.Parse(mdteMissingTimeSheet.ToShortDateString & " " & msMissingTimeSheetHour & ":" & msMissingTimeSheetMinute), CInt(mlTimeZoneIndex)))
				End If
			End If

			If msBudgetUpdate.Length > 0 Then
				If Not u.ValidateDate(msBudgetUpdate, "") Then
					u.ErrorAdd("A valid date for Budget Update is required")
					mdteBudgetUpdate = CDate(Now.ToShortDateString)
				Else
					mdteBudgetUpdate = CDate(msBudgetUpdate)
					msUTCBudgetUpdate = CStr(ToUTCTime(Date.Parse(mdteBudgetUpdate.ToShortDateString & " " & msBudgetUpdateHour & ":" & msBudgetUpdateMinute), CInt(mlTimeZoneIndex)))
				End If
			End If

			If msMissingApproval.Length > 0 Then
				If Not u.ValidateDate(msMissingApproval, "") Then
					u.ErrorAdd("A valid date for Overdue Review/Approval is required")
					mdteMissingApproval = CDate(Now.ToShortDateString)
				Else
					mdteMissingApproval = CDate(msMissingApproval)
					msUTCMissingApproval = CStr(ToUTCTime(Date.Parse(mdteMissingApproval.ToShortDateString & " " & msMissingApprovalHour & ":" & msMissingApprovalMinute), CInt(mlTimeZoneIndex)))
				End If
			End If

			' Errors may come from any of the four checks above, so all four are reported together
			' instead of stopping at the first.
			If u.ErrorCount > 0 Then Return False Else Return True
		End Function

		''' <summary>
		''' Cancelling discards the posted values by reloading the stored settings.
		''' </summary>
		Private Sub Cancel()
			GetData()
		End Sub

		''' <summary>
		''' Loads the company's preference row and converts each stored UTC time into the user's
		''' zone, then splits it into a date string, an hour and a minute for the form; a null
		''' column leaves that setting's fields at their defaults.
		''' </summary>
		Private Sub GetData()
			Dim MyDate As Date = Now
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
			row = d.ExecuteDataRow("sptPreferenceGet")

			If d.Populated Then

				' Missing Time
				msUTCMissingTime = u.OverrideNull(row("MissingTime"))
				If msUTCMissingTime.Length > 0 Then
					' For example, 14:30 UTC in a zone five hours behind becomes 9:30 local,
					' giving an hour of "9" and a minute of "30".
					mdteMissingTime = ToLocalTime(CDate(msUTCMissingTime), CInt(mlTimeZoneIndex), -1, #1/1/1900#)
					msMissingTime = mdteMissingTime.ToString
					msMissingTimeHour = mdteMissingTime.Hour.ToString
					msMissingTimeMinute = mdteMissingTime.Minute.ToString
				End If

				' Overdue Timesheets
				msUTCMissingTimeSheet = u.OverrideNull(row("MissingTimeSheet"))
				If msUTCMissingTimeSheet.Length > 0 Then
					mdteMissingTimeSheet = ToLocalTime(CDate(msUTCMissingTimeSheet), CInt(mlTimeZoneIndex), -1, #1/1/1900#)
					msMissingTimeSheet = mdteMissingTimeSheet.ToString
					msMissingTimeSheetHour = mdteMissingTimeSheet.Hour.ToString
					msMissingTimeSheetMinute = mdteMissingTimeSheet.Minute.ToString
					' The frequency is loaded only when a timesheet time exists; otherwise it
					' stays at 0, which means daily.
					miMissingTimeSheetFreq = CShort(u.OverrideNull(row("MissingTimeSheetFreq"), 0L))
				End If

				' Budget Update
				msUTCBudgetUpdate = u.OverrideNull(row("BudgetUpdate"))
				If msUTCBudgetUpdate.Length > 0 Then
					mdteBudgetUpdate = ToLocalTime(CDate(msUTCBudgetUpdate), CInt(mlTimeZoneIndex), -1, #1/1/1900#)
					msBudgetUpdate = mdteBudgetUpdate.ToString
					msBudgetUpdateHour = mdteBudgetUpdate.Hour.ToString
					msBudgetUpdateMinute = mdteBudgetUpdate.Minute.ToString
				End If

				' Overdue Review/Approval
				msUTCMissingApproval = u.OverrideNull(row("MissingApproval"))
				If msUTCMissingApproval.Length > 0 Then
					mdteMissingApproval = ToLocalTime(CDate(msUTCMissingApproval), CInt(mlTimeZoneIndex), -1, #1/1/1900#)
					msMissingApproval = mdteMissingApproval.ToString
					msMissingApprovalHour = mdteMissingApproval.Hour.ToString
					msMissingApprovalMinute = mdteMissingApproval.Minute.ToString
				End If

			Else
				ClearForm()
				' With no row, the form is cleared and the data layer's errors are shown instead.
				msErrors = d.ErrorsHTML
			End If

		End Sub

		''' <summary>
		''' Runs only after ValidateForm succeeds, and passes the UTC strings that ValidateForm
		''' built as SmallDateTime parameters.
		''' </summary>
		Private Sub Update()

			If ValidateForm() Then


				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)

				d.AddParameter("@MissingTime", SqlDbType.SmallDateTime, 16, u.DBValue(msUTCMissingTime), 0, 0)
				d.AddParameter("@MissingTimeSheet", SqlDbType.SmallDateTime, 16, u.DBValue(msUTCMissingTimeSheet), 0, 0)
				d.AddParameter("@MissingTimeSheetFreq", SqlDbType.SmallInt, 16, miMissingTimeSheetFreq, 0, 0)
				d.AddParameter("@BudgetUpdate", SqlDbType.SmallDateTime, 16, u.DBValue(msUTCBudgetUpdate), 0, 0)
				d.AddParameter("@MissingApproval", SqlDbType.SmallDateTime, 16, u.DBValue(msUTCMissingApproval), 0, 0)

				d.ExecNonQuery("sptPreferenceUpdateDailyEmailInfo")

				' The stored procedure signals success by returning 1; any other value is reported
				' as an error and the form keeps the posted values.
				If d.ReturnValue <> 1 Then
					u.ErrorAdd("This value could not be updated")
				Else
					' On success the form reloads from the database, so it shows the stored values
					' converted back to local time, and the preferences list is told to refresh.
					mbAddMode = False
					msStatus = "(Updated)"

					'Reload

					GetData()

					AddRefreshListScript(LIST_preferences)

				End If
			End If

		End Sub


		' Major function to return the correct "time" dropdown for the four options (MissingTime, MissingTimeSheet, BudgetUpdate and MissingApproval)
		Protected Function HoursDD(sTimeType As String) As String

			' Create the list
			Dim dd As New Text.StringBuilder
			' Option values are 24-hour numbers from 0 to 23, the same form as Date.Hour.ToString
			' in GetData, so a stored hour of 14 preselects "2 PM".
			With dd
				.Append("<option value='0'>12 AM</option>")
				.Append("<option value='1'>1 AM</option>")
				.Append("<option value='2'>2 AM</option>")
				.Append("<option value='3'>3 AM</option>")
				.Append("<option value='4'>4 AM</option>")
				.Append("<option value='5'>5 AM</option>")
				.Append("<option value='6'>6 AM</option>")
				.Append("<option value='7'>7 AM</option>")
				.Append("<option value='8'>8 AM</option>")
				.Append("<option value='9'>9 AM</option>")
				.Append("<option value='10'>10 AM</option>")
				.Append("<option value='11'>11 AM</option>")
				.Append("<option value='12'>12 PM</option>")
				.Append("<option value='13'>1 PM</option>")
				.Append("<option value='14'>2 PM</option>")
				.Append("<option value='15'>3 PM</option>")
				.Append("<option value='16'>4 PM</option>")
				.Append("<option value='17'>5 PM</option>")
				.Append("<option value='18'>6 PM</option>")
				.Append("<option value='19'>7 PM</option>")
				.Append("<option value='20'>8 PM</option>")
				.Append("<option value='21'>9 PM</option>")
				.Append("<option value='22'>10 PM</option>")
				.Append("<option value='23'>11 PM</option>")
			End With


			' Set Selected
			Select Case sTimeType
				' An unrecognised sTimeType matches no case, and the function then returns
				' Nothing.
				Case "MissingTime"
					Return u.DDSetSelected(dd.ToString, msMissingTimeHour)
				Case "MissingTimeSheet"
					Return u.DDSetSelected(dd.ToString, msMissingTimeSheetHour)
				Case "BudgetUpdate"
					Return u.DDSetSelected(dd.ToString, msBudgetUpdateHour)
				Case "MissingApproval"
					Return u.DDSetSelected(dd.ToString, msMissingApprovalHour)
			End Select

		End Function
		''' <summary>
		''' Offers only quarter hours; the posted value, such as "30", is what ValidateForm appends
		''' after the colon, so a saved 14:30 reselects ":30".
		''' </summary>
		Protected Function MinsDD(sTimeType As String) As String

			' Create the list
			Dim dd As String = "<option value='00'>:00 </option>" & _
							   "<option value='15'>:15 </option>" & _
							   "<option value='30'>:30 </option>" & _
							   "<option value='45'>:45 </option>"

			Select Case sTimeType
				Case "MissingTime"
					Return u.DDSetSelected(dd, msMissingTimeMinute)
				Case "MissingTimeSheet"
					Return u.DDSetSelected(dd, msMissingTimeSheetMinute)
				Case "BudgetUpdate"
					Return u.DDSetSelected(dd, msBudgetUpdateMinute)
				Case "MissingApproval"
					Return u.DDSetSelected(dd, msMissingApprovalMinute)
			End Select

		End Function
		''' <summary>
		''' Preselects the weekday option whose value equals miMissingTimeSheetFreq, so 3 selects
		''' Tuesday and 0 selects Daily.
		''' </summary>
		Protected Function MissingTimeSheetFreqDD() As String

			' Create the list
			Dim dd As String = "<option value='0'>Daily</option>" & _
							   "<option value='1'>Sunday</option>" & _
							   "<option value='2'>Monday</option>" & _
							   "<option value='3'>Tuesday</option>" & _
							   "<option value='4'>Wednesday</option>" & _
							   "<option value='5'>Thursday</option>" & _
							   "<option value='6'>Friday</option>" & _
							   "<option value='7'>Saturday</option>"

			Return u.DDSetSelected(dd, CStr(miMissingTimeSheetFreq))


		End Function


	End Class
End Namespace
