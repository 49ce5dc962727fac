' An admin page for editing a company: its name, phone, fax, web site, the two tax ID numbers, and
' its default and billing addresses. The company key is taken from s.CompanyKey. On the first
' request the page either loads that company or starts a blank form when the key is 0. On a
' postback, ReadForm copies the posted fields into the Protected fields, and the posted command
' then saves, blanks the form, reloads it, or swaps in a different address. A save runs in this
' order: it writes the company row, inserts or updates the default address, points the company at
' that address key, and finally renames old column names inside the company's saved report
' definitions.
Namespace Admin
Public Class company_address
  Inherits GALTEVIO.Framework.Page

  ''' <summary>
  ''' Refilled from s.CompanyKey on every request; a value of 0 means there is no company row yet,
  ''' so the first request blanks the form and turns on add mode instead of loading.
  ''' </summary>
  Protected mlCompanyKey As Long
  Protected msCompanyName As String
  Protected msAddress1 As String
  Protected msAddress2 As String
  Protected msAddress3 As String
  Protected msCity As String
  Protected msState As String
  Protected msPostalCode As String
  Protected msCountry As String

  Protected msBAddress1 As String
  Protected msBAddress2 As String
  Protected msBAddress3 As String
  Protected msBCity As String
  Protected msBState As String
  Protected msBPostalCode As String
  Protected msBCountry As String

  Protected msWebSite As String
  Protected msPhone As String
  Protected msFax As String
  Protected msEINNumber As String
  Protected msStateEINNumber As String
  Protected msAddressName As String

  ''' <summary>
  ''' A value of -1 means the user picked "Add a New Address", which UpdateAddress inserts and then
  ''' replaces with the new row's identity; any other nonzero value names an existing address row.
  ''' </summary>
  Protected mlDefaultAddressKey As Long
  ''' <summary>
  ''' A value of 0 matches the "Use Default Address" option in BillingAddressDD, and ClearForm
  ''' starts it there.
  ''' </summary>
  Protected mlBillingAddressKey As Long

  ''' <summary>
  ''' Holds the address option list that both dropdown builders append to their own leading option,
  ''' so it is fetched once per request.
  ''' </summary>
  Private sDDAddresses As String

  Private designerPlaceholderDeclaration As System.Object

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles Me.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

  Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    ' The page setup and focus run before any command handling, on first requests and postbacks
    ' alike.
    InitPage("adminsetup_acctinfo")
    SetFocus("CompanyName")

    msListingPage = "default.aspx"

    mlCompanyKey = s.CompanyKey

    ' A first request has nothing posted, so the form is filled from the database, or left blank
    ' for a new company.
    If Not IsPostBack Then

      'Get or Add
      If mlCompanyKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        mbAddMode = False
      End If

    Else

      ' ReadForm runs before the Select, so every action below works on the values just posted
      ' rather than on stored ones.
      ReadForm()

      Select Case msCommandButton

        Case "Save"
          Update()

        Case "New"
          ClearForm()
          mbAddMode = True

        Case "Cancel"
          ' Cancel throws away the posted edits by reloading the stored company, which also resets
          ' both address keys to their saved values.
          Cancel()

        Case "ChangeAddress"
          ' The "Add a New Address" option blanks the address name and lines so the user can type
          ' a new address; choosing any other key loads that address into the same fields.
          If mlDefaultAddressKey = -1 Then
            msAddressName = ""
            msAddress1 = ""
            msAddress2 = ""
            msAddress3 = ""
            msCity = ""
            msState = ""
            msPostalCode = ""
            msCountry = ""
          Else
            GetAddress()
          End If

      End Select

    End If

    'Form Buttons
    With ctlFormButtons
      .AddButton("  Save  ")
      .AddButton("  Cancel  ")
      .StatusMsg = msStatus
    End With
    AddSecondButton()


    '*** Tabs
    With ctlFormTabs
      .Theme = CShort(mlTheme)
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
      .AddCrumb("Address Information", "")
    End With

    ' The mode travels through the posted AddMode field, and ReadForm reads it back, so add mode
    ' survives across postbacks.
    AddField("AddMode", mbAddMode)

    ' This is called after the command handling, so any address saved earlier in this request is
    ' already in place when the list is built.
    sDDAddresses = f.GetAddressDD(-999, s.CompanyKey, "", "", 0, False)

  End Sub

  ''' <summary>
  ''' Resets the form to a new, empty company; with both address keys at 0, the billing dropdown
  ''' falls back to "Use Default Address".
  ''' </summary>
  Private Sub ClearForm()
    msCompanyName = Nothing
    msAddress1 = Nothing
    msAddress2 = Nothing
    msAddress3 = Nothing
    msCity = Nothing
    msState = Nothing
    msPostalCode = Nothing
    msCountry = Nothing
    msWebSite = Nothing
    msPhone = Nothing
    msFax = Nothing
    msEINNumber = ""
    msStateEINNumber = ""
    mlDefaultAddressKey = 0
    mlBillingAddressKey = 0
  End Sub

  ''' <summary>
  ''' Each posted field is read with a fallback: "" for text, 0 for the two address keys, and False
  ''' for AddMode.
  ''' </summary>
  Private Sub ReadForm()

    GetButton("Save", "CommandButton")

    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

    msCompanyName = u.OverrideBlank(Request.Form("CompanyName"), "")
    msAddressName = u.OverrideBlank(Request.Form("AddressName"), "")
    msAddress1 = u.OverrideBlank(Request.Form("Address1"), "")
    msAddress2 = u.OverrideBlank(Request.Form("Address2"), "")
    msAddress3 = u.OverrideBlank(Request.Form("Address3"), "")
    msCity = u.OverrideBlank(Request.Form("City"), "")
    msState = u.OverrideBlank(Request.Form("State"), "")
    msPostalCode = u.OverrideBlank(Request.Form("PostalCode"), "")
    msCountry = u.OverrideBlank(Request.Form("Country"), "")
    msWebSite = u.OverrideBlank(Request.Form("WebSite"), "")
    msPhone = u.OverrideBlank(Request.Form("Phone"), "")
    msFax = u.OverrideBlank(Request.Form("Fax"), "")
    msEINNumber = u.OverrideBlank(Request.Form("EINNumber"), "")
    msStateEINNumber = u.OverrideBlank(Request.Form("StateEINNumber"), "")
    mlDefaultAddressKey = u.OverrideBlank(Request.Form("DefaultAddressKey"), 0L, "")
    mlBillingAddressKey = u.OverrideBlank(Request.Form("BillingAddressKey"), 0L, "")

  End Sub

  ''' <summary>
  ''' Only the company name and the address name are checked. A count above zero makes Update skip
  ''' every write.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    u.Required(msCompanyName, "A Company Name is required")
    u.Required(msAddressName, "An Address name is required")

    If u.ErrorCount > 0 Then Return False

    Return True

  End Function

  ''' <summary>
  ''' Reloads the stored row; it is identical to the first-request load of an existing company.
  ''' </summary>
  Private Sub Cancel()
    GetData()
  End Sub

  ''' <summary>
  ''' The company row brings back its default address in the D-prefixed columns, so the form shows
  ''' company and address together. When nothing comes back, the form is blanked and msErrors is set
  ''' from d.ErrorsHTML.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    row = d.ExecuteDataRow("sptCompanyGet")

    If d.Populated Then

      msCompanyName = u.OverrideNull(row("CompanyName"), "")
      msAddressName = u.OverrideNull(row("DAddressName"), "")
      msAddress1 = u.OverrideNull(row("DAddress1"), "")
      msAddress2 = u.OverrideNull(row("DAddress2"), "")
      msAddress3 = u.OverrideNull(row("DAddress3"), "")
      msCity = u.OverrideNull(row("DCity"), "")
      msState = u.OverrideNull(row("DState"), "")
      msPostalCode = u.OverrideNull(row("DPostalCode"), "")
      msCountry = u.OverrideNull(row("DCountry"), "")
      msWebSite = u.OverrideNull(row("WebSite"), "")
      msPhone = u.OverrideNull(row("Phone"), "")
      msFax = u.OverrideNull(row("Fax"), "")
      msEINNumber = u.OverrideNull(row("EINNumber"), "")
      msStateEINNumber = u.OverrideNull(row("StateEINNumber"), "")
      mlDefaultAddressKey = u.OverrideNull(row("DefaultAddressKey"), 0L)
      mlBillingAddressKey = u.OverrideNull(row("BillingAddressKey"), 0L)

    Else
      ClearForm()
      msErrors = d.ErrorsHTML()
    End If

  End Sub

  ''' <summary>
  ''' The steps run only when ValidateForm passes, and their order matters, because a newly inserted
  ''' address key must exist before the company row can point at it.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
      d.AddParameter("@CompanyName", SqlDbType.VarChar, 200, u.DBValue(msCompanyName), 0, 0)
      d.AddParameter("@WebSite", SqlDbType.VarChar, 100, u.DBValue(msWebSite), 0, 0)
      d.AddParameter("@Phone", SqlDbType.VarChar, 20, u.DBValue(msPhone), 0, 0)
      d.AddParameter("@Fax", SqlDbType.VarChar, 20, u.DBValue(msFax), 0, 0)
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)
      d.AddParameter("@EINNumber", SqlDbType.VarChar, 30, u.DBValue(msEINNumber), 0, 0)
      d.AddParameter("@BillingAddressKey", SqlDbType.Int, 16, u.DBValue(mlBillingAddressKey, 0L), 0, 0)
      d.AddParameter("@StateEINNumber", SqlDbType.VarChar, 30, u.DBValue(msStateEINNumber), 0, 0)

      ' This company write carries the billing key but not the default key, which is set
      ' separately after UpdateAddress.
      d.ExecNonQuery("sptCompanyAddressUpdate")

      UpdateAddress()

      d.RemoveParameters(False)
      ' This must follow UpdateAddress. For example, if the user picks "Add a New Address" and the
      ' insert returns 812, mlDefaultAddressKey is already 812 here, so the company row is not
      ' left holding -1.
      d.ExecNonQuery(CommandType.Text, "Update tCompany Set DefaultAddressKey = " & mlDefaultAddressKey & " Where CompanyKey = " & mlCompanyKey, True)

      ' The page leaves add mode after a save; the AddMode field written later in Page_Load
      ' carries False to the next postback.
      mbAddMode = False
      msStatus = "(Updated)"

      ' The report rename runs after each successful save.
      CallFixReports()

    End If

  End Sub

  ''' <summary>
  ''' When the key is -1, a new address row is inserted, owned by and belonging to this company,
  ''' with Entity and EntityKey left null. Otherwise the existing row named by mlDefaultAddressKey
  ''' is updated with the same values.
  ''' </summary>
  Private Sub UpdateAddress()

    If mlDefaultAddressKey = -1 Then

      d.RemoveParameters(False)
      d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.DBValue(msAddressName), 0, 0)
      d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1), 0, 0)
      d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2), 0, 0)
      d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3), 0, 0)
      d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity), 0, 0)
      d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState), 0, 0)
      d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode), 0, 0)
      d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry), 0, 0)
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)
      ' The new row's key comes back in @oIdentity.
      d.AddIdentity("@oIdentity")

      d.ExecNonQuery("sptAddressInsert")

      ' Replacing -1 with the real key here is what lets Update write a valid DefaultAddressKey,
      ' and lets DefaultAddressDD select the new entry.
      mlDefaultAddressKey = d.GetIdentity("@oIdentity")

    Else

      d.RemoveParameters(False)
      d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlDefaultAddressKey, 0, 0)
      d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey, 0, 0)
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.DBValue(msAddressName), 0, 0)
      d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1), 0, 0)
      d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2), 0, 0)
      d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3), 0, 0)
      d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity), 0, 0)
      d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState), 0, 0)
      d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode), 0, 0)
      d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry), 0, 0)
      d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1, 0, 0)

      d.ExecNonQuery("sptAddressUpdate")

    End If

  End Sub

  ''' <summary>
  ''' The address loads only when its OwnerCompanyKey equals this company. For example, address 55
  ''' owned by company 7, requested while mlCompanyKey is 3, clears the form and sets msErrors
  ''' instead.
  ''' </summary>
  Private Sub GetAddress()

    d.RemoveParameters(False)
    d.AddParameter("@AddressKey", SqlDbType.Int, 16, mlDefaultAddressKey, 0, 0)
    row = d.ExecuteDataRow("sptAddressGet")

    ' OwnerCompanyKey falls back to 0 when it is null, and such a row never matches a nonzero
    ' company key.
    If d.Populated AndAlso u.OverrideNull(row("OwnerCompanyKey"), 0L) = mlCompanyKey Then

      msAddressName = u.OverrideNull(row("AddressName"))
      msAddress1 = u.OverrideNull(row("Address1"))
      msAddress2 = u.OverrideNull(row("Address2"))
      msAddress3 = u.OverrideNull(row("Address3"))
      msCity = u.OverrideNull(row("City"))
      msState = u.OverrideNull(row("State"))
      msPostalCode = u.OverrideNull(row("PostalCode"))
      msCountry = u.OverrideNull(row("Country"))

    Else
      ClearForm()
      msErrors = d.ErrorsHTML()
    End If

  End Sub

  ''' <summary>
  ''' The "-1 Add a New Address" option is put ahead of the company's addresses, then the entry
  ''' whose value equals mlDefaultAddressKey is marked selected.
  ''' </summary>
  Protected Function DefaultAddressDD() As String
    Dim sOptions As String
    sOptions = "<option value='-1'>Add a New Address</option>"
    sOptions = sOptions & sDDAddresses
    Return u.DDSetSelected(sOptions, mlDefaultAddressKey)
  End Function

  ''' <summary>
  ''' The same list is used here, with a "0 Use Default Address" option first, so a billing key of 0
  ''' selects that option.
  ''' </summary>
  Protected Function BillingAddressDD() As String
    Dim sOptions As String
    sOptions = "<option value='0'>Use Default Address</option>"
    sOptions = sOptions & sDDAddresses
    Return u.DDSetSelected(sOptions, mlBillingAddressKey)
  End Function

  ''' <summary>
  ''' FixReports is called with an empty path so that no file is deleted. Any exception it raises is
  ''' caught here, and the save that came before still reports "(Updated)".
  ''' </summary>
  Public Sub CallFixReports()
    Try
      FixReports("")
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Rewrites old column display names to new ones in the FieldDefinition and ConditionDefinition
  ''' text of this company's reports, in two passes with separate rename lists. It uses its own DAL
  ''' instance, so the parameters set on d are not touched.
  ''' </summary>
  Public Sub FixReports(ByVal sDeleteFilePath As String)

    Dim cDal As New GALTEVIO.Framework.DAL
    Dim sSql As String
    Dim oView As DataView
    Dim oRow As DataRowView
    Dim sFieldDef As String
    Dim sNewFieldDef As String
    Dim sCondDef As String
    Dim sNewCondDef As String
    Dim lReportKey As Long

    ' The first pass covers reports on views 1009 and 1011.
    sSql = "SELECT * FROM tReport (NOLOCK) WHERE CompanyKey = " & s.CompanyKey & " AND ViewKey IN (1009, 1011) "
    oView = cDal.ExecuteDataView(CommandType.Text, sSql)
    If cDal.Populated Then
      For Each oRow In oView
        lReportKey = u.OverrideNull(oRow("ReportKey"), 0L)
        ' A null definition is read as "", which the renames leave unchanged.
        sFieldDef = u.OverrideNull(oRow("FieldDefinition"), "")
        sNewFieldDef = sFieldDef
        '***********************
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Hours""", "Name=""Original Budget Hours""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Labor""", "Name=""Original Budget Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Expense Net""", "Name=""Original Budget Expense Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Expense Gross""", "Name=""Original Budget Expense Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Hours""", "Name=""CO Budget Hours""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Labor""", "Name=""CO Budget Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Expense Gross""", "Name=""CO Budget Expense Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total Hours""", "Name=""Current Budget Hours""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total Labor""", "Name=""Current Budget Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total Gross Expense""", "Name=""Current Budget Expense Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total""", "Name=""Current Total Budget wo Taxes""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Labor""", "Name=""Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Labor Cost""", "Name=""Labor Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Billable Expense""", "Name=""Total Costs Gross wo Orders""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Net Expense""", "Name=""Total Costs Net wo Orders""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Unbilled Total""", "Name=""Total Gross Unbilled wo Orders""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Project Total""", "Name=""Total Gross wo Orders""")

        ' The condition text gets the same renames as the field text, so conditions keep referring
        ' to the renamed fields.
        sCondDef = u.OverrideNull(oRow("ConditionDefinition"), "")
        sNewCondDef = sCondDef
        '***********************
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Hours""", "Name=""Original Budget Hours""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Labor""", "Name=""Original Budget Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Expense Net""", "Name=""Original Budget Expense Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Expense Gross""", "Name=""Original Budget Expense Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Hours""", "Name=""CO Budget Hours""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Labor""", "Name=""CO Budget Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Expense Gross""", "Name=""CO Budget Expense Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total Hours""", "Name=""Current Budget Hours""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total Labor""", "Name=""Current Budget Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total Gross Expense""", "Name=""Current Budget Expense Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total""", "Name=""Current Total Budget wo Taxes""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Labor""", "Name=""Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Labor Cost""", "Name=""Labor Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Billable Expense""", "Name=""Total Costs Gross wo Orders""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Net Expense""", "Name=""Total Costs Net wo Orders""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Unbilled Total""", "Name=""Total Gross Unbilled wo Orders""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Project Total""", "Name=""Total Gross wo Orders""")

        ' A row is written only when either text changed. None of the new names matches any old
        ' pattern, so running this again on converted reports writes nothing.
        If sNewFieldDef <> sFieldDef Or sNewCondDef <> sCondDef Then
          ' Single quotes are doubled so that text containing an apostrophe stays inside the
          ' quoted SQL literal built below.
          sNewFieldDef = u.Replace(sNewFieldDef, "'", "''")
          sNewCondDef = u.Replace(sNewCondDef, "'", "''")
          sSql = "UPDATE tReport SET FieldDefinition = '" & sNewFieldDef & "' "
          sSql = sSql & " , ConditionDefinition= '" & sNewCondDef & "' "
          sSql = sSql & " WHERE ReportKey = " & lReportKey
          ' Each row's update is tried on its own, so one failing row does not stop the rows after
          ' it.
          Try
            cDal.ExecNonQuery(CommandType.Text, sSql, True)
          Catch ex As Exception

          End Try
        End If
      Next
    End If

    ' The second pass covers view 17. Its list adds renames for the Net variants, "Total with Tax"
    ' and "Open Purchase Orders", which the first pass does not have.
    sSql = "SELECT * FROM tReport  (NOLOCK) WHERE CompanyKey = " & s.CompanyKey & " AND ViewKey IN (17) "
    oView = cDal.ExecuteDataView(CommandType.Text, sSql)
    If cDal.Populated Then
      For Each oRow In oView
        lReportKey = u.OverrideNull(oRow("ReportKey"), 0L)
        sFieldDef = u.OverrideNull(oRow("FieldDefinition"), "")
        sNewFieldDef = sFieldDef
        '***********************
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Hours""", "Name=""Original Budget Hours""")
        ' Because the closing quote is part of each search text, "Estimate Labor Net" and
        ' "Estimate Labor" are separate whole names, and either order of these two lines gives the
        ' same result.
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Labor Net""", "Name=""Original Budget Labor Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Labor""", "Name=""Original Budget Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Expense Net""", "Name=""Original Budget Expense Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Expense Gross""", "Name=""Original Budget Expense Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Hours""", "Name=""CO Budget Hours""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Labor Net""", "Name=""CO Budget Labor Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Labor""", "Name=""CO Budget Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Expense Net""", "Name=""CO Budget Expense Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Approved CO Expense Gross""", "Name=""CO Budget Expense Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total Hours""", "Name=""Current Budget Hours""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total Labor""", "Name=""Current Budget Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total Gross Expense""", "Name=""Current Budget Expense Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Estimate Total""", "Name=""Current Total Budget wo Taxes""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Total with Tax""", "Name=""Current Total Budget""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Labor""", "Name=""Labor Gross""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Labor Cost""", "Name=""Labor Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Billable Expense""", "Name=""Total Costs Gross wo Orders""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Net Expense""", "Name=""Total Costs Net wo Orders""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Open Purchase Orders""", "Name=""Open Orders Net""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Unbilled Total""", "Name=""Total Gross Unbilled wo Orders""")
        sNewFieldDef = u.Replace(sNewFieldDef, "Name=""Actual Project Total""", "Name=""Total Gross wo Orders""")

        sCondDef = u.OverrideNull(oRow("ConditionDefinition"), "")
        sNewCondDef = sCondDef
        '***********************
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Hours""", "Name=""Original Budget Hours""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Labor Net""", "Name=""Original Budget Labor Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Labor""", "Name=""Original Budget Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Expense Net""", "Name=""Original Budget Expense Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Expense Gross""", "Name=""Original Budget Expense Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Hours""", "Name=""CO Budget Hours""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Labor Net""", "Name=""CO Budget Labor Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Labor""", "Name=""CO Budget Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Expense Net""", "Name=""CO Budget Expense Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Approved CO Expense Gross""", "Name=""CO Budget Expense Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total Hours""", "Name=""Current Budget Hours""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total Labor""", "Name=""Current Budget Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total Gross Expense""", "Name=""Current Budget Expense Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Estimate Total""", "Name=""Current Total Budget wo Taxes""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Total with Tax""", "Name=""Current Total Budget""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Labor""", "Name=""Labor Gross""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Labor Cost""", "Name=""Labor Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Billable Expense""", "Name=""Total Costs Gross wo Orders""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Net Expense""", "Name=""Total Costs Net wo Orders""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Open Purchase Orders""", "Name=""Open Orders Net""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Unbilled Total""", "Name=""Total Gross Unbilled wo Orders""")
        sNewCondDef = u.Replace(sNewCondDef, "Name=""Actual Project Total""", "Name=""Total Gross wo Orders""")

        ' Same rule as the first pass: an unchanged row produces no UPDATE.
        If sNewFieldDef <> sFieldDef Or sNewCondDef <> sCondDef Then
          sNewFieldDef = u.Replace(sNewFieldDef, "'", "''")
          sNewCondDef = u.Replace(sNewCondDef, "'", "''")
          sSql = "UPDATE tReport SET FieldDefinition = '" & sNewFieldDef & "' "
          sSql = sSql & " , ConditionDefinition= '" & sNewCondDef & "' "
          sSql = sSql & " WHERE ReportKey = " & lReportKey
          Try
            cDal.ExecNonQuery(CommandType.Text, sSql, True)
          Catch ex As Exception

          End Try
        End If
      Next
    End If

    ' The file is removed only when a non-empty path is given; CallFixReports passes "", so a save
    ' never deletes anything, and any failure to delete is caught and ignored.
    If Len(sDeleteFilePath) > 0 Then
      Try
        Dim oFileInfo As New System.IO.FileInfo(sDeleteFilePath)
        oFileInfo.Delete()
      Catch ex As Exception
      End Try
    End If

  End Sub
End Class
End Namespace
