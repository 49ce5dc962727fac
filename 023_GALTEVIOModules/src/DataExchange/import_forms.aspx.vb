' Imports tracking forms from an uploaded delimited text file for the form definition posted as
' FormDefKey. Page_Load first loads that definition through GetFormInfo, which sets the working
' level, the form type and the custom field set held in moCF. On Upload it saves the file, parses
' it into Data, and runs ValidateForms over every row before ImportForms writes anything. GetField
' and its variants read cells from Data by column name, so both passes see the same values. All
' rows are written in one transaction, and the page redirects to an empty copy of itself only when
' no error was recorded.
Imports System.Data.SqlClient

Namespace DataExchange
Public Class import_forms
	Inherits GALTEVIO.Framework.Page
	
	Protected mlFormKey As Long = 0
	Protected mlProjectKey As Long
	Protected miWorkingLevel As Short
	Protected mbInitial As Boolean
	Protected msSuccessMsg As String
	''' <summary>
	''' The option values are the codes read back into miDelimiter: 1 is comma, 2 is asterisk and 3
	''' is tab, matching the Select Case in Page_Load.
	''' </summary>
	Protected msDelimiterDD As String = "<OPTION value='1'>, (comma)</OPTION><OPTION value='2'>* (asterisk)</OPTION><OPTION value='3'>Tab</OPTION>"
	''' <summary>
	''' Value 1 means no qualifier and 2 means double quotes. Value 2 is listed first and is also
	''' the default when the posted field is blank.
	''' </summary>
	Protected msTextQualifierDD As String = "<OPTION value='2'>Double Quotes</OPTION><OPTION value='1'>None</OPTION>"
	Protected miDelimiter As Short
	Protected miTextQualifier As Short
	''' <summary>
	''' Holds the parsed rows of the uploaded file. GetField, GetYesNo and GetStrippedField all look
	''' up columns here, so it must be loaded before ValidateForms or ImportForms run.
	''' </summary>
	Protected Data As DataTable
	''' <summary>
	''' Holds the custom field set of the chosen form definition. GetFormInfo loads it,
	''' ValidateForms reuses it to check each row, and ImportForms reuses it to create one custom
	''' field record per row.
	''' </summary>
	Protected moCF As New GALTEVIO.Framework.Controls.CustomFields()
	Protected mlFormDefKey As Long = 0
	Protected mlFieldSetKey As Long
	Protected miFormType As Short
	''' <summary>
	''' An HTML list of the expected columns, built by GetFormInfo for display.
	''' </summary>
	Protected msImportFields As String
	Private ksDelimiter As String
	
	Private designerPlaceholderDeclaration As System.Object
	
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
	
	End Sub
	
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		InitPage("dataexchange")
		moCF.Session = s
		' A missing or blank FormDefKey becomes 0. That hides the Upload button and skips all
		' postback processing.
		mlFormDefKey = u.OverrideBlank(Request.Form("FormDefKey"), 0, "")
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Data Exchange", "default.aspx")
			.AddCrumb("Import Data - Tracking Forms")
		End With
		If mlFormDefKey > 0 Then
			With ctlFormButtons
				.AddButton(" Upload ")
			End With
			AddSecondButton()
		End If
		If IsPostBack And (mlFormDefKey > 0) Then
			GetButton("Save")
			' GetFormInfo must run before the upload is handled, because it sets miWorkingLevel,
			' miFormType and moCF, which validation and import depend on.
			If mlFormDefKey > 0 Then GetFormInfo()
			If msCommandButton = "Upload" Then
				Dim oUp As New WebSupergoo.ABCUpload6.Upload
				Try
				Dim oFile As WebSupergoo.ABCUpload6.UploadedFile
				Dim sPath As String
				Dim sFileName As String
				oFile = oUp.Files("UploadFile")
				' When CommonFilePath is set, files go to its imports subfolder; otherwise they go
				' to the dataexchange/imports folder mapped from the site.
				If Len(u.GetAppSetting("CommonFilePath")) > 0 Then
					sPath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "imports\"
				Else
					sPath = u.EndsWith(Server.MapPath("../dataexchange/imports"), "\")
				End If
				sFileName = sPath & u.UniqueName("import_" & s.UserKey)
				' Exit Sub inside the Try still runs the Finally block, so the upload object is
				' disposed on every early return.
				If oFile Is Nothing Then
					u.ErrorAdd("No File was selected")
					Exit Sub
				ElseIf oFile.ContentLength = 0 Then
					u.ErrorAdd("No File was selected")
					Exit Sub
				Else
					Try
						oFile.SaveAs(sFileName)
					Catch ex As Exception
						msSuccessMsg = ex.Message
						Exit Sub
					End Try
				End If
				' Process the file
				miDelimiter = u.OverrideBlank(Request.Form("Delimiter"), 1, "")
				miTextQualifier = u.OverrideBlank(Request.Form("TextQualifier"), 2, "")
				' A blank Delimiter field defaults to 1, and any code outside 1 to 3 also falls
				' back to a comma, so only 3 selects tab.
				Select Case miDelimiter
					Case 1
						ksDelimiter = ","
					Case 2
						ksDelimiter = "*"
					Case 3
						ksDelimiter = vbTab
					Case Else
						ksDelimiter = ","
				End Select
				' Qualifier code 1 passes an empty string. Any other code, including the default
				' 2, passes a single double-quote character.
				Data = u.ReadFile(sFileName, ksDelimiter, IIf(miTextQualifier = 1, "", """"))
				' Errors recorded while reading the file are shown through msSuccessMsg.
				If u.ErrorCount = 0 Then
					' A Nothing result with no recorded error must still stop the import, so the
					' current error HTML is added as an error.
					If Data Is Nothing Then
						u.ErrorAdd(u.ErrorGetHTML(False))
					Else
						ValidateForms()
						If u.ErrorCount = 0 Then
							ImportForms()
							' The redirect only happens when ImportForms finished with no errors.
							' It drops the posted values and shows an empty page.
							If u.ErrorCount = 0 Then Response.Redirect("import_forms.aspx")
						End If
					End If
				Else
					msSuccessMsg = u.ErrorGetHTML(False)
				End If
				Finally
					oUp.Dispose()
				End Try
			End If
		End If
	End Sub
	
	''' <summary>
	''' Returns True only when a form is chosen and, at working level 2, a project is also chosen.
	''' Each failing case appends its own message.
	''' </summary>
	Private Function ValidateStep() As Boolean
		If mlFormKey = 0 Then
			AppendError("You must first select a form")
			Return False
		Else
			If miWorkingLevel = 2 Then
				If mlProjectKey = 0 Then
					AppendError("You must first select a project to import this form")
					Return False
				Else
					Return True
				End If
			Else
				Return True
			End If
		End If
	End Function
	
	''' <summary>
	''' Lists the active form definitions for the company and user, with the current FormDefKey
	''' marked as selected.
	''' </summary>
	Protected Function FormsDD() As String
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@UserKey", s.UserKey)
		d.AddParameter("@FormDefKey", mlFormDefKey)
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptFormDefGetActiveList"), "FormName", "FormDefKey", "Select a Form"), mlFormDefKey)
	End Function
	
	Protected Function DelimiterDD() As String
		Return u.DDSetSelected(msDelimiterDD, miDelimiter)
	End Function
	
	Public Sub GetFormInfo()
		Dim oTR As DataRow
		Dim dv As DataView
		Dim dvRow As DataRowView
		d.RemoveParameters()
		d.AddParameter("@FormDefKey", mlFormDefKey)
		d.AddParameter("@UserKey", s.UserKey)
		oTR = d.ExecuteDataRow("sptFormDefGetDetails")
		' An unknown definition sends the user back to an empty import page.
		If oTR Is Nothing Then Response.Redirect("import_forms.aspx")
		' A null working level falls back to AccessRights.Employee.
		miWorkingLevel = u.OverrideNull(oTR("WorkingLevel"), GALTEVIO.Framework.AccessRights.Employee)
		mlFieldSetKey = u.OverrideNull(oTR("FieldSetKey"))
		miFormType = u.OverrideNull(oTR("FormType"))
		moCF.FieldSetKey = mlFieldSetKey
		moCF.GetData()
		dv = moCF.DV
		If miWorkingLevel = GALTEVIO.Framework.AccessRights.Administrator Then
			msImportFields &= "&nbsp;-&nbsp;Project Number ( Required )<br>"
		End If
		For Each dvRow In dv
			' Each custom field adds one line, for example "&nbsp;-&nbsp;Cost (Caption = Unit
			' Cost) <b>Required</b> <br>". At administrator working level a Project Number line
			' comes first.
			msImportFields &= "&nbsp;-&nbsp;" & dvRow("FieldName") & " (Caption = " & dvRow("Caption") & ")"
			If dvRow("Required") = 1 Then msImportFields &= " <b>Required</b> "
			msImportFields &= "<br>"
		Next
	End Sub
	
	''' <summary>
	''' Checks every row before anything is written. Each problem is recorded with its 1-based line
	''' number, and checking continues, so the user sees all errors at once.
	''' </summary>
	Public Sub ValidateForms()
		Dim dr As DataRow
		Dim dv As DataView = moCF.DV
		Dim drV As DataRowView
		Dim lLine As Long = 0
		For Each dr In Data.Rows
			lLine = lLine + 1
			If Len(GetField(dr, "SUBJECT")) = 0 Then u.ErrorAdd("A subject is required on Line " & lLine)
			' Wrapping the value in pipes matches whole words only. For example, " low " becomes
			' "|LOW|" and passes, while "LO" gives "|LO|" and fails. A blank priority gives "||",
			' which also fails.
			If InStr(1, "|HIGH|MEDIUM|LOW|", "|" & UCase(Trim(GetField(dr, "Priority"))) & "|") = 0 Then u.ErrorAdd("The priority is an incorrect value on Line " & lLine)
			If miWorkingLevel = 2 Then
				If Len(GetField(dr, "PROJECT NUMBER")) = 0 Then u.ErrorAdd("A Project Number is required on Line " & lLine)
			End If
			' Custom columns are looked up by the upper-cased field name. DataColumnCollection
			' lookups ignore case, so the header case in the file does not matter.
			For Each drV In dv
				moCF.UpdateField(drV("FieldName"), Trim(GetField(dr, CStr(drV("FieldName")).ToUpper)))
			Next
			' moCF checks the values just loaded for this row, and its error string is recorded
			' when the check fails.
			If Not moCF.Validate() Then u.ErrorAdd(moCF.ErrorString)
		Next
	End Sub
	
	''' <summary>
	''' Inserts one form per row inside a single transaction, each with a new custom field record
	''' linked back to it. Commit happens only when the error count is still zero after the loop.
	''' Any recorded error or caught exception calls the rollback instead.
	''' </summary>
	Public Sub ImportForms()
		Dim dv As DataView
		Dim drV As DataRowView
		Dim dr As DataRow
		Dim lCustomKey As Long
		Dim lCompanyKey As Long = s.CompanyKey
		Dim lAuthor As Long = s.UserKey
		Dim lLine As Long = 1
		Dim lKey As Long
		Dim sSQL As String
		dv = moCF.DV
		d.BeginTransaction()
		Try
			For Each dr In Data.Rows
				lLine = lLine + 1
				lCustomKey = moCF.CreateNew()
				For Each drV In dv
					moCF.UpdateField(drV("FieldName"), Trim(GetField(dr, CStr(drV("FieldName")).ToUpper)))
				Next
				' Validated and ForceUpdate are set because ValidateForms has already checked
				' these same values.
				moCF.Validated = True
				moCF.ForceUpdate = True
				moCF.UpdateDatabase()
				
				d.RemoveParameters()
				d.AddParameter("@FormDefKey", mlFormDefKey)
				d.AddParameter("@CompanyKey", lCompanyKey)
				If miWorkingLevel = 2 Then
					' An unmatched project number records an error, but the loop carries on. The
					' error count check after the loop then rolls the batch back.
					mlProjectKey = f.ValidProject(s.CompanyKey, GetField(dr, "Project Number"), s.UserKey, 0, 0, 0, 0)
					If mlProjectKey = 0 Then
						u.ErrorAdd("The Project Number on line " & lLine & " is invalid")
					End If
					d.AddParameter("@ProjectKey", mlProjectKey)
				Else
					d.AddParameter("@ProjectKey", DBNull.Value)
				End If
				d.AddParameter("@TaskKey", DBNull.Value)
				d.AddParameter("@Author", lAuthor)
				If miFormType = 1 Then
					' Only form type 1 takes an assignee from the SystemID column. A blank
					' SystemID gives key 0.
					d.AddParameter("@AssignedTo", u.DBValue(GetAssignedToKey(GetField(dr, "SystemID"))))
				Else
					d.AddParameter("@AssignedTo", DBNull.Value)
				End If
				d.AddParameter("@Subject", GetField(dr, "Subject"))
				d.AddParameter("@DueDate", GetField(dr, "Due Date"))
				d.AddParameter("@Priority", SetPriority(Trim(GetField(dr, "Priority"))))
				d.AddParameter("@ContactCompanyKey", DBNull.Value)
				d.AddIdentity("@oIdentity")
				d.ExecNonQuery("sptFormInsert")
				lKey = d.GetIdentity("@oIdentity")
				d.RemoveParameters()
				' Links the form just inserted to the custom field record created at the top of
				' this iteration.
				sSQL = "Update tForm Set CustomFieldKey = " & lCustomKey & " Where FormKey = " & lKey
				d.ExecNonQuery(CommandType.Text, sSQL, True)
			Next
			If u.ErrorCount > 0 Then d.RollbackTransaction()
		Catch ex As Exception
			u.ErrorAdd(ex.Message)
			d.RollbackTransaction()
		End Try
		If u.ErrorCount = 0 Then d.CommitTransaction()
	End Sub
	
	''' <summary>
	''' Uses its own DAL instance because the page's d is partway through collecting parameters for
	''' sptFormInsert when this is called, and clearing them there would lose those values. Returns
	''' the procedure's return value, or 0 for an empty SystemID without running a query.
	''' </summary>
	Public Function GetAssignedToKey(ByVal SystemID As String) As Long
		If SystemID.Length = 0 Then Return 0
		Dim d As New GALTEVIO.Framework.DAL
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@SystemID", SystemID)
		d.ExecNonQuery("sptFormImportGetUserKey")
		Return d.ReturnValue
	End Function
	
	''' <summary>
	''' Maps text to priority codes: "High" gives 1 and " low " gives 3. Blank or unrecognised
	''' values default to 2, the same as "Medium".
	''' </summary>
	Public Function SetPriority(ByVal Val As String) As Short
		If Len(Val) = 0 Then Return 2
		Select Case UCase(Trim(Val))
			Case "HIGH"
				Return 1
			Case "MEDIUM"
				Return 2
			Case "LOW"
				Return 3
			Case Else
				Return 2
		End Select
	End Function

	''' <summary>
	''' A trimmed "yes" in any case returns "1", and anything else returns "0". When the column is
	''' absent, BlankOverride is returned instead, which is 1 by default.
	''' </summary>
	Public Function GetYesNo(ByVal row As DataRow, ByVal Field As String, Optional ByVal BlankOverride As Integer = 1) As String
		If Data.Columns.Contains(Field) Then
			Dim sTemp As String
			sTemp = u.OverrideNull(row.Item(Field))
			If sTemp.Trim.ToUpper = "YES" Then Return 1 Else Return 0
		Else
			Return BlankOverride
		End If
	End Function
	
	''' <summary>
	''' Absent columns yield an empty string, so optional columns such as Due Date or SystemID may
	''' be left out of the file.
	''' </summary>
	Public Function GetField(ByVal row As DataRow, ByVal Field As String) As String
		If Data.Columns.Contains(Field) Then
			Return u.OverrideNull(row.Item(Field))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Works like GetField but removes every single quote from the value.
	''' </summary>
	Public Function GetStrippedField(ByVal row As DataRow, ByVal Field As String) As String
		If Data.Columns.Contains(Field) Then
			Return Replace(u.OverrideNull(row.Item(Field)), "'", "")
		Else
			Return ""
		End If
	End Function
End Class
End Namespace
