' Serves a lookup popup of purchase orders for the current company and one vendor, searched by an
' ID phrase. On first load the vendor comes from a VendorID in the query string, resolved through
' f.ValidVendor. On postback its key is read back from the VendorKey field that Page_Load writes
' at the end of every request. Page_Load then calls GetList, which runs spLookupPO, may rerun it
' with '%' on first load, then sorts and pages the view into PageList. SearchTypeDD builds the
' option markup for the search-type dropdown.
Namespace Root
Public Class lookup_po
	Inherits GALTEVIO.Framework.Lookup

	' constructor
	Public Sub New()
	End Sub 'New

	' variables
	Protected msSearchPhrase As String
	Protected mlSearchOption As Int16
	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
    Private msSort As String = ""
    Protected msVendorID As String
    Protected mlVendorKey As Long

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub 'InitializeComponent

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	' page events
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		ClientVendorAllowed = True
		InitPage("", "")
		InitLookup()

        msStyle = "styles.aspx?CK=" & s.CompanyKey
		msSort = u.OverrideBlank(Request.Form("_sort"))

		If Not IsPostBack Then

            msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
            msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
            msVendorID = u.OverrideBlank(Request.QueryString("VendorID"))
            ' f.ValidVendor resolves the VendorID text against the current company.
            mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 0, -1)
            ' Option 1 is the first-load default, while postback falls back to 0.
            mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
            msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
            ' PurchaseOrderNumber is the initial sort, replacing the _sort value read before the
            ' branch.
            msSort = "PurchaseOrderNumber"
            msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
            msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))

            If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False
            GetList()
        Else
            msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
            mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
            msSort = u.OverrideBlank(Request.Form("_sort"))
            ' The vendor key is not resolved again on postback; it comes from the VendorKey field,
            ' or 0 if missing.
            mlVendorKey = u.OverrideBlank(Request.Form("VendorKey"), 0, "")
            msFormName = u.OverrideBlank(Request.Form("FormName"))
            msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
            mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
            msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
            msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))

            If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False

            GetList()
        End If

        AddField("FormName", msFormName)
        AddField("ReturnControl", msReturnControl)
        AddField("PostOpener", mbPostOpener.ToString)
        AddField("PostActionField", msPostActionField)
        AddField("PostActionValue", msPostActionValue)
        ' Written back under the same name the postback branch reads, which keeps the vendor fixed
        ' across searches.
        AddField("VendorKey", mlVendorKey)
        AddField("_sort", msSort)

    End Sub

    ' page functions
    Private Sub GetList()

        ' Get list
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@VendorKey", mlVendorKey, 0, 0)
        ' The phrase passes through u.DBValue before becoming @ID, and the fallback does the same
        ' with '%'.
        d.AddParameter("@ID", u.DBValue(msSearchPhrase), 0, 0)

        Dim oDataView As DataView = d.ExecuteDataView("spLookupPO")

        If Not IsNothing(oDataView) Then
            ' The fallback runs only on first load with mbShowAll set, when the vendor's search
            ' returned zero or one order; the vendor key stays the same.
            If oDataView.Count <= 1 And Not IsPostBack And mbShowAll Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                d.AddParameter("@VendorKey", mlVendorKey, 0, 0)
                d.AddParameter("@ID", u.DBValue("%"), 0, 0)
                oDataView = d.ExecuteDataView("spLookupPO")
            End If
        End If

        ' Sorting is skipped when no sort column is known or the query returned Nothing.
        If msSort.Length > 0 And Not oDataView Is Nothing Then
            oDataView.Sort = msSort
        End If
        SetPaging(PageList, oDataView)

        PageList.s = s
        PageList.Theme = mlTheme
        DataBind()
        mlRecordCount = PageList.RecordCount

    End Sub

    ' form control functions
    Protected Function SearchTypeDD() As String


		' Populate Search Field DD
		Dim sOptions As String

		' Two options with values 1 and 2, labelled with s.LangS("Client") followed by ID or Name;
		' u.DDSetSelected receives mlSearchOption as text to mark the current one.
		sOptions = "<option value='1'>" & s.LangS("Client") & " ID" & "</option>" & _
			"<option value='2'>" & s.LangS("Client") & " Name" & "</option>"

		Return u.DDSetSelected(sOptions, mlSearchOption.ToString)
	End Function

End Class
End Namespace
