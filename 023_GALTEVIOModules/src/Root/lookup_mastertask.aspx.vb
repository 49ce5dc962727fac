' Serves a lookup popup listing master tasks for the logged company, filtered by a task ID search
' phrase. Page_Load reads the caller's settings from the query string on first load, or from
' posted form values on postback. It then calls GetList and writes the settings back as fields,
' under the names the postback branch reads, so they carry over from one request to the next.
' GetList runs sptMasterTaskGetLookup, may rerun it with '%' as the task ID, then sorts the view
' and pages it into PageList.
Namespace Root
Public Class lookup_mastertask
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
        ' _sort is read before the branch, but both branches assign msSort again: first load
        ' forces TaskID and postback rereads the posted value.
        msSort = u.OverrideBlank(Request.Form("_sort"))

        If Not IsPostBack Then
            msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
            msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
            msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
            msSort = "TaskID"
            msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
            msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))

            ' Post-opener mode is on exactly when a post-action value was supplied; for example
            ' PA=Save gives True and a missing PA gives False.
            If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False
            GetList()
        Else
            msSearchPhrase = u.OverrideBlank(Request.Form("SearchPhrase"), "")
            msSort = u.OverrideBlank(Request.Form("_sort"))
            msFormName = u.OverrideBlank(Request.Form("FormName"))
            msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
            mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
            msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
            msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))

            ' PostOpener is recomputed from the posted action value, so a non-empty
            ' PostActionValue decides the flag whatever the PostOpener field held.
            If Len(msPostActionValue) > 0 Then mbPostOpener = True Else mbPostOpener = False
            GetList()
        End If

        ' These field names match the Request.Form keys read in the postback branch, so renaming
        ' one side loses that setting on the next postback.
        AddField("FormName", msFormName)
        AddField("ReturnControl", msReturnControl)
        AddField("PostOpener", mbPostOpener.ToString)
        AddField("PostActionField", msPostActionField)
        AddField("PostActionValue", msPostActionValue)
        AddField("SearchPhrase", msSearchPhrase)
        AddField("_sort", msSort)

    End Sub

    ' page functions
    Private Sub GetList()

        ' Get list
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"), 0, 0)
        d.AddParameter("@TaskID", msSearchPhrase, 0, 0)

        Dim oDataView As DataView = d.ExecuteDataView("sptMasterTaskGetLookup")

        If Not IsNothing(oDataView) Then
            ' On first load only, when mbShowAll is set and the search found zero or one row, the
            ' query reruns with '%' for @TaskID; postbacks keep the user's own search result.
            If oDataView.Count <= 1 And Not IsPostBack And mbShowAll Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey"), 0, 0)
                d.AddParameter("@TaskID", "%", 0, 0)

                oDataView = d.ExecuteDataView("sptMasterTaskGetLookup")
            End If
        End If

        ' Sorting is skipped when no sort column is known or the query returned Nothing; SetPaging
        ' still receives the view either way.
        If msSort.Length > 0 And Not oDataView Is Nothing Then
            oDataView.Sort = msSort
        End If
        SetPaging(PageList, oDataView)

        PageList.s = s
        PageList.Theme = mlTheme
        DataBind()
        ' mlRecordCount is taken from PageList after DataBind, so it reflects the list as bound.
        mlRecordCount = PageList.RecordCount

    End Sub

End Class
End Namespace
