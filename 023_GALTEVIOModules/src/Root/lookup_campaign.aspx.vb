' Lists campaigns for the user to pick from. Page_Load takes its settings from the query string on
' first load and from the posted form on postback, then calls GetList. Afterwards it writes the
' settings back as hidden fields whose names match the Request.Form keys the postback branch
' reads, so they survive each round trip. GetList chooses its stored procedure from
' s.RestrictToGLCompany and binds the result to PageList, while SearchTypeDD renders the
' search-option choices.
Namespace Root
Partial Public Class lookup_campaign
  Inherits GALTEVIO.Framework.Lookup


  Protected msSearchPhrase As String
  Protected mlSearchOption As Short
  protected msFormName as String = "Form1"
  protected msReturnControl as String

  protected mbPostOpener as boolean = False
  protected msPostActionField as string = ""
  protected msPostActionValue as String = ""
  protected msClientID as String

  protected mlClientKey as integer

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
  Dim msSort as string = ""
  dim msSearchMode as String = "reports"
  protected mlGLCompanyKey as Long

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Put user code to initialize the page here
    Me.ClientVendorAllowed = True
    InitPage()
    InitLookup()
    msStyle = "styles.aspx?CK=" & s.CompanyKey
    msSort = u.OverrideBlank(Request.Form("_sort"))
    If Not IsPostBack Then
      msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
      msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
      mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1)
      msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
      msClientID = u.OverrideBlank(Request.QueryString("ClientID"))
      ' On first load a missing ClientKey or GLCompanyKey becomes -1; on postback ClientKey has no
      ' default and GLCompanyKey defaults to 0.
      mlClientKey = u.OverrideBlank(Request.QueryString("ClientKey"), -1)
      ' First load sorts by CampaignID whatever _sort was read above.
      msSort = "CampaignID"
      msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
      msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
      ' PostOpener is derived rather than read: it is true exactly when a post action value
      ' exists, so PA=Refresh gives True and no PA gives False.
      If Len(msPostActionValue) > 0 Then
        mbPostOpener = True
      Else
        mbPostOpener = False
      End If
      mlGLCompanyKey = u.OverrideBlank(Request.QueryString("GLCompanyKey"), -1)
      msSearchMode = u.OverrideBlank(Request.QueryString("Mode"), "reports")
      GetList()
    Else
      msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
      ' SearchOption defaults to 0 on postback, a value matching neither entry in SearchTypeDD,
      ' while the first load defaults to 1.
      mlSearchOption = u.OverrideBlank(Request.Form("SearchOption"), 0)
      msSort = u.OverrideBlank(Request.Form("_sort"))
      msFormName = u.OverrideBlank(Request.Form("FormName"))
      msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
      mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
      msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
      msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
      msClientID = u.OverrideBlank(Request.Form("ClientID"))
      mlClientKey = u.OverrideBlank(Request.Form("ClientKey"))
      ' The posted PostOpener read just above is overwritten by the same rule used on first load.
      If Len(msPostActionValue) > 0 Then
        mbPostOpener = True
      Else
        mbPostOpener = False
      End If
      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0)
      msSearchMode = u.OverrideBlank(Request.Form("Mode"), "reports")
      GetList()
    End If

    ctlFormButtons.AddButton(" Search ")

    AddField("FormName", msFormName)
    AddField("ReturnControl", msReturnControl)
    AddField("PostOpener", mbPostOpener.ToString)
    AddField("PostActionField", msPostActionField)
    AddField("PostActionValue", msPostActionValue)
    AddField("ClientID", msClientID)
    AddField("ClientKey", mlClientKey)
    ' GLCompanyKey and Mode go out through RegisterHiddenField instead of AddField, but the
    ' postback branch reads them back from Request.Form like the others.
    RegisterHiddenField("GLCompanyKey", mlGLCompanyKey)
    RegisterHiddenField("Mode", msSearchMode)
    AddField("_sort", msSort)

  End Sub

  ''' <summary>
  ''' Runs the search and, on first load only, widens it. If d.Populated holds and exactly one row
  ''' matched with mbShowAll set, or if d.Populated is false, the same procedure runs again with an
  ''' empty search phrase. A first load with Search=ABC matching one campaign and mbShowAll true
  ''' therefore runs the unfiltered query. On postback the filtered result is kept.
  ''' </summary>
  Private Sub GetList()
    Dim ldvList As DataView

    ' The restricted procedure takes GLCompanyKey, UserKey and SearchMode on top of the parameters
    ' sptCampaignLookup receives.
    If s.RestrictToGLCompany = True Then

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", s.CompanyKey)
      d.AddParameter("@SearchOption", mlSearchOption)
      d.AddParameter("@ClientID", u.DBValue(msClientID))
      d.AddParameter("@ClientKey", u.DBValue(mlClientKey))
      d.AddParameter("@SearchPhrase", msSearchPhrase)
      d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
      d.AddParameter("@UserKey", s.UserKey)
      d.AddParameter("@SearchMode", msSearchMode)
      ldvList = d.ExecuteDataView("spLookupRestrictCampaign")

      If Not Me.IsPostBack Then

        If d.Populated Then
          If ldvList.Count = 1 And mbShowAll Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@SearchOption", mlSearchOption)
            d.AddParameter("@ClientID", u.DBValue(msClientID))
            d.AddParameter("@ClientKey", u.DBValue(mlClientKey))
            d.AddParameter("@SearchPhrase", "")
            d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
            d.AddParameter("@UserKey", s.UserKey)
            d.AddParameter("@SearchMode", msSearchMode)
            ldvList = d.ExecuteDataView("spLookupRestrictCampaign")
          End If
        Else
          d.RemoveParameters()
          d.AddParameter("@CompanyKey", s.CompanyKey)
          d.AddParameter("@SearchOption", mlSearchOption)
          d.AddParameter("@ClientID", u.DBValue(msClientID))
          d.AddParameter("@ClientKey", u.DBValue(mlClientKey))
          d.AddParameter("@SearchPhrase", "")
          d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
          d.AddParameter("@UserKey", s.UserKey)
          d.AddParameter("@SearchMode", msSearchMode)
          ldvList = d.ExecuteDataView("spLookupRestrictCampaign")
        End If
      End If

    Else

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", s.CompanyKey)
      d.AddParameter("@SearchOption", mlSearchOption)
      d.AddParameter("@ClientID", u.DBValue(msClientID))
      d.AddParameter("@ClientKey", u.DBValue(mlClientKey))
      d.AddParameter("@SearchPhrase", msSearchPhrase)
      ldvList = d.ExecuteDataView("sptCampaignLookup")

      If Not Me.IsPostBack Then
        If d.Populated Then
          If ldvList.Count = 1 And mbShowAll Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@SearchOption", mlSearchOption)
            d.AddParameter("@ClientID", u.DBValue(msClientID))
            d.AddParameter("@ClientKey", u.DBValue(mlClientKey))
            d.AddParameter("@SearchPhrase", "")
            ldvList = d.ExecuteDataView("sptCampaignLookup")
          End If
        Else
          d.RemoveParameters()
          d.AddParameter("@CompanyKey", s.CompanyKey)
          d.AddParameter("@SearchOption", mlSearchOption)
          d.AddParameter("@ClientID", u.DBValue(msClientID))
          d.AddParameter("@ClientKey", u.DBValue(mlClientKey))
          d.AddParameter("@SearchPhrase", "")
          ldvList = d.ExecuteDataView("sptCampaignLookup")
        End If
      End If

    End If


    ' Sort and display settings go on PageList before SetPaging and DataBind, and the record count
    ' is read only after binding.
    With PageList
      .Theme = mlTheme
      .s = Me.s
      .ScrollingList = False
      .ImagePath = "images/"
      .Sort = msSort
      SetPaging(Pagelist, ldvList)
      .DataBind()
      mlRecordCount = .RecordCount
    End With
  End Sub

  ''' <summary>
  ''' Builds the two search-type options, Campaign ID as 1 and Campaign Name as 2, and passes them
  ''' with the current mlSearchOption to u.DDSetSelected to mark the matching entry.
  ''' </summary>
  Protected Function SearchTypeDD() As String
    Dim lsReturn As String
    lsReturn = "<option value='1'>Campaign ID</option>" &
               "<option value='2'>Campaign Name</option>"
    Return u.DDSetSelected(lsReturn, mlSearchOption.ToString)
  End Function

End Class
End Namespace
