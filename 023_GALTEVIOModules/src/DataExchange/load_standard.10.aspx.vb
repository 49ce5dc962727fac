' Loads a company's standard setup records into the database: GL accounts, a time rate sheet and
' its rates, template projects, tasks and their predecessor links, custom field definitions and
' company strings. Each method builds a fresh named parameter list and runs one stored procedure,
' except InsertTimeRateSheetDetail, which runs an INSERT…SELECT text command. Callers chain the
' results: the key from InsertTimeRateSheet feeds InsertTimeRateSheetDetail, and task keys like
' those from InsertTask feed InsertTaskPredecessor. The shared field mlCompanyKey supplies the
' company, except in InsertStringCompany. Only InsertGLAccount catches errors and reports them
' through msbStatus; exceptions from the other methods go to the caller.
Imports System.Data
Imports GALTEVIO.Modules.Admin
Imports GALTEVIO.Framework
Imports GALTEVIO.Components


Namespace DataExchange
Partial Class load_standard
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Adds one GL account for the company in mlCompanyKey and returns nothing, so a caller learns
	''' of failures only by reading msbStatus afterwards. The parent is given by account number, not
	''' by key, so the procedure resolves it.
	''' </summary>
	Protected Sub InsertGLAccount(ByVal sAccountNumber As String, ByVal sAccountName As String, ByVal lType As Long, ByVal iRollup As Integer, ByVal sParentAccountNumber As String)
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
		d.AddParameter("@AccountNumber", SqlDbType.VarChar, 100, sAccountNumber)
		d.AddParameter("@AccountName", SqlDbType.VarChar, 200, sAccountName)
		d.AddParameter("@AccountType", SqlDbType.Int, 16, lType)
		d.AddParameter("@Rollup", SqlDbType.TinyInt, 16, iRollup)
		' An empty parent number is sent as NULL, which marks a top-level account. For example, ""
		' becomes NULL and "1000" is sent as "1000".
		If sParentAccountNumber.Length = 0 Then
			d.AddParameter("@ParentAccountNumber", SqlDbType.VarChar, 100, System.DBNull.Value)
		Else
			d.AddParameter("@ParentAccountNumber", SqlDbType.VarChar, 100, sParentAccountNumber)
		End If
		' The description is always sent as NULL, because this method has no description argument.
		d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)
		' Only duplicate-key errors from the procedure pass silently. Any other error is added to
		' the status and the load goes on with the next account.
		Try
			d.ExecNonQuery("spLoadStandardGLAccount")
		Catch ex As System.Data.SqlClient.SqlException When ex.Number = 2627 OrElse ex.Number = 2601
			' just let it pass on dups
		Catch ex As Exception
			' Each failure appends "<br>GL Account <number> Error: <message>", so msbStatus
			' collects one HTML line per failed account over a whole load.
			msbStatus.Append("<br>GL Account " & sAccountNumber & " Error: " & ex.Message)
		End Try
	End Sub

	Protected Function InsertTimeRateSheet(ByVal sTimeRateSheetName As String) As Long
		d.RemoveParameters(False)
		d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, sTimeRateSheetName)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
		d.AddParameter("@Active", SqlDbType.TinyInt, 1)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptTimeRateSheetInsert")
		Return d.GetIdentity("@oIdentity")
	End Function

	''' <summary>
	''' Copies the four hourly rates of every tService row for the company into the given sheet, one
	''' detail row per service. If the company has no services, no rows are added. The two keys are
	''' Long values joined into the SQL text, not sent as parameters.
	''' </summary>
	Protected Sub InsertTimeRateSheetDetail(ByVal lTimeRateSheetKey As Long)
		d.RemoveParameters(False)
		Dim sSQL As String = "insert tTimeRateSheetDetail (TimeRateSheetKey, ServiceKey, "
		sSQL &= "HourlyRate1, HourlyRate2, HourlyRate3, HourlyRate4) "
		sSQL &= "select " & lTimeRateSheetKey & ", ServiceKey, "
		sSQL &= "HourlyRate1, HourlyRate2, HourlyRate3, HourlyRate4 "
		' The nolock hint reads tService without waiting on other transactions' locks, so
		' uncommitted service rates can be copied.
		sSQL &= vbTab & "from tService (nolock) "
		sSQL &= "where  CompanyKey = " & mlCompanyKey
		d.ExecNonQuery(CommandType.Text, sSQL, True)
	End Sub

	''' <summary>
	''' Creates a project through spLoadStandardProject and returns the procedure's return value as
	''' Object, not an output identity. Client, rate sheet, office, manager and notes are always
	''' NULL, and every project is created open with status "TEMPLATE".
	''' </summary>
	Protected Function InsertProject(ByVal sProjectName As String, ByVal sProjectNumber As String, ByVal sProjectType As String, ByVal iGetRateFrom As Integer, ByVal cHourlyRate As Decimal, _
			ByVal iOverrideRate As Integer, ByVal iNonBillable As Integer, ByVal sStartDate As String, ByVal sCompleteDate As String, ByVal iWorkMon As Integer, ByVal iWorkTue As Integer, _
			ByVal iWorkWed As Integer, ByVal iWorkThur As Integer, ByVal iWorkFri As Integer, ByVal iWorkSat As Integer, ByVal iWorkSun As Integer) As Object
		'spLoadStandardProject
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
		' The creating user comes from s.UserKey, not from an argument.
		d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
		d.AddParameter("@ProjectName", SqlDbType.VarChar, 100, sProjectName)
		' The short name is the first 25 characters of the project name. A 30-character name keeps
		' its first 25 characters, and a shorter name is sent whole.
		d.AddParameter("@ProjectShortName", SqlDbType.VarChar, 25, Left(sProjectName, 25))
		d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, sProjectNumber)
		d.AddParameter("@ProjectType", SqlDbType.VarChar, 100, u.DBValue(sProjectType))
		d.AddParameter("@ClientID", SqlDbType.VarChar, 50, DBNull.Value)
		d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 50, DBNull.Value)
		d.AddParameter("@GetRateFrom", SqlDbType.Int, 16, u.DBValue(iGetRateFrom))
		d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(cHourlyRate))
		d.AddParameter("@RateSheet", SqlDbType.VarChar, 100, DBNull.Value)
		d.AddParameter("@OverrideRate", SqlDbType.Int, 16, u.DBValue(iOverrideRate))
		d.AddParameter("@NonBillable", SqlDbType.Int, 16, u.DBValue(iNonBillable))
		d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(sStartDate))
		d.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, u.DBValue(sCompleteDate))
		d.AddParameter("@WorkMon", SqlDbType.Int, 16, u.DBValue(iWorkMon))
		d.AddParameter("@WorkTue", SqlDbType.Int, 16, u.DBValue(iWorkTue))
		d.AddParameter("@WorkWed", SqlDbType.Int, 16, u.DBValue(iWorkWed))
		d.AddParameter("@WorkThur", SqlDbType.Int, 16, u.DBValue(iWorkThur))
		d.AddParameter("@WorkFri", SqlDbType.Int, 16, u.DBValue(iWorkFri))
		' Saturday and Sunday pass a second argument of 0 to DBValue, unlike the weekday flags
		' above.
		d.AddParameter("@WorkSat", SqlDbType.Int, 16, u.DBValue(iWorkSat, 0))
		d.AddParameter("@WorkSun", SqlDbType.Int, 16, u.DBValue(iWorkSun, 0))
		d.AddParameter("@Office", SqlDbType.VarChar, 200, DBNull.Value)
		d.AddParameter("@AccountManagerID", SqlDbType.VarChar, 50, DBNull.Value)
		d.AddParameter("@Closed", SqlDbType.Int, 16, 0)
		' Every project loaded here gets the status ID "TEMPLATE".
		d.AddParameter("@ProjectStatusID", SqlDbType.VarChar, 30, "TEMPLATE")
		d.AddParameter("@ProjectBillingStatusID", SqlDbType.VarChar, 30, DBNull.Value)
		d.AddParameter("@StatusNotes", SqlDbType.VarChar, 100, DBNull.Value)
		d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBNull.Value)
		d.ExecNonQuery("spLoadStandardProject")
		Return d.ReturnValue
	End Function

	Private Function InsertTask(ByVal sProjectNumber As String, ByVal sTaskID As String, ByVal sTaskName As String, ByVal sDescription As String, ByVal iTaskType As Integer, ByVal sSummaryTaskID As String,
																											ByVal cHourlyRate As Decimal, ByVal dMarkup As Decimal, _
																											ByVal iShowDescOnEst As Integer, ByVal iTaxable As Integer, ByVal iTaxable2 As Integer, ByVal sWorkTypeID As String, ByVal sBaseStart As String, ByVal sBaseComplete As String,
																											ByVal sPlanStart As String, ByVal sPlanComplete As String, lPlanDuration As Long,
																											ByVal sActStart As String, ByVal sActComplete As String, ByVal iPercComp As Integer, ByVal iTaskConstraint As Integer,
																											ByVal iScheduleTask As Integer, ByVal iMoneyTask As Integer, ByVal sBudgetTaskID As String, ByVal iTrackBudget As Integer, ByVal iHideFromClient As Integer, ByVal iAllowAnyone As Integer,
																											ByVal sConstraintDate As String, ByVal iWorkAnyDay As Integer, ByVal iProjectOrder As Integer, ByVal iDisplayOrder As Integer, ByVal iTaskLevel As Integer, ByVal iPriority As Integer, ByVal iPercCompSeparate As Integer) As Long
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
		d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, u.DBValue(sProjectNumber))
		d.AddParameter("@TaskID", SqlDbType.VarChar, 30, u.DBValue(sTaskID))
		d.AddParameter("@SummaryTaskID", SqlDbType.VarChar, 30, u.DBValue(sSummaryTaskID))
		d.AddParameter("@BudgetTaskID", SqlDbType.VarChar, 30, u.DBValue(sBudgetTaskID))
		d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, u.DBValue(sWorkTypeID))
		d.AddParameter("@TaskName", SqlDbType.VarChar, 300, u.DBValue(sTaskName))
		d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(sDescription))
		d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(iTaskType))
		d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(cHourlyRate))
		' Markup goes through AddParameterDec without an explicit SQL type or size, unlike the
		' other values.
		d.AddParameterDec("@Markup", u.DBValue(dMarkup))
		d.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, u.DBValue(iShowDescOnEst))
		d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(iTaxable))
		d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(iTaxable2))
		d.AddParameter("@BaseStart", SqlDbType.SmallDateTime, 16, u.DBValue(sBaseStart))
		d.AddParameter("@BaseComplete", SqlDbType.SmallDateTime, 16, u.DBValue(sBaseComplete))
		d.AddParameter("@PlanStart", SqlDbType.SmallDateTime, 16, u.DBValue(sPlanStart))
		d.AddParameter("@PlanComplete", SqlDbType.SmallDateTime, 16, u.DBValue(sPlanComplete))
		d.AddParameter("@PlanDuration", SqlDbType.Int, 16, u.DBValue(lPlanDuration))
		d.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, u.DBValue(sActStart))
		d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, u.DBValue(sActComplete))
		d.AddParameter("@TaskConstraint", SqlDbType.SmallInt, 16, u.DBValue(iTaskConstraint))
		' Comments are always NULL because the method takes no comments argument.
		d.AddParameter("@Comments", SqlDbType.VarChar, 1000, DBNull.Value)
		d.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, u.DBValue(iScheduleTask))
		d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, u.DBValue(iTrackBudget))
		d.AddParameter("@MoneyTask", SqlDbType.TinyInt, 16, u.DBValue(iMoneyTask))
		d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, u.DBValue(iHideFromClient))
		d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, u.DBValue(iAllowAnyone))
		d.AddParameter("@ConstraintDate", SqlDbType.SmallDateTime, 16, u.DBValue(sConstraintDate))
		d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, u.DBValue(iWorkAnyDay))
		d.AddParameter("@ProjectOrder", SqlDbType.SmallInt, 16, u.DBValue(iProjectOrder))
		d.AddParameter("@DisplayOrder", SqlDbType.SmallInt, 16, u.DBValue(iDisplayOrder))
		d.AddParameter("@TaskLevel", SqlDbType.SmallInt, 16, u.DBValue(iTaskLevel))
		d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(iPriority))
		d.AddParameter("@PercCompSeparate", SqlDbType.SmallInt, 16, u.DBValue(iPercCompSeparate))
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("spLoadStandardTask")
		Return d.GetIdentity("@oIdentity")
	End Function

	''' <summary>
	''' Links two existing task keys as successor and predecessor, with a dependency type of up to
	''' 10 characters and a lag, and returns the new link's key. Both tasks must already exist, so
	''' this runs after InsertTask has produced their keys.
	''' </summary>
	Private Function InsertTaskPredecessor(ByVal lTaskKey As Long, ByVal lPredecessorKey As Long, ByVal sType As String, ByVal lLag As Long) As Long
		d.RemoveParameters(False)
		d.AddParameter("@TaskKey", SqlDbType.Int, 16, lTaskKey)
		d.AddParameter("@PredecessorKey", SqlDbType.Int, 16, lPredecessorKey)
		d.AddParameter("@Type", SqlDbType.VarChar, 10, u.DBValue(sType))
		d.AddParameter("@Lag", SqlDbType.Int, 16, u.DBValue(lLag))
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptTaskPredecessorInsert")
		Return d.GetIdentity("@oIdentity")
	End Function


	''' <summary>
	''' Defines one custom field for an owner entity and returns its new key. The
	''' conditional-display settings are not taken as arguments: the display view mode is always 0
	''' and the display-when rule is always NULL.
	''' </summary>
	Private Function InsertFieldDef(ByVal lOwnerEntityKey As Long,
																  ByVal sAssociatedEntity As String,
																  ByVal sFieldName As String,
																  ByVal sDescription As String,
																  ByVal iDisplayType As Integer,
																  ByVal sCaption As String,
																  ByVal sHint As String,
																  ByVal lSize As Long,
																  ByVal lMinSize As Long,
																  ByVal lMaxSize As Long,
																  ByVal lTextRows As Long,
																  ByVal sValueList As String,
																  ByVal iRequired As Integer,
																  ByVal iActive As Integer,
																  ByVal iOnlyAuthorEdit As Integer) As Long
		d.RemoveParameters(False)
		d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, u.DBValue(lOwnerEntityKey))
		d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, u.DBValue(sAssociatedEntity))
		d.AddParameter("@FieldName", SqlDbType.VarChar, 75, u.DBValue(sFieldName))
		d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(sDescription))
		d.AddParameter("@DisplayType", SqlDbType.SmallInt, 16, u.DBValue(iDisplayType))
		d.AddParameter("@Caption", SqlDbType.VarChar, 75, u.DBValue(sCaption))
		d.AddParameter("@Hint", SqlDbType.VarChar, 300, u.DBValue(sHint))
		d.AddParameter("@Size", SqlDbType.Int, 16, u.DBValue(lSize))
		d.AddParameter("@MinSize", SqlDbType.Int, 16, u.DBValue(lMinSize))
		d.AddParameter("@MaxSize", SqlDbType.Int, 16, u.DBValue(lMaxSize))
		d.AddParameter("@TextRows", SqlDbType.Int, 16, u.DBValue(lTextRows))
		d.AddParameter("@ValueList", SqlDbType.VarChar, 4000, u.DBValue(sValueList))
		d.AddParameter("@Required", SqlDbType.TinyInt, 16, u.DBValue(iRequired))
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(iActive))
		d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, u.DBValue(iOnlyAuthorEdit))
		d.AddParameter("@MapTo", SqlDbType.Int, 16, System.DBNull.Value)
		d.AddParameter("@DisplayViewMode", SqlDbType.TinyInt, 16, 0)
		d.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, System.DBNull.Value)
		d.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.TinyInt, 16, System.DBNull.Value)
		d.AddParameter("@DisplayWhenValue", SqlDbType.VarChar, 1000, System.DBNull.Value)
		' Here the output parameter is declared directly as an Int with ParameterDirection.Output
		' rather than through AddIdentity, but GetIdentity reads it back the same way.
		d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
		d.ExecNonQuery("spCF_tFieldDefInsert")
		Return d.GetIdentity("@oIdentity")
	End Function


''' <summary>
''' Stores a company's custom wording for one string ID. Unlike the other methods, it takes the
''' company key as an argument instead of reading mlCompanyKey.
''' </summary>
Private Sub InsertStringCompany(ByVal lCompanyKey As Long, ByVal sStringID As String, ByVal sStringSingular As String, ByVal sStringPlural As String, ByVal sStringDropDown As String)
	d.RemoveParameters(False)
	d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey)
	d.AddParameter("@StringID", SqlDbType.VarChar, 50, sStringID)
	' Each text is cut to its column size, 500, 500 and 4000 characters, before it is sent. A
	' 600-character singular sends its first 500 characters. An empty string, or Nothing, which
	' Len also counts as 0, is sent as NULL.
	If Len(sStringSingular) > 0 Then d.AddParameter("@StringSingular", SqlDbType.VarChar, 500, Microsoft.VisualBasic.Left(sStringSingular, 500)) Else d.AddParameter("@StringSingular", SqlDbType.VarChar, 500, DBNull.Value)
	If Len(sStringPlural) > 0 Then d.AddParameter("@StringPlural", SqlDbType.VarChar, 500, Microsoft.VisualBasic.Left(sStringPlural, 500)) Else d.AddParameter("@StringPlural", SqlDbType.VarChar, 500, DBNull.Value)
	If Len(sStringDropDown) > 0 Then d.AddParameter("@StringDropDown", SqlDbType.VarChar, 4000, Microsoft.VisualBasic.Left(sStringDropDown, 4000)) Else d.AddParameter("@StringDropDown", SqlDbType.VarChar, 4000, DBNull.Value)
	d.ExecNonQuery("sptStringCompanyInsert")
End Sub


End Class
End Namespace
