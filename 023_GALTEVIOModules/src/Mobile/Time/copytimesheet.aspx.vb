' Creates a new time sheet by copying every entry of an existing one into a period the user picks.
' On first load the source sheet key, link source and return page come from the query string, and
' the source sheet's start date is looked up; hidden fields carry these values back on postback.
' When "Create Time Sheet" is posted, the chosen period is split and the day offset from the
' source start date is computed. Each source entry is then shifted by that offset and written to
' the temp table #tTime for checking; the copy procedure runs and the page redirects only when no
' errors were recorded. NewTimeSheetsDD and UserDD render the option lists the form posts back.
Imports GALTEVIO.Framework

Namespace Mobile.Time
Partial Class copytimesheet
	Inherits GALTEVIO.Framework.Page

	Protected mlUserKey As Long
	Protected miTimeSheetMode As Short						'1 weekly, 2 monthly, 0 advanced
	''' <summary>
	''' Read from the company time options and treated as 1 when null; 0 means a period that already
	''' has a sheet may not be chosen.
	''' </summary>
	Protected miAllowOverlap As Short
	Protected msSelectedOption As String
	Protected mlCopyTimeSheetKey As Long
	''' <summary>
	''' Start date of the source sheet, kept as a string; it is the base date the day offset is
	''' measured from.
	''' </summary>
	Protected mdteCopyStartDate As String
	''' <summary>
	''' Whole days from the source start date to the new period's start date, added to every copied
	''' work date.
	''' </summary>
	Protected mlDaysToAdd As Long
	''' <summary>
	''' Stays 0 unless the copy procedure succeeds, so Page_Load redirects only after a successful
	''' copy.
	''' </summary>
	Protected mlTimeSheetKey As Long = 0
	Protected mdteStartDate As String					'selected date parameters
	Protected mdteEndDate As String
	Private miLinkSource As Short
	Private msReturnPage As String
	Private msReturnLink As String


#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("billingusetimesheet", "")
		MobileHeader.s = s

		DualModeQS = True

		' Runs on every request, because CreateTimeSheet reads miAllowOverlap during the postback.
		GetTimeSettings()
		mlUserKey = s.UserKey

		If IsPostBack Then
			GetButton("Save", "CommandButton")
			ReadForm()
			If msCommandButton = "Create Time Sheet" Then
				CreateTimeSheet()
				If mlTimeSheetKey > 0 Then
					' Reads the identity output again from the shared data object; no other
					' command runs between the copy and this redirect.
					Response.Redirect(u.BuildLink("singleentry.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & d.GetIdentity("@oIdentity"), False))
				End If
			End If
		Else
			mlCopyTimeSheetKey = CLng(u.OverrideBlank(QS("CopyTimeSheetKey", False)))
			' Must follow the key assignment above, since the lookup uses mlCopyTimeSheetKey.
			GetCopyStartDate()
			miLinkSource = CShort(u.OverrideBlank(QS("LinkSource", False)))
			msReturnPage = u.OverrideBlank(QS("ReturnPage", False))
		End If

		ctlFormButtons.AddButton("Create Time Sheet")
		AddSecondButton()
		' These hidden fields round-trip the first-load state so ReadForm can restore it on
		' postback.
		AddField("CopyTimeSheetKey", CStr(mlCopyTimeSheetKey))
		AddField("CopyStartDate", mdteCopyStartDate)
        AddField("LinkSource", CStr(miLinkSource))
        AddField("ReturnPage", msReturnPage)
		AddField("ReturnLink", msReturnLink)
	End Sub

	Private Sub GetTimeSettings()

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		row = d.ExecuteDataRow("sptTimeOptionGet")
		' A null period setting falls back to 1, which the field comment calls weekly.
		miTimeSheetMode = CShort(u.OverrideNull(row.Item("TimeSheetPeriod"), 1L))
		miAllowOverlap = CShort(u.OverrideNull(row.Item("AllowOverlap"), 1L))

	End Sub

	Private Sub GetCopyStartDate()

		d.RemoveParameters(False)
		d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlCopyTimeSheetKey)
		row = d.ExecuteDataRow("sptTimeSheetGet")
		' If the source sheet is not found, today is used, so DateDiff always has a base date.
		If d.Populated Then
			mdteCopyStartDate = CStr(u.OverrideNull(row.Item("StartDate"), Now))
		Else
			mdteCopyStartDate = CStr(Now)
		End If
	End Sub

	Private Sub ReadForm()

		mlCopyTimeSheetKey = CLng(u.OverrideBlank(Request.Form("CopyTimeSheetKey")))
		mlUserKey = CLng(u.OverrideBlank(Request.Form("UserKey")))
		' Choosing another user requires the billingviewalltime right; without it the key reverts
		' to the signed-in user and an error is recorded.
		If mlUserKey <> s.UserKey And Not s.Right("billingviewalltime") Then
			mlUserKey = s.UserKey
			u.ErrorAdd("The selected user is not available")
		End If
		mdteCopyStartDate = u.OverrideBlank(Request.Form("CopyStartDate"))
		miLinkSource = CShort(u.OverrideBlank(Request.Form("LinkSource")))
		msReturnPage = u.OverrideBlank(Request.Form("ReturnPage"))
		' Copying for a different user forces link source 2, and that value is passed on in the
		' redirect.
		If mlUserKey <> s.UserKey Then miLinkSource = 2
	End Sub

	Private Sub CreateTimeSheet()
		Dim sSplit() As String
		Dim sTimePeriod As String

		sTimePeriod = u.OverrideBlank(Request.Form("TimePeriod"))
		If sTimePeriod.Length = 0 Then
			u.ErrorAdd("No Time Period was selected")
		Else
			' The posted value has the form begin|end|AlreadyCreated, as built by NewTimeSheetsDD,
			' so exactly three parts are expected even when the third is empty.
			sSplit = Split(sTimePeriod, "|")
			If sSplit.Length <> 3 Then
				u.ErrorAdd("The system was not able to determine a time period")
			Else
				If miAllowOverlap = 0 Then									'If overlap not allowed
					' A non-empty third part means the period already has a sheet; exiting leaves
					' mlTimeSheetKey at 0, so no redirect happens.
					If Len(sSplit(2)) > 0 Then
						AppendError("Timesheet dates may not overlap")
						Exit Sub
					End If
				End If
				mdteStartDate = sSplit(0)						'Start date of time period (or cycle date itself)
				mdteEndDate = sSplit(1)							'End date
				' For a source starting on a Monday and a period starting two Mondays later, the
				' result is 14. Copying into an earlier period gives a negative count.
				mlDaysToAdd = DateDiff(Microsoft.VisualBasic.DateInterval.Day, CDate(mdteCopyStartDate), CDate(mdteStartDate))
				UpdateTemp()
			End If
		End If
	End Sub

	Private Sub UpdateTemp()
		Dim sCreate As String
		Dim odvTime As DataView
		Dim orvTime As DataRowView
		Dim sProjectNumber As String
		Dim iErrNumber As Integer

		sCreate = "CREATE TABLE #tTime ( "
		sCreate &= "		 RowNumber INT NULL"
		sCreate &= "		,ProjectNumber VARCHAR(50) NULL"
		sCreate &= "		,ErrorNumber INT NULL"
		sCreate &= "		,TimeKey uniqueidentifier NULL"
		sCreate &= "		,TimeSheetKey INT NULL"
		sCreate &= "		,UserKey INT NULL"
		sCreate &= "		,ProjectKey INT NULL"
		sCreate &= "		,TaskKey INT NULL"
		sCreate &= "		,ServiceKey INT NULL"
		sCreate &= "		,RateLevel int NULL"
		sCreate &= "		,WorkDate smalldatetime NULL"
		sCreate &= "		,StartTime smalldatetime NULL"
		sCreate &= "		,EndTime smalldatetime NULL"
		sCreate &= "		,ActualHours decimal(24,4) NULL"
		sCreate &= "		,PauseHours decimal(24,4) NULL"
		sCreate &= "		,ActualRate money NULL"
		sCreate &= "		,Comments varchar(2000) NULL"
		sCreate &= "		,CostRate money NULL"
		sCreate &= "		,DetailTaskKey INT NULL"
        sCreate &= "     ,DepartmentKey INT NULL  "
		sCreate &= "		,CurrencyID varchar(10) NULL"
		sCreate &= "		,ExchangeRate decimal(24,7) NULL"
		sCreate &= "		,HCostRate money NULL"
		sCreate &= "		) 	"

		' #tTime lives only as long as this connection, so the connection must stay open through
		' the inserts, the error query and the copy. It is reopened to auto-close at the end.
		d.AutoCloseConnection = False
		d.RemoveParameters(False)
		' The empty catch lets the copy go on when #tTime already exists on the connection.
		Try
			d.ExecNonQuery(CommandType.Text, sCreate, True)
		Catch ex As Exception
		End Try
		' Clears rows left from an earlier attempt for the same source sheet, so their error codes
		' are not reported again.
		d.ExecNonQuery(CommandType.Text, "DELETE #tTime WHERE TimeSheetKey = " & CStr(mlCopyTimeSheetKey), True)

		d.RemoveParameters(False)
		d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlCopyTimeSheetKey)
		odvTime = d.ExecuteDataView("sptTimeGetList")
		For Each orvTime In odvTime
			Dim sWorkDate, sStartTime, sEndTime As String

			' A missing work date falls back to now before the shift is applied.
			sWorkDate = CStr(u.OverrideNull(orvTime.Item("WorkDate"), Now))
			sStartTime = u.OverrideNull(orvTime.Item("StartTime"), "")
			sEndTime = u.OverrideNull(orvTime.Item("EndTime"), "")
			' Moves the date by the offset and keeps only the date part; with an offset of 14, an
			' entry on a Wednesday lands on the Wednesday two weeks later.
			sWorkDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, mlDaysToAdd, CDate(sWorkDate)).ToShortDateString
			' Times are cut down to time of day so InsertTemp can join them onto the shifted work
			' date; text that does not parse becomes empty and is stored as NULL.
			If sStartTime.Length > 0 Then
				If IsDate(sStartTime) Then
					sStartTime = CDate(sStartTime).ToShortTimeString
				Else
					sStartTime = ""
				End If
			End If
			If sEndTime.Length > 0 Then
				If IsDate(sEndTime) Then
					sEndTime = CDate(sEndTime).ToShortTimeString
				Else
					sEndTime = ""
				End If
			End If

			' Every row is sent as row number 0, and missing hours default to 0.0.
			InsertTemp(0, orvTime.Item("ProjectKey"), orvTime.Item("TaskKey"), orvTime.Item("ServiceKey"), sWorkDate, sStartTime, sEndTime, u.OverrideNull(orvTime.Item("ActualHours"), 0.0, 3), u.OverrideNull(orvTime.Item("PauseHours"), 0.0, 3), orvTime.Item("Comments"), orvTime.Item("RateLevel"))
		Next
		odvTime.Dispose()

		'	is set to get the rate from the Client, however no rate was found for the Client."
		'	is set to get the rate from the Project, however no rate was found for the Project."
		'	is set to get the rate from the Project/User, however no rate was found for the Project/User."
		'	is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected."
		'	No rate could be found for the Service or a Service was not selected on a time entry without project, and no rate was found for the User."
		'	There is no rate sheet specified for the project XXXXX
		'	There is no task specified for the project XXXXX

		d.RemoveParameters(False)
		' DISTINCT reports each project and error code pair once, however many entries share it.
		odvTime = d.ExecuteDataView(CommandType.Text, "SELECT DISTINCT ProjectNumber, ErrorNumber FROM #tTime WHERE ErrorNumber <> 0 AND TimeSheetKey = " & mlCopyTimeSheetKey)
		For Each orvTime In odvTime
			sProjectNumber = u.OverrideNull(orvTime.Item("ProjectNumber"), "")
			iErrNumber = CInt(u.OverrideNull(orvTime.Item("ErrorNumber"), 0L))

			' Negative codes map to messages; a code not listed here adds no message.
			Select Case iErrNumber
				Case -1
					AppendError("The Project " & sProjectNumber & " is set to get the rate from the Client, however no rate was found for the Client.")
				Case -2
					AppendError("The Project " & sProjectNumber & "  is set to get the rate from the Project, however no rate was found for the Project.")
				Case -3
					AppendError("The Project " & sProjectNumber & "  is set to get the rate from the Project/User, however no rate was found for the Project/User.")
				Case -4
					AppendError("The Project " & sProjectNumber & "  is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.")
				Case -5
					AppendError("There is no rate sheet specified for the project " & sProjectNumber & " ")
				Case -6
					AppendError("There is no task specified for the project " & sProjectNumber & " ")
				Case -7
					AppendError("The Project " & sProjectNumber & "  is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.")
				Case -8
					AppendError("The Project " & sProjectNumber & "  is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.")
				Case -100
					AppendError("No rate could be found for the Service or a Service was not selected on a time entry without project, and no rate was found for the User.")
				Case -200
					AppendError("Missing Start Time on a time entry")
				Case -201
					AppendError("Missing End Time on a time entry")
				Case -202
					AppendError("Missing Comments on a time entry")
			End Select
		Next

		' The real copy runs only when no errors are counted, including failed temp inserts and a
		' disallowed user choice.
		If u.ErrorCount = 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@CopyTimeSheetKey", SqlDbType.Int, mlCopyTimeSheetKey)
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, mdteStartDate)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, mdteEndDate)
			' Created date is today's date without the time.
			d.AddParameter("@DateCreated", SqlDbType.SmallDateTime, Now.ToShortDateString)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptTimeSheetCopy")
			If d.ErrorCount = 0 Then
				' The new key is taken only when the call raised no errors and returned a positive
				' value.
				If d.ReturnValue > 0 Then mlTimeSheetKey = d.GetIdentity("@oIdentity")
			End If
		End If
		d.AutoCloseConnection = True
	End Sub

	Private Sub InsertTemp(ByVal Line As Integer, _
	ByVal lProjectKey As Object, ByVal lTaskKey As Object, ByVal lServiceKey As Object, ByVal dteWorkDate As Object, ByVal dteStartTime As Object, ByVal dteEndTime As Object, _
	ByVal dActualHours As Object, ByVal dPauseHours As Object, ByVal sComments As Object, ByVal lRateLevel As Object)

		' Parameters are shared across calls on d, so the previous entry's list must be cleared
		' first.
		d.RemoveParameters(False)
		d.AddParameter("@RowNumber", SqlDbType.Int, Line)
		d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlCopyTimeSheetKey)
		d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
		d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(lProjectKey, 0L))
		d.AddParameter("@TaskKey", SqlDbType.Int, u.DBValue(lTaskKey, 0L))
		d.AddParameter("@ServiceKey", SqlDbType.Int, u.DBValue(lServiceKey, 0L))
		d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, u.DBValue(dteWorkDate))
		' Start and end are built by joining the shifted work date and the time text, so they fall
		' on the new day; empty times are sent as NULL.
		If Len(dteStartTime) > 0 Then
			d.AddParameter("@StartTime", SqlDbType.SmallDateTime, dteWorkDate & " " & dteStartTime)
		Else
			d.AddParameter("@StartTime", SqlDbType.SmallDateTime, DBNull.Value)
		End If
		If Len(dteEndTime) > 0 Then
			d.AddParameter("@EndTime", SqlDbType.SmallDateTime, dteWorkDate & " " & dteEndTime)
		Else
			d.AddParameter("@EndTime", SqlDbType.SmallDateTime, DBNull.Value)
		End If
		d.AddParameterDec("@ActualHours", u.DBValue(dActualHours))
		d.AddParameterDec("@PauseHours", u.DBValue(dPauseHours))
		d.AddParameter("@Comments", SqlDbType.VarChar, 2000, u.DBValue(sComments), 0, 0)
		d.AddParameter("@RateLevel", SqlDbType.Int, 16, u.DBValue(lRateLevel), 0, 0)
		' Marks the insert as part of a copy.
		d.AddParameter("@Copying", SqlDbType.TinyInt, 16, 1, 0, 0)
		d.AddParameter("@DetailTaskKey", DBNull.Value, 0, 0)
        d.ExecNonQuery("sptTimeInsertTemp")

		' A failed insert is recorded and the loop in UpdateTemp moves on to the next entry.
		If d.ErrorCount <> 0 Then
			u.ErrorAdd("An error occurred while saving timesheet")
		End If
	End Sub

	''' <summary>
	''' Builds the option markup for the period list, with each value in the
	''' begin|end|AlreadyCreated form that CreateTimeSheet splits.
	''' </summary>
	Protected Function NewTimeSheetsDD() As String
		Dim sSql As String
		Dim dv As DataView
		Dim ds As DataRowView
		Dim dteBeginPeriod As Date
		Dim dteEndPeriod As Date
		Dim sDate As String
		Dim sDateEnd As String
		Dim SB As System.Text.StringBuilder

		SB = New System.Text.StringBuilder
		' Keeps the connection open so #TimePeriods still exists when spLoadTimePeriods runs on
		' it.
		d.AutoCloseConnection = False
		sSql = "IF EXISTS (SELECT * From sysobjects WHERE name = '#TimePeriods') DROP TABLE #TimePeriods"

		d.RemoveParameters(False)
		d.ExecNonQuery(CommandType.Text, sSql, True)

		sSql = "CREATE TABLE #TimePeriods"
		sSql &= " (BeginPeriod smalldatetime null,"
		sSql &= " EndPeriod smalldatetime null,"
		sSql &= " AlreadyCreated char(50) null)"

		d.ExecNonQuery(CommandType.Text, sSql, True)

		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
		dv = d.ExecuteDataView("spLoadTimePeriods")

		If d.Populated Then
			For Each ds In dv
				dteBeginPeriod = CDate(ds.Item("BeginPeriod"))
				dteEndPeriod = CDate(ds.Item("EndPeriod"))
				sDate = u.ToLocalDate(dteBeginPeriod.ToShortDateString, -1)
				sDateEnd = u.ToLocalDate(dteEndPeriod.ToShortDateString, -1)
				' AlreadyCreated goes into both the value and the visible text, so a period that
				' already has a sheet is labelled and is refused when overlap is off.
				SB.Append("<option value='" & CStr(dteBeginPeriod) & "|" & CStr(dteEndPeriod) & "|" & ds.Item("AlreadyCreated") & "'")
				' The period that contains today is preselected, compared on date only; for
				' example, a period running from the 1st to the 7th is selected on the 3rd.
				If dteBeginPeriod <= CDate(Now.ToShortDateString) And dteEndPeriod >= CDate(Now.ToShortDateString) Then
					SB.Append(" Selected")
				End If
				SB.Append(">" & sDate & " - " & sDateEnd & " " & ds.Item("AlreadyCreated") & "</option>")
			Next
			Return SB.ToString
		Else
			' With no periods, the single empty option posts an empty value, which CreateTimeSheet
			' reports as no period selected.
			Return "<option value=''></option>"
		End If
	End Function

	''' <summary>
	''' Builds the company user list with mlUserKey preselected; the posted UserKey is what ReadForm
	''' checks against the viewing right.
	''' </summary>
	Protected Function UserDD() As String
		Dim dv As DataView
		Dim sResult As String

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@UserKey", mlUserKey, 0, 0)
		dv = d.ExecuteDataView("spUserGetForCompany")
		sResult = u.DDBuildDropDown(dv, "UserName", "UserKey", False)
		Return u.DDSetSelected(sResult, CStr(mlUserKey))
	End Function
End Class
End Namespace
