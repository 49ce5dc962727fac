' Converts spreadsheet-style import rows into estimate data and serves estimate and template lists
' to the client. prepImport and validateData each run in two scopes: the document scope checks
' header fields and copies ProjectKey and EstType onto every detail row, and the detail scope then
' reads those copied values to check each line. convertImportLines keeps one connection open while
' it fills a session temp table line by line, then asks sptEstimateConvertImportLines for the
' converted result sets and turns them into arrays of ASObject through tableToArray.
' getTemplateList, deleteTemplates and getData each start with initRequest and finish with
' setResponse.
Option Explicit On
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Project
Partial Public Class Estimate
	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation

	Private f As New GALTEVIO.Framework.Functions

	''' <summary>
	''' estimate is indexed by field name in convertImportLines, and lines is iterated there with
	''' one stored procedure call per element.
	''' </summary>
	Private estimate As Object
	Private estimateUser, estimateService, estimateTask, estimateTaskExpense, estimateNotify, estimateProject As Array
	Private estimateTaskLaborLevel, estimateTaskLaborTitle, estimateTitle As Array
	Private taskService, taskUser, segmentService, service, titles, segmentTitle, tasks, lines As Array

	Private estType As Integer
	Private estimateKey As Long
	Private projectKey As Long
	Private campaignKey As Long
	Private leadKey As Long
	Private useTitle As Integer

	''' <summary>
	''' Estimate type codes compared with EstType in validation and conversion; 5 to 8 have no
	''' required labor fields in validateData.
	''' </summary>
	Const BY_TASK_ONLY As Integer = 1
	Const BY_TASK_SERVICE As Integer = 2
	Const BY_TASK_PERSON As Integer = 3
	Const BY_SERVICE_ONLY As Integer = 4
	Const BY_SEGMENT_SERVICE As Integer = 5
	Const BY_PROJECT_ONLY As Integer = 6
	Const BY_TITLE_ONLY As Integer = 7
	Const BY_SEGMENT_TITLE As Integer = 8

	''' <summary>
	''' Passed as the last argument to OverrideBlank for decimal and rate parameters, while money
	''' totals pass 2 instead.
	''' </summary>
	Const ROUND_HOURS As Integer = 4
	Const ROUND_RATE As Integer = 5
	Const ROUND_QUANTITY As Integer = 5
	Const ROUND_MARKUP As Integer = 5

	''' <summary>
	''' Returns True only when the current row has no errors, so any addRowError call in either
	''' branch makes the import step fail for that row.
	''' </summary>
	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
		Dim EstProjectKey As Long = 0
		Dim EstimateNumber As Long = 0
		Dim EstimateType As Integer = 0
		Dim LineType As String = ""
        Dim ValItemGLCompanyKey As Long
        Dim restrictToGLCompany As Boolean = False

		With validation
            restrictToGLCompany = .s.RestrictToGLCompany
            ' The document branch handles header fields; the Else branch runs for each detail
            ' line.
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Document Then
                .validDate("EstimateDate")
                .validDate("InternalDate")
                .validBoolean("ChangeOrder", False)
                .validBoolean("Approved", False)

                If .columnExists("EstimateNumber") Then
                    ' A positive result means the number matched an existing estimate, which is
                    ' reported as a duplicate; without the column the check is skipped entirely.
                    EstimateNumber = f.ValidEstimate(.companyKey, .getFieldValue("EstimateNumber"))
                    If EstimateNumber > 0 Then .addRowError("This Estimate Number has already been used")
                End If

                EstimateType = f.ValidEstimateType(.companyKey, .getFieldValue("EstType"))
                .setEntityKey("EstType", EstimateType, False)
                EstProjectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey)
                .setEntityKey("ProjectKey", EstProjectKey, False)

                .setEntityKey("PrimaryContactKey", f.validUser(.companyKey, .getFieldValue("PrimaryContactKey")), False)
                .setEntityKey("InternalApprover", f.validUser(.companyKey, .getFieldValue("InternalApprover")), False)
                .validDate("InternalApproval")

                .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")), False)
                .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")), False)
                .setEntityKey("EstimateTemplateKey", f.ValidEstimateTemplate(.companyKey, .getFieldValue("EstimateTemplateKey")), False)
                .setEntityKey("LayoutKey", f.ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"), False)

                .validNumber("Revision", 0, False)
                ' Blank Revision and Contingency are stored as 0 so later steps always get a
                ' number.
                If .getFieldValue("Revision").Length = 0 Then .setFieldValue("Revision", 0)

                .validNumber("Contingency", 0, False)
                If .getFieldValue("Contingency").Length = 0 Then .setFieldValue("Contingency", 0)

                .setListEntityKey("LaborTaxable", f.ValidLaborTaxable(.getFieldValue("LaborTaxable")))

                ' Copies the resolved project and type onto each line, which is where the detail
                ' branch later finds ProjectKey and EstType.
                .setValueOnEveryDetailRow("ProjectKey", EstProjectKey)
                .setValueOnEveryDetailRow("EstType", EstimateType)

            Else

                ' ValItemGLCompanyKey stays 0 when the line has no project, and that sends item
                ' lookup to the unrestricted ValidItem call below.
                EstProjectKey = OverrideBlank(.row("ProjectKey"), 0, "")
                If EstProjectKey > 0 Then
                    Dim ProjectRow As DataRow = f.GetProjectRow(EstProjectKey)
                    ValItemGLCompanyKey = OverrideBlank(ProjectRow.Item("GLCompanyKey"), 0, "")
                End If
                LineType = UCase(.getFieldValue("LineType"))
                EstimateType = .getFieldValue("EstType", 0)

                ' Task lookup is scoped by the project copied onto the line rather than by
                ' company.
                .setEntityKey("TaskKey", f.ValidTask(EstProjectKey, .getFieldValue("TaskKey")), False)
                .setEntityKey("ServiceKey", f.validService(.companyKey, .getFieldValue("ServiceKey")), False)
                .setEntityKey("UserKey", f.validUser(.companyKey, .getFieldValue("UserKey")), False)
                'Check Values
                .validNumber("Hours", 0, False)
                ' Hours, LaborNet and LaborGross are set to 0 only when the column is absent,
                ' while the rate, markup and expense fields below are set to 0 when the value is
                ' blank.
                If Not .columnExists("Hours") Then .setFieldValue("Hours", 0)
                .validNumber("LaborNet", 0, False)
                If Not .columnExists("LaborNet") Then .setFieldValue("LaborNet", 0)
                .validNumber("LaborGross", 0, False)
                If Not .columnExists("LaborGross") Then .setFieldValue("LaborGross", 0)
                .validNumber("LaborRateNet", 0, False)
                If .getFieldValue("LaborRateNet").Length = 0 Then .setFieldValue("LaborRateNet", 0)
                .validNumber("LaborRateGross", 0, False)
                If .getFieldValue("LaborRateGross").Length = 0 Then .setFieldValue("LaborRateGross", 0)
                .validNumber("Markup", 0, False)
                If .getFieldValue("Markup").Length = 0 Then .setFieldValue("Markup", 0)
                .validNumber("ExpenseNet", 0, False)
                If .getFieldValue("ExpenseNet").Length = 0 Then .setFieldValue("ExpenseNet", 0)
                .validNumber("ExpenseGross", 0, False)
                If .getFieldValue("ExpenseGross").Length = 0 Then .setFieldValue("ExpenseGross", 0)
                .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")), False)
                ' Both conditions must hold: with RestrictToGLCompany on but a project whose
                ' GLCompanyKey is 0, the item is checked with ValidItem across the company.
                If restrictToGLCompany And ValItemGLCompanyKey > 0 Then
                    .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), Framework.ItemType.Undefined, -1, ValItemGLCompanyKey), False)
                Else
                    .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey")), False)
                End If
                .setEntityKey("VendorKey", f.ValidVendor(.companyKey, .getFieldValue("VendorKey")), False)
                .validNumber("Quantity", 0, False)
                .validNumber("UnitCost", 0, False)
                .validNumber("UnitRate", 0, False)
                .validNumber("DisplayOrder", 0, False)
                .validBoolean("Billable", True)
                .validBoolean("Taxable", False)
                .validBoolean("Taxable2", False)

                'Check Line Types
                If EstimateType <> BY_TASK_ONLY Then
                    If Not (LineType = "LABOR" Or LineType = "EXPENSE") Then
                        .addRowError("The value for Line Type can only be Labor or Expense if the Estimate Type is not By Task Only")
                    End If
                End If
                If EstimateType = BY_TASK_ONLY Then
                    If LineType <> "EXPENSE" Then .setFieldValue("LineType", "LABOR")
                End If
            End If

            Return Not .rowErrorsExist
        End With
	End Function

	''' <summary>
	''' Checks required fields after prepImport has resolved keys; returns False when any row error
	''' exists, including errors left by prepImport.
	''' </summary>
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
		Dim Message As String = ""
		Dim EstimateType As Long = 0
		Dim LineType As String = ""

		With validation

	If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Document Then
		.required("EstimateNumber")
		.required("ProjectKey")
		.required("EstimateName")
		.required("InternalApprover")
		.required("EstType")
	Else
		' EstType here is the value prepImport copied onto every detail row.
		LineType = UCase(.getFieldValue("LineType"))
		EstimateType = .getFieldValue("EstType", 0)
		' Labor lines need different keys per type: type 1 needs TaskKey, type 2 needs TaskKey and
		' ServiceKey, type 3 needs TaskKey and UserKey, type 4 needs ServiceKey, and other types
		' need none.
		If LineType = "LABOR" Then
			Select Case EstimateType
				Case BY_TASK_ONLY
					.required("TaskKey")
				Case BY_TASK_SERVICE
					.required("TaskKey")
					.required("ServiceKey")
				Case BY_TASK_PERSON
					.required("TaskKey")
					.required("UserKey")
				Case BY_SERVICE_ONLY
					.required("ServiceKey")
			End Select
		End If
		' Expense lines always need Description; ClassKey and ItemKey are required only when the
		' company settings ask for them, and ItemKey only when UseItems is also on.
		If LineType = "EXPENSE" Then
			If .s.RequireClasses Then .required("ClassKey")
			If .s.UseItems Then
				If .s.RequireItems Then .required("ItemKey")
			End If
			.required("Description")
		End If
	End If

		End With

		Return Not validation.rowErrorsExist
	End Function

	''' <summary>
	''' Rebuilds the estimate's task, service, user and expense arrays from the imported lines. The
	''' order matters: create the temp table, insert every line, then run the conversion once on the
	''' same open connection.
	''' </summary>
	Protected Sub convertImportLines()
		Dim sql As String = ""
		Dim conversion As DataSet
		Dim item As Object
		Dim lineTypeTable As DataTable
		Dim idTupleTable As DataTable
		Dim titleTupleTable As DataTable
		Dim laborLevelTupleTable As DataTable
		Dim taskExpenseTable As DataTable

		' OverrideBlank is given BY_TASK_SERVICE as the override value for EstType.
		estType = OverrideBlank(estimate("EstType"), BY_TASK_SERVICE, "")
		projectKey = OverrideBlank(estimate("ProjectKey"), 0, "")

' Columns mirror the parameters passed per line below, so adding an import field means changing
' both.
sql = "create table #import( "
sql += "LineType varchar(50) null "
sql += ",Comments text null "
sql += ",TaskKey int null "
sql += ",ServiceKey int null "
sql += ",UserKey int null "
sql += ",Hours decimal(24, 4) null "
sql += ",LaborNet money null "
sql += ",LaborGross money null "
sql += ",LaborRateNet money null "
sql += ",LaborRateGross money null "
sql += ",Markup decimal(24,4) null "
sql += ",ExpenseNet money	null	"
sql += ",ExpenseGross money	 null "
sql += ",ItemKey int null"
sql += ",ClassKey int null"
sql += ",VendorKey int null"
sql += ",Quantity decimal(24,4) null "
sql += ",UnitCost decimal(24,4) null "
sql += ",UnitRate decimal(24,4) null "
sql += ",UnitDescription varchar(30) null "
sql += ",Billable int null "
sql += ",Taxable int null "
sql += ",Taxable2 int null "
sql += ",DisplayOrder int null "
sql += ",Description text null "
sql += ")"

	' A #temp table belongs to its SQL Server session, so the connection must stay open from the
	' create through the final conversion call; it is set back to True on both exits.
	db.AutoCloseConnection = False

		db.RemoveParameters()
		Try
			db.ExecNonQuery( CommandType.Text, sql)
		Catch e As Exception
			appendError("Error converting table for import lines")
		End Try

		For Each item In lines

			db.RemoveParameters()
			db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
			db.AddParameter("@EstType", SqlDbType.Int, estType)
			' PerformConversion 0 makes the procedure take one line per call; the final call below
			' passes 1 with only project and type.
			db.AddParameter("@PerformConversion", SqlDbType.Int, 0)
			' Text parameters get their length from the value itself, so an empty comment is sent
			' with length 0.
			db.AddParameter("@Comments", SqlDbType.Text, Len(OverrideBlank(item("Comments"), "")), DBValue(OverrideBlank(item("Comments"), "")))
			db.AddParameter("@LineType", SqlDbType.VarChar, 50, OverrideBlank(item("LineType"), ""))
			db.AddParameter("@TaskKey", SqlDbType.Int, OverrideBlank(item("TaskKey"), 0, ""))
			db.AddParameter("@ServiceKey", SqlDbType.Int, OverrideBlank(item("ServiceKey"), 0, ""))
			db.AddParameter("@UserKey", SqlDbType.Int, OverrideBlank(item("UserKey"), 0, ""))
			db.AddParameterDec("@Hours", OverrideBlank(item("Hours"), 0, "", ROUND_HOURS))
			db.AddParameter("@LaborNet", SqlDbType.Money, OverrideBlank(item("LaborNet"), 0, "",2))
			db.AddParameter("@LaborGross", SqlDbType.Money, OverrideBlank(item("LaborGross"), 0, "", 2))
			db.AddParameter("@LaborRateNet", SqlDbType.Money, OverrideBlank(item("LaborRateNet"), 0, "", ROUND_RATE))
			db.AddParameter("@LaborRateGross", SqlDbType.Money, OverrideBlank(item("LaborRateGross"), 0, "", ROUND_RATE))
			db.AddParameterDec("@Markup", OverrideBlank(item("Markup"), 0, "", ROUND_MARKUP))
			db.AddParameter("@ExpenseNet", SqlDbType.Money, OverrideBlank(item("ExpenseNet"), 0, "", 2))
			db.AddParameter("@ExpenseGross", OverrideBlank(item("ExpenseGross"), 0, "", 2))
			db.AddParameter("@ItemKey", SqlDbType.Int, OverrideBlank(item("ItemKey"), 0, ""))
			db.AddParameter("@ClassKey", SqlDbType.Int, OverrideBlank(item("ClassKey"), 0, ""))
			db.AddParameter("@VendorKey", SqlDbType.Int, OverrideBlank(item("VendorKey"), 0, ""))
			db.AddParameterDec("@Quantity", OverrideBlank(item("Quantity"), 0, "", ROUND_QUANTITY))
			db.AddParameter("@UnitCost", SqlDbType.Money, OverrideBlank(item("UnitCost"), 0, "", ROUND_RATE))
			db.AddParameter("@UnitRate", SqlDbType.Money, OverrideBlank(item("UnitRate"), 0,"", ROUND_RATE))
			' Left caps the value at the column width of 30, so a 45-character unit description
			' keeps its first 30 characters.
			db.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, Left(OverrideBlank(item("UnitDescription"), ""), 30))
			db.AddParameter("@Billable", SqlDbType.Int, OverrideBlank(item("Billable"), 0, ""))
			db.AddParameter("@Taxable", SqlDbType.Int, OverrideBlank(item("Taxable"), 0, ""))
			db.AddParameter("@Taxable2", SqlDbType.Int, OverrideBlank(item("Taxable2"), 0, ""))
			db.AddParameter("@DisplayOrder", SqlDbType.Int, OverrideBlank(item("DisplayOrder"), 0, ""))
			db.AddParameter("@Description", SqlDbType.Text, Len((OverrideBlank(item("Description"), ""))), DBValue(OverrideBlank(item("Description"), "")))

			Try
				db.ExecNonQuery("sptEstimateConvertImportLines")
			Catch e As Exception
				appendError("Error inserting import lines")
			End Try

		Next

		db.RemoveParameters()
		db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
		db.AddParameter("@EstType", SqlDbType.Int, estType)
		db.AddParameter("@PerformConversion", SqlDbType.Int, 1)

		Try
			' A failure here ends the method before any array is replaced, so the earlier arrays
			' remain as they were.
			conversion = db.ExecuteDataset("sptEstimateConvertImportLines")
		Catch e As Exception
			appendError("Error converting import lines")
			db.AutoCloseConnection = True
			Exit Sub
		End Try

		db.AutoCloseConnection = True

		' Tables are read by position, so the result-set order returned by the procedure must stay
		' fixed.
		lineTypeTable = conversion.Tables(0) '	the 4 possible line types
		idTupleTable = conversion.Tables(1) 	 'All possible combinations of task, service, person per cartesian product rules
		titleTupleTable = conversion.Tables(2) ' All possible combinations of task and title per cartesian product rules
		laborLevelTupleTable = conversion.Tables(3) ' A summary of the Id Tuple table which uniquely identifies each labor level for each task
		taskExpenseTable = conversion.Tables(4) ' A sum of the task-level expenses
													' No table contains duplicates at the task level

		estimateTask = tableToArray(lineTypeTable)
		estimateService = tableToArray(titleTupleTable)
		estimateUser = tableToArray(laborLevelTupleTable)
		estimateTaskExpense = tableToArray(taskExpenseTable)


		' Only one of these three arrays is filled, chosen by estType; for types 1 and 5 to 8 none
		' of them is assigned here.
		If estType = BY_TASK_SERVICE Then taskService = tableToArray(idTupleTable)
		If estType = BY_TASK_PERSON Then taskUser = tableToArray(idTupleTable)
		If estType = BY_SERVICE_ONLY Then service = tableToArray(idTupleTable)

	End Sub

	''' <summary>
	''' Copies each row into an ASObject keyed by column name, so a table with two rows and columns
	''' TaskKey and Hours becomes an array of two objects with those two keys; a table with no rows
	''' gives an empty array.
	''' </summary>
	Private Function tableToArray(ByVal tbl As DataTable) As Array
		Dim row As DataRow
		Dim arr As New ArrayList
		Dim item As ASObject
		Dim i As Int16, j As Int16

		If tbl.Rows.Count > 0 Then
			For i = 0 To tbl.Rows.Count - 1
				row = tbl.Rows(i)
				item = New ASObject

				For j = 0 To tbl.Columns.Count - 1
					item(tbl.Columns(j).ColumnName) = row(tbl.Columns(j).ColumnName)
				Next
				arr.Add(item)
			Next
		End If
		Return arr.ToArray
	End Function

	''' <summary>
	''' Returns the company's estimate templates under the key estimateTemplateList; when
	''' initRequest fails, the prepared response is returned unchanged.
	''' </summary>
	Public Function getTemplateList(ByVal request As ASObject) As ASObject
		Dim templateList As DataTable

		If Not initRequest(request, True) Then Return response

		db.RemoveParameters()
		db.AddParameter("@CompanyKey", companyKey)
		templateList = db.ExecuteDataTable("sptEstimateGetTemplateList")
		data.Add("estimateTemplateList", templateList)

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes selected estimates, but only those whose EstimateKey appears in the company's
	''' template list, so keys for ordinary estimates are passed over without an error.
	''' </summary>
	Public Function deleteTemplates(ByVal request As ASObject) As ASObject
		Dim selected As Object
		Dim item As Object
		Dim estimateKey As Long
		Dim templateList As DataTable
		Dim templateRow As DataRow
		Dim templateKeys As New System.Collections.Generic.HashSet(Of Long)

		If Not initRequest(request, True) Then Return response

		db.RemoveParameters()
		db.AddParameter("@CompanyKey", companyKey)
		' The template list is loaded once into a set before the loop, so each selected key is
		' checked with a single lookup instead of a database call.
		templateList = db.ExecuteDataTable("sptEstimateGetTemplateList")
		For Each templateRow In templateList.Rows
			' Rows with a null EstimateKey are skipped, since CLng would fail on DBNull.
			If Not IsDBNull(templateRow("EstimateKey")) Then templateKeys.Add(CLng(templateRow("EstimateKey")))
		Next

		selected = parms("selected")
		For Each item In selected
			estimateKey = item("EstimateKey")
			If Not templateKeys.Contains(estimateKey) Then Continue For
			db.RemoveParameters()
			db.AddParameter("@EstimateKey", estimateKey)
			db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateDelete")
		Next

		Return setResponse()

	End Function

	''' <summary>
	''' Loads every estimate detail set in one call and publishes each result table under a client
	''' key; keys not passed in the request are sent to the procedure as 0.
	''' </summary>
	Public Overrides Function getData(ByVal request As ASObject) As ASObject
		Dim ds As DataSet

		If Not initRequest(request, True) Then Return response

		estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
		projectKey = OverrideBlank(parms("ProjectKey"), 0, "")
		campaignKey = OverrideBlank(parms("CampaignKey"), 0, "")
		leadKey = OverrideBlank(parms("LeadKey"), 0, "")

		db.RemoveParameters()
		db.AddParameter("@CompanyKey", companyKey)
		db.AddParameter("@EstimateKey", estimateKey)
		db.AddParameter("@ProjectKey", projectKey)
		db.AddParameter("@CampaignKey", campaignKey)
		db.AddParameter("@LeadKey", leadKey)

		' Nineteen result sets, indexes 0 to 18, are read by position, so the procedure's output
		' order defines which client key gets which table.
		ds = db.ExecuteDataset("sptEstimateGetAllDetails")
		data.Add("estimate", ds.Tables(0))
		data.Add("estimateTaskLaborSummary", ds.Tables(1))
		data.Add("estimateTaskLaborSummary2", ds.Tables(2))
		data.Add("estimateService", ds.Tables(3))
		data.Add("estimateUser", ds.Tables(4))
		data.Add("estimateTask", ds.Tables(5))
		data.Add("estimateTaskLabor", ds.Tables(6))
		data.Add("estimateTaskExpense", ds.Tables(7))
		data.Add("estimateNotify", ds.Tables(8))
		data.Add("task", ds.Tables(9))
		' The same task table is published twice, under task and task2.
		data.Add("task2", ds.Tables(9))
		data.Add("address", ds.Tables(10))
		data.Add("campaignSegment", ds.Tables(11))
		data.Add("estimateTemplate", ds.Tables(12))
		data.Add("estimateProject", ds.Tables(13))
		data.Add("estimateTaskLaborLevel", ds.Tables(14))
		data.Add("order", ds.Tables(15))
		data.Add("estimateTaskLaborTitle", ds.Tables(16))
		data.Add("estimateTitle", ds.Tables(17))
	data.Add("segmentTitleCartesianProduct", ds.Tables(18))

	Return setResponse()

End Function

End Class
End Namespace
