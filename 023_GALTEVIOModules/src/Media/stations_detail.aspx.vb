' Edits one company media record whose media kind is 2. On the first request it loads the record
' named by the CompanyMediaKey query string, or starts a blank form in add mode. On postback it
' reads the posted form into the protected fields, then acts on the pressed command button:
' insert, update, delete, cancel, clear, or copy the vendor's address. The protected fields are
' the state every method shares. ReadForm, GetData, ClearForm and GetVendorInfo fill them,
' ValidateForm turns the typed IDs into keys, and Insert and Update send them to stored
' procedures. Add mode and the record key travel between requests in hidden fields written at the
' end of Page_Load, so ReadForm must run before any command is handled.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Media
Partial Public Class stations_detail
	Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Key of the record being edited, with 0 meaning no stored record yet. It comes from the query
    ''' string, the posted hidden field, or the identity returned by Insert.
    ''' </summary>
    Protected mlCompanyMediaKey As Long
    ''' <summary>
    ''' Filled only by ValidateForm or GetVendorInfo from msVendorID, never by GetData, so Update
    ''' and Insert rely on ValidateForm having just run.
    ''' </summary>
    Protected mlVendorKey As Long
    ''' <summary>
    ''' Nothing on this page changes this value, so every insert and update sends MediaKind 2.
    ''' </summary>
    Protected miMediaKind As Int32 = 2
    Protected msName As String
    Protected msStationID As String
    ''' <summary>
    ''' The six day counts default to 0 when left blank; ReadForm names each one in its error text
    ''' with the localized labels MediaStation1 to MediaStation6.
    ''' </summary>
    Protected mlDate1Days As Long
    Protected mlDate2Days As Long
    Protected mlDate3Days As Long
    Protected mlDate4Days As Long
    Protected mlDate5Days As Long
    Protected mlDate6Days As Long
    ''' <summary>
    ''' Resolved in ValidateForm only when a market ID was typed; otherwise it keeps its initial 0
    ''' for this request.
    ''' </summary>
    Protected mlMediaMarketKey As Long
    Protected mlItemKey As Long
    ''' <summary>
    ''' Checkbox value; ClearForm sets it to 1 so a new record starts out active.
    ''' </summary>
    Protected miActive As Int32
    Protected msLinkID As String
    Protected msContact As String
    Protected msAddress1 As String
    Protected msAddress2 As String
    Protected msAddress3 As String
    Protected msCity As String
    Protected msState As String
    Protected msPostalCode As String
    Protected msCountry As String
    ''' <summary>
    ''' The M-prefixed fields form a second address and contact block stored beside the main one;
    ''' GetVendorInfo fills only the main block and leaves these alone.
    ''' </summary>
    Protected msMAddress1 As String
    Protected msMAddress2 As String
    Protected msMAddress3 As String
    Protected msMCity As String
    Protected msMState As String
    Protected msMPostalCode As String
    Protected msMCountry As String
    Protected msMPhone As String
    Protected msMFax As String
    Protected msMEmail As String
    Protected miPrintMaterialsInfo As Int32
    Protected msMMaterials As String
    ''' <summary>
    ''' Rebound from the database on every request by GetContactList.
    ''' </summary>
    Protected ContactList As GALTEVIO.Framework.Controls.DataGrid

    ''' <summary>
    ''' The vendor, market and item IDs as typed by the user; ValidateForm turns them into the
    ''' matching key fields.
    ''' </summary>
    Protected msVendorID As String
    Protected msMarketID As String
    Protected msItemID As String
    Protected msPhone As String
    Protected msFax As String

#Region "Web Form Designer Generated Code"

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("", "")
		msListingPage = "stations.aspx"

		' First request: a missing or blank CompanyMediaKey gives 0 and an empty form in add mode,
		' while for example CompanyMediaKey=15 loads record 15 for editing.
		If Not IsPostBack Then
			mlCompanyMediaKey = u.OverrideBlank(QS("CompanyMediaKey", False), 0L, "")
			If mlCompanyMediaKey = 0 Then
				ClearForm()
				mbAddMode = True
			Else
				GetData()
				mbAddMode = False
			End If
		Else
			' The form is read before dispatching because every handler below works from the
			' posted field values and the posted add-mode flag.
			ReadForm()
			Select Case msCommandButton
				Case "Save"
					' Save chooses insert or update from the AddMode hidden field posted back, not
					' from whether the key is 0.
					If mbAddMode Then
						Insert()
					Else
						Update()
					End If
				Case "New"
					ClearForm()
					mbAddMode = True
				Case "Cancel"
					Cancel()
				Case "Delete"
					Delete()
				' Nothing is done here, but the contact grid is rebound after the Select for every
				' request, which refreshes it.
				Case "RefreshContacts"
				' Copies the vendor's contact and address into the form without saving anything.
				Case "ChangeVendor"
					GetVendorInfo()
				' Any other command value is handled as an update, whatever the add-mode flag
				' holds.
				Case Else
					Update()
			End Select
		End If

		' Runs after the command so the grid uses the key as it stands afterwards; for example,
		' the new key after a successful insert.
		GetContactList()

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Media
			.AddCrumb("Edit Station", "")
		End With

		With ctlFormButtons
			' The button set depends on the final add-mode flag, so it is built only after the
			' command has run.
			.AddStandardButtons(mbAddMode, False)
		End With
		AddSecondButton()

		' Add the hidden fields that are used by the javascript for popups
		AddField("AddMode", mbAddMode)
		' Written after the command so that a key assigned by Insert is posted back with the next
		' request and picked up by ReadForm.
		AddField("CompanyMediaKey", mlCompanyMediaKey)
		' The vendor and link IDs are emitted only for an existing record.
		If Not mbAddMode Then
			AddField("VendorID", msVendorID)
			AddField("LinkID", msLinkID)
		End If

	End Sub

	''' <summary>
	''' Resets every field to blank-record defaults. It does not set mbAddMode; each caller sets it
	''' afterwards.
	''' </summary>
	Private Sub ClearForm()
		' With the key at 0, the contact grid bound later in Page_Load is queried for key 0.
		mlCompanyMediaKey = 0
		msMarketID = ""
		msVendorID = ""
		msName = Nothing
		msStationID = Nothing
		mlDate1Days = 0
		mlDate2Days = 0
		mlDate3Days = 0
		mlDate4Days = 0
		mlDate5Days = 0
		mlDate6Days = 0

		msMarketID = ""
		msItemID = ""
		' New records default to active.
		miActive = 1
		msLinkID = ""
		msContact = Nothing
		msAddress1 = Nothing
		msAddress2 = Nothing
		msAddress3 = Nothing
		msCity = Nothing
		msState = Nothing
		msPostalCode = Nothing
		msCountry = Nothing
		msPhone = Nothing
		msFax = Nothing
		msMAddress1 = Nothing
		msMAddress2 = Nothing
		msMAddress3 = Nothing
		msMCity = Nothing
		msMState = Nothing
		msMPostalCode = Nothing
		msMCountry = Nothing
		msMPhone = Nothing
		msMFax = Nothing
		msMEmail = Nothing
		miPrintMaterialsInfo = 0
        msMMaterials = Nothing
	End Sub

	Private Sub ReadForm()

        ' Called before the posted values are read, on every postback.
        GetButton("Save", "CommandButton")
		' Add mode and the key come from the hidden fields Page_Load wrote on the previous
		' response.
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		mlCompanyMediaKey = u.OverrideBlank(Request.Form("CompanyMediaKey"), 0L, "")
		msVendorID = u.OverrideBlank(Request.Form("VendorID"))
		msName = u.OverrideBlank(Request.Form("Name"), "")
        msStationID = u.OverrideBlank(Request.Form("StationID"), "")
		' The third argument is the error text for this field, built from the localized label so
		' the message names the date the user sees.
		mlDate1Days = u.OverrideBlank(Request.Form("Date1Days"), 0L, "The number of days for " & s.LangS("MediaStation1") & " is invalid")
		mlDate2Days = u.OverrideBlank(Request.Form("Date2Days"), 0L, "The number of days for " & s.LangS("MediaStation2") & " is invalid")
		mlDate3Days = u.OverrideBlank(Request.Form("Date3Days"), 0L, "The number of days for " & s.LangS("MediaStation3") & " is invalid")
		mlDate4Days = u.OverrideBlank(Request.Form("Date4Days"), 0L, "The number of days for " & s.LangS("MediaStation4") & " is invalid")
		mlDate5Days = u.OverrideBlank(Request.Form("Date5Days"), 0L, "The number of days for " & s.LangS("MediaStation5") & " is invalid")
		mlDate6Days = u.OverrideBlank(Request.Form("Date6Days"), 0L, "The number of days for " & s.LangS("MediaStation6") & " is invalid")

		msMarketID = u.OverrideBlank(Request.Form("MarketID"))
		msItemID = u.OverrideBlank(Request.Form("ItemID"))
		' A browser posts nothing for an unchecked checkbox, so CheckBoxDBVal must turn both a
		' missing value and a checked one into a stored flag.
		miActive = u.CheckBoxDBVal(Request.Form("Active"))
		msLinkID = u.OverrideBlank(Request.Form("LinkID"))
		msContact = u.OverrideBlank(Request.Form("Contact"), "")
		msAddress1 = u.OverrideBlank(Request.Form("Address1"), "")
		msAddress2 = u.OverrideBlank(Request.Form("Address2"), "")
		msAddress3 = u.OverrideBlank(Request.Form("Address3"), "")
		msCity = u.OverrideBlank(Request.Form("City"), "")
		msState = u.OverrideBlank(Request.Form("State"), "")
		msPostalCode = u.OverrideBlank(Request.Form("PostalCode"), "")
		msCountry = u.OverrideBlank(Request.Form("Country"), "")
		msPhone = u.OverrideBlank(Request.Form("Phone"), "")
		msFax = u.OverrideBlank(Request.Form("Fax"), "")
		msMAddress1 = u.OverrideBlank(Request.Form("MAddress1"), "")
		msMAddress2 = u.OverrideBlank(Request.Form("MAddress2"), "")
		msMAddress3 = u.OverrideBlank(Request.Form("MAddress3"), "")
		msMCity = u.OverrideBlank(Request.Form("MCity"), "")
		msMState = u.OverrideBlank(Request.Form("MState"), "")
		msMPostalCode = u.OverrideBlank(Request.Form("MPostalCode"), "")
		msMCountry = u.OverrideBlank(Request.Form("MCountry"), "")
		msMPhone = u.OverrideBlank(Request.Form("MPhone"), "")
		msMFax = u.OverrideBlank(Request.Form("MFax"), "")
		msMEmail = u.OverrideBlank(Request.Form("MEmail"), "")
		miPrintMaterialsInfo = u.CheckBoxDBVal(Request.Form("PrintMaterialsInfo"))
		msMMaterials = u.OverrideBlank(Request.Form("MMaterials"), "")

	End Sub

	''' <summary>
	''' Records each problem with u.ErrorAdd instead of stopping at the first, so the user sees
	''' every error at once. As a side effect it fills the vendor, market and item keys that Insert
	''' and Update then send.
	''' </summary>
	Private Function ValidateForm() As Boolean

        ' The vendor is required; the market and item checks below run only when an ID was
        ' entered.
        If msVendorID.Length = 0 Then
            u.ErrorAdd("A vendor ID is required")
        Else
            ' A result of 0 marks an unknown vendor ID.
            mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1L)
            If mlVendorKey = 0 Then
                u.ErrorAdd("The Vendor ID specified is invalid")
            End If
        End If
        If msMarketID.Length > 0 Then
            mlMediaMarketKey = f.ValidMediaMarket(s.CompanyKey, msMarketID, -1L)
            If mlMediaMarketKey = 0 Then
                u.ErrorAdd("The Media Market ID specified is invalid")
            End If
        End If
        If msItemID.Length > 0 Then
            ' The item ID must belong to an item of type Media_Spot, or it counts as invalid.
            mlItemKey = f.ValidItemID(s.CompanyKey, msItemID, GALTEVIO.Framework.ItemType.Media_Spot, -1L)
            If mlItemKey = 0 Then
                u.ErrorAdd("The Broadcast Item ID specified is invalid")
            End If
        End If

		' Both checks add their messages through u, which is counted just below.
		u.Required(msStationID, "A Station ID is required")
        u.Required(msName, "A Station Name is required")

		' The email format is checked only when something was typed, so a blank address is
		' accepted.
		If msMEmail.Length > 0 Then
			u.ValidateEMail(msMEmail, "The email address specified is not a valid format")
		End If

		'   * * * if there are any errors, give up and redisplay
		If u.ErrorCount > 0 Then
			ValidateForm = False
		Else
            ValidateForm = True
		End If

	End Function

	''' <summary>
	''' Discards the posted edits by reloading the stored record. In add mode the key is 0, and when
	''' no row comes back GetData clears the form instead.
	''' </summary>
	Private Sub Cancel()
		GetData()
	End Sub


	''' <summary>
	''' Loads the record for mlCompanyMediaKey into the fields. When sptCompanyMediaGet returns no
	''' row, the form is cleared, which also resets the key to 0.
	''' </summary>
	Private Sub GetData()

        d.RemoveParameters(False)
		' The key is the only input to the lookup.
		d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, mlCompanyMediaKey, 0, 0)
		row = d.ExecuteDataRow("sptCompanyMediaGet")

		If d.Populated Then
			mlCompanyMediaKey = u.OverrideNull(row("CompanyMediaKey"), 0L)
			msVendorID = u.OverrideNull(row("VendorID"))
			msName = u.OverrideNull(row("Name"), "")
            msStationID = u.OverrideNull(row("StationID"), "")
			mlDate1Days = u.OverrideNull(row("Date1Days"), 0L)
			mlDate2Days = u.OverrideNull(row("Date2Days"), 0L)
			mlDate3Days = u.OverrideNull(row("Date3Days"), 0L)
			mlDate4Days = u.OverrideNull(row("Date4Days"), 0L)
			mlDate5Days = u.OverrideNull(row("Date5Days"), 0L)
			mlDate6Days = u.OverrideNull(row("Date6Days"), 0L)
            msMarketID = u.OverrideNull(row("MarketID"))
			msItemID = u.OverrideNull(row("ItemID"))
            ' The stored flags are read back as numbers, defaulting to 0 when null.
            miActive = u.OverrideNull(row("Active"), 0L)
			msLinkID = u.OverrideNull(row("LinkID"), "")
			msContact = u.OverrideBlank(row("Contact"), "")
			msAddress1 = u.OverrideNull(row("Address1"), "")
			msAddress2 = u.OverrideNull(row("Address2"), "")
			msAddress3 = u.OverrideNull(row("Address3"), "")
			msCity = u.OverrideNull(row("City"), "")
			msState = u.OverrideNull(row("State"), "")
			msPostalCode = u.OverrideNull(row("PostalCode"), "")
			msCountry = u.OverrideNull(row("Country"), "")
			msPhone = u.OverrideNull(row("Phone"), "")
			msFax = u.OverrideNull(row("Fax"), "")
			msMAddress1 = u.OverrideNull(row("MAddress1"), "")
			msMAddress2 = u.OverrideNull(row("MAddress2"), "")
			msMAddress3 = u.OverrideNull(row("MAddress3"), "")
			msMCity = u.OverrideNull(row("MCity"), "")
			msMState = u.OverrideNull(row("MState"), "")
			msMPostalCode = u.OverrideNull(row("MPostalCode"), "")
			msMCountry = u.OverrideNull(row("MCountry"), "")
			msMPhone = u.OverrideNull(row("MPhone"), "")
			msMFax = u.OverrideNull(row("MFax"), "")
			msMEmail = u.OverrideNull(row("MEmail"), "")
            msMMaterials = u.OverrideNull(row("MMaterials"), "")

            miPrintMaterialsInfo = u.OverrideNull(row("PrintMaterialsInfo"), 0L)

        Else
            ClearForm()
        End If
    End Sub

    ''' <summary>
    ''' Saves an existing record only when ValidateForm passes. Validation runs first so the vendor,
    ''' market and item keys it fills are current when the parameters are built.
    ''' </summary>
    Private Sub Update()

        If ValidateForm() Then

            ' Clears parameters left on the shared data object by earlier calls before building
            ' this list.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, u.DBValue(mlCompanyMediaKey), 0, 0)
            d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey), 0, 0)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
            d.AddParameter("@MediaKind", SqlDbType.SmallInt, 16, u.DBValue(miMediaKind), 0, 0)
            d.AddParameter("@Name", SqlDbType.VarChar, 250, u.DBValue(msName), 0, 0)
            d.AddParameter("@StationID", SqlDbType.VarChar, 50, u.DBValue(msStationID), 0, 0)
            d.AddParameter("@Date1Days", SqlDbType.Int, 16, u.DBValue(mlDate1Days), 0, 0)
            d.AddParameter("@Date2Days", SqlDbType.Int, 16, u.DBValue(mlDate2Days), 0, 0)
            d.AddParameter("@Date3Days", SqlDbType.Int, 16, u.DBValue(mlDate3Days), 0, 0)
            d.AddParameter("@Date4Days", SqlDbType.Int, 16, u.DBValue(mlDate4Days), 0, 0)
            d.AddParameter("@Date5Days", SqlDbType.Int, 16, u.DBValue(mlDate5Days), 0, 0)
            d.AddParameter("@Date6Days", SqlDbType.Int, 16, u.DBValue(mlDate6Days), 0, 0)
            d.AddParameter("@MediaMarketKey", SqlDbType.Int, 16, u.DBValue(mlMediaMarketKey), 0, 0)
            d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey), 0, 0)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
            d.AddParameter("@Contact", SqlDbType.VarChar, 200, u.DBValue(msContact), 0, 0)
            d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1), 0, 0)
            d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2), 0, 0)
            d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3), 0, 0)
            d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity), 0, 0)
            d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState), 0, 0)
            d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode), 0, 0)
            d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry), 0, 0)
            d.AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(msPhone), 0, 0)
            d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(msFax), 0, 0)
            d.AddParameter("@MAddress1", SqlDbType.VarChar, 100, u.DBValue(msMAddress1), 0, 0)
            d.AddParameter("@MAddress2", SqlDbType.VarChar, 100, u.DBValue(msMAddress2), 0, 0)
            d.AddParameter("@MAddress3", SqlDbType.VarChar, 100, u.DBValue(msMAddress3), 0, 0)
            d.AddParameter("@MCity", SqlDbType.VarChar, 100, u.DBValue(msMCity), 0, 0)
            d.AddParameter("@MState", SqlDbType.VarChar, 50, u.DBValue(msMState), 0, 0)
            d.AddParameter("@MPostalCode", SqlDbType.VarChar, 20, u.DBValue(msMPostalCode), 0, 0)
            d.AddParameter("@MCountry", SqlDbType.VarChar, 50, u.DBValue(msMCountry), 0, 0)
            d.AddParameter("@MPhone", SqlDbType.VarChar, 50, u.DBValue(msMPhone), 0, 0)
            d.AddParameter("@MFax", SqlDbType.VarChar, 50, u.DBValue(msMFax), 0, 0)
            d.AddParameter("@MEmail", SqlDbType.VarChar, 200, u.DBValue(msMEmail), 0, 0)
            d.AddParameter("@MMaterials", SqlDbType.VarChar, 4000, u.DBValue(msMMaterials), 0, 0)
            d.AddParameter("@PrintMaterialsInfo", SqlDbType.TinyInt, 16, u.DBValue(miPrintMaterialsInfo), 0, 0)
            ' These nine parameters have no inputs on this page and are always sent as database
            ' nulls.
            d.AddParameter("@Frequency", DBNull.Value, 0, 0)
            d.AddParameter("@MediaCategoryKey", DBNull.Value, 0, 0)
            d.AddParameter("@Commission", DBNull.Value, 0, 0)
            d.AddParameter("@MediaUnitTypeKey", DBNull.Value, 0, 0)
            d.AddParameter("@Circulation", DBNull.Value, 0, 0)
            d.AddParameter("@URL", DBNull.Value, 0, 0)
            d.AddParameter("@CallLetters", DBNull.Value, 0, 0)
            d.AddParameter("@Channel", DBNull.Value, 0, 0)
            d.AddParameter("@MediaAffiliateKey", DBNull.Value, 0, 0)

            d.ExecNonQuery("sptCompanyMediaUpdate")

            ' A negative return value means the procedure refused the save. Only -1, a duplicate
            ' ID, gets a message; other negative values add no error.
            If Not d.ReturnValue < 0 Then

                ' Reloading after success shows the values as stored and keeps the page in edit
                ' mode.
                mbAddMode = False
                ctlFormButtons.Updated()
                GetData()
            Else
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("A publication with this ID already exists")
                End If
            End If
        End If

    End Sub


    Private Sub Insert()

        If ValidateForm() Then
            d.RemoveParameters(False)
            d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey), 0, 0)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
            d.AddParameter("@MediaKind", SqlDbType.SmallInt, 16, u.DBValue(miMediaKind), 0, 0)
            d.AddParameter("@Name", SqlDbType.VarChar, 250, u.DBValue(msName), 0, 0)
            d.AddParameter("@StationID", SqlDbType.VarChar, 50, u.DBValue(msStationID), 0, 0)
            d.AddParameter("@Date1Days", SqlDbType.Int, 16, u.DBValue(mlDate1Days), 0, 0)
            d.AddParameter("@Date2Days", SqlDbType.Int, 16, u.DBValue(mlDate2Days), 0, 0)
            d.AddParameter("@Date3Days", SqlDbType.Int, 16, u.DBValue(mlDate3Days), 0, 0)
            d.AddParameter("@Date4Days", SqlDbType.Int, 16, u.DBValue(mlDate4Days), 0, 0)
            d.AddParameter("@Date5Days", SqlDbType.Int, 16, u.DBValue(mlDate5Days), 0, 0)
            d.AddParameter("@Date6Days", SqlDbType.Int, 16, u.DBValue(mlDate6Days), 0, 0)
            d.AddParameter("@MediaMarketKey", SqlDbType.Int, 16, u.DBValue(mlMediaMarketKey), 0, 0)
            d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey), 0, 0)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
            d.AddParameter("@Contact", SqlDbType.VarChar, 200, u.DBValue(msContact), 0, 0)
            d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(msAddress1), 0, 0)
            d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(msAddress2), 0, 0)
            d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(msAddress3), 0, 0)
            d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(msCity), 0, 0)
            d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(msState), 0, 0)
            d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(msPostalCode), 0, 0)
            d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(msCountry), 0, 0)
            d.AddParameter("@Phone", SqlDbType.VarChar, 50, u.DBValue(msPhone), 0, 0)
            d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(msFax), 0, 0)
            d.AddParameter("@MAddress1", SqlDbType.VarChar, 100, u.DBValue(msMAddress1), 0, 0)
            d.AddParameter("@MAddress2", SqlDbType.VarChar, 100, u.DBValue(msMAddress2), 0, 0)
            d.AddParameter("@MAddress3", SqlDbType.VarChar, 100, u.DBValue(msMAddress3), 0, 0)
            d.AddParameter("@MCity", SqlDbType.VarChar, 100, u.DBValue(msMCity), 0, 0)
            d.AddParameter("@MState", SqlDbType.VarChar, 50, u.DBValue(msMState), 0, 0)
            d.AddParameter("@MPostalCode", SqlDbType.VarChar, 20, u.DBValue(msMPostalCode), 0, 0)
            d.AddParameter("@MCountry", SqlDbType.VarChar, 50, u.DBValue(msMCountry), 0, 0)
            d.AddParameter("@MPhone", SqlDbType.VarChar, 50, u.DBValue(msMPhone), 0, 0)
            d.AddParameter("@MFax", SqlDbType.VarChar, 50, u.DBValue(msMFax), 0, 0)
            d.AddParameter("@MEmail", SqlDbType.VarChar, 200, u.DBValue(msMEmail), 0, 0)
            d.AddParameter("@MMaterials", SqlDbType.VarChar, 4000, u.DBValue(msMMaterials), 0, 0)
            d.AddParameter("@PrintMaterialsInfo", SqlDbType.TinyInt, 16, u.DBValue(miPrintMaterialsInfo), 0, 0)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptCompanyMediaInsert")

            ' The return value is checked only when the data layer reported no error of its own.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("A publication with this ID already exists")
                    End If
                    ' Staying in add mode means the next Save tries an insert again instead of
                    ' updating a record that does not exist.
                    mbAddMode = True

                Else
                    ' The new identity becomes the key, and GetData then loads the stored row so
                    ' the page moves into edit mode.
                    mlCompanyMediaKey = d.GetIdentity("@oIdentity")
                    mbAddMode = False
                    ctlFormButtons.Added()
                    GetData()

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Deletes the current record with no validation. A return of -1 means existing orders still
    ''' use it, and the page stays in edit mode; success adds the close script instead.
    ''' </summary>
    Private Sub Delete()

        d.RemoveParameters(False)
        d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, mlCompanyMediaKey, 0, 0)
        d.ExecNonQuery("sptCompanyMediaDelete")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted because it is used on existing orders")
                ' Keeps the edit buttons, since the record still exists.
                mbAddMode = False
            Else
                AddCloseScript()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Binds the contact grid to the contacts of the current key. Page_Load calls it on every
    ''' request, after any command has run.
    ''' </summary>
    Private Sub GetContactList()

        d.RemoveParameters(False)
        ' Unlike the other calls, this parameter is added without an explicit database type.
        d.AddParameter("@CompanyMediaKey", mlCompanyMediaKey, 0, 0)
        ContactList.DataSource = d.ExecuteDataView("sptCompanyMediaContactGetList")
        ContactList.DataBind()
        ContactList.Dispose()

    End Sub

    ''' <summary>
    ''' Copies the vendor's contact name, main address, phone and fax over the posted values for the
    ''' ChangeVendor command, without saving. A blank or unknown vendor ID leaves every field
    ''' unchanged and adds no error.
    ''' </summary>
    Private Sub GetVendorInfo()
        If msVendorID.Length > 0 Then
            mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1L)
            ' Any key above 0 means the vendor ID was accepted; the company row for that key is
            ' then read.
            If mlVendorKey > 0 Then
                row = f.GetCompanyRow(mlVendorKey)
                ' If no company row is found, the posted values are kept unchanged.
                If Not IsNothing(row) Then
                    msContact = u.OverrideBlank(row("ContactName"), "")
                    msAddress1 = u.OverrideNull(row("Address1"), "")
                    msAddress2 = u.OverrideNull(row("Address2"), "")
                    msAddress3 = u.OverrideNull(row("Address3"), "")
                    msCity = u.OverrideNull(row("City"), "")
                    msState = u.OverrideNull(row("State"), "")
                    msPostalCode = u.OverrideNull(row("PostalCode"), "")
                    msCountry = u.OverrideNull(row("Country"), "")
                    msPhone = u.OverrideNull(row("Phone"), "")
                    msFax = u.OverrideNull(row("Fax"), "")
                End If
            End If
        End If

    End Sub


End Class
End Namespace
