' Serves a billing group lookup that lists matches from spLookupBillingGroup in a paged list. On
' first load its options come from the query string; the page then writes them back as form and
' hidden fields, so every postback reads the same values from the form. GetList runs the search
' and, on first load only, widens it to an empty phrase when d.Populated is false or when a single
' row came back with mbShowAll set.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography.X509Certificates
Imports System.Web.UI
Imports System.Xml.XPath


Imports GALTEVIO.Framework

Namespace Root
Partial Class lookup_billinggroup
	Inherits GALTEVIO.Framework.Lookup

	#Region "Declarations"
    Protected msSearchPhrase As String
    Protected mlSearchOption As Short
	Protected msFormName As String = "Form1"
    Protected msReturnControl As String
	Protected mbPostOpener As Boolean = False
    Protected msPostActionField As String = ""
    Protected msPostActionValue As String = ""
	Private msSort As String = ""
    Private msSearchMode As String = "reports"
    Protected mlGLCompanyKey As Long
#End Region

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
		ClientVendorAllowed = True 'overrides user preferences
		InitPage("", "")
		InitLookup()

		msStyle = "styles.aspx?CK=" & s.CompanyKey

		' Read for both cases, but first load then replaces it with BillingGroupCode and a
		' postback reads the same field again.
		msSort = u.OverrideBlank(Request.Form("_sort"))

		If Not IsPostBack Then
			#Region "Not Postback"

		msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
		msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
		msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
		msSort = "BillingGroupCode"
        msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
        msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
		' PostOpener is on exactly when a non-empty PA value is given, and off when PA is missing
		' or blank.
		If Len(msPostActionValue) > 0 Then
			mbPostOpener = True
		Else
			mbPostOpener = False

		End If

            mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLCompanyKey"), 0, "")
            msSearchMode = u.OverrideBlank(Request.QueryString("Mode"), "reports")

            GetList()

			#End Region 'Not Postback
        Else

			#Region "Postback"

		msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
		msSort = u.OverrideBlank(Request.Form("_sort"))
		msFormName = u.OverrideBlank(Request.Form("FormName"))
		msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
		' The posted PostOpener value is replaced just below, so, as on first load, mbPostOpener
		' follows whether PostActionValue is non-empty.
		mbPostOpener = CBool(u.OverrideBlank(Request.Form("PostOpener"), "False"))
        msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
        msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
        If Len(msPostActionValue) > 0 Then
            mbPostOpener = True
        Else
            mbPostOpener = False

        End If

            mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
            msSearchMode = u.OverrideBlank(Request.Form("Mode"), "reports")


            GetList()

			#End Region 'Postback

		End If


		' Writes every option back to the page so the postback branch can read it. FormName,
		' ReturnControl, PostOpener, PostActionField, PostActionValue and _sort go through
		' AddField, and GLCompanyKey and Mode are written as hidden fields.
		ctlFormButtons.AddButton(" Search ")
		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("PostOpener", mbPostOpener.ToString)
        AddField("PostActionField", msPostActionField)
        AddField("PostActionValue", msPostActionValue)
        RegisterHiddenField("GLCompanyKey", mlGLCompanyKey)
        RegisterHiddenField("Mode", msSearchMode)

        AddField("_sort", msSort)

    End Sub

    ''' <summary>
    ''' Runs spLookupBillingGroup for the current company, user, GL company, search mode and phrase.
    ''' It then binds the rows to PageList with the chosen sort and paging and keeps the count in
    ''' mlRecordCount.
    ''' </summary>
    Private Sub GetList()

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@SearchPhrase", msSearchPhrase, 0, 0)
        d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        d.AddParameter("@SearchMode", msSearchMode, 0, 0)
        Dim oView As DataView = d.ExecuteDataView("spLookupBillingGroup")

        ' Only on first load is the result replaced by the list for an empty phrase, for example
        ' when a phrase matches a single group with mbShowAll set or when d.Populated is false. On
        ' postback, searches are shown as returned, even when empty.
        If Not IsPostBack Then

			If d.Populated Then
				If oView.Count = 1 And mbShowAll = True Then
        	        d.RemoveParameters(False)
            	    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                	d.AddParameter("@SearchPhrase", "", 0, 0)
                	d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
                	d.AddParameter("@UserKey", s.UserKey, 0, 0)
                    d.AddParameter("@SearchMode", msSearchMode, 0, 0)
                	oView = d.ExecuteDataView("spLookupBillingGroup")
            	End If

			Else
        	            d.RemoveParameters(False)
        	            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                	    d.AddParameter("@SearchPhrase", "", 0, 0)
                	    d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
                	    d.AddParameter("@UserKey", s.UserKey, 0, 0)
                        d.AddParameter("@SearchMode", msSearchMode, 0, 0)
                	    oView = d.ExecuteDataView("spLookupBillingGroup")

			End If

		End If

        ' The sort comes from msSort, which is either the BillingGroupCode default from first load
        ' or the posted _sort field, and SetPaging applies paging to this view before DataBind.
        With PageList
            .Theme = mlTheme
            .s = s
            .ScrollingList = False
            .ImagePath = "images/"
            .Sort = msSort
            SetPaging(PageList, oView)
            .DataBind()
            mlRecordCount = .RecordCount
        End With

    End Sub

End Class
End Namespace
