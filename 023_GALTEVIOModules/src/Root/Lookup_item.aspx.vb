' Serves an item picker that lists rows from sptItemGetLookupList for the LoggedCompanyKey session
' value, filtered by the typed item ID, item type, GL company and vendor. Page_Load reads settings
' from the query string first and from posted fields afterwards, then calls BindList, which picks
' GetFullList or GetList depending on s.Right("purch_viewiteminfo"). Both list methods run the
' same query and bind at once when it returns more than one row. Otherwise, on the first request
' with mbShowAll set, they rerun it without the item ID before binding. AddField writes the
' settings back for the next postback.
Imports GALTEVIO.Framework

Namespace Root
Public Class lookup_item
	Inherits GALTEVIO.Framework.Lookup

	Protected msSearchPhrase As String
	Protected mlSearchOption As Short

	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Protected miItemType As Long = 0
	Protected msVendorID As String = ""
	Private msSort As String = ""
	Protected mlGLCompanyKey As Long
	Private msSearchMode As String = "reports"

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
		ClientVendorAllowed = True
		InitPage()
		InitLookup()
		msStyle = "styles.aspx?CK=" & s.CompanyKey

		msSort = u.OverrideBlank(Request.Form("_sort"))

		If IsPostBack = False Then
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
			msSort = "ItemID"
			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
			' ItemType falls back to 0, which is passed unchanged as @ItemType.
			miItemType = u.OverrideBlank(Request.QueryString("ItemType"), 0, "")
			msVendorID = u.OverrideBlank(Request.QueryString("VendorID"))

			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If
			' GLCompanyKey falls back to -1 on the first request but to 0 on postbacks; the value
			' is round-tripped through the GLCompanyKey field.
			mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLCompanyKey"), -1, "")	'CORE-21031
			msSearchMode = u.OverrideBlank(Request.QueryString("Mode"), "reports")	'CORE-21031
			BindList()
		Else
			msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
			msSort = u.OverrideBlank(Request.Form("_sort"))

			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			miItemType = u.OverrideBlank(Request.Form("ItemType"), 0, "")
			msVendorID = u.OverrideBlank(Request.QueryString("VendorID"))
			mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")	'CORE-21031
			msSearchMode = u.OverrideBlank(Request.Form("Mode"), "reports")	'CORE-21031

			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			BindList()
		End If

		ctlFormButtons.AddButton("Search")

		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("_sort", msSort)
		' ItemType, VendorID, GLCompanyKey and Mode are written back so they reach the next
		' postback's reads.
		AddField("ItemType", CStr(miItemType))
		AddField("VendorID", msVendorID)
		AddField("GLCompanyKey", CStr(mlGLCompanyKey))	'CORE-21031
		AddField("Mode", msSearchMode) 'CORE-21031

	End Sub

	Private Sub BindList()
		' Holders of the purch_viewiteminfo right get the fuller PageFullList and everyone else
		' gets PageList. Both use the same procedure and parameters.
		If s.Right("purch_viewiteminfo") Then
			GetFullList()
		Else
			GetList()
		End If
	End Sub

	Private Sub GetList()
		Dim DV As DataView

		d.RemoveParameters(False)		'CORE-21031
		d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
		d.AddParameter("@ItemType", miItemType)
		d.AddParameter("@ItemID", msSearchPhrase)
		d.AddParameter("@GLCompanyKey", mlGLCompanyKey)	 'CORE-15919
		d.AddParameter("@VendorID", msVendorID)
		DV = d.ExecuteDataView("sptItemGetLookupList")
		' The sort is set before either binding path below, so both outcomes use it; the first
		' load sorts by ItemID.
		PageList.Sort = msSort
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.ImagePath = "images/"

		' More than one row is bound at once and the method stops. An unpopulated result, or one
		' with a single row or none, falls through to the code below.
		If d.Populated Then
			If DV.Count > 1 Then
				SetPaging(PageList, DV)
				PageList.DataBind()
				mlRecordCount = PageList.RecordCount
				Exit Sub
			End If
		End If

		' The unfiltered rerun with an empty ItemID happens only on the first request with
		' mbShowAll set. For example, a Search value matching one item opens the full list
		' instead, while on postbacks the single-row result is bound as it is.
		If mbShowAll = True And IsPostBack = False Then
			d.RemoveParameters(False)		'CORE-21031
			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
			d.AddParameter("@ItemType", miItemType)
			d.AddParameter("@ItemID", "")
			d.AddParameter("@GLCompanyKey", mlGLCompanyKey)	 'CORE-15919
			d.AddParameter("@VendorID", msVendorID)
			DV = d.ExecuteDataView("sptItemGetLookupList")

		End If

		SetPaging(PageList, DV)
		PageList.DataBind()
		mlRecordCount = PageList.RecordCount

	End Sub

	Private Sub GetFullList()
		Dim DV As DataView

		d.RemoveParameters(False)		'CORE-21031
		d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
		d.AddParameter("@ItemType", miItemType)
		d.AddParameter("@ItemID", msSearchPhrase)
		d.AddParameter("@GLCompanyKey", mlGLCompanyKey)	 'CORE-15919
		d.AddParameter("@VendorID", msVendorID)
		DV = d.ExecuteDataView("sptItemGetLookupList")

		PageFullList.Sort = msSort
		PageFullList.s = s
		PageFullList.Theme = mlTheme
		PageFullList.ImagePath = "images/"

		' The same fall-through rules as GetList apply here, but the results go to PageFullList.
		If d.Populated Then
			If DV.Count > 1 Then
				SetPaging(PageFullList, DV)
				PageFullList.DataBind()
				mlRecordCount = PageFullList.RecordCount
				Exit Sub
			End If
		End If

		If mbShowAll = True And IsPostBack = False Then
			d.RemoveParameters(False)		'CORE-21031
			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
			d.AddParameter("@ItemType", miItemType)
			d.AddParameter("@ItemID", "")
			d.AddParameter("@GLCompanyKey", mlGLCompanyKey)	 'CORE-15919
			d.AddParameter("@VendorID", msVendorID)
			DV = d.ExecuteDataView("sptItemGetLookupList")

		End If

		SetPaging(PageFullList, DV)
		PageFullList.DataBind()
		mlRecordCount = PageFullList.RecordCount
	End Sub

End Class
End Namespace
