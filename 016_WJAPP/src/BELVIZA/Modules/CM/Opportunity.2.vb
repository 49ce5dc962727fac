' Converts an opportunity (lead) into a live project and supplies the data the conversion screen
' needs. getProjectLive gathers company setup, the project, client billing defaults, custom fields
' and the division and product lookups, and getClientProductList refreshes products when a
' division is chosen. makeProjectLive captures the current WebDAV folder sources first, then runs
' the conversion procedure, saves custom fields and, only if nothing failed, notifies users, logs
' events and moves folders through updateProjectWebDAV. updateProjectWebDAV relies on the shared
' db object, whose parameters each step clears before adding its own.
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Modules
Imports System.IO
Imports WJAPI.Utility
Imports System.Security.Cryptography
Imports GALTEVIO.Framework.Utility
Imports WJAPP.Framework.CommonObjects
Imports ChilkatDotNet45
Imports WJAPP.Modules.External


Namespace WJAPP.Modules.CM

Partial Public Class Opportunity
	Inherits RemoteObjectHandler
	Implements IValidation

    Public Function getProjectLive(ByVal request As ASObject) As ASObject

        ' initRequest fills parms, data and response, which every later step reads, so nothing
        ' else can run if it fails.
        If Not initRequest(request) Then Return response

        If Not hasRight("adminCreateProject") Then Return setResponseAccessDenied()

        Dim adminFlag As Integer = 0
        '-- Get the Company Setup Info 
        '-- Most of this should be available in page load response but if not then we need to get it here
        Dim packageName As String = "prjDashCustomFields"
        ' The comma-separated keys name the setup values packageSetup adds to data under the
        ' prjDashCustomFields package, and are built over several lines only for length.
        Dim requestedPackage As String = "Customizations,RestrictToGLCompany,DefaultGLCompanyKey"
		requestedPackage &= ",UseClass,UseOffice,UseGLCompany,UseBillingTitles,DefaultARLineFormat"
		requestedPackage &= ",RequireOffice,RequireGLCompany,RequireProjectType,RequireDivisions,RequireProducts,RequireRequest,RequireClasses"
        requestedPackage &= ",ProjectNumStyle,RequireCampaignProjectClientMatch,EnableInvoiceEstimateLayouts" '--campaign module
        packageSetup(data, "", packageName, requestedPackage, "", "")

        Dim dbs As New DBSession
        dbs.Load("user", userKey, False)
        ' The flag is 1 only when the session value is exactly 1, so any other stored value counts
        ' as not an administrator.
        If dbs.Session("LoggedAdministrator", 0L) = 1 Then adminFlag = 1
        data.Add("Administrator", adminFlag)

        ' A blank or missing ProjectKey becomes 0, and the lookups below still run with that key.
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
        Dim clientKey As Long = 0
        Dim customFieldKey As Long = 0
        ' The company-level preference is the fallback when the client has no line format of its
        ' own, e.g. a preference of 2 with a null client value gives the project a
        ' DefaultARLineFormat of 2.
        Dim defaultARLineFormat As Integer = OverrideBlank(data("init")("prefs")("DefaultARLineFormat"), 0, "")

        '-- get project
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        Dim dr As DataRow = db.ExecuteDataRow("sptProjectGetBasic")
        If db.Populated Then
            ' Both keys stay 0 when no project row comes back, so the client, custom field and
            ' lookup queries then run against key 0.
            clientKey = OverrideNull(dr("ClientKey"), 0)
            customFieldKey = OverrideNull(dr("CustomFieldKey"), 0)
        End If
        Dim project As ASObject = getASObjectFromDataRow(dr)

        '-- get client company info
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", clientKey)
        dr = db.ExecuteDataRow("sptCompanyGetInfo")
        If db.Populated Then
            ' The three billing defaults are set only when the client company row exists, and a
            ' null project BillingMethod defaults to 1.
            project("DefaultBillingMethod") = OverrideNull(project("BillingMethod"), 1)
            project("DefaultARLineFormat") = OverrideNull(dr("DefaultARLineFormat"), defaultARLineFormat)
            project("OneInvoicePer") = OverrideNull(dr("OneInvoicePer"), 0)
        End If

        '-- Get the Custom Field setup for projects
        Dim fieldSetKey As Long
        Dim cfmanager As New CFManager
        ' The field set is chosen by the logged-in company and the project type, and loadCF fills
        ' it with the values stored under the project's customFieldKey.
        fieldSetKey = cfmanager.getFieldSetKey("Project", companyKey, 0)
        project("CF") = cfmanager.loadCF(fieldSetKey, customFieldKey, False, userKey)

        data.Add("project", project)

        '-- get divisions
        db.RemoveParameters()
        db.AddParameter("@ClientKey", clientKey)
        ' The division key is sent as a database null rather than 0.
        db.AddParameter("@ClientDivisionKey", DBNull.Value)
        Dim dt As DataTable = db.ExecuteDataTable("sptClientDivisionGetActiveList")
        ' The "All" and "Is Blank" labels give the lookup its extra choices besides the active
        ' rows.
        Dim division As Array = LookupUtils.packageLookupList(dt, "DivisionName", "ClientDivisionKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")
        data.Add("division", division)

        '-- get products
        db.RemoveParameters()
        db.AddParameter("@ClientKey", clientKey)
        dt = db.ExecuteDataTable("sptClientProductGetActiveList")
        Dim product As Array = LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")
        data.Add("product", product)

		' setResponse packages everything added to data into the reply.
		Return setResponse()

    End Function
    Public Function getClientProductList(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim clientKey As Long = OverrideBlank(parms("ClientKey"), 0, "")
        ' Unlike the full load, the division key here is sent as a number, so an absent division
        ' is passed as 0 rather than null.
        Dim clientDivisionKey As Long = OverrideBlank(parms("ClientDivisionKey"), 0, "")

        '-- get products
        db.RemoveParameters()
        db.AddParameter("@ClientKey", clientKey)
        db.AddParameter("@ClientDivisionKey", clientDivisionKey)
        dt = db.ExecuteDataTable("sptClientProductGetDivisonList")
        Dim product As Array = LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")
        data.Add("product", product)

        ' The reply is returned directly after stamping the end time instead of going through
        ' setResponse.
        setEndTime()
        Return response

    End Function
    Public Function makeProjectLive(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return setResponse()

        If Not hasRight("adminCreateProject", True) Then Return setResponseAccessDenied()

        Dim project As ASObject = parms("project")
        ' A blank flag reads as False, so the new-client notice goes out only when the caller asks
        ' for it.
        Dim sendNewClient As Boolean = OverrideBlank(parms("sendNewClient"), False, "")
        Dim vcClientLabel As String = "Client"

        Dim companyKey As Long = OverrideBlank(project("CompanyKey"), 0, "")
        ' The source WebDAV is built for the project before the conversion runs, so it reflects
        ' the folder layout as it stands now, and any error it writes into response ends the
        ' request early.
        Dim wdSource As WebDAV = New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, OverrideBlank(project("ProjectKey"), 0, ""))
		If responseErrorsExist(response) Then Return setResponse()

		Dim wdSources As New ASObject
        ' When the source has no client ID, every campaign and project of the client gets its own
        ' source here, keyed "c" or "p" plus its key, e.g. campaign 42 becomes "c42" and is built
        ' with -42, so campaign and project keys cannot collide in the map.
        If wdSource.clientID = "None" Then
            Dim dt As DataTable = getCampaigns(CLng(project("ClientKey")))
            For Each dr As DataRow In dt.Rows
                wdSources.Add("c" & OverrideBlank(dr("CampaignKey"), 0, ""), New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, - OverrideBlank(dr("CampaignKey"), 0, "")))
            Next
            dt = getProjects(CLng(project("ClientKey")))
            For Each dr As DataRow In dt.Rows
                wdSources.Add("p" & OverrideBlank(dr("ProjectKey"), 0, ""), New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, OverrideBlank(dr("ProjectKey"), 0, "")))
            Next
        End If

        '-- Get status and stage keys
        db.RemoveParameters()
        ' Status and stage arrive by name and are turned into keys scoped to the project's company
        ' before the conversion call.
        Dim strSQL As String = "Select LeadStatusKey" & ControlChars.CrLf
        strSQL &= " from  tLeadStatus (nolock) " & ControlChars.CrLf
        strSQL &= " where CompanyKey = " & companyKey & ControlChars.CrLf
        strSQL &= " and  LeadStatusName = @LeadStatusName "
        db.AddParameter("@LeadStatusName", OverrideBlank(project("LeadStatusName"), ""))
        Dim leadStatusKey As Long = db.ExecScalar(CommandType.Text, strSQL)
        db.RemoveParameters()
        strSQL = "Select LeadStageKey" & ControlChars.CrLf
        strSQL &= " from  tLeadStage (nolock) " & ControlChars.CrLf
        strSQL &= " where CompanyKey = " & companyKey & ControlChars.CrLf
        strSQL &= " and  LeadStageName = @LeadStageName "
        db.AddParameter("@LeadStageName", OverrideBlank(project("LeadStageName"), ""))
        Dim leadStageKey As Long = db.ExecScalar(CommandType.Text, strSQL)
        db.RemoveParameters()
        db.AddParameter("@LeadKey", SqlDbType.Int, OverrideBlank(project("LeadKey"), 0, ""))
        db.AddParameter("@ProjectKey", SqlDbType.Int, OverrideBlank(project("ProjectKey"), 0, ""))
        db.AddParameter("@CustomerID", SqlDbType.VarChar, 75, OverrideBlank(project("CustomerID"), ""))
        db.AddParameter("@DefaultBillingMethod", SqlDbType.Int, OverrideBlank(project("DefaultBillingMethod"), 0, ""))
		db.AddParameter("@DefaultARLineFormat", SqlDbType.Int, OverrideBlank(project("DefaultARLineFormat"), 0, ""))
		db.AddParameter("@OneInvoicePer", SqlDbType.Int, OverrideBlank(project("OneInvoicePer"), 0, ""))
        db.AddParameter("@ProjectName", OverrideBlank(project("ProjectName"), ""))
        db.AddParameter("@Description", DBValue(OverrideBlank(project("Description"), "")))
        db.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(OverrideNull(project("GLCompanyKey"), 0)))
        db.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(OverrideBlank(project("OfficeKey"), 0, "")))
        db.AddParameter("@ProjectTypeKey", SqlDbType.Int, OverrideBlank(project("ProjectTypeKey"), 0, ""))
        db.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(OverrideBlank(project("ClientDivisionKey"), 0, "")))
        db.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(OverrideBlank(project("ClientProductKey"), 0, "")))
        db.AddParameter("@ModelYear", SqlDbType.VarChar, 10, OverrideBlank(project("ModelYear")))
        db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(project("StartDate"))))
        db.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(project("CompleteDate"))))
        db.AddParameter("@RetainerKey", SqlDbType.Int, DBValue(OverrideBlank(project("RetainerKey"), 0, "")))
        db.AddParameter("@LeadStatusKey", DBValue(leadStatusKey))
        db.AddParameter("@LeadStageKey", DBValue(leadStageKey))
        db.AddParameter("@EstCloseDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(project("EstCloseDate"))))
        db.AddParameter("@Months", SqlDbType.Int, OverrideBlank(project("Months"), 0, ""))
        db.AddParameter("@LeadOutcomeKey", SqlDbType.Int, OverrideBlank(project("LeadOutcomeKey"), 0, ""))
        db.AddParameter("@ActualCloseDate", SqlDbType.SmallDateTime, 16, DBDateValue(OverrideBlank(project("ActualCloseDate"))))
        db.AddParameter("@OutcomeComment", DBValue(OverrideBlank(project("OutcomeComment"), "")))
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        db.ExecNonQuery("sptLeadMakeProjectLive")
        ' A negative return from the conversion procedure becomes the error, and custom fields are
        ' saved only when it succeeded.
        If db.ReturnValue < 0 Then
            appendError(db.ReturnValue)
        Else
            '-- save CF data
            If project("CF") IsNot Nothing Then
                Dim cfmanager As New CFManager
                cfmanager.save(project("CF"), "Project", OverrideBlank(project("ProjectKey"), 0, ""), userKey)
            End If
        End If
        ' The key sent in is reused after the conversion, and nothing reads a new key back from
        ' the procedure.
        Dim newProjectKey As Long = OverrideBlank(project("ProjectKey"), 0, "")
        Dim newProjectNumber As String = ""

        ' Notifications, logs and folder moves run only when no error was recorded, so a failed
        ' conversion leaves folders untouched.
        If Not errorsExist Then

			'-- if all good then notify staff of the new record
			'-- and generate any auto notes
			Dim dmProject As New Projects.Setup
			Dim request2 As New RemoteObjectRequest(companyKey, userKey)
			Dim ret2 As New ASObject
			Dim projectCopy As New ASObject

			db.RemoveParameters()
			db.AddParameter("@ProjectKey", SqlDbType.Int, newProjectKey)
			' The project number is read back from the database so the project log carries the
			' stored value, while the opportunity log below uses the number sent by the caller.
			Dim drProject = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetMinimal")
			If db.Populated Then newProjectNumber = OverrideNull(drProject("ProjectNumber"), "")

            ' notifyUsersOfAdd receives only the key and a client label in a fresh request, not
            ' the full project sent in.
            projectCopy("ProjectKey") = newProjectKey
            projectCopy("clientLabel") = vcClientLabel
            request2.clearParams()
            request2.addParam("project", projectCopy)

			ret2 = dmProject.notifyUsersOfAdd(request2)
			LogEvent(userKey, "Opportunity", OverrideBlank(project("LeadKey"), 0, ""), "Project Made Live", 0, "Opportunity became a project " & project("ProjectNumber"), project("ProjectNumber"))
            LogEvent(companyKey, userKey, "Project", newProjectKey, "Project Made Live", newProjectKey, "Project Made Live", newProjectNumber)

			If wdSource.clientID = "None" Then
				Dim dt As DataTable = getProjects(CLng(project("ClientKey")))
				For Each dr As DataRow In dt.Rows
					' Each project is paired with the source captured before the conversion
					' through its "p" key, and campaigns follow the same way through "c".
					updateProjectWebDAV(CLng(dr("ProjectKey")), OverrideBlank(project("OfficeKey"), 0, ""), wdSources("p" & dr("ProjectKey")))
				Next

				'--update campaigns
				dt = getCampaigns(CLng(project("ClientKey")))
				For Each dr As DataRow In dt.Rows
					updateCampaignWebDAV(CLng(dr("CampaignKey")), OverrideBlank(project("OfficeKey"), 0, ""), wdSources("c" & dr("CampaignKey")))
				Next
			Else
				' With a client ID present, only the converted project's folders are updated.
				updateProjectWebDAV(newProjectKey, OverrideBlank(project("OfficeKey"), 0, ""), wdSource)
			End If

			If sendNewClient Then
				Notifications.notifyNewClient(companyKey, userKey, userEmail, CLng(project("ClientKey")), vcClientLabel)
			End If

		End If

		Return setResponse()

    End Function
    Private Sub updateProjectWebDAV(projectKey As Long, officeKey As Long, wdSource As WebDAV)
        '-- Get the project numbers
		Dim projectNumber As String = ""
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        Dim dr = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetMinimal")
        ' The project number and name are the folder names used when the safe-folders procedure
        ' returns no row.
        If db.Populated Then projectNumber = OverrideNull(dr("ProjectNumber"), "")
        Dim webDavNumber = projectNumber
        Dim webDavName = OverrideNull(dr("ProjectName"), "")

		Dim sOptions As WebDAVServerOptions = GetWebDAVServerOptions(companyKey, officeKey)
		'-- special names as defined in the stored procedure
		db.RemoveParameters()
		db.AddParameter("@ProjectKey", projectKey)
		' Names with spaces replaced are requested when the customization is on or the server
		' options report either Amazon storage type.
		If hasCustomization("draraLixClientFolder") Or sOptions.isAmazon Or sOptions.isDORLEMEXAmazon Then db.AddParameter("@ReplaceProjectNameSpace", 1L)
		dr = db.ExecuteDataRow("sptProjectWebDavSafeFolders")
		If dr IsNot Nothing Then
			' A returned row replaces both names even if only one differs.
			webDavNumber = OverrideNull(dr("WebDavProjectNumber"))
			webDavName = OverrideNull(dr("WebDavProjectName"))
		End If

		db.RemoveParameters()
		db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
		db.AddParameter("@WebDavProjectNumber", SqlDbType.VarChar, 100, webDavNumber)
		db.AddParameter("@WebDavProjectName", SqlDbType.VarChar, 100, webDavName)
		' The safe names are stored before the destination WebDAV is built, so the destination
		' picks up the new folder names.
		db.ExecNonQuery("sptProjectUpdateWebDavProject")

		'-- Make the webdav folders, copy files to them etc..
		Dim wdDestination As WebDAV = New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, projectKey)
		'-- don't need to do a file history for these, no files yet.
		wdDestination.processFileHistory = False
		' Files are copied only when the source and destination project numbers differ, and a
		' failed copy is recorded as an error without stopping the remaining steps.
		If wdSource.projectNumber <> wdDestination.projectNumber Then
			If Not wdDestination.copyProjectFolder(wdSource) Then
				appendError("Error copying project files")
			End If
		End If
		'-- but turn it back on once done just in case
		wdDestination.processFileHistory = True
	End Sub
End Class

End Namespace
