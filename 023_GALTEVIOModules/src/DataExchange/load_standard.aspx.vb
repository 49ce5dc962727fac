' Imports a chosen set of standard setup data from an XML settings file into the current company
' and reports what was loaded. On a postback, ReadForm takes the section flags and an optional
' uploaded file, then Page_Load reads that file into the shared DataSet gDS and runs each selected
' loader in a fixed order. Each loader appends a success or error line to msbStatus, which becomes
' msResult. Some loaders depend on earlier ones: preference accounts follow GL accounts, and field
' definitions and field sets come before request definitions and PO types. The "Download Data"
' command calls RefreshData instead, and the Refresh value decides which buttons the page shows.
#Region " Imports "

#End Region

Namespace DataExchange
Partial Public Class load_standard
	Inherits GALTEVIO.Framework.Page

#Region " Declarations "
	Protected mlUserKey As Long
	Protected msError As String
	''' <summary>
	''' Each section flag below runs its loader in Page_Load only when it equals exactly 1; any
	''' other value skips that section.
	''' </summary>
	Protected mlSecurity As Long
	Protected mlSecurityUpdateAll As Long
	Protected mlGLAccounts As Long
	Protected mlServices As Long
	Protected mlGraphs As Long
	Protected mlBillingItems As Long
	Protected mlExpenseReceiptItems As Long
	Protected mlPStatusCodes As Long
	Protected mlBStatusCodes As Long
	Protected mlProjectTypes As Long
	Protected mlPreferences As Long
	Protected mlReportGroups As Long
	Protected mlLeadStatus As Long
	Protected mlLeadStage As Long
	Protected mlLeadOutcome As Long
	Protected mlTerms As Long
	Protected mlPurchaseItems As Long
	Protected mlServiceRates As Long
	Protected mlProjects As Long
	Protected mlPrefAccounts As Long
	Protected mlTimeOptions As Long
	Protected mlCompanyTypes As Long
	Protected mlCalendarTypes As Long
	Protected mlCalendarResources As Long
	Protected mlCalendarDefault As Long
	Protected mlSkills As Long
	Protected mlSalesTaxRates As Long
	Protected mlCheckMethods As Long
	Protected mlWriteOffReasons As Long
	Protected mlInvoiceTemplates As Long
	Protected mlEstimateTemplates As Long
	Protected mlMediaItems As Long
	Protected mlMediaMarkets As Long
	Protected mlSpecSheets As Long
	Protected mlCheckFormats As Long
	Protected mlMediaRevisionReasons As Long
	Protected mlWidgetCompany As Long
	Protected mlStringCompany As Long
	Protected mlPOTypes As Long
	''' <summary>
	''' Starts as a file name relative to the page. ReadForm swaps it for a path under
	''' ../report_files when Refresh is 1 or a file is uploaded, and Page_Load resolves it with
	''' Request.MapPath.
	''' </summary>
	Public msSettingsFile As String = "LoadStandard.xml"  ' Name of settings file in XML format
	Protected msCompanyType As String
	Protected msResult As String
	Protected mhTasks As New Hashtable
	''' <summary>
	''' Page_Load empties this and mhTasks just before LoadProjects, so the predecessor and
	''' rescheduling steps that follow work only from this file's projects and tasks.
	''' </summary>
	Protected mhProjects As New Hashtable
	Protected mhFieldDefs As New Hashtable
	''' <summary>
	''' Maps a FieldSetKey from the file to the key used in this database. LoadProjectRequests reads
	''' it, so Page_Load runs LoadFieldDef and LoadFieldSet for "RequestDef" first.
	''' </summary>
	Protected mhFieldSets As New Hashtable
	Public mbLayoutError As Boolean = False
	''' <summary>
	''' Set to 0 when the session's LoggedProductVersion is "CM" and to 1 otherwise.
	''' </summary>
	Protected miNoGLAccount As Integer
	Protected mlLayouts As Long
	Protected mlProjectRequests As Long
	''' <summary>
	''' "1" shows only the Download Data button, and it makes ReadForm use the file under
	''' report_files without needing an upload.
	''' </summary>
	Protected msRefresh As String = "0"
	Protected msServer As String = "APP9"
	Protected msDB As String = "APP9"
	Protected msUserID As String = "sa"
	Protected msPWD As String = ""
	Protected msRefreshDataConnectionString = ""
	''' <summary>
	''' Page_Load overwrites this with the session company, and again with the posted
	''' RefreshCompanyKey when Download Data is pressed.
	''' </summary>
	Protected mlRefreshCompanyKey As Long = 2
#End Region

	Public Sub New()
		MyBase.New()
	End Sub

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

	''' <summary>
	''' Runs the chosen command on postback, then builds the tabs and buttons on every request. A
	''' failure inside one loader is caught there and recorded, so later sections still run.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("", "")
		' A full load runs many inserts in one request, so the script time limit is raised to 1200
		' seconds.
		Server.ScriptTimeout = 1200

		' A fresh builder for each request, so status lines never carry over from an earlier post.
		msbStatus = New System.Text.StringBuilder
		mlCompanyKey = s.CompanyKey
		mlRefreshCompanyKey = s.CompanyKey

		If s.Session("LoggedProductVersion") = "CM" Then
			miNoGLAccount = 0
		Else
			miNoGLAccount = 1
		End If

		If IsPostBack Then
			ReadForm()
			GetButton("Save", "CommandButton")
			Select Case msCommandButton
				Case "Save"
					gDS = New System.Data.DataSet
					Try
						Dim readerSettings As New System.Xml.XmlReaderSettings()
						' DTDs are ignored and no resolver is set, so reading the uploaded file
						' cannot pull in external entities or resources.
						readerSettings.DtdProcessing = System.Xml.DtdProcessing.Ignore
						readerSettings.XmlResolver = Nothing
						Using settingsReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(Request.MapPath(msSettingsFile), readerSettings)
							' ReadXml infers one DataTable for each repeated element name, and the
							' loaders look these up by name. If a section's table is missing, its
							' loader fails inside its own Try and records an error line.
							gDS.ReadXml(settingsReader)
						End Using

						If mlSecurity = 1 Then
							LoadSecurity()
						End If

						' Runs after LoadSecurity, so a 'Project Manager' group loaded in the same
						' post is found. If the company has no such group, the subquery yields
						' NULL and every user's SecurityGroupKey is set to NULL.
						If mlSecurityUpdateAll = 1 Then
							Try
								d.RemoveParameters(False)
								Dim SQL As String
								SQL = " UPDATE tUser"
								SQL = SQL & " SET SecurityGroupKey = "
								SQL = SQL & "(SELECT SecurityGroupKey "
								SQL = SQL & " FROM tSecurityGroup "
								SQL = SQL & " WHERE CompanyKey = " & mlCompanyKey
								SQL = SQL & " AND GroupName = 'Project Manager') "
								SQL = SQL & "WHERE CompanyKey = " & mlCompanyKey
								Me.d.ExecNonQuery(CommandType.Text, SQL, True)
							Catch ex As Exception
								With msbStatus
									.Append("<br> All Users Security Update Error: ")
									.Append(ex.Message)
								End With
							End Try
						End If

						If mlGLAccounts = 1 Then
							LoadGLAccounts()
						End If

						'Must occur after GL Accounts have been loaded
						If mlPrefAccounts = 1 Then
							InsertPrefAccounts()
						End If

						If mlBillingItems = 1 Then
							LoadBillingItems()
						End If
						If mlTimeOptions = 1 Then
							LoadTimeOptions()
						End If

						If mlServices = 1 Then
							LoadServices()
						End If

						If mlGraphs = 1 Then
							LoadGraphs()
						End If

						If mlServiceRates = 1 Then
							LoadServiceRateSheet()
						End If
						If mlExpenseReceiptItems = 1 Then
							LoadExpenseReceiptItems()
						End If
						If mlPurchaseItems = 1 Then
							LoadPurchaseItems()
						End If

						If mlProjectTypes = 1 Then
							LoadProjectTypes()
						End If

						If mlBStatusCodes = 1 Then
							LoadBillingStatusCodes()
						End If

						If mlPStatusCodes = 1 Then
							LoadProjectStatus()
						End If

						If mlTerms = 1 Then
							LoadTerms()
						End If

						If mlLeadOutcome = 1 Then
							LoadLeadOutCome()
						End If
						If mlLeadStatus = 1 Then
							LoadLeadStatus()
						End If
						If mlLeadStage = 1 Then
							LoadLeadStage()
						End If

						If mlReportGroups = 1 Then
							LoadReportGroups()
						End If

						If mlPreferences = 1 Then
							InsertPreferences()
						End If

						If mlCompanyTypes = 1 Then
							LoadCompanyTypes()
						End If
						If mlCalendarTypes = 1 Then
							LoadCalendarTypes()
						End If
						If mlCalendarDefault = 1 Then
							LoadCalendarDefault()
						End If
						If mlCalendarResources = 1 Then
							LoadCalendarResources()
						End If
						If mlSkills = 1 Then
							LoadSkills()
						End If

						If mlSalesTaxRates = 1 Then
							LoadSalesTaxRates()  'Sales tax rates
						End If

						If mlCheckMethods = 1 Then
							LoadCheckMethods() 'Check methods, deposit methods
						End If

						If mlWriteOffReasons = 1 Then
							LoadWriteOffReasons() 'Invoice and receipt write-off reasons
						End If
						'Load Email templates
						If mlInvoiceTemplates = 1 Then
							LoadInvoiceTemplates()
						End If
						If mlEstimateTemplates = 1 Then
							LoadEstimateTemplates()
						End If
						If mlMediaItems = 1 Then
							LoadMediaItems()
						End If
						If mlMediaMarkets = 1 Then
							LoadMediaMarkets()
						End If
						If mlProjects = 1 Then
							' Both maps are emptied here so that the loaders that follow do not
							' see entries left by a previous load.
							mhProjects.Clear()
							mhTasks.Clear()
							LoadProjects() 'Loads only projects and tasks
							LoadTaskPredecessors() 'Loads task predecessors
							RescheduleProjects()  'This schedules the tasks found in the Projects into actual calendar dates
						End If

						' Field definitions are loaded before field sets, and both come before any
						' loader that uses them. PO types use the same order for their header and
						' detail definitions.
						If mlSpecSheets = 1 Then
							LoadFieldDef("Spec") 'Imports spec definitions into field definitions
							LoadFieldSet("Spec")  'Spec specs
						End If

						'Purchase Order Types
						If mlPOTypes = 1 Then
							LoadFieldDef("PO_Header")
							LoadFieldSet("PO_Header")
							LoadFieldDef("PO_Detail")
							LoadFieldSet("PO_Detail")
							LoadPOTypes()
						End If

						If mlStringCompany = 1 Then
							LoadStringCompany()
						End If

						If mlCheckFormats = 1 Then
							LoadCheckFormats()
						End If

						If mlMediaRevisionReasons = 1 Then
							LoadMediaRevisionReasons()
						End If

						If mlWidgetCompany = 1 Then
							LoadWidgetCompany()
						End If

						If mlLayouts = 1 Then
							LoadLayouts()
							LoadLayoutReports()
						End If

						If mlProjectRequests = 1 Then
							LoadFieldDef("RequestDef") 'Imports Request definitions into field definitions
							LoadFieldSet("RequestDef") 'import field set for Request
							LoadProjectRequests()
						End If

						' Collects the line each loader appended, success or error.
						msResult = msbStatus.ToString
					Catch ex As Exception
						' Reached only for failures outside the loaders' own handlers, such as an
						' unreadable settings file. The message is appended after any status
						' already gathered.
						msResult = msbStatus.ToString & "<br>" & ex.Message
					Finally
						' The DataSet is released whether or not the load succeeded.
						gDS.Dispose()
					End Try
				Case "Download Data"
					mlRefreshCompanyKey = u.OverrideBlank(Request.Form("RefreshCompanyKey"), 1L, "")
					Try
						' Uses the posted company key and the current settings file name. On
						' failure only the exception message is shown, and any status gathered is
						' dropped.
						RefreshData(mlRefreshCompanyKey, msSettingsFile)
						msResult = msbStatus.ToString
					Catch ex As Exception
						msResult = ex.Message
					End Try
			End Select
		Else
			' On the first GET the mode comes from the query string. The hidden Refresh field
			' added at the end of this method carries it into later posts, where ReadForm reads it
			' back.
			msRefresh = u.OverrideBlank(Request.QueryString("Refresh"), "0")        'A bypass to refresh the transaction data
		End If

		With ctlFormTabs
			.Theme = CType(mlTheme, Short)
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
			.AddCrumb("Data Exchange", "default.aspx")
			.AddCrumb("Load Standard Data", "")
		End With

		With ctlFormButtons
			If msRefresh <> "1" Then
				' The Save button submits through the client function submitWithUpload, so the
				' chosen file is posted with the form.
				.AddButton(" Save ", "submitWithUpload(this)")
				.AddButton("Cancel")
			Else
				.AddButton("Download Data")
			End If
		End With

		AddSecondButton()
		AddField("Refresh", msRefresh)

	End Sub

	''' <summary>
	''' Reads the connection fields, decides which settings file to use, saves any uploaded file
	''' under report_files, and reads every section flag.
	''' </summary>
	Private Sub ReadForm()
		Dim uploads As New WebSupergoo.ABCUpload6.Upload
		Dim file As WebSupergoo.ABCUpload6.UploadedFile
		Dim msAppClassFolder As String = Server.MapPath("../report_files")

		' A trailing backslash is needed so that appending the file name later forms a valid path.
		If Not msAppClassFolder.EndsWith("\") Then msAppClassFolder = msAppClassFolder & "\"

		msRefresh = u.OverrideBlank(Request.Form("Refresh"), "0")
		msServer = u.OverrideBlank(Request.Form("Server"), "")
		msDB = u.OverrideBlank(Request.Form("DB"), "")
		msUserID = u.OverrideBlank(Request.Form("UserID"), "")
		msPWD = u.OverrideBlank(Request.Form("PWD"), "")

		' The same base name is used both for the refresh file and for a saved upload.
		Dim msBaseFileName As String = getBaseFileName()

		If msRefresh = "1" Then
			msSettingsFile = "../report_files/" & msBaseFileName & ".xml"
		End If

		' Only the first uploaded file is used. With no upload, file stays Nothing and
		' msSettingsFile keeps its earlier value.
		If uploads.Files.Count > 0 Then
			file = uploads.Files(0)
		End If

		If Not file Is Nothing Then

			'An input file
			If (file.FileName.Length > 0) Then
				'Details to store it on the web server
				msSettingsFile = msBaseFileName & ".xml"
				If u.FolderExists(msAppClassFolder, True) = True Then
					' Holds the full physical path of the file to save, under the folder mapped
					' from ../report_files.
					msAppClassFolder = msAppClassFolder & msSettingsFile
					' MacBinary uploads are saved through SaveSFM, and all other uploads with
					' SaveAs.
					If file.MacBinary Then
						file.SaveSFM(msAppClassFolder)
					Else
						file.SaveAs(msAppClassFolder)
					End If
				End If
				' This relative path is set whether or not the save ran. Page_Load later maps it
				' back to a physical path.
				msSettingsFile = "../report_files/" & msSettingsFile    'Change to relative path for loading
			End If
		End If

		' Disposed only after the file has been saved, since the save reads the upload.
		uploads.Dispose() 'clean it up

		' Each flag comes from a form field of the same name, except mlTerms, which reads
		' "PaymentTerms".
		mlSecurity = CType(u.OverrideBlank(Request.Form("Security"), 0L, ""), Long)
		mlGLAccounts = CType(u.OverrideBlank(Request.Form("GLAccounts"), 0L, ""), Long)
		mlServices = CType(u.OverrideBlank(Request.Form("Services"), 0L, ""), Long)
		mlGraphs = CType(u.OverrideBlank(Request.Form("Graphs"), 0L, ""), Long)
		mlExpenseReceiptItems = CType(u.OverrideBlank(Request.Form("ExpenseReceiptItems"), 0L, ""), Long)
		mlPStatusCodes = CType(u.OverrideBlank(Request.Form("PStatusCodes"), 0L, ""), Long)
		mlBStatusCodes = CType(u.OverrideBlank(Request.Form("BStatusCodes"), 0L, ""), Long)
		mlProjectTypes = CType(u.OverrideBlank(Request.Form("ProjectTypes"), 0L, ""), Long)
		mlPreferences = CType(u.OverrideBlank(Request.Form("Preferences"), 0L, ""), Long)
		mlReportGroups = CType(u.OverrideBlank(Request.Form("ReportGroups"), 0L, ""), Long)
		mlLeadStatus = CType(u.OverrideBlank(Request.Form("LeadStatus"), 0L, ""), Long)
		mlLeadStage = CType(u.OverrideBlank(Request.Form("LeadStage"), 0L, ""), Long)
		mlLeadOutcome = CType(u.OverrideBlank(Request.Form("LeadOutcome"), 0L, ""), Long)

		mlTerms = CType(u.OverrideBlank(Request.Form("PaymentTerms"), 0L, ""), Long)
		mlBillingItems = CType(u.OverrideBlank(Request.Form("BillingItems"), 0L, ""), Long)
		mlPurchaseItems = CType(u.OverrideBlank(Request.Form("PurchaseItems"), 0L, ""), Long)
		mlServiceRates = CType(u.OverrideBlank(Request.Form("ServiceRates"), 0L, ""), Long)
		mlProjects = CType(u.OverrideBlank(Request.Form("Projects"), 0L, ""), Long)
		mlPrefAccounts = CType(u.OverrideBlank(Request.Form("PrefAccounts"), 0L, ""), Long)
		mlTimeOptions = CType(u.OverrideBlank(Request.Form("TimeOptions"), 0L, ""), Long)
		mlCompanyTypes = CType(u.OverrideBlank(Request.Form("CompanyTypes"), 0L, ""), Long)
		mlCalendarTypes = CType(u.OverrideBlank(Request.Form("CalendarTypes"), 0L, ""), Long)
		mlCalendarResources = CType(u.OverrideBlank(Request.Form("CalendarResources"), 0L, ""), Long)
		mlCalendarDefault = CType(u.OverrideBlank(Request.Form("CalendarDefault"), 0L, ""), Long)
		mlSkills = CType(u.OverrideBlank(Request.Form("Skills"), 0L, ""), Long)
		mlSalesTaxRates = CType(u.OverrideBlank(Request.Form("SalesTaxRates"), 0L, ""), Long)
		mlCheckMethods = CType(u.OverrideBlank(Request.Form("CheckMethods"), 0L, ""), Long)
		mlWriteOffReasons = CType(u.OverrideBlank(Request.Form("WriteOffReasons"), 0L, ""), Long)
		mlInvoiceTemplates = CType(u.OverrideBlank(Request.Form("InvoiceTemplates"), 0L, ""), Long)
		mlEstimateTemplates = CType(u.OverrideBlank(Request.Form("EstimateTemplates"), 0L, ""), Long)
		mlMediaItems = CType(u.OverrideBlank(Request.Form("MediaItems"), 0L, ""), Long)
		mlMediaMarkets = CType(u.OverrideBlank(Request.Form("MediaMarkets"), 0L, ""), Long)
		mlSpecSheets = CType(u.OverrideBlank(Request.Form("SpecSheets"), 0L, ""), Long)
		mlStringCompany = CType(u.OverrideBlank(Request.Form("StringCompany"), 0L, ""), Long)
		mlPOTypes = CType(u.OverrideBlank(Request.Form("POTypes"), 0L, ""), Long)
		mlCheckFormats = CType(u.OverrideBlank(Request.Form("CheckFormats"), 0L, ""), Long)
		mlMediaRevisionReasons = CType(u.OverrideBlank(Request.Form("MediaRevisionReasons"), 0L, ""), Long)
		mlWidgetCompany = CType(u.OverrideBlank(Request.Form("WidgetCompany"), 0L, ""), Long)
		mlLayouts = CType(u.OverrideBlank(Request.Form("Layouts"), 0L, ""), Long)
		mlProjectRequests = CType(u.OverrideBlank(Request.Form("ProjectRequests"), 0L, ""), Long)
		mlSecurityUpdateAll = CType(u.OverrideBlank(Request.Form("SecurityUpdateAll"), 0L, ""), Long)
	End Sub

	''' <summary>
	''' Inserts request definitions, then their spec rows, translating the keys from the file into
	''' newly inserted keys. For example, a file RequestDefKey of 3 that is inserted as 17 sends
	''' every spec row with RequestDefKey 3 to 17.
	''' </summary>
	Protected Sub LoadProjectRequests()

		Dim Rows As DataTable = gDS.Tables("RequestDef")
		Dim RowsRequestDefSpec As DataTable = gDS.Tables("RequestDefSpec")
		Dim dvRequestDefSSpec As DataView = RowsRequestDefSpec.DefaultView 	'Add a sort, ordered by screen flow sequence
		Dim hRequestDefKey As New Hashtable
		Dim lRequestDefKey As Long
		Dim lFieldSetKey As Long

		Try
			For Each r As DataRow In Rows.Rows
				' If the file's FieldSetKey is not in mhFieldSets, the lookup returns Nothing and
				' CLng turns it into 0.
				lFieldSetKey = CLng(mhFieldSets(CLng(r("FieldSetKey"))))

				' A RequestDefKey that appears twice makes Add throw. That stops the whole
				' section, but rows already inserted remain.
				hRequestDefKey.Add(CLng(r("RequestDefKey")), _
				 InsertRequestDef(CStr(r("RequestName")), lFieldSetKey, _
				 u.OverrideBlank(r("RequestPrefix")), u.OverrideBlank(r("ProjectDescription")), _
				 u.OverrideBlank(r("Description")), u.OverrideBlank(r("NextRequestNum"), 0L, ""), _
				 u.OverrideBlank(r("DisplayProjectFields"), 0L, ""), u.OverrideBlank(r("RequireProjectName"), 0L, ""), _
				 u.OverrideBlank(r("RequesterToProjectTeam"), 0L, ""), u.OverrideBlank(r("Active"), 1L, ""), u.OverrideBlank(r("MinDays"), 0L, ""), _
				 u.OverrideBlank(r("DisplayCampaign"), 0L, ""), u.OverrideBlank(r("SendConfirmation"), 0L, ""), _
				 u.OverrideBlank(r("ConfirmationMessage")), u.OverrideBlank(r("PrintSpecOnSeparatePages"), 0L, ""), _
				 u.OverrideBlank(r("TemplateProjectNumber")), u.OverrideBlank(r("DisplayClientProjNbr"), 0L, ""), u.OverrideBlank(r("RequireProjectDescription"), 0L, ""), _
				 u.OverrideBlank(r("UseDefaultNameAndEmail"), 0L, ""), u.OverrideBlank(r("RejectEmailSubject")), u.OverrideBlank(r("ApproveEmailSubject")), u.OverrideBlank(r("SendForApprovalEmailSubject"))))

			Next

			' Copying the sorted view into a new table makes the loop follow DisplayOrder.
			' Iterating the original table's rows would ignore the view's sort.
			dvRequestDefSSpec.Sort = "DisplayOrder"
			RowsRequestDefSpec = dvRequestDefSSpec.ToTable()

			For Each r As DataRow In RowsRequestDefSpec.Rows
				lFieldSetKey = CLng(mhFieldSets(CLng(r("FieldSetKey"))))
				' A spec whose RequestDefKey has no matching definition row resolves to 0.
				lRequestDefKey = CLng(hRequestDefKey(CLng(r("RequestDefKey"))))

				InsertRequestDefSpec(lRequestDefKey, lFieldSetKey, u.OverrideBlank(r("Subject")), u.OverrideBlank(r("Description")))
			Next
			msbStatus.Append("<br />Loaded Project Requests")
		Catch ex As Exception
			With msbStatus
				.Append("<br />Project Request Error: ")
				.Append(ex.Message)
			End With
		End Try
	End Sub

	''' <summary>
	''' Inserts each security group from the file, then copies that group's GroupRight rows under
	''' the new key. For example, a group with key 5 in the file that is inserted as 42 gets every
	''' right whose SecurityGroupKey is 5, each inserted under 42.
	''' </summary>
	Protected Sub LoadSecurity()
		Dim Rows As DataTable = gDS.Tables("SecurityGroup")
		Dim RowsRight As DataTable = gDS.Tables("GroupRight")
		Dim lSecurityGroupKey As Long
		Dim lNewSecurityGroupKey As Long
		Dim sSQLMatch As String
		Try
			For Each r As DataRow In Rows.Rows
				' The file's own key is used only to find this group's rights.
				lSecurityGroupKey = u.OverrideNull(GetField(r, "SecurityGroupKey", False), 0L)

				lNewSecurityGroupKey = InsertSecurityGroup(u.OverrideNull(GetField(r, "GroupName", True), "unknown"), _
					u.OverrideNull(r("StandardDesktop"), ""), u.OverrideNull(r("ChangeLayout"), 1L), _
					u.OverrideNull(r("ChangeDesktop"), 1L), u.OverrideNull(r("ChangeWindow"), 1L))


				' Rights are copied only when the insert returns a positive key. Otherwise that
				' group's rights are skipped and the loop moves to the next group.
				If lNewSecurityGroupKey > 0 Then
					' The filter is built from a Long, so it compares SecurityGroupKey as a
					' number.
					sSQLMatch = "SecurityGroupKey = " & CStr(lSecurityGroupKey)
					For Each s As DataRow In RowsRight.Select(sSQLMatch, " SecurityGroupKey desc")			'Sort desc (DataRow)
						InsertRights(lNewSecurityGroupKey, u.OverrideNull(s("RightID"), 0L))
					Next
				End If
			Next

			msbStatus.Append("<br>Loaded Security")
		Catch ex As Exception
			With msbStatus
				.Append("<br>Security Error: ")
				.Append(ex.Message)
			End With
		End Try
	End Sub


End Class
End Namespace
