Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
''' <summary>
''' Check report. The layout comes from a stored check format. Each data row is one page: either the
''' check face or a VOID continuation, with up to two stub grids of payment lines.
''' </summary>
Public Class rptCheck
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  ''' <summary>
  ''' Key of the check format row that GetSettings loads. It must be set before the report starts.
  ''' </summary>
  Public CheckStyle As Long

  ''' <summary>
  ''' The amount words have this run of asterisks appended. The box neither grows nor wraps, so the
  ''' stars fill the rest of the line and are cut off at its right edge.
  ''' </summary>
  Const sPad = "********************************************************************************************************************************************************************************"

#Region " Data Field Variables "

  ''' <summary>
  ''' Each mi...Show value is a flag that decides whether its control is visible. GetSettings reads
  ''' it as a number, and it is tested through m.DBBool wherever it is used. A null flag is stored
  ''' as 0.
  ''' </summary>
  Private miPaymentDateShow As Integer
  ''' <summary>
  ''' Every md...X, Y and Width value is in inches, the unit used by the section's Left, Top and
  ''' Width, and is applied as read from the format row.
  ''' </summary>
  Private mdPaymentDateX As Double
  Private mdPaymentDateY As Double
  Private mdPayToNameX As Double
  Private mdPayToNameY As Double
  ''' <summary>
  ''' This width and the amount width are applied even when they are zero. The words, address and
  ''' memo widths are applied only when they are above zero.
  ''' </summary>
  Private mdPayToNameWidth As Double
  Private mdAmountX As Double
  Private mdAmountY As Double
  Private mdAmountWidth As Double
  Private mdAmountWordsX As Double
  Private mdAmountWordsY As Double
  Private mdAmountWordsWidth As Double
  Private miAddressShow As Integer
  Private mdAddressX As Double
  Private mdAddressY As Double
  Private mdAddressWidth As Double
  Private miMemoShow As Integer
  Private mdMemoX As Double
  Private mdMemoY As Double
  Private mdMemoWidth As Double
  ''' <summary>
  ''' This flag and miShowDetail2 together choose the section height in ReportStart and decide
  ''' whether Detail_Format loads stub lines. Each one also gates its own block in
  ''' Detail_BeforePrint and GetStub.
  ''' </summary>
  Private miShowDetail1 As Integer
  ''' <summary>
  ''' Both stub grids use this as their left edge, and their width is PrintWidth minus this value.
  ''' </summary>
  Private mdDetail1X As Double
  ''' <summary>
  ''' This is the vertical offset of both grids, added to Stub1Y for grid 1 and to Stub2Y for grid
  ''' 2.
  ''' </summary>
  Private mdDetail1Y As Double
  ''' <summary>
  ''' Stub1Y and Stub2Y are the bases that every Det* offset and the grid offset are added to in
  ''' Detail_BeforePrint.
  ''' </summary>
  Private mdStub1Y As Double
  Private mdStub2Y As Double
  Private miShowDetail2 As Integer
  Private mdDetail2X As Double
  Private mdDetail2Y As Double
  ''' <summary>
  ''' Both subreport controls are set to this height on every print.
  ''' </summary>
  Private mdGridHeight As Double
  ''' <summary>
  ''' GetStub passes this value unchanged to each rptCheckDetail instance, together with the eight
  ''' caption and width pairs below.
  ''' </summary>
  Private miShowHeader As Integer
  Private msColName1 As String
  Private mdColWidth1 As Double
  Private msColName2 As String
  Private mdColWidth2 As Double
  Private msColName3 As String
  Private mdColWidth3 As Double
  Private msColName4 As String
  Private mdColWidth4 As Double
  Private msColName5 As String
  Private mdColWidth5 As Double
  Private msColName6 As String
  Private mdColWidth6 As Double
  Private msColName7 As String
  Private mdColWidth7 As Double
  Private msColName8 As String
  Private mdColWidth8 As Double
  ''' <summary>
  ''' The Det* show flags, offsets and widths are shared by both stubs. Only the stub base added to
  ''' Y differs.
  ''' </summary>
  Private miDetPayToShow As Integer
  Private mdDetPayToX As Double
  Private mdDetPayToY As Double
  Private mdDetPayToWidth As Double
  Private miDetPaymentDateShow As Integer
  Private mdDetPaymentDateX As Double
  Private mdDetPaymentDateY As Double
  Private mdDetPaymentWidth As Double
  Private miDetCheckNumShow As Integer
  Private mdDetCheckNumX As Double
  Private mdDetCheckNumY As Double
  Private mdDetCheckNumWidth As Double
  Private miDetMemoShow As Integer
  Private mdDetMemoX As Double
  Private mdDetMemoY As Double
  Private mdDetMemoWidth As Double
  Private miDetCheckAmtShow As Integer
  Private mdDetCheckAmtX As Double
  Private mdDetCheckAmtY As Double
  Private mdDetCheckAmtWidth As Double
  ''' <summary>
  ''' At the end of GetSettings the font name and size are written to every stylesheet rule.
  ''' </summary>
  Private msFontName As String
  Private mlFontSize As Short
  Private miShowCurrencySymbol As Short
  ''' <summary>
  ''' A non-empty value is a .NET date format pattern for the face date and its caption. An empty
  ''' value sends the date through m.FormatDate.
  ''' </summary>
  Private msPaymentDateFormat As String
  ''' <summary>
  ''' This flag controls the visibility of txtDateFormat, the caption printed under the face date.
  ''' </summary>
  Private miShowDateFormat As Short
  ''' <summary>
  ''' These four values size the signature picture, which is created only in ReportStart.
  ''' </summary>
  Private mdSignatureX As Double
  Private mdSignatureY As Double
  Private mdSignatureWidth As Double
  Private mdSignatureHeight As Double
  ''' <summary>
  ''' This holds only a file name. ReportStart appends it to the logo path, and an empty value means
  ''' no signature is drawn.
  ''' </summary>
  Private msSignatureFile As String
  ''' <summary>
  ''' The value is set only on first-page rows and reused on the continuation rows that follow them.
  ''' </summary>
  Private msCheckNumber As String
#End Region

#Region " ActiveReports Designer generated code "

  ''' <summary>
  ''' Every key in the language JSON except S_35850 names a control that InitializeComponent creates
  ''' just before.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    InitializeComponent()
    ' The S_35850 entry supplies the translations for the " (continued)" suffix used on
    ' continuation pages.
    loadLanguage("{'txtPayToAddress5':{},'txtPayToAddress2':{},'txtPaytoName':{},'txtPayToAddress0':{},'S_35850':{'text':' (continued)','DE':' (Fortsetzung)','stringKey':35850,'ES':' (continuación)','FR':' (suite)'},'txtPayToAddress1':{},'txtPaymentDate':{},'txtPayToAddress4':{},'txtDateFormat':{},'chd1Memo':{},'chd2Total':{},'chd1PaymentDate':{},'chd1PayTo':{},'txtPayToAddress3':{},'chd2Memo':{},'chd2PaymentDate':{},'txtPaymentAmount':{},'chd1Total':{},'chd1CheckNumber':{},'txtPaymentAmountWords':{},'chd2PayTo':{},'txtMemo':{},'chd2CheckNumber':{}}")
  End Sub

  ''' <summary>
  ''' The report has only this one section. It is declared WithEvents so the Format and BeforePrint
  ''' handlers below can attach to it.
  ''' </summary>
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail

  Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
  Private txtPaymentDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPaytoName As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPaymentAmountWords As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPaymentAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPayToAddress1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPayToAddress2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPayToAddress3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPayToAddress4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPayToAddress5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtMemo As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Each row, GetStub assigns a fresh rptCheckDetail to Report or clears it. BeforePrint then
  ''' makes Visible follow that assignment.
  ''' </summary>
  Private subVoucher1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
  Private subVoucher2 As GrapeCity.ActiveReports.SectionReportModel.SubReport
  ''' <summary>
  ''' The chd1 and chd2 controls are two copies of the same stub fields, one set for each stub, and
  ''' they start hidden until BeforePrint applies the format.
  ''' </summary>
  Private chd1Total As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' This control has no DataField, so its text comes only from Detail_Format.
  ''' </summary>
  Private chd1CheckNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd1Memo As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd1PayTo As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd1PaymentDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd2Total As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd2CheckNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd2Memo As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd2PayTo As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private chd2PaymentDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' This control is bound to PayToName, so the address block begins with the payee's name.
  ''' </summary>
  Private txtPayToAddress0 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' This label appears only on continuation rows. Detail_Format moves it over the spot that the
  ''' amount in words would use.
  ''' </summary>
  Private lblVoid As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtDateFormat As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Sub InitializeComponent()
    Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCheck))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.txtPaymentDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPaytoName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPaymentAmountWords = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPaymentAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPayToAddress1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPayToAddress2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPayToAddress3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPayToAddress4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPayToAddress5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtMemo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.subVoucher1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.subVoucher2 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.chd1Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd1CheckNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd1Memo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd1PayTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd1PaymentDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd2Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd2CheckNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd2Memo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd2PayTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.chd2PaymentDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPayToAddress0 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblVoid = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtDateFormat = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    CType(Me.txtPaymentDate, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPaytoName, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPaymentAmountWords, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPaymentAmount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPayToAddress1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPayToAddress2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPayToAddress3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPayToAddress4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPayToAddress5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtMemo, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd1Total, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd1CheckNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd1Memo, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd1PayTo, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd1PaymentDate, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd2Total, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd2CheckNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd2Memo, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd2PayTo, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.chd2PaymentDate, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPayToAddress0, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblVoid, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDateFormat, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPaymentDate, Me.txtPaytoName, Me.txtPaymentAmountWords, Me.txtPaymentAmount, Me.txtPayToAddress1, Me.txtPayToAddress2, Me.txtPayToAddress3, Me.txtPayToAddress4, Me.txtPayToAddress5, Me.txtMemo, Me.subVoucher1, Me.subVoucher2, Me.chd1Total, Me.chd1CheckNumber, Me.chd1Memo, Me.chd1PayTo, Me.chd1PaymentDate, Me.chd2Total, Me.chd2CheckNumber, Me.chd2Memo, Me.chd2PayTo, Me.chd2PaymentDate, Me.txtPayToAddress0, Me.lblVoid, Me.txtDateFormat})
    Me.Detail.Height = 11.0!
    Me.Detail.Name = "Detail"
    '
    'txtPaymentDate
    '
    Me.txtPaymentDate.ClassName = "Check"
    Me.txtPaymentDate.DataField = "PaymentDate"
    Me.txtPaymentDate.Height = 0.1875!
    Me.txtPaymentDate.Left = 6.4375!
    Me.txtPaymentDate.Name = "txtPaymentDate"
    Me.txtPaymentDate.OutputFormat = resources.GetString("txtPaymentDate.OutputFormat")
    Me.txtPaymentDate.Style = "text-align: left"
    Me.txtPaymentDate.Text = Nothing
    Me.txtPaymentDate.Top = 0.8125!
    Me.txtPaymentDate.Width = 1.09375!
    '
    'txtPaytoName
    '
    Me.txtPaytoName.ClassName = "Check"
    Me.txtPaytoName.DataField = "PayToName"
    Me.txtPaytoName.Height = 0.1875!
    Me.txtPaytoName.Left = 1.125!
    Me.txtPaytoName.Name = "txtPaytoName"
    Me.txtPaytoName.Style = "text-align: left"
    Me.txtPaytoName.Text = Nothing
    Me.txtPaytoName.Top = 1.34375!
    Me.txtPaytoName.Width = 5.09375!
    '
    'txtPaymentAmountWords
    '
    Me.txtPaymentAmountWords.CanGrow = False
    Me.txtPaymentAmountWords.ClassName = "Check"
    Me.txtPaymentAmountWords.Height = 0.1875!
    Me.txtPaymentAmountWords.Left = 0.46875!
    Me.txtPaymentAmountWords.Name = "txtPaymentAmountWords"
    Me.txtPaymentAmountWords.Style = "text-align: left; white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.txtPaymentAmountWords.Text = Nothing
    Me.txtPaymentAmountWords.Top = 1.625!
    Me.txtPaymentAmountWords.Width = 6.8125!
    '
    'txtPaymentAmount
    '
    Me.txtPaymentAmount.ClassName = "Check"
    Me.txtPaymentAmount.DataField = "PaymentAmount"
    Me.txtPaymentAmount.Height = 0.1875!
    Me.txtPaymentAmount.Left = 6.28125!
    Me.txtPaymentAmount.Name = "txtPaymentAmount"
    Me.txtPaymentAmount.OutputFormat = resources.GetString("txtPaymentAmount.OutputFormat")
    Me.txtPaymentAmount.Style = "text-align: left"
    Me.txtPaymentAmount.Text = Nothing
    Me.txtPaymentAmount.Top = 1.34375!
    Me.txtPaymentAmount.Width = 1.21875!
    '
    'txtPayToAddress1
    '
    Me.txtPayToAddress1.ClassName = "Check"
    Me.txtPayToAddress1.DataField = "PayToAddress1"
    Me.txtPayToAddress1.Height = 0.15625!
    Me.txtPayToAddress1.Left = 0.96875!
    Me.txtPayToAddress1.Name = "txtPayToAddress1"
    Me.txtPayToAddress1.Style = "text-align: left; white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.txtPayToAddress1.Text = Nothing
    Me.txtPayToAddress1.Top = 2.15625!
    Me.txtPayToAddress1.Width = 4.03125!
    '
    'txtPayToAddress2
    '
    Me.txtPayToAddress2.ClassName = "Check"
    Me.txtPayToAddress2.DataField = "PayToAddress2"
    Me.txtPayToAddress2.Height = 0.15625!
    Me.txtPayToAddress2.Left = 0.96875!
    Me.txtPayToAddress2.Name = "txtPayToAddress2"
    Me.txtPayToAddress2.Style = "text-align: left; white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.txtPayToAddress2.Text = Nothing
    Me.txtPayToAddress2.Top = 2.3125!
    Me.txtPayToAddress2.Width = 4.03125!
    '
    'txtPayToAddress3
    '
    Me.txtPayToAddress3.ClassName = "Check"
    Me.txtPayToAddress3.DataField = "PayToAddress3"
    Me.txtPayToAddress3.Height = 0.15625!
    Me.txtPayToAddress3.Left = 0.96875!
    Me.txtPayToAddress3.Name = "txtPayToAddress3"
    Me.txtPayToAddress3.Style = "text-align: left; white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.txtPayToAddress3.Text = Nothing
    Me.txtPayToAddress3.Top = 2.46875!
    Me.txtPayToAddress3.Width = 4.03125!
    '
    'txtPayToAddress4
    '
    Me.txtPayToAddress4.ClassName = "Check"
    Me.txtPayToAddress4.DataField = "PayToAddress4"
    Me.txtPayToAddress4.Height = 0.15625!
    Me.txtPayToAddress4.Left = 0.96875!
    Me.txtPayToAddress4.Name = "txtPayToAddress4"
    Me.txtPayToAddress4.Style = "text-align: left; white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.txtPayToAddress4.Text = Nothing
    Me.txtPayToAddress4.Top = 2.625!
    Me.txtPayToAddress4.Width = 4.03125!
    '
    'txtPayToAddress5
    '
    Me.txtPayToAddress5.ClassName = "Check"
    Me.txtPayToAddress5.DataField = "PayToAddress5"
    Me.txtPayToAddress5.Height = 0.15625!
    Me.txtPayToAddress5.Left = 0.96875!
    Me.txtPayToAddress5.Name = "txtPayToAddress5"
    Me.txtPayToAddress5.Style = "text-align: left; white-space: inherit; ddo-wrap-mode: char-wrap"
    Me.txtPayToAddress5.Text = Nothing
    Me.txtPayToAddress5.Top = 2.78125!
    Me.txtPayToAddress5.Width = 4.03125!
    '
    'txtMemo
    '
    Me.txtMemo.CanGrow = False
    Me.txtMemo.ClassName = "Check"
    Me.txtMemo.DataField = "Memo"
    Me.txtMemo.Height = 0.1875!
    Me.txtMemo.Left = 0.875!
    Me.txtMemo.Name = "txtMemo"
    Me.txtMemo.Style = "text-align: left"
    Me.txtMemo.Text = Nothing
    Me.txtMemo.Top = 2.96875!
    Me.txtMemo.Width = 6.0625!
    '
    'subVoucher1
    '
    Me.subVoucher1.CanGrow = False
    Me.subVoucher1.CanShrink = False
    Me.subVoucher1.CloseBorder = False
    Me.subVoucher1.Height = 2.71875!
    Me.subVoucher1.Left = 0.015625!
    Me.subVoucher1.Name = "subVoucher1"
    Me.subVoucher1.Report = Nothing
    Me.subVoucher1.Top = 4.15625!
    Me.subVoucher1.Visible = False
    Me.subVoucher1.Width = 8.5!
    '
    'subVoucher2
    '
    Me.subVoucher2.CanGrow = False
    Me.subVoucher2.CanShrink = False
    Me.subVoucher2.CloseBorder = False
    Me.subVoucher2.Height = 2.78125!
    Me.subVoucher2.Left = 0.0!
    Me.subVoucher2.Name = "subVoucher2"
    Me.subVoucher2.Report = Nothing
    Me.subVoucher2.Top = 7.65625!
    Me.subVoucher2.Visible = False
    Me.subVoucher2.Width = 8.5!
    '
    'chd1Total
    '
    Me.chd1Total.CanGrow = False
    Me.chd1Total.ClassName = "Check"
    Me.chd1Total.DataField = "PaymentAmount"
    Me.chd1Total.Height = 0.1875!
    Me.chd1Total.Left = 6.5!
    Me.chd1Total.Name = "chd1Total"
    Me.chd1Total.OutputFormat = resources.GetString("chd1Total.OutputFormat")
    Me.chd1Total.Style = "text-align: right"
    Me.chd1Total.Text = Nothing
    Me.chd1Total.Top = 6.9375!
    Me.chd1Total.Visible = False
    Me.chd1Total.Width = 1.25!
    '
    'chd1CheckNumber
    '
    Me.chd1CheckNumber.CanGrow = False
    Me.chd1CheckNumber.ClassName = "Check"
    Me.chd1CheckNumber.Height = 0.1875!
    Me.chd1CheckNumber.Left = 0.46875!
    Me.chd1CheckNumber.Name = "chd1CheckNumber"
    Me.chd1CheckNumber.Style = "text-align: left"
    Me.chd1CheckNumber.Text = Nothing
    Me.chd1CheckNumber.Top = 6.9375!
    Me.chd1CheckNumber.Visible = False
    Me.chd1CheckNumber.Width = 1.34375!
    '
    'chd1Memo
    '
    Me.chd1Memo.CanGrow = False
    Me.chd1Memo.ClassName = "Check"
    Me.chd1Memo.DataField = "Memo"
    Me.chd1Memo.Height = 0.1875!
    Me.chd1Memo.Left = 1.84375!
    Me.chd1Memo.Name = "chd1Memo"
    Me.chd1Memo.Style = "text-align: left"
    Me.chd1Memo.Text = Nothing
    Me.chd1Memo.Top = 6.9375!
    Me.chd1Memo.Visible = False
    Me.chd1Memo.Width = 3.75!
    '
    'chd1PayTo
    '
    Me.chd1PayTo.CanGrow = False
    Me.chd1PayTo.ClassName = "Check"
    Me.chd1PayTo.DataField = "PayToName"
    Me.chd1PayTo.Height = 0.1875!
    Me.chd1PayTo.Left = 0.8125!
    Me.chd1PayTo.Name = "chd1PayTo"
    Me.chd1PayTo.Style = "white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.chd1PayTo.Text = Nothing
    Me.chd1PayTo.Top = 3.9375!
    Me.chd1PayTo.Visible = False
    Me.chd1PayTo.Width = 4.5!
    '
    'chd1PaymentDate
    '
    Me.chd1PaymentDate.CanGrow = False
    Me.chd1PaymentDate.ClassName = "Check"
    Me.chd1PaymentDate.DataField = "PaymentDate"
    Me.chd1PaymentDate.Height = 0.1875!
    Me.chd1PaymentDate.Left = 5.375!
    Me.chd1PaymentDate.Name = "chd1PaymentDate"
    Me.chd1PaymentDate.OutputFormat = resources.GetString("chd1PaymentDate.OutputFormat")
    Me.chd1PaymentDate.Style = "text-align: right"
    Me.chd1PaymentDate.Text = Nothing
    Me.chd1PaymentDate.Top = 3.9375!
    Me.chd1PaymentDate.Visible = False
    Me.chd1PaymentDate.Width = 1.1875!
    '
    'chd2Total
    '
    Me.chd2Total.CanGrow = False
    Me.chd2Total.ClassName = "Check"
    Me.chd2Total.DataField = "PaymentAmount"
    Me.chd2Total.Height = 0.1875!
    Me.chd2Total.Left = 6.5!
    Me.chd2Total.Name = "chd2Total"
    Me.chd2Total.OutputFormat = resources.GetString("chd2Total.OutputFormat")
    Me.chd2Total.Style = "text-align: right"
    Me.chd2Total.Text = Nothing
    Me.chd2Total.Top = 10.53125!
    Me.chd2Total.Visible = False
    Me.chd2Total.Width = 1.25!
    '
    'chd2CheckNumber
    '
    Me.chd2CheckNumber.CanGrow = False
    Me.chd2CheckNumber.ClassName = "Check"
    Me.chd2CheckNumber.Height = 0.1875!
    Me.chd2CheckNumber.Left = 0.46875!
    Me.chd2CheckNumber.Name = "chd2CheckNumber"
    Me.chd2CheckNumber.Style = "text-align: left"
    Me.chd2CheckNumber.Text = Nothing
    Me.chd2CheckNumber.Top = 10.53125!
    Me.chd2CheckNumber.Visible = False
    Me.chd2CheckNumber.Width = 1.34375!
    '
    'chd2Memo
    '
    Me.chd2Memo.CanGrow = False
    Me.chd2Memo.ClassName = "Check"
    Me.chd2Memo.DataField = "Memo"
    Me.chd2Memo.Height = 0.1875!
    Me.chd2Memo.Left = 1.84375!
    Me.chd2Memo.Name = "chd2Memo"
    Me.chd2Memo.Style = "text-align: left"
    Me.chd2Memo.Text = Nothing
    Me.chd2Memo.Top = 10.53125!
    Me.chd2Memo.Visible = False
    Me.chd2Memo.Width = 3.75!
    '
    'chd2PayTo
    '
    Me.chd2PayTo.CanGrow = False
    Me.chd2PayTo.ClassName = "Check"
    Me.chd2PayTo.DataField = "PayToName"
    Me.chd2PayTo.Height = 0.1875!
    Me.chd2PayTo.Left = 0.8125!
    Me.chd2PayTo.Name = "chd2PayTo"
    Me.chd2PayTo.Style = "white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.chd2PayTo.Text = Nothing
    Me.chd2PayTo.Top = 7.4375!
    Me.chd2PayTo.Visible = False
    Me.chd2PayTo.Width = 4.5!
    '
    'chd2PaymentDate
    '
    Me.chd2PaymentDate.CanGrow = False
    Me.chd2PaymentDate.ClassName = "Check"
    Me.chd2PaymentDate.DataField = "PaymentDate"
    Me.chd2PaymentDate.Height = 0.1875!
    Me.chd2PaymentDate.Left = 5.375!
    Me.chd2PaymentDate.Name = "chd2PaymentDate"
    Me.chd2PaymentDate.OutputFormat = resources.GetString("chd2PaymentDate.OutputFormat")
    Me.chd2PaymentDate.Style = "text-align: right"
    Me.chd2PaymentDate.Text = Nothing
    Me.chd2PaymentDate.Top = 7.4375!
    Me.chd2PaymentDate.Visible = False
    Me.chd2PaymentDate.Width = 1.1875!
    '
    'txtPayToAddress0
    '
    Me.txtPayToAddress0.DataField = "PayToName"
    Me.txtPayToAddress0.Height = 0.15625!
    Me.txtPayToAddress0.Left = 0.9895833!
    Me.txtPayToAddress0.Name = "txtPayToAddress0"
    Me.txtPayToAddress0.Style = "text-align: left; white-space: nowrap; ddo-wrap-mode: nowrap"
    Me.txtPayToAddress0.Text = Nothing
    Me.txtPayToAddress0.Top = 1.989583!
    Me.txtPayToAddress0.Width = 4.03125!
    '
    'lblVoid
    '
    Me.lblVoid.Height = 0.875!
    Me.lblVoid.HyperLink = Nothing
    Me.lblVoid.Left = 1.625!
    Me.lblVoid.Name = "lblVoid"
    Me.lblVoid.Style = "font-size: 72pt; font-weight: bold; text-align: center; vertical-align: middle"
    Me.lblVoid.Text = "VOID"
    Me.lblVoid.Top = 0.25!
    Me.lblVoid.Visible = False
    Me.lblVoid.Width = 3.115!
    '
    'txtDateFormat
    '
    Me.txtDateFormat.ClassName = "Check"
    Me.txtDateFormat.Height = 0.2!
    Me.txtDateFormat.Left = 6.484375!
    Me.txtDateFormat.Name = "txtDateFormat"
    Me.txtDateFormat.Text = Nothing
    Me.txtDateFormat.Top = 1.0625!
    Me.txtDateFormat.Width = 1.0!
    '
    'rptCheck
    '
    Me.MasterReport = False
    OleDBDataSource1.ConnectionString = ""
    OleDBDataSource1.SQL = ""
    Me.DataSource = OleDBDataSource1
    Me.PageSettings.Margins.Bottom = 0.0!
    Me.PageSettings.Margins.Left = 0.0!
    Me.PageSettings.Margins.Right = 0.0!
    Me.PageSettings.Margins.Top = 0.0!
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 8.5!
    Me.Sections.Add(Me.Detail)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight:" &
            " bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weig" &
            "ht: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight:" &
            " bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: inherit; font-variant: inherit; font-w" &
            "eight: inherit; font-size: 9pt; font-size-adjust: inherit; font-stretch: inhe" &
            "rit; vertical-align: middle", "Check", "Normal"))
    CType(Me.txtPaymentDate, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPaytoName, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPaymentAmountWords, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPaymentAmount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPayToAddress1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPayToAddress2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPayToAddress3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPayToAddress4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPayToAddress5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtMemo, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd1Total, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd1CheckNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd1Memo, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd1PayTo, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd1PaymentDate, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd2Total, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd2CheckNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd2Memo, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd2PayTo, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.chd2PaymentDate, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPayToAddress0, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblVoid, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDateFormat, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

#End Region

  ''' <summary>
  ''' Runs once before any rows. It loads the format and places the check-face fields, which stay
  ''' fixed for the whole run.
  ''' </summary>
  Private Sub rptCheck_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart

    ' This path is combined with msSignatureFile both to test for the file and to read it.
    Dim sImagePath As String

    ' GetSettings must run first, because every position and flag used below is one of the fields
    ' it fills.
    GetSettings()

    ' Apply Positions and Style remaining labels
    With txtPaymentDate
      ' This flag hides only the face date. The stub date controls have their own flag in
      ' BeforePrint.
      .Visible = m.DBBool(miPaymentDateShow)
      .Left = mdPaymentDateX
      .Top = mdPaymentDateY
    End With

    With txtDateFormat
      .Visible = m.DBBool(miShowDateFormat)
      .Left = mdPaymentDateX
      ' The format caption sits just below the date with a 0.022 gap. Y 0.8125 + 0.1875 + 0.022
      ' gives 1.022.
      .Top = mdPaymentDateY + txtPaymentDate.Height + 0.022
    End With

    ' The payee name has no show flag, so it is always visible, placed at the stored X and Y.
    With txtPaytoName
      .Left = mdPayToNameX
      .Top = mdPayToNameY
      .Width = mdPayToNameWidth
    End With

    With txtPaymentAmount
      .Left = mdAmountX
      .Top = mdAmountY
      .Width = mdAmountWidth
      ' Only 1 selects the currency format; any other value prints a plain number. A null setting
      ' defaults to 1 in GetSettings.
      If miShowCurrencySymbol = 1 Then
        .OutputFormat = "c"
      Else
        .OutputFormat = "n"
      End If
    End With

    With txtPaymentAmountWords
      .Left = mdAmountWordsX
      .Top = mdAmountWordsY
      ' A width of zero or less keeps the designer width.
      If mdAmountWordsWidth > 0 Then
        .Width = mdAmountWordsWidth
      End If
    End With

    With txtPayToAddress0
      .Visible = m.DBBool(miAddressShow)
      .Left = mdAddressX
      .Top = mdAddressY
      If mdAddressWidth > 0 Then
        .Width = mdAddressWidth
      End If
    End With

    With txtPayToAddress1
      .Visible = m.DBBool(miAddressShow)
      .Left = mdAddressX
      ' This block and the ones after it must stay in this order, because each one reads the Top
      ' that the block before it has just set.
      .Top = txtPayToAddress0.Top + txtPayToAddress0.Height
      If mdAddressWidth > 0 Then
        .Width = mdAddressWidth
      End If
    End With

    With txtPayToAddress2
      .Visible = m.DBBool(miAddressShow)
      .Left = mdAddressX
      .Top = txtPayToAddress1.Top + txtPayToAddress1.Height
      If mdAddressWidth > 0 Then
        .Width = mdAddressWidth
      End If
    End With

    With txtPayToAddress3
      .Visible = m.DBBool(miAddressShow)
      .Left = mdAddressX
      .Top = txtPayToAddress2.Top + txtPayToAddress2.Height
      If mdAddressWidth > 0 Then
        .Width = mdAddressWidth
      End If
    End With

    With txtPayToAddress4
      .Visible = m.DBBool(miAddressShow)
      .Left = mdAddressX
      .Top = txtPayToAddress3.Top + txtPayToAddress3.Height
      If mdAddressWidth > 0 Then
        .Width = mdAddressWidth
      End If
    End With

    With txtPayToAddress5
      .Visible = m.DBBool(miAddressShow)
      .Left = mdAddressX
      .Top = txtPayToAddress4.Top + txtPayToAddress4.Height
      If mdAddressWidth > 0 Then
        .Width = mdAddressWidth
      End If
    End With

    With txtMemo
      .Visible = m.DBBool(miMemoShow)
      .Left = mdMemoX
      .Top = mdMemoY
      If mdMemoWidth > 0 Then
        .Width = mdMemoWidth
      End If
    End With

    ' The signature file name is appended to this path with no separator added here.
    sImagePath = m.LogoPath(rootPath, "", Nothing)
    ' A signature is drawn only when a file name is configured and that file exists under the logo
    ' path. Otherwise no picture control is added.
    If Not String.IsNullOrEmpty(msSignatureFile) Then
      If m.FileExists(sImagePath & msSignatureFile) Then
        ' The picture is added to the section's controls at run time, so it prints at the same
        ' position on every row of the run.
        Dim picSig As New GrapeCity.ActiveReports.SectionReportModel.Picture
        With picSig
          ' The bytes are read into a MemoryStream first, so the image is built from the stream
          ' rather than opened from the file path.
          .Image =
          System.Drawing.Image.FromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sImagePath & msSignatureFile)))
          .Visible = True
          ' Zoom scales the image to fit inside the configured box and keeps its proportions, and
          ' the image is anchored to the box's top-left corner.
          .SizeMode = SizeModes.Zoom
          .PictureAlignment = PictureAlignment.TopLeft
          .Top = mdSignatureY
          .Left = mdSignatureX
          .Height = mdSignatureHeight
          .Width = mdSignatureWidth
          .Visible = True
        End With
        Detail.Controls.Add(picSig)
      End If
    End If

    If (m.DBBool(miShowDetail1) Or m.DBBool(miShowDetail2)) Then
      ' The section height is in inches. With a stub shown, one check fills the 11-inch page.
      ' Without one, 3.666 fits three checks per page (3 × 3.666 = 10.998).
      Detail.Height = 11.0F
    Else
      Detail.Height = 3.666F
    End If


  End Sub

  ''' <summary>
  ''' Positions the stub fields on each print. Every Det* offset is relative to the stub base,
  ''' Stub1Y or Stub2Y.
  ''' </summary>
  Private Sub Detail_BeforePrint(sender As Object, e As System.EventArgs) Handles Detail.BeforePrint
    ' Positions are reapplied on every print even though the settings don't change between rows.
    If m.DBBool(miShowDetail1) Then
      With chd1PayTo
        .Visible = m.DBBool(miDetPayToShow)
        .Left = mdDetPayToX
        ' For example, DetPayToY 0.25 on Stub1Y 3.5 puts the payee at 3.75 inches.
        .Top = mdDetPayToY + mdStub1Y
        If mdDetPayToWidth > 0 Then .Width = mdDetPayToWidth
      End With

      With chd1PaymentDate
        .Visible = m.DBBool(miDetPaymentDateShow)
        .Left = mdDetPaymentDateX
        .Top = mdDetPaymentDateY + mdStub1Y
        If mdDetPaymentWidth > 0 Then .Width = mdDetPaymentWidth
      End With

      With chd1CheckNumber
        .Visible = m.DBBool(miDetCheckNumShow)
        .Left = mdDetCheckNumX
        .Top = mdDetCheckNumY + mdStub1Y
        If mdDetCheckNumWidth > 0 Then .Width = mdDetCheckNumWidth
      End With

      With chd1Memo
        .Visible = m.DBBool(miDetMemoShow)
        .Left = mdDetMemoX
        .Top = mdDetMemoY + mdStub1Y
        If mdDetMemoWidth > 0 Then .Width = mdDetMemoWidth
      End With

      With chd1Total
        .Visible = m.DBBool(miDetCheckAmtShow)
        .Left = mdDetCheckAmtX
        .Top = mdDetCheckAmtY + mdStub1Y
        If mdDetCheckAmtWidth > 0 Then .Width = mdDetCheckAmtWidth
      End With

      With subVoucher1
        ' Detail_Format has already called GetStub for this row, so Report is either this row's
        ' rptCheckDetail or Nothing when the row has no lines.
        .Visible = .Report IsNot Nothing
        .Left = mdDetail1X
        .Top = mdDetail1Y + mdStub1Y
        .Height = mdGridHeight
        ' The grid stretches from its left offset to the printable right edge. For example, X 0.25
        ' on an 8.5-inch width gives 8.25.
        .Width = Me.PrintWidth - mdDetail1X
      End With
    End If

    ' This block mirrors stub 1, with Stub2Y as the base and the chd2 controls.
    If m.DBBool(miShowDetail2) Then
      With chd2PayTo
        .Visible = m.DBBool(miDetPayToShow)
        .Left = mdDetPayToX
        .Top = mdDetPayToY + mdStub2Y
        If mdDetPayToWidth > 0 Then .Width = mdDetPayToWidth
      End With

      With chd2PaymentDate
        .Visible = m.DBBool(miDetPaymentDateShow)
        .Left = mdDetPaymentDateX
        .Top = mdDetPaymentDateY + mdStub2Y
        If mdDetPaymentWidth > 0 Then .Width = mdDetPaymentWidth
      End With

      With chd2CheckNumber
        .Visible = m.DBBool(miDetCheckNumShow)
        .Left = mdDetCheckNumX
        .Top = mdDetCheckNumY + mdStub2Y
        If mdDetCheckNumWidth > 0 Then .Width = mdDetCheckNumWidth
      End With

      With chd2Memo
        .Visible = m.DBBool(miDetMemoShow)
        .Left = mdDetMemoX
        .Top = mdDetMemoY + mdStub2Y
        If mdDetMemoWidth > 0 Then .Width = mdDetMemoWidth
      End With

      With chd2Total
        .Visible = m.DBBool(miDetCheckAmtShow)
        .Left = mdDetCheckAmtX
        .Top = mdDetCheckAmtY + mdStub2Y
        If mdDetCheckAmtWidth > 0 Then .Width = mdDetCheckAmtWidth
      End With

      With subVoucher2
        .Visible = .Report IsNot Nothing
        ' Both stub grids take their offsets from Detail1X and Detail1Y. Only the stub base
        ' (Stub1Y or Stub2Y) differs between them.
        .Left = mdDetail1X
        .Top = mdDetail1Y + mdStub2Y
        .Height = mdGridHeight
        .Width = Me.PrintWidth - mdDetail1X
      End With
    End If
  End Sub

  ''' <summary>
  ''' Per-row content: the amount in words, the date text, the check number and the VOID marking for
  ''' continuation pages.
  ''' </summary>
  Private Sub Detail_Format(sender As Object, e As System.EventArgs) Handles Detail.Format


    ' A null DetailPage counts as page 1, so the row is treated as a check face.
    Dim lDetailPage As Long = m.OverrideNull(Fields("DetailPage").Value, 1L)


    ' The amount is held as a String when it is passed to m.NumberToWords.
    Dim sAmount As String

    ' Continuation pages of a multi-page check have DetailPage above 1. The amount in words is
    ' hidden and VOID is centred on the spot it used. With the designer positions: top = 1.625 +
    ' 0.1875/2 − 0.875/2 = 1.28125, left = 0.46875 + 6.8125/2 − 3.115/2 = 2.3175.
    If lDetailPage > 1 Then
      ' The VOID position is computed in Single values from the words box's geometry before that
      ' box is hidden.
      Dim lTop As Single
      Dim lLeft As Single
      With txtPaymentAmountWords
        lTop = (.Top + (.Height / 2)) - (lblVoid.Height / 2)
        lLeft = (.Left + (.Width / 2)) - (lblVoid.Width / 2)
        .Visible = False
      End With
      With lblVoid
        .Visible = True
        .Top = lTop
        .Left = lLeft
      End With
      ' msCheckNumber still holds the value read on this check's first page, because it is only
      ' set in the Else branch below. The first-page row must therefore be formatted before its
      ' continuation rows.
      chd1CheckNumber.Text = msCheckNumber & localize("|35850| (continued)|")
      chd2CheckNumber.Text = msCheckNumber & localize("|35850| (continued)|")
    Else
      txtPaymentAmountWords.Visible = True
      ' The check number comes from the CheckNumberTemp column, and a null value becomes an empty
      ' string.
      msCheckNumber = m.OverrideNull(Fields("CheckNumberTemp").Value, "")
      chd1CheckNumber.Text = msCheckNumber
      chd2CheckNumber.Text = msCheckNumber
      lblVoid.Visible = False
      ' A null amount is passed on as zero.
      sAmount = m.OverrideNull(Fields("PaymentAmount").Value, 0.0, GALTEVIO.Framework.DBDataTypeEnum.Number)
      ' Two spaces separate the amount words from the asterisk run.
      txtPaymentAmountWords.Text = m.NumberToWords(sAmount, culture) & "  " & sPad

      If msPaymentDateFormat.Length > 0 Then
        ' The stored pattern affects only the face date. The stub date controls keep the
        ' OutputFormat set by the designer.
        txtPaymentDate.Text = Format(CDate(m.OverrideNull(Fields("PaymentDate").Value, "")), msPaymentDateFormat)
        ' The caption shows the pattern itself with spaces removed and upper-cased, so "dd MMM
        ' yyyy" prints as "DDMMMYYYY".
        txtDateFormat.Text = msPaymentDateFormat.Replace(" ", "").ToUpper
      Else
        ' In this branch txtDateFormat.Text is not set, so the caption shows only when a pattern
        ' is configured.
        txtPaymentDate.Text = m.FormatDate(m.OverrideNull(Fields("PaymentDate").Value), culture, 0)
      End If


    End If
    ' Stub rows are fetched for every detail row, including continuation pages. DetailStart and
    ' DetailEnd choose the slice of lines printed on this page.
    If m.DBBool(miShowDetail1) Or m.DBBool(miShowDetail2) Then
      ' Nulls in the range columns become 0 before the call. The key is the row's PaymentKey, so
      ' each row loads the lines of its own payment.
      GetStub(Fields("PaymentKey").Value, m.OverrideNull(Fields("DetailStart").Value, 0L), m.OverrideNull(Fields("DetailEnd").Value, 0L))
    End If
  End Sub

  ''' <summary>
  ''' Loads the payment's lines, optionally narrowed to one page's slice, and binds them to
  ''' whichever stub grids are enabled.
  ''' </summary>
  Private Sub GetStub(lKey As Long, lStart As Long, lEnd As Long)
    ' Two new subreport instances are created on every call, even when only one stub is enabled,
    ' so no row's grid shares an instance with another row.
    Dim rptD1 As New rptCheckDetail
    Dim rptD2 As New rptCheckDetail
    Dim dao As New GALTEVIO.Framework.DAL
    Dim dv As New DataView
    Dim drC As DataRow

    ' The line list is always requested with @SummarizeCCCharges set to 1.
    dao.AddParameter("@PaymentKey", lKey, 0, 0)
    dao.AddParameter("@SummarizeCCCharges", 1L, 0, 0)

    ' DetailStart and DetailEnd are 1-based and inclusive. Rows 11 to 20 become indexes 10 to 19.
    ' If either value is 0, the whole list is used.
    If lStart > 0 And lEnd > 0 Then
      lStart = lStart - 1
      lEnd = lEnd - 1

      ' The whole list is fetched, and the requested slice is then copied out of it in memory.
      Dim dv1 As DataView = dao.ExecuteDataView("sptPaymentDetailGetList")
      ' Clone copies only the columns, giving ImportRow an empty table with the same schema to
      ' fill.
      dv = dv1.Table.Clone.DefaultView


      ' An index past the end of the list raises inside the Try and that row is skipped, so a
      ' range running past the last line yields only the rows that exist.
      For iRowCounter As Integer = lStart To lEnd
        ' For example, a slice of 11 to 20 over a 15-line list tries indexes 10 to 19. Indexes 10
        ' to 14 are imported and 15 to 19 fail, leaving 5 rows.
        Try
          drC = dv1(iRowCounter).Row
          ' ImportRow copies the row into the cloned table, because a DataRow that belongs to
          ' dv1's table can't be added to another table directly.
          dv.Table.ImportRow(drC)
        Catch ex As Exception
          ' do nothing
        End Try

      Next
    Else
      ' With no slice, every line of the payment goes to the grids, whatever their height.
      dv = dao.ExecuteDataView("sptPaymentDetailGetList")
    End If


    ' An empty line list hides both stub grids rather than printing empty ones.
    If dv.Count > 0 Then

      If m.DBBool(miShowDetail1) Then
        ' Both subreports share the same DataView but use separate rptCheckDetail instances, so
        ' each can be laid out independently.
        rptD1.DataSource = dv
        ' The DataView is assigned before the Report is attached, and the column settings are
        ' copied after it. All of them are in place before the subreport renders.
        subVoucher1.Report = rptD1
        subVoucher1.Visible = True
        With rptD1
          ' The settings are copied field by field, so rptCheckDetail must expose public fields
          ' with these exact names.
          .miShowHeader = miShowHeader
          .msColName1 = msColName1
          .mdColWidth1 = mdColWidth1
          .msColName2 = msColName2
          .mdColWidth2 = mdColWidth2
          .msColName3 = msColName3
          .mdColWidth3 = mdColWidth3
          .msColName4 = msColName4
          .mdColWidth4 = mdColWidth4
          .msColName5 = msColName5
          .mdColWidth5 = mdColWidth5
          .msColName6 = msColName6
          .mdColWidth6 = mdColWidth6
          .msColName7 = msColName7
          .mdColWidth7 = mdColWidth7
          .msColName8 = msColName8
          .mdColWidth8 = mdColWidth8
        End With
      End If

      If m.DBBool(miShowDetail2) Then
        rptD2.DataSource = dv
        subVoucher2.Report = rptD2
        subVoucher2.Visible = True
        With rptD2
          .miShowHeader = miShowHeader
          .msColName1 = msColName1
          .mdColWidth1 = mdColWidth1
          .msColName2 = msColName2
          .mdColWidth2 = mdColWidth2
          .msColName3 = msColName3
          .mdColWidth3 = mdColWidth3
          .msColName4 = msColName4
          .mdColWidth4 = mdColWidth4
          .msColName5 = msColName5
          .mdColWidth5 = mdColWidth5
          .msColName6 = msColName6
          .mdColWidth6 = mdColWidth6
          .msColName7 = msColName7
          .mdColWidth7 = mdColWidth7
          .msColName8 = msColName8
          .mdColWidth8 = mdColWidth8
        End With
      End If
    Else
      ' Setting Report to Nothing is what makes BeforePrint keep the grids hidden, because it sets
      ' Visible from whether a Report is attached.
      subVoucher1.Report = Nothing
      subVoucher2.Report = Nothing
      subVoucher1.Visible = False
      subVoucher2.Visible = False
    End If


  End Sub
  Private Sub GetSettings()
    Dim dao As New GALTEVIO.Framework.DAL
    Dim drC As DataRow
    dao.AddParameter("@CheckFormatKey", SqlDbType.Int, 16, CheckStyle, 0, 0)
    drC = dao.ExecuteDataRow("sptCheckFormatGet")
    ' When no format row is found, every field keeps its type default, and the font loop below
    ' still runs.
    If dao.Populated Then
      ' Show flags are read as numbers and converted with CInt, so a null flag becomes 0.
      miPaymentDateShow = CInt(m.OverrideNull(drC("PaymentDateShow"), 0.0, DBDataTypeEnum.Number))
      mdPaymentDateX = m.OverrideNull(drC("PaymentDateX"), 0.0, DBDataTypeEnum.Number)
      mdPaymentDateY = m.OverrideNull(drC("PaymentDateY"), 0.0, DBDataTypeEnum.Number)

      mdPayToNameX = m.OverrideNull(drC("PayToNameX"), 0.0, DBDataTypeEnum.Number)
      mdPayToNameY = m.OverrideNull(drC("PayToNameY"), 0.0, DBDataTypeEnum.Number)
      mdPayToNameWidth = m.OverrideNull(drC("PayToNameWidth"), 0.0, DBDataTypeEnum.Number)

      mdAmountX = m.OverrideNull(drC("AmountX"), 0.0, DBDataTypeEnum.Number)
      mdAmountY = m.OverrideNull(drC("AmountY"), 0.0, DBDataTypeEnum.Number)
      mdAmountWidth = m.OverrideNull(drC("AmountWidth"), 0.0, DBDataTypeEnum.Number)

      mdAmountWordsX = m.OverrideNull(drC("AmountWordsX"), 0.0, DBDataTypeEnum.Number)
      mdAmountWordsY = m.OverrideNull(drC("AmountWordsY"), 0.0, DBDataTypeEnum.Number)
      mdAmountWordsWidth = m.OverrideNull(drC("AmountWordsWidth"), 0.0, DBDataTypeEnum.Number)

      miAddressShow = CInt(m.OverrideNull(drC("AddressShow"), 0.0, DBDataTypeEnum.Number))
      mdAddressX = m.OverrideNull(drC("AddressX"), 0.0, DBDataTypeEnum.Number)
      mdAddressY = m.OverrideNull(drC("AddressY"), 0.0, DBDataTypeEnum.Number)
      mdAddressWidth = m.OverrideNull(drC("AddressWidth"), 0.0, DBDataTypeEnum.Number)

      miMemoShow = CInt(m.OverrideNull(drC("MemoShow"), 0.0, DBDataTypeEnum.Number))
      mdMemoX = m.OverrideNull(drC("MemoX"), 0.0, DBDataTypeEnum.Number)
      mdMemoY = m.OverrideNull(drC("MemoY"), 0.0, DBDataTypeEnum.Number)
      mdMemoWidth = m.OverrideNull(drC("MemoWidth"), 0.0, DBDataTypeEnum.Number)

      miShowDetail1 = CInt(m.OverrideNull(drC("ShowDetail1"), 0.0, DBDataTypeEnum.Number))
      mdDetail1X = m.OverrideNull(drC("Detail1X"), 0.0, DBDataTypeEnum.Number)
      mdDetail1Y = m.OverrideNull(drC("Detail1Y"), 0.0, DBDataTypeEnum.Number)
      mdStub1Y = m.OverrideNull(drC("Stub1Y"), 0.0, DBDataTypeEnum.Number)
      mdStub2Y = m.OverrideNull(drC("Stub2Y"), 0.0, DBDataTypeEnum.Number)

      miShowDetail2 = CInt(m.OverrideNull(drC("ShowDetail2"), 0.0, DBDataTypeEnum.Number))
      mdDetail2X = m.OverrideNull(drC("Detail2X"), 0.0, DBDataTypeEnum.Number)
      mdDetail2Y = m.OverrideNull(drC("Detail2Y"), 0.0, DBDataTypeEnum.Number)

      mdGridHeight = m.OverrideNull(drC("GridHeight"), 0.0, DBDataTypeEnum.Number)

      ' ShowHeader defaults to 0 and is stored as read, with no CInt conversion.
      miShowHeader = m.OverrideNull(drC("ShowHeader"), 0L)
      msColName1 = m.OverrideNull(drC("ColName1"), "")
      mdColWidth1 = m.OverrideNull(drC("ColWidth1"), 0.0, DBDataTypeEnum.Number)
      msColName2 = m.OverrideNull(drC("ColName2"), "")
      mdColWidth2 = m.OverrideNull(drC("ColWidth2"), 0.0, DBDataTypeEnum.Number)
      msColName3 = m.OverrideNull(drC("ColName3"), "")
      mdColWidth3 = m.OverrideNull(drC("ColWidth3"), 0.0, DBDataTypeEnum.Number)
      msColName4 = m.OverrideNull(drC("ColName4"), "")
      mdColWidth4 = m.OverrideNull(drC("ColWidth4"), 0.0, DBDataTypeEnum.Number)
      msColName5 = m.OverrideNull(drC("ColName5"), "")
      mdColWidth5 = m.OverrideNull(drC("ColWidth5"), 0.0, DBDataTypeEnum.Number)
      msColName6 = m.OverrideNull(drC("ColName6"), "")
      mdColWidth6 = m.OverrideNull(drC("ColWidth6"), 0.0, DBDataTypeEnum.Number)
      msColName7 = m.OverrideNull(drC("ColName7"), "")
      mdColWidth7 = m.OverrideNull(drC("ColWidth7"), 0.0, DBDataTypeEnum.Number)
      msColName8 = m.OverrideNull(drC("ColName8"), "")
      mdColWidth8 = m.OverrideNull(drC("ColWidth8"), 0.0, DBDataTypeEnum.Number)

      miDetPayToShow = CInt(m.OverrideNull(drC("DetPayToShow"), 0.0, DBDataTypeEnum.Number))
      mdDetPayToX = m.OverrideNull(drC("DetPayToX"), 0.0, DBDataTypeEnum.Number)
      mdDetPayToY = m.OverrideNull(drC("DetPayToY"), 0.0, DBDataTypeEnum.Number)
      mdDetPayToWidth = m.OverrideNull(drC("DetPayToWidth"), 0.0, DBDataTypeEnum.Number)

      miDetPaymentDateShow = CInt(m.OverrideNull(drC("DetPaymentDateShow"), 0.0, DBDataTypeEnum.Number))
      mdDetPaymentDateX = m.OverrideNull(drC("DetPaymentDateX"), 0.0, DBDataTypeEnum.Number)
      mdDetPaymentDateY = m.OverrideNull(drC("DetPaymentDateY"), 0.0, DBDataTypeEnum.Number)
      mdDetPaymentWidth = m.OverrideNull(drC("DetPaymentWidth"), 0.0, DBDataTypeEnum.Number)

      miDetCheckNumShow = CInt(m.OverrideNull(drC("DetCheckNumShow"), 0.0, DBDataTypeEnum.Number))
      mdDetCheckNumX = m.OverrideNull(drC("DetCheckNumX"), 0.0, DBDataTypeEnum.Number)
      mdDetCheckNumY = m.OverrideNull(drC("DetCheckNumY"), 0.0, DBDataTypeEnum.Number)
      mdDetCheckNumWidth = m.OverrideNull(drC("DetCheckNumWidth"), 0.0, DBDataTypeEnum.Number)

      miDetMemoShow = CInt(m.OverrideNull(drC("DetMemoShow"), 0.0, DBDataTypeEnum.Number))
      mdDetMemoX = m.OverrideNull(drC("DetMemoX"), 0.0, DBDataTypeEnum.Number)
      mdDetMemoY = m.OverrideNull(drC("DetMemoY"), 0.0, DBDataTypeEnum.Number)
      mdDetMemoWidth = m.OverrideNull(drC("DetMemoWidth"), 0.0, DBDataTypeEnum.Number)

      miDetCheckAmtShow = CInt(m.OverrideNull(drC("DetCheckAmtShow"), 0.0, DBDataTypeEnum.Number))
      mdDetCheckAmtX = m.OverrideNull(drC("DetCheckAmtX"), 0.0, DBDataTypeEnum.Number)
      mdDetCheckAmtY = m.OverrideNull(drC("DetCheckAmtY"), 0.0, DBDataTypeEnum.Number)
      mdDetCheckAmtWidth = m.OverrideNull(drC("DetCheckAmtWidth"), 0.0, DBDataTypeEnum.Number)
      ' A null font falls back to Arial 8 pt.
      msFontName = m.OverrideNull(drC("FontName"), "Arial")
      mlFontSize = m.OverrideNull(drC("FontSize"), 8L)
      ' Only this setting defaults to shown when null. The other show flags default to 0.
      miShowCurrencySymbol = m.OverrideNull(drC("ShowCurrencySymbol"), 1L)
      ' An empty pattern sends the face date through m.FormatDate in Detail_Format.
      msPaymentDateFormat = m.OverrideNull(drC("PaymentDateFormat"), "")
      ' A null value here leaves the date format caption hidden.
      miShowDateFormat = m.OverrideNull(drC("ShowDateFormat"), 0L)

      ' Null signature settings default to 0.1 inch each.
      mdSignatureX = m.OverrideNull(drC("SignatureX"), 0.1, GALTEVIO.Framework.DBDataTypeEnum.Number)
      mdSignatureY = m.OverrideNull(drC("SignatureY"), 0.1, GALTEVIO.Framework.DBDataTypeEnum.Number)
      mdSignatureWidth = m.OverrideNull(drC("SignatureWidth"), 0.1, GALTEVIO.Framework.DBDataTypeEnum.Number)
      mdSignatureHeight = m.OverrideNull(drC("SignatureHeight"), 0.1, GALTEVIO.Framework.DBDataTypeEnum.Number)
      ' An empty file name skips the signature entirely in ReportStart.
      msSignatureFile = m.OverrideNull(drC("SignatureFile"), "")

    End If

    ' Apply Font Values
    For c As Integer = 0 To Me.StyleSheet.Count - 1
      ' Every rule gets the same font, including the Heading rules and the Check rule, which the
      ' designer set to Times New Roman 9 pt.
      Me.StyleSheet(c).FontName = msFontName
      Me.StyleSheet(c).FontSize = CSng(mlFontSize)
    Next

  End Sub

End Class
End Namespace
