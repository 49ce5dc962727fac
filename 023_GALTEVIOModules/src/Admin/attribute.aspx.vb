Option Strict Off
Option Explicit On

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.Controls

Namespace Admin
''' <summary>
''' Lists the attributes of one entity and applies Up and Down moves passed in the query string. Its
''' only postback is the New button.
''' </summary>
Public Class attribute : Inherits Page

    '* Module-Specific Form Fields
    Protected msEntity As String
    Protected mlEntityKey As Long
    Protected mlAttributeKey As Long
    Protected msAction As String

    '* Page-Specific Variables
    Protected msEntityName As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    '* PageLoad:
    '*  Load data and display page
    '******
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Initialize page
        InitPage("", "")

        '* Intercept Action
        If IsPostBack And msPostAction.Length = 0 Then
            '* From a child page:
            '*  Save the inbound form fields that aren't otherwise saved
            '*  Redirect to the child page
            msEntity = u.OverrideBlank(Request.Form("Entity"))
            ' s.CompanyKey is the fallback passed for a blank EntityKey, the same fallback the
            ' query string read below uses.
            mlEntityKey = u.OverrideBlank(Request.Form("EntityKey"), s.CompanyKey, "")
            ' Response.Redirect ends the request here, so nothing below runs on a postback. No
            ' AttributeKey is passed, so the detail page opens empty in add mode.
            Response.Redirect(u.BuildLink("attribute_detail.aspx", "Entity=" & msEntity & "&EntityKey=" & mlEntityKey, False))
        End If

        '* Get querystring values
        '*  (in case they weren't posted from a previous page)
        msEntity = u.OverrideBlank(QS("Entity", False))
        mlEntityKey = u.OverrideBlank(QS("EntityKey", False), s.CompanyKey, "")
        msAction = u.OverrideBlank(QS("Action", False))
        mlAttributeKey = u.OverrideBlank(QS("AttributeKey", False), 0L, "")

        '* Set the entity name
        Select Case msEntity
            Case "File"
                msEntityName = "Digital Asset Attributes"
        End Select

        '* Check for push/pull action
        Select Case msAction
            ' The move runs before the list is fetched so the grid shows the new order. Reloading
            ' a URL that still carries Action repeats the move.
            Case "Up"
                d.RemoveParameters(False)
                d.AddParameter("@Entity", msEntity, 0, 0)
                d.AddParameter("@EntityKey", mlEntityKey, 0, 0)
                d.AddParameter("@AttributeKey", mlAttributeKey, 0, 0)
                d.AddParameter("@Direction", "Up", 0, 0)
                d.ExecNonQuery("sptAttributeMove")
            Case "Down"
                d.RemoveParameters(False)
                d.AddParameter("@Entity", msEntity, 0, 0)
                d.AddParameter("@EntityKey", mlEntityKey, 0, 0)
                d.AddParameter("@AttributeKey", mlAttributeKey, 0, 0)
                d.AddParameter("@Direction", "Down", 0, 0)
                d.ExecNonQuery("sptAttributeMove")
        End Select

        '* Get List Data
        d.RemoveParameters(False)
        d.AddParameter("@Entity", msEntity, 0, 0)
        d.AddParameter("@EntityKey", mlEntityKey, 0, 0)
        PageList.s = s
        PageList.Theme = mlTheme
        ' Same procedure and parameters as the list on attribute_detail.aspx, so both grids show
        ' the same rows.
        PageList.DataSource = d.ExecuteDataView("sptAttributeGetListForGrid")
        PageList.DataBind()
        '* Set RecordCount
        mlRecordCount = PageList.RecordCount

        '* Add Fields
        AddField("Entity", msEntity)
        ' Posted back as fields so the New redirect above can carry the entity to the detail page.
        AddField("EntityKey", mlEntityKey)

        '* Do Module Configuration
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = CCSection.Admin
            .AddCrumb(msEntityName, "")
        End With

        With ctlFormButtons
            .AddButton(" New ")
        End With

    End Sub

    ''' <summary>
    ''' Each row needs Entity, EntityKey, AttributeKey and AttributeName columns. The links come
    ''' first and the HTML-encoded name last.
    ''' </summary>
    Protected Function FormatAttribute(ByVal row As DataRowView) As String

        '* Move
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey") & "&Action=Up", False) & """><img src=""../images/" & mlTheme & "/up.gif"" border=""0"" align=""absmiddle""></a>"
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey") & "&Action=Down", False) & """><img src=""../images/" & mlTheme & "/dn.gif"" border=""0"" align=""absmiddle""></a>"

        '* Edit
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute_detail.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey"), False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0"" align=""absmiddle""></a>"
        ' No AttributeValueKey is passed, so this link starts a new value for the attribute.
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute_value_detail.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey"), False) & """><img src=""../images/" & mlTheme & "/icon_plus.gif"" border=""0"" align=""absmiddle""></a>"

        '* Field
        FormatAttribute &= "&nbsp;&nbsp;"
        FormatAttribute &= System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("AttributeName")))

    End Function

    ''' <summary>
    ''' Returns an empty string for rows whose AttributeValue is empty, so those cells show no edit
    ''' link.
    ''' </summary>
    Protected Function FormatValue(ByVal row As DataRowView) As String

        FormatValue = ""

        '* Value
        If u.OverrideNull(row("AttributeValue")).Length > 0 Then
            ' AttributeValueKey is passed only here, so the target page edits this existing value.
            FormatValue = "<a href=""" & u.BuildLink("attribute_value_detail.aspx", "AttributeValueKey=" & row("AttributeValueKey") & "&Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey"), False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif""  border=""0"" align=""absmiddle""></a>"
            FormatValue &= "&nbsp;&nbsp;"
            FormatValue &= System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("AttributeValue")))
        End If

    End Function

End Class
End Namespace
