' Lists the custom field definitions for one owner entity key and associated entity, with an edit
' link on each row and a breadcrumb back to the page that opened it. Page_Load takes the context
' values (AE, OEK, return page, label, entity and key, and field set key) from the query string on
' a normal request. On a postback whose msPostAction is empty, it takes them from posted hidden
' fields and redirects to the detail page instead. Otherwise the values are carried forward in
' each row's edit link and in hidden fields. Before any link is built, IsLocalPage clears a return
' page that could lead off-site.
Namespace CustomFields
Public Class custom_fields
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' The sort expression comes from the posted "_sort" field and goes to PageList.Sort. It is
    ''' written back as a hidden field so the sort survives the next post.
    ''' </summary>
    Private msSort As String = ""
    Protected msAssociatedEntity As String = ""
    Protected mlOwnerEntityKey As Long
    Protected msReturnEntity As String
    Protected msReturnPage As String
    Protected msReturnLabel As String
    Protected mlFieldSetKey As Long
    Protected mlReturnKey As Long

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitPage("", "")

        Dim mDV As DataView

        Dim moDataItem As New GALTEVIO.Framework.Controls.DataItem

        msSort = u.OverrideBlank(request.form("_sort"))
        AddField("_sort", msSort)

        If IsPostBack And _
            msPostAction.Length = 0 Then
            ' rebuild query string with form fields and redirect
            ' this is done to remove the ugly post URL
            msAssociatedEntity = u.OverrideBlank(request.form("AE"), "")
            mlOwnerEntityKey = u.OverrideBlank(request.form("OEK"), 0, "")
            msReturnPage = u.OverrideBlank(request.form("ReturnPage"), "")
            msReturnLabel = u.OverrideBlank(request.form("ReturnLabel"), "")
            mlFieldSetKey = u.OverrideBlank(request.form("FieldSetKey"), 0, "")
            mlReturnKey = u.OverrideBlank(request.form("ReturnKey"), 0, "")
            msReturnEntity = u.OverrideBlank(request.form("ReturnEntity"), "")
            ' Response.Redirect with only a URL ends the response, so none of the list building
            ' below runs on this path.
            Response.Redirect(u.BuildLink("custom_field_detail.aspx", "AE=" & msAssociatedEntity _
                & "&OEK=" & mlOwnerEntityKey _
                & "&ReturnPage=" & msReturnPage _
                & "&ReturnLabel=" & msReturnLabel _
                & "&FieldSetKey=" & mlFieldSetKey _
                & "&ReturnEntity=" & msReturnEntity _
                & "&ReturnKey=" & mlReturnKey, False))
        Else
            ' these fields are stored as query string fields
            ' and passed to the links on this page.
            msAssociatedEntity = u.OverrideBlank(QS("AE", False))
            mlOwnerEntityKey = u.OverrideBlank(QS("OEK", False), 0, "")
            msReturnPage = u.OverrideBlank(QS("ReturnPage", False), "")
            msReturnLabel = u.OverrideBlank(QS("ReturnLabel", False), "")
            mlFieldSetKey = u.OverrideBlank(QS("FieldSetKey", False), 0, "")
            mlReturnKey = u.OverrideBlank(QS("ReturnKey", False), 0, "")
            msReturnEntity = u.OverrideBlank(QS("ReturnEntity", False), "")
        End If

        ' This check runs after both branches, so a return page from either the form or the query
        ' string is checked before it is used in the row links and the breadcrumb.
        If Not IsLocalPage(msReturnPage) Then
            msReturnPage = ""
        End If

        ' d is reused across calls, so parameters from any earlier command are cleared before this
        ' procedure's two are added.
        d.RemoveParameters(False)
        d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, mlOwnerEntityKey, 0, 0)
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, msAssociatedEntity, 0, 0)

        mDV = d.ExecuteDataView("spCF_tFieldDefGetList")

        With PageList
            .DataSource = mDV
            .Theme = mlTheme
            .Sort = msSort

            ' This column includes the icon which allows the user to add a link
            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DisplayText = "<img src='../images/" & mlTheme & "/icon_edit.gif' border='0' align='absmiddle'>"
            moDataItem.TargetURL = "custom_field_detail.aspx"
            ' Names and values are pipe-separated and paired by position, so both lists must keep
            ' the same eight entries in the same order. Only the first value is a bracketed column
            ' token; the rest are the same page-level values for every row.
            moDataItem.QueryStringIDs = "FieldDefKey|AE|OEK|ReturnPage|ReturnLabel|FieldSetKey|ReturnEntity|ReturnKey"
            moDataItem.QueryStringVals = "[FieldDefKey]|" & msAssociatedEntity & "|" & mlOwnerEntityKey & "|" & msReturnPage & "|" & msReturnLabel & "|" & mlFieldSetKey & "|" & msReturnEntity & "|" & mlReturnKey
            moDataItem.Width = "26"
            ' A new DataItem is created before each column is configured, so no settings from the
            ' previous column carry over.
            .DataItem = moDataItem

            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DataField = "IsRequired"
            moDataItem.Width = "50"
            moDataItem.HeaderText = "Required"
            .DataItem = moDataItem

            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DataField = "IsActive"
            moDataItem.Width = "50"
            moDataItem.HeaderText = "Active"
            .DataItem = moDataItem

            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DataField = "FieldName"
            moDataItem.Width = "150"
            moDataItem.HeaderText = "Field"
            .DataItem = moDataItem

            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DataField = "DisplayTypeName"
            moDataItem.Width = "120"
            moDataItem.HeaderText = "Display Type"
            .DataItem = moDataItem

            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DataField = "Caption"
            moDataItem.Width = "200"
            moDataItem.HeaderText = "Caption"
            .DataItem = moDataItem

            moDataItem = New GALTEVIO.Framework.Controls.DataItem
            moDataItem.DataField = "Hint"
            moDataItem.Width = "200"
            moDataItem.HeaderText = "Hint"
            .DataItem = moDataItem

            .DataBind()
            ' The record count is taken after DataBind, once the list has loaded the view.
            mlRecordCount = .RecordCount
        End With

        With ctlFormTabs
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
            ' The crumb's link parameters depend on the calling entity. For example, ReturnEntity
            ' "Forms" with ReturnKey 12 links back with FormDefKey=12, while "TaskAssignmentTypes"
            ' sends only TaskAssignmentTypeKey. The label is HTML-encoded because it comes
            ' straight from the request.
            Select Case msReturnEntity
                Case "Forms"
                    .AddCrumb(Server.HtmlEncode(msReturnLabel), u.BuildLink(msReturnPage, "AssociatedEntity=" & msReturnEntity _
                        & "&FieldSetKey=" & mlFieldSetKey _
                        & "&FormDefKey=" & mlReturnKey, False))
                Case "RequestDef"
                    .AddCrumb(Server.HtmlEncode(msReturnLabel), u.BuildLink(msReturnPage, "AssociatedEntity=" & msReturnEntity _
                        & "&FieldSetKey=" & mlFieldSetKey _
                        & "&RequestDefKey=" & mlReturnKey, False))
                Case "TaskAssignmentTypes"
                    .AddCrumb(Server.HtmlEncode(msReturnLabel), u.BuildLink(msReturnPage, "TaskAssignmentTypeKey=" & mlReturnKey, False))
                Case Else
                    .AddCrumb(Server.HtmlEncode(msReturnLabel), u.BuildLink(msReturnPage, "AssociatedEntity=" & msReturnEntity _
                        & "&FieldSetKey=" & mlFieldSetKey _
                        & "&ReturnKey=" & mlReturnKey, False))
            End Select
            ' The final crumb has an empty link because it names the current page.
            .AddCrumb("Custom Fields", "")
        End With

        With ctlFormButtons
            .AddButton(" New ")
        End With

        ' These hidden fields are what the postback branch reads back from the form, so their
        ' names must match the request.form keys used there.
        AddField("AE", msAssociatedEntity)
        AddField("OEK", mlOwnerEntityKey)
        AddField("ReturnPage", msReturnPage)
        AddField("ReturnLabel", msReturnLabel)
        AddField("FieldSetKey", mlFieldSetKey)
        AddField("ReturnKey", mlReturnKey)
        AddField("ReturnEntity", msReturnEntity)

    End Sub

    ''' <summary>
    ''' An empty page counts as local, since it gives nothing to link to. A path is rejected if it
    ''' starts with a doubled slash in any mix of "/" and "\", which browsers may treat as another
    ''' host. It is also rejected if it contains a colon, which is how a scheme such as "http:" or
    ''' "javascript:" shows up.
    ''' </summary>
    Private Function IsLocalPage(ByVal sPage As String) As Boolean
        If String.IsNullOrEmpty(sPage) Then Return True
        Dim sPath As String = sPage.Trim().Split("?"c)(0)
        If sPath.StartsWith("//") OrElse sPath.StartsWith("\\") OrElse sPath.StartsWith("/\") OrElse sPath.StartsWith("\/") Then Return False
        Return Not sPath.Contains(":")
    End Function

End Class
End Namespace
