' Serves a lookup popup of media markets for the current company, searched by a phrase and
' narrowed by a PO kind. Page_Load reads its settings from the query string on first load or from
' posted fields on postback. It then calls GetList and writes the settings back as fields under
' the names the postback branch reads. GetList configures PageList, runs
' sptMediaMarketGetLookupList, may rerun it with '%' as the search value, and pages the result.
Namespace Root
Public Class lookup_mediamarket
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
	Protected mlMediaMarketKey As Long
    Protected msMarketID As String
	Private msSort As String = ""
    Protected mlCompanyKey As Long
    Protected iPOKind As Integer
    Protected iItemKey As Long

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
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			' MarketID is the initial sort column, replacing the _sort value read before the
			' branch.
			msSort = "MarketID"
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
            msMarketID = u.OverrideBlank(Request.QueryString("MarketID"), "")

			' Post-opener mode is on exactly when PA is non-empty.
			If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False
            iPOKind = u.OverrideBlank(Request.QueryString("POKind"), 0, "")
			GetList()
		Else
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))

            ' The posted PostOpener value is overridden by whether PostActionValue is non-empty.
            If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False

            iPOKind = u.OverrideBlank(Request.Form("POKind"), 0, "")

			GetList()
		End If

		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("_sort", msSort)
		AddField("MediaMarketKey", mlMediaMarketKey)
        ' POKind is written back so the next postback reads the same kind from Request.Form.
        AddField("POKind", iPOKind)

    End Sub

	' page functions
	Private Sub GetList()

		' Populate the grid
        PageList.Sort = msSort
        ' PageList is configured before the data is fetched, and sorting is left to PageList.Sort
        ' rather than the DataView.
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.ImagePath = "images/"

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@SearchValue", msSearchPhrase, 0, 0)
        ' u.DBValue gets iPOKind with 0 as its second argument, the same for the first query and
        ' the fallback.
        d.AddParameter("@POKind", u.DBValue(iPOKind, 0), 0, 0)
        Dim oDataView As DataView = d.ExecuteDataView("sptMediaMarketGetLookupList")

        If Not IsNothing(oDataView) Then
            ' On first load only, with mbShowAll set, zero or one matching market triggers a rerun
            ' with '%' as @SearchValue and the same PO kind.
            If oDataView.Count <= 1 And Not IsPostBack And mbShowAll Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                d.AddParameter("@SearchValue", "%", 0, 0)
                d.AddParameter("@POKind", u.DBValue(iPOKind, 0), 0, 0)
                oDataView = d.ExecuteDataView("sptMediaMarketGetLookupList")
            End If
        End If


        SetPaging(PageList, oDataView)

        PageList.DataBind()
        mlRecordCount = PageList.RecordCount

    End Sub

End Class
End Namespace
