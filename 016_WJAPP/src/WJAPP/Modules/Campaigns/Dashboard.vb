' Server-side handlers for the campaign dashboard, called remotely with an ASObject request and
' answered with an ASObject response. Every public method first calls initRequest and returns the
' base response at once if that fails. Most methods then check access, fill the shared db
' parameter list, run a stored procedure or query and put the results into data before calling
' setResponse. Each database call begins with RemoveParameters because the db parameter list is
' shared between calls. The copy method creates a new campaign, can copy its projects and files,
' and returns a project list that multipleCopiedProjectFiles later reads to copy each project's
' files.
Imports System
Imports System.Collections
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utilities
Imports System.Net.Mail
Imports System.Web
Imports ComponentSpace.SAML2.Saml


Namespace WJAPP.Modules.Campaigns

    ''' <summary>
    ''' Inherits from RemoteObjectHandler, which supplies db, parms, data, response, userKey,
    ''' companyKey and the error and response helpers used here.
    ''' </summary>
    Public Class Dashboard
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        ''' <summary>
        ''' Shared helper instance used for preference lookups, row lookups and event and history
        ''' logging across the class.
        ''' </summary>
        Private functions As Functions = f

        ''' <summary>
        ''' Loads the campaign's detail row, attaches its custom-field values, records the visit in
        ''' app history and returns the campaign under data("campaign").
        ''' </summary>
        Public Function initDashboard(ByVal request As ASObject) As ASObject
            ' When request setup fails, the response the base class already prepared is returned
            ' unchanged.
            If Not MyBase.initRequest(request, True, False) Then Return response

            ' The caller must hold prjViewCampaign on this tCampaign record, or an access-denied
            ' response is returned before any data is read.
            If Not checkAccess("tCampaign", parms("campaignKey"), "prjViewCampaign") Then
                Return setResponseAccessDenied()
            End If

            ' Comma-separated access rights and preferences handed to packageSetup so the client
            ' receives them along with the dashboard data.
            Dim accessList As String = "adminUserSettings,viewOtherCompanies,editOtherContacts,prjnotes,prjnotesedit,prjviewspecs,prjEditOthersDiary,prjeditspecs,prjEditCampaign,fileAccess,prjViewCampaign,prjviewbudget,approveview,approveadd,approvedelete,prjViewTran"

            Dim preferencesList As String = "RequireCampaignProjectClientMatch,,RequireGLCompany,RequireProjectType,RequireDivisions,RequireProducts,UseGLCompany,MultiCurrency,RestrictToGLCompany,ProjectNumStyle,ShowProjectManager"

            ' Package setup runs only when the request does not already carry the "loaded" flag,
            ' so these lists are sent just once per client load.
            If Not MyBase.loaded("loaded") Then
                MyBase.packageSetup(data, "", accessList, preferencesList, "campaignDashBoard", "")
            End If

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", parms("campaignKey"))
            db.AddParameter("@UserKey", userKey)
            ' The detail procedure takes both the campaign and the user, so what it returns can
            ' depend on the caller.
            Dim ds As DataSet = db.ExecuteDataset("sptCampaignGetDetail")

            ' Only the first row of the first table is used; if the procedure returns no rows,
            ' indexing Rows(0) throws IndexOutOfRangeException.
            Dim campaign As ASObject = getASObjectFromDataRow(ds.Tables(0).Rows(0))
            ' Example: CampaignID "C100" and CampaignName "Spring" give "C100 - Spring", which is
            ' the label written to app history below.
            Dim campaignTitle As String = campaign("CampaignID") + " - " + campaign("CampaignName")

            Dim cf As New CFManager
            Dim cfs = cf.getFieldSetKey("Campaign", companyKey)
            ' The field set is looked up for the "Campaign" entity in this company; a null
            ' CustomFieldKey is passed to loadCF as 0.
            campaign("CF") = cf.loadCF(cfs, OverrideNull(campaign("CustomFieldKey"), 0), False, userKey)
            data.Add("campaign", campaign)

            Call functions.logAppHistory(companyKey, userKey, "Campaigns", "campaigns.dashboard.dash", parms("campaignKey"), campaignTitle, "", "i-campaigns", False, "")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the campaign snapshot object from spCampaignSnapshot under data("snapshot"); the
        ''' two include flags let the caller choose whether unapproved transactions and sales taxes
        ''' are counted.
        ''' </summary>
        Public Function getSnapshot(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            If Not checkAccess("tCampaign", parms("campaignKey"), "prjViewCampaign") Then
                Return setResponseAccessDenied()
            End If

            db.RemoveParameters()
            ' Blank or missing inputs fall back to 0, so both include flags are off unless the
            ' client sends them.
            db.AddParameter("@CampaignKey", OverrideBlank(parms("campaignKey"), 0, ""))
            db.AddParameter("@IncludeUnapprovedTrans", OverrideBlank(parms("includeUnapprovedTransactions"), 0, ""))
            db.AddParameter("@IncludeSalesTaxes", OverrideBlank(parms("includeSalesTaxes"), 0, ""))

            data("snapshot") = db.ExecuteASObject("spCampaignSnapshot")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Reuses the project dashboard's billing logic: the incoming request is wrapped and passed
        ''' to Projects.Dashboard.getProjectBillingData, and only billingData and unappliedData are
        ''' copied from that response.
        ''' </summary>
        Public Function getCampaignBillingData(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            Dim rorequest = New GALTEVIO.Framework.RemoteObjectRequest(request)
            Dim ro = New WJAPP.Modules.Projects.Dashboard
            Dim billingResponse = ro.getProjectBillingData(rorequest)
            ' When the project dashboard returns Nothing, data gets neither key and the response
            ' is still a normal one.
            If Not billingResponse Is Nothing Then
                data("billingData") = billingResponse("data")("billingData")
                data("unappliedData") = billingResponse("data")("unappliedData")
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the five most recent action-log entries for the campaign, newest first, under
        ''' the "feed" table, with ActionDate converted to the caller's time zone.
        ''' </summary>
        Public Function getFeed(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            If Not checkAccess("tCampaign", parms("campaignKey"), "prjViewCampaign") Then
                Return setResponseAccessDenied()
            End If

            Dim campaignKey = OverrideBlank(parms("campaignKey"), 0, "")

            ' The user row supplies the TimeZone used to convert ActionDate before the table is
            ' added.
            Dim userRow = functions.GetUserRow(userKey)

            Dim sql As String = ""

            sql = "Select TOP 5 * "
            db.RemoveParameters()
            ' The key is passed as a parameter rather than placed in the SQL text; a blank key
            ' becomes 0 and returns no rows.
            db.AddParameter("@campaignKey", campaignKey.ToString)
            sql &= " From vActionLog (nolock) Where CampaignKey = @campaignKey Order By ActionDate DESC"

            Dim dt = db.ExecuteDataTable(CommandType.Text, sql)
            TableToLocalTime(dt, "ActionDate", userRow("TimeZone"))
            MyBase.addTable(dt, "feed")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Sets up the campaigns list on a company's connections screen: it checks access to the
        ''' company, sends the access and preference package on first load, and adds the campaign
        ''' custom-field definitions as "fieldList".
        ''' </summary>
        Public Function initCampaignsConnections(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            ' EntityKey is the company whose campaigns are shown; when it is blank, 0 is checked
            ' instead.
            Dim entityKey = OverrideBlank(parms("EntityKey"), 0)

            If Not MyBase.checkAccess("tCompany", entityKey) Then
                Return setResponseAccessDenied()
            End If

            Dim accessList As String = "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign"

            Dim preferencesList As String = "projectSetup,UseGLCompany,RequireGLCompany,ShowProjectManager"

            If Not MyBase.loaded("loaded") Then
                MyBase.packageSetup(data, "", accessList, preferencesList, "connectionsCampaigns", "")
            End If

            Dim cf As New CFManager
            response("data").Add("fieldList", cf.loadFieldDefs("Campaign", companyKey))

            Return setResponse()
        End Function

        ''' <summary>
        ''' Lists a client's campaigns. A criteria string is built from the Filter object and
        ''' company preferences and handed to the custom-field merge, and then the listing procedure
        ''' runs with its own parameters.
        ''' </summary>
        Public Function getCampaigns(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            If Not MyBase.checkAccess("CLIENT", 0, "prjViewCampaign") Then
                Return setResponseAccessDenied()
            End If

            ' Filter must be present, because args.Item is read several times below.
            Dim args As ASObject = parms("Filter")

            Dim clientKey As Long = parms.Item("EntityKey")
            ' This top-level Active value goes to the procedure as @Active; the Active value
            ' inside Filter separately controls the criteria string.
            Dim activeOnly As Integer = OverrideBlank(parms("Active"), 1)
            Dim columns As String = OverrideBlank(parms("columns"))
            ' Keeping the connection open lets the custom-field merge and the listing query below
            ' run on the same connection.
            db.AutoCloseConnection = False

            Dim cf As New CFManager
            Dim GLCompanyKey As Long = OverrideBlank(args.Item("GLCompanyKey"), -1)
            Dim UseGLCompany As Long = OverrideBlank(functions.GetPreference(companyKey, "UseGLCompany"), 0)
            Dim restrict As Long = OverrideBlank(functions.GetPreference(companyKey, "RestrictToGLCompany"), 0)
            Dim GLCCriteria As String = ""
            Dim GLCompanyID As String = OverrideBlank(args.Item("GLCompanyID"), "ALL")
            ' Example with UseGLCompany = 1 and RestrictToGLCompany = 0: a Filter with no
            ' GLCompanyKey (-1) and GLCompanyID "ALL" adds no GL clause; GLCompanyID "X" with
            ' DefaultGLCompanyKey 7 adds " AND GLCompanyKey = 7". With RestrictToGLCompany = 1 the
            ' Filter values are ignored and only the user's permitted GL companies match.
            GLCCriteria = "CompanyKey = " & companyKey
            If UseGLCompany = 1 Then
                If restrict = 1 Then
                    GLCCriteria &= " AND GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess where UserKey = " & userKey & ")"
                Else
                    ' The default GL company is used only when no key was given and the ID is not
                    ' "ALL", so "ALL" always means no GL filter.
                    If GLCompanyKey < 1 And GLCompanyID.ToUpper <> "ALL" Then
                        Dim defGLC As Long = OverrideBlank(functions.GetPreference(companyKey, "DefaultGLCompanyKey"), 0)
                        If defGLC > 0 Then
                            GLCompanyKey = defGLC
                        End If
                    End If
                    If GLCompanyKey > 0 Then
                        GLCCriteria &= " AND GLCompanyKey = " & GLCompanyKey
                    End If
                End If
            End If
            ' A Filter without Active defaults to 1, so inactive campaigns are excluded unless the
            ' client sends another value.
            If OverrideBlank(args.Item("Active"), 1) = 1 Then
                GLCCriteria &= " AND Active = 1"
            End If

            Dim clientRow = functions.GetCompanyRow(clientKey)

            ' Account executive and project manager filters are added only for positive keys; 0 or
            ' blank means no filter.
            If OverrideBlank(args.Item("AEKey"), 0) > 0 Then
                GLCCriteria &= " AND AEKey = " & OverrideBlank(args.Item("AEKey"), 0)
            End If

            If OverrideBlank(args.Item("ProjectManagerKey"), 0) > 0 Then
                GLCCriteria &= " AND ProjectManagerKey = " & OverrideBlank(args.Item("ProjectManagerKey"), 0)
            End If

            ' The merge receives the requested columns together with the criteria string for the
            ' "Campaign" entity on tCampaign.
            cf.mergeSPCustomFields(db, companyKey, columns, "Campaign", "tCampaign", "", GLCCriteria, "Campaign")

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            ' PullCFData 1 asks the listing procedure to include custom-field data alongside the
            ' campaign rows.
            db.AddParameter("@PullCFData", 1)
            db.AddParameter("@Active", activeOnly)
            dt = db.ExecuteDataTable("sptCampaignGetClientListing")
            MyBase.addTable(dt, "campaigns")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Only performs request setup and returns the standard response with nothing added to
        ''' data.
        ''' </summary>
        Public Function getCampaignDeliverables(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            Return setResponse()

        End Function

        ''' <summary>
        ''' Copies a campaign: sptCampaignCopy creates the new campaign; then the source projects
        ''' can be copied as new projects linked to it, and the campaign's file folder can be
        ''' copied. The new CampaignKey and the per-project list used later to copy project files
        ''' are returned.
        ''' </summary>
        Public Function copy(ByVal request As ASObject) As ASObject

            If Not MyBase.initRequest(request, True, False) Then Return response

            ' Numeric fields missing from campaignData fall back to 0 and text fields fall back to
            ' empty.
            Dim campaignData As ASObject = CType(parms("campaignData"), ASObject)

            Dim copyCampaignKey As Long = OverrideBlank(campaignData("CopyCampaignKey"), 0, "")
            Dim clientKey As Long = OverrideBlank(campaignData("ClientKey"), 0, "")
            Dim glCompanyKey As Long = OverrideBlank(campaignData("GLCompanyKey"), 0, "")
            Dim campaignID As String = OverrideBlank(campaignData("CampaignID"), "")
            Dim campaignName As String = OverrideBlank(campaignData("CampaignName"), "")
            Dim copyProjectsOption As Integer = OverrideBlank(campaignData("CopyProjects"), 0, "")
            Dim copyEstimates As Integer = OverrideBlank(campaignData("CopyEstimates"), 0, "")
            Dim divisionKey As Long = OverrideBlank(campaignData("ClientDivisionKey"), 0, "")
            Dim currencyID As String = OverrideBlank(campaignData("CurrencyID"), "")
            Dim copyFiles As Integer = OverrideBlank(campaignData("CopyCampaignFiles"), 0, "")

            Dim newCampaignKey As Long = 0

            ' No database work is done without a source campaign; the error is returned with the
            ' normal response.
            If copyCampaignKey <= 0 Then
                MyBase.appendError("You must select a campaign to copy", "row")
                Return setResponse()
            End If

            db.RemoveParameters()
            db.AddParameter("@CopyCampaignKey", SqlDbType.Int, copyCampaignKey)
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
            db.AddParameter("@CampaignName", SqlDbType.VarChar, 200, campaignName)
            db.AddParameter("@CampaignID", SqlDbType.VarChar, 50, campaignID)
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, glCompanyKey)
            db.AddParameter("@ClientDivisionKey", SqlDbType.Int, divisionKey)
            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(currencyID))
            db.AddParameter("@CopyEstimates", SqlDbType.Int, copyEstimates)
            db.ExecNonQuery("sptCampaignCopy")
            ' A return value of 0 or less means the copy failed: -1, -2 and -3 are passed to the
            ' client as those codes, and any other value, including 0, becomes "-20". The raw
            ' response is returned without calling setResponse.
            If db.ReturnValue <= 0 Then

                Select Case db.ReturnValue
                    Case -3
                        MyBase.appendError("-3", "row")
                    Case -2
                        MyBase.appendError("-2", "row")
                    Case -1
                        MyBase.appendError("-1", "row")
                    Case Else
                        MyBase.appendError("-20", "row")
                End Select

                Return response
            Else
                ' A positive return value is the new campaign's key, and the creation event is
                ' logged against it.
                newCampaignKey = db.ReturnValue
                Dim campaignrow As DataRow = functions.GetCampaignRow(newCampaignKey)
                functions.LogEvent(companyKey, userKey, "Campaign", campaignrow("CampaignKey"), "Campaign Updated", 0, "Campaign " & campaignrow("CampaignID") & " - " & campaignrow("CampaignName") & " was created", OverrideBlank(campaignrow("CampaignID")), "", newCampaignKey)

                ' Errors already recorded on this request stop the project and file copy, although
                ' the new campaign has already been created.
                If MyBase.errorsExist Then
                    Return setResponse()
                Else
                    Dim projects As New ArrayList
                    Try
                        ' The first active project status is used as the default status for every
                        ' copied project; when the status list is empty, 0 is passed.
                        If copyProjectsOption = 1 Then
                            Dim defProjStatus As Long = 0
                            db.RemoveParameters()
                            db.AddParameter("@CompanyKey", companyKey)
                            db.AddParameter("@ActiveOnly", 1)
                            Dim dv As DataView = db.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")
                            If db.Populated = True Then
                                defProjStatus = OverrideNull(dv.Item(0).Item("ProjectStatusKey"), 0)
                            End If
                            ' Each entry in the returned list holds the source and new project
                            ' keys plus the office, which multipleCopiedProjectFiles needs later.
                            projects = copyProjects(copyCampaignKey, newCampaignKey, glCompanyKey, currencyID, clientKey, divisionKey, copyEstimates, defProjStatus)
                        End If
                        If copyFiles = 1 Then
                            ' Both WebDAV instances are given the negated campaign key; files are
                            ' copied from the source campaign's folder into the new one, and a
                            ' failed copy only adds an error.
                            Dim copyFromWebDAV As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, -copyCampaignKey)
                            Dim copyToWebDAV As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, -newCampaignKey)
                            If Not copyToWebDAV.copyProjectFolder(copyFromWebDAV) Then
                                MyBase.appendError("Error copying campaign files", "row")
                            End If
                        End If
                    Catch ex As Exception
                        ' An exception here is reported as an error, but the new campaign remains
                        ' and its key is still returned; projects stays empty if copyProjects did
                        ' not finish.
                        MyBase.appendError(ex.Message, "row")
                    End Try
                    MyBase.data.Add("projects", projects)

                    MyBase.data.Add("CampaignKey", newCampaignKey)

                    Return setResponse()
                End If
            End If

        End Function

        ''' <summary>
        ''' Copies every project of the source campaign into the new campaign in CampaignOrder. Each
        ''' project is copied separately, so one failure records an error and a projectKey of 0 in
        ''' that row while the rest continue.
        ''' </summary>
        Private Function copyProjects(copyCampaignKey As Long, newCampaignKey As Long, glCompanyKey As Long, currencyID As String, clientKey As Long, clientDivisionKey As Long, copyEstimates As Integer, defaultProjectStatusKey As Integer) As ArrayList
            Dim dv As DataView
            Dim sql As String = ""
            Dim projList As New ArrayList
            Dim tr As ASObject

            Dim newProjectKey As Long
            Dim contactKey, accountManagerKey As Long

            Dim f As New Functions
            ' The client's primary contact and account manager are read once and used as billing
            ' contact and account manager on every copied project; a missing client row leaves
            ' both at 0.
            Dim clientRow = f.GetCompanyRow(clientKey)
            If Not clientRow Is Nothing Then
                contactKey = OverrideNull(clientRow("PrimaryContact"), 0)
                accountManagerKey = OverrideNull(clientRow("AccountManagerKey"), 0)
            End If

            db.RemoveParameters()
            db.AddParameter("@newCampaignKey", newCampaignKey.ToString)
            db.AddParameter("@copyCampaignKey", copyCampaignKey.ToString)
            sql = "select cs_new.CampaignSegmentKey as NewCampaignSegmentKey " & vbCrLf
            sql &= ", p.* " & vbCrLf
            sql &= " from   tProject p (nolock) " & vbCrLf
            sql &= " left join tCampaignSegment cs_old (nolock) on p.CampaignSegmentKey = cs_old.CampaignSegmentKey " & vbCrLf
            ' Each source project is matched to a segment in the new campaign with the same name,
            ' display order and project type, with nulls compared as '' or 0. A project with no
            ' old segment matches a new segment whose name is blank and whose order and type are
            ' 0.
            sql &= " left join tCampaignSegment cs_new (nolock) on cs_new.CampaignKey = @newCampaignKey" & vbCrLf
            sql &= "    " & vbTab & "and isnull(cs_new.SegmentName, '') = isnull(cs_old.SegmentName, '') " & vbCrLf
            sql &= "        and isnull(cs_new.DisplayOrder, 0) = isnull(cs_old.DisplayOrder, 0) " & vbCrLf
            sql &= "        and isnull(cs_new.ProjectTypeKey, 0) = isnull(cs_old.ProjectTypeKey, 0) " & vbCrLf
            sql &= " where  p.CampaignKey = @copyCampaignKey" & vbCrLf
            ' With left joins a project with no matching new segment is still copied, with
            ' NewCampaignSegmentKey null, and one row is returned for each matching new segment.
            sql &= " order by p.CampaignOrder "

            dv = db.ExecuteDataView(CommandType.Text, sql)

            For Each dr In dv
                Try
                    newProjectKey = copyProject(dr, newCampaignKey, glCompanyKey, currencyID, clientKey, clientDivisionKey, copyEstimates, contactKey, accountManagerKey, defaultProjectStatusKey)

                Catch ex As Exception
                    MyBase.appendError(ex.Message, "row")
                    newProjectKey = 0
                End Try
                ' The keys copyProjectKey, projectKey and destOfficeKey are the ones
                ' multipleCopiedProjectFiles reads back from the client.
                tr = New ASObject
                tr("copyProjectKey") = OverrideNull(dr("ProjectKey"), 0)
                tr("projectKey") = newProjectKey
                tr("destOfficeKey") = OverrideNull(dr("OfficeKey"), 0)
                tr("copyProjectNumber") = OverrideNull(dr("ProjectNumber"), "")
                tr("copyProjectName") = OverrideNull(dr("ProjectName"), "")
                projList.Add(tr)
            Next
            Return projList
        End Function

        ''' <summary>
        ''' Creates one copied project by building a project ASObject from the source row and
        ''' passing it to Projects.Setup.addNewProject. It then sets the currency, links the
        ''' segment, clones the custom-field set, logs the addition and returns the new project key,
        ''' or 0 if none came back.
        ''' </summary>
        Private Function copyProject(r As DataRowView, newCampaignKey As Long, glCompanyKey As Long, currencyID As String, clientKey As Long, clientDivisionKey As Long, copyEstimates As Integer, contactKey As Long, accountManagerKey As Long, defaultProjectStatusKey As Integer) As Long
            Dim acc = New DBSession
            acc.Load("user", userKey)

            Dim projectSvc As New WJAPP.Modules.Projects.Setup
            Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim result As ASObject
            Dim projData As New ASObject
            Dim copyData As ASObject
            Dim sql As String = ""
            copyData = New ASObject
            copyData("CopyTasksFrom") = 0
            copyData("ConvertEntity") = ""
            copyData("ConvertEntityKey") = 0
            copyData("CopyProjectNumber") = OverrideNull(r("ProjectNumber"), "")
            copyData("ProjectName") = OverrideNull(r("ProjectName"), "")
            ' ProjectNumber is left blank while CopyProjectNumber carries the source number, so
            ' the new project does not take the source's number as its own.
            copyData("ProjectNumber") = ""
            copyData("ProjectStatusKey") = OverrideNull(defaultProjectStatusKey, 0)
            copyData("ProjectTypeKey") = OverrideNull(r("ProjectTypeKey"), 0)
            copyData("ClientDivisionKey") = clientDivisionKey
            copyData("ClientProductKey") = 0
            copyData("OfficeKey") = OverrideNull(r("OfficeKey"), 0)
            copyData("GLCompanyKey") = glCompanyKey
            copyData("ClassKey") = OverrideNull(r("ClassKey"), 0)
            copyData("ClientKey") = clientKey
            copyData("RequestKey") = 0
            copyData("CopyEstimate") = copyEstimates
            copyData("TeamKey") = OverrideNull(r("TeamKey"), 0)
            copyData("LeadKey") = 0
            copyData("ProjectColor") = OverrideNull(r("ProjectColor"), "")
            copyData("ModelYear") = OverrideNull(r("ModelYear"), "")
            copyData("CampaignKey") = newCampaignKey
            copyData("AutoIDTask") = OverrideNull(r("AutoIDTask"), 0)
            copyData("ProjectBillingStatusKey") = OverrideNull(r("ProjectBillingStatusKey"), 0)
            copyData("StatusNotes") = OverrideNull(r("StatusNotes"), "")
            copyData("DetailedNotes") = OverrideNull(r("DetailedNotes"), "")
            copyData("Description") = OverrideNull(r("Description"), "")
            copyData("ImageFolderKey") = OverrideNull(r("ImageFolderKey"), 0)
            copyData("KeyPeople1") = OverrideNull(r("KeyPeople1"), 0)
            copyData("KeyPeople2") = OverrideNull(r("KeyPeople2"), 0)
            copyData("KeyPeople3") = OverrideNull(r("KeyPeople3"), 0)
            copyData("KeyPeople4") = OverrideNull(r("KeyPeople4"), 0)
            copyData("KeyPeople5") = OverrideNull(r("KeyPeople5"), 0)
            copyData("KeyPeople6") = OverrideNull(r("KeyPeople6"), 0)
            copyData("WorkMon") = OverrideNull(r("WorkMon"), 0)
            copyData("WorkTue") = OverrideNull(r("WorkTue"), 0)
            copyData("WorkWed") = OverrideNull(r("WorkWed"), 0)
            copyData("WorkThur") = OverrideNull(r("WorkThur"), 0)
            copyData("WorkFri") = OverrideNull(r("WorkFri"), 0)
            copyData("WorkSat") = OverrideNull(r("WorkSat"), 0)
            copyData("WorkSun") = OverrideNull(r("WorkSun"), 0)
            copyData("ScheduleDirection") = 1
            ' Copied projects are scheduled forward from today rather than from the source
            ' project's dates.
            copyData("StartDate") = MyBase.Today
            copyData("SimpleSchedule") = OverrideNull(r("SimpleSchedule"), 0)
            copyData("NonBillable") = OverrideNull(r("NonBillable"), 0)
            copyData("BillingGroupKey") = OverrideNull(r("BillingGroupKey"), 0)
            ' The account manager and billing contact come from the client row read in
            ' copyProjects, not from the source project.
            copyData("AccountManager") = accountManagerKey
            copyData("BillingContact") = contactKey


            request.clearParams()
            request.addParam("project", copyData)
            result = projectSvc.addNewProject(request)
            ' A result without projectKey gives 0, and that 0 is what the caller records for this
            ' project.
            Dim newProjectKey As Long = OverrideBlank(result("projectKey"), 0)

            ' Currency is written only when the company's MultiCurrency preference is 1 and a
            ' currency was supplied; otherwise the project keeps whatever addNewProject set.
            If OverrideBlank(functions.GetPreference(companyKey, "MultiCurrency"), 0) = 1 And currencyID.Length > 0 Then
                db.RemoveParameters()
                db.AddParameter("@currencyID", currencyID)
                db.AddParameter("@newProjectKey", newProjectKey)
                sql = "update tProject set CurrencyID = @currencyID where ProjectKey = @newProjectKey"
                db.ExecNonQuery(CommandType.Text, sql)
            End If

            ' The segment key found by the join in copyProjects; null or 0 means the project is
            ' not linked to a segment.
            Dim newSegKey As Long = OverrideNull(r("NewCampaignSegmentKey"), 0)

            If newSegKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", newProjectKey)
                db.AddParameter("@CampaignKey", newCampaignKey)
                db.AddParameter("@CampaignSegmentKey", newSegKey)
                db.ExecNonQuery("sptProjectLinkToCampaign")
            End If

            ' The source custom-field set is cloned with its values, and the new set key, read
            ' from the output parameter, is written onto the new project; a returned key of 0
            ' leaves the project without custom fields.
            Dim CFKey = OverrideNull(r("CustomFieldKey"), 0)
            If CFKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CustomFieldKey", SqlDbType.Int, CFKey)
                db.AddParameter("@CopyFieldValues", SqlDbType.Int, 1)
                db.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, ParameterDirection.Output)
                db.ExecNonQuery(CommandType.StoredProcedure, "spCF_CopyFieldSet")
                Dim newCFKey = OverrideNull(db.GetParameterValue("@ObjectFieldSetKey"), 0)
                If newCFKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@newCustomFieldKey", newCFKey)
                    db.AddParameter("@newProjectKey", newProjectKey)
                    sql = "update tProject set CustomFieldKey = @newCustomFieldKey where ProjectKey = @newProjectKey"
                    db.ExecNonQuery(CommandType.Text, sql)
                End If
            End If

            ' The log message uses the new project's number and name and is recorded against the
            ' new campaign.
            If newProjectKey > 0 And newCampaignKey > 0 Then
                Dim projrow As DataRow = functions.GetProjectRow(newProjectKey)
                Dim campaignrow As DataRow = functions.GetCampaignRow(newCampaignKey)
                functions.LogEvent(companyKey, userKey, "Campaign", newCampaignKey, "Campaign Updated", 0, "Project " & projrow("ProjectNumber") & " - " & projrow("ProjectName") & " was added to the campaign", OverrideBlank(campaignrow("CampaignID")), "", newCampaignKey)
            End If
            Return newProjectKey
        End Function

        ''' <summary>
        ''' Copies files for each project listed by copy, calling Projects.Setup.copyProjectFiles
        ''' once per entry. An error from one entry is appended and the loop goes on to the next.
        ''' </summary>
        Public Function multipleCopiedProjectFiles(ByVal request As ASObject) As ASObject
            Dim projects As Array
            If Not MyBase.initRequest(request, True, False) Then Return response
            projects = CType(parms("projects"), Array)

            Dim projectSvc As New WJAPP.Modules.Projects.Setup
            Dim request2 As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim result As ASObject
            Dim projData As New ASObject
            ' One copyData object is reused, and its three keys are overwritten on each pass
            ' before the request parameters are reset.
            Dim copyData = New ASObject

            For Each project As Object In projects
                copyData("copyProjectKey") = project("copyProjectKey")
                copyData("projectKey") = project("projectKey")
                copyData("destOfficeKey") = project("destOfficeKey")

                request2.clearParams()
                request2.addParam("copyData", copyData)
                result = projectSvc.copyProjectFiles(request2)

                If Me.responseErrorsExist(result) Then
                    MyBase.appendError(Me.getResponseErrorMessage(result), "row")
                End If
            Next

            Return setResponse()
        End Function
        ''' <summary>
        ''' Validates the campaign's custom-field values and saves them for the given CampaignKey.
        ''' On validation failure the CFManager errors are placed in response("errors") and nothing
        ''' is saved.
        ''' </summary>
        Public Function updateCampaignCustomFields(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response
            Dim cf As New CFManager
            Dim campaignData As ASObject = CType(parms("campaignData"), ASObject)

            If cf.validate(campaignData("CF")) Then
                cf.save(campaignData("CF"), "Campaign", campaignData("CampaignKey"), userKey)
            Else
                response("errors") = cf.errors.ToArray
            End If

            Return setResponse()
        End Function


        ''' <summary>
        ''' Deletes a campaign if the caller holds prjEditCampaign on it, and logs the deletion
        ''' using the row read beforehand.
        ''' </summary>
        Public Function delete(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True, False) Then Return response

            Dim campaignKey = OverrideBlank(parms("campaignKey"), 0)

            If Not checkAccess("tCampaign", campaignKey, "prjEditCampaign") Then
                Return setResponseAccessDenied()
            End If

            ' The row is read before the delete because it cannot be read afterwards, and its ID
            ' and name are needed for the log message.
            Dim campaignrow As DataRow = functions.GetCampaignRow(campaignKey)

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", campaignKey)
            db.ExecNonQuery("sptCampaignDelete")
            ' Return codes -1 to -4 are passed to the client as those strings; any other negative
            ' value produces no error and no log entry. Zero or positive counts as success.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        MyBase.appendError("-1", "row")
                    Case -2
                        MyBase.appendError("-2", "row")
                    Case -3
                        MyBase.appendError("-3", "row")
                    Case -4
                        MyBase.appendError("-4", "row")
                End Select
            Else
                If Not campaignrow Is Nothing Then functions.LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Campaign " & OverrideBlank(campaignrow("CampaignID")) & "-" & OverrideBlank(campaignrow("CampaignName")) & " was deleted", OverrideBlank(campaignrow("CampaignID")), "", campaignKey)

            End If


            ' The response is returned directly, without calling setResponse.
            Return response
        End Function

    End Class

End Namespace
