' Option Strict Off permits the implicit conversions used below, such as assigning helper results
' to enum and Boolean fields and testing a number as a condition. The page lists a project's task
' tree for one user and lets a task be picked by its TaskID. Page_Load reads settings from the
' query string on the first request and from the form on postbacks. On the first request it also
' resolves the project and its number and name through GetProjectInfo. It then calls GetList to
' bind the tree, saves the settings with AddField, and renders any collected errors into msErrors.
' Under MoneyJobOnly, GetList lists only MoneyTask rows and FormatSelect offers links only where
' TrackBudget is set.
Option Strict Off

Namespace Root
Public Class lookup_task
    Inherits GALTEVIO.Framework.Lookup

    Protected msSearchPhrase As String
    Protected mlSearchOption As Short
    Protected msFormName As String = "Form1"
    Protected msReturnControl As String

    Protected mbPostOpener As Boolean = False
    Protected msPostActionField As String = ""
    Protected msPostActionValue As String = ""

    Private msSort As String = ""

    Protected mlProjectKey As Long
    Protected msProjectNumber As String
    Protected msProjectName As String
    ''' <summary>
    ''' Decides which rows GetList lists and which rows FormatSelect makes selectable.
    ''' </summary>
    Protected miRestrict As Framework.TaskRestriction
    Protected mlUserKey As Long
    Protected mbShowAllTasks As Boolean

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: The Web Form Designer requires this method call
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        ClientVendorAllowed = True

        InitPage()

        InitLookup()  'All Lookups must include this call
        msStyle = "styles.aspx?CK=" & s.CompanyKey

        msSort = u.OverrideBlank(Request.Form("_sort"))

        If Not IsPostBack Then

            'Load up user entered values from URL query string
            msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
            msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
            mlSearchOption = u.OverrideBlank(Request.QueryString("SO"), 1, "")
            msSearchPhrase = u.OverrideBlank(Request.QueryString("Search"))
            msSort = "CustomerID"
            msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
            msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))
            ' Defaults to MoneyJobOnly on the first request, so an opener must pass Restrict to
            ' get every task. On postback a missing value falls back to NotRestricted, though
            ' AddField always posts it.
            miRestrict = u.OverrideBlank(Request.QueryString("Restrict"), Framework.TaskRestriction.MoneyJobOnly, "")

            ' The tree is fetched for this user, who defaults to the logged-in user when UserKey
            ' is absent.
            mlUserKey = u.OverrideBlank(Request.QueryString("UserKey"), s.Session("LoggedUserKey", 0), "")
            mlProjectKey = u.OverrideBlank(Request.QueryString("ProjectKey"), 0, "")
            msProjectNumber = u.OverrideBlank(Request.QueryString("ProjectNumber"))
            ' With no key, the project number is resolved among the logged-in user's active
            ' projects. A miss records an error, which later stops GetList.
            If mlProjectKey = 0 Then
                mlProjectKey = f.ValidProject(s.Session("LoggedCompanyKey", 0), msProjectNumber, s.Session("LoggedUserKey", 0), Framework.ProjectActiveStatus.Active, 0, 0, 0)
                If mlProjectKey = 0 Then u.ErrorAdd("The project number was not found")
            End If

            ' Replaces the project number and name with the stored values when the key is known.
            ' Both are then posted back, so postbacks do not repeat this lookup.
            GetProjectInfo()

            If Len(msPostActionValue) > 0 Then
                mbPostOpener = True
            Else
                mbPostOpener = False
            End If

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
            ' On postback the user key comes from the UserKey field written by AddField, with 0
            ' when it is missing.
            mlUserKey = u.OverrideBlank(Request.Form("UserKey"), 0, "")
            mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0, "")
            msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
            msProjectName = u.OverrideBlank(Request.Form("ProjectName"))
            miRestrict = u.OverrideBlank(Request.Form("Restrict"), Framework.TaskRestriction.NotRestricted, "")
            mbShowAllTasks = u.OverrideBlank(Request.Form("ShowAllTasks"), False, "")

            If Len(msPostActionValue) > 0 Then
                mbPostOpener = True
            Else
                mbPostOpener = False
            End If

            GetList()
        End If

        'Save opener values
        AddField("FormName", msFormName)
        AddField("ReturnControl", msReturnControl)
        AddField("PostOpener", mbPostOpener.ToString)
        AddField("PostActionField", msPostActionField)
        AddField("PostActionValue", msPostActionValue)
        AddField("_sort", msSort)
        AddField("ProjectKey", mlProjectKey)
        AddField("ProjectNumber", msProjectNumber)
        AddField("ProjectName", msProjectName)
        AddField("Restrict", miRestrict)
        AddField("UserKey", mlUserKey)
        AddField("ShowAllTasks", mbShowAllTasks.ToString)

        ' Turns this request's errors, including an unresolved project number, into HTML for the
        ' page.
        msErrors = u.ErrorGetHTML(False)
    End Sub

    Private Sub GetList()

        'Make sure there are no validation errors
        If u.ErrorCount > 0 Then
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        Dim DV As DataView = d.ExecuteDataView("sptTaskGetTreeLookup")

        ' MoneyJobOnly lists only rows with MoneyTask = 1. NotRestricted lists every row returned.
        If miRestrict = Framework.TaskRestriction.MoneyJobOnly Then
            DV.RowFilter = "MoneyTask = 1"
        End If

        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataSource = DV
        DataBind()

        mlRecordCount = PageList.RecordCount

    End Sub

    Private Sub GetProjectInfo()

        Dim dr As DataRow

        If mlProjectKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
            dr = d.ExecuteDataRow("sptProjectGet")

            If d.Populated Then
                msProjectNumber = u.OverrideNull(dr.Item("ProjectNumber"))
                msProjectName = u.OverrideNull(dr.Item("ProjectName"))
            End If
        End If

    End Sub

    Protected Function FormatSelect(ByVal row As DataRowView) As String

        Dim lbSelect As Boolean = False
        ' Unrestricted rows are always selectable, and MoneyJobOnly rows only when TrackBudget is
        ' nonzero (null counts as 0). Any other restriction value gives no link.
        Select Case miRestrict
            Case Framework.TaskRestriction.NotRestricted
                lbSelect = True
            Case Framework.TaskRestriction.MoneyJobOnly
                If u.OverrideNull(row.Item("TrackBudget"), 0L) Then
                    lbSelect = True
                End If
        End Select

        If lbSelect Then
            ' Only the JS-escaped TaskID goes to the client Select function, so a row without a
            ' TaskID passes an empty string.
            FormatSelect = "<" & "a class='listbody' href=""javascript:Select('" & u.JSSafe(u.OverrideNull(row("TaskID"), ""), False) & "');"">Select</a>"
        Else
            FormatSelect = "&nbsp;"
        End If

    End Function

    Protected Function FormatName(ByVal row As DataRowView) As String

        ' Indents 20 pixels per level, so level 2 gives width 40. Type 1 rows are bolded.
        Dim lsHTML As String = "<nobr><img height=1 src=""images/blank.gif"" width=" & 20 * u.OverrideNull(row("TaskLevel"), 0) & ">"
        If u.OverrideNull(row("TaskType"), 0) = 1 Then
            lsHTML = lsHTML & "<b>"
        End If
        lsHTML = lsHTML & Server.HtmlEncode(Convert.ToString(u.OverrideNull(row("TaskName"))))

        ' Percent complete is appended only when above zero; for example, 45 renders as "Design
        ' (45%)".
        If u.OverrideNull(row("PercComp"), 0) > 0 Then
            lsHTML = lsHTML & " (" & row("PercComp") & "%)"
        End If

        If u.OverrideNull(row("TaskType"), 0) = 1 Then
            lsHTML = lsHTML & "</b>"
        End If
        lsHTML = lsHTML & "</nobr></td>"

        FormatName = lsHTML

    End Function

End Class
End Namespace
