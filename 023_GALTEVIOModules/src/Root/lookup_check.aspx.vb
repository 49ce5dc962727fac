' Lists checks for a client. Page_Load reads its settings, including a ClientKey that defaults to
' 0, from the query string on first load or from the posted form on postback. GetList fills
' PageList from sptInvoiceGetCheckLookup, and the settings, search phrase included, go back out as
' hidden fields for the next postback.
Namespace Root
Partial Public Class lookup_check
  Inherits GALTEVIO.Framework.Lookup


  Protected msSearchPhrase As String
  Protected mlSearchOption As Short
  protected msFormName as String = "Form1"
  protected msReturnControl as String

  protected mbPostOpener as boolean = False
  protected msPostActionField as string = ""
  protected msPostActionValue as String = ""

  Protected mlClientKey as Long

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
      ' First load sorts by CheckDate whatever _sort was read above.
      msSort = "CheckDate"
      ' use new qs
      msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
      msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
      mlClientKey = u.OverrideBlank(Request.QueryString("ClientKey"), 0)
      If Len(msPostActionValue) > 0 Then
        mbPostOpener = True
      Else
        mbPostOpener = False
      End If
      GetList()
    Else
      msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
      msSort = u.OverrideBlank(Request.Form("_sort"))
      msFormName = u.OverrideBlank(Request.Form("FormName"))
      msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
      mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
      msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
      msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
      mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0)
      If Len(msPostActionValue) > 0 Then
        mbPostOpener = True
      Else
        mbPostOpener = False
      End If
      GetList()
    End If


    AddField("FormName", msFormName)
    AddField("ReturnControl", msReturnControl)
    AddField("PostOpener", mbPostOpener.ToString)
    AddField("PostActionField", msPostActionField)
    AddField("PostActionValue", msPostActionValue)
    AddField("SearchPhrase", msSearchPhrase)
    AddField("ClientKey", mlClientKey)
    AddField("_sort", msSort)

  End Sub

  ''' <summary>
  ''' Looks up checks by the client key and the search phrase as reference number. On first load
  ''' with mbShowAll, a result of zero or one row is replaced by a second query with "%" in place of
  ''' the phrase. The check is skipped when the view is Nothing.
  ''' </summary>
  Private Sub GetList()
    d.RemoveParameters()
    d.AddParameter("@ClientKey", mlClientKey)
    d.AddParameter("@ReferenceNumber", msSearchPhrase)
    Dim dv As DataView = d.ExecuteDataView("sptInvoiceGetCheckLookup")

    If Not IsNothing(dv) Then
      If dv.Count <= 1 And Not IsPostBack And mbShowAll Then
        d.RemoveParameters()
        d.AddParameter("@ClientKey", mlClientKey)
        d.AddParameter("@ReferenceNumber", "%")
        dv = d.ExecuteDataView("sptInvoiceGetCheckLookup")
      End If
    End If

    ' The sort is applied to the DataView itself, and only when both a sort column and a view
    ' exist.
    If (msSort.Length > 0 And dv IsNot Nothing) Then dv.Sort = msSort

    SetPaging(PageList, dv)
    PageList.s = s
    PageList.Theme = mlTheme
    ' Me.DataBind binds the whole page, PageList included, before the record count is read.
    Me.DataBind()
    mlRecordCount = PageList.RecordCount
  End Sub

End Class
End Namespace
