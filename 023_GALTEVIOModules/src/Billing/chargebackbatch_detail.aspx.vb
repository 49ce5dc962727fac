' Drives the edit page for one chargeback code batch. It loads, saves and deletes the batch header
' through stored procedures, and asks the database to generate the batch's postings. It checks
' each posting's project and task against an external validation web service, then writes the
' postings to a pipe-separated export file under the company's file root. Page_Load is the single
' entry point: on postback, ReadForm restores state from the hidden fields that the end of
' Page_Load wrote, and the posted command picks the action. Generation and validation keep one
' database connection open, so the temporary tables #tProj and #tCBCode created here are visible
' to the stored procedures that run on it. The posting and invalid-code counts loaded by GetData
' decide which toolbar actions and buttons appear.
Imports GALTEVIO.Framework
Imports Google.Dfa
Imports Google.Api.Ads.Dfa.Lib
Imports System.IO

Namespace Billing
Partial Public Class chargebackbatch_detail
  Inherits GALTEVIO.Framework.ReportPage

  ''' <summary>
  ''' Key of the batch being edited; 0 means a new, unsaved batch and puts the page in add mode.
  ''' </summary>
  Protected mlCBBatchKey As Long
  ''' <summary>
  ''' Batch type as offered by BatchTypeDD: 1 is Billing, 2 is Adjustment. It picks GenerateBatch or
  ''' GenerateAdjustment and makes both rate sheets required in ValidateForm.
  ''' </summary>
  Protected miType As Integer
  Protected msStartDate As String
  Protected msEndDate As String
  ''' <summary>
  ''' Held as text in system date form; ValidateForm checks it, and Update and Insert send it as a
  ''' SmallDateTime.
  ''' </summary>
  Protected msAccountingDate As String
  Protected mlLaborRateSheetKey As Long
  Protected mlExpRateSheetKey As Long
  ''' <summary>
  ''' Nonzero once the batch has been adjusted; it hides the Generate/Regenerate action and the
  ''' Delete button.
  ''' </summary>
  Protected miAdjusted As Integer
  ''' <summary>
  ''' Number of postings the batch holds. When above zero, the posting grid is shown, Save is hidden
  ''' and the export and print actions can appear.
  ''' </summary>
  Protected mlPostingCount As Long = 0
  ''' <summary>
  ''' Number of postings whose codes failed validation. Zero with postings enables export; nonzero
  ''' enables Print Invalid Codes and relabels the action to Regenerate Batch.
  ''' </summary>
  Protected mlInvalidCount As Long = 0
  Protected miExportFileExists As Integer = 0
  ''' <summary>
  ''' Full path of the batch's .DAT export file, built by CheckExportFileExists and used by
  ''' GenerateExportFile as the write target.
  ''' </summary>
  Protected msExportFilePath As String = ""
	Private msSort As String = ""

	Protected WithEvents PageList As GALTEVIO.Framework.Controls.DataGrid

	''' <summary>
	''' Empty separator, so the fields written by FormatExportLine run together as fixed-width
	''' columns.
	''' </summary>
	Private kSep As String = ""
	Private msChargeCodeSourceName As String = ""
	Private msValidateProjectTaskURL As String = ""
	Protected msPersonNumber As String = ""

	''' <summary>
	''' Field separator for the pipe-delimited export written by ExportFile2008.
	''' </summary>
	Private kSep2008 As String = "|"

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: The Web Form Designer requires this call.
    InitializeComponent()
  End Sub

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

#End Region

  ''' <summary>
  ''' The order matters: ReadForm must run before CheckExportFileExists, because the export path is
  ''' built from the batch key that ReadForm restores, and GenerateExportFile writes to that path.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim sCommand As String

    UsingCalendar = True
    InitPage("cbeditbatch")
    msListingPage = "chargebackbatches.aspx"

    ' Runs on every request. Directory.CreateDirectory does nothing when the folder already
    ' exists.
    CreateExportRootDirectory()

    ' Both settings fall back to built-in defaults when the app setting is blank.
    msChargeCodeSourceName = u.OverrideBlank(u.GetAppSetting("ChargeCodeSourceName"), "FDR_TID SERVICES")
    msValidateProjectTaskURL = u.OverrideBlank(u.GetAppSetting("ValidateProjectTaskURL"), "http://validation.example/services-public/ProjectValidation.ws")
    If Not IsPostBack Then
      ' A missing or blank CBBatchKey in the query string becomes 0 and opens an empty form in add
      ' mode.
      mlCBBatchKey = u.OverrideBlank(QS("CBBatchKey", False), 0, "")
      If mlCBBatchKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        CheckExportFileExists()
        mbAddMode = False
      End If
    Else
      ReadForm()
      CheckExportFileExists()
      sCommand = msCommandButton
      Select Case sCommand
        Case "Save"
          ' Add mode, round-tripped through the AddMode hidden field, decides between creating a
          ' new batch row and updating the existing one.
          If mbAddMode Then Insert() Else Update()
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        Case "GenerateBatch"
          ' Saves the header first so generation runs against the dates and rate sheets just
          ' posted. Generation is skipped when that save reported any error.
          Update()
          If u.ErrorCount = 0 Then
            If miType = 1 Then
              GenerateBatch()
            Else
              GenerateAdjustment()
            End If
            ' Reloads the counts the stored procedures may have changed, so the toolbar built
            ' below reflects the new postings.
            GetData()
          End If
        Case "GenerateExportFile"
          ' The batch folder must exist before the StreamWriter in ExportFile2008 opens the file
          ' inside it.
          CreateExportDirectory()
          GenerateExportFile()
          CheckExportFileExists()
          GetData()
        Case "Print"
          ' The report receives the batch key as its only added parameter.
          AddParam("CBBatchKey", CStr(mlCBBatchKey))
          RunReport("rptChargebackCode")
      End Select
    End If

    ' Runs after any command, so the grid shows postings as they stand after generation; it does
    ' nothing when there are no postings.
    GetList()

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
      .AddCrumb("Chargeback Code Batches", "chargebackbatches.aspx")
      .AddCrumb("Edit Chargeback Code Batch", "")
      If Not mbAddMode Then
        ' An adjusted batch offers no generation action at all. Otherwise the label only tells
        ' whether earlier validation left invalid codes.
        If miAdjusted = 0 Then
          If mlInvalidCount = 0 Then
            .AddAction("Generate Batch", "Submit('GenerateBatch');", "#")
          Else
            .AddAction("Regenerate Batch", "Submit('GenerateBatch');", "#")
          End If
        End If
				' Printing the invalid codes and generating the export file exclude each other:
				' with postings, exactly one applies, depending on whether any code is invalid.
				If mlPostingCount > 0 And mlInvalidCount > 0 Then .AddAction("Print Invalid Codes", "Submit('Print');", "#")
        If mlPostingCount > 0 And mlInvalidCount = 0 Then .AddAction("Generate Export File", "Submit('GenerateExportFile');", "#")
      End If
    End With

    With ctlFormButtons
      ' Save is offered only while the batch has no postings, so the header cannot be edited after
      ' generation through this button.
      If mlPostingCount = 0 Then .AddButton(" Save ")
      .AddButton("Cancel")
      If Not mbAddMode Then
        .AddButton(" New ")
        If miAdjusted = 0 Then .AddButton("Delete")
      End If
    End With

    AddSecondButton()

    If mlPostingCount > 0 Then
      ' Adds the noprompt field when postings exist; the page script reads it.
      AddField("noprompt", 1)
    End If

    ' These hidden fields are what ReadForm reads back on the next postback; any state not written
    ' here is lost between requests.
    AddField("AddMode", CStr(mbAddMode))
    AddField("CBBatchKey", CStr(mlCBBatchKey))
    AddField("Adjusted", CStr(miAdjusted))
    AddField("PostingCount", CStr(mlPostingCount))
    AddField("InvalidCount", CStr(mlInvalidCount))
    If Not mbAddMode Then
      ' BatchType is written only for a saved batch; in add mode ReadForm falls back to type 1
      ' unless the form itself posts a value.
      AddField("BatchType", CStr(miType))
    End If
  End Sub

	''' <summary>
	''' Builds one error listing every project in #tProj whose TotalPercentage is not exactly 100.
	''' It must run while #tProj still exists on the open connection, which is why GenerateBatch and
	''' GenerateAdjustment call it before their DROP TABLE.
	''' </summary>
	Private Sub FormatProjectErrors()
		Dim dvProj As DataView
		Dim drvProj As DataRowView
		Dim sError As String = "The total of chargeback code percentages for these project(s) is not 100% <br>"

		Try
			d.RemoveParameters(False)

			' Joins the temp table to tProject to get readable project numbers and names. The row
			' filter below then keeps only projects whose percentages do not add up, e.g. one
			' totalling 99.5 is listed.
			dvProj = d.ExecuteDataView(CommandType.Text, "SELECT a.*, b.ProjectNumber, b.ProjectName FROM #tProj a (NOLOCK) INNER JOIN tProject b (NOLOCK) ON a.ProjectKey = b.ProjectKey ")
			dvProj.RowFilter = "TotalPercentage <> 100"
			For Each drvProj In dvProj
				sError &= u.OverrideNull(drvProj("ProjectNumber"), "") & " - " & u.OverrideNull(drvProj("ProjectName"), "") & "<br>"
			Next

		Catch Ex As Exception
		End Try
		' Added even when the query throws, because the empty Catch falls through. In that case
		' the message holds only its opening line with no projects.
		u.ErrorAdd(sError)
  End Sub

  ''' <summary>
  ''' Runs spCBGenerateBatch and turns its return value into messages. Exceptions from the procedure
  ''' call are caught and reported as a generation error.
  ''' </summary>
  Private Sub GenerateBatch()
    Dim iReturnValue As Long

    With d
      ' Keeps the connection open across the following calls. #tProj is a session temporary table
      ' and would vanish if the connection closed between CREATE, the procedure and
      ' FormatProjectErrors.
      .AutoCloseConnection = False

      .RemoveParameters(False)

      Try
        ' CREATE may fail when the table already exists on this connection, so failure is ignored;
        ' TRUNCATE then empties it in either case.
        .ExecNonQuery(CommandType.Text, "CREATE TABLE #tProj (ProjectKey INT NULL, Amount MONEY NULL, TotalPercentage DECIMAL(24,4) NULL)", True)
      Catch
      End Try

      Try
        .ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tProj", True)
      Catch
      End Try

      Try
        .RemoveParameters(False)

        .AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)

        ' The procedure's return value is the outcome code handled by the Select below. Any
        ' exception is mapped to -100 so it shows as a generation error.
        .ExecNonQuery("spCBGenerateBatch")
        iReturnValue = .ReturnValue
      Catch ex As Exception
        iReturnValue = -100
      End Try

      Select Case iReturnValue
        Case 1
          ' Return 1 means postings were produced, so every code in the batch is then checked
          ' against the validation service.
          ValidateProjectTasks()
        Case -1
          u.ErrorAdd("This batch has been adjusted and transactions cannot be regenerated")
        Case -2
          u.ErrorAdd("A service is missing from a time entry")
        Case -3
          u.ErrorAdd("A GL account is missing from a service")
        Case -4
          u.ErrorAdd("An item is missing from a miscellaneous cost entry")
        Case -5
          u.ErrorAdd("A GL account is missing from an item")
				Case -6
					FormatProjectErrors()
        Case -7
          ' -7 is reported as a status line, not an error, so u.ErrorCount stays unchanged.
          ctlFormButtons.StatusMsg = "( No available transactions found )"
        Case -100
          u.ErrorAdd("An error occurred when generating the batch")
        ' Any other return value adds no message.
        Case Else
      End Select

      Try
        ' Dropped after the Select because FormatProjectErrors (case -6) reads the table. A
        ' failure here is ignored.
        .ExecNonQuery(CommandType.Text, "DROP TABLE #tProj", True)
      Catch
      End Try

      ' Restores the default so later calls on d close their connection again.
      .AutoCloseConnection = True
    End With

  End Sub

  ''' <summary>
  ''' Works the same way as GenerateBatch but runs spCBGenerateAdjustment. Here a failure in
  ''' ValidateProjectTasks is caught and shown as an error, not left to escape, and there is no -7
  ''' status case.
  ''' </summary>
  Private Sub GenerateAdjustment()
    Dim iReturnValue As Long

    With d
      .AutoCloseConnection = False

      .RemoveParameters(False)

      Try
        .ExecNonQuery(CommandType.Text, "CREATE TABLE #tProj (ProjectKey INT NULL, Amount MONEY NULL, TotalPercentage DECIMAL(24,4) NULL)", True)
      Catch
      End Try

      Try
        .ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tProj", True)
      Catch
      End Try

      Try
        .RemoveParameters(False)

        .AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)

        .ExecNonQuery("spCBGenerateAdjustment")
        iReturnValue = .ReturnValue
      Catch ex As Exception
        iReturnValue = -100
      End Try

      Select Case iReturnValue
        Case 1
          Try
            ValidateProjectTasks()
          Catch Ex As Exception
            u.ErrorAdd("Error validating Project/Tasks. " & Ex.Message)
          End Try
        Case -1
          u.ErrorAdd("This batch has been adjusted and transactions cannot be regenerated")
        Case -2
          u.ErrorAdd("A service is missing from a time entry")
        Case -3
          u.ErrorAdd("A GL account is missing from a service")
        Case -4
          u.ErrorAdd("An item is missing from a miscellaneous cost entry")
        Case -5
          u.ErrorAdd("A GL account is missing from an item")
				Case -6
					FormatProjectErrors()
        Case -100
          u.ErrorAdd("An error occurred when generating the batch")
				Case Else
      End Select

      Try
        .ExecNonQuery(CommandType.Text, "DROP TABLE #tProj", True)
      Catch
      End Try

      .AutoCloseConnection = True
    End With

  End Sub

	''' <summary>
	''' Validates every code returned for the batch against the external service, one call per code,
	''' and collects the outcomes keyed by code and project type. SetProjectTaskValidated then saves
	''' them. The batch end date serves as the expenditure item date, so msEndDate must hold a
	''' convertible date.
	''' </summary>
	Private Sub ValidateProjectTasks()
		Dim dv As DataView
		Dim drv As DataRowView
		Dim dst As New Hashtable
		Dim lCBCodeKey As Long
		Dim lProjectTypeKey As Long
		Dim sProjNum As String
		Dim sTaskNum As String
		Dim sExpType As String
		Dim sNonLaborResource As String
		Dim bInvalidCodeFound As Boolean
		' Implicit String to DateTime conversion of the batch end date, done once and reused for
		' every code.
		Dim sExpenditureItemDate As DateTime = msEndDate
		Dim sCodeKey As String
		Dim pvr As ProjectValidationResult
		Dim pv As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
		Dim sInputParams As String

		pvr = New ProjectValidationResult()

		d.RemoveParameters(False)
		d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)

		dv = d.ExecuteDataView("sptCBPostingGetBatchCodes")
		For Each drv In dv
			lCBCodeKey = u.OverrideNull(drv("CBCodeKey"), 0)
			lProjectTypeKey = u.OverrideNull(drv("ProjectTypeKey"), 0)
			sProjNum = u.OverrideNull(drv("ProjectNumber"), "")
			sTaskNum = u.OverrideNull(drv("TaskNumber"), "")
			sExpType = u.OverrideNull(drv("ExpenditureType"), "")
			sNonLaborResource = u.OverrideNull(drv("NonLaborResource"), "")

			' The exact inputs sent to the service are captured as text and appended to the stored
			' error message, so a failing row can be traced without repeating the call.
			sInputParams = " Input Parameters used are: "
			sInputParams &= "URL=" & msValidateProjectTaskURL
			sInputParams &= ", Project Number=" & sProjNum
			sInputParams &= ", Task Number=" & sTaskNum
			sInputParams &= ", Task ID=" & "0"
			sInputParams &= ", WoNo=" & ""
			sInputParams &= ", Expenditure Type=" & sExpType
			sInputParams &= ", Expenditure Item Date=" & sExpenditureItemDate.ToShortDateString()
			sInputParams &= ", Person Number=" & msPersonNumber
			sInputParams &= ", NLR=" & sNonLaborResource

			pvr.lCBCodeKey = lCBCodeKey
			pvr.lProjectTypeKey = lProjectTypeKey
			' Any exception from the service call marks this code invalid with code -99 rather
			' than stopping the loop, so the remaining codes are still checked.
			Try
				pv = ValidateProjectTaskExternal(msValidateProjectTaskURL, sProjNum, sTaskNum, 0, "", sExpType, sExpenditureItemDate, msPersonNumber, sNonLaborResource)

				pvr.bValid = pv.valid
				pvr.sErrorMessage = Trim(pv.errorMessage)
				pvr.sErrorMessageCode = Trim(pv.errorMessageCode)
			Catch ex As Exception
				pvr.bValid = False
				pvr.sErrorMessage = ex.Message
				pvr.sErrorMessageCode = "-99" 'error occurred when trying to call web service
			End Try
			' Both strings are cut to their first 249 characters when longer than 250; the
			' input-parameter text is appended after that cut.
			If Len(pvr.sErrorMessage) > 250 Then pvr.sErrorMessage = pvr.sErrorMessage.Substring(0, 249)
			If Len(pvr.sErrorMessageCode) > 250 Then pvr.sErrorMessageCode = pvr.sErrorMessageCode.Substring(0, 249)

			'append approriate input parms
			pvr.sErrorMessage &= sInputParams
			' Key combines code and project type, e.g. code 17 with type 3 gives "17|3".
			' Hashtable.Add throws ArgumentException if the view returns the same pair twice.
			sCodeKey = CStr(lCBCodeKey) & "|" & CStr(lProjectTypeKey)
			' ProjectValidationResult is a Structure, so Add stores a boxed copy. Reusing pvr on
			' the next row does not alter entries already stored.
			dst.Add(sCodeKey, pvr)
			If Not pvr.bValid Then bInvalidCodeFound = True
		Next

		' A single error is added however many codes fail; the per-code detail goes to the
		' database.
		If bInvalidCodeFound Then
			u.ErrorAdd("Invalid Project/Task Number(s) found")
		End If

		SetProjectTaskValidated(dst)

	End Sub

	''' <summary>
	''' Creates a fresh service client for each call, pointed at the given URL, and returns the
	''' service's result unchanged. Exceptions from the client propagate to the caller.
	''' </summary>
	Public Function ValidateProjectTaskExternal(sURL As String, sProjectNumber As String, sTaskNumber As String, lTaskID As Long, sWoNo As String, sExpenditureType As String, sExpenditureItemDate As DateTime, sPersonNumber As String, sNonLaborResource As String) As gov_privebex_ics_service_client_projectvalidation_domain_ProjectValidation
		Dim pvs As ProjectValidationService

		pvs = New ProjectValidationService(sURL)
		Return pvs.validateProjectTask(sProjectNumber, sTaskNumber, lTaskID, sWoNo, sExpenditureType, sExpenditureItemDate, sPersonNumber, sNonLaborResource)

	End Function

	''' <summary>
	''' Loads every validation result into the session temp table #tCBCode, row by row, then runs
	''' sptCBPostingUpdateValidated on the same open connection while the table exists. It returns
	''' at once for an empty table without touching the database.
	''' </summary>
	private Sub SetProjectTaskValidated(hCodes As Hashtable)
		Dim sSQL As String
		Dim dcdEnum As IDictionaryEnumerator
		Dim drv As ProjectValidationResult
		Dim lCBCodeKey, lProjectTypeKey As String
		Dim iValid As Int32
		Dim sErrorMessage, sErrorMessageCode As String

		If hCodes.Count = 0 Then Return

		With d
			.AutoCloseConnection = False

			.RemoveParameters(False)
			Try
				' CREATE failure, e.g. the table already exists on this connection, is ignored;
				' the TRUNCATE that follows empties it either way.
				.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCBCode (CBCodeKey int null, ProjectTypeKey int null, ErrorMessage varchar(500) null, ErrorMessageCode varchar(250) null, Validated int null)", True)
			Catch
			End Try
			Try
				.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tCBCode", True)
			Catch
			End Try

			' Hashtable order is not defined, so rows go into #tCBCode in no particular sequence.
			dcdEnum = hCodes.GetEnumerator
			While dcdEnum.MoveNext
				drv = dcdEnum.Value

				lCBCodeKey = CStr(drv.lCBCodeKey)
				lProjectTypeKey = CStr(drv.lProjectTypeKey)
				If drv.bValid Then
					iValid = 1
				Else
					iValid = 0
				End If
				sErrorMessage = drv.sErrorMessage
				sErrorMessageCode = drv.sErrorMessageCode

				' some characters like ' end the insert statement, must replace with two single quotes
				sErrorMessage = u.Replace(sErrorMessage, "'", "''")
				sErrorMessageCode = u.Replace(sErrorMessageCode, "'", "''")

				' clean up the error string if it's too long
				sErrorMessage = Left(sErrorMessage, 500)

				sSQL = "INSERT #tCBCode VALUES ("
				sSQL &= lCBCodeKey & ", " & lProjectTypeKey & ", "

				Try
					' Empty strings are stored as SQL NULL, not as empty text.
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

					' Validated is stored as 1 or 0 from bValid.
					sSQL &= CStr(iValid) & ")"
					.ExecNonQuery(CommandType.Text, sSQL, True)

				Catch ex As Exception
					sErrorMessage = ex.Message
					sErrorMessage = u.Replace(sErrorMessage, "'", "''")

					sSQL = "INSERT #tCBCode VALUES ("
					sSQL &= lCBCodeKey & ", " & lProjectTypeKey & ", "
					sSQL &= "'" & sErrorMessage & "', '-999', 0)"
					.ExecNonQuery(CommandType.Text, sSQL, True)
				End Try

			End While

			Try
				.RemoveParameters(False)
				.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
				' Runs before the DROP below so the procedure can see this connection's #tCBCode.
				' A failure is reported as an error, not thrown.
				.ExecNonQuery("sptCBPostingUpdateValidated")
			Catch Ex As Exception
				u.ErrorAdd("The validation results could not be saved. " & Ex.Message)
			End Try

			Try
				.ExecNonQuery(CommandType.Text, "DROP TABLE #tCBCode", True)
			Catch
			End Try

			.AutoCloseConnection = True

		End With

	End Sub

  ''' <summary>
  ''' Writes the batch's export file only after two checks pass: project percentages must total 100,
  ''' and every code must validate again. Any error already recorded on the page also stops the
  ''' export, because the check uses the cumulative error count.
  ''' </summary>
  Private Sub GenerateExportFile()
    Dim dv As DataView

    With d
      .RemoveParameters(False)
      .AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
      .ExecNonQuery("sptCBPostingValidateProjectPercent")
      ' A return value of 0 from the percentage check means at least one project does not total
      ' 100%.
      If .ReturnValue = 0 Then
        u.ErrorAdd("The sum of the chargeback code percentages in one (or more) project(s) is not equal to 100%")
      Else
        ValidateProjectTasks()

        ' u.ErrorCount counts all errors added during this request, not just those from
        ' ValidateProjectTasks.
        If u.ErrorCount > 0 Then Exit Sub

        .RemoveParameters(False)
        .AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
        dv = .ExecuteDataView("spCBGenerateExportFile")
        ' The batch end date is passed as the date argument, so it becomes the expenditure item
        ' date on every line. The file goes to the path CheckExportFileExists built earlier in
        ' Page_Load.
        ExportFile2008(dv, msExportFilePath, msEndDate)
      End If
    End With
  End Sub

  ''' <summary>
  ''' Binds the batch's postings to the grid, sorted by project, posting type, the second project
  ''' number and account. Nothing is bound when the batch has no postings.
  ''' </summary>
  Private Sub GetList()
    Dim dv As DataView

    If mlPostingCount = 0 Then Exit Sub

    d.RemoveParameters(False)
    d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
    dv = d.ExecuteDataView("sptCBPostingGetBatchList")
    dv.Sort = "ProjectNumber, PostingType, PRIVEBEXProjectNumber, AccountNumber"
    ' DataBind on the page binds the grid along with any other bound controls.
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataSource = dv
    DataBind()
  End Sub

  ''' <summary>
  ''' Resets every piece of page state to the values for a new batch: type 1 and today's accounting
  ''' date, with everything else blank or zero.
  ''' </summary>
  Private Sub ClearForm()
    mlCBBatchKey = 0
    miType = 1
    msStartDate = Nothing
    msEndDate = Nothing
    msAccountingDate = Now.ToShortDateString
    mlLaborRateSheetKey = 0
    mlExpRateSheetKey = 0
    miAdjusted = 0
    mlPostingCount = 0
    mlInvalidCount = 0
    miExportFileExists = 0
    msExportFilePath = ""
  End Sub

  ''' <summary>
  ''' Restores state from the hidden fields written at the end of the previous Page_Load and from
  ''' the form's input fields. Blank values fall back to 0, False or type 1.
  ''' </summary>
  Private Sub ReadForm()
    GetButton("Save", "CommandButton")

    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mlCBBatchKey = u.OverrideBlank(Request.Form("CBBatchKey"), 0, "")
    miAdjusted = CType(u.OverrideBlank(Request.Form("Adjusted"), 0, ""), Integer)
    mlPostingCount = u.OverrideBlank(Request.Form("PostingCount"), 0, "")
    mlInvalidCount = u.OverrideBlank(Request.Form("InvalidCount"), 0, "")

    miType = CType(u.OverrideBlank(Request.Form("BatchType"), 1, ""), Integer)
    msStartDate = u.ToSystemDate(Request.Form("StartDate"), "", -1)
    msEndDate = u.ToSystemDate(Request.Form("EndDate"), "", -1)
    msAccountingDate = u.ToSystemDate(Request.Form("AccountingDate"), "", -1)
    mlLaborRateSheetKey = u.OverrideBlank(Request.Form("LaborRateSheetKey"), 0, "")
    mlExpRateSheetKey = u.OverrideBlank(Request.Form("ExpRateSheetKey"), 0, "")
  End Sub

  ''' <summary>
  ''' Adds an error for each failed rule and returns True only when the page's error count is zero.
  ''' Because that count is cumulative, an earlier error skips later date-format checks.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    ' required fields
    u.Required(msStartDate, "Start Date is required")
    u.Required(msEndDate, "End Date is required")

    If u.ErrorCount = 0 Then
      u.ValidateDate(msStartDate, "Invalid Start Date")
      u.ValidateDate(msEndDate, "Invalid End Date")
    End If

    ' A start date equal to the end date is accepted (difference 0); only a start after the end,
    ' e.g. a difference of -1 day, is rejected.
    If u.ErrorCount = 0 AndAlso DateDiff(DateInterval.Day, CDate(msStartDate), CDate(msEndDate)) < 0 Then
      u.ErrorAdd("Start Date must be before End Date")
    End If

    u.Required(msAccountingDate, "Accounting Date is required")
    If u.ErrorCount = 0 Then
      u.ValidateDate(msAccountingDate, "Invalid Accounting Date")
    End If

    ' Adjustment batches (type 2) require both rate sheets; for billing batches a 0 key is
    ' accepted.
    If miType = 2 Then
      If mlLaborRateSheetKey = 0 Then u.ErrorAdd("A Labor Rate Sheet is required")
      If mlExpRateSheetKey = 0 Then u.ErrorAdd("An Expense Rate Sheet is required")
    End If

    If u.ErrorCount > 0 Then Return False Else Return True
  End Function

  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  ''' <summary>
  ''' Loads the header and counts for mlCBBatchKey. When no row comes back, the form is cleared,
  ''' which also sets the key back to 0.
  ''' </summary>
  Private Sub GetData()
    d.RemoveParameters(False)
    d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
    row = d.ExecuteDataRow("sptCBBatchGet")

    If d.Populated Then
      mlCBBatchKey = u.OverrideNull(row("CBBatchKey"), 0)
      miType = CType(u.OverrideNull(row("Type"), 1), Integer)
      msStartDate = u.OverrideNull(row("StartDate"), "")
      msEndDate = u.OverrideNull(row("EndDate"), "")
      msAccountingDate = u.OverrideNull(row("AccountingDate"), "")
      mlLaborRateSheetKey = u.OverrideNull(row("LaborRateSheetKey"), 0)
      mlExpRateSheetKey = u.OverrideNull(row("ExpRateSheetKey"), 0)
      miAdjusted = CType(u.OverrideNull(row("Adjusted"), 0), Integer)
      mlPostingCount = u.OverrideNull(row("PostingCount"), 0)
      mlInvalidCount = u.OverrideNull(row("InvalidCount"), 0)
    Else
      ClearForm()
    End If
  End Sub

  ''' <summary>
  ''' Saves the header for the current key. A negative return value from sptCBBatchUpdate is treated
  ''' as failure; otherwise the page leaves add mode and reloads from the database.
  ''' </summary>
  Private Sub Update()
    If ValidateForm() Then
      d.RemoveParameters(False)

      d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)

      d.AddParameter("@StartDate", SqlDbType.SmallDateTime, msStartDate)
      d.AddParameter("@EndDate", SqlDbType.SmallDateTime, msEndDate)
      d.AddParameter("@AccountingDate", SqlDbType.SmallDateTime, msAccountingDate)
      d.AddParameter("@Type", SqlDbType.SmallInt, miType)
      ' u.DBValue converts the rate-sheet keys before they are sent.
      d.AddParameter("@LaborRateSheetKey", SqlDbType.Int, u.DBValue(mlLaborRateSheetKey))
      d.AddParameter("@ExpRateSheetKey", SqlDbType.Int, u.DBValue(mlExpRateSheetKey))
      d.AddParameter("@Adjusted", SqlDbType.TinyInt, u.DBValue(miAdjusted, 0))

      d.ExecNonQuery("sptCBBatchUpdate")

      If d.ReturnValue < 0 Then
        u.ErrorAdd("The batch could not be updated")
      Else
        mbAddMode = False
        ctlFormButtons.Updated()
        GetData()
      End If
    End If
  End Sub

  Private Sub Insert()
    If ValidateForm() Then
      d.RemoveParameters(False)

      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)

      d.AddParameter("@StartDate", SqlDbType.SmallDateTime, msStartDate)
      d.AddParameter("@EndDate", SqlDbType.SmallDateTime, msEndDate)
      d.AddParameter("@AccountingDate", SqlDbType.SmallDateTime, msAccountingDate)
      d.AddParameter("@Type", SqlDbType.SmallInt, miType)
      d.AddParameter("@LaborRateSheetKey", SqlDbType.Int, u.DBValue(mlLaborRateSheetKey))
      d.AddParameter("@ExpRateSheetKey", SqlDbType.Int, u.DBValue(mlExpRateSheetKey))
      d.AddParameter("@Adjusted", SqlDbType.TinyInt, u.DBValue(miAdjusted, 0))
      d.AddIdentity("@oIdentity")

      d.ExecNonQuery("sptCBBatchInsert")

      ' Identity and return value are read only when the data layer reported no error of its own.
      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          u.ErrorAdd("The batch could not be inserted")
          mbAddMode = True
        Else
          mlCBBatchKey = d.GetIdentity("@oIdentity")
          mbAddMode = False
          ctlFormButtons.Added()
          GetData()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Deletes the batch and returns to the listing page on success. A negative return value keeps
  ''' the user on the page with an error.
  ''' </summary>
  Private Sub Delete()
    d.RemoveParameters(False)
    d.AddParameter("@CBBatchKey", SqlDbType.Int, 16, mlCBBatchKey, 0, 0)

    d.ExecNonQuery("sptCBBatchDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        u.ErrorAdd("This batch could not be deleted.")
        mbAddMode = False
      Else
        Response.Redirect(msListingPage)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the export file path for the current batch and records in miExportFileExists whether
  ''' that file is already present. For batch 42 the path is FileRoot\&lt;company
  ''' key&gt;\Chargebacks\42\Chargebacks_42.DAT.
  ''' </summary>
  Private Sub CheckExportFileExists()
    If mlCBBatchKey = 0 Then
      miExportFileExists = 0
      msExportFilePath = ""
    End If

    msExportFilePath = u.GetAppSetting("FileRoot")

    ' A trailing backslash is added only when FileRoot lacks one, so the path never gets a doubled
    ' separator.
    If Not msExportFilePath.EndsWith("\") Then msExportFilePath &= "\"
    msExportFilePath &= s.Session("LoggedCompanyKey") & "\Chargebacks\"

		msExportFilePath &= CStr(mlCBBatchKey) & "\" & "Chargebacks_" & CStr(mlCBBatchKey) & ".DAT"
    If u.FileExists(msExportFilePath) Then
      miExportFileExists = 1
    Else
      miExportFileExists = 0
    End If
  End Sub

  ' The company's Chargebacks folder under FileRoot, as CheckExportFileExists builds it.
  Private Function ExportRootDirectory() As String
    Dim sPath As String = u.GetAppSetting("FileRoot")
    If Not sPath.EndsWith("\") Then sPath &= "\"
    Return sPath & s.Session("LoggedCompanyKey") & "\Chargebacks\"
  End Function

  Private Sub CreateExportRootDirectory()
    IO.Directory.CreateDirectory(ExportRootDirectory())
  End Sub

  ' The batch's own folder, which GenerateExportFile writes Chargebacks_<batch>.DAT into.
  Private Sub CreateExportDirectory()
    IO.Directory.CreateDirectory(ExportRootDirectory() & CStr(mlCBBatchKey))
  End Sub

  ''' <summary>
  ''' Writes a fixed-width file: one HEADER line, one BODY line per row, and one TRAILER line. The
  ''' totals are checked first, so a return of -1, -2 or -3 leaves no file written; 1 means the file
  ''' was written. The view must have at least one row, because FormatExportLine reads the row even
  ''' for the header and trailer.
  ''' </summary>
  Private Function ExportFile(ByVal dv As DataView, ByVal sPath As String, ByVal dteAccountingDate As Date) As Integer
    Dim sSQL As String = ""
    Dim drv As DataRowView

    Dim sCreatedDate1 As String = Pad(CStr(Now.Month), 2, -1, "0") & _
                            Pad(CStr(Now.Day), 2, -1, "0") & _
                            Now.Year.ToString.Substring(2, 2)
    Dim sCreatedDate2 As String = Pad(CStr(Now.Day), 2, -1, "0") & "-" & _
                            MON(Now.Month) & "-" & _
                            Now.Year.ToString.Substring(2, 2)
    Dim sCreatedTime As String = Pad(CStr(Now.Hour), 2, -1, "0") & _
                            Pad(CStr(Now.Minute), 2, -1, "0") & _
                            Pad(CStr(Now.Second), 2, -1, "0")
    Dim sAccountingDate1 As String = Pad(CStr(dteAccountingDate.Day), 2, -1, "0") & "-" & _
                            MON(dteAccountingDate.Month) & "-" & _
                            dteAccountingDate.Year.ToString.Substring(2, 2)
    Dim sTransDate As String = Pad(CStr(Now.Day), 2, -1, "0") & "-" & _
                            MON(Now.Month) & "-" & _
                            Now.Year.ToString.Substring(2, 2)
    Dim sPeriodStartDate As String
    Dim sPeriodEndDate As String

    ' The period runs from the accounting date to one day short of a month later. An accounting
    ' date on the 1st gives the last day of that month; one on the 15th gives the 14th of the next
    ' month.
    Dim dteLoggedClosingDate As DateTime = dteAccountingDate
    Dim dteLastDateOfMonth As DateTime = dteLoggedClosingDate.AddMonths(1)
    dteLastDateOfMonth = dteLastDateOfMonth.AddDays(-1)

    sPeriodStartDate = Pad(CStr(dteLoggedClosingDate.Day), 2, -1, "0") & "-" & _
                       MON(dteLoggedClosingDate.Month) & "-" & _
                       dteLoggedClosingDate.Year.ToString.Substring(2, 2)


    sPeriodEndDate = Pad(CStr(dteLastDateOfMonth.Day), 2, -1, "0") & "-" & _
                       MON(dteLastDateOfMonth.Month) & "-" & _
                       dteLastDateOfMonth.Year.ToString.Substring(2, 2)

    Dim lTotalDebit As Double = 0
    Dim dTotalCredit As Double = 0
    Dim dTotalRecords As Double = 0
    Dim sTotDebit As String
    Dim sTotCredit As String
    Dim sTotRecords As String
    Dim lRecSize As Long
    ' Debit and credit totals are summed before any output, because the header and trailer carry
    ' them.
    For Each drv In dv
      lTotalDebit += u.OverrideNull(drv("Debit"), 0, 2)
      dTotalCredit += u.OverrideNull(drv("Credit"), 0, 2)
      dTotalRecords += 1
    Next

    sTotRecords = dTotalRecords.ToString()

    sTotDebit = FormatMoney(lTotalDebit, 13, True)
    sTotCredit = FormatMoney(dTotalCredit, 13, True)
    ' -1 is returned when the record count needs more than 10 digits; otherwise it is left-padded
    ' with zeros to 10.
    If sTotRecords.Length > 10 Then
      Return -1
    Else
      sTotRecords = Pad(sTotRecords, 10, -1, "0")
    End If

    ' FormatMoney returns an empty string when a total does not fit 13 characters, which is
    ' reported as -2 for debit or -3 for credit.
    If sTotDebit.Length = 0 Then
      Return -2
    End If

    If sTotCredit.Length = 0 Then
      Return -3
    End If

    Dim sw As StreamWriter
    sw = New StreamWriter(sPath)
    ' drv still refers to the last row of the totals loop at this point. The HEADER line does not
    ' use the row's values, but FormatExportLine reads them.
    sSQL = FormatExportLine("HEADER", drv, sTotDebit, sTotCredit, sTotRecords, sCreatedDate1, sCreatedTime, sCreatedDate2, sAccountingDate1, sTransDate, sPeriodStartDate, sPeriodEndDate)
    sw.WriteLine(sSQL)

    For Each drv In dv
      sSQL = FormatExportLine("BODY", drv, sTotDebit, sTotCredit, sTotRecords, sCreatedDate1, sCreatedTime, sCreatedDate2, sAccountingDate1, sTransDate, sPeriodStartDate, sPeriodEndDate)
      lRecSize = sSQL.Length
      sw.WriteLine(sSQL)
    Next

    ' After the body loop, drv again holds the last row.
    sSQL = FormatExportLine("TRAILER", drv, sTotDebit, sTotCredit, sTotRecords, sCreatedDate1, sCreatedTime, sCreatedDate2, sAccountingDate1, sTransDate, sPeriodStartDate, sPeriodEndDate)
    sw.WriteLine(sSQL)
    sw.Close()

    Return 1
  End Function

  ''' <summary>
  ''' Builds one line of the fixed-width format, with fields joined by the empty kSep. The type is
  ''' matched case-insensitively, and an unknown type returns an empty string. Widths come from Pad
  ''' and FormatMoney, so long text is cut and short text padded.
  ''' </summary>
  Private Function FormatExportLine(ByVal sType As String, ByVal row As DataRowView, ByVal sTotDebit As String, ByVal sTotCredit As String, ByVal sTotRecords As String, ByVal sDateCreated As String, ByVal sTimeCreated As String, ByVal sDateCreated2 As String, ByVal sAccountingDate As String, ByVal sTransactionDate As String, ByVal sPeriodStartDate As String, ByVal sPeriodEndDate As String) As String
    Dim sLine As String = ""
    Dim sAcct As String = u.OverrideNull(row("AccountNumber"), "")
    Dim dDebit As Double = u.OverrideNull(row("Debit"), 0, 2)
    Dim dCredit As Double = u.OverrideNull(row("Credit"), 0, 2)
    Dim sAmt As String


    Select Case UCase(sType)
      Case "HEADER"
        sLine &= msChargeCodeSourceName & kSep                                         ' 1 CTL-SOURCENAME
        sLine &= "_" & kSep                                                            ' 2 CTL-BGNAME
        sLine &= sDateCreated & kSep                                                   ' 3 CTL-DATE
        sLine &= "_" & kSep                                                            ' 4 CTL-CREATEDBY
        sLine &= sTimeCreated & kSep                                                   ' 5 CTL-TIME
        sLine &= Pad("", 200, 1, " ") & kSep                                           ' 6 CTL-DOCNUMBER
      Case "BODY"
        sLine &= "NEW" & kSep                                                          ' 1 LINE-TYPE
        sLine &= " 1" & kSep                                                           ' 2 LINE-ID
        sLine &= msChargeCodeSourceName & kSep                                         ' 3 SOURCE-ID
        sLine &= "086" & kSep                                                          ' 4 LEDGER_ID
        sLine &= sAccountingDate & kSep                                                ' 5 ACCTG_DATE
        sLine &= "USD" & kSep                                                          ' 6 CURRENCY_CODE
        sLine &= sDateCreated2 & kSep                                                  ' 7 ENTRY_DATE
        sLine &= " " & kSep                                                            ' 8 CURRENCY_RATE_TYP?
        sLine &= "1" & kSep                                                            ' 9 SEQ_NBR
        sLine &= "A" & kSep                                                            ' 10 ACTIVITY_CD
        sLine &= Pad("", 6, 1, " ") & kSep                                             ' 11 ACCTG_CMPNY_ID
        sLine &= Pad("", 4, 1, " ") & kSep                                             ' 12 ACCTG_UNIT_ID
        sLine &= "1" & kSep                                                            ' 13 ACCT_SEGMENT
        sLine &= "2" & kSep                                                            ' 14 ACCT_ALLOCATION_CD
        sLine &= "00" & kSep                                                           ' 15 APPLICATION
        sLine &= Pad("", 5, 1, " ") & kSep                                             ' 16 PROJ_ID
        ' The account is left-padded with zeros to 7 characters, e.g. "1234" becomes "0001234". A
        ' longer account keeps only its first 7 characters.
        sLine &= Pad(sAcct, 7, -1, "0") & kSep                                         ' 17 ACCT_ID
        sLine &= Pad("", 9, 1, " ") & kSep                                             ' 18 SUB_ACCT_ID
        ' Depends only on the account's first four characters; see ExpenseType.
        sLine &= ExpenseType(sAcct) & kSep                                             ' 19 EXPENDITURE_TYPE
        sLine &= Pad("", 32, 1, " ") & kSep                                            ' 20 DOCUMENT_ID
        ' Amounts are 12 characters with three implied decimals and no point, e.g. 12.5 becomes
        ' 000000012500.
        sAmt = FormatMoney(dDebit, 12)                                                 ' 21 ENTRY_DR_AMT
        sLine &= sAmt & kSep
        sLine &= Pad("", 8, 1, " ") & kSep                                             ' 22 ENTRY_DR_AMT_LGCY
        sAmt = FormatMoney(dCredit, 12)                                                ' 23 ENTRY_CR_AMT
        sLine &= sAmt & kSep
        sLine &= sTransactionDate & kSep                                               ' 24 TRAN_DATE
        sLine &= Pad("", 5, 1, " ") & kSep                                             ' 25 SHIFT_CD
        sLine &= "55" & kSep                                                           ' 26 BILLING_SOURCE_CD
        sLine &= "0_NONE    " & kSep                                                   ' 27 BILLING_NBR
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 28 BILLING_CONTROL
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 29 WORK_ORDER_NBR
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 30 WORK_ORDER_ORG_CD
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 31 ORIG_TRAN_CD
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 32 ORIG_APPL_CD
        sLine &= Pad("TID RECHARGE", 19, 1, " ") & kSep                                ' 34 DESCRIPTION
      Case "TRAILER"
        sLine &= "TRL" & kSep                                                          ' 1 TRAILER-ID
        sLine &= "*" & kSep                                                            ' 2 LED
        sLine &= Pad(msChargeCodeSourceName, 25, 1, " ") & kSep                        ' 3 INTERFACEFILE
        sLine &= "*" & kSep                                                            ' 4 DATEFIL
        sLine &= sDateCreated2 & kSep                                                  ' 5 DATE
        sLine &= " " & kSep                                                            ' 6 BLANK
        sLine &= sTimeCreated & "  " & kSep                                            ' 7 TIME
        sLine &= "*" & kSep                                                            ' 8 PERIOD
        sLine &= sPeriodStartDate & kSep                                               ' 9 STARTDATE
        sLine &= "*" & kSep                                                            ' 10 ENDDATE
        sLine &= sPeriodEndDate & kSep                                                 ' 11 GLEFFDATE
        sLine &= "*" & kSep                                                            ' 12 RECCNT
        sLine &= sTotRecords & kSep                                                    ' 13 TOTALRECCNT
        sLine &= "*" & kSep                                                            ' 14 BLANK
        sLine &= Pad("", 7, 1, " ") & kSep
        sLine &= sTotDebit & kSep                                                      ' 15 TOTALDEBIT
        sLine &= "*" & kSep                                                            ' 16 BLANK
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 17 TOTALCRED
        sLine &= sTotCredit & kSep                                                     ' 18 PERCDESC
        sLine &= "*" & kSep                                                            ' 19 BLANK
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 20 PRJP-DESC
        sLine &= Pad("", 13, 1, "0") & kSep                                            ' 21 PRJP
        sLine &= "*" & kSep                                                            ' 22 BLANK
        sLine &= Pad("", 7, 1, " ") & kSep                                             ' 23 BILLP-DESC
        sLine &= Pad("", 13, 1, "0") & kSep                                            ' 24 BILLP
        sLine &= "*" & kSep                                                            ' 25 BLANK
        sLine &= Pad("", 59, 1, " ") & kSep                                            ' 26 BLANK2
    End Select

    Return sLine
  End Function

  ''' <summary>
  ''' Cuts sText to iSize characters by keeping the leftmost ones, or pads it to iSize with the
  ''' first character of sPad. iDir 1 pads on the right; any other value pads on the left.
  ''' Convert.ToChar requires sPad to be exactly one character, so an empty or longer sPad throws.
  ''' </summary>
  Private Function Pad(ByVal sText As String, ByVal iSize As Integer, ByVal iDir As Integer, ByVal sPad As String) As String
    Pad = sText

    If iSize < Pad.Length Then
      Pad = Pad.Substring(0, iSize)
    Else
      Dim cPad As Char = Convert.ToChar(sPad)
      If iDir = 1 Then
        Pad = Pad.PadRight(iSize, cPad)
      Else
        Pad = Pad.PadLeft(iSize, cPad)
      End If
    End If
  End Function

  ''' <summary>
  ''' Returns "731" when the account number begins with "4141", and "742" for every other account,
  ''' including any shorter than four characters.
  ''' </summary>
  Private Function ExpenseType(ByVal sAccountNumber As String) As String
    If sAccountNumber.Length < 4 Then
      Return "742"
    Else
      If sAccountNumber.Substring(0, 4) = "4141" Then
        Return "731"
      Else
        Return "742"
      End If
    End If
  End Function

  ''' <summary>
  ''' Turns an amount into digits with three implied decimals and no point, left-padded with zeros
  ''' to iSize. 12.34 gives "12.340", then "12340", padded to size. Negative amounts are formatted
  ''' from their absolute value, and then the first pad character is replaced by "-". For example,
  ''' -12.5 at size 12 gives "-00000012500".
  ''' </summary>
  Private Function FormatMoney(ByVal dMoney As Double, ByVal iSize As Integer, Optional ByVal bCheckSize As Boolean = False) As String
    Dim sMoney As String
    Dim iDot As Integer
    Dim iLength As Integer

    If dMoney < 0 Then
      sMoney = dMoney * -1
    Else
      sMoney = CStr(dMoney)
    End If

    iDot = sMoney.IndexOf(".")
    iLength = sMoney.Length - 1

    ' Zeros are appended until there are three digits after the point: none for a whole number,
    ' e.g. 12 becomes 12000. Values with more than three decimals get nothing appended and keep
    ' all their digits.
    If iDot < 0 Then
      sMoney &= "000"
    Else
      If iDot = iLength - 2 Then
        sMoney &= "0"
      End If
      If iDot = iLength - 1 Then
        sMoney &= "00"
      End If
      If iDot = iLength Then
        sMoney &= "000"
      End If
    End If

    sMoney = Replace(sMoney, ".", "")

    ' With bCheckSize, an amount whose digits exceed iSize returns an empty string instead of
    ' being cut. A negative amount must leave one character free for its sign.
    If bCheckSize Then
      If dMoney < 0 Then
        If sMoney.Length > iSize - 1 Then
          Return ""
        End If
      Else
        If sMoney.Length > iSize Then
          Return ""
        End If
      End If
    End If

    sMoney = Pad(sMoney, iSize, -1, "0")

    If dMoney < 0 Then
      sMoney = "-" & sMoney.Substring(1)
    End If

    Return sMoney
  End Function

  ''' <summary>
  ''' Three-letter upper-case month abbreviation for 1 to 12; any other value returns Nothing. All
  ''' callers pass a DateTime.Month, so the value is always in range.
  ''' </summary>
  Private Function MON(ByVal iMonth As Integer) As String
    Select Case iMonth
      Case 1
        Return "JAN"
      Case 2
        Return "FEB"
      Case 3
        Return "MAR"
      Case 4
        Return "APR"
      Case 5
        Return "MAY"
      Case 6
        Return "JUN"
      Case 7
        Return "JUL"
      Case 8
        Return "AUG"
      Case 9
        Return "SEP"
      Case 10
        Return "OCT"
      Case 11
        Return "NOV"
      Case 12
        Return "DEC"
    End Select
  End Function

  ''' <summary>
  ''' Writes the pipe-delimited export: one header line, then one body line per row of the view, in
  ''' view order. The StreamWriter overwrites any existing file at sPath. The given date appears on
  ''' every line as DD-MON-YYYY with a four-digit year, e.g. day 5 of month 3 gives 05-MAR-yyyy.
  ''' </summary>
  Private Sub ExportFile2008(ByVal dv As DataView, ByVal sPath As String, ByVal dteAccountingDate As Date)
    Dim sSQL As String
    Dim sw As StreamWriter
    Dim drv As DataRowView
    Dim sExpenditureItemDate As String = Pad(CStr(dteAccountingDate.Day), 2, -1, "0") & "-" & MON(dteAccountingDate.Month) & "-" & dteAccountingDate.Year.ToString()

    sw = New StreamWriter(sPath)

    Dim lTotalRecords As Long
    Dim dTotalQuantity As Double
    lTotalRecords = dv.Count
    dTotalQuantity = CType(lTotalRecords, Double)

    sSQL = FormatHeaderLine()
    sw.WriteLine(sSQL)

    For Each drv In dv
      sSQL = FormatBodyLine(drv, sExpenditureItemDate)
      sw.WriteLine(sSQL)
    Next

    sw.Close()

  End Sub

  ''' <summary>
  ''' The header holds the source name, a pipe, then the creation date as MMDDYY and the time as
  ''' HHMMSS joined by an underscore. Both come from the server clock at the moment of writing.
  ''' </summary>
  Private Function FormatHeaderLine() As String
    Dim sLine As String = ""

    Dim sCreatedDate As String = Pad(CStr(Now.Month), 2, -1, "0") & _
                            Pad(CStr(Now.Day), 2, -1, "0") & _
                            Now.Year.ToString.Substring(2, 2)
    Dim sCreatedTime As String = Pad(CStr(Now.Hour), 2, -1, "0") & _
                            Pad(CStr(Now.Minute), 2, -1, "0") & _
                            Pad(CStr(Now.Second), 2, -1, "0")

    sLine = msChargeCodeSourceName & kSep2008
    sLine &= sCreatedDate & "_" & sCreatedTime

    Return sLine
  End Function

  ''' <summary>
  ''' The fields, in order, are project, task, expenditure type, item date, a fixed description,
  ''' employee, non-labor resource, a quantity of 1, the amount and the original transaction
  ''' reference. Ten more separators follow, leaving ten empty trailing fields. Null columns become
  ''' empty fields.
  ''' </summary>
  Private Function FormatBodyLine(ByVal row As DataRowView, ByVal sExpenditureItemDate As String) As String
    Dim sLine As String = ""
    Dim sAmt As String
    Dim dDebit As Double = u.OverrideNull(row("Debit"), 0, 2)
    sLine = u.OverrideNull(row("ProjectNumber"), "") & kSep2008

    sLine &= u.OverrideNull(row("TaskNumber"), "") & kSep2008
    sLine &= u.OverrideNull(row("ExpenditureType"), "") & kSep2008
    sLine &= sExpenditureItemDate & kSep2008
    sLine &= "TID RECHARGE" & kSep2008
    sLine &= u.OverrideNull(row("EmployeeNumber"), "") & kSep2008
    sLine &= u.OverrideNull(row("NonLaborResource"), "") & kSep2008
    sLine &= "1" & kSep2008
    ' Only the Debit column is written; it uses two decimals with no thousands separator, so
    ' 1234.5 becomes 1234.50.
    sAmt = Format(dDebit, "##################0.00")
    sLine &= sAmt & kSep2008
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
    sLine = sLine & ""
    Return sLine
  End Function

  ''' <summary>
  ''' Builds a TRL line with the record count and a quantity formatted to two decimals, separated by
  ''' pipes.
  ''' </summary>
  Private Function FormatTrailerLine(ByVal lTotalRecords As Long, ByVal dTotalQuantity As Double) As String
    Dim sLine As String = ""
    Dim sTotRecords As String = lTotalRecords
    Dim sTotQuantity As String = Format(dTotalQuantity, "##################0.00")

    sLine = "TRL" & kSep2008
    sLine &= sTotRecords & kSep2008
    sLine &= sTotQuantity

    Return sLine
  End Function

  ''' <summary>
  ''' Static option list for the batch type, with the option matching miType marked selected.
  ''' </summary>
  Protected Function BatchTypeDD() As String
    Dim sDD As String

    sDD = "<option value='1'>Billing</option>" & _
          "<option value='2'>Adjustment</option>"

    Return u.DDSetSelected(sDD, miType.ToString)
  End Function

  Protected Function LaborRateSheetDD() As String
    Dim dv As DataView

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    dv = d.ExecuteDataView("sptTimeRateSheetGetList")

    ' The rate-sheet list is built from the company's time rate sheets, with the current key
    ' preselected; 0 leaves the prompt option selected.
    Return u.DDSetSelected(u.DDBuildDropDown(dv, "RateSheetName", "TimeRateSheetKey", "Select a Labor Rate Sheet"), mlLaborRateSheetKey.ToString)
  End Function

  Protected Function ExpRateSheetDD() As String
    Dim dv As DataView

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@Active", 1, 0, 0)
    ' Passes the current expense rate sheet key along with the Active flag to
    ' sptItemRateSheetGetList.
    d.AddParameter("@ItemRateSheetKey", mlExpRateSheetKey, 0, 0)
    dv = d.ExecuteDataView("sptItemRateSheetGetList")

    Return u.DDSetSelected(u.DDBuildDropDown(dv, "RateSheetName", "ItemRateSheetKey", "Select an Expense Rate Sheet"), mlExpRateSheetKey.ToString)
  End Function

  ''' <summary>
  ''' Grid display: rows with a GL account show account number and name; other rows show the second
  ''' project and task numbers instead.
  ''' </summary>
  Protected Function FormatAccount(ByVal row As DataRowView) As String
    If u.OverrideNull(row("GLAccountKey"), 0) > 0 Then
      Return u.OverrideNull(row("AccountNumber"), "") & " - " & u.OverrideNull(row("AccountName"), "")
    Else
      Return u.OverrideNull(row("PRIVEBEXProjectNumber"), "") & " - " & u.OverrideNull(row("PRIVEBEXTaskNumber"), "")
    End If
  End Function

  ''' <summary>
  ''' Rows without a chargeback code show an empty cell; rows with one show Yes or No from the
  ''' Validated column.
  ''' </summary>
  Protected Function FormatValidated(ByVal row As DataRowView) As String
    If u.OverrideNull(row("CBCodeKey"), 0) > 0 Then
      If u.OverrideNull(row("Validated"), 0) = 0 Then
        Return "No"
      Else
        Return "Yes"
      End If
    Else
      Return ""
    End If

  End Function

	''' <summary>
	''' Outcome of validating one chargeback code for one project type, collected by
	''' ValidateProjectTasks and written to #tCBCode by SetProjectTaskValidated.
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
