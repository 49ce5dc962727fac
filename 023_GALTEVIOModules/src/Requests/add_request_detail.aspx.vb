' Collects the header details of a new or existing request, saves them through stored procedures
' and sends the user on to the next step. These details are client, requester, notify email,
' subject, description, due date, campaign and custom fields. On first load Page_Load either fills
' defaults through ClearForm or loads a saved request with GetData, GetRequestDefInfo and LoadCF.
' On postback it reloads the definition, reads the form and custom fields, then calls Insert or
' Update, and each of these runs ValidateForm first. Hidden fields written at the end of Page_Load
' carry the definition key, add mode, request key and minimum days into the next postback.
' calcMinDate supplies the earliest allowed due date by counting weekdays that are not blackout
' dates.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.CommonFunctions.ListManager
Imports GALTEVIO.Framework.Controls


Namespace Requests
Partial Class add_request_detail
   Inherits GALTEVIO.Framework.ReportPage

   Protected mlRequestKey As Long
   Protected mlCompanyKey As Long
   Protected mlClientKey As Long
   Protected mlRequestDefKey As Long
   Protected mlCustomFieldKey As Long
   Protected msRequestID As String
   Protected miStatus As Integer
   Protected mlEnteredByKey As Long
   Protected msRequestedBy As String
   Protected msNotifyEmail As String
   Protected msSubject As String
   Protected msProjectDescription As String
   Protected mlClientProjectNumber As String
   Protected mdteDueDate As String
   ''' <summary>
   ''' When nonzero, GetRequestDefInfo leaves msProjectDescription alone instead of loading the
   ''' definition's default description.
   ''' </summary>
   Protected miPRData As Integer = 0
   Protected miRequireProjectName As Integer
   Protected miRequireProjectDescription As Integer
   Protected miDisplayProjectFields As Integer
   Protected miDisplayClientProjNbr As Integer
   Protected miUseDefaultNameAndEmail As Integer
   Protected msClientID As String

   ''' <summary>
   ''' Loaded from the request definition; LoadCF uses it only while mlCustomFieldKey is zero.
   ''' </summary>
   Dim mlFieldSetKey As Long
   ''' <summary>
   ''' Page_Load sets this to Nothing after rendering, so nothing may use it after RenderForInput in
   ''' the same request.
   ''' </summary>
   Dim moCF As New GALTEVIO.Framework.Controls.CustomFields
   ''' <summary>
   ''' msPrefix and mlNextNum come from GetRequestDefInfo and are passed unchanged to
   ''' sptRequestInsert.
   ''' </summary>
   Dim msPrefix As String
   Dim mlNextNum As Long
   Protected msCustomFields As String
   Protected msRequestName As String
   ''' <summary>
   ''' Spec count plus one for this detail step; a value of 1 means there are no spec pages, so Next
   ''' goes straight to the finish page.
   ''' </summary>
   Protected mlStepCount As Long
   Dim mlUserCompanyKey As Long
   ''' <summary>
   ''' When positive, the client is picked from the CompanyDD list of this company and its children;
   ''' when zero, a client ID is typed and checked with ValidClient.
   ''' </summary>
   Protected mlParentCompanyKey As Long
   ''' <summary>
   ''' Minimum number of business days between today and the due date; zero turns the check off.
   ''' </summary>
   Dim miMinDays As Integer
   Protected miDisplayCampaign As Integer
   Protected msCampaignID As String


   <DebuggerStepThrough()>
   Private Sub InitializeComponent()

   End Sub

   Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
   End Sub

   ''' <summary>
   ''' Runs on every request and decides client visibility before ClearForm and ReadForm, since both
   ''' branch on trClientID.Visible.
   ''' </summary>
   Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

      Dim drUser As DataRow

      UsingCalendar = True
      ClientVendorAllowed = True
      InitPage("client_pradd|pr_addrequests")
      moCF.Session = s

      ' Client-vendor users see the client selector only when their company has a parent company,
      ' and a missing user row hides it. Staff logins always see it.
      If s.ClientVendorLogin Then
         drUser = f.GetUserRow(s.UserKey)
         If IsNothing(drUser) Then
            trClientID.Visible = False
         Else
            mlUserCompanyKey = u.OverrideNull(drUser("CompanyKey"), 0)
            mlParentCompanyKey = f.GetParentCompanyKey(mlUserCompanyKey, True)
            If mlParentCompanyKey > 0 Then
               trClientID.Visible = True
            Else
               trClientID.Visible = False
            End If
         End If
      Else
         trClientID.Visible = True
      End If


      ' On postback mlRequestDefKey is replaced by the posted hidden field, so the query string
      ' value matters mainly on first load.
      mlRequestKey = u.OverrideBlank(QS("RequestKey", False), 0)
      mlRequestDefKey = u.OverrideBlank(QS("RequestDefKey", False), 0)
      miPRData = u.OverrideBlank(QS("PRData", False), 0)

      If IsPostBack = False Then

         ' With neither key the page cannot tell which request or definition to show.
         If mlRequestKey = 0 And mlRequestDefKey = 0 Then
            Response.Redirect("request.aspx")
         End If

         If mlRequestKey = 0 Then
            ClearForm()
            mbAddMode = True
         Else
            GetData()
            ' Because this runs after GetData, it replaces miDisplayClientProjNbr read from the
            ' request row with the definition's value. It also replaces msProjectDescription when
            ' PRData is 0.
            GetRequestDefInfo()
            LoadCF()
            mbAddMode = False
         End If

      Else

         ' The definition is reloaded before ReadForm so its flags are in place for validation:
         ' required name and description, MinDays, and step count. Reading the form afterwards
         ' lets the posted description win over the definition default.
         mlRequestDefKey = u.OverrideBlank(Request.Form("RequestDefKey"), 0)
         GetRequestDefInfo()
         ReadForm()
         LoadCF()

         ' Both branches save in the same way and differ only in where a successful save goes.
         Select Case msCommandButton
            Case "Next"

               ' save this data if we have a request key or add the main request record if not
               If mbAddMode Then
                  Insert()
               Else
                  Update()
               End If

               ' if no errors go to specs or finishing page
               If u.ErrorCount = 0 Then
                  ' Routing after a successful Next: the charge codes page if that customization
                  ' is on, otherwise finish for a single step, otherwise the first spec page.
                  If s.HasCustomization("chargecodes") Then
                     Response.Redirect(u.BuildLink("add_request_chargecodes.aspx", "RequestKey=" & mlRequestKey))
                  Else
                     If mlStepCount = 1 Then
                        Response.Redirect(u.BuildLink("add_request_finish.aspx", "RequestKey=" & mlRequestKey))
                     Else
                        Response.Redirect(u.BuildLink("add_request_spec.aspx", "RequestKey=" & mlRequestKey & "&DisplayOrder=1"))
                     End If
                  End If
               End If

            ' This path always goes to the first spec page, whatever the step count or
            ' customization.
            Case Else

               ' validations required so save this data if we have a request key or add the main request record if not
               If mbAddMode Then
                  Insert()
               Else
                  Update()
               End If

               ' if no errors go to specs page
               If u.ErrorCount = 0 Then
                  Response.Redirect(u.BuildLink("add_request_spec.aspx", "RequestKey=" & mlRequestKey & "&DisplayOrder=1"))
               End If

         End Select

      End If

      ' Reached only when no redirect happened, for example on first load or after failed
      ' validation, so the form is redrawn with the current values and errors.
      ctlFormButtons.AddButton("  Next  ")
      With ctlFormTabs
         .Theme = mlTheme
         If s.ClientVendorLogin Then
            .CCSection = CCSection.Client
         Else
            .CCSection = CCSection.Project
         End If

         .AddCrumb("New Request (" & msRequestName & ")")
      End With
      AddSecondButton()
      AddField("RequestDefKey", mlRequestDefKey)
      AddField("CustomFieldKey", mlCustomFieldKey)
      AddField("FieldSetKey", mlFieldSetKey)
      ' The next postback reads this to choose Insert or Update. After a successful Insert it is
      ' False and RequestKey holds the new key.
      AddField("AddMode", mbAddMode)
      AddField("RequestKey", mlRequestKey)
      AddField("MinDays", miMinDays)
      AddField("DisplayClientProjNbr", miDisplayClientProjNbr)
      If Not trClientID.Visible Then
         AddField("ClientKey", mlClientKey)
      End If
      ' Must run before moCF is released below.
      msCustomFields = moCF.RenderForInput

      ' clean up
      moCF = Nothing

   End Sub

   ''' <summary>
   ''' Fills defaults for a new request. It loads the definition and custom fields itself, because
   ''' the add path in Page_Load does not. GetData also calls it when the request is not found.
   ''' </summary>
   Private Sub ClearForm()

      ' set defaults for new request

      mlRequestKey = 0
      mlCompanyKey = 0
      If trClientID.Visible Then
         msClientID = ""
      Else
         mlClientKey = s.Session("ClientVendorKey", 0)
      End If

      mlRequestDefKey = u.OverrideBlank(QS("RequestDefKey", False), 0)

      GetRequestDefInfo()
      LoadCF()

      mlCustomFieldKey = 0
      msRequestID = Nothing
      miStatus = 0
      mlEnteredByKey = s.UserKey
      ' Defaults come from the login only when the definition flag is 1. With both names empty the
      ' result is a single space, length 1, which is cleared to empty.
      If miUseDefaultNameAndEmail = 1 Then
         msRequestedBy = s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName")
         If msRequestedBy.Length = 1 Then
            msRequestedBy = String.Empty
         End If
         msNotifyEmail = s.Session("LoggedEmail")
      End If

      'Added for SIR #25159
      If u.OverrideBlank(Request.QueryString("ClientID")).Length > 0 Then
         msClientID = Request.QueryString("ClientID")
         mlClientKey = f.ValidClient(s.CompanyKey, msClientID, eClientStatus.Active)
      Else
         mlClientKey = s.Session("ClientVendorKey", 0)
      End If

      ' Query string overrides for requester name and email are honoured only when the definition
      ' flag is 1.
      If (u.OverrideBlank(Request.QueryString("RequestedBy"))).Length > 0 And miUseDefaultNameAndEmail = 1 Then
         msRequestedBy = Request.QueryString("RequestedBy")
      End If

      If (u.OverrideBlank(Request.QueryString("RequestedByEmail"))).Length > 0 And miUseDefaultNameAndEmail = 1 Then
         msNotifyEmail = Request.QueryString("RequestedByEmail")
      End If
   End Sub

   ''' <summary>
   ''' Restores page state from the posted hidden fields and reads the user's input. AddMode
   ''' defaults to False when it is missing.
   ''' </summary>
   Private Sub ReadForm()
      GetButton("Save")

      mlRequestKey = u.OverrideBlank(Request.Form("RequestKey"), 0)
      mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
      mlCompanyKey = s.CompanyKey
      If trClientID.Visible Then
         ' A posted company key is kept only if it is among the companies returned for the parent.
         ' Otherwise it becomes 0, which ValidateForm reports as an unlinked login.
         If mlParentCompanyKey > 0 Then
            mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@ParentCompanyKey", mlParentCompanyKey)
            If d.ExecuteDataView("sptCompanyGetChildrenIncludeParent").Table.Select("CompanyKey = " & mlClientKey).Length = 0 Then mlClientKey = 0
         Else
            msClientID = u.OverrideBlank(Request.Form("ClientID"))
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, eClientStatus.Active)
         End If
      Else
         mlClientKey = s.Session("ClientVendorKey", 0)
      End If

      mlRequestDefKey = u.OverrideBlank(Request.Form("RequestDefKey"), 0)
      mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0)
      miStatus = u.OverrideBlank(Request.Form("Status"), 0)
      mlEnteredByKey = s.UserKey
      ' Request(key) searches the query string before the form, so a query string value with the
      ' same name takes precedence over the posted field.
      msRequestedBy = u.OverrideBlank(Request("RequestedBy"), "")
      msNotifyEmail = u.OverrideBlank(Request("NotifyEmail"), "")
      msSubject = u.OverrideBlank(Request("Subject"), "")
      mlClientProjectNumber = u.OverrideBlank(Request("ClientProjectNumber"), "")
      msProjectDescription = u.OverrideBlank(Request("ProjectDescription"), "")
      mdteDueDate = u.ToSystemDate(Request.Form("DueDate"), "The due date is not a valid date", -1)
      miMinDays = u.OverrideBlank(Request.Form("MinDays"), 0)
      msCampaignID = u.OverrideBlank(Request.Form("CampaignID"), "")

   End Sub

   ''' <summary>
   ''' Runs every check and collects all messages rather than stopping at the first. It returns True
   ''' only when u.ErrorCount is zero at the end.
   ''' </summary>
   Private Function ValidateForm() As Boolean

      Dim dteMinDaysOutDate As Date
      Dim dteDueDate As Date

      ' validations on add/update

      If trClientID.Visible And mlParentCompanyKey = 0 Then
         If msClientID.Length > 0 Then
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, eClientStatus.Active)
            If mlClientKey = 0 Then
               u.ErrorAdd("The selected " & s.LangS("Client") & " ID is invalid")
               AddScript("Client", "ClientLookup();")
            End If
         Else
            u.ErrorAdd("A " & s.LangS("Client") & " ID is required")
         End If
      Else
         If mlClientKey = 0 Then
            u.ErrorAdd("You can not add a request because your login has not been linked to a " & s.LangS("Client") & " in the system")
         End If
      End If

      u.Required(msRequestedBy, "The name of the person requesting the project is required")

      ' The email format is checked only when the required check returns True.
      If u.Required(msNotifyEmail, "An approval notification email address is required") Then
         u.ValidateEMail(msNotifyEmail, "The notification email is not a valid email address")
      End If

      If miRequireProjectName = 1 Then
         If msSubject.Length = 0 Then
            u.ErrorAdd("Project Name is Required")
         End If
      End If

      If miRequireProjectDescription = 1 Then
         If msProjectDescription.Length = 0 Then
            u.ErrorAdd("Project Description is Required")
         End If
      End If

      ' Calculate Minimum Days Out for Due Date 
      If miMinDays > 0 Then
         dteMinDaysOutDate = calcMinDate()
         dteDueDate = Today
         If mdteDueDate.Length > 0 Then
            dteDueDate = u.DBDateValue(mdteDueDate)
            If dteDueDate < dteMinDaysOutDate Then
               dteDueDate = dteMinDaysOutDate
               mdteDueDate = u.ToLocalDate(dteMinDaysOutDate)
               u.ErrorAdd("The Project Due Date must be a minimum of " + miMinDays.ToString + " business days out. The date has been adjusted to " + u.ToLocalDate(dteMinDaysOutDate))
            End If
         Else
            mdteDueDate = u.ToLocalDate(dteMinDaysOutDate)
         End If
      End If

      ' get and validate dynamic custom fields
      UpdateCF()

      If u.ErrorCount > 0 Then
         Return False
      Else
         Return True
      End If

   End Function

   Private Sub Cancel()
      Response.Redirect(msListingPage)
   End Sub

   ''' <summary>
   ''' Reloads the stored request, including values the procedures set such as RequestID. If no row
   ''' is found, the form is reset and the data errors are shown.
   ''' </summary>
   Private Sub GetData()
      d.RemoveParameters()
      d.AddParameter("@RequestKey", SqlDbType.Int, 16, mlRequestKey)

      row = d.ExecuteDataRow("sptRequestGet")
      If d.Populated Then
         mlRequestKey = u.OverrideNull(row("RequestKey"), 0)
         mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
         mlClientKey = u.OverrideNull(row("ClientKey"), 0)
         msClientID = u.OverrideNull(row("CustomerID"))
         mlRequestDefKey = u.OverrideNull(row("RequestDefKey"), 0)
         mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
         msRequestID = u.OverrideNull(row("RequestID"), "")
         miStatus = u.OverrideNull(row("Status"), 0)
         mlEnteredByKey = u.OverrideNull(row("EnteredByKey"), 0)
         msRequestedBy = u.OverrideNull(row("RequestedBy"), "")
         msNotifyEmail = u.OverrideNull(row("NotifyEmail"), "")
         msSubject = u.OverrideNull(row("Subject"), "")
         mlClientProjectNumber = u.OverrideNull(row("ClientProjectNumber"), "")
         msProjectDescription = u.OverrideNull(row("ProjectDescription"), "")
         mdteDueDate = u.OverrideNull(row("DueDate"), "")
         msCampaignID = u.OverrideNull(row("CampaignID"))
         miDisplayClientProjNbr = u.OverrideNull(row("DisplayClientProjNbr"), 0)
      Else
         ClearForm()
         msErrors = d.ErrorsHTML
      End If

   End Sub

   ''' <summary>
   ''' Saves only after validation passes. Either a data error or a negative return value counts as
   ''' failure, and on success the record is read back through GetData.
   ''' </summary>
   Private Sub Update()

      If ValidateForm() = True Then

         d.RemoveParameters()
         d.AddParameter("@RequestKey", SqlDbType.Int, 16, u.DBValue(mlRequestKey))
         d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
         d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
         d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey))
         d.AddParameter("@RequestedBy", SqlDbType.VarChar, 150, u.DBValue(msRequestedBy))
         d.AddParameter("@NotifyEmail", SqlDbType.VarChar, 100, u.DBValue(msNotifyEmail))
         d.AddParameter("@DateCompleted", SqlDbType.SmallDateTime, 16, DBNull.Value)
         d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject))
         d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, u.DBValue(mlClientProjectNumber))
         d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(mdteDueDate)))
         d.AddParameter("@ProjectDescription", SqlDbType.Text, Int32.MaxValue, u.DBValue(msProjectDescription))
         d.AddParameter("@CampaignID", SqlDbType.VarChar, 50, u.DBValue(msCampaignID))

         d.ExecNonQuery("sptRequestUpdate")
         If d.ErrorCount > 0 Or d.ReturnValue < 0 Then
            u.ErrorAdd("This value could not be updated")
         Else
            mbAddMode = False
            msStatus = "(Updated)"
            GetData()
         End If

      End If

   End Sub

   ''' <summary>
   ''' Passes the definition's prefix and next number, together with the custom field key that
   ''' UpdateCF may have just set during ValidateForm. That is why validation must come before the
   ''' parameters are built.
   ''' </summary>
   Private Sub Insert()

      If ValidateForm() = True Then

         d.RemoveParameters()
         d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey))
         d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey))
         d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(mlRequestDefKey))
         d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
         d.AddParameter("@Prefix", SqlDbType.VarChar, 50, msPrefix)
         d.AddParameter("@NextNumber", SqlDbType.Int, 16, mlNextNum)
         d.AddParameter("@EnteredByKey", SqlDbType.Int, 16, u.DBValue(mlEnteredByKey))
         d.AddParameter("@RequestedBy", SqlDbType.VarChar, 150, u.DBValue(msRequestedBy))
         d.AddParameter("@NotifyEmail", SqlDbType.VarChar, 100, u.DBValue(msNotifyEmail))
         d.AddParameter("@DateAdded", SqlDbType.SmallDateTime, 16, Now.ToShortDateString)
         d.AddParameter("@Subject", SqlDbType.VarChar, 100, u.DBValue(msSubject))
         d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, u.DBValue(mlClientProjectNumber))
         d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(mdteDueDate)))
         d.AddParameter("@ProjectDescription", SqlDbType.Text, Int32.MaxValue, u.DBValue(msProjectDescription))
         d.AddParameter("@CampaignID", SqlDbType.VarChar, 50, u.DBValue(msCampaignID))
         d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

         d.ExecNonQuery("sptRequestInsert")
         If d.ErrorCount = 0 Then
            ' A return value of -1 gets its own message about a missing spec sheet. Any other
            ' negative value gets the general message.
            If d.ReturnValue < 0 Then
               If d.ReturnValue = -1 Then
                  u.ErrorAdd("This request could not be added because a spec sheet is missing from the project request definition")
               Else
                  u.ErrorAdd("This request could not be added")
               End If
               ' Stays in add mode so the next postback tries the insert again instead of updating
               ' a request that does not exist.
               mbAddMode = True
            Else
               ' The new key is also kept in ViewState. The hidden RequestKey field written later
               ' in Page_Load is what ReadForm reads back.
               mlRequestKey = d.GetParameterValue("@oIdentity")
               ViewState("RequestKey") = mlRequestKey
               mbAddMode = False
               msStatus = "(Added)"
               GetData()
            End If
         Else
            u.ErrorAdd("This request could not be added")
         End If

      End If

   End Sub

   ''' <summary>
   ''' Loads the definition's settings. If no row is found it leaves every field as it was, so
   ''' mlStepCount can stay 0. Example: SpecCount 3 gives mlStepCount 4.
   ''' </summary>
   Private Sub GetRequestDefInfo()
      Dim drSpec As DataRow
      d.RemoveParameters()
      d.AddParameter("@RequestDefKey", mlRequestDefKey)
      drSpec = d.ExecuteDataRow("sptRequestDefGet")
      If Not d.Populated Then Exit Sub
      msRequestName = u.OverrideNull(drSpec("RequestName"))
      ' first step is project detail so increment the step count for each spec
      mlStepCount = u.OverrideNull(drSpec("SpecCount"), 0) + 1
      mlFieldSetKey = u.OverrideNull(drSpec("FieldSetKey"), 0)
      msPrefix = u.OverrideNull(drSpec("RequestPrefix"))
      mlNextNum = u.OverrideNull(drSpec("NextRequestNum"), 0)
      miDisplayProjectFields = u.OverrideNull(drSpec("DisplayProjectFields"), 0)
      miRequireProjectName = u.OverrideNull(drSpec("RequireProjectName"), 0)
      miRequireProjectDescription = u.OverrideNull(drSpec("RequireProjectDescription"), 0)
      If miPRData = 0 Then
         msProjectDescription = u.OverrideNull(drSpec("ProjectDescription"))
      End If
      miMinDays = u.OverrideNull(drSpec("MinDays"), 0)
      miDisplayCampaign = u.OverrideNull(drSpec("DisplayCampaign"), 0)
      miUseDefaultNameAndEmail = u.OverrideNull(drSpec("UseDefaultNameAndEmail"), 0)
      miDisplayClientProjNbr = u.OverrideNull(drSpec("DisplayClientProjNbr"), 0)

   End Sub

   ''' <summary>
   ''' Walks forward from tomorrow, counting only weekdays that are not blackout dates, until
   ''' miMinDays of them are counted. It returns the day on which the count is reached.
   ''' </summary>
   Private Function calcMinDate() As Date

      Dim lmBlackouts As GALTEVIO.Framework.CommonFunctions.ListManager
      Dim dv As DataView
      Dim ht As Hashtable
      Dim dateformat As String
      Dim numnonbusinessdays As Integer
      Dim dtemindate As Date
      Dim counter As Integer

      If miMinDays = 0 Then
         calcMinDate = Today
         Exit Function
      End If

      lmBlackouts = New GALTEVIO.Framework.CommonFunctions.ListManager()
      DirectCast(lmBlackouts, GALTEVIO.Framework.RemoteObjectHandler).companyKey = s.CompanyKey
      dv = lmBlackouts.getBlockOutOnScheduleAll(True).blockoutCache.DefaultView()
      ' Only rows with UserKey -1 are treated as blackout dates here.
      dv.RowFilter = "UserKey = -1"
      ht = New Hashtable

      ' The formatted CalendarDate strings are gathered once into a hashtable for fast lookups. A
      ' candidate day matches only if getDayFormat produces exactly the same string.
      For Each dvrow As DataRowView In dv
         dateformat = u.OverrideNull(dvrow("CalendarDate"))
         If Not ht.Contains(dateformat) Then
            ht.Add(dateformat, dateformat)
         End If
      Next

      numnonbusinessdays = 0
      dtemindate = Today
      counter = 0
      ' Example: today is Thursday, MinDays is 3 and Monday is a blackout. Friday counts 1, the
      ' weekend and Monday are skipped, Tuesday counts 2 and Wednesday counts 3, giving Wednesday.
      ' The 500 cap ends the loop even if too few days qualify.
      Do While (numnonbusinessdays < miMinDays And counter < 500)
         counter = counter + 1
         dtemindate = dtemindate.AddDays(1)
         ' is this date a weekday?
         If dtemindate.DayOfWeek <> 6 And dtemindate.DayOfWeek <> 0 Then
            dateformat = lmBlackouts.getDayFormat(dtemindate)
            ' is it a blackout date?
            If Not ht.Contains(dateformat) Then
               ' count this as a business day
               numnonbusinessdays = numnonbusinessdays + 1
            End If
         End If
      Loop

      calcMinDate = dtemindate

   End Function

   ''' <summary>
   ''' Builds the client dropdown from the parent company and its children. It preselects the
   ''' current client key, or the user's own company when no client is set yet.
   ''' </summary>
   Protected Function CompanyDD() As String

      Dim dv As DataView
      Dim iSelected As Long
      Dim sDD As String

      If mlClientKey > 0 Then
         iSelected = mlClientKey
      Else
         iSelected = mlUserCompanyKey
      End If
      d.RemoveParameters()
      d.AddParameter("@ParentCompanyKey", mlParentCompanyKey)
      dv = d.ExecuteDataView("sptCompanyGetChildrenIncludeParent")
      sDD = u.DDBuildDropDown(dv, "CompanyName", "CompanyKey", True)
      sDD = u.DDSetSelected(sDD, iSelected)

      Return sDD

   End Function

   ''' <summary>
   ''' An existing custom field record takes priority. The definition's field set is applied only
   ''' when the request has no record yet, and with both keys zero nothing is loaded.
   ''' </summary>
   Private Sub LoadCF()

      ' Get any added fields
      moCF.Session = s
      If mlCustomFieldKey > 0 Or mlFieldSetKey > 0 Then
         With moCF
            .ObjectFieldSetKey = mlCustomFieldKey
            If mlCustomFieldKey = 0 Then
               .FieldSetKey = mlFieldSetKey
            End If
            .GetData()
         End With
      End If

   End Sub


   ''' <summary>
   ''' On success it keeps the custom field key from moCF so that Insert and the hidden field carry
   ''' it. On failure the custom field errors are appended to the page errors.
   ''' </summary>
   Private Sub UpdateCF()

      If moCF.UpdateFromForm Then
         mlCustomFieldKey = moCF.ObjectFieldSetKey
      Else
         AppendError(moCF.ErrorString)
      End If

   End Sub

End Class
End Namespace
