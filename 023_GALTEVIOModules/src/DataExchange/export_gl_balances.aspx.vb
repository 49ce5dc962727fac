' Checks a start and end date posted from the form, refuses a range that reaches back to the
' company's GL closed date, and then runs a "GL Balances" export through Export in a fixed
' Peachtree format. Errors go through u and are counted with u.ErrorCount. Any error skips the
' export and keeps the file table hidden, while the crumbs and buttons are still built. On a first
' visit the page only shows the empty form.
Namespace DataExchange
Public Class export_gl_balances
  Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Protected tblFile As System.Web.UI.HtmlControls.HtmlTable
  Protected trFileDownload As System.Web.UI.HtmlControls.HtmlTableRow
  Protected trNoData As System.Web.UI.HtmlControls.HtmlTableRow

  'The following placeholder declaration is required by the Web Form Designer.
  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  Protected mdteStartDate, mdteEndDate, mdteGLClosedDate As String
  Protected msFileName As String

  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    UsingCalendar = True
    InitPage("dataexchange", "")

    ' Hidden first so that any validation error below leaves no download area showing.
    tblFile.Visible = False

    If IsPostBack Then
      Dim loExport As New Export

      mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "", s.Culture)
      mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", s.Culture)

      ' Both dates are required on this page, so a blank date adds an error instead of being
      ' passed on as an open bound.
      If mdteStartDate.Length > 0 Then
        u.ValidateDate(mdteStartDate, "The starting date is not a valid date format")
      Else
        u.ErrorAdd("Please enter a starting date")
      End If
      If mdteEndDate.Length > 0 Then
        u.ValidateDate(mdteEndDate, "The ending date is not a valid date format")
      Else
        u.ErrorAdd("Please enter a ending date")
      End If
      ' The closed-date test runs only when both dates passed validation, so CDate below gets
      ' dates it can parse.
      If u.ErrorCount = 0 Then
        'date logic
        mdteGLClosedDate = s.GLClosedDate
        If Len(mdteGLClosedDate) > 0 And u.ValidateDate(mdteGLClosedDate, "") Then
          ' A DateDiff of 0 or more means the closed date is on or after the date tested. A start
          ' equal to the closed date gives 0 and is rejected, while a start one day later gives -1
          ' and passes. Because of ElseIf, only the first failing date is reported.
          If DateDiff(DateInterval.Day, CDate(mdteStartDate), CDate(mdteGLClosedDate)) >= 0 Then
            u.ErrorAdd("The starting date must be after the GL closing date")
          ElseIf DateDiff(DateInterval.Day, CDate(mdteEndDate), CDate(mdteGLClosedDate)) >= 0 Then
            u.ErrorAdd("The ending date must be after the GL closing date")
          End If
        End If
      End If

      ' Checked again because the closed-date test may have added errors.
      If u.ErrorCount = 0 Then
        'build the data export object
        With loExport
          .CompanyKey = s.CompanyKey
          .DataSet = "GL Balances"
          .StartDate = mdteStartDate
          .EndDate = mdteEndDate
          ' The format is fixed here, and no include-downloaded or mark-downloaded flags are set.
          .ExportFormat = "Peachtree"
          .s = s
          .GetData()
          msFileName = .FileName
        End With

        tblFile.Visible = True
        ' An empty file name from GetData means there was nothing to export, so the no-data row is
        ' shown instead.
        If msFileName.Length = 0 Then
          trFileDownload.Visible = False
          trNoData.Visible = True
        Else
          trFileDownload.Visible = True
          trNoData.Visible = False
        End If
      End If
    End If

    'tabs
    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = Framework.Controls.CCSection.Admin
      .AddCrumb("Data Exchange", "default.aspx")
      .AddCrumb("Data Export - GL Balances", "")
    End With

    'buttons
    With ctlFormButtons
      .AddButton("Export")
    End With

    AddSecondButton()
  End Sub

End Class
End Namespace
