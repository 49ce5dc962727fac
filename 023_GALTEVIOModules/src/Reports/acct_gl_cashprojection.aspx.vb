' Builds a cash projection report page with a drill-down grid. On first load it fills in default
' filters; on postback it reads them from the form and checks the dates. If the checks raise no
' errors, GetList runs spRptCashProjection with the same filters and binds the rows to PageList,
' and the Print button also sends those filters to FinancialCashProjection. During binding, the
' Format* functions read each row's Type code (1 beginning balance, 2 period, 3 subtotal, 4 ending
' balance) together with the page's filter fields, so the filters must be set before GetList runs.
#Region " Namespaces "

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.Operators
Imports GALTEVIO.Reports.StandardReports

#End Region ' Namespaces

Namespace Reports
Public Class acct_gl_cashprojection
  Inherits ReportPage

  ''' <summary>
  ''' Filter dates as strings; these are what GetList and the report parameters use.
  ''' </summary>
  Protected msStartDate As String
  Protected msEndDate As String
  ''' <summary>
  ''' Set only on first load, to work out the default range.
  ''' </summary>
  Protected mdteStartDate As Date
  Protected mdteEndDate As Date
  Private vReport As DataView
  Protected PageList As DataGrid
  ''' <summary>
  ''' Period grouping code: 1 Day, 2 Week, 3 Month, matching the values in GroupByDD.
  ''' </summary>
  Protected miGroupBy As Integer
  Protected miDelayReceiptsBy As Integer
  Protected miPostStatus As Integer
  Protected miIncludeCredit As Integer
  ''' <summary>
  ''' Stays False unless Page_Load finishes without errors and GetList has bound the grid.
  ''' </summary>
  Protected mbShowGrid As Boolean = False
  ''' <summary>
  ''' TWO matches the PDF option value in ExportTypeDD, so PDF is selected by default.
  ''' </summary>
  Protected miExportType As Int16 = TWO
  ''' <summary>
  ''' NEG_ONE is the value that GetList passes to DBValue as the GL company key's empty marker.
  ''' </summary>
  Protected mlGLCompanyKey As Long = NEG_ONE

#Region " Web Form Designer generated code "

  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region ' Web Form Designer generated code
  Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    UsingCalendar = True
    InitPage("acct_gl_cashprojection")

    ' Each postback, including Refresh, reads the filters again and rebuilds the grid; only Print
    ' also runs the report.
    If (IsPostBack = True) Then
      GetButton("Save", "CommandButton")

      msStartDate = u.ToSystemDate(Request.Form("StartDate"), "", -1)
      msEndDate = u.ToSystemDate(Request.Form("EndDate"), "", -1)
      ' A blank GroupBy falls back to ONE (Day) on postback, but first load defaults to TWO
      ' (Week).
      miGroupBy = u.OverrideBlank(Request.Form("GroupBy"), ONE, "")
      miDelayReceiptsBy = u.OverrideBlank(Request.Form("DelayReceiptsBy"), ZERO, "")
      ' Clamps negative delays to zero, so a posted -3 becomes 0 before it reaches the query or
      ' the drill-down links.
      If miDelayReceiptsBy < 0 Then
        miDelayReceiptsBy = 0
      End If
      miPostStatus = u.OverrideBlank(Request.Form("PostStatus"), 0, "")
      miIncludeCredit = u.OverrideBlank(Request.Form("IncludeCredit"), 0, "")
      miExportType = u.OverrideBlank(Request.Form("ExportType"), TWO, "")
      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), ZERO, "")

      ' Each check runs only if the one before it returned True, so the order check never sees a
      ' missing or badly formatted date.
      If u.Required(msStartDate, "A start date is required") Then
        If u.ValidateDate(msStartDate, "The starting date is not a valid date format") Then
          If u.Required(msEndDate, "A end date is required") Then
            If u.ValidateDate(msEndDate, "The end date is not a valid date format") Then
              ' DateDiff is negative only when the end is earlier than the start, so a range five
              ' days backwards gives -5 and an error, while equal dates give 0 and pass.
              If DateDiff(DateInterval.Day, CDate(msStartDate), CDate(msEndDate)) < 0 Then
                u.ErrorAdd("Start Date must be before End Date")
              End If
            End If
          End If
        End If
      End If

      If u.ErrorCount = ZERO Then

        ' The report gets the same filter values the grid uses, so the printout matches what is
        ' shown on screen.
        If msCommandButton = "Print" Then
          AddParam("ExportType", miExportType)
          AddParam("StartDate", msStartDate)
          AddParam("EndDate", msEndDate)
          AddParam("GroupBy", miGroupBy)
          AddParam("DelayReceiptsBy", miDelayReceiptsBy)
          AddParam("PostStatus", miPostStatus)
          AddParam("IncludeCredit", miIncludeCredit)
          AddParam("GLCompanyKey", mlGLCompanyKey)
          RunDORLEMEXReport(New FinancialCashProjection, False, Nothing)
        End If 'Print

      End If 'no errors
    Else

      mdteStartDate = Now()
      ' AddMonths keeps to a real day of the month: a start on the 31st of a month lands on the
      ' last day of a 30-day month three months on.
      mdteEndDate = mdteStartDate.AddMonths(3)
      msStartDate = mdteStartDate.ToShortDateString()
      msEndDate = mdteEndDate.ToShortDateString()

      miGroupBy = TWO
      miDelayReceiptsBy = ZERO
      miPostStatus = ZERO
      miIncludeCredit = ZERO

    End If 'postback

    ' After a failed validation the grid is neither queried nor shown, so half-entered filters
    ' never reach the stored procedure.
    If u.ErrorCount = ZERO Then
      GetList()
      mbShowGrid = True
    End If

    With ctlFormTabs
      .AddCrumb("Cash Projection - Drill Down", "")
      .CCSection = CCSection.Staff
      .Theme = mlTheme
    End With

    AddSecondButton()
    With ctlFormButtons
      .AddButton("Refresh")
      .AddButton("Print")
    End With

    AddField("noprompt", 1)

  End Sub

  Protected Sub GetList()

    ' Clears parameters left over from earlier calls before this call's set is added.
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@StartDate", SqlDbType.DateTime, msStartDate)
    d.AddParameter("@EndDate", SqlDbType.DateTime, msEndDate)
    d.AddParameter("@GroupBy", SqlDbType.Int, miGroupBy)
    d.AddParameter("@DelayReceiptsBy", SqlDbType.Int, miDelayReceiptsBy)
    d.AddParameter("@PostStatus", SqlDbType.Int, miPostStatus)
    d.AddParameter("@IncludeCredit", SqlDbType.Int, miIncludeCredit)
    ' The GL company filter applies only when UseGLCompanies is on; otherwise DBNull is sent no
    ' matter what was posted.
    If s.UseGLCompanies Then
      d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, NEG_ONE), ZERO, ZERO)
    Else
      d.AddParameter("@GLCompanyKey", DBNull.Value, ZERO, ZERO)
    End If
    d.AddParameter("@UserKey", s.UserKey, ZERO, ZERO)
    vReport = d.ExecuteDataView("spRptCashProjection")

    ' Sorting by Type puts all period rows (2) before the subtotal (3) and ending balance (4),
    ' with periods in date order; subtotals are not placed between the periods.
    vReport.Sort = "Type, StartDate"

    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataSource = vReport
    PageList.DataBind()

  End Sub

  ''' <summary>
  ''' Marks the option that matches miGroupBy as selected, so the posted choice survives a
  ''' redisplay.
  ''' </summary>
  Protected Function GroupByDD() As String
    Dim smAns As String

    smAns = "<option value='1'>Day</option>" _
       & "<option value='2'>Week</option>" _
       & "<option value='3'>Month</option>"

    GroupByDD = u.DDSetSelected(smAns, miGroupBy)

  End Function

  Public Function ExportTypeDD() As String
    ExportTypeDD = u.DDSetSelected("<option value='2'>PDF</option>" _
          & "<option value='4'>Excel</option>", miExportType)
  End Function

  Protected Function GLCompanyDD() As String
    GLCompanyDD = f.GetGLCompanyDD(s, ONE, "Is Blank", mlGLCompanyKey, True)
  End Function
  ''' <summary>
  ''' Period rows show one date when grouping by Day and a start-end range for Week or Month. A null
  ''' date shows the current time, and a Type outside 1 to 4 leaves the result Nothing.
  ''' </summary>
  Protected Function FormatPeriod(ByVal row As DataRowView) As String
    Dim miType As Long
    miType = u.OverrideNull(row("Type"), 0)
    Select Case miType
      Case 1
        FormatPeriod = "<b>Beginning Balance</b>"
      Case 2
        If miGroupBy = ONE Then
          FormatPeriod = "<div style='margin-left: 40;'>" & u.FormatDate(u.OverrideNull(row("StartDate"), Now()), s.Culture, 0)
        Else
          FormatPeriod = "<div style='margin-left: 40;'>" _
                     & u.FormatDate(u.OverrideNull(row("StartDate"), Now()), s.Culture, 0) _
                     & "-" & u.FormatDate(u.OverrideNull(row("EndDate"), Now()), s.Culture, 0)
        End If
      Case 3
        FormatPeriod = "<div style='margin-left: 20;'><b>Subtotal</b>"
      Case 4
        FormatPeriod = "<b>Ending Balance</b>"
    End Select
  End Function
  ''' <summary>
  ''' The drill-down link is built for every row but is used only on period and subtotal rows;
  ''' balance rows show a bold amount with no link.
  ''' </summary>
  Protected Function FormatAP(ByVal row As DataRowView) As String
    Dim miType As Long
    Dim msStart As String
    Dim msEnd As String
    Dim msHTML As String

    msStart = u.OverrideNull(row("StartDate"), Now()).ToShortDateString()
    msEnd = u.OverrideNull(row("EndDate"), Now()).ToShortDateString()
    ' The OpenDD arguments are start, end, post status, delay, the column name, include-credit,
    ' then GL company key. With the defaults that gives '...','...',0,0,'AP',0,-1.
    msHTML = "<a class=""ul"" href=""javascript:OpenDD('" & msStart & "','"
    msHTML &= msEnd & "'," & miPostStatus & "," & miDelayReceiptsBy & ",'AP',"
    msHTML &= miIncludeCredit & ","
    msHTML &= mlGLCompanyKey & ");"">"
    miType = u.OverrideNull(row("Type"), 0)
    Select Case miType
      Case 1
        FormatAP = "<b>" & u.FormatCurrency(u.OverrideNull(row("AP"), 0.0, 2), s.Culture, 2) & "</b>"
      Case 2
        FormatAP = msHTML & u.FormatCurrency(u.OverrideNull(row("AP"), 0.0, 2), s.Culture, 2) & "</a>"
      Case 3
        FormatAP = msHTML & "<b>" & u.FormatCurrency(u.OverrideNull(row("AP"), 0.0, 2), s.Culture, 2) & "</b></a>"
      Case 4
        FormatAP = "<b>" & u.FormatCurrency(u.OverrideNull(row("AP"), 0.0, 2), s.Culture, 2) & "</b>"
    End Select
  End Function

  ''' <summary>
  ''' Same as FormatAP, but for the AR column, and it passes 'AR' to OpenDD.
  ''' </summary>
  Protected Function FormatAR(ByVal row As DataRowView) As String
    Dim miType As Long
    Dim msStart As String
    Dim msEnd As String
    Dim msHTML As String

    msStart = u.OverrideNull(row("StartDate"), Now()).ToShortDateString()
    msEnd = u.OverrideNull(row("EndDate"), Now()).ToShortDateString()
    msHTML = "<a class=""ul"" href=""javascript:OpenDD('" & msStart & "','"
    msHTML &= msEnd & "'," & miPostStatus & "," & miDelayReceiptsBy & ",'AR',"
    msHTML &= miIncludeCredit & ","
    msHTML &= mlGLCompanyKey & ");"">"
    miType = u.OverrideNull(row("Type"), 0)
    Select Case miType
      Case 1
        FormatAR = "<b>" & u.FormatCurrency(u.OverrideNull(row("AR"), 0.0, 2), s.Culture, 2) & "</b>"
      Case 2
        FormatAR = msHTML & u.FormatCurrency(u.OverrideNull(row("AR"), 0.0, 2), s.Culture, 2) & "</a>"
      Case 3
        FormatAR = msHTML & "<b>" & u.FormatCurrency(u.OverrideNull(row("AR"), 0.0, 2), s.Culture, 2) & "</b></a>"
      Case 4
        FormatAR = "<b>" & u.FormatCurrency(u.OverrideNull(row("AR"), 0.0, 2), s.Culture, 2) & "</b>"
    End Select
  End Function
  ''' <summary>
  ''' Same as FormatAP, but for the Bank column, and it passes 'Bank' to OpenDD.
  ''' </summary>
  Protected Function FormatBank(ByVal row As DataRowView) As String
    Dim miType As Long
    Dim msStart As String
    Dim msEnd As String
    Dim msHTML As String

    msStart = u.OverrideNull(row("StartDate"), Now()).ToShortDateString()
    msEnd = u.OverrideNull(row("EndDate"), Now()).ToShortDateString()
    msHTML = "<a class=""ul"" href=""javascript:OpenDD('" & msStart & "','"
    msHTML &= msEnd & "'," & miPostStatus & "," & miDelayReceiptsBy & ",'Bank',"
    msHTML &= miIncludeCredit & ","
    msHTML &= mlGLCompanyKey & ");"">"
    miType = u.OverrideNull(row("Type"), 0)
    Select Case miType
      Case 1
        FormatBank = "<b>" & u.FormatCurrency(u.OverrideNull(row("Bank"), 0.0, 2), s.Culture, 2) & "</b>"
      Case 2
        FormatBank = msHTML & u.FormatCurrency(u.OverrideNull(row("Bank"), 0.0, 2), s.Culture, 2) & "</a>"
      Case 3
        FormatBank = msHTML & "<b>" & u.FormatCurrency(u.OverrideNull(row("Bank"), 0.0, 2), s.Culture, 2) & "</b></a>"
      Case 4
        FormatBank = "<b>" & u.FormatCurrency(u.OverrideNull(row("Bank"), 0.0, 2), s.Culture, 2) & "</b>"
    End Select
  End Function
  ''' <summary>
  ''' Net is left blank on beginning and ending balance rows. It is shown plain on period rows and
  ''' bold on subtotals.
  ''' </summary>
  Protected Function FormatNet(ByVal row As DataRowView) As String
    Dim miType As Long
    miType = u.OverrideNull(row("Type"), 0)
    Select Case miType
      Case 1
        FormatNet = "&nbsp;"
      Case 2
        FormatNet = u.FormatCurrency(u.OverrideNull(row("Net"), 0.0, 2), s.Culture, 2)
      Case 3
        FormatNet = "<b>" & u.FormatCurrency(u.OverrideNull(row("Net"), 0.0, 2), s.Culture, 2) & "</b>"
      Case 4
        FormatNet = "&nbsp;"
    End Select
  End Function
  ''' <summary>
  ''' Balance is left blank on subtotal rows, is bold on the beginning and ending balance rows, and
  ''' is plain on period rows.
  ''' </summary>
  Protected Function FormatBalance(ByVal row As DataRowView) As String
    Dim miType As Long
    miType = u.OverrideNull(row("Type"), 0)
    Select Case miType
      Case 1
        FormatBalance = "<b>" & u.FormatCurrency(u.OverrideNull(row("Balance"), 0.0, 2), s.Culture, 2) & "</b>"
      Case 2
        FormatBalance = u.FormatCurrency(u.OverrideNull(row("Balance"), 0.0, 2), s.Culture, 2)
      Case 3
        FormatBalance = "&nbsp;"
      Case 4
        FormatBalance = "<b>" & u.FormatCurrency(u.OverrideNull(row("Balance"), 0.0, 2), s.Culture, 2) & "</b>"
    End Select
  End Function

End Class
End Namespace
