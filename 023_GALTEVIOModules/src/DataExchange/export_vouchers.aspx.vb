Namespace DataExchange
''' <summary>
''' Exports vendor invoices in the chosen format, optionally limited by start and end dates.
''' </summary>
Public Class export_vouchers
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

  Private msExportFormat As String
  Private miMarkDownloaded As Int16
  Private miIncludeDownloaded As Int16

  Protected mdteStartDate, mdteEndDate As String
  Protected msFileName As String

  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    UsingCalendar = True
    InitPage("dataexchange", "")

    ' Hidden before the post back branch so that skipping the export on a date error never shows a
    ' download area.
    tblFile.Visible = False

    If IsPostBack Then
      Dim loExport As New Export
      'get the values passed from the form
      msExportFormat = Request.Form("ExportFormat")

      miIncludeDownloaded = u.OverrideBlank(Request.Form("IncludeDownloaded"), 0, "")
      miMarkDownloaded = u.OverrideBlank(Request.Form("MarkDownloaded"), 0, "")
      ' Dates are converted from the user's culture. An empty result skips validation and goes to
      ' the export as an empty string.
      mdteStartDate = u.ToSystemDate(Request.Form("StartDate"), "", s.Culture)
      mdteEndDate = u.ToSystemDate(Request.Form("EndDate"), "", s.Culture)

      If mdteStartDate.Length > 0 Then _
        u.ValidateDate(mdteStartDate, "The start date is not a valid date format")
      If mdteEndDate.Length > 0 Then _
        u.ValidateDate(mdteEndDate, "The end date is not a valid date format")
      ' A date error skips only the export; the crumbs and buttons below are still set up.
      If u.ErrorCount = 0 Then

      'build the data export object
      With loExport
        .CompanyKey = s.CompanyKey
        .DataSet = "Vouchers"
        .IncludeDownloaded = miIncludeDownloaded
        .MarkDownloaded = miMarkDownloaded
        .StartDate = mdteStartDate
        .EndDate = mdteEndDate
        .ExportFormat = msExportFormat
        .s = s
        .GetData()
        msFileName = .FileName
      End With

      tblFile.Visible = True
      ' An empty FileName from GetData shows the no-data row instead of the download row.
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
      .AddCrumb("Data Export - Vendor Invoices", "")
    End With

    'buttons
    With ctlFormButtons
      .AddButton("Export")
    End With

    AddSecondButton()
  End Sub

  Protected Function ExportFormatDD() As String

    Dim lsDD As String
    lsDD = "<OPTION value='Peachtree'>Peachtree</OPTION>" & _
        "<OPTION value='Quickbooks'>Quickbooks</OPTION>" & _
        "<OPTION value='MYOB'>MYOB</OPTION>"

    ' msExportFormat is Nothing on first load, and on a post back it keeps the posted choice.
    Return u.DDSetSelected(lsDD, msExportFormat)

  End Function

End Class
End Namespace
