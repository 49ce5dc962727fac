' Lists active charge codes for the user to pick from. Page_Load reads its settings from the query
' string on first load or from the posted form on postback, and BindList fills PageList from
' sptCBCodeGetActiveList. The settings are then written back as hidden fields under the names the
' postback branch reads.
Namespace Root
Partial Public Class lookup_chargecodes
  Inherits GALTEVIO.Framework.Lookup


  Protected msSearchPhrase As String
  Protected mlSearchOption As Short
  protected msFormName as String = "Form1"
  protected msReturnControl as String

  protected mbPostOpener as boolean = False
  protected msPostActionField as string = ""
  protected msPostActionValue as String = ""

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
      msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
      ' First load sorts by CBCode whatever _sort was read above.
      msSort = "CBCode"
      ' use new qs
      msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
      msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
      If Len(msPostActionValue) > 0 Then
        mbPostOpener = True
      Else
        mbPostOpener = False
      End If
      BindList()
    Else
      msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
      msSort = u.OverrideBlank(Request.Form("_sort"))
      msFormName = u.OverrideBlank(Request.Form("FormName"))
      msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
      ' The posted PostOpener is replaced just below by whether a post action value exists.
      mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
      msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
      msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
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


  End Sub

  ''' <summary>
  ''' Searches charge codes by the phrase. A result of two or more rows is bound at once and the
  ''' method returns. Zero or one row, or d.Populated being false, falls through. On first load with
  ''' mbShowAll the codes are fetched again with a null code, so a search matching one code runs the
  ''' unfiltered query. On postback the narrow result is bound as it is.
  ''' </summary>
  Private Sub BindList()
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@CBCode", u.DBValue(msSearchPhrase))
    Dim ldvList As DataView = d.ExecuteDataView("sptCBCodeGetActiveList")

    PageList.Sort = msSort
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.ImagePath = "images/"
    If d.Populated Then
      If ldvList.Count > 1 Then
        PageList.DataSource = ldvList
        SetPaging(PageList, ldvList)
        PageList.DataBind()
        mlRecordCount = PageList.RecordCount
        Exit Sub
      End If
    End If

    If mbShowAll And IsPostBack = False Then
      d.RemoveParameters()
      ' The widened query takes the company from the LoggedCompanyKey session value, not from
      ' s.CompanyKey as the first query does.
      d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"))
      d.AddParameter("@CBCode", DBNull.Value)
      ldvList = d.ExecuteDataView("sptCBCodeGetActiveList")
    End If
    ' 1/25/08: Moved outside of the above if statement
    SetPaging(PageList, ldvList)
    PageList.DataBind()
    mlRecordCount = PageList.RecordCount
  End Sub

End Class
End Namespace
