' Serves a lookup popup of active media estimates, searched by estimate ID or name and optionally
' narrowed to one client and one GL company. Page_Load takes its settings from the query string on
' first load, where a ClientID is resolved to a key, or from posted fields on postback. It then
' calls GetList and writes the settings back as fields so the next postback can read them. GetList
' runs sptMediaEstimateGetActiveList, filters the returned rows in memory by GL company and
' client, may rerun with a blank phrase on first load, then pages the view into PageList.
Namespace Root
Public Class lookup_mediaestimate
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
    Private msSearchMode As String = "reports"
    Protected mlClientKey As Long
    Protected mlGLCompanyKey As Long
    ''' <summary>
    ''' 1 turns on the GL company row filter in GetList and 0 turns it off.
    ''' </summary>
    Protected miSearchGLCompany As Int32 = 1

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
            ' Search option 1 (Estimate ID) is the first-load default, while the posted value
            ' falls back to 0 instead.
            mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
            msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
            msSort = "EstimateID"
            msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
            msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))

            If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False
            ' A ClientID in the query string takes precedence over ClientKey and is resolved
            ' through f.ValidClient for the current company.
            If u.OverrideBlank(Request.QueryString("ClientID")).Length > 0 Then
                mlClientKey = f.ValidClient(s.CompanyKey, u.OverrideBlank(Request.QueryString("ClientID")), 0, -1)
            Else
                mlClientKey = u.OverrideBlank(Request.QueryString("ClientKey"), 0, "")
            End If
            mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLCompanyKey"), -1, "")

            ' A missing GLCompanyKey arrives as -1, which switches the GL company filter off, so
            ' the first load is not limited to one GL company.
            If mlGLCompanyKey = -1 Then
                miSearchGLCompany = 0
            End If

            msSearchMode = u.OverrideBlank(Request.QueryString("Mode"), "reports")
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

            If Len(msPostActionValue) > 0 Then
                mbPostOpener = True
            Else
                mbPostOpener = False
            End If

            ' Postback restores the client, GL company and filter flag from posted fields with 0
            ' as the fallback; GLCompanyKey and SearchGLCompany are the hidden fields registered
            ' at the end of the previous request.
            mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0, "")
            mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
            miSearchGLCompany = u.OverrideBlank(Request.Form("SearchGLCompany"), 0, "")
            msSearchMode = u.OverrideBlank(Request.Form("Mode"), "reports")
            GetList()
        End If

        ctlFormButtons.AddButton(" Search ")

        AddField("FormName", msFormName)
        AddField("ReturnControl", msReturnControl)
        AddField("PostOpener", mbPostOpener.ToString)
        AddField("PostActionField", msPostActionField)
        AddField("PostActionValue", msPostActionValue)
        AddField("_sort", msSort)
        ' GLCompanyKey and SearchGLCompany go through RegisterHiddenField rather than AddField;
        ' the postback branch reads both back from Request.Form by these names.
        RegisterHiddenField("GLCompanyKey", mlGLCompanyKey)
        RegisterHiddenField("SearchGLCompany", miSearchGLCompany)
        AddField("Mode", msSearchMode)

    End Sub

    ' page functions
    Private Sub GetList()

        Dim oActive As DataView
        Dim strRowFilter As String = ""

        ' Populate the grid
        If miSearchGLCompany = 1 And s.UseGLCompanies = True Then
            ' The GL company condition applies only when the filter flag is 1 and the company uses
            ' GL companies.
            strRowFilter = "FilterGLCompanyKey = " & mlGLCompanyKey
        End If

        ' Clauses are joined with AND; for example GL company 5 with flag 1 and client 12 gives
        ' 'FilterGLCompanyKey = 5 AND ClientKey = 12', while a client key of 0 adds no client
        ' clause.
        If mlClientKey > 0 Then
            If Len(strRowFilter) > 0 Then
                strRowFilter = strRowFilter + " AND "
            End If
            strRowFilter = strRowFilter + "ClientKey = " & mlClientKey
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@SearchOption", mlSearchOption, 0, 0)
        d.AddParameter("@SearchPhrase", msSearchPhrase, 0, 0)
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        d.AddParameter("@SearchMode", msSearchMode, 0, 0)

        oActive = d.ExecuteDataView("sptMediaEstimateGetActiveList")
        ' The filter is applied to the DataView after the query, so the procedure is not asked to
        ' narrow by client or GL company and the count checks below see only the filtered rows.
        oActive.RowFilter = strRowFilter

        ' The fallback queries run only on first load; postbacks keep exactly the user's search.
        If Not IsPostBack Then
            If d.Populated Then
                ' With mbShowAll set, exactly one matching row triggers a rerun with a blank
                ' search phrase and the same row filter; zero rows do not.
                If oActive.Count = 1 And mbShowAll Then
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                    d.AddParameter("@SearchOption", mlSearchOption, 0, 0)
                    d.AddParameter("@SearchPhrase", "", 0, 0)
                    d.AddParameter("@UserKey", s.UserKey, 0, 0)
                    d.AddParameter("@SearchMode", msSearchMode, 0, 0)

                    oActive = d.ExecuteDataView("sptMediaEstimateGetActiveList")
                    oActive.RowFilter = strRowFilter
                End If
            Else
                ' When d.Populated is false, the query reruns with a blank search phrase whether
                ' or not mbShowAll is set, and the same row filter is reapplied.
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                d.AddParameter("@SearchOption", mlSearchOption, 0, 0)
                d.AddParameter("@SearchPhrase", "", 0, 0)
                d.AddParameter("@UserKey", s.UserKey, 0, 0)
                d.AddParameter("@SearchMode", msSearchMode, 0, 0)

                oActive = d.ExecuteDataView("sptMediaEstimateGetActiveList")
                oActive.RowFilter = strRowFilter
            End If
        End If

        With PageList
            .Theme = mlTheme
            .s = s
            .ScrollingList = False
            .ImagePath = "images/"
            ' Sorting is handed to PageList here rather than set on the view.
            .Sort = msSort
            SetPaging(PageList, oActive)
            .DataBind()
            mlRecordCount = .RecordCount
        End With
    End Sub

    ' form control functions
    Protected Function SearchTypeDD() As String

        ' Populate Search Field DD
        Dim s As String

        ' Option values 1 and 2 are the mlSearchOption values sent as @SearchOption; DDSetSelected
        ' receives the current option as text to mark the selected entry.
        s = "<option value='1'>Estimate ID" & "</option>" & _
            "<option value='2'>Estimate Name" & "</option>"

        Return u.DDSetSelected(s, mlSearchOption.ToString)
    End Function

End Class
End Namespace
