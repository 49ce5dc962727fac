' Serves a vendor lookup popup and lists matching vendors in the paged PageList grid. On the first
' request its settings come from the query string; on postbacks they come from hidden fields that
' the page wrote itself. Page_Load gathers this state and calls GetList, which queries and binds.
' The closing AddField calls then write the state back so the next postback can restore it.
' GetList picks spLookupRestrictVendor or spLookupVendor depending on s.RestrictToGLCompany, and
' SearchTypeDD renders the choice between searching by ID or by name.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework
Imports wjc = GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.Converters

Namespace Root

Public Class lookup_vendor
	Inherits GALTEVIO.Framework.Lookup
	
	Protected msSearchPhrase As String
	Protected mlSearchOption As Short
	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""
	Private msSort As String = ""
	Private msSearchMode As String = "reports"
	Private mlGLCompanyKey As Long

#Region " Web Form Designer Generated Code "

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
		
		
		ClientVendorAllowed = True
		InitPage()
		InitLookup()
		
		msStyle = "styles.aspx?CK=" & s.CompanyKey

		' The sort read here is replaced on both branches below: on the first load with VendorID,
		' and on postback by re-reading _sort.
		msSort = u.OverrideBlank(request.Form("_sort"))

		SetFocus("SearchPhrase")
		' The first request comes from the opener with query-string settings; postbacks come from
		' this page's own form, whose hidden fields were written by the AddField calls at the end
		' of this method.
		If Not IsPostBack Then

			msFormName = u.OverrideBlank(request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(request.QueryString("RC"))
			mlSearchOption = u.OverrideBlank(request.QueryString("SO"), 1, "")
			msSearchPhrase = u.OverrideBlank(request.QueryString("Search"))
			msSort = "VendorID"
			msPostActionField = u.OverrideBlank(request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(request.QueryString("PA"))
			' A post action counts only when PA carries a value, so a request with PA=Refresh
			' gives True and one with no PA gives False.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If
			msSearchMode = u.OverrideBlank(request.QueryString("Mode"), "reports")
			mlGLCompanyKey = u.OverrideBlank(request.QueryString("GLK"), 0, "")

			GetList()
		Else			
			msSearchPhrase = u.OverrideBlank(request.Form("SearchPhrase"), "")
			mlSearchOption = u.OverrideBlank(request.Form("SearchOption"), 0, "")
			msSort = u.OverrideBlank(request.Form("_sort"))
			msFormName = u.OverrideBlank(request.Form("FormName"))
			msReturnControl = u.OverrideBlank(request.Form("ReturnControl"))
			' The posted PostOpener value is replaced just below by the test on PostActionValue,
			' so the PostActionValue field is what really carries this flag across postbacks.
			mbPostOpener = u.OverrideBlank(request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(request.Form("PostActionValue"))
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If
			msSearchMode = u.OverrideBlank(request.Form("Mode"), "reports")
			mlGLCompanyKey = u.OverrideBlank(request.Form("GLK"), 0, "")

			GetList()
		End If

		ctlFormButtons.AddButton(" Search ")
		ctlFormButtons.AddButton(" New ", "javascript:NewCompany();")

		' These hidden fields are the page's only memory between requests, so a new setting read
		' above must also be written here or it is lost on the next postback.
		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString())
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)
		AddField("Mode", msSearchMode)
		AddField("GLK", CStr(mlGLCompanyKey))
		AddField("_sort", msSort)
	End Sub

	Private Sub GetList()
		Dim dv As DataView

		' When MaxRows is configured, the SET ROWCOUNT cap has to stay on the same connection as
		' the lookup query, so AutoCloseConnection is turned off before it is issued.
		If u.GetAppSetting("MaxRows").Length > 0 Then
			d.AutoCloseConnection = False
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "SET ROWCOUNT " & u.GetAppSetting("MaxRows"), True)
		End If

		If s.RestrictToGLCompany Then

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", s.CompanyKey)
			d.AddParameter("@SearchOption", mlSearchOption)
			d.AddParameter("@SearchPhrase", msSearchPhrase)
			d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
			d.AddParameter("@UserKey", s.UserKey)
			d.AddParameter("@SearchMode", msSearchMode)
			dv = d.ExecuteDataView("spLookupRestrictVendor")

			' Only on the first load, a search that finds exactly one vendor while mbShowAll is
			' on, or one that leaves d.Populated false, is rerun with a blank phrase; postbacks
			' keep the filtered result.
			If Not Page.IsPostBack Then

			
				If d.Populated Then
					If dv.Count = 1 And mbShowAll Then
						d.RemoveParameters()
						d.AddParameter("@CompanyKey", s.CompanyKey)
						d.AddParameter("@SearchOption", mlSearchOption)
						d.AddParameter("@SearchPhrase", "")
						d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
						d.AddParameter("@UserKey", s.UserKey)
						d.AddParameter("@SearchMode", msSearchMode)
						dv = d.ExecuteDataView("spLookupRestrictVendor")
					End If
				Else
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", s.CompanyKey)
					d.AddParameter("@SearchOption", mlSearchOption)
					d.AddParameter("@SearchPhrase", "")
					d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
					d.AddParameter("@UserKey", s.UserKey)
					d.AddParameter("@SearchMode", msSearchMode)
					dv = d.ExecuteDataView("spLookupRestrictVendor")
				End If
			End If
		Else
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
			d.AddParameter("@SearchOption", mlSearchOption)
			d.AddParameter("@SearchPhrase", msSearchPhrase)
			dv = d.ExecuteDataView("spLookupVendor")
			' This branch reruns with a blank phrase on zero or one rows (Count <= 1), unlike the
			' restricted branch's Count = 1, and its not-Populated rerun happens on postbacks too.
			' The company key comes from the LoggedCompanyKey session value rather than
			' s.CompanyKey.
			If d.Populated Then
				If dv.Count <= 1 And Not Page.IsPostBack And mbShowAll Then
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
					d.AddParameter("@SearchOption", mlSearchOption)
					d.AddParameter("@SearchPhrase", "")
					dv = d.ExecuteDataView("spLookupVendor")
				End If
			Else
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
				d.AddParameter("@SearchOption", mlSearchOption)
				d.AddParameter("@SearchPhrase", "")
				dv = d.ExecuteDataView("spLookupVendor")
			End If

		End If

		' Lifts the row cap with SET ROWCOUNT 0 so later statements on this connection are not
		' limited to MaxRows rows, then closes the connection that was kept open for the query.
		If u.GetAppSetting("MaxRows").Length > 0 Then
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "SET ROWCOUNT 0", True)
			d.CloseConnection()
			d.AutoCloseConnection = False
		End If


		' Paging and sort are set before DataBind, and mlRecordCount is read from PageList only
		' after binding.
		SetPaging(PageList, dv)
		PageList.Sort = msSort
		PageList.ScrollingList = False
		PageList.ImagePath = "images/"
		PageList.s = s
		PageList.Theme = mlTheme
		DataBind()
		mlRecordCount = PageList.RecordCount

		dv.Dispose()
	End Sub

	''' <summary>
	''' The option values 1 and 2 match the SO and SearchOption inputs read in Page_Load. The
	''' current mlSearchOption goes along with the markup, so that a value of 2 shows Vendor Name as
	''' the last choice.
	''' </summary>
	Protected Function SearchTypeDD() As String
		Dim sDD As String

		sDD = "<option value='1'>Vendor ID</option>" _
		& "<option value='2'>Vendor Name</option>"

		Return u.DDSetSelected(sDD, mlSearchOption.ToString)
	End Function

End Class

End Namespace
