' Shows a client user the dashboard for one project. Page_Load reads ProjectKey from the query
' string and sends the user back to the project list when it is missing. It then builds the
' breadcrumb and the tabs, adding a tab only where the user holds the matching right, and asks the
' database for the dashboards assigned to the user's security group. When the group has no
' dashboards, SetupStandard lays out a fixed three-column set of parts. Otherwise SetupCustom
' chooses one dashboard and builds its columns from the stored layout rows. dvDash holds the
' group's dashboard list and is shared by Page_Load, SetupCustom and DashList, which renders the
' selector.
Imports System.Web.UI

Namespace Client
Partial Public Class project_dashboard
	Inherits GALTEVIO.Framework.Page
  Protected mlDashboardType As Int16
  ''' <summary>
  ''' Key of the shown dashboard. It comes from the posted selector on postback, otherwise from the
  ''' query string, then from session value DashboardKey_P, then 0. SetupCustom can replace it with
  ''' the first listed dashboard's key.
  ''' </summary>
  Protected mlCurrentDash As Int64
	Protected TopMessage As System.Web.UI.WebControls.Literal
	Protected DashPane As System.Web.UI.HtmlControls.HtmlTableCell
	Protected DashSelect As HtmlControls.HtmlTableCell
	Protected LeftPane As System.Web.UI.HtmlControls.HtmlTableCell
	Protected CenterPane As System.Web.UI.HtmlControls.HtmlTableCell
	Protected RightPane As System.Web.UI.HtmlControls.HtmlTableCell
  ''' <summary>
  ''' Filled in Page_Load. SetupCustom filters it temporarily, and DashList reads it to build the
  ''' selector.
  ''' </summary>
  Private dvDash As DataView
    
  ''' <summary>
  ''' 0 means no project was supplied, which triggers the redirect in Page_Load.
  ''' </summary>
  Protected mlProjectKey As Int64 = 0

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected TaskPane As System.Web.UI.HtmlControls.HtmlTableCell

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region


  Protected mlUserKey As Int64
  Protected msProjectNumber As String

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ClientVendorAllowed = True
    ' Hidden by default. Only SetupCustom turns the selector back on, when the group has
    ' dashboards.
    DashSelect.Visible = False
    InitPage()

    mlProjectKey = u.OverrideBlank(QS("ProjectKey"), 0)
    ' Response.Redirect with only a URL ends the response, so nothing below runs without a project
    ' key.
    If mlProjectKey = 0 Then Response.Redirect("project_list.aspx")

    msProjectNumber = f.GetProjectNumber(mlProjectKey)
    mlUserKey = s.UserKey

    LoadProjectHeader("project")
    SetFocus("PN")


    mlDashboardType = enumDashboardType.dsh_clientproject
    If IsPostBack Then
      ' On postback the posted selector value wins, so changing the dropdown switches dashboards.
      mlCurrentDash = u.OverrideBlank(Request.Form("DashboardKey"), 0)
    Else
      mlCurrentDash = u.OverrideBlank(Request.QueryString("DashboardKey"), s.Session("DashboardKey_P", 0))
    End If

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Client
      .AddCrumb("Projects", "Project_list.aspx")
      .AddCrumb(msProjectNumber, "")
      .AddSelectedTab("Dashboard", enumTabType.Tab)

      ' hiding areas based on user rights
      If s.Right("client_schedule") = True Then
        .AddTab("Time Line", u.BuildLink("project_timeline.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
        .AddTab("Calendar", u.BuildLink("project_calendar.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
      End If

      If s.Right("client_assignments") = True Then
        .AddTab("Assigned Tasks", u.BuildLink("project_taskassignments.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
      End If


      If s.Right("client_budget") = True Then
        .AddTab("Budget", u.BuildLink("project_budget.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
      End If

      If s.Right("client_dafiles") = True Then
        .AddTab("Files", u.BuildLink("project_files.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
      End If

      If s.Right("client_notes") Then
        .AddTab("Diary", u.BuildLink("notes.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
      End If
      If s.Right("client_daviewprior") Then
        .AddTab("Digital Art Reviews", u.BuildLink("da_reviews.aspx", "ProjectKey=" & mlProjectKey), enumTabType.Tab)
      End If

    End With

    AddField("MonthCalendar", "1")
    AddField("ProjectKey", mlProjectKey)

    ' what dashboards are for my group
    d.RemoveParameters()
    d.AddParameter("@SecurityGroupKey", s.Session("LoggedSecurityGroupKey", 0))
    d.AddParameter("@Type", mlDashboardType)
    ' d.Populated after this call decides between the fixed layout and the group's stored
    ' dashboards.
    dvDash = d.ExecuteDataView("sptDashboardGroupGetList")
    If Not d.Populated Then
      SetupStandard()
    Else
      SetupCustom()


    End If

  End Sub

  Protected Function DashList() As String
    ' Builds the dropdown from every dashboard in dvDash and marks mlCurrentDash as selected. This
    ' relies on SetupCustom clearing RowFilter, otherwise only one entry would show.
    Return u.DDSetSelected(u.DDBuildDropDown(dvDash, "DashboardName", "DashboardKey", True), mlCurrentDash)
  End Function

  ''' <summary>
  ''' Fallback layout used when the group has no dashboards. It places five fixed parts in three
  ''' equal columns.
  ''' </summary>
  Private Sub SetupStandard()
    Dim DashTable As HtmlControls.HtmlTable
    Dim DashRow As HtmlControls.HtmlTableRow

    DashTable = New HtmlControls.HtmlTable ' setup table for multi columns
    DashTable.Border = 0
    DashTable.CellPadding = 5
    DashTable.CellSpacing = 0
    DashTable.Width = "100%"

    DashRow = New HtmlControls.HtmlTableRow
    Dim LeftCell As HtmlControls.HtmlTableCell
    Dim CenterCell As HtmlControls.HtmlTableCell
    Dim RightCell As HtmlControls.HtmlTableCell

    LeftCell = New HtmlControls.HtmlTableCell
    LeftCell.VAlign = "Top"
    LeftCell.Width = "33%"

    CenterCell = New HtmlControls.HtmlTableCell
    CenterCell.VAlign = "Top"
    CenterCell.Width = "33%"

    RightCell = New HtmlControls.HtmlTableCell
    RightCell.VAlign = "Top"
    RightCell.Width = "33%"


    AddPart(LeftCell, "../commonpages/Parts/p_notesproject.ascx")
    AddPart(LeftCell, "../commonpages/Parts/p_teamlist.ascx")
    AddPart(CenterCell, "../commonpages/Parts/p_specsheets.ascx")
    AddPart(CenterCell, "../commonpages/Parts/snapshot_project.ascx")
    AddPart(RightCell, "../commonpages/Parts/p_clientfolderlist.ascx")
    DashRow.Controls.Add(LeftCell)
    DashRow.Controls.Add(CenterCell)
    DashRow.Controls.Add(RightCell)
    DashTable.Controls.Add(DashRow)
    DashPane.Controls.Add(DashTable)

  End Sub

  ''' <summary>
  ''' Loads one dashboard part into a cell and gives it the session, the theme and the project key.
  ''' ShowEdit False tells the part not to offer editing.
  ''' </summary>
  Private Sub AddPart(ByVal cell As HtmlControls.HtmlTableCell, ByVal ControlName As String)
    Dim c As CommonPages.DashPart

    ' The control at ControlName must derive from CommonPages.DashPart, or this assignment fails
    ' at run time.
    c = Page.LoadControl(ControlName)
    c.s = s
    c.mlTheme = mlTheme
    c.Parameters.Add("ProjectKey", mlProjectKey)
    c.Parameters.Add("ShowEdit", False)
    cell.Controls.Add(c)

  End Sub

  Private Sub SetupCustom()
    DashSelect.Visible = True
    ' Example: with key 0, or with a key such as 9 that the group's list does not contain, the
    ' first row returned by sptDashboardGroupGetList is used. A key that is in the list is kept as
    ' it is.
    If mlCurrentDash = 0 Then
      mlCurrentDash = dvDash.Table.Rows(0).Item("DashboardKey")
    Else
      dvDash.RowFilter = "DashboardKey = " & mlCurrentDash
      If dvDash.Count = 0 Then
        dvDash.RowFilter = ""
        mlCurrentDash = dvDash.Table.Rows(0).Item("DashboardKey")
      Else
        ' The filter is cleared on both branches so that DashList later sees the full list.
        dvDash.RowFilter = ""
      End If
    End If

    d.RemoveParameters()
    d.AddParameter("@DashboardKey", mlCurrentDash)
    ' This row supplies the ColumnActive and ColumnWidth flags for panes 1 to 3. The user-specific
    ' module layout is fetched separately below.
    Dim drDash As DataRow = d.ExecuteDataRow("sptDashboardGet")
    d.RemoveParameters()
    d.AddParameter("@DashboardKey", mlCurrentDash)
    d.AddParameter("@UserKey", s.UserKey)
    Dim dvDashLayout As DataView = d.ExecuteDataView("sptDashboardGetLayout")
    ' With no layout rows, nothing is added to DashPane, but the selector stays visible so another
    ' dashboard can be picked.
    If d.Populated Then
      Dim DashTable As HtmlControls.HtmlTable
      Dim DashRow As HtmlControls.HtmlTableRow
      Dim drModule As DataRowView
      Dim VAlign As String = "Top"
      Dim c As CommonPages.DashPart
      Dim DashCell As HtmlControls.HtmlTableCell

      DashTable = New HtmlControls.HtmlTable ' setup table for multi columns
      DashTable.Border = 0
      DashTable.CellPadding = 5
      DashTable.CellSpacing = 0
      DashTable.Width = "100%"

      DashRow = New HtmlControls.HtmlTableRow

      ' A pane gets a cell only when its column is active and it has at least one module. Skipped
      ' panes leave their width unused. For example, with widths 30/40/30 and pane 2 inactive, the
      ' row holds two 30% cells.
      If u.DBBool(drDash.Item("ColumnActive1")) Then
        dvDashLayout.RowFilter = "Pane = 1"
        If dvDashLayout.Count > 0 Then
          DashCell = New HtmlControls.HtmlTableCell
          DashCell.VAlign = VAlign
          ' The width is taken as a percentage from the dashboard's column setting.
          DashCell.Width = u.OverrideNull(drDash.Item("ColumnWidth1")) & "%"
          For Each drModule In dvDashLayout
            c = Page.LoadControl(drModule.Item("SourceFile"))
            c.s = s
            c.mlTheme = mlTheme
            ' Null values fall back to the Base display status, an empty settings element and
            ' module key 0.
            c.DisplayStatus = u.OverrideNull(drModule.Item("DisplayStatus"), JSTypes.enumDisplayStatus.Base)
            c.Parameters.Add("ProjectKey", mlProjectKey)
            c.UserSettings = u.OverrideNull(drModule.Item("Settings"), "<settings></settings>")
            c.DashboardModuleKey = u.OverrideNull(drModule.Item("DashboardModuleKey"), 0)
            c.HideControls = False
            DashCell.Controls.Add(c)

          Next
          DashRow.Controls.Add(DashCell)
        End If
      End If

      ' Same steps as pane 1 but using the pane 2 fields. Any change to the pane blocks must be
      ' repeated in all three.
      If u.DBBool(drDash.Item("ColumnActive2")) Then
        dvDashLayout.RowFilter = "Pane = 2"
        If dvDashLayout.Count > 0 Then
          DashCell = New HtmlControls.HtmlTableCell
          DashCell.VAlign = VAlign
          DashCell.Width = u.OverrideNull(drDash.Item("ColumnWidth2")) & "%"
          For Each drModule In dvDashLayout
            c = Page.LoadControl(drModule.Item("SourceFile"))
            c.s = s
            c.mlTheme = mlTheme
            c.DisplayStatus = u.OverrideNull(drModule.Item("DisplayStatus"), JSTypes.enumDisplayStatus.Base)
            c.Parameters.Add("ProjectKey", mlProjectKey)
            c.UserSettings = u.OverrideNull(drModule.Item("Settings"), "<settings></settings>")
            c.DashboardModuleKey = u.OverrideNull(drModule.Item("DashboardModuleKey"), 0)
            c.HideControls = False
            DashCell.Controls.Add(c)

          Next
          DashRow.Controls.Add(DashCell)
        End If
      End If
      ' Pane 3 uses the same steps with its own active flag and width.
      If u.DBBool(drDash.Item("ColumnActive3")) Then
        dvDashLayout.RowFilter = "Pane = 3"
        If dvDashLayout.Count > 0 Then
          DashCell = New HtmlControls.HtmlTableCell
          DashCell.VAlign = VAlign
          DashCell.Width = u.OverrideNull(drDash.Item("ColumnWidth3")) & "%"
          For Each drModule In dvDashLayout
            c = Page.LoadControl(drModule.Item("SourceFile"))
            c.s = s
            c.mlTheme = mlTheme
            c.DisplayStatus = u.OverrideNull(drModule.Item("DisplayStatus"), JSTypes.enumDisplayStatus.Base)
            c.Parameters.Add("ProjectKey", mlProjectKey)
            c.UserSettings = u.OverrideNull(drModule.Item("Settings"), "<settings></settings>")
            c.DashboardModuleKey = u.OverrideNull(drModule.Item("DashboardModuleKey"), 0)
            c.HideControls = False
            DashCell.Controls.Add(c)

          Next
          DashRow.Controls.Add(DashCell)
        End If
      End If

      ' The row is added even when no pane produced a cell, which leaves an empty table.
      DashTable.Controls.Add(DashRow)
      DashPane.Controls.Add(DashTable)
    End If

  End Sub

End Class

End Namespace
