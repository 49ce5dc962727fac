Namespace DataExchange
''' <summary>
''' Exports the company's customer list in the chosen desktop accounting format. No date range
''' applies to this data set.
''' </summary>
Public Class export_customers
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
  Protected miMarkDownloaded As Int16
  Protected miIncludeDownloaded As Int16

  Protected msFileName As String

  Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    InitPage("dataexchange", "")

    If IsPostBack Then
      Dim loExport As New Export
      'get the values passed from the form
      msExportFormat = Request.Form("ExportFormat")

      ' Both flags are read from the form as Int16 values, with 0 given as the fallback.
      miIncludeDownloaded = u.OverrideBlank(Request.Form("IncludeDownloaded"), 0, "")
      miMarkDownloaded = u.OverrideBlank(Request.Form("MarkDownloaded"), 0, "")

      'build the data export object
      With loExport
        .CompanyKey = s.CompanyKey
        .DataSet = "Customers"
        .IncludeDownloaded = miIncludeDownloaded
        .MarkDownloaded = miMarkDownloaded
        .ExportFormat = msExportFormat
        .s = s
        .GetData()
        msFileName = .FileName
      End With

      ' The table appears only after a post back. An empty FileName from GetData shows the no-data
      ' row instead of the download row.
      tblFile.Visible = True

      If msFileName.Length = 0 Then
        trFileDownload.Visible = False
        trNoData.Visible = True
      Else
        trFileDownload.Visible = True
        trNoData.Visible = False
      End If
    Else
      'Not PostBack
      tblFile.Visible = False
    End If

    'tabs
    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = Framework.Controls.CCSection.Admin
      .AddCrumb("Data Exchange", "default.aspx")
      .AddCrumb("Data Export - Customers", "")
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

    ' msExportFormat is Nothing on first load. After a post back it carries the posted value, so
    ' the chosen format stays selected.
    Return u.DDSetSelected(lsDD, msExportFormat)

  End Function

End Class
End Namespace
