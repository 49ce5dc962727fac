' Lays out an invoice's body and the custom-field rows shown beneath it. For each invoice record,
' rptInvoiceBody's FetchData copies the record's fields into moFlds and decides which invoice's
' lines to load and at what split percentage. Detail_Format then queries those lines, filters them
' by the detail-line setting and hands them, with every display option, to a new rptInvoiceLine
' placed in srDetail. rptInvoiceCF prints one caption/value pair per row and copies its fonts from
' the report hosting it, so it needs a parent report before it starts.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Reports.Framework
Imports System.Web
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Word.Section
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
	Partial Public Class rptInvoiceBody
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' Runs once per invoice record after FetchData has set mlInvoiceKey, mlLineInvoiceKey and
        ''' mdPercentageSplit, so the line query and the subreport always reflect the current
        ''' record.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
            Dim oDataView As DataView

            d.RemoveParameters(False)
            ' Lines are read from mlLineInvoiceKey, while the current invoice goes as
            ' @ChildInvoiceKey. For example, invoice 17 split 40% from invoice 9 sends 9, 40 and
            ' 17; an unsplit invoice 17 sends 17, 100 and 17.
            d.AddParameter("@InvoiceKey", SqlDbType.Int, mlLineInvoiceKey)
			d.AddParameterDec("@Percentage", mdPercentageSplit)
            d.AddParameter("@ChildInvoiceKey", SqlDbType.Int, mlInvoiceKey)
            oDataView = d.ExecuteDataView("spvInvoiceLineGet")

            ' A failed query or an empty result hides the subreport and shows lblNoLines instead.
            If d.Populated = True Then
                If oDataView.Count > 0 Then
                    ' A fresh rptInvoiceLine is built for each record, so settings never carry
                    ' over from one invoice's lines to the next.
                    Dim detailReport As New rptInvoiceLine
                    'Set the common variables 
                    With detailReport
                        .d = d
                        .ClientLabel = ClientLabel
                        .culture = culture
                        .mlUserKey = mlUserKey
                        .moFlds = moFlds
                        .mlInvoiceKey = mlInvoiceKey
                        .mlLineInvoiceKey = mlLineInvoiceKey
                        'Set the remaining variables 
                        If miShowDetailLines < 2 Then miShowAmountsAtSummary = 1
                        .miShowAmountsAtSummary = miShowAmountsAtSummary
                        .miShowDetailLines = miShowDetailLines
                        .miQtyDescription = miQtyDescription
                        .miShowProjectNumber = miShowProjectNumber
                        .miShowClientProjectNumber = miShowClientProjectNumber
                        .msClientProjectNumberLabel = msClientProjectNumberLabel
                        .miShowProjectCustomFlds = miShowProjectCustomFlds
                        .miShowProjectDescription = miShowProjectDescription
                        .miShowTime = miShowTime
                        .miShowExpenses = miShowExpenses
                        .miShowComments = miShowComments
                        .miTimeSummaryLevel = miTimeSummaryLevel
                        .miShowAE = miShowAE
                        .miShowPM = miShowPM
                        .miShowProjectCustomFlds = miShowProjectCustomFlds
                        .mdPercentageSplit = mdPercentageSplit
                        .miDetailsHeaderBorder = miDetailsHeaderBorder
                        .miShowLaborHrs = miShowLaborHrs
                        .miShowLaborRate = miShowLaborRate
                        .miShowTitle = miShowTitle
                        .miGroupLaborDetailBy = miGroupLaborDetailBy
                        .miShowExpDate = miShowExpDate
                        .miShowExpDescription = miShowExpDescription
                        .miShowExpComments = miShowExpComments
                        .miShowExpItemDesc = miShowExpItemDesc
                        .miShowExpQty = miShowExpQty
                        .miShowExpRate = miShowExpRate
                        .miShowExpNet = miShowExpNet
                        .miShowExpMarkup = miShowExpMarkup
                        .miShowExpGross = miShowExpGross
                        .miSortExpBy = miSortExpBy
                        .miGroupExpByItem = miGroupExpByItem
                        .miBCHideDetails = miBCHideDetails
                        .miIOHideDetails = miIOHideDetails
                        .miBCGroupByOrder = miBCGroupByOrder
                        .miIOGroupByOrder = miIOGroupByOrder
                        ' These are newly added for this report
                        If m.OverrideNull(moFlds.Item("ProjectKey"), 0) > 0 Then
                            .mbShowProjectOnLines = False
                        Else
                            .mbShowProjectOnLines = True
                        End If
                        ' Move amounts to summary level if checked
                        If miShowAmountsAtSummary = 1 Then
                            ' These calls run on the unfiltered view because the RowFilter below
                            ' is only set afterwards, so child rows are still present while values
                            ' are rolled up by InvoiceLineKey and ParentLineKey.
                            m.RollupValues(oDataView, "InvoiceLineKey", "ParentLineKey", "pTotalAmount")
                            m.RollupValues(oDataView, "InvoiceLineKey", "ParentLineKey", "Hours")
                            m.RollupValues(oDataView, "InvoiceLineKey", "ParentLineKey", "Labor")
                            m.RollupValues(oDataView, "InvoiceLineKey", "ParentLineKey", "Expense")
                        End If
                        .miShowLineQuantityRate = miShowLineQuantityRate
                        ' Filter
                        Select Case miShowDetailLines
                            Case 0 ' Parent lines only
                                oDataView.RowFilter = "ParentLineKey = 0"
                                ' If the filter leaves nothing, it is cleared so all lines print
                                ' instead of an empty subreport.
                                If oDataView.Count = 0 Then oDataView.RowFilter = ""
                            Case 1 ' Summary lines only  (w/o detail lines)
                                oDataView.RowFilter = "LineType = 1" ' Summary Lines
                                If oDataView.Count = 0 Then oDataView.RowFilter = ""
                            Case Else ' Summary and detail lines
                        End Select

                        ' The DataSource is assigned after filtering so the subreport binds to the
                        ' filtered rows.
                        .DataSource = oDataView
                        .mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
                    End With
                    'Add it to the appropriate subreports 
                    Me.srDetail.Visible = True
                    Me.srDetail.Report = detailReport
                    Me.lblNoLines.Visible = False

                Else
                    Me.srDetail.Visible = False
                    Me.lblNoLines.Visible = True
                End If
            Else
                Me.srDetail.Visible = False
                Me.lblNoLines.Visible = True
            End If

        End Sub

        ''' <summary>
        ''' Runs before Detail_Format for each record and sets the keys and percentage that method
        ''' uses.
        ''' </summary>
        Private Sub rptInvoiceBody_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
            Dim x As Short

            ' moFlds is cleared first so it never holds fields left over from the previous record.
            moFlds.Clear()

            For x = 0 To Me.Fields.Count - 1
                Call moFlds.Add(Me.Fields(x).Name, Me.Fields(x).Value)
            Next

            mlInvoiceKey = moFlds.Item("InvoiceKey")

            ' A positive ParentInvoiceKey means lines are borrowed from the parent invoice and
            ' scaled by PercentageSplit. A null PercentageSplit falls back to 100, and an invoice
            ' without a parent always uses its own key at 100.
            If m.OverrideNull(Me.Fields("ParentInvoiceKey").Value, 0) > 0 Then
                mlLineInvoiceKey = CLng(Me.Fields("ParentInvoiceKey").Value)
                mdPercentageSplit = m.OverrideNull(Me.Fields("PercentageSplit").Value, 100, 2)
            Else
                mlLineInvoiceKey = mlInvoiceKey
                mdPercentageSplit = 100
            End If

            mlSalesTaxKey = m.OverrideNull(Me.Fields("SalesTaxKey").Value, 0)
            mlSalesTax2Key = m.OverrideNull(Me.Fields("SalesTax2Key").Value, 0)

            mlInvoiceTemplateKey = m.OverrideNull(Me.Fields("InvoiceTemplateKey").Value, 0)
            ' Runs last so SetStyles sees the template key read just above.
            Call SetStyles()

        End Sub

        ''' <summary>
        ''' Runs once before any record is fetched, so the handlers and the optional currency-format
        ''' removal cover every numeric control in this report.
        ''' </summary>
        Private Sub rptInvoiceBody_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
            mbChangeHeader = True
            Call addNumericControlEventHandlers(Me)

            If mbRemoveCurrencyFormats Then
                removeCurrencyFormats(Me)
            End If

        End Sub

        Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
            ' In group header 1, we check to see if we've shown any lines on this page.
            ' If non have been show, we show the header 2 instead
            Dim iSectionHeight As Single
            ' This only applies when no custom-field report has been assigned to CFSubReport.
            If CFSubReport.Report Is Nothing Then
                ' Line5 is hidden only while the height is measured, so its own height does not
                ' stop the section from counting as empty.
                Me.Line5.Visible = False

                iSectionHeight = Common.GetSectionHeight(GroupHeader1, False)

                Me.Line5.Visible = True

                ' A measured height of zero hides everything in GroupHeader1 and shows
                ' GroupHeader2 in its place.
                If iSectionHeight = 0 Then
                    Common.HideSectionControls(GroupHeader1)
                    GroupHeader2.Visible = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Controls are read late-bound, which Option Strict Off allows. A visible text box counts
        ''' only when its text is non-empty, and any other visible control always counts. For
        ''' example, an empty visible 0.2 text box plus a visible 0.15 label gives 0.15.
        ''' </summary>
        Private Function GetGroupHeight(ByVal Section As Object) As Single
            Dim iHeight As Single
            Dim oItem As Object

            For Each oItem In Section.Controls
                Try
                    If oItem.Visible = True Then
                        If oItem.GetType Is GetType(TextBox) Then
                            If oItem.Text.Length > 0 Then
                                iHeight += oItem.Height
                            End If
                        Else
                            iHeight += oItem.Height
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next

            Return iHeight
        End Function

    End Class

	''' <summary>
	''' Prints one row per custom field, with the caption on the left and the formatted value
	''' starting at 1.531 inches.
	''' </summary>
	Public Class rptInvoiceCF
        Inherits GrapeCity.ActiveReports.SectionReport

        Private u As New Utilities
		Private arb As New ActiveReportBase
        ''' <summary>
        ''' Any value other than 1 is treated as the child level and uses the Header style.
        ''' </summary>
        Public miLevel As Int16 = 1
        'miLevel = 1 Parent level 
        'miLevel = 2 Child level 


        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private Field1 As TextBox = Nothing
        ''' <summary>
        ''' Sits at the same position as txtFieldValue but starts hidden, and Detail_Format keeps it
        ''' hidden on every row.
        ''' </summary>
        Private WithEvents rtfFieldValue As RichTextBox
        Private txtFieldValue As TextBox = Nothing
        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInvoiceCF))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtFieldValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
            Me.rtfFieldValue = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox
            CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.txtFieldValue, Me.rtfFieldValue})
            Me.Detail.Height = 0.1645832!
            Me.Detail.Name = "Detail"
            '
            'Field1
            '
            Me.Field1.DataField = "Caption"
            Me.Field1.Height = 0.15625!
            Me.Field1.Left = 0!
            Me.Field1.Name = "Field1"
            Me.Field1.Text = Nothing
            Me.Field1.Top = 0!
            Me.Field1.Width = 1.5!
            '
            'txtFieldValue
            '
            Me.txtFieldValue.DataField = "FieldValue"
            Me.txtFieldValue.Height = 0.15625!
            Me.txtFieldValue.Left = 1.531!
            Me.txtFieldValue.Name = "txtFieldValue"
            Me.txtFieldValue.Text = Nothing
            Me.txtFieldValue.Top = 0!
            Me.txtFieldValue.Width = 5.8125!
            '
            'PageHeader
            '
            Me.PageHeader.Height = 0!
            Me.PageHeader.Name = "PageHeader"
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0!
            Me.PageFooter.Name = "PageFooter"
            '
            'rtfFieldValue
            '
            Me.rtfFieldValue.AutoReplaceFields = True
            Me.rtfFieldValue.DataField = "FieldValue"
            Me.rtfFieldValue.Font = New System.Drawing.Font("Arial", 10.0!)
            Me.rtfFieldValue.Height = 0.156!
            Me.rtfFieldValue.Left = 1.531!
            Me.rtfFieldValue.Name = "rtfFieldValue"
            Me.rtfFieldValue.RTF = resources.GetString("rtfFieldValue.RTF")
            Me.rtfFieldValue.Top = 0!
            Me.rtfFieldValue.Visible = False
            Me.rtfFieldValue.Width = 5.812!
            '
            'rptInvoiceCF
            '
            Me.MasterReport = False
            OleDBDataSource1.ConnectionString = ""
            OleDBDataSource1.SQL = ""
            Me.DataSource = OleDBDataSource1
            Me.PageSettings.Margins.Bottom = 0!
            Me.PageSettings.Margins.Left = 0!
            Me.PageSettings.Margins.Right = 0!
            Me.PageSettings.Margins.Top = 0!
            Me.PageSettings.PaperHeight = 11!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.385417!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold", "Label", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
            CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtFieldValue, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

		''' <summary>
		''' Both styles are synced from the parent before either is assigned, so the chosen class
		''' picks up the host report's fonts.
		''' </summary>
		Private Sub rptInvoiceCF_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
			SetStyle("DetailDesc")
            SetStyle("Header")
            If miLevel = 1 Then
                Field1.ClassName = "DetailDesc"
                txtFieldValue.ClassName = "DetailDesc"
            Else
                Field1.ClassName = "Header"
                txtFieldValue.ClassName = "Header"
            End If
        End Sub

        Private Sub SetStyle(ByVal StyleName As String)
			Dim oThisStyle As GrapeCity.ActiveReports.SectionReportModel.Style
			Dim oParentStyle As GrapeCity.ActiveReports.SectionReportModel.Style
			Dim sTemp As String

			oThisStyle = StyleSheet.Item(StyleName)
			' ParentReport must be set and must define a style with the same name, otherwise this
			' lookup or the copies below fail.
			oParentStyle = ParentReport.StyleSheet.Item(StyleName)

			sTemp = oThisStyle.FontName
			sTemp = oParentStyle.FontName

			oThisStyle.FontName = oParentStyle.FontName
			oThisStyle.FontSize = oParentStyle.FontSize
			oThisStyle.FontBold = oParentStyle.FontBold
			oThisStyle.FontItalic = oParentStyle.FontItalic


		End Sub

        Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format

            ' Visibility, width and colour are reset on every row because the controls are reused
            ' from one row to the next.
            Me.rtfFieldValue.Visible = False
            Me.txtFieldValue.Visible = True

            ' DisplayType 8 prints as a grey band whose caption spans 7 inches with no value.
            If Me.Fields("DisplayType").Value = 8 Then
                Me.Detail.BackColor = System.Drawing.Color.LightGray
                Me.Field1.Width = 7.0
                Me.txtFieldValue.Visible = False
            Else
                Me.Detail.BackColor = System.Drawing.Color.White
                ' The width is restored to 1.5 so a preceding DisplayType 8 row does not leave the
                ' caption overlapping the value.
                Me.Field1.Width = 1.5

                ' An empty or null value prints blank instead of being passed to formatCF.
                If u.OverrideNull(Me.Fields("FieldValue").Value).Length > 0 Then
                    Me.txtFieldValue.Text = arb.formatCF(Me.Fields("DisplayType").Value, Me.Fields("FieldValue").Value, Me.Fields("DecimalPlaces").Value)
                Else
                    Me.txtFieldValue.Text = ""
                End If
            End If

        End Sub
    End Class
End Namespace
