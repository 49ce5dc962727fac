' Serves chargeback batch requests: listing, loading, inserting, updating and deleting batches,
' generating a batch's postings, checking the project/task codes those postings use against an
' external project validation service, and writing the batch's pipe-delimited export file. Each
' request handler that takes an ASObject first runs initRequest and checks the cbeditbatch right
' before touching data. GenerateBatch and GenerateExportFile copy request values into the class
' fields (batch key, end date, person number, type, source name, validation URL). The private
' helpers read those fields instead of taking parameters, so the fields must be set before
' ValidateProjectTasks, CheckExportFileExists or CreateExportDirectory run. Batch generation
' relies on a session temporary table #tProj, and validation results travel as
' ProjectValidationResult values in a Hashtable into another, #tCBCode; both are created and
' dropped inside a span where AutoCloseConnection is switched off.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.IO
Namespace WJAPP.Modules.Billing



''' <summary>
''' Handles remote requests; each handler takes and returns an ASObject, and the m-prefixed fields
''' carry one request's values into the helpers, so a handler that needs a helper sets them first.
''' </summary>
Public Class ChargeBackBatch
	Inherits RemoteObjectHandler

	''' <summary>
	''' Batch key for the current request, set by loadBatch, GenerateBatch and GenerateExportFile
	''' and read by every helper that queries postings or builds the export path, where it is both
	''' the folder name and the file name suffix.
	''' </summary>
	Dim mlCBBatchKey As Long
	Dim miType As Integer
	Dim msStartDate As String
	''' <summary>
	''' Batch end date as text: GenerateBatch stores it reformatted after an en-US parse,
	''' GenerateExportFile stores the request value unchanged, and both paths convert it back with
	''' CDate to get the expenditure item date.
	''' </summary>
	Dim msEndDate As String
	Dim msAccountingDate As String
	Dim mlLaborRateSheetKey As Long
	Dim mlExpRateSheetKey As Long
	Dim miAdjusted As Integer
	Dim mlPostingCount As Long = 0
	Dim mlInvalidCount As Long = 0
	''' <summary>
	''' 1 when the .DAT export file for mlCBBatchKey exists, otherwise 0; set by
	''' CheckExportFileExists and sent to the client by loadBatch.
	''' </summary>
	Dim miExportFileExists As Integer = 0
    ''' <summary>
    ''' Full path of the export file, built by CheckExportFileExists; GenerateExportFile writes to
    ''' it, so CheckExportFileExists must run before ExportFile2008.
    ''' </summary>
    Dim msExportFilePath As String = ""
	''' <summary>
	''' Separator between fields of the fixed layout built by FormatExportLine; column widths there
	''' come from the literals and the Pad sizes.
	''' </summary>
	Dim kSep As String = ""
	''' <summary>
	''' Pipe separator between fields of the layout written by ExportFile2008 and its line
	''' formatters.
	''' </summary>
	Dim kSep2008 As String = "|"

	''' <summary>
	''' Source name written at the start of header lines and inside body and trailer lines; loaded
	''' from the ChargeCodeSourceName app setting, with a built-in fallback when the setting is
	''' blank.
	''' </summary>
	Dim msChargeCodeSourceName As String = ""
	''' <summary>
	''' Location of the project validation service, read from the ValidateProjectTaskURL setting
	''' with a fallback and passed to ValidateProjectTaskExternal for every charge code.
	''' </summary>
	Dim msValidateProjectTaskURL As String = ""
	''' <summary>
	''' Person number sent with every validation call; comes from the request's PersonNumber
	''' parameter.
	''' </summary>
	Dim msPersonNumber As String = ""

	''' <summary>
	''' Returns the company's batch list under the key list; packageSetup is called only when
	''' loaded("loaded") is false.
	''' </summary>
	Public Function loadDash(ByVal request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()
		If Not loaded("loaded") Then packageSetup(data, "", "", "", "", "")

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        addTable(d.ExecuteDataTable("sptCBBatchGetList"), "list", "")

		loadDash = setResponse()
	End Function

	Public Function loadBatch(ByVal request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()
		If Not loaded("loaded") Then packageSetup(data, "", "", "", "", "")

		mlCBBatchKey = u.OverrideBlank(parms("CBatchKey"))

        d.RemoveParameters(False)
        d.AddParameter("@CBBatchKey", mlCBBatchKey, 0, 0)
        addTable(d.ExecuteDataTable("sptCBBatchGet"), "batch", "")
        addTable(d.ExecuteDataTable("sptCBPostingGetBatchList"), "postings", "")

		' Must follow the assignment of mlCBBatchKey, because the export file path is built from
		' that field.
		CheckExportFileExists()

		data.Add("ExportFileExists", miExportFileExists)

		loadBatch = setResponse()
	End Function

	''' <summary>
	''' Creates a batch from the fields of item and returns its new key as CBBatchKey; when the
	''' procedure's return value is negative an error is added and lNewId is never assigned, so
	''' CBBatchKey is sent back as 0.
	''' </summary>
	Function Insert(ByVal request As ASObject) As ASObject
		Dim item As ASObject
		Dim lNewId As Long
		Dim lError As Long

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()
		item = parms("item")

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, item("StartDate"))
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, item("EndDate"))
        d.AddParameter("@AccountingDate", SqlDbType.SmallDateTime, item("AccountingDate"))
        d.AddParameter("@Type", SqlDbType.SmallInt, item("Type"))
        d.AddParameter("@LaborRateSheetKey", SqlDbType.Int, u.DBValue(item("LaborRateSheetKey")))
        d.AddParameter("@ExpRateSheetKey", SqlDbType.Int, u.DBValue(item("ExpRateSheetKey")))
        d.AddParameter("@Adjusted", SqlDbType.TinyInt, u.DBValue(item("Adjusted"), 0))
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptCBBatchInsert")

		' Only a negative return value counts as failure; zero or positive is treated as success.
		lError = d.ReturnValue
		If (lError < 0) Then
			appendError("The batch could not be inserted", "row", "", "")
        Else
            lNewId = d.GetIdentity("@oIdentity")
		End If

		data.Add("CBBatchKey", lNewId)

		Insert = response
	End Function

	''' <summary>
	''' Saves item's fields over the batch named by item's CBBatchKey, scoped to the current
	''' company; a negative return value adds an error, and no other data is added to the response.
	''' </summary>
	Function Update(ByVal request As ASObject) As ASObject
		Dim item As ASObject
		Dim lError As Long

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()
		item = parms("item")

        d.RemoveParameters(False)
        d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, item("CBBatchKey"), 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, item("StartDate"))
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, item("EndDate"))
        d.AddParameter("@AccountingDate", SqlDbType.SmallDateTime, item("AccountingDate"))
        d.AddParameter("@Type", SqlDbType.SmallInt, item("Type"))
        d.AddParameter("@LaborRateSheetKey", SqlDbType.Int, u.DBValue(item("LaborRateSheetKey")))
        d.AddParameter("@ExpRateSheetKey", SqlDbType.Int, u.DBValue(item("ExpRateSheetKey")))
        d.AddParameter("@Adjusted", SqlDbType.TinyInt, u.DBValue(item("Adjusted"), 0))
        d.ExecNonQuery("sptCBBatchUpdate")

        lError = d.ReturnValue
		If (lError < 0) Then
			appendError("The batch could not be updated", "row", "", "")
        End If

		Update = response
	End Function

	''' <summary>
	''' Deletes the batch whose key is sent as CBBatchKey; a negative return value from
	''' sptCBBatchDelete is reported as an error and nothing else is returned.
	''' </summary>
	Function Delete(ByVal request As ASObject) As ASObject
		Dim lCBBatchKey As Long
		Dim lError As Long

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()

		lCBBatchKey = u.OverrideBlank(parms("CBBatchKey"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, lCBBatchKey, 0, 0)
        d.ExecNonQuery("sptCBBatchDelete")

		lError = d.ReturnValue
		If (lError < 0) Then
			appendError("This batch could not be deleted.", "row", "", "")
		End If

		Delete = response
	End Function

	''' <summary>
	''' Builds the batch's postings with one of two stored procedures, then acts on the return
	''' value: negative codes become error messages, -6 lists projects whose percentages don't total
	''' 100, and 1 checks each charge code against the external service. #tProj is created first and
	''' dropped last, so everything that reads it, including FormatProjectErrors, must run between
	''' those two steps.
	''' </summary>
	Public Function GenerateBatch(ByVal request As ASObject) As ASObject
		Dim item As ASObject
		Dim exTmp As Exception

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()
        LogMessage("GenerateBatch started " & Now().ToShortDateString & " - " & Now.ToLongTimeString)

		Try
			item = parms("item")
			msChargeCodeSourceName = u.OverrideBlank(u.GetAppSetting("ChargeCodeSourceName"), "FDR_TID SERVICES")
			msValidateProjectTaskURL = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURL"), "http://projects.example/ProjectValidation.ws")
			mlCBBatchKey = u.OverrideNull(parms("CBBatchKey"), 0)
			Dim cultInfo As New System.Globalization.CultureInfo(1033)
			' Parsing with culture 1033 (en-US) reads the incoming EndDate as month/day/year
			' whatever the server culture is; the value is then stored in the server's short date
			' format, which CDate reads back in ValidateProjectTasks.
			msEndDate = Date.Parse(CStr(item("EndDate")), cultInfo).ToShortDateString()

			msPersonNumber = u.OverrideNull(parms("PersonNumber"), "")
			' Type 1 selects spCBGenerateBatch; every other value selects spCBGenerateAdjustment.
			miType = u.OverrideNull(item("Type"), 1)

			' #tProj is a SQL Server session temporary table that has to outlive the separate
			' commands below, so AutoCloseConnection stays off until the table is dropped.
			d.AutoCloseConnection = False
			d.RemoveParameters(False)
            Try
                ' A failed CREATE, for example when #tProj is still present from an earlier run on
                ' the same session, is only logged; the TRUNCATE that follows empties the table
                ' either way.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tProj (ProjectKey INT NULL, Amount MONEY NULL, TotalPercentage DECIMAL(24,4) NULL)", True)
			Catch exTmp
				LogMessage("Generate Batch/CREATE TABLE #tProj " & exTmp.Message)
			End Try
			Try
                d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tProj", True)
			Catch exTmp
				LogMessage("Generate Batch/TRUNCATE TABLE #tProj " & exTmp.Message)
			End Try

			Try
                d.RemoveParameters(False)
                d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
                'start ED 1410
                If miType = 1 Then
                    d.ExecNonQuery("spCBGenerateBatch")
				Else
                    d.ExecNonQuery("spCBGenerateAdjustment")
				End If
				' end ED 1410
			Catch exTmp
				If miType = 1 Then
					LogMessage("Generate Batch/Exec spCBGenerateBatch " & exTmp.Message)
				Else
					LogMessage("Generate Batch/Exec spCBGenerateAdjustment " & exTmp.Message)
				End If
				' A thrown exception adds an error, which makes errorsExist true and skips the
				' return-value handling below.
				appendError("An error occurred when generating the batch", "row", "", "")
			End Try
			If Not errorsExist Then
			' Return values not listed here, such as 0, add no error and run no validation.
			Select Case d.ReturnValue
				Case -100
					appendError("An error occurred when generating the batch", "row", "", "")
				Case -7
					appendError("No available transactions found", "row", "", "")
				Case -6
					' FormatProjectErrors reads #tProj, so this case depends on the table still
					' existing; it is dropped only after the Select.
					FormatProjectErrors()
				Case -5
					appendError("A GL account is missing from an item", "row", "", "")
				Case -4
					appendError("An item is missing from a miscellaneous cost entry", "row", "", "")
				Case -3
					appendError("A GL account is missing from a service", "row", "", "")
				Case -2
					appendError("A service is missing from a time entry", "row", "", "")
				Case -1
					appendError("This batch has been adjusted and transactions cannot be regenerated", "row", "", "")
				Case 1
					' Only a return value of 1 leads to checking the generated postings' charge
					' codes against the validation service.
					ValidateProjectTasks()
			End Select
			End If

            Try
                d.ExecNonQuery(CommandType.Text, "DROP TABLE #tProj", True)
            Catch exTmp
                LogMessage("Generate Batch/DROP TABLE #tProj " & exTmp.Message)
            End Try

            d.AutoCloseConnection = True

        Catch ex As Exception
            LogMessage("GenerateBatch " & ex.Message)
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Adds one error listing every project in #tProj whose TotalPercentage is not exactly 100, as
    ''' "ProjectNumber - ProjectName" lines separated by &lt;br&gt;. If the query fails, the
    ''' exception is swallowed and the heading alone is still added, because appendError sits
    ''' outside the Try.
    ''' </summary>
    Private Sub FormatProjectErrors()
        Dim sMessage As String = "The total of chargeback code percentages for these project(s) is not 100% <br>"
		Dim oProjects As DataView
		Dim drProject As DataRowView
		Dim singleProject As Object

		Try
            ' List each project with short name and tell user to change sum of percentages to 100%
            d.RemoveParameters(False)
            oProjects = d.ExecuteDataView(CommandType.Text, "SELECT a.*, b.ProjectNumber, b.ProjectName FROM #tProj a (NOLOCK) INNER JOIN tProject b (NOLOCK) ON a.ProjectKey = b.ProjectKey ")
			' The filter is on exact inequality, so a project at 99.9999 or 100.0001 is listed and
			' only rows totalling exactly 100 are skipped.
			oProjects.RowFilter = "TotalPercentage <> 100"
			For Each singleProject In oProjects
				drProject = singleProject
				sMessage &= u.OverrideNull(drProject("ProjectNumber"), "") & " - " & u.OverrideNull(drProject("ProjectName"), "") & "<br>"
			Next
		Catch ex As Exception
		End Try

		appendError(sMessage, "row", "", "")
    End Sub

    ''' <summary>
    ''' Calls the external validator once per row of sptCBPostingGetBatchCodes, collects one
    ''' ProjectValidationResult per CBCodeKey|ProjectTypeKey pair, then hands the whole set to
    ''' SetProjectTaskValidated. Any invalid pair adds one "Invalid Project/Task" error, which
    ''' GenerateExportFile checks through errorsExist to stop before writing the file. It reads
    ''' mlCBBatchKey, msEndDate, msPersonNumber and msValidateProjectTaskURL, so the caller must
    ''' have set them.
    ''' </summary>
    Private Sub ValidateProjectTasks()
        Dim bTasksValidated As Boolean
        Dim lCBCodeKey As Long
        Dim lProjectTypeKey As Long = 0
        Dim oTasks As DataView
        Dim dr As DataRowView
        Dim sProjectNumber As String
		Dim sTaskNumber As String
		Dim sExpenditureType As String
		Dim sNonLaborResource As String
		Dim tValidate As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
		Dim dExpenditureItemDate As DateTime
		Dim sError As String

		Try
			Dim hChargeCodes As New Hashtable
			Dim svrTmp As ProjectValidationResult
			Dim sKey As String

			' The batch end date is the expenditure item date for every call in this loop.
			dExpenditureItemDate = CDate(msEndDate)
			d.RemoveParameters(False)
			d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
			oTasks = d.ExecuteDataView("sptCBPostingGetBatchCodes")
			For Each dr In oTasks

				' Project/Task
				lCBCodeKey = u.OverrideNull(dr("CBCodeKey"), 0)
				lProjectTypeKey = u.OverrideNull(dr("ProjectTypeKey"), 0)
				sProjectNumber = u.OverrideNull(dr("ProjectNumber"), "")
				sTaskNumber = u.OverrideNull(dr("TaskNumber"), "")
				sExpenditureType = u.OverrideNull(dr("ExpenditureType"), "")
				sNonLaborResource = u.OverrideNull(dr("NonLaborResource"), "")

				' Builds a description of the exact inputs sent, including the fixed task ID 0 and
				' the empty WoNo, which is appended to the stored message so it shows what was
				' sent.
				sError = " Input Parameters used are: "
                sError &= "URL=" & msValidateProjectTaskURL
                sError &= ", Project Number=" & sProjectNumber
                sError &= ", Task Number=" & sTaskNumber
                sError &= ", Task ID=" & "0"
                sError &= ", WoNo="
                sError &= ", Expenditure Type=" & sExpenditureType
                sError &= ", Expenditure Item Date=" & dExpenditureItemDate.ToShortDateString()
                sError &= ", Person Number=" & msPersonNumber
                sError &= ", NLR=" & sNonLaborResource

                ' svrTmp is a Structure, so each hChargeCodes.Add below boxes a copy, and reusing
                ' the same variable on the next row does not alter earlier entries.
                svrTmp.lCBCodeKey = lCBCodeKey
                svrTmp.lProjectTypeKey = lProjectTypeKey
                Try
                    tValidate = ValidateProjectTaskExternal(msValidateProjectTaskURL, sProjectNumber, sTaskNumber, 0, "", sExpenditureType, dExpenditureItemDate, msPersonNumber, sNonLaborResource)
                    svrTmp.bValid = tValidate.valid
                    svrTmp.sErrorMessage = Trim(tValidate.errorMessage)
                    svrTmp.sErrorMessageCode = Trim(tValidate.errorMessageCode)
                Catch ex As Exception
                    svrTmp.bValid = False
                    svrTmp.sErrorMessage = ex.Message
                    svrTmp.sErrorMessageCode = "-99"
                    LogMessage("ValidateProjectTasksExternal " & ex.Message)
                End Try
                ' Messages and codes longer than 250 characters are cut to their first 249; the
                ' input description is appended after this cut, so the final message can be
                ' longer, and SetProjectTaskValidated cuts it again to 500.
                If Len(svrTmp.sErrorMessage) > 250 Then
					svrTmp.sErrorMessage = svrTmp.sErrorMessage.Substring(0, 249)
				End If
				If Len(svrTmp.sErrorMessageCode) > 250 Then
					svrTmp.sErrorMessageCode = svrTmp.sErrorMessageCode.Substring(0, 249)
				End If
				svrTmp.sErrorMessage &= sError
				' Key format is CBCodeKey|ProjectTypeKey, e.g. code 12 with project type 3 gives
				' "12|3"; Hashtable.Add throws on a key already present, so two rows with the same
				' pair end in the outer Catch and SetProjectTaskValidated is not called.
				sKey = CStr(lCBCodeKey) & "|" & CStr(lProjectTypeKey)
				hChargeCodes.Add(sKey, svrTmp)
				' bTasksValidated becomes True when any row is invalid and stays True for the rest
				' of the loop.
				If Not svrTmp.bValid Then bTasksValidated = True

			Next dr

			If bTasksValidated = True Then
				appendError("Invalid Project/Task Number(s) found", "row", "", "")
			End If

			' Runs even when invalid codes were found, so both valid and invalid results are
			' stored.
			SetProjectTaskValidated(hChargeCodes)

		Catch ex As Exception
			LogMessage("ValidateProjectTasks " & ex.Message())
			appendError("The project/task numbers could not be validated", "row", "", "")
		End Try
	End Sub

	''' <summary>
	''' Creates a new service client for the given URL on every call and returns its
	''' validateProjectTask result unchanged; exceptions from the client reach the caller, and
	''' ValidateProjectTasks turns them into an invalid result.
	''' </summary>
	Public Function ValidateProjectTaskExternal(sURL As String, sProjectNumber As String, sTaskNumber As String, lTaskID As Long, sWoNo As String, sExpenditureType As String, sExpenditureItemDate As DateTime, sPersonNumber As String, sNonLaborResource As String) As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        Dim validateService As New ProjectValidationService(sURL)
        Dim v As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
        v = validateService.validateProjectTask(sProjectNumber, sTaskNumber, lTaskID, sWoNo, sExpenditureType, sExpenditureItemDate, sPersonNumber, sNonLaborResource)
        Return v
    End Function

    ''' <summary>
    ''' Copies the validation results into the session temporary table #tCBCode, one row per
    ''' Hashtable entry, then runs sptCBPostingUpdateValidated for the batch while that table
    ''' exists, and finally drops it. An empty Hashtable returns at once without touching the
    ''' database.
    ''' </summary>
    Private Sub SetProjectTaskValidated(ByVal hCodes As Hashtable)

		Dim exTmp As Exception
		Dim r As ProjectValidationResult
		Dim sCBCodeKey As String
		Dim sProjectTypeKey As String
		Dim iValidated As Integer
		Dim sErrorMessage As String
		Dim sErrorMessageCode As String
		Dim sSQL As String

		If hCodes.Count = 0 Then Return

		d.AutoCloseConnection = False
		d.RemoveParameters(False)
		Try
            ' A failed CREATE, such as the table already existing on this session, is ignored, and
            ' the TRUNCATE clears any leftover rows.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCBCode (CBCodeKey int null, ProjectTypeKey int null, ErrorMessage varchar(500) null, ErrorMessageCode varchar(250) null, Validated int null)", True)
        Catch exTmp
        End Try
        Try
            d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tCBCode", True)
        Catch exTmp
        End Try
        ' Insert row into #tCBCode for each project/task with errormessage
        For Each o In hCodes
            Dim c As DictionaryEntry
            c = CType(o, DictionaryEntry)
            r = c.Value
            sCBCodeKey = r.lCBCodeKey
            sProjectTypeKey = r.lProjectTypeKey
            ' bValid True is stored as Validated 1, False as 0.
            If r.bValid Then
                iValidated = 1
			Else
				iValidated = 0
			End If
            sErrorMessage = r.sErrorMessage
            sErrorMessageCode = r.sErrorMessageCode
            sErrorMessage = u.Replace(sErrorMessage, "'", "''")
            sErrorMessageCode = u.Replace(sErrorMessageCode, "'", "''")
            ' The message column is varchar(500), so the text is limited to its first 500
            ' characters; codes were already cut to 249 characters in ValidateProjectTasks.
            sErrorMessage = Strings.Left(sErrorMessage, 500)
            sSQL = "INSERT #tCBCode VALUES ("
            ' The keys are Long values and go in as bare numbers; an entry for keys 12 and 3 with
            ' message Bad, no code and bValid False gives INSERT #tCBCode VALUES (12, 3, 'Bad',
            ' NULL, 0).
            sSQL &= sCBCodeKey & ", " & sProjectTypeKey & ", "
            Try
                ' An empty message or code is stored as NULL rather than as an empty string.
                If Len(sErrorMessage) = 0 Then
                    sSQL &= "NULL, "
                Else
                    sSQL &= "'" & sErrorMessage & "', "
                End If
                If Len(sErrorMessageCode) = 0 Then
                    sSQL &= "NULL, "
                Else
                    sSQL &= "'" & sErrorMessageCode & "', "
                End If
                sSQL &= iValidated & ")"
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            Catch ex As Exception
                sErrorMessage = ex.Message
                sErrorMessage = u.Replace(sErrorMessage, "'", "''")
                sSQL = "INSERT #tCBCode VALUES ("
                sSQL &= sCBCodeKey & ", " & sProjectTypeKey & ", "
                sSQL &= "'" & sErrorMessage & "', " & "'-999', 0)"
				d.ExecNonQuery(CommandType.Text, sSQL, True)
			End Try

        Next o

        ' Runs only after every result row is in #tCBCode and before the DROP below; a failure is
        ' logged and adds an error.
        Try
            ' Update all postings - set Validated = 0
            d.RemoveParameters(False)
            d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
            d.ExecNonQuery("sptCBPostingUpdateValidated")
        Catch exTmp
            LogMessage("SetProjectTaskValidated " & exTmp.Message)
            appendError("The posting validation status could not be updated", "row", "", "")
        End Try

        Try
            d.ExecNonQuery(CommandType.Text, "DROP TABLE #tCBCode", True)
		Catch exTmp

		End Try
		d.AutoCloseConnection = True

		Return
	End Sub

	''' <summary>
	''' Writes the batch's export file in three gated steps: the percentage check (return value 0
	''' stops with an error), then ValidateProjectTasks (any recorded error stops), then
	''' spCBGenerateExportFile, whose rows ExportFile2008 writes to the path found by
	''' CheckExportFileExists. Exceptions are only logged, with no error added to the response.
	''' </summary>
	Public Function GenerateExportFile(ByVal request As ASObject) As ASObject
		Dim item As ASObject
		Dim dv As DataView

		If Not initRequest(request, True, False) Then Return response
		If Not hasRight("cbeditbatch", True) Then Return setResponseAccessDenied()
        LogMessage("GenerateExportFile started " & Now().ToShortDateString & " - " & Now.ToLongTimeString)

		Try
			item = parms("item")
			msChargeCodeSourceName = u.OverrideBlank(u.GetAppSetting("ChargeCodeSourceName"), "FDR_TID SERVICES")
			msValidateProjectTaskURL = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURL"), "http://projects.example/ProjectValidation.ws")
			mlCBBatchKey = u.OverrideNull(parms("CBBatchKey"), 0)
			' EndDate is stored exactly as sent, unlike GenerateBatch, which reparses it as en-US;
			' CDate later reads it with the server culture.
			msEndDate = item("EndDate")
			msPersonNumber = u.OverrideNull(parms("PersonNumber"), "")
			miType = u.OverrideNull(item("Type"), 1)

			' Create Directory FileRoot\company key\Chargebacks\batchkey
			CreateExportDirectory()

			' Check if outputfile exists
			CheckExportFileExists()

            ' Check if total percentage for all chargebackcodes for a project = 100%
            d.RemoveParameters(False)
            d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
            d.ExecNonQuery("sptCBPostingValidateProjectPercent")

			' Only 0 counts as failure; any other return value lets processing continue.
			If d.ReturnValue = 0 Then
				appendError("The sum of the chargeback code percentages in one (or more) project(s) is not equal to 100%", "row", "", "")
				Return response
			End If

			ValidateProjectTasks()

			' if invalid project/tasks found - get out of here!
			If errorsExist Then
                Return response
            End If

            ' No invalid project/tasks, generate export file.
            d.RemoveParameters(False)
            d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
            dv = d.ExecuteDataView("spCBGenerateExportFile")

            ' The batch end date is passed as the accounting date and becomes the expenditure item
            ' date on every body line.
            ExportFile2008(dv, msExportFilePath, CDate(msEndDate))
        Catch ex As Exception
            LogMessage("GenerateExportFile " & ex.Message)
        End Try
        Return response
    End Function
    ''' <summary>
    ''' Appends one line to PRIVEBEXErrorLog.txt in the application base directory, creating the
    ''' file if needed; any failure, such as a locked file, is ignored, so logging never interrupts
    ''' a request.
    ''' </summary>
    Public Sub LogMessage(ByVal sMessage As String)
        Try
            Dim sw As StreamWriter = New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "PRIVEBEXErrorLog.txt", True)
            sw.WriteLine(sMessage)
            sw.Close()
            sw = Nothing
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Ensures FileRoot\&lt;companyKey&gt;\Chargebacks exists, inserting a backslash when FileRoot
    ''' lacks a trailing one so both forms give the same path; errors are logged, not raised.
    ''' </summary>
    Private Sub CreateExportRootDirectory()
		Dim sFilePath As String = ""
		Try
			sFilePath = u.GetAppSetting("FileRoot")
			If Not sFilePath.EndsWith("\") Then
				sFilePath &= "\" & CStr(companyKey) & "\Chargebacks"
			Else
                sFilePath &= CStr(companyKey) & "\Chargebacks"

            End If
			If Not Directory.Exists(sFilePath) Then Directory.CreateDirectory(sFilePath)
		Catch ex As Exception
			LogMessage("CreateExportRootDirectory " & sFilePath & " " & ex.Message)
		End Try
	End Sub

    ''' <summary>
    ''' Same path rule as CreateExportRootDirectory plus a folder named after mlCBBatchKey, e.g.
    ''' company 5 and batch 42 give FileRoot\5\Chargebacks\42; Directory.CreateDirectory also
    ''' creates missing parent folders.
    ''' </summary>
    Private Sub CreateExportDirectory()
        Dim sFilePath As String = ""
        Try
            sFilePath = u.GetAppSetting("FileRoot")
            If Not sFilePath.EndsWith("\") Then
                sFilePath &= "\" & CStr(companyKey) & "\Chargebacks\"
			Else
                sFilePath &= CStr(companyKey) & "\Chargebacks\"

            End If
            sFilePath &= mlCBBatchKey
            If Not Directory.Exists(sFilePath) Then Directory.CreateDirectory(sFilePath)
        Catch ex As Exception
            LogMessage("CreateExportDirectory " & sFilePath & " " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds msExportFilePath as
    ''' FileRoot\&lt;companyKey&gt;\Chargebacks\&lt;key&gt;\Chargebacks_&lt;key&gt;.DAT (batch 42
    ''' ends in 42\Chargebacks_42.DAT) and sets miExportFileExists to 1 or 0 from FileExists.
    ''' </summary>
    Private Sub CheckExportFileExists()
        ' Name output file Chargebacks_batchkey DAT

        Try
            ' With key 0 the fields are reset, but execution continues, so the path is still built
            ' for key 0 and the flag then follows that file.
            If mlCBBatchKey = 0 Then
                miExportFileExists = 0
                msExportFilePath = ""
			End If
            msExportFilePath = u.GetAppSetting("FileRoot")
            If Not msExportFilePath.EndsWith("\") Then
                msExportFilePath &= "\" & CStr(companyKey) & "\Chargebacks\"
            Else
                msExportFilePath &= CStr(companyKey) & "\Chargebacks\"
            End If
            msExportFilePath &= mlCBBatchKey & "\Chargebacks_" & mlCBBatchKey & ".DAT"
			If u.FileExists(msExportFilePath) Then
				miExportFileExists = 1
			Else
				miExportFileExists = 0
			End If

		Catch ex As Exception
			LogMessage("CheckExportFileExists " & msExportFilePath & " " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Writes the fixed-layout file, totalling Debit and Credit over all rows first because the
	''' header and trailer carry those totals, then writes the header, one body line per row and the
	''' trailer. Returns 1 on success, -1 if the record count needs more than 10 digits, and -2 or
	''' -3 if the debit or credit total does not fit 13 characters; on a negative return no file is
	''' opened.
	''' </summary>
	Private Function ExportFile(ByVal dv As DataView, ByVal sPath As String, ByVal dteAccountingDate As Date) As Integer
		Dim sLine As String
		Dim dr As DataRowView = Nothing
		Dim sDateCreated As String
		Dim sTimeCreated As String
		Dim sDateCreated2 As String
		Dim sAccountingDate As String
		Dim sTransactionDate As String
		Dim dTotDebit As Double = 0
		Dim dTotCredit As Double = 0
		Dim lTotRecords As Double = 0
		Dim sTotDebit, sTotCredit, sTotRecords As String
		Dim lRecordLength As Long
		Dim sPeriodStartDate As String
		Dim sPeriodEndDate As String

		' Creation date is MMDDYY and time HHMMSS, each part zero-padded to two digits by Pad.
		sDateCreated = Pad(Now.Month, 2, -1, "0") & Pad(Now.Day, 2, -1, "0") & Now.Year.ToString.Substring(2, 2)
		sTimeCreated = Pad(Now.Hour, 2, -1, "0") & Pad(Now.Minute, 2, -1, "0") & Pad(Now.Second, 2, -1, "0")
		' DD-MON-YY form, e.g. day 5 of month 2 in a year ending 24 gives 05-FEB-24.
		sDateCreated2 = Pad(Now.Day, 2, -1, "0") & "-" & MON(Now.Month) & "-" & Now.Year.ToString.Substring(2, 2)
		sAccountingDate = Pad(dteAccountingDate.Day, 2, -1, "0") & "-" & MON(dteAccountingDate.Month) & "-" & dteAccountingDate.Year.ToString.Substring(2, 2)
		sTransactionDate = Pad(Now.Day, 2, -1, "0") & "-" & MON(Now.Month) & "-" & Now.Year.ToString.Substring(2, 2)
		Dim dteStartDate As Date = dteAccountingDate
		' The period runs one month from the accounting date: a start on day 1 of a 30-day month
		' ends on day 30, and a start on day 15 ends on day 14 of the next month.
		Dim dteEndDate As Date = dteStartDate.AddMonths(1).AddDays(-1)
		sPeriodStartDate = Pad(dteStartDate.Day, 2, -1, "0") & "-" & MON(dteStartDate.Month) & "-" & dteStartDate.Year.ToString.Substring(2, 2)
		sPeriodEndDate = Pad(dteEndDate.Day, 2, -1, "0") & "-" & MON(dteEndDate.Month) & "-" & dteEndDate.Year.ToString.Substring(2, 2)

		' Get Totals
		For Each dr In dv
			dTotDebit += u.OverrideNull(dr("Debit"), 0, 2)
			dTotCredit += u.OverrideNull(dr("Credit"), 0, 2)
			lTotRecords += 1
		Next

		sTotRecords = lTotRecords.ToString
		' bCheckSize makes FormatMoney return an empty string when a total is too wide, which the
		' checks below turn into -2 or -3.
		sTotDebit = FormatMoney(dTotDebit, 13, True)
		sTotCredit = FormatMoney(dTotCredit, 13, True)

		' Fail if field size overflow
		If sTotRecords.Length > 10 Then
			Return -1
		End If

		' The count is zero-padded to 10 digits, e.g. 250 rows give 0000000250.
		sTotRecords = Pad(sTotRecords, 10, -1, "0")

		If sTotDebit.Length = 0 Then
			Return -2
		End If
		If sTotCredit.Length = 0 Then
			Return -3
		End If

		Dim sw As New StreamWriter(sPath)

		' Header
		sLine = FormatExportLine("HEADER", dr, sTotDebit, sTotCredit, sTotRecords, sDateCreated, sTimeCreated, sDateCreated2, sAccountingDate, sTransactionDate, sPeriodStartDate, sPeriodEndDate)
		sw.WriteLine(sLine)

		' Body
		For Each dr In dv
			sLine = FormatExportLine("BODY", dr, sTotDebit, sTotCredit, sTotRecords, sDateCreated, sTimeCreated, sDateCreated2, sAccountingDate, sTransactionDate, sPeriodStartDate, sPeriodEndDate)
			lRecordLength = sLine.Length
			sw.WriteLine(sLine)
		Next

		' Trailer
		sLine = FormatExportLine("TRAILER", dr, sTotDebit, sTotCredit, sTotRecords, sDateCreated, sTimeCreated, sDateCreated2, sAccountingDate, sTransactionDate, sPeriodStartDate, sPeriodEndDate)
		sw.WriteLine(sLine)

		sw.Close()

		Return 1
	End Function

    ''' <summary>
    ''' Builds one line of the fixed layout by concatenating literal codes and padded fields chosen
    ''' by sType (HEADER, BODY or TRAILER, matched case-insensitively); any other type yields an
    ''' empty line. Widths come from the literals and Pad sizes, so changing one shifts every later
    ''' column.
    ''' </summary>
    Private Function FormatExportLine(ByVal sType As String, ByVal row As DataRowView, ByVal sTotDebit As String, ByVal sTotCredit As String, ByVal sTotRecords As String, ByVal sDateCreated As String, ByVal sTimeCreated As String, ByVal sDateCreated2 As String, ByVal sAccountingDate As String, ByVal sTransactionDate As String, ByVal sPeriodStartDate As String, ByVal sPeriodEndDate As String) As String
        Dim sLine As String = ""
        Dim sAcctNo As String
        Dim dDebit As Double
        Dim dCredit As Double
        Dim sTmp As String

        sAcctNo = u.OverrideNull(row("AccountNumber"), "")
        dDebit = u.OverrideNull(row("Debit"), 0, 2)
        dCredit = u.OverrideNull(row("Credit"), 0, 2)

        Select Case UCase(sType)
            Case "HEADER"
                sLine &= msChargeCodeSourceName & kSep
                sLine &= "_" & kSep
                sLine &= sDateCreated & kSep
                sLine &= "_" & kSep
                sLine &= sTimeCreated & kSep
                sLine &= Pad("", 200, 1, " ") & kSep
            Case "BODY"
                sLine &= "NEW" & kSep
                sLine &= " 1" & kSep
                sLine &= msChargeCodeSourceName & kSep
                sLine &= "086" & kSep
                sLine &= sAccountingDate & kSep
                sLine &= "USD" & kSep
                sLine &= sDateCreated2 & kSep  ' generated 
                sLine &= " " & kSep
                sLine &= "1" & kSep
                sLine &= "A" & kSep
                sLine &= Pad("", 6, 1, " ") & kSep
                sLine &= Pad("", 4, 1, " ") & kSep
                sLine &= "1" & kSep
                sLine &= "2" & kSep
                sLine &= "00" & kSep
                sLine &= Pad("", 5, 1, " ") & kSep
                ' Account number left-padded with zeros to 7 characters, or cut to its first 7 if
                ' longer; e.g. 4141 becomes 0004141.
                sLine &= Pad(sAcctNo, 7, -1, "0") & kSep
                sLine &= Pad("", 9, 1, " ") & kSep
                sLine &= ExpenseType(sAcctNo) & kSep
                sLine &= Pad("", 32, 1, " ") & kSep
                ' Body amounts are 12 characters with three implied decimals and no size check, so
                ' a longer value is cut to its leading 12 characters by Pad.
                sTmp = FormatMoney(dDebit, 12)
                sLine &= sTmp & kSep
                sLine &= Pad("", 8, 1, " ") & kSep
                sTmp = FormatMoney(dCredit, 12)
                sLine &= sTmp & kSep
                sLine &= sTransactionDate & kSep
                sLine &= Pad("", 5, 1, " ") & kSep
                sLine &= "55" & kSep
                sLine &= "0_NONE    " & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("TID RECHARGE", 19, 1, " ") & kSep
            Case "TRAILER"
                sLine &= "TRL" & kSep
                sLine &= "*" & kSep
                sLine &= Pad(msChargeCodeSourceName, 25, 1, " ") & kSep
                sLine &= "*" & kSep
                sLine &= sDateCreated2 & kSep  ' generated
                sLine &= " " & kSep
                sLine &= sTimeCreated & "  " & kSep
                sLine &= "*" & kSep
                sLine &= sPeriodStartDate & kSep
                sLine &= "*" & kSep
                sLine &= sPeriodEndDate & kSep
                sLine &= "*" & kSep
                ' These totals arrive already padded by ExportFile: records to 10 digits, money to
                ' 13 characters.
                sLine &= sTotRecords & kSep
                sLine &= "*" & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= sTotDebit & kSep
                sLine &= "*" & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= sTotCredit & kSep
                sLine &= "*" & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("", 13, 1, "0") & kSep
                sLine &= "*" & kSep
                sLine &= Pad("", 7, 1, " ") & kSep
                sLine &= Pad("", 13, 1, "0") & kSep
                sLine &= "*" & kSep
                sLine &= Pad("", 59, 1, " ") & kSep
        End Select

        FormatExportLine = sLine

    End Function

    ''' <summary>
    ''' Fits sText to exactly iSize characters: longer text is cut to its first iSize characters
    ''' whatever the direction, and shorter text is padded on the right when iDir is 1 and on the
    ''' left otherwise. E.g. Pad("7", 2, -1, "0") gives 07 and Pad("ABC", 2, 1, " ") gives AB. sPad
    ''' must be a single character for Convert.ToChar.
    ''' </summary>
    Private Function Pad(ByVal sText As String, ByVal iSize As Integer, ByVal iDir As Integer, ByVal sPad As String) As String
        Dim sTmp As String

        sTmp = sText

        If iSize < sTmp.Length Then
            sTmp = sTmp.Substring(0, iSize)
        Else
            Dim cPad As Char = Convert.ToChar(sPad)
            If iDir = 1 Then
                sTmp = sTmp.PadRight(iSize, cPad)
            Else
                sTmp = sTmp.PadLeft(iSize, cPad)
            End If
        End If

        Pad = sTmp

    End Function

    ''' <summary>
    ''' Returns 731 for account numbers starting with 4141 and 742 for all others, including numbers
    ''' shorter than 4 characters, which are checked first so Substring cannot fail.
    ''' </summary>
    Private Function ExpenseType(ByVal sAccountNumber As String) As String
        If sAccountNumber.Length < 4 Then Return "742"
        If sAccountNumber.Substring(0, 4) = "4141" Then
            Return "731"
        End If
        Return "742"
    End Function

	''' <summary>
	''' Turns an amount into digits with three implied decimals, zero-padded on the left to iSize:
	''' 12.5 becomes 12500, 12.34 becomes 12340 and 12 becomes 12000, so with iSize 13 the value
	''' 12.5 gives 0000000012500. A negative amount is formatted from its absolute value and its
	''' first padding character is replaced by a minus sign, so -12.5 gives -000000012500. With
	''' bCheckSize, a result wider than iSize digits (iSize-1 when negative, leaving room for the
	''' sign) returns an empty string.
	''' </summary>
	Private Function FormatMoney(ByVal dMoney As Double, ByVal iSize As Integer, Optional ByVal bCheckSize As Boolean = False) As String
		Dim sTmp As String
		Dim iPoint As Integer
		Dim iLen As Integer

		If dMoney < 0 Then
			sTmp = dMoney * -1
		Else
			sTmp = dMoney
		End If

		' Comparing the point's position with the last index counts the digits after it: two
		' digits get one zero, one digit gets two, none gets three, and three or more get nothing.
		iPoint = sTmp.IndexOf(".")
		iLen = sTmp.Length - 1

		If iPoint < 0 Then
			sTmp &= "000"
		Else
			If iPoint = iLen - 2 Then sTmp &= "0"
			If iPoint = iLen - 1 Then sTmp &= "00"
			If iPoint = iLen Then sTmp &= "000"
		End If

		sTmp = Replace(sTmp, ".", "")

		If bCheckSize Then
			If dMoney < 0 Then
				If sTmp.Length > iSize - 1 Then Return ""
			Else
				If sTmp.Length > iSize Then Return ""
			End If
		End If

		sTmp = Pad(sTmp, iSize, -1, "0")
		If dMoney < 0 Then sTmp = "-" & sTmp.Substring(1)

		Return sTmp

	End Function

    ''' <summary>
    ''' Maps month numbers 1 to 12 to upper-case three-letter English abbreviations (1 gives JAN, 12
    ''' gives DEC); any other number gives an empty string.
    ''' </summary>
    Private Function MON(ByVal iMonth As Integer) As String
        Dim sMonth As String = ""

        Select Case iMonth
            Case 1
                sMonth = "JAN"
            Case 2
                sMonth = "FEB"
            Case 3
                sMonth = "MAR"
            Case 4
                sMonth = "APR"
            Case 5
                sMonth = "MAY"
            Case 6
                sMonth = "JUN"
            Case 7
                sMonth = "JUL"
            Case 8
                sMonth = "AUG"
            Case 9
                sMonth = "SEP"
            Case 10
                sMonth = "OCT"
            Case 11
                sMonth = "NOV"
            Case 12
                sMonth = "DEC"
        End Select

        Return sMonth

    End Function

	''' <summary>
	''' Writes a header line followed by one pipe-delimited body line per row of dv, with no
	''' trailer. The expenditure item date is DD-MON-YYYY with a four-digit year (day 5 of month 2
	''' gives 05-FEB- followed by the full year), built once and reused on every line. Any exception
	''' is logged and reported as one error.
	''' </summary>
	Private Sub ExportFile2008(ByVal dv As DataView, ByVal sPath As String, ByVal dteAccountingDate As Date)
		Dim dr As DataRowView
		Dim sLine As String
		Dim sw As StreamWriter
		Dim lTotalRecords As Long
		Dim dTotalQuantity As Double
		Dim sExpenditureItemDate As String
		Try
			' The StreamWriter is opened without append, so an existing file at sPath is replaced.
			sw = New StreamWriter(sPath)
			sExpenditureItemDate = Pad(dteAccountingDate.Day, 2, -1, "0") & "-" & MON(dteAccountingDate.Month) & "-" & dteAccountingDate.Year.ToString
			lTotalRecords = dv.Count
			dTotalQuantity = lTotalRecords
			' Header
			sLine = FormatHeaderLine()
			sw.WriteLine(sLine)
			' Body
			For Each dr In dv
				sLine = FormatBodyLine(dr, sExpenditureItemDate)
				sw.WriteLine(sLine)
			Next
			' Don't add trailer line at this time

			sw.Close()
		Catch ex As Exception
			LogMessage("ExportFile2008 " & ex.Message)
			appendError("The export file could not be created", "row", "", "")
		End Try
	End Sub

	''' <summary>
	''' Header is the source name, a pipe, then the creation date and time as MMDDYY_HHMMSS; e.g.
	''' 3:04:05 PM gives a time part of 150405.
	''' </summary>
	Private Function FormatHeaderLine() As String
		Dim sLine As String = ""

		Dim sDate As String = Pad(Now.Month, 2, -1, "0") & Pad(Now.Day, 2, -1, "0") & Now.Year.ToString.Substring(2, 2)
		Dim sTime As String = Pad(Now.Hour, 2, -1, "0") & Pad(Now.Minute, 2, -1, "0") & Pad(Now.Second, 2, -1, "0")

		sLine = msChargeCodeSourceName & kSep2008
		sLine &= sDate & "_" & sTime
		FormatHeaderLine = sLine
	End Function
	''' <summary>
	''' Each body line has ten data fields, each followed by a pipe: project number, task number,
	''' expenditure type, item date, the literal TID RECHARGE, employee number, non-labor resource,
	''' the literal 1, the Debit amount and the original transaction reference. Ten more pipes add
	''' empty trailing fields, so every line ends with a pipe and has the same field count.
	''' </summary>
	Private Function FormatBodyLine(ByVal row As DataRowView, ByVal sExpenditureItemDate As String) As String
		Dim sLine As String = ""
		Dim dQty As Double = u.OverrideNull(row("Debit"), 0, 2)
		' changes to the following fields for use of the new format
		' projectnumber, task, expenditure type, expenditure item date,  employee/vendor, quantity, unitofmeasure,
		' costdistributed, originaltransaction,

		sLine = u.OverrideNull(row("ProjectNumber"), "") & kSep2008
		sLine &= u.OverrideNull(row("TaskNumber"), "") & kSep2008
		sLine &= u.OverrideNull(row("ExpenditureType"), "") & kSep2008
		sLine &= sExpenditureItemDate & kSep2008
		sLine &= "TID RECHARGE" & kSep2008
		sLine &= u.OverrideNull(row("EmployeeNumber"), "") & kSep2008
		sLine &= u.OverrideNull(row("NonLaborResource"), "") & kSep2008
		sLine &= "1" & kSep2008
		' Debit is written with two decimals and at least one integer digit, e.g. 5 gives 5.00 and
		' 0.5 gives 0.50; the format has no thousands separator.
		sLine &= Format(dQty, "##################0.00") & kSep2008
		sLine &= u.OverrideNull(row("OriginalTransactionReference"), "") & kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine &= kSep2008
		sLine = "" & sLine
		FormatBodyLine = sLine
	End Function
	''' <summary>
	''' Trailer format is TRL|count|quantity, with the quantity in two decimals; e.g. 3 records and
	''' quantity 3 give TRL|3|3.00.
	''' </summary>
	Private Function FormatTrailerLine(ByVal lTotalRecords As Long, ByVal dTotalQuantity As Double) As String
		Dim sLine As String = ""
		Dim sRecords As String = CStr(lTotalRecords)
		Dim sTotalQuantity As String = Format(dTotalQuantity, "##################0.00")

		sLine = "TRL" & kSep2008 & sRecords & kSep2008 & sTotalQuantity
		FormatTrailerLine = sLine
	End Function


	''' <summary>
	''' Outcome of validating one charge code and project type pair; SetProjectTaskValidated later
	''' writes bValid and the error text and code to #tCBCode.
	''' </summary>
	Public Structure ProjectValidationResult
        Public lProjectTypeKey As Long
		Public lCBCodeKey As Long
		Public sErrorMessage As String
		Public bValid As Boolean
        Public sErrorMessageCode As String
    End Structure
End Class
End Namespace
