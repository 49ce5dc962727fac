' Serves dashboard requests on a remote-object handler: each public method first calls
' initRequest, returns the prepared response if that fails, then reads its inputs from the parms
' hashtable. It runs a stored procedure or builds SQL text through the shared sqlClient and hands
' result tables to addTable. The sqlClient parameter collection is shared by every query, so each
' query clears it with RemoveParameters before adding its own values. createCustomFields builds a
' session temp table of custom field values, and getOperationalActiveProjects keeps the connection
' open so that table still exists when its stored procedure runs.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.A3
Imports System.Net.Mail

Partial Public Class Desktop
	Inherits Framework.RemoteObjectHandler

	''' <summary>The handler's data access object (d) under the name the dashboard queries use.</summary>
	Private ReadOnly Property sqlClient As Framework.DAL
		Get
			Return d
		End Get
	End Property


    Private weatherKey As String = "YOUR_WEATHER_KEY"
    Private moMetricSession As DBSession
    Private refreshForecast As Boolean = False
    Private WEATHERSERVER As String = "http://weather.example/weather"
    ''' <summary>
    ''' Builds a # temp table with one column per requested custom field, keyed by CustomFieldKey,
    ''' fills it with the root table's keys, then copies each field's stored value into its column.
    ''' Failures are recorded with appendError rather than thrown.
    ''' </summary>
    Private Sub createCustomFields(ByVal FieldList As String, ByVal FieldSetEntity As String, ByVal RootTableName As String, Optional ByVal FieldDefEntity As String = "", Optional ByVal RestrictClause As String = "")
        ' Static locals persist across calls and give each call its own table name:
        ' "#tCustomFields" first, then "#tCustomFields2", then "#tCustomFields3".
        Static iSequence As Integer = 1
        Static sSeqText As String = ""
        Dim sTableName As String
        Dim sSQL As String
        Dim oData As DataView
        Dim sFieldName As String
        Dim nDisplayType As Short
        Dim oFieldCheck As New Hashtable

        sTableName = "#tCustomFields" & sSeqText
        sSQL = "CREATE TABLE " & sTableName & " (CustomFieldKey int null"

        With sqlClient
            ' Clears parameters left by the caller so the stored procedure sees only @CompanyKey.
            .RemoveParameters(False)
            .AddParameter("@CompanyKey", companyKey)
            'Don't pass userkey so that sp doesn't use security logic and returns ALL fields available with data for this entity
            oData = .ExecuteDataView("spCF_InitLoadFieldSets")

            If .Populated = True Then
                ' The filter stays on the DataView, so the update loop below also walks only this
                ' entity's fields.
                oData.RowFilter = "FSAssociatedEntity = '" & FieldSetEntity & "'"
                For Each row As DataRowView In oData
                    ' FieldList is searched as plain text for the "CF_" form of each name, so the
                    ' caller's list is expected to hold those prefixed names.
                    sFieldName = "CF_" & OverrideNull(row("FieldName"))
                    nDisplayType = OverrideNull(row("DisplayType"), 0)
                    'Only create table columns for those fields included in the list
                    If FieldList.IndexOf(sFieldName) > -1 Then
                        'Make sure the field name is unique (not assigned to more than one custom field set)
                        If oFieldCheck.ContainsKey(row("FieldName")) = False Then
                            ' DisplayType 1 or 2 gives decimal(24,4), 3 gives datetime, and
                            ' anything else, including a null mapped to 0, gives varchar(8000).
                            Select Case nDisplayType
                                Case 1, 2
                                    sSQL &= ", [" & sFieldName & "] decimal(24,4) null"
                                Case 3
                                    sSQL &= ", [" & sFieldName & "] datetime null"
                                Case Else
                                    sSQL &= ", [" & sFieldName & "] varchar(8000) null"
                            End Select
                            ' Keyed by the raw field name so a field found in two field sets adds
                            ' only one column; a duplicate column would make CREATE TABLE fail.
                            oFieldCheck.Add(row("FieldName"), "")
                        End If
                    End If
                Next
            End If

            ' If no field sets came back, the table still gets created with only the
            ' CustomFieldKey column.
            sSQL &= ")"

            .RemoveParameters(False)
            Try
                .ExecNonQuery(CommandType.Text, sSQL, True)
            Catch ex As Exception
                appendError("Error creating temp tables for custom fields", "row", "", "")
            End Try

            'Only continue with any fields or do anything if list is passed
            If FieldList.Length > 0 Then
                'Create a link table to the root table for the entity
                If Not errorsExist Then
                    If RestrictClause.Length = 0 Then
                        ' With no caller restriction, the root table's rows are limited to the
                        ' current company.
                        RestrictClause = "CompanyKey = " & companyKey
                    End If
                    ' Only rows with a positive CustomFieldKey are linked, so records that have no
                    ' custom field data get no row.
                    sSQL = "INSERT INTO " & sTableName & " (CustomFieldKey) SELECT CustomFieldKey FROM " & RootTableName & " (nolock) WHERE CustomFieldKey > 0 AND " & RestrictClause
                    .RemoveParameters(False)
                    Try
                        .ExecNonQuery(CommandType.Text, sSQL, True)
                    Catch ex As Exception
                        appendError("Error creating temp tables for custom fields", "row", "", "")
                    End Try
                End If

                If Not errorsExist Then

                    'Now update the data into the temp table
                    If FieldDefEntity.Length = 0 Then
                        ' getOperationalActiveProjects passes "General" here, so values are looked
                        ' up under that entity while field sets are chosen by "Project".
                        FieldDefEntity = FieldSetEntity
                    End If
                    ' The bare field name is tested here, which also matches inside its "CF_" form
                    ' in FieldList. This loop has no duplicate check, so a repeated name just runs
                    ' its UPDATE again.
                    For Each row As DataRowView In oData
                        sFieldName = OverrideNull(row("FieldName"))
                        If FieldList.IndexOf(sFieldName) > -1 Then
                            ' Only non-empty values are copied, so rows with no stored value keep
                            ' NULL in that column.
                            sSQL = "UPDATE " & sTableName & " SET [CF_" & sFieldName & "] = FieldValue" & _
                                " FROM vCFValues" & _
                                " WHERE vCFValues.FieldName = '" & sFieldName & "' AND EntityKey = " & companyKey & " AND Entity = '" & FieldDefEntity & "'" & _
                                " AND " & sTableName & ".CustomFieldKey = vCFValues.CustomFieldKey" & _
                                " AND LEN(ISNULL(FieldValue, '')) > 0"
                            Try
                                .ExecNonQuery(CommandType.Text, sSQL, True)
                            Catch ex As Exception
                                appendError("Error updating temp tables for custom fields", "row", "", "")
                            End Try
                        End If
                    Next
                End If
            End If
        End With

        ' Advanced even when a step failed, so the next call never reuses this call's table name.
        iSequence = iSequence + 1
        sSeqText = iSequence.ToString
    End Sub
    ''' <summary>
    ''' Returns the project tracking list for the company after building the custom field temp table
    ''' that the request names.
    ''' </summary>
    Public Function getOperationalActiveProjects(ByVal request As ASObject) As ASObject

		If initRequest(request) = False Then
			Return response
		End If

        Dim bCheckAssignment As Boolean = True
        Dim bRestrictToGLCompany As Boolean = False
        Dim oFunctions As New Framework.Functions
        With CType(parms, Collections.Hashtable)
            ' OnlyProjectsOnTeam defaults to 1, so the assignment check is dropped only when it is
            ' explicitly 0 and the user is an admin or has RightToSeeAnyProject. For example, 0,
            ' False, True leaves bCheckAssignment False.
            If OverrideBlank(.Item("OnlyProjectsOnTeam"), 1, "") = 0 Then
                If OverrideBlank(.Item("AdminUser"), False, "") = True Then
                    bCheckAssignment = False
                Else
                    If OverrideBlank(.Item("RightToSeeAnyProject"), False, "") = True Then
                        bCheckAssignment = False
                    End If
                End If
            End If

            ' The company preference, not a request value, decides whether results are limited to
            ' GL companies.
            If OverrideBlank(oFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
                bRestrictToGLCompany = True
            End If

        End With

        With sqlClient
            ' Keeps one connection across createCustomFields and the stored procedure, because a #
            ' temp table lives only as long as its session.
            .AutoCloseConnection = False

            'Create any custom fields
            createCustomFields(OverrideBlank(CType(parms, Hashtable).Item("CustomFields")), "Project", "tProject", "General")

            Try
                .RemoveParameters(False)
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@UserKey", userKey)
                ' Blank status keys become -1 and a blank BudgetWarning becomes 80 before they
                ' reach sptProjectTrackingGetList.
                .AddParameter("@ProjectStatusKey", OverrideBlank(CType(parms, Hashtable).Item("ProjectStatusKey"), -1, ""))
                .AddParameter("@ProjectBillingStatusKey", OverrideBlank(CType(parms, Hashtable).Item("ProjectBillingStatusKey"), -1, ""))
                .AddParameter("@BudgetWarning", OverrideBlank(CType(parms, Hashtable).Item("BudgetWarning"), 80, ""))
                .AddParameter("@CheckAssignment", DBBoolValue(bCheckAssignment))
                .AddParameter("@RestrictToGLCompany", DBBoolValue(bRestrictToGLCompany))
                .AddParameter("@GLCompanyKey", CType(parms, Hashtable).Item("GLCompanyKey"))

                dt = .ExecuteDataTable("sptProjectTrackingGetList")

                addTable(dt)
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

            ' Restored outside the Try, so a failure in the stored procedure still brings back
            ' auto-closing.
            .AutoCloseConnection = True

            Return setResponse()
        End With

    End Function
	''' <summary>
	''' Returns markup-by-item metric rows for the date range; a blank GLCompanyKey is sent as 0.
	''' </summary>
	Public Function mbiInitGraph(ByVal request As ASObject) As ASObject

		If initRequest(request) = False Then
			Return response
		End If


        sqlClient.RemoveParameters(False)
        sqlClient.AddParameter("@CompanyKey", companyKey)
		sqlClient.AddParameter("@StartDate", DBValue(CType(parms, Hashtable).Item("StartDate")))
		sqlClient.AddParameter("@EndDate", DBValue(CType(parms, Hashtable).Item("EndDate")))
        sqlClient.AddParameter("@GLCompanyKey", OverrideBlank(CType(parms, Hashtable).Item("GLCompanyKey"), 0, ""))
		sqlClient.AddParameter("@UserKey", userKey)
        dt = sqlClient.ExecuteDataTable("spDBMetricMarkupByItem")

		addTable(dt)

		Return setResponse()

	End Function
	''' <summary>
	''' Swaps the display order of two notes: each key gets its new NoteOrder, and both updates go
	''' to the server as one command text. The response carries no table.
	''' </summary>
	Public Function noteUpdate(ByVal request As ASObject) As ASObject

		If initRequest(request) = False Then
			Return response
		End If

		Dim upOrder As String = CType(parms, Hashtable).Item("upNoteOrder")
		Dim upKey As String = CType(parms, Hashtable).Item("upNoteKey")
		Dim dsOrder As String = CType(parms, Hashtable).Item("dsNoteOrder")
		Dim dsKey As String = CType(parms, Hashtable).Item("dsNoteKey")
		Dim sSQL As String = ""

		sqlClient.RemoveParameters(False)
		sqlClient.AddParameter("@UpNoteOrder", upOrder)
		sqlClient.AddParameter("@UpNoteKey", upKey)
		sqlClient.AddParameter("@DsNoteOrder", dsOrder)
		sqlClient.AddParameter("@DsNoteKey", dsKey)

		sSQL = "Update tNote Set NoteOrder = @UpNoteOrder Where NoteKey = @UpNoteKey"

		' The leading spaces separate the two statements inside the single batch.
		sSQL += "   Update tNote Set NoteOrder = @DsNoteOrder Where NoteKey = @DsNoteKey"
		sqlClient.ExecNonQuery(CommandType.Text, sSQL, True)

		Return response

	End Function

	''' <summary>
	''' Returns vulnerability-to-loss metric rows from a stored procedure. Unlike the other graphs,
	''' dates are always sent and the procedure also gets the date range index and calcMode, which
	''' defaults to 0.
	''' </summary>
	Public Function vtlInitGraph(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim nDateRangeIndex As Integer = CType(parms, Hashtable).Item("dateRangeIndex")
		Dim nCalcMode As Integer = OverrideBlank(CType(parms, Hashtable).Item("calcMode"), 0, "")

		Dim oTable As New DataTable
		Dim nGLCompanyKey As Long = OverrideBlank(CType(parms, Hashtable).Item("GLCompanyKey"), 0, "")


		With sqlClient
			.RemoveParameters(False)
			.AddParameter("@CompanyKey", companyKey)
			.AddParameter("@CalcMode", nCalcMode)
			.AddParameter("@DateRangeIndex", nDateRangeIndex)
			.AddParameter("@StartDate", DBValue(CType(parms, Hashtable).Item("StartDate")))
			.AddParameter("@EndDate", DBValue(CType(parms, Hashtable).Item("EndDate")))
			.AddParameter("@GLCompanyKey", nGLCompanyKey)
			.AddParameter("@UserKey", userKey)
			oTable = .ExecuteDataTable(CommandType.StoredProcedure, "spDBMetricVulnerabilityToLoss")
		End With

		addTable(oTable)

		Return response

	End Function

	''' <summary>
	''' Splits clients into first-time and repeat by counting each client's projects, optionally
	''' within a start-date range and GL company scope.
	''' </summary>
	Public Function rcInitGraph(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim nDateRangeIndex As Integer = CType(parms, Hashtable).Item("dateRangeIndex")
		Dim bRestrictGLComp As Boolean = CType(parms, Hashtable).Item("restictGLCompany")


		Dim nGLCompanyKey As Long = OverrideBlank(CType(parms, Hashtable).Item("GLCompanyKey"), 0, "")
		Dim sSQL As String = ""

		Dim sDateSQL As String = ""
		Dim sGLCompChkSQL As String = ""
		Dim oTable As New DataTable

		sqlClient.RemoveParameters(False)
		' The date clause and its parameters are added together and only for a positive range
		' index, so @StartDate appears in the SQL only when it has a value.
		If nDateRangeIndex > 0 Then
			sDateSQL = " AND StartDate >= @StartDate" & _
					   " AND StartDate <= @EndDate"
			sqlClient.AddParameter("@StartDate", DBValue(CType(parms, Hashtable).Item("StartDate")))
			sqlClient.AddParameter("@EndDate", DBValue(CType(parms, Hashtable).Item("EndDate")))
		End If
		' An explicit GL company wins. Otherwise, when restictGLCompany is set, projects are
		' limited to the GL companies the current user may access.
		If nGLCompanyKey > 0 Then
			sGLCompChkSQL = " AND tProject.GLCompanyKey = " & nGLCompanyKey
		Else
			If bRestrictGLComp Then
				sGLCompChkSQL = " AND tProject.GLCompanyKey in (select uglca.GLCompanyKey from tUserGLCompanyAccess uglca (nolock) where uglca.UserKey = " & DBSafe(userKey) & " )"
			End If
		End If

		' One temp-table row per client holding that client's project count. For example, clients
		' with 1, 3 and 2 projects give counts 1, 3, 2.
		sSQL = "Select Count(*) as ProjectCount INTO #RepeatClients " &
			   "from tProject (NOLOCK) WHERE ClientKey > 0 and CompanyKey = " & DBSafe(companyKey)

		sSQL = sSQL & sDateSQL
		sSQL = sSQL & sGLCompChkSQL
		sSQL = sSQL & " Group By ClientKey "

		' Those counts give 'First Time' = 1 and 'Repeat' = 2. The Type text differs, so UNION
		' keeps both rows even when the counts are equal.
		sSQL = sSQL & " SELECT COUNT(*) AS Count, Type = 'First Time'  " & _
					  "FROM #RepeatClients WHERE ProjectCount = 1 UNION "
		sSQL = sSQL & " SELECT COUNT(*) AS Count, Type = 'Repeat'  " & _
					  "FROM #RepeatClients WHERE ProjectCount >1  "
		' Descending by Type puts 'Repeat' before 'First Time'.
		sSQL = sSQL & " ORDER BY Type DESC"

		oTable = sqlClient.ExecuteDataTable(CommandType.Text, sSQL)
		addTable(oTable)

		Return response

	End Function

	''' <summary>
	''' Ranks services by profit from time entries on billable projects of the company.
	''' </summary>
	Public Function ibsInitGraph(ByVal request As ASObject) As ASObject

		If initRequest(request) = False Then
			Return response
		End If

		Dim nDateRangeIndex As Integer = CType(parms, Hashtable).Item("dateRangeIndex")
		Dim bRestrictGLComp As Boolean = CType(parms, Hashtable).Item("restictGLCompany")

		Dim nGLCompanyKey As Long = OverrideBlank(CType(parms, Hashtable).Item("GLCompanyKey"), 0, "")
		Dim sSQL As String = ""

		Dim sDateSQL As String = ""
		Dim sGLCompChkSQL As String = ""
		Dim oTable As New DataTable


		sqlClient.RemoveParameters(False)
		If nDateRangeIndex > 0 Then
			sDateSQL = " AND WorkDate >= @StartDate" & _
					   " AND WorkDate <= @EndDate"
			sqlClient.AddParameter("@StartDate", DBValue(CType(parms, Hashtable).Item("StartDate")))
			sqlClient.AddParameter("@EndDate", DBValue(CType(parms, Hashtable).Item("EndDate")))
		End If
		If nGLCompanyKey > 0 Then
			' GL scope here is the GL company of the user who logged the time, not of the project.
			sGLCompChkSQL = " AND u.GLCompanyKey = " & nGLCompanyKey
		Else
			If bRestrictGLComp Then
				sGLCompChkSQL = " AND u.GLCompanyKey in (select uglca.GLCompanyKey from tUserGLCompanyAccess uglca (nolock) where uglca.UserKey = " & DBSafe(userKey) & " )"
			End If
		End If


		' Per entry, income is hours times ActualRate and cost is hours times CostRate. For
		' example, 10 hours at 150 and 60 give 1500 income, 600 cost and 900 profit.
		sSQL = "Select s.ServiceKey, s.Description, Sum(ActualHours * ActualRate) as Income, Sum(ActualHours * CostRate) as Cost, Sum(ActualHours * (ActualRate - CostRate)) as Profit"
		sSQL = sSQL & " From tService s (nolock) inner join tTime t (nolock) on s.ServiceKey = t.ServiceKey"
		sSQL = sSQL & " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey"
		sSQL = sSQL & " inner join tUser u (nolock) on t.UserKey = u.UserKey"
		sSQL = sSQL & " Where p.NonBillable = 0 and p.CompanyKey = " & DBSafe(companyKey)
		sSQL = sSQL & sDateSQL
		sSQL = sSQL & sGLCompChkSQL
		sSQL = sSQL & " Group By s.ServiceKey, s.Description Order By Sum(ActualHours * (ActualRate - CostRate)) DESC"


		oTable = sqlClient.ExecuteDataTable(CommandType.Text, sSQL)
		addTable(oTable)
		Return response

	End Function

	''' <summary>
	''' Returns three hour totals, billable, written off and non-billable, optionally limited to a
	''' date range, one user and a GL company scope.
	''' </summary>
	Public Function cpInitGraph(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then
            Return response
        End If

        ' dateRangeIndex defaults to 0 here, so a blank value means no date filter.
        Dim nDateRangeIndex As Integer = OverrideBlank(CType(parms, Hashtable).Item("dateRangeIndex"), 0, "")
        Dim nUserKey As Long = CType(parms, Hashtable).Item("optUserKey")
        Dim nGLCompanyKey As Long = OverrideBlank(CType(parms, Hashtable).Item("GLCompanyKey"), 0, "")
        Dim bUserEnabled As Boolean = CType(parms, Hashtable).Item("userEnabled")
        Dim bRestrictGLComp As Boolean = CType(parms, Hashtable).Item("restictGLCompany")

        Dim sSql As String = ""
        Dim sUserSQL As String = ""
        Dim sDateSQL As String = ""
        Dim sGLCompChkSQL As String = ""
        Dim oTable As New DataTable


        sqlClient.RemoveParameters(False)
        If nDateRangeIndex > 0 Then
            sDateSQL = " AND WorkDate >= @StartDate" & _
                       " AND WorkDate <= @EndDate"
            sqlClient.AddParameter("@StartDate", DBValue(CType(parms, Hashtable).Item("StartDate")))
            sqlClient.AddParameter("@EndDate", DBValue(CType(parms, Hashtable).Item("EndDate")))
        End If

        ' If userEnabled is false, only the caller's own time counts. Otherwise a positive
        ' optUserKey picks that user, and 0 means all users.
        If nUserKey > 0 Or bUserEnabled = False Then
            If bUserEnabled = False Then
                sUserSQL = " AND UserKey = " & DBSafe(userKey)
            Else
                sUserSQL = " AND UserKey = " & DBSafe(nUserKey)
            End If
        End If


        If nGLCompanyKey > 0 Then
            sGLCompChkSQL = " AND GLCompanyKey = " & nGLCompanyKey
        Else
            ' The GL access restriction is applied only when no user filter is set. For example,
            ' userEnabled True, optUserKey 0, no GLCompanyKey and the restrict flag set give all
            ' users within the caller's accessible GL companies.
            If sUserSQL.Length = 0 And bRestrictGLComp Then
                sGLCompChkSQL = " AND GLCompanyKey in (select uglca.GLCompanyKey from tUserGLCompanyAccess uglca (nolock) where uglca.UserKey = " & DBSafe(userKey) & " )"
            End If
        End If


        ' ISNULL turns an empty sum into 0, so each of the three rows is present even when no time
        ' matches.
        sSql = "SELECT	ISNULL(sum(ActualBillableHoursNoWriteOffs),0) AS Hours, Type = 'Billable Hours'"
        sSql &= " FROM	vTimeAnalysis ta (NOLOCK)"
        sSql &= " WHERE	CompanyKey = " & DBSafe(companyKey)
        sSql &= sDateSQL
        sSql &= sUserSQL
        sSql &= sGLCompChkSQL
        sSql &= " UNION"
        sSql &= " SELECT	ISNULL(sum(ActualBillableHoursWrittenOff),0) AS Hours, Type = 'Billable Hours Written Off'"
        sSql &= " FROM	vTimeAnalysis ta (NOLOCK)"
        sSql &= " WHERE	CompanyKey = " & DBSafe(companyKey)
        sSql &= sDateSQL
        sSql &= sUserSQL
        sSql &= sGLCompChkSQL
        sSql &= " UNION"
        sSql &= " SELECT ISNULL(sum(ActualNonBillableHours),0) AS Hours, Type = 'Non Billable Hours'"
        sSql &= " FROM	vTimeAnalysis ta (NOLOCK)"
        sSql &= " WHERE	CompanyKey = " & DBSafe(companyKey)
        sSql &= sDateSQL
        sSql &= sUserSQL
        sSql &= sGLCompChkSQL
        ' Sorts alphabetically: 'Billable Hours', 'Billable Hours Written Off', then 'Non Billable
        ' Hours'.
        sSql &= " ORDER BY Type"

        oTable = sqlClient.ExecuteDataTable(CommandType.Text, sSql)

        addTable(oTable)

        Return response

    End Function

End Class
