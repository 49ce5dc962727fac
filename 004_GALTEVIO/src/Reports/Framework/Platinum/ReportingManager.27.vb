' Builds the page header and detail section of a section report at run time from a report
' definition and its list of fields. Both methods walk the same field list, skip fields whose
' display flag is not 1, and place one control per shown column left to right, so heading lblN
' sits above detail control DetailCtlN. The header method also picks the page orientation, print
' width and titles from the definition. The detail method binds each control to a data field,
' chooses an output format from the data type, format string and export type, and returns the
' total width used.
#Region "Imports statements"

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Attributes
Imports System.Web
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace Reports.Framework.Platinum


    Partial Public Class ReportingManager
        Inherits RemoteObjectHandler


#Region "Class level variables declaration"

#End Region


        ''' <summary>
        ''' Method for adding new section for page header and assigning report title
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub setupRptPageHeader()
            Dim lbl As GrapeCity.ActiveReports.SectionReportModel.TextBox
            Dim rptField As ASObject
            Dim currentLeft As Decimal = 0
            Dim currentTop As Decimal = 0
            Dim colCount As Int16 = 0

            ' With no definition, the report falls back to landscape at MAX_CF width. A definition
            ' with Orientation null or 0 gives portrait at 7.5 inches.
            If rptDef IsNot Nothing Then
                If OverrideNull(rptDef("Orientation"), 0) = 0 Then
                    rpt.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
                    rpt.PrintWidth = 7.5
                Else
                    rpt.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                    rpt.PrintWidth = MAX_CF
                End If
            Else
                rpt.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                rpt.PrintWidth = MAX_CF
            End If

            If rptDef IsNot Nothing Then
                ' A positive reportKey takes both headings and their alignments from the
                ' definition. Otherwise only the first title is set, from DisplayName, and title2
                ' keeps whatever value it already had.
                If reportKey > 0 Then
                    rpt.title = OverrideNull(rptDef("ReportHeading1"))
                    rpt.titleAlignment = OverrideNull(rptDef("ReportHeading1Align"), 0)
                    rpt.title2 = OverrideNull(rptDef("ReportHeading2"))
                    rpt.titleAlignment2 = OverrideNull(rptDef("ReportHeading2Align"), 0)
                Else
                    rpt.title = rptDef("DisplayName")
                    rpt.titleAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                End If
            Else
                rpt.title = ""
                rpt.titleAlignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                rpt.title2 = ""
                rpt.titleAlignment2 = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
            End If

            'adding labels headings in page header
            currentLeft = 0
            ' Each shown field advances currentLeft by exactly its printWidth, because the label
            ' is drawn 0.01 narrower and the gap is added back. For example, widths 1.5 and 2 put
            ' the labels at 0 and 1.5 with widths 1.49 and 1.99, and currentLeft ends at 3.5.
            For Each rptField In rptFields("children")
                If rptField("display") = 1 Then
                    colCount += 1
                    lbl = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                    ' colCount counts only shown fields, so label names run lbl1, lbl2 and so on
                    ' with no gaps, even when hidden fields lie between them.
                    lbl.Name = "lbl" & colCount.ToString
                    lbl.Top = currentTop
                    lbl.Left = currentLeft
                    lbl.Width = CDec(OverrideBlank(rptField("printWidth"), 1.0, "", 2)) - 0.01
                    'code added to avoid conflict between different accounts
                    If exportType = ReportRunManager.exportType.EXCEL And rptField("displayHeading") = "*[client] Name" Then
                        lbl.Text = "Client Name"
                    Else
                        lbl.Text = rptField("displayHeading")
                    End If
                    lbl.Height = 0.15
                    lbl.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
                    lbl.Alignment = getColumnAlignment(rptField("dataType"))
                    currentLeft = currentLeft + lbl.Width + 0.01
                    lbl.Tag = "heading"
                    'allowing CLaim/Order No. to shrink on CSV export
                    If exportType = ReportRunManager.exportType.EXCEL Then
                        lbl.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                    End If
                    rpt.PageHeader1.Controls.Add(lbl)
                End If
            Next

            ' The print width can only grow here, to fit all columns including the final 0.01 gap.
            ' A definition's width is never reduced.
            If currentLeft > rpt.PrintWidth Then
                rpt.PrintWidth = currentLeft
            End If
            'setting landscape orientation if page width is greater than 8 inches
            If currentLeft > 8 Then
                rpt.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            End If
        End Sub

        ''' <summary>
        ''' Method to setup the details section for listing text boxes in details
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Function setupRptDetailSection() As Decimal
            Dim txt As GrapeCity.ActiveReports.SectionReportModel.TextBox
            Dim rch As GrapeCity.ActiveReports.SectionReportModel.RichTextBox
            Dim rptField As Object
            Dim fieldName, varName As String
            Dim colInfo As ASObject
            Dim currentLeft As Decimal = 0
            Dim colNumber As Integer = 0
            Dim decimalPlaces As Integer
            Dim formatString As String

            'checking detail section setting to keep printing on same page
            rpt.Detail1.KeepTogether = True

            ' The fields are visited in the same order and with the same display filter as the
            ' header, so each detail control lines up under its heading.
            For Each rptField In rptFields("children")
                If rptField("display") = 1 Then
                    colNumber += 1
                    With rpt.Detail1.Controls
                        fieldName = rptField("name")
                        'collecting decimal place value
                        If isDynamicReport Then
                            formatString = rptField("formatString")
                        Else
                            ' Hyphens, spaces, parentheses, ampersands and dots become
                            ' underscores, so "Due Date (UTC)" becomes "Due_Date__UTC_". That
                            ' sanitised name is both the columnInfo lookup key and the bound data
                            ' field.
                            varName = fieldName.Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_").Replace("&", "_").Replace(".", "_")
                            colInfo = CType(columnInfo(varName), ASObject)
                            fieldName = fieldName.Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_").Replace("&", "_").Replace(".", "_")
                            ' If the field has no column info entry, it gets an empty format
                            ' string and 0 decimal places. It then falls through to the default
                            ' branches of the format choices below.
                            If Not IsNothing(colInfo) Then
                                formatString = OverrideBlank(colInfo("formatString"))
                                decimalPlaces = OverrideBlank(colInfo("decimalPlaces"), 0, "")
                            Else
                                formatString = ""
                                decimalPlaces = 0
                            End If
                        End If

                        'Adding non-text field elements in the details section
                        txt = New GrapeCity.ActiveReports.SectionReportModel.TextBox
                        txt.Top = 0
                        txt.Left = currentLeft
                        txt.Width = CDec(OverrideBlank(rptField("printWidth"), 1.0, "", 2)) - 0.01
                        txt.Tag = "detail"

                        'setting format string
                        Dim applyAsTextBox As Boolean = False
                        Select Case rptField("dataType")
                            Case "html"
                                applyAsTextBox = True
                            Case "integer", "numeric", "money", "number"

                                'setting up text string
                                Select Case exportType
                                    ' For export type 4, rate and cfnumeric use "n3" when
                                    ' decimalPlaces is 0, and "n" plus the count otherwise, so 4
                                    ' places gives "n4". Other format strings get NUMERIC_RATE_2.
                                    Case 4 'CSV
                                        Select Case formatString
                                            Case "integer"
                                                txt.OutputFormat = NUMERIC_INTEGER
                                            Case "rate", "cfnumeric"
                                                If decimalPlaces = 0 Then
                                                    txt.OutputFormat = "n3"
                                                Else
                                                    txt.OutputFormat = "n" & decimalPlaces
                                                End If
                                            Case Else
                                                txt.OutputFormat = NUMERIC_RATE_2
                                        End Select
                                    ' For export type 2, cfnumeric always uses the stored count,
                                    ' so 0 gives "n0", while rate still falls back to "n3" at 0.
                                    ' Other format strings get plain "n".
                                    Case 2 'XLS
                                        Select Case formatString
                                            Case "integer"
                                                txt.OutputFormat = NUMERIC_INTEGER
                                            Case "rate"
                                                If decimalPlaces = 0 Then
                                                    txt.OutputFormat = "n3"
                                                Else
                                                    txt.OutputFormat = "n" & decimalPlaces.ToString()
                                                End If
                                                'setting the cfnumeric property to have number of decimal places
                                            Case "cfnumeric"
                                                txt.OutputFormat = "n" & decimalPlaces
                                            Case Else
                                                txt.OutputFormat = "n"
                                        End Select
                                    ' All other export types separate only integer from everything
                                    ' else, so rate and cfnumeric settings have no effect there.
                                    Case Else
                                        Select Case formatString
                                            Case "integer"
                                                txt.OutputFormat = NUMERIC_INTEGER
                                            Case Else
                                                txt.OutputFormat = "n"
                                        End Select
                                End Select
                            Case "date"
                                ' Both time variants share one format, and both date-time variants
                                ' share another. Any other or empty format string falls back to
                                ' the date-only format.
                                Select Case formatString
                                    Case "ShortTime"
                                        txt.OutputFormat = TIME_OUTPUT_FORMAT
                                    Case "LocalTime"
                                        txt.OutputFormat = TIME_OUTPUT_FORMAT
                                    Case "ShortDateTime"
                                        txt.OutputFormat = DATETIME_OUTPUT_FORMAT
                                    Case "LocalDateTime"
                                        txt.OutputFormat = DATETIME_OUTPUT_FORMAT
                                    Case Else
                                        txt.OutputFormat = DATE_OUTPUT_FORMAT
                                End Select
                        End Select
                        txt.Alignment = getColumnAlignment(rptField("dataType"))

                        txt.Name = "DetailCtl" & colNumber.ToString
                        txt.DataField = fieldName

                        ' CanGrow lets a row get taller for long values, and MultiLine allows line
                        ' breaks within them. Together they keep wrapped text from being clipped.
                        txt.CanGrow = True
                        txt.CanShrink = False
                        'allowing Claim/Order No. to shrink on CSV export
                        If exportType = ReportRunManager.exportType.EXCEL Then
                            txt.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                        End If
                        txt.MultiLine = True
                        txt.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom
                        ' Only one control is added per column: either the TextBox or the
                        ' RichTextBox. The TextBox is still created in the html case and used as
                        ' the source for the rich box's position, width, tag and name.
                        If Not applyAsTextBox Then
                            rpt.Detail1.Controls.Add(txt)
                        Else 'setting html field as richtext box
                            rch = New GrapeCity.ActiveReports.SectionReportModel.RichTextBox
                            rch.Top = txt.Top
                            rch.Left = txt.Left
                            rch.Width = txt.Width
                            rch.Tag = txt.Tag
                            ' The rich box starts at height 0 and relies on CanGrow to take the
                            ' height of its content.
                            rch.Height = 0
                            rch.Name = "DetailCtl" & colNumber.ToString
                            rch.DataField = fieldName
                            rch.CanGrow = True
                            rch.CanShrink = False
                            rch.Multiline = True
                            rpt.Detail1.Controls.Add(rch)
                        End If


                        ' The spacing rule matches the header, where the control is 0.01 narrower
                        ' and the gap is added back, so both sections advance by the same total
                        ' width.
                        currentLeft = currentLeft + txt.Width + 0.01
                    End With
                End If

            Next

            ' The result is the sum of the printWidth values of all shown fields, including the
            ' final gap. For example, widths 1.5 and 2 return 3.5.
            setupRptDetailSection = currentLeft
        End Function


    End Class

End Namespace
