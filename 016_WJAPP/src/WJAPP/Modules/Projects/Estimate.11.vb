' Server handlers for a remoting client: each public function takes an ASObject request, calls
' initRequest first and returns its prepared response if that fails, then reads arguments from
' parms, runs stored procedures or SQL through the shared d data object, places results in data,
' and returns setResponse(). updateEstimateSettingsData is the one write path: it saves the
' estimate header, can replace the notification list, flags tax-relevant changes, and may send the
' estimate back for internal approval. The other functions are read-only lookups that supply
' default values for the estimate form.
#Region " Imports "

Imports System
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Projects

  Partial Public Class Estimate
    Inherits GALTEVIO.Framework.TransactionEntryBase

#Region " Class Member Declarations "

#End Region

    ''' <summary>
    ''' Loads the stored estimate for comparison, saves the client's fields from parms!estimate
    ''' through sptEstimateUpdate, then optionally rewrites tEstimateNotify and resets internal
    ''' approval. The caller must hold the prjeditestimate right on this estimate.
    ''' </summary>
    Public Function updateEstimateSettingsData(ByVal request As ASObject) As ASObject

      ' When initRequest fails, response has already been filled in, so it is returned as is.
      If Not initRequest(request, True, False) Then Return response
      Dim avalaraEnabled As Int64
      Dim estimate As ASObject
      Dim addendum As ASObject
      Dim notify As Array
      Dim SaveNotify As Int64
      Dim bReApprove As Boolean

      ' estimateKey is a class-level member rather than a local, and a blank value becomes 0;
      ' checkAccess and every later query in this function read it.
      estimateKey = OverrideBlank(parms!EstimateKey, 0, "")

      If Not checkAccess("tEstimate", estimateKey, "prjeditestimate", True, False, False, "") Then Return setResponseAccessDenied()
      ' Any non-zero preference enables the checks at the end, because And with a Boolean True
      ' (-1) returns the Int64 value unchanged.
      avalaraEnabled = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

      ' The snapshot must be taken before sptEstimateUpdate runs, so that the comparisons after
      ' the update still see the old AddressKey and ApprovedQty.
      estimate = util.getASObjectFromDataRow(f.GetEstimateRow(estimateKey), False)
      addendum = parms!estimate
      notify = parms!notify
      ' SaveNotify defaults to 1, so the notification list is replaced unless the client
      ' explicitly sends 0.
      SaveNotify = OverrideBlank(parms!SaveNotify, 1, "")
      bReApprove = False

      Dim sEstimateDate As String = Now.ToShortDateString
      Dim sDeliveryDate As String = Now.ToShortDateString
      Dim InternalApproverName As String
      Dim ExternalApproverName As String
      Dim EstimateNumber As String
      Dim EstimateName As String
      Dim EstDescription As String
      Dim Revision As Int64
      Dim EstType As Integer
      Dim EstimateTemplateKey As Int64
      Dim PrimaryContactKey As Int64
      Dim AddressKey As Int64
      Dim SalesTaxKey As Int64
      Dim SalesTax2Key As Int64
      Dim LaborTaxable As Int16
      Dim ChangeOrder As Int16

      Dim InternalApprover As Int64
      Dim ExternalApprover As Int64
      Dim InternalComments As String
      Dim ExternalComments As String
      Dim InternalStatus As Integer
      Dim ExternalStatus As Integer
      Dim InternalDueDate As String
      Dim ExternalDueDate As String
      Dim MultipleQty As Int16
      Dim ApprovedQty As Int64
      Dim Contingency As Double
      Dim UserDefined1 As String
      Dim UserDefined2 As String
      Dim UserDefined3 As String
      Dim UserDefined4 As String
      Dim UserDefined5 As String
      Dim UserDefined6 As String
      Dim UserDefined7 As String
      Dim UserDefined8 As String
      Dim UserDefined9 As String
      Dim UserDefined10 As String
      Dim Expense1 As String
      Dim Expense2 As String
      Dim Expense3 As String
      Dim Expense4 As String
      Dim Expense5 As String
      Dim Expense6 As String
      Dim LayoutKey As Int64
      Dim UseRateLevel As Integer
      Dim IncludeInForecast As Integer
      Dim UseTitle As Integer
      Dim HideZeroAmountServices As Integer
      Dim EnteredBy As Int64

      InternalApproverName = OverrideBlank(addendum!InternalApproverName, "")
      ExternalApproverName = OverrideBlank(addendum!ExternalApproverName, "")
      EstimateName = OverrideBlank(addendum!EstimateName, "")
      EstimateNumber = OverrideBlank(addendum!EstimateNumber, "")
      ' Client date strings go through util.ToSystemDate before they are sent as SmallDateTime
      ' parameters; the due dates below are handled the same way.
      sEstimateDate = util.ToSystemDate(CStr(addendum!EstimateDate), "", -1)
      sDeliveryDate = util.ToSystemDate(CStr(addendum!DeliveryDate), "", -1)
      Revision = OverrideBlank(addendum!Revision, 0, "")
      EstType = OverrideBlank(addendum!EstType, 0, "")
      EstDescription = OverrideBlank(addendum!EstDescription, "")
      EstimateTemplateKey = OverrideBlank(addendum!EstimateTemplateKey, 0, "")
      PrimaryContactKey = OverrideBlank(addendum!PrimaryContactKey, 0, "")
      AddressKey = OverrideBlank(addendum!AddressKey, 0, "")
      SalesTaxKey = OverrideBlank(addendum!SalesTaxKey, 0, "")
      SalesTax2Key = OverrideBlank(addendum!SalesTax2Key, 0, "")
      LaborTaxable = OverrideBlank(addendum!LaborTaxable, 0, "")
      ChangeOrder = OverrideBlank(addendum!ChangeOrder, 0, "")

      InternalApprover = OverrideBlank(addendum!InternalApprover, 0, "")
      ExternalApprover = OverrideBlank(addendum!ExternalApprover, 0, "")
      InternalComments = OverrideBlank(addendum!InternalComments, "")
      ExternalComments = OverrideBlank(addendum!ExternalComments, "")
      ' Both statuses default to 1 when blank; an internal status of 2 is the value the
      ' re-approval test below looks for.
      InternalStatus = OverrideBlank(addendum!InternalStatus, 1, "")
      ExternalStatus = OverrideBlank(addendum!ExternalStatus, 1, "")
      InternalDueDate = util.ToSystemDate(CStr(addendum!InternalDueDate), "", -1)
      ExternalDueDate = util.ToSystemDate(CStr(addendum!ExternalDueDate), "", -1)
      MultipleQty = OverrideBlank(addendum!MultipleQty, 0, "")
      ' ApprovedQty defaults to 1, and that value decides the Expense1 default below.
      ApprovedQty = OverrideBlank(addendum!ApprovedQty, 1, "")
      Contingency = OverrideBlank(addendum!Contingency, 0.0, "", 2)
      UserDefined1 = OverrideBlank(addendum!UserDefined1)
      UserDefined2 = OverrideBlank(addendum!UserDefined2)
      UserDefined3 = OverrideBlank(addendum!UserDefined3)
      UserDefined4 = OverrideBlank(addendum!UserDefined4)
      UserDefined5 = OverrideBlank(addendum!UserDefined5)
      UserDefined6 = OverrideBlank(addendum!UserDefined6)
      UserDefined7 = OverrideBlank(addendum!UserDefined7)
      UserDefined8 = OverrideBlank(addendum!UserDefined8)
      UserDefined9 = OverrideBlank(addendum!UserDefined9)
      UserDefined10 = OverrideBlank(addendum!UserDefined10)

      ' With ApprovedQty 1, a blank Expense1 becomes "Option1"; with ApprovedQty 2, a blank
      ' Expense1 stays "".
      If ApprovedQty = 1 Then
        Expense1 = OverrideBlank(addendum!Expense1, "Option1")
      Else
        Expense1 = OverrideBlank(addendum!Expense1, "")
      End If

      Expense2 = OverrideBlank(addendum!Expense2, "")
      Expense3 = OverrideBlank(addendum!Expense3, "")
      Expense4 = OverrideBlank(addendum!Expense4, "")
      Expense5 = OverrideBlank(addendum!Expense5, "")
      Expense6 = OverrideBlank(addendum!Expense6, "")
      LayoutKey = OverrideBlank(addendum!LayoutKey, 0, "")
      UseRateLevel = OverrideBlank(addendum!UseRateLevel, 0, "")
      IncludeInForecast = OverrideBlank(addendum!IncludeInForecast, 0, "")
      UseTitle = OverrideBlank(addendum!UseTitle, 0, "")
      HideZeroAmountServices = OverrideBlank(addendum!HideZeroAmountServices, 0, "")
      ' When the client sends no EnteredBy, the current user's key is recorded instead.
      EnteredBy = OverrideBlank(addendum!EnteredBy, userKey, "")

      '-- IF THE INT APPROVER CHANGES ON AN APPROVED ESTIMATE, THE STATUS IS SET TO NEEDS APPROVAL
      If estimateKey > 0 Then
        ' The approver is re-read from the database, not from the earlier snapshot. For example,
        ' with a stored approver of 15, an incoming approver of 22 and an incoming InternalStatus
        ' of 2, bReApprove becomes True. A new estimate (key 0) skips this check.
        Dim estRow As DataRow = f.GetEstimateRow(estimateKey)
        If OverrideBlank(estRow!InternalApprover, 0, "") <> InternalApprover And InternalStatus = 2 Then bReApprove = True
      End If

      ' d is shared by every call in this class, so parameters from any earlier command are
      ' cleared before this parameter list is built.
      d.RemoveParameters(False)
      d.AddParameter("@EstimateKey", SqlDbType.Int, 16, util.DBValue(estimateKey), 0, 0)
      d.AddParameter("@EstimateName", util.DBValue(EstimateName), 0, 0)
      d.AddParameter("@EstimateNumber", SqlDbType.VarChar, 50, util.DBValue(EstimateNumber), 0, 0)
      d.AddParameter("@EstimateDate", SqlDbType.SmallDateTime, 16, util.DBValue(sEstimateDate), 0, 0)
      d.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, 16, util.DBValue(sDeliveryDate), 0, 0)
      d.AddParameter("@Revision", SqlDbType.Int, 16, util.DBValue(Revision), 0, 0)
      d.AddParameter("@EstDescription", util.DBValue(EstDescription), 0, 0)
      d.AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, util.DBValue(EstimateTemplateKey), 0, 0)
      d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, util.DBValue(PrimaryContactKey, 0), 0, 0)
      d.AddParameter("@AddressKey", SqlDbType.Int, 16, util.DBValue(AddressKey, 0), 0, 0)
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, util.DBValue(SalesTaxKey), 0, 0)
      d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, util.DBValue(SalesTax2Key), 0, 0)
      d.AddParameter("@LaborTaxable", SqlDbType.TinyInt, 16, util.DBValue(LaborTaxable), 0, 0)
      d.AddParameterDec("@Contingency", util.DBValue(Contingency))
      d.AddParameter("@ChangeOrder", SqlDbType.TinyInt, 16, util.DBValue(ChangeOrder), 0, 0)
      d.AddParameter("@InternalApprover", SqlDbType.Int, 16, util.DBValue(InternalApprover), 0, 0)
      d.AddParameter("@InternalDueDate", SqlDbType.SmallDateTime, 16, util.DBValue(InternalDueDate), 0, 0)
      d.AddParameter("@ExternalApprover", SqlDbType.Int, 16, util.DBValue(ExternalApprover), 0, 0)
      d.AddParameter("@ExternalDueDate", SqlDbType.SmallDateTime, 16, util.DBValue(ExternalDueDate), 0, 0)
      d.AddParameter("@MultipleQty", SqlDbType.TinyInt, 16, util.DBValue(MultipleQty), 0, 0)
      d.AddParameter("@ApprovedQty", SqlDbType.SmallInt, 16, util.DBValue(ApprovedQty), 0, 0)
      d.AddParameter("@Expense1", SqlDbType.VarChar, 100, util.DBValue(Expense1), 0, 0)
      d.AddParameter("@Expense2", SqlDbType.VarChar, 100, util.DBValue(Expense2), 0, 0)
      d.AddParameter("@Expense3", SqlDbType.VarChar, 100, util.DBValue(Expense3), 0, 0)
      d.AddParameter("@Expense4", SqlDbType.VarChar, 100, util.DBValue(Expense4), 0, 0)
      d.AddParameter("@Expense5", SqlDbType.VarChar, 100, util.DBValue(Expense5), 0, 0)
      d.AddParameter("@Expense6", SqlDbType.VarChar, 100, util.DBValue(Expense6), 0, 0)
      d.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, util.DBValue(UserDefined1), 0, 0)
      d.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, util.DBValue(UserDefined2), 0, 0)
      d.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, util.DBValue(UserDefined3), 0, 0)
      d.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, util.DBValue(UserDefined4), 0, 0)
      d.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, util.DBValue(UserDefined5), 0, 0)
      d.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, util.DBValue(UserDefined6), 0, 0)
      d.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, util.DBValue(UserDefined7), 0, 0)
      d.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, util.DBValue(UserDefined8), 0, 0)
      d.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, util.DBValue(UserDefined9), 0, 0)
      d.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, util.DBValue(UserDefined10), 0, 0)
      d.AddParameter("@LayoutKey", SqlDbType.Int, 16, util.DBValue(LayoutKey), 0, 0)
      ' These flag values and EnteredBy are passed directly, not wrapped in util.DBValue like the
      ' other parameters.
      d.AddParameter("@UseRateLevel", SqlDbType.TinyInt, 16, UseRateLevel, 0, 0)
      d.AddParameter("@IncludeInForecast", SqlDbType.TinyInt, 16, IncludeInForecast, 0, 0)
      d.AddParameter("@UseTitle", SqlDbType.TinyInt, 16, UseTitle, 0, 0)
      d.AddParameter("@HideZeroAmountServices", SqlDbType.TinyInt, 16, HideZeroAmountServices, 0, 0)
      d.AddParameter("@EnteredBy", SqlDbType.Int, 16, EnteredBy, 0, 0)
      d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, 16, util.DBValue(addendum!PurchaseOrderTypeKey, 0), 0, 0)
      d.ExecNonQuery("sptEstimateUpdate")

      ' A negative procedure result is reported as an error code 100 lower, for example -1 becomes
      ' "-101". The steps below still run after an error.
      If d.ReturnValue < 0 Then appendError(CStr(d.ReturnValue - 100), "row", "", "")

      ' The old row value is compared with the value just saved. The first match adds the key with
      ' data.Add; the second check assigns through the indexer, so it sets the flag whether or not
      ' the first check already did.
      If avalaraEnabled And OverrideBlank(estimate!AddressKey, 0, "") <> OverrideBlank(AddressKey) Then
        data.Add("avalaraDataUpdated", True)
      End If
      If avalaraEnabled And OverrideBlank(estimate!ApprovedQty, 0, "") <> OverrideBlank(ApprovedQty) Then
        data("avalaraDataUpdated") = True
      End If

      ' The key is a number, so it is concatenated directly into the SQL text; the same variable
      ' is reused later for the approval reset.
      Dim DeleteStatement As String = "delete tEstimateNotify where EstimateKey = " & estimateKey
      ' The list is replaced, not merged: every existing row for the estimate is deleted, then one
      ' row is inserted per entry in notify. An empty notify array therefore clears the list.
      If SaveNotify = 1 Then

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, DeleteStatement, True)

        For Each user As ASObject In notify
          d.RemoveParameters(False)
          d.AddParameter("@EstimateKey", estimateKey, 0, 0)
          ' Each entry contributes only its UserKey, and a blank value becomes 0.
          d.AddParameter("@UserKey", OverrideBlank(user!UserKey, 0, ""), 0, 0)
          d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateNotifyInsert", True)
        Next
      End If

      ' This must run after sptEstimateUpdate, which has just written the incoming InternalStatus
      ' of 2. Running it earlier would let that save undo the reset back to status 1 with a
      ' cleared due date and approval.
      If bReApprove Then
        DeleteStatement = "Update tEstimate set InternalStatus = 1, InternalDueDate = NULL,  InternalApproval = null where EstimateKey = " & estimateKey
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, DeleteStatement, True)
      End If

      Return setResponse()
    End Function

    ''' <summary>
    ''' Reads ProjectKey from the nested parms!data object, not from parms directly, and returns the
    ''' sptProjectGetMinimal result under "project".
    ''' </summary>
    Public Function getProjectDefaults(ByVal request As ASObject) As ASObject

      If Not initRequest(request, True, False) Then Return response

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(parms!data("ProjectKey"), 0, ""), 0, 0)
      data("project") = d.ExecuteASObject("sptProjectGetMinimal")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Same pattern as getProjectDefaults: CampaignKey comes from parms!data, and the
    ''' sptCampaignGet result goes under "campaign".
    ''' </summary>
    Public Function getCampaignDefaults(ByVal request As ASObject) As ASObject

      If Not initRequest(request, True, False) Then Return response

      d.RemoveParameters(False)
      d.AddParameter("@CampaignKey", SqlDbType.Int, 16, OverrideBlank(parms!data("CampaignKey"), 0, ""), 0, 0)
      data("campaign") = d.ExecuteASObject("sptCampaignGet")

      Return setResponse()
    End Function

    Public Function getVendorDefaults(ByVal request As ASObject) As ASObject

      If Not initRequest(request, True, False) Then Return response

      Dim sql As String = "select CurrencyID from tCompany (nolock) where CompanyKey = @CompanyKey"

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, OverrideBlank(parms!VendorKey, 0, ""), 0, 0)
      data("vendor") = d.ExecuteASObject(CommandType.Text, sql, "")

      Return setResponse()
    End Function

    ''' <summary>
    ''' Works out the default internal approver for an estimate that is not yet saved. EstimateKey
    ''' is 0, the project, campaign and lead keys come from the client, and AllDetails is -1. The
    ''' result is 0 and "" when no row comes back.
    ''' </summary>
    Public Function getInternalApprover(ByVal request As ASObject) As ASObject

      If Not initRequest(request, True, False) Then Return response

      Dim InternalApprover As Int64 = 0
      Dim InternalApproverName As String = ""

      ' Assigns the class-level estimate member; it is not a local variable in this function.
      estimate = parms!estimate

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
      d.AddParameter("@EstimateKey", SqlDbType.Int, 16, 0, 0, 0)
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(estimate!ProjectKey, 0, ""), 0, 0)
      d.AddParameter("@CampaignKey", SqlDbType.Int, 16, OverrideBlank(estimate!CampaignKey, 0, ""), 0, 0)
      d.AddParameter("@LeadKey", SqlDbType.Int, 16, OverrideBlank(estimate!LeadKey, 0, ""), 0, 0)
      d.AddParameter("@AllDetails", SqlDbType.Int, 16, -1, 0, 0)

      Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptEstimateGetAllDetails")
      ' dr is read only when d.Populated reports a row, so the defaults set above remain
      ' otherwise.
      If d.Populated Then
        InternalApprover = OverrideNull(dr!InternalApprover, 0)
        InternalApproverName = OverrideNull(dr!InternalApproverName, "")
      End If

      data.Add("InternalApprover", InternalApprover)
      data.Add("InternalApproverName", InternalApproverName)

      Return setResponse()
    End Function

    ''' <summary>
    ''' Passes the three keys, each 0 when blank, to the private overload and returns its rows as
    ''' the "addressList" table.
    ''' </summary>
    Public Function getAddressList(ByVal request As ASObject) As ASObject

      If Not initRequest(request, True, False) Then Return response

      addTable(getAddressList(OverrideBlank(parms!AddressKey, 0, ""),
      OverrideBlank(parms!ClientKey, 0, ""),
      OverrideBlank(parms!PrimaryContactKey, 0, "")), "addressList", "")
      Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the address drop-down for a client company. The primary contact is passed as a tUser
    ''' entity with the entity name Contact, and AddressKey goes through util.DBValue with 0.
    ''' </summary>
    Private Function getAddressList(ByVal AddressKey As Int64, ByVal ClientKey As Int64, ByVal PrimaryContactKey As Int64) As DataTable

      d.RemoveParameters(False)
      d.AddParameter("@AddressKey", util.DBValue(AddressKey, 0), 0, 0)
      d.AddParameter("@CompanyKey", ClientKey, 0, 0)
      d.AddParameter("@Entity", "tUser", 0, 0)
      d.AddParameter("@EntityName", "Contact", 0, 0)
      d.AddParameter("@EntityKey", util.DBValue(PrimaryContactKey, 0), 0, 0)
      Return d.ExecuteDataTable("sptAddressGetDDList")
    End Function

  End Class

End Namespace
