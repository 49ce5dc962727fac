' Loads a standard setup into a company: report groups, GL accounts, a time rate sheet with
' per-service rates, template projects, tasks and task links, custom field definitions and company
' string overrides, each written by one stored procedure call or SQL statement. Most methods take
' the owning company from the shared companyKey (InsertProject also uses userKey), while
' InsertStringCompany is given its company key by the caller. Keys returned by one method feed the
' next. InsertTimeRateSheet must run before InsertTimeRateSheetDetail, and InsertTask must run for
' both tasks before InsertTaskPredecessor links them, while report group keys are kept in
' reportGroupKeymap.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Partial Public Class LoadSettingsX
    Inherits GALTEVIO.Framework.RemoteObjectHandler


    ''' <summary>
    ''' GroupKey is the caller's own key for the group, not a database key. The new row's identity
    ''' is recorded under it in reportGroupKeymap so that later steps can translate the caller's key
    ''' into the stored one.
    ''' </summary>
    Protected Sub InsertReportGroups(GroupKey As Long, sGroupName As String, lDisplayOrder As Long)
        d.RemoveParameters()

        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@GroupName", SqlDbType.VarChar, 300, sGroupName)
        ' Every report group created here gets GroupType 0, whatever kind of group the caller is
        ' loading.
        d.AddParameter("@GroupType", SqlDbType.Int, 16, 0)
        d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder)

        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptReportGroupInsert")
        ' For example, if GroupKey 7 produces the identity 1042, reportGroupKeymap(7) becomes
        ' 1042.
        reportGroupKeymap(GroupKey) = d.GetIdentity("@oIdentity")
    End Sub

    ''' <summary>
    ''' The parent is named by its account number rather than by a key. Nothing is returned, so
    ''' callers cannot tell whether the account was written other than through the errors recorded
    ''' by appendError.
    ''' </summary>
    Protected Sub InsertGLAccount(sAccountNumber As String, sAccountName As String, lType As Long, iRollup As Integer, sParentAccountNumber As String)

        d.RemoveParameters()

        'Account table variables
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@AccountNumber", SqlDbType.VarChar, 100, sAccountNumber)
        d.AddParameter("@AccountName", SqlDbType.VarChar, 200, sAccountName)
        d.AddParameter("@AccountType", SqlDbType.Int, 16, lType)
        d.AddParameter("@Rollup", SqlDbType.TinyInt, 16, iRollup)
        ' An empty parent number marks a top-level account and is sent as NULL. A parent number of
        ' Nothing would throw on Length here, before the Try, so callers must pass an empty string
        ' instead.
        If sParentAccountNumber.Length = 0 Then
            d.AddParameter("@ParentAccountNumber", SqlDbType.VarChar, 100, DBNull.Value)
        Else
            d.AddParameter("@ParentAccountNumber", SqlDbType.VarChar, 100, sParentAccountNumber)
        End If
        ' Description is always sent as NULL for loaded accounts.
        d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)

        ' A failure for one account is reported as a row error and the load goes on with the
        ' other accounts, for example past one that already exists.
        Try
            d.ExecNonQuery("spLoadStandardGLAccount")
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

    End Sub


    Protected Function InsertTimeRateSheet(sTimeRateSheetName As String) As Long
        'Use this function for the default workcenter, since theres no advanced sheet 
        'setup we need to setup manually using default values out of the Service table
        d.RemoveParameters()
        d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, sTimeRateSheetName)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@Active", SqlDbType.TinyInt, 1)

        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptTimeRateSheetInsert")
        ' The returned key is the one InsertTimeRateSheetDetail needs to fill the new sheet with
        ' rates.
        InsertTimeRateSheet = d.GetIdentity("@oIdentity")

    End Function

    ''' <summary>
    ''' Copies the four hourly rates of every tService row belonging to companyKey into the given
    ''' sheet, one detail row per service. A company with no services gets a sheet with no details.
    ''' </summary>
    Protected Sub InsertTimeRateSheetDetail(lTimeRateSheetKey As Long)

        d.RemoveParameters()

        Dim sSQL As String = "insert tTimeRateSheetDetail (TimeRateSheetKey, ServiceKey, "
        sSQL += "HourlyRate1, HourlyRate2, HourlyRate3, HourlyRate4) "
        ' The sheet key is written into the SQL text as a number, so key 55 gives "select 55,
        ' ServiceKey, ..." and every copied row carries that key.
        sSQL += "select " & CStr(lTimeRateSheetKey) & ", ServiceKey, "
        sSQL += "HourlyRate1, HourlyRate2, HourlyRate3, HourlyRate4 "
        ' The nolock hint reads tService without taking shared locks, so rows from transactions
        ' that have not yet committed can also be copied.
        sSQL += vbTab & "from tService (nolock) "
        sSQL += "where  CompanyKey = " & CStr(companyKey)
        d.ExecNonQuery(CommandType.Text, sSQL, True)

    End Sub


    Protected Function InsertProject(sProjectName As String, sProjectNumber As String, sProjectType As String, iGetRateFrom As Integer, cHourlyRate As Decimal, iOverrideRate As Integer, iNonBillable As Integer, sStartDate As String, sCompleteDate As String, iWorkMon As Integer, iWorkTue As Integer, iWorkWed As Integer, iWorkThur As Integer, iWorkFri As Integer, iWorkSat As Integer, iWorkSun As Integer)

        d.RemoveParameters()

        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@ProjectName", sProjectName)
        ' The short name is the first 25 characters of the project name, so a 30-character name
        ' loses its last 5 characters and a shorter name is passed whole.
        d.AddParameter("@ProjectShortName", SqlDbType.VarChar, 25, Left(sProjectName, 25))
        d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, sProjectNumber)
        d.AddParameter("@ProjectType", SqlDbType.VarChar, 100, u.DBValue(sProjectType))
        d.AddParameter("@ClientID", SqlDbType.VarChar, 50, DBNull.Value) 		'Do not assign Client for new offices.
        d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 50, DBNull.Value) 		'Do not assign Client for new offices.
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
        d.AddParameter("@WorkSat", SqlDbType.Int, 16, u.DBValue(iWorkSat, 0))
        d.AddParameter("@WorkSun", SqlDbType.Int, 16, u.DBValue(iWorkSun, 0))
        d.AddParameter("@Office", SqlDbType.VarChar, 200, DBNull.Value)
        d.AddParameter("@AccountManagerID", SqlDbType.VarChar, 50, DBNull.Value)
        ' Loaded projects start open, with Closed set to 0 and status TEMPLATE, and with no
        ' office, account manager, billing status or notes.
        d.AddParameter("@Closed", SqlDbType.Int, 16, 0)
        d.AddParameter("@ProjectStatusID", SqlDbType.VarChar, 30, "TEMPLATE")
        d.AddParameter("@ProjectBillingStatusID", SqlDbType.VarChar, 30, DBNull.Value)
        d.AddParameter("@StatusNotes", SqlDbType.VarChar, 100, DBNull.Value)
        d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBNull.Value)

        d.ExecNonQuery("spLoadStandardProject")
        InsertProject = d.ReturnValue

    End Function


    ''' <summary>
    ''' The task is tied to its project by ProjectNumber, and to its summary and budget tasks by
    ''' task ID strings, not by keys. The returned identity is the key that InsertTaskPredecessor
    ''' expects for either of its two tasks.
    ''' </summary>
    Private Function InsertTask(sProjectNumber As String, sTaskID As String, sTaskName As String, sDescription As String, iTaskType As Integer, sSummaryTaskID As String, cHourlyRate As Decimal, dMarkup As Decimal, iShowDescOnEst As Integer, iTaxable As Integer, iTaxable2 As Integer, sWorkTypeID As String, sBaseStart As String, sBaseComplete As String, sPlanStart As String, sPlanComplete As String, lPlanDuration As Long, sActStart As String, sActComplete As String, iPercComp As Integer, iTaskConstraint As Integer, iScheduleTask As Integer, iMoneyTask As Integer, sBudgetTaskID As String, iTrackBudget As Integer, iHideFromClient As Integer, iAllowAnyone As Integer, sConstraintDate As String, iWorkAnyDay As Integer, iProjectOrder As Integer, iDisplayOrder As Integer, iTaskLevel As Integer, lTaskPriorityKey As Long, iPercCompSeparate As Integer) As Long

        d.RemoveParameters()

        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, u.DBValue(sProjectNumber))
        d.AddParameter("@TaskID", u.DBValue(sTaskID))
        d.AddParameter("@SummaryTaskID", SqlDbType.VarChar, 30, u.DBValue(sSummaryTaskID))
        d.AddParameter("@BudgetTaskID", SqlDbType.VarChar, 30, u.DBValue(sBudgetTaskID))
        d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, u.DBValue(sWorkTypeID))
        d.AddParameter("@TaskName", SqlDbType.VarChar, 300, u.DBValue(sTaskName))
        d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(sDescription))
        d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(iTaskType))
        d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(cHourlyRate))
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
        ' Comments is always sent as NULL; the task's text goes in through Description instead.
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
        d.AddParameter("@TaskPriorityKey", SqlDbType.Int, 16, u.DBValue(lTaskPriorityKey))
        d.AddParameter("@PercCompSeparate", SqlDbType.SmallInt, 16, u.DBValue(iPercCompSeparate))
        ' The new task's identity comes back through @oIdentity and becomes the function result.
        d.AddIdentity("@oIdentity")

        d.ExecNonQuery("spLoadStandardTask")
        InsertTask = d.GetIdentity("@oIdentity")

    End Function

    ''' <summary>
    ''' Both keys are task identities returned by InsertTask. The link type is limited to 10
    ''' characters and the lag is passed through as given.
    ''' </summary>
    Private Function InsertTaskPredecessor(lTaskKey As Long, lPredecessorKey As Long, sType As String, lLag As Long) As Long
        d.RemoveParameters()
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, lTaskKey)
        d.AddParameter("@PredecessorKey", SqlDbType.Int, 16, lPredecessorKey)
        d.AddParameter("@Type", SqlDbType.VarChar, 10, u.DBValue(sType))
        d.AddParameter("@Lag", SqlDbType.Int, 16, u.DBValue(lLag))
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptTaskPredecessorInsert")
        InsertTaskPredecessor = d.GetIdentity("@oIdentity")
    End Function

    ''' <summary>
    ''' Creates a custom field definition for the given owner entity. The mapping and the
    ''' conditional-display settings are always empty, with MapTo and the DisplayWhen values sent as
    ''' NULL and DisplayViewMode set to 0, so a loaded field is never shown conditionally.
    ''' </summary>
    Private Function InsertFieldDef(lOwnerEntityKey As Long, sAssociatedEntity As String, sFieldName As String, sDescription As String, iDisplayType As Integer, sCaption As String, sHint As String, lSize As Long, lMinSize As Long, lMaxSize As Long, lTextRows As Long, sValueList As String, iRequired As Integer, iActive As Integer, iOnlyAuthorEdit As Integer) As Long

        d.RemoveParameters()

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
        d.AddParameter("@MapTo", SqlDbType.Int, 16, DBNull.Value)
        d.AddParameter("@DisplayViewMode", SqlDbType.TinyInt, 16, 0)
        d.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, DBNull.Value)
        d.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.TinyInt, 16, DBNull.Value)
        d.AddParameter("@DisplayWhenValue", DBNull.Value)

        ' The output parameter is declared here with a type and an Output direction instead of
        ' through AddIdentity. It is still read back by the same name after the call.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("spCF_tFieldDefInsert")
        InsertFieldDef = d.GetIdentity("@oIdentity")

    End Function

    ''' <summary>
    ''' The company key comes from the caller rather than from companyKey, so strings can be written
    ''' for a company other than the one the rest of this file works on. No identity is read back.
    ''' </summary>
    Private Sub InsertStringCompany(lCompanyKey As Long, sStringID As String, sStringSingular As String, sStringPlural As String, sStringDropDown As String)
        d.RemoveParameters()

        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey)
        d.AddParameter("@StringID", SqlDbType.VarChar, 50, sStringID)

        ' In Visual Basic, Len of Nothing is 0, so both Nothing and an empty string are sent as
        ' NULL. Longer text is cut by Left to 500 characters, so a 600-character string keeps only
        ' its first 500.
        If Len(sStringSingular) > 0 Then
            d.AddParameter("@StringSingular", SqlDbType.VarChar, 500, Left(sStringSingular, 500))
        Else
            d.AddParameter("@StringSingular", SqlDbType.VarChar, 500, DBNull.Value)
        End If

        If Len(sStringPlural) > 0 Then
            d.AddParameter("@StringPlural", SqlDbType.VarChar, 500, Left(sStringPlural, 500))
        Else
            d.AddParameter("@StringPlural", SqlDbType.VarChar, 500, DBNull.Value)
        End If

        ' The drop-down text has a larger limit of 4000 characters and follows the same rule, with
        ' empty text or Nothing sent as NULL.
        If Len(sStringDropDown) > 0 Then
            d.AddParameter("@StringDropDown", SqlDbType.VarChar, 4000, Left(sStringDropDown, 4000))
        Else
            d.AddParameter("@StringDropDown", SqlDbType.VarChar, 4000, DBNull.Value)
        End If

        d.ExecNonQuery("sptStringCompanyInsert")

    End Sub

End Class
End Namespace
