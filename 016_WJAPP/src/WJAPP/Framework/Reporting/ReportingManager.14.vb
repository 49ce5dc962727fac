' Builds an ActiveReports layout at runtime from the field definitions in rptFields: caption
' textboxes in the page header, data-bound textboxes in the detail band, and grand-total cells in
' the report footer. Each section walks rptFields("children") in the same order and skips fields
' whose display flag is not 1. Each section also places controls left to right by adding up
' printWidth, so header, detail and footer columns line up. rptDef supplies orientation and
' titles, and exportType 4 turns off word wrap and swaps some formats. getColumnAlignment gives
' every section the same alignment for a given data type.
Imports System.Drawing
Imports GALTEVIO.Framework

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
    Inherits RemoteObjectHandler

#Region " Private Declarations "

    ' Next four were changed from literals to runtime variables.

#End Region

    ''' <summary>
    ''' Sets the page orientation and a base PrintWidth, sets the titles, and then adds one caption
    ''' textbox for each displayed field. PrintWidth can grow at the end if the columns need more
    ''' room.
    ''' </summary>
    Private Sub setupRptPageHeader()
        Dim tx As DataDynamics.ActiveReports.TextBox
        Dim col As com.TheSilentGroup.Fluorine.ASObject
        Dim leftPosn As Decimal = 0
        Dim topPosn As Decimal = 0
        ' Decide the Landscape setting based on the rptDef object.
        If Not rptDef Is Nothing Then
            ' If this is portrait, set the Orientation accordingly
            If OverrideNull(rptDef("Orientation"), 0) = 0 Then
                ' Portrait gets a base print width of 7.5 and landscape gets 10. An Orientation
                ' value that is null counts as 0, which means portrait.
                rpt.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait
                rpt.PrintWidth = 7.5
            Else
                ' Otherwise use landscape
                rpt.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Landscape
                rpt.PrintWidth = 10
            End If
        Else
            ' For the preview. Since there is no rptDef object after the change to default to framework setting
            ' Force landscape to be generic
            rpt.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Landscape
            rpt.PrintWidth = 10
        End If

        ' Create title from rptDef
        If Not rptDef Is Nothing Then
            ' A positive reportKey uses the configured headings and alignments. Otherwise the
            ' single title comes from DisplayName, left aligned, and title2 is not touched.
            If (Me.reportKey > 0) Then
                rpt.title = OverrideNull(rptDef("ReportHeading1"))
                rpt.titleAlignment = OverrideNull(rptDef("ReportHeading1Align"), 0)
                rpt.title2 = OverrideNull(rptDef("ReportHeading2"))
                rpt.titleAlignment2 = OverrideNull(rptDef("ReportHeading2Align"), 0)
            Else
                rpt.title = rptDef("DisplayName")
                rpt.titleAlignment = DataDynamics.ActiveReports.TextAlignment.Left
            End If
        Else
            rpt.title = ""
            rpt.titleAlignment = DataDynamics.ActiveReports.TextAlignment.Left
            rpt.title2 = ""
            rpt.titleAlignment2 = DataDynamics.ActiveReports.TextAlignment.Left
        End If

        ' Setup the width of each column
        Dim leftVar As Short
        ' leftVar counts only displayed fields and is added to the control name, so repeated
        ' headings still get distinct names. For example, heading "Qty" in the third displayed
        ' column becomes "lblQty3".
        For Each col In rptFields("children")
            If col("display") = 1 Then
                leftVar += 1
                tx = New DataDynamics.ActiveReports.TextBox
                tx.Name = "lbl" + col("displayHeading") + leftVar.ToString()
                tx.Top = topPosn
                tx.Left = leftPosn
                ' The width is printWidth less 0.01, and leftPosn then moves by width plus 0.01,
                ' so each column uses exactly its printWidth. For example, printWidths 1.5 and 2
                ' give a second column at left 1.5 with width 1.99.
                tx.Width = (Convert.ToDecimal(col("printWidth"))) - 0.01
                ' Override the display heading in case of client name
                If exportType = 4 And col("displayHeading") = "*[client] Name" Then
                    tx.Text = "Client Name"
                Else
                    tx.Text = col("displayHeading")
                End If
                tx.Height = 0.15
                tx.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Middle
                tx.Alignment = getColumnAlignment(col("dataType"))
                leftPosn += tx.Width + 0.01
                tx.Tag = "heading"

                ' No word wrap for this export type
                If (exportType = 4) Then
                    tx.WordWrap = False
                End If

                rpt.PageHeader1.Controls.Add(tx)
            End If
        Next

        ' PrintWidth widens to fit the columns when they exceed the orientation default. For
        ' example, landscape 10 with columns totalling 11.25 becomes 11.25.
        If leftPosn > rpt.PrintWidth Then
            rpt.PrintWidth = leftPosn
        End If

    End Sub

    ''' <summary>
    ''' Adds one bound textbox per displayed field to the detail band, using the same column
    ''' positions as the header. It returns the total width used, which is the sum of the displayed
    ''' printWidths.
    ''' </summary>
    Protected Overridable Function setupRptDetailSection() As Decimal
        Dim tx As DataDynamics.ActiveReports.TextBox
        Dim fieldName As String
        Dim reportViewsFieldName As String
        Dim leftPosn As Decimal = 0
        Dim reportField As com.TheSilentGroup.Fluorine.ASObject
        Dim decimalPlaces As Integer ' Decimal places for rate fields in rate reports.

        ' This count of displayed fields becomes the numeric suffix of each detail control name.
        Dim displayFieldsCount As Integer = 0

        ' Rates: a specific formatting must be used. This is designated within formatString.
        ' Decimal places must also be addressed.
        Dim formatString As String
        For Each field As Object In rptFields("children")
            If field("display") = 1 Then
                displayFieldsCount = displayFieldsCount + 1
                Dim c As Object = rpt.Detail1.Controls
                fieldName = field("name")

                ' In the dynamic branch decimalPlaces is not assigned. It keeps the value left by
                ' an earlier field, or 0 at first.
                If (isDynamicReport) Then          ' if using tableDefinitions we store the datacolumn name in the formatString 
                    formatString = field("formatString")
                Else
                    ' Hyphens, spaces and parentheses become underscores so the name matches a
                    ' node in rptView. For example, "Net Amt (USD)" becomes "Net_Amt__USD_".
                    reportViewsFieldName = fieldName.Replace("-"c, "_"c).Replace(" "c, "_"c).Replace("("c, "_"c).Replace(")"c, "_"c)
                    reportField = findNode(rptView("children"), reportViewsFieldName)
                    ' fieldName gets the same replacements, so DataField uses the sanitized column
                    ' name.
                    fieldName = fieldName.Replace("-"c, "_"c).Replace(" "c, "_"c).Replace("("c, "_"c).Replace(")"c, "_"c)
                    If Not IsNothing(reportField) Then
                        formatString = reportField.Item("formatString") ' Differentiate field formats.
                        ' A blank decimalPlaces becomes 0, and the rate formats below treat 0 the
                        ' same as 3.
                        decimalPlaces = OverrideBlank(reportField.Item("decimalPlaces"), 0, "") ' Decimal places: 3 or 4.
                    Else
                        formatString = ""
                        decimalPlaces = 0
                    End If
                End If

                tx = New DataDynamics.ActiveReports.TextBox
                tx.Top = 0
                tx.Left = leftPosn
                tx.Width = (Convert.ToDecimal(field("printWidth"))) - 0.01
                tx.Tag = "detail"

                ' Only the numeric and date types get an OutputFormat here. Strings and any other
                ' type keep the textbox default.
                Select Case field("dataType")
                    Case "integer", "numeric", "money", "number"

                        ' Formats for raw/rate fields to be shown appropriately.
                        ' Add decimal places.

                        Select Case exportType
                            ' For exportType 4, rates with 4 decimal places get NUMERIC_RATE_4 and
                            ' every other rate gets NUMERIC_RATE_3. Numbers that are neither
                            ' integer nor rate get NUMERIC_RATE_2.
                            Case 4 ' SB-1623
                                Select Case (formatString)
                                    Case "integer"
                                        tx.OutputFormat = NUMERIC_INTEGER
                                    Case "rate"
                                        Select Case (decimalPlaces)
                                            Case 0
                                                tx.OutputFormat = NUMERIC_RATE_3
                                            Case 3
                                                tx.OutputFormat = NUMERIC_RATE_3
                                            Case 4
                                                tx.OutputFormat = NUMERIC_RATE_4
                                            Case Else
                                                tx.OutputFormat = NUMERIC_RATE_3
                                        End Select
                                    Case Else
                                        tx.OutputFormat = NUMERIC_RATE_2
                                End Select

                            ' For exportType 2 the standard .NET numeric patterns are used: n4 for
                            ' 4-place rates, n3 for all other rates, and plain n otherwise.
                            Case 2
                                Select Case (formatString)
                                    Case "integer"
                                        tx.OutputFormat = NUMERIC_INTEGER
                                    Case "rate"
                                        Select Case (decimalPlaces)
                                            Case 0
                                                tx.OutputFormat = "n3"
                                            Case 3
                                                tx.OutputFormat = "n3"
                                            Case 4
                                                tx.OutputFormat = "n4"
                                            Case Else
                                                tx.OutputFormat = "n3"
                                        End Select
                                    Case Else
                                        tx.OutputFormat = "n"
                                End Select

                            ' Other export types ignore the rate distinction, so a rate is
                            ' formatted with plain n.
                            Case Else
                                Select Case (formatString)
                                    Case "integer"
                                        tx.OutputFormat = NUMERIC_INTEGER
                                    Case Else
                                        tx.OutputFormat = "n"
                                End Select
                        End Select

                    Case "date" ' Use date format so time doesn't show
                        ' ShortTime, LocalTime formats for Cycle Times
                        ' Datetime format.
                        Select Case (formatString)
                            Case "ShortTime"
                                tx.OutputFormat = TIME_OUTPUT_FORMAT

                            Case "LocalTime"
                                tx.OutputFormat = TIME_OUTPUT_FORMAT

                            Case "ShortDateTime"
                                tx.OutputFormat = DATETIME_OUTPUT_FORMAT

                            Case "LocalDateTime"
                                tx.OutputFormat = DATETIME_OUTPUT_FORMAT
                            Case Else
                                ' exportType 4 uses the fixed pattern M/d/yyyy instead of
                                ' DATE_OUTPUT_FORMAT.
                                If exportType = 4 Then
                                    tx.OutputFormat = "M/d/yyyy"
                                Else
                                    tx.OutputFormat = DATE_OUTPUT_FORMAT
                                End If
                        End Select
                End Select
                tx.Alignment = getColumnAlignment(field("dataType"))
                ' Any remaining hyphens are stripped before the suffix is added, because only the
                ' dynamic branch can still have them. For example, "Net_Amt__USD_" as the second
                ' displayed field becomes "Net_Amt__USD_-Detail2".
                tx.Name = fieldName.Replace("-", "") & "-" & "Detail" & displayFieldsCount.ToString
                tx.DataField = fieldName
                ' CanGrow together with MultiLine lets a row grow taller for long values instead
                ' of cutting them off. CanShrink is off, so the row never gets shorter than the
                ' control.
                tx.CanGrow = True
                tx.CanShrink = False

                If exportType = 4 Then
                    tx.WordWrap = False

                End If

                tx.MultiLine = True

                tx.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom

                rpt.Detail1.Controls.Add(tx)
                ' The column advance matches the header step, so detail cells sit directly under
                ' their captions.
                leftPosn += tx.Width + 0.01
                c = Nothing
            End If
        Next

        ' The returned value equals the header's leftPosn for the same fields, before any
        ' PrintWidth adjustment.
        Return leftPosn

    End Function

    ''' <summary>
    ''' Fills the existing ReportFooter1 with a totals row at top 0.21, one cell per displayed
    ''' column. A "Grand Total " caption is added above the row only if at least one column is
    ''' summed.
    ''' </summary>
    Private Sub setupRptFooter()
        Dim rf As New DataDynamics.ActiveReports.ReportFooter
        Dim label As DataDynamics.ActiveReports.Label
        Dim tx As DataDynamics.ActiveReports.TextBox
        Dim slno As Integer = 0 'to track the same names group - only way to pass a hidden identifier
        Dim fieldName As String
        Dim leftPosn As Decimal
        Dim topPosn As Double = 0.5
        Dim subTotalsRequired As Boolean = False 'Set True if subtotal lines are added.
        rf = rpt.ReportFooter1
        rf.Height = 0.5

        leftPosn = 0

        Dim col As com.TheSilentGroup.Fluorine.ASObject
        For Each col In rptFields("children")
            If col("display") = 1 Then
                ' Columns with subTotal "1" get a summing textbox. All other displayed columns get
                ' an empty label with the same borders, so the single-over-double rule runs
                ' unbroken across the row.
                If col("subTotal") = "1" Then ' Add Second Controls; otherwise subTotal="2" - do not add to subTotal row
                    tx = New DataDynamics.ActiveReports.TextBox
                    ' slno counts only the summed columns, so names come out as
                    ' "ReportFooter1Amount", "ReportFooter2Cost", and so on.
                    slno += 1
                    subTotalsRequired = True
                    ' The same underscore replacements as the detail section are applied, so the
                    ' total binds to the same column as the detail textbox.
                    fieldName = col("name").Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_")
                    tx = New DataDynamics.ActiveReports.TextBox
                    tx.Name = "ReportFooter" & slno & fieldName
                    tx.Top = 0.21
                    tx.Left = leftPosn
                    tx.Width = (Convert.ToDecimal(col("printWidth"))) - 0.01
                    tx.Height = 0.2
                    tx.CanGrow = True
                    tx.CanShrink = False

                    If (exportType = 4) Then
                        tx.WordWrap = False
                    End If

                    tx.MultiLine = True

                    tx.Border.TopColor = Color.Black
                    tx.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
                    tx.Border.BottomColor = Color.Black
                    tx.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.Double
                    tx.DataField = fieldName
                    ' Sum with GrandTotal and no running total gives one total over every detail
                    ' row for this DataField.
                    tx.SummaryFunc = DataDynamics.ActiveReports.SummaryFunc.Sum
                    tx.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.None
                    tx.SummaryType = DataDynamics.ActiveReports.SummaryType.GrandTotal
                    tx.Alignment = getColumnAlignment(col("dataType"))
                    tx.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Middle ' 4387
                    ' The "integer" type is not listed here, so integer totals keep the default
                    ' format. Other numeric types are shown with NUMERIC_RATE_2.
                    Select Case col("dataType")
                        Case "numeric", "money", "number" ' Round all numbers to 2 decimal places.
                            tx.OutputFormat = NUMERIC_RATE_2
                        Case "date" ' Use date format so time doesn't show
                            If exportType = 4 Then
                                tx.OutputFormat = "M/d/yyyy"
                            Else
                                tx.OutputFormat = DATE_OUTPUT_FORMAT
                            End If
                    End Select
                    tx.Text = fieldName
                    rf.Controls.Add(tx)
                Else
                    label = New DataDynamics.ActiveReports.Label
                    label.Top = 0.21
                    label.Left = leftPosn
                    label.Width = (Convert.ToDecimal(col("printWidth"))) - 0.01
                    label.Height = 0.2
                    label.Text = ""

                    If (exportType = 4) Then
                        label.WordWrap = False
                    End If

                    label.Border.TopColor = Color.Black
                    label.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
                    label.Border.BottomColor = Color.Black
                    label.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.Double
                    label.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Middle ' 4387
                    rf.Controls.Add(label)
                End If

                ' The footer advances by the full printWidth, which is the same step as the header
                ' and detail, so totals stay aligned under their columns.
                leftPosn += Convert.ToDecimal(col("printWidth"))
            End If

        Next

        ' The caption sits at top 0 with height 0.2, just above the totals row at 0.21, so the two
        ' do not overlap vertically.
        If subTotalsRequired Then
            label = New DataDynamics.ActiveReports.Label
            label.Text = "Grand Total "
            label.Top = 0
            label.Left = 0
            label.Width = 2
            label.Height = 0.2
            rf.Controls.Add(label)
        End If

    End Sub

    ''' <summary>
    ''' String and unknown types, including "integer", are left aligned. Dates are centred, and
    ''' numeric, money and number are right aligned.
    ''' </summary>
    Private Function getColumnAlignment(ByVal DataType As String) As DataDynamics.ActiveReports.TextAlignment
        Select Case DataType
            Case "string"
                Return DataDynamics.ActiveReports.TextAlignment.Left
            Case "date"
                Return DataDynamics.ActiveReports.TextAlignment.Center
            Case "numeric", "money", "number"
                Return DataDynamics.ActiveReports.TextAlignment.Right
            Case Else
                Return DataDynamics.ActiveReports.TextAlignment.Left
        End Select
    End Function

End Class
End Namespace
