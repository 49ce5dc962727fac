' Handles estimate requests for the client application. Each request handler first calls
' initRequest and returns early on failure, then checks a right or the caller's access to an
' entity. It runs stored procedures through the shared db object, clearing db parameters before
' every call, and places results in data or named tables before returning setResponse.
' loadAddModule builds defaults for a new estimate under a project or campaign, including the
' choice of internal approver; getList and getEstimates return listings, and the spec sheet
' handlers list, link and unlink spec sheets for an estimate. The whole class is compiled only
' when CONFIG is not "Debug".
#If CONFIG <> "Debug" Then
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Namespace WJAPP.Modules.Projects
    Partial Public Class Estimate
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        Private segmentService As Array
        Private titles As Array
        Private segmentTitle As Array
        Private tasks As Array
        Private useTitle As Integer
        ''' <summary>
        ''' Eight distinct codes numbered 1 through 8, one per BY_ name; none is read by the members
        ''' in this class.
        ''' </summary>
        Private Const BY_TASK_ONLY As Integer = 1
        Private Const BY_TASK_SERVICE As Integer = 2
        Private Const BY_TASK_PERSON As Integer = 3
        Private Const BY_SERVICE_ONLY As Integer = 4
        Private Const BY_SEGMENT_SERVICE As Integer = 5
        Private Const BY_PROJECT_ONLY As Integer = 6
        Private Const BY_TITLE_ONLY As Integer = 7
        Private Const BY_SEGMENT_TITLE As Integer = 8
        Private Const ROUND_HOURS As Integer = 4
        Private Const ROUND_RATE As Integer = 5
        Private Const ROUND_QUANTITY As Integer = 5
        Private Const ROUND_MARKUP As Integer = 5

        Protected mlEstimateKey As Long
        Protected mlProjectKey As Long
        ''' <summary>
        ''' Lead, campaign and layout keys start at 0 and the lead subject and campaign name start
        ''' empty, unlike the other header fields, which start as Nothing.
        ''' </summary>
        Protected mlLeadKey As Long = 0
        Protected mlCampaignKey As Long = 0
        Protected msProjectNumber As String
        Protected msLeadSubject As String = ""
        Protected msCampaignID As String
        Protected msCampaignName As String = ""
        Protected msProjectName As String
        Protected msClientName As String
        Protected msClientProjectNumber As String
        Protected msEstimateName As String
        Protected msEstimateNumber As String
        Protected mdteDateAdded As String
        Protected msEstDescription As String
        Protected mlInternalApprover As Long
        Protected msInternalApproverName As String
        Protected mlExternalApprover As Long
        Protected msExternalApproverName As String
        Protected msInternalComments As String
        Protected msExternalComments As String
        Protected msInternalSubmitComments As String
        Protected mlApprovedQty As Long
        Protected msExpense1 As String
        Protected msExpense2 As String
        Protected msExpense3 As String
        Protected msExpense4 As String
        Protected msExpense5 As String
        Protected msExpense6 As String
        Protected miShowApprovedQty As Integer
        Protected msApprovedQtyDD As String
        Protected miChangeOrder As Integer
        Protected miMultipleQty As Int16
        Protected mcTotal As Double
        Protected mbMobile As Boolean
        Protected mbClientLogin As Boolean
        Protected mlLayoutKey As Long = 0
        ''' <summary>
        ''' One serializer is created with each Estimate instance and kept for that instance's
        ''' lifetime.
        ''' </summary>
        Dim jsonSer As New WJsonSerializer

        ''' <summary>
        ''' The parameterless constructor always sets _forAPI to False; the overload below stores
        ''' whatever value the caller passes.
        ''' </summary>
        Public Sub New()
            _forAPI = False
        End Sub
        Public Sub New(forAPI As Object)
            _forAPI = forAPI
        End Sub
        ''' <summary>
        ''' Sends the "estimateUpdated" real-time notification for the current company and logged-in
        ''' user, carrying the key and the deleted flag. Only when isDeleted is True is the
        ''' estimate's approval notification status then set to "deleted", after the real-time
        ''' message has gone out.
        ''' </summary>
        Private Sub estimateUpdatedRTN(estimateKey As Long, Optional isDeleted As Boolean = False)
            Dim oUtilities As New Utilities()
            Dim data As New ASObject
            data("estimateKey") = estimateKey
            data("isDeleted") = isDeleted
            oUtilities.realTimeNotification(Me.companyKey, Me.loggedUserKey, "estimateUpdated", data)

            If isDeleted Then
                oUtilities.notificationApprovalStatusUpdate(companyKey, loggedUserKey, Utilities.NotificationType.ESTIMATE, estimateKey, "deleted")
            End If
        End Sub
        ''' <summary>
        ''' Returns defaults for a new-estimate form: client, project or campaign identity, the
        ''' approver chosen by preference, and flags read from existing estimate details. It only
        ''' reads data and saves nothing.
        ''' </summary>
        Public Function loadAddModule(ByVal request As ASObject) As ASObject
            ' When initRequest fails, the response it already prepared is returned unchanged.
            If Not Me.initRequest(request) Then Return response
            If Not hasRight("prjeditestimate") Then Return setResponseAccessDenied()

            Dim errors As String = ""
            ' These preferences end up under data("init")("prefs"), where the approver selection
            ' below reads them, so this packageSetup call must run before that code.
            Dim packagePrefs As String = "Customizations,DefaultEstType,UseBillingTitles,DefaultEstimateApprover,DefaultEstimateApproverKey,EstimateInternalApprovalDays,EstimateExternalApprovalDays,DefaultCampaignEstType,ExcludeExternalApprover"

            Me.packageSetup(data, "", errors, packagePrefs, "estimateAdd|estimateList")
            ' Lower-casing lets "tProject", "Project" and similar spellings all match the entity
            ' checks below.
            Dim sEntity As String = OverrideBlank(parms("Entity"), "").ToLower
            ' A blank or missing EntityKey becomes 0, which skips both entity lookups and leaves
            ' every key and name at its empty default.
            Dim lEntityKey As Long = OverrideBlank(parms("EntityKey"), 0, "")
            Dim lClientKey As Long = 0
            Dim lTemplateKey As Long = 0
            Dim lProjectKey As Long = 0
            Dim sProjectNumber As String = ""
            Dim sProjectName As String = ""
            Dim lCampaignKey As Long = 0
            Dim sCampaignID As String = ""
            Dim sCampaignName As String = ""
            Dim lProjectManager As Long = 0
            Dim lBillingMngr As Long = 0
            Dim lInternalApprover As Long = 0
            Dim lExternalApprover As Long = 0
            Dim sInternalApproverName As String = ""
            Dim sExternalApproverName As String = ""
            ' These three Long locals are not initialised explicitly, so they start at 0 and stay
            ' 0 unless a lookup below fills them.
            Dim lOpportunityEntity As Long
            Dim lPlanningProject As Long
            Dim sii As Long


            ' Project path. The first call reads the project's own fields; the second reads
            ' estimate-level details with EstimateKey 0 and AllDetails -1. When either call
            ' returns no row, its values simply keep their defaults.
            If sEntity = "tproject" Or sEntity = "project" Then
                If lEntityKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@ProjectKey", SqlDbType.Int, 16, lEntityKey)
                    Dim drProject As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetMinimal")
                    If db.Populated Then
                        lProjectKey = lEntityKey
                        lClientKey = OverrideNull(drProject("ClientKey"), 0)
                        sProjectNumber = OverrideNull(drProject("ProjectNumber"), "")
                        sProjectName = OverrideNull(drProject("ProjectName"), "")
                        lTemplateKey = OverrideNull(drProject("Template"), 0)
                        lProjectManager = OverrideNull(drProject("ProjectManager"), 0)
                        lBillingMngr = OverrideNull(drProject("BillingManagerKey"), 0)
                    End If

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, 0)
                    db.AddParameter("@ProjectKey", SqlDbType.Int, 16, lEntityKey)
                    db.AddParameter("@CampaignKey", SqlDbType.Int, 16, 0)
                    db.AddParameter("@LeadKey", SqlDbType.Int, 16, 0)
                    db.AddParameter("@AllDetails", SqlDbType.Int, 16, -1)
                    Dim dr As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptEstimateGetAllDetails")
                    If db.Populated Then
                        lInternalApprover = OverrideNull(dr("InternalApprover"), 0)
                        sInternalApproverName = OverrideNull(dr("InternalApproverName"), "")
                        lOpportunityEntity = OverrideNull(dr("OpportunityEntity"), 0)
                        lPlanningProject = OverrideNull(dr("PlanningProject"), 0)
                        ' The ShowTitles column is returned to the client under the key
                        ' "ShowTitle".
                        sii = OverrideNull(dr("ShowTitles"), 0)
                    End If
                End If
            End If

            ' Campaign path. PlanningProject, ShowTitles, project manager and billing manager are
            ' not read here, so they stay 0 for campaigns and approver modes 3 and 4 fall back to
            ' the current user.
            If sEntity = "tcampaign" Or sEntity = "campaign" Then
                If lEntityKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@CampaignKey", SqlDbType.Int, 16, lEntityKey)
                    Dim drCampaign As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptCampaignGet")
                    If db.Populated Then
                        lCampaignKey = lEntityKey
                        lClientKey = OverrideNull(drCampaign("ClientKey"), 0)
                        sCampaignID = OverrideNull(drCampaign("CampaignID"), "")
                        sCampaignName = OverrideNull(drCampaign("CampaignName"), "")
                    End If

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    db.AddParameter("@EstimateKey", SqlDbType.Int, 16, 0)
                    db.AddParameter("@ProjectKey", SqlDbType.Int, 16, 0)
                    db.AddParameter("@CampaignKey", SqlDbType.Int, 16, lEntityKey)
                    db.AddParameter("@LeadKey", SqlDbType.Int, 16, 0)
                    db.AddParameter("@AllDetails", SqlDbType.Int, 16, -1)
                    Dim dr As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptEstimateGetAllDetails")
                    If db.Populated Then
                        lInternalApprover = OverrideNull(dr("InternalApprover"), 0)
                        sInternalApproverName = OverrideNull(dr("InternalApproverName"), "")
                        lOpportunityEntity = OverrideNull(dr("OpportunityEntity"), 0)
                    End If
                End If
            End If

            ' defaults DefaultEstimateApprover 0=User, 1=previously chosen internal approver
            Dim lDefaultEstimateApprover As Long = OverrideBlank(data("init")("prefs")("DefaultEstimateApprover"), 1, "")
            ' A blank DefaultEstimateApprover preference is treated as 1. Mode 0 always replaces
            ' any approver found above with the current user.
            If lDefaultEstimateApprover = 0 Then
                lInternalApprover = userKey
                Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(userKey)
                If db.Populated Then
                    sInternalApproverName = OverrideNull(drUser("UserName"), "")
                End If
            End If
            ' Mode 1 keeps the approver read from existing estimate details. For example, a
            ' project whose details return InternalApprover 0 gets the current user instead.
            If lDefaultEstimateApprover = 1 And OverrideBlank(lInternalApprover, 0, "") = 0 Then
                lInternalApprover = userKey
                Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(userKey)
                If db.Populated Then
                    sInternalApproverName = OverrideNull(drUser("UserName"), "")
                End If
            End If
            ' Mode 2 uses the fixed DefaultEstimateApproverKey preference, which falls back to 1
            ' when blank. The approver changes only when that user's row is found; otherwise the
            ' value looked up earlier stays.
            If lDefaultEstimateApprover = 2 Then
                Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(OverrideBlank(data("init")("prefs")("DefaultEstimateApproverKey"), 1, ""))
                If db.Populated Then
                    lInternalApprover = OverrideBlank(data("init")("prefs")("DefaultEstimateApproverKey"), 1, "")
                    sInternalApproverName = OverrideNull(drUser("UserName"), "")
                End If
            End If
            ' Mode 3 prefers the project manager. A manager key of 0, which is always the case for
            ' campaigns, selects the current user. Preference values outside 0 to 4 leave the
            ' looked-up approver untouched.
            If lDefaultEstimateApprover = 3 Then
                If lProjectManager > 0 Then
                    Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(lProjectManager)
                    If db.Populated Then
                        lInternalApprover = lProjectManager
                        sInternalApproverName = OverrideNull(drUser("UserName"), "")
                    End If
                Else
                    lInternalApprover = userKey
                    Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(userKey)
                    If db.Populated Then
                        sInternalApproverName = OverrideNull(drUser("UserName"), "")
                    End If
                End If
            End If
            ' Mode 4 follows the same pattern as mode 3, using the project's billing manager in
            ' place of the project manager.
            If lDefaultEstimateApprover = 4 Then
                If lBillingMngr > 0 Then
                    Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(lBillingMngr)
                    If db.Populated Then
                        lInternalApprover = lBillingMngr
                        sInternalApproverName = OverrideNull(drUser("UserName"), "")
                    End If
                Else
                    lInternalApprover = userKey
                    Dim drUser As DataRow = MELVOTRO.Utilities.GetUserRow(userKey)
                    If db.Populated Then
                        sInternalApproverName = OverrideNull(drUser("UserName"), "")
                    End If
                End If
            End If


            ' All keys are added on every call, even when no entity was found, so the client
            ' always receives the full set with 0 or empty values.
            data.Add("ClientKey", lClientKey)
            data.Add("ProjectKey", lProjectKey)
            data.Add("ProjectNumber", sProjectNumber)
            data.Add("ProjectName", sProjectName)
            data.Add("Template", lTemplateKey)
            data.Add("CampaignKey", lCampaignKey)
            data.Add("CampaignID", sCampaignID)
            data.Add("CampaignName", sCampaignName)
            data.Add("Entity", sEntity)
            data.Add("InternalApprover", lInternalApprover)
            data.Add("InternalApproverName", sInternalApproverName)
            data.Add("OpportunityEntity", lOpportunityEntity)
            data.Add("PlanningProject", lPlanningProject)
            data.Add("ShowTitle", sii)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns only the package setup and the approval and rejection comment preferences; it
        ''' loads no estimate data.
        ''' </summary>
        Public Function loadModule(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            If Not hasRight("prjeditestimate") Then Return setResponseAccessDenied()

            Dim packagePrefs As String = "UseApprovalComments,RequireApprovalComments,UseRejectComments,RequireRejectComments"
            Me.packageSetup(data, "", "prjeditestimate", packagePrefs)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Each criterion is independent, so one call can return up to four tables. A table appears
        ''' only when its criterion is requested: non-empty search text, or a flag equal to 1.
        ''' </summary>
        Public Function getList(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response

            If Not hasRight("prjeditestimate") Then Return setResponseAccessDenied()

            Dim criteria As ASObject = parms("criteriaOptions")
            Dim searchText As String = OverrideBlank(criteria("searchText"))
            Dim notSentForApproval As Integer = OverrideBlank(criteria("notSentForApproval"), 0, "")
            Dim approvedInternally As Integer = OverrideBlank(criteria("approvedInternally"), 0, "")
            Dim recentlyApproved As Integer = OverrideBlank(criteria("recentlyApproved"), 0, "")

            Me.packageSetup(data, "", "prjeditestimate")

            If searchText.Length > 0 Then
                ' Each block reassigns the shared dt field before passing it to addTable, so the
                ' blocks run one after another and each table comes from its own query.
                dt = searchEstimates(searchText, userKey, 0, 0, 0)
                Me.addTable(dt, "searchResults")
            End If

            If notSentForApproval = 1 Then
                dt = searchEstimates("", userKey, 1, 0, 0)
                Me.addTable(dt, "notSentForApproval")
            End If

            If approvedInternally = 1 Then
                dt = searchEstimates("", userKey, 0, 1, 0)
                Me.addTable(dt, "approvedInternally")
            End If

            If recentlyApproved = 1 Then
                dt = searchEstimates("", userKey, 0, 0, 1)
                Me.addTable(dt, "recentlyApproved")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Runs the shared listing procedure for the current company with the search text and the
        ''' three mode flags. Callers set exactly one flag to 1, or use search text with all flags
        ''' 0, to pick the kind of list.
        ''' </summary>
        Private Function searchEstimates(
            ByVal SearchText As String, ByVal UserKey As Long, ByVal getNotSent As Integer, ByVal getApprovedInternally As Integer, ByVal getRecentlyApproved As Integer) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Search", DBValue(SearchText))
            db.AddParameter("@UserKey", DBValue(UserKey))
            db.AddParameter("@GetNotSent", getNotSent)
            db.AddParameter("@GetApprovedInternally", getApprovedInternally)
            db.AddParameter("@GetRecentlyApproved", getRecentlyApproved)
            dt = db.ExecuteDataTable("sptEstimateGetAppList")
            Return dt
        End Function
        ''' <summary>
        ''' Returns the spec sheet links for one estimate. The entity name is fixed to "tEstimate",
        ''' so only estimate links are listed.
        ''' </summary>
        Public Function getSpecSheets(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response

            Dim estimateKey As Long = OverrideBlank(parms("EntityKey"), 0, "")

            db.RemoveParameters()
            db.AddParameter("@EntityKey", estimateKey)
            db.AddParameter("@Entity", "tEstimate")
            Me.addTable(db.ExecuteDataTable("sptSpecSheetLinkGetList"), "specs")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists spec sheets for any entity name and key supplied by the client. The
        ''' "specifications" table is added only when rows come back, so the client must handle its
        ''' absence.
        ''' </summary>
        Public Function getSpecList(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            Dim sEntity As String = OverrideBlank(parms("entity"), "")
            Dim lEntityKey As Long = OverrideBlank(parms("entityKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@Entity", sEntity)
            db.AddParameter("@EntityKey", lEntityKey)
            dt = db.ExecuteDataTable("sptSpecSheetGetList")
            If db.Populated Then
                Me.addTable(dt, "specifications")
            End If

            ' The end time is recorded just before the response is built, so it includes the query
            ' time.
            setEndTime()
            Return setResponse()
        End Function
        ''' <summary>
        ''' Links each spec sheet in a pipe-separated key list to the estimate, after checking
        ''' access to that estimate. For "12||15", Split yields "12", "" and "15"; the blank becomes
        ''' 0 and is skipped, so sheets 12 and 15 are linked.
        ''' </summary>
        Public Function linkSpecSheets(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            Dim keysStr As String = OverrideBlank(parms("selectedKeys"), "")
            Dim lEntityKey As Long = OverrideBlank(parms("estimateKey"), 0, "")
            If Not checkAccess("tEstimate", lEntityKey) Then Return setResponseAccessDenied()
            ' An empty keysStr gives a one-element array holding "", which becomes 0 and is
            ' skipped, so nothing is linked.
            Dim keys() As String = Split(keysStr, "|")
            Dim ii As Object
            Dim specSheetKey As Long
            For ii = LBound(keys) To UBound(keys)
                specSheetKey = OverrideBlank(keys(ii), 0, "")
                If specSheetKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@Entity", "tEstimate")
                    db.AddParameter("@EntityKey", lEntityKey)
                    db.AddParameter("@SpecSheetKey", specSheetKey)
                    ' Deleting any existing link before inserting means that submitting an
                    ' already-linked sheet leaves a single link instead of a duplicate.
                    db.ExecNonQuery("sptSpecSheetLinkDelete")
                    db.RemoveParameters()
                    db.AddParameter("@SpecSheetKey", SqlDbType.Int, specSheetKey)
                    db.AddParameter("@Entity", "tEstimate")
                    db.AddParameter("@EntityKey", lEntityKey)
                    db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    ' The insert procedure reports the new link's identity through this output
                    ' parameter; the value is not read afterwards.
                    db.AddIdentity("@oIdentity")
                    db.ExecNonQuery("sptSpecSheetLinkInsert")
                End If
            Next ii
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns one spec sheet as an object, with its custom fields attached under "CF". The
        ''' fields are loaded from the row's FieldSetKey and its CustomFieldKey, which becomes 0
        ''' when null.
        ''' </summary>
        Public Function getSpecSheetDetail(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            Dim lSpecKey As Long = OverrideBlank(parms("specSheetKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@SpecSheetKey", lSpecKey)
            Dim dr As DataRow = db.ExecuteDataRow("sptSpecSheetGet")
            Dim oCFManager As New GALTEVIO.Framework.CFManager
            Dim oCustomFields As New ArrayList
            Dim aso As New ASObject
            ' The ASObject created just above is replaced here by the one built from the data row.
            aso = getASObjectFromDataRow(dr)
            aso("CF") = oCFManager.loadCF(dr("FieldSetKey"), OverrideNull(dr("CustomFieldKey"), 0), False, CType(userKey, Integer), "", False)

            data("spec") = aso
            Return setResponse()
        End Function
        ''' <summary>
        ''' Removes one spec sheet link from an estimate. Access to the estimate is checked before
        ''' anything is deleted, and the entity name is fixed to "tEstimate".
        ''' </summary>
        Public Function deleteSpecSheetLink(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            Dim lEntityKey As Long = OverrideBlank(parms("estimateKey"), 0, "")
            If Not checkAccess("tEstimate", lEntityKey) Then Return setResponseAccessDenied()
            Dim specSheetKey As Long = OverrideBlank(parms("specSheetKey"), 0, "")

            db.RemoveParameters()
            db.AddParameter("@Entity", "tEstimate")
            db.AddParameter("@EntityKey", lEntityKey)
            db.AddParameter("@SpecSheetKey", specSheetKey)
            db.ExecNonQuery("sptSpecSheetLinkDelete")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Public entry point that checks access to the client company in EntityKey, loads settings
        ''' and preferences, then fills the "estimates" table through the private overload below.
        ''' </summary>
        Public Function getEstimates(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request) Then Return response
            Dim clientKey As Long = OverrideBlank(parms("EntityKey"), 0, "")

            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

            Dim packagePrefs As String
            packagePrefs = "Customizations,DefaultEstType,UseBillingTitles"
            Me.packageSetup(data, "", "adminUserSettings", packagePrefs, "connectionsEstimates")
            dt = getEstimates(clientKey)
            addTable(dt, "estimates")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Overload resolved by its Long parameter. It returns the estimate listing for one client,
        ''' filtered by the current company and user.
        ''' </summary>
        Private Function getEstimates(ByVal clientKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ClientKey", clientKey)
            dt = db.ExecuteDataTable("sptEstimateGetClientListing")
            Return dt
        End Function
    End Class
End Namespace
#End If
