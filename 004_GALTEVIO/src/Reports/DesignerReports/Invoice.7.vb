' Builds the data behind the time, other-tax and all-tax subreports for an invoice, and indents
' and bolds service item lines as their detail section formats. Each breakout routine acts only
' when its subreport control exists: it fills the subreport only when the control sits in a Detail
' section, and otherwise hides it. Time rows come from a stored procedure run once per invoice
' line key gathered from the rows of dt, through the shared d object. The tax routines rework the
' dvOtherTaxes and dvAllTaxes views in place, turning them into one total row per tax name and
' rate.
Imports System.Data.SqlClient
Imports GALTEVIO.Common
Imports GALTEVIO.Common.NumberToText
Imports GALTEVIO.Security
Imports GrapeCity
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports GALTEVIO.Reports.Framework.ReportDesigner
Imports System.Data
Imports GALTEVIO.FrameworkServices

Namespace Reports.DesignerReports
    Partial Public Class Invoice
        Inherits DesignerReportBase

        'Add Detail for Other Taxes

        Private Sub timeBreakout_Footer()
            If Not Me.time Is Nothing Then
                If Me.time.Parent.Type = ActiveReports.Document.Section.SectionType.Detail Then
                    Dim invoiceLineKeys As String = "", layout As LayoutItem = getControlLayoutProperties(Me.time.Name), tvInvoiceLineTime As DataTable = Nothing, timeSummaryType As Integer = 0, groupTasks As Boolean = False
                    ' The GroupTasks setting is read from the time control's layout configuration
                    ' and converted implicitly to Boolean.
                    groupTasks = layout.configData("GroupTasks")

                    ' Joins every non-empty InvoiceLineKeyArray value from dt into one
                    ' comma-separated list; if none is found the list stays empty, and Split below
                    ' still yields one empty element, so one query runs with an empty key.
                    For i As Integer = 0 To Me.dt.Rows.Count - 1
                        If Me.dt.Rows(i)("InvoiceLineKeyArray").ToString.Length > 0 Then
                            If invoiceLineKeys.Length > 0 Then invoiceLineKeys += ","
                            invoiceLineKeys &= Me.dt.Rows(i)("InvoiceLineKeyArray")
                        End If
                    Next

                    'get time summary type
                    Select Case layout.configData("OneRowPer")
                        ' OneRowPer picks the rollup grouping: Person gives 4, Service gives 3,
                        ' and any other value gives 1.
                        Case "Person"
                            timeSummaryType = 4
                        Case "Service"
                            timeSummaryType = 3
                        Case Else
                            timeSummaryType = 1
                    End Select

                    'If group tasks is checked, override time summary type to 1 so that we only get one line in the database per selected invoice line
                    If groupTasks Then timeSummaryType = 1

                    ' Runs sptInvoiceLineTimeGet once for each key and merges the results into one
                    ' table.
                    For Each k As String In invoiceLineKeys.Split(",")
                        Me.perfLog("Invoice GET TIME START", Me.invoiceKey, "reportFooterSection_Format", 3, 3, k)
                        ' Clears the previous iteration's parameters, so each call carries only
                        ' the four below.
                        Me.d.RemoveParameters()
                        Me.d.AddParameter("@InvoiceLineKey", k)
                        ' The procedure always receives 1 here; the timeSummaryType worked out
                        ' above is passed only to timeRollup.
                        Me.d.AddParameter("@TimeSummaryType", 1)
                        Me.d.AddParameter("@GroupLaborDetailBy", 0) ' 0=Do Not Group, 1=Grop by Person, 2=Group by Service, 3 = Group by Service and Person
                        Me.d.AddParameter("@Percentage", Me.percentageSplit)
                        ' The first result table becomes the accumulator, and later results are
                        ' copied into it row by row through ItemArray, which relies on every call
                        ' returning the same column layout.
                        If tvInvoiceLineTime Is Nothing Then
                            tvInvoiceLineTime = Me.d.ExecuteDataTable("sptInvoiceLineTimeGet")
                        Else
                            Dim sourceTable As DataTable = Me.d.ExecuteDataTable("sptInvoiceLineTimeGet")
                            For Each row As DataRow In sourceTable.Rows
                                tvInvoiceLineTime.Rows.Add(row.ItemArray)
                            Next
                        End If

                        Me.perfLog("Invoice GET TIME COMPLETE", Me.invoiceKey, "reportFooterSection_Format", 3, 4, k)
                    Next

                    ' The subreport is shown only when at least one time row came back; an empty
                    ' or missing table hides the control.
                    If tvInvoiceLineTime IsNot Nothing Then
                        If tvInvoiceLineTime.Rows.Count > 0 Then
                            Me.timeRollup(tvInvoiceLineTime, timeSummaryType, groupTasks)
                            Me.time.Visible = True

                            Dim detailSection As ActiveReports.SectionReportModel.Section = Me.getSection("TimeSubDetail"), headerSection As ActiveReports.SectionReportModel.Section = Me.getSection("TimeSubHeader")
                            ' The subreport binds to the merged table's DefaultView after
                            ' timeRollup has processed it.
                            Me.time.Report.DataSource = tvInvoiceLineTime.DefaultView
                        Else : Me.HideControl(Me.time)
                        End If
                    Else : Me.HideControl(Me.time)
                    End If
                Else : Me.HideControl(Me.time)
                End If
            End If
        End Sub

        Private Sub otherTaxesBreakout_Footer()
            If Not Me.otherTaxes Is Nothing Then
                If Me.otherTaxes.Parent.Type = ActiveReports.Document.Section.SectionType.Detail Then
                    Dim tFilter As String = "", lastName As String = "", lastRate As Single = 0, lastTaxable As Single = 0, currentTaxable As Single = 0, tSalesTaxKey As String = "", tInvoiceLineKey As String = ""

                    ' Clears the previous filter so every tax row takes part in the running totals
                    ' before the final filter is applied.
                    dvOtherTaxes.RowFilter = ""
                    ' Sorting by name and then rate puts each name/rate group in consecutive rows,
                    ' which the break test below depends on.
                    dvOtherTaxes.Sort = "OtherSalesTaxName, OtherTaxRate"

                    For Each tRowView As DataRowView In dvOtherTaxes
                        ' A change of name, or the same name with a different rate, starts a new
                        ' group; the finished group's clause is then built from the keys of its
                        ' last row, and the running totals restart at zero.
                        If tRowView("OtherSalesTaxName") <> lastName Or (tRowView("OtherSalesTaxName") = lastName And tRowView("OtherTaxRate") <> lastRate) Then
                            If tFilter.Length > 0 Then tFilter += " Or "
                            ' On the first row lastName is still empty, so no clause is written
                            ' for a group that does not exist yet.
                            If lastName <> "" Then
                                ' Single quotes in the tax name are doubled to fit DataView filter
                                ' syntax, and Type > 2 limits the match to rows of those types.
                                tFilter += "(Type > 2 AND InvoiceLineKey=" & tInvoiceLineKey & " AND SalesTaxKey=" & tSalesTaxKey & " AND OtherTaxRate=" & lastRate & " AND OtherSalesTaxName='" & Replace(lastName, "'", "''") & "')"
                            End If

                            currentTaxable = 0
                            lastTaxable = 0
                        End If

                        lastName = tRowView("OtherSalesTaxName")
                        lastRate = tRowView("OtherTaxRate")
                        tSalesTaxKey = tRowView("SalesTaxKey")
                        tInvoiceLineKey = tRowView("InvoiceLineKey")
                        lastTaxable += tRowView("TaxRemaining")
                        currentTaxable += tRowView("OtherSalesTaxAmount")

                        ' Running totals are written back into each row, so the last row of a
                        ' group holds the group's sums; these columns are not sort keys, so the
                        ' writes leave the view's order unchanged. Example: rows for A 5% with
                        ' amounts 2 and 3, then B 7% with 4, become 2, 5 and 4; the filter keeps
                        ' the rows holding 5 and 4.
                        tRowView("TaxRemaining") = lastTaxable
                        tRowView("OtherSalesTaxAmount") = currentTaxable
                    Next

                    ' The loop only closes a group when the next one starts, so the last group's
                    ' clause is added here after the loop.
                    If tFilter.Length > 0 Then
                        tFilter += " OR "
                    End If
                    If lastName <> "" Then
                        tFilter += "(Type > 2 AND InvoiceLineKey=" & tInvoiceLineKey & " AND SalesTaxKey=" & tSalesTaxKey & " AND OtherTaxRate=" & lastRate & " AND OtherSalesTaxName='" & Replace(lastName, "'", "''") & "')"
                    End If

                    ' The final filter leaves exactly the last, totalled row of each name/rate
                    ' group, provided its keys, rate and type match.
                    dvOtherTaxes.RowFilter = tFilter

                    If dvOtherTaxes.Count > 0 Then
                        Me.otherTaxes.Visible = True
                        ' Binds the filtered view itself, so the subreport shows only the totalled
                        ' rows.
                        Me.otherTaxes.Report.DataSource = dvOtherTaxes
                    Else : Me.HideControl(Me.otherTaxes)
                    End If
                Else : Me.HideControl(Me.otherTaxes)
                End If
            End If
        End Sub

        Private Sub allTaxesBreakout_Footer()
            If Not Me.allTaxes Is Nothing Then
                If Me.allTaxes.Parent.Type = ActiveReports.Document.Section.SectionType.Detail Then
                    Dim tFilter As String = "", lastName As String = "", lastRate As Single = 0, lastTaxable As Single = 0, currentTaxable As Single = 0, tSalesTaxKey As String = "", tInvoiceLineKey As String = ""

                    dvAllTaxes.RowFilter = ""
                    ' Same grouping as the other-tax routine, except the sort starts with Type and
                    ' the filter below has no Type condition, so rows of every type are included.
                    dvAllTaxes.Sort = "Type, OtherSalesTaxName, OtherTaxRate"

                    For Each tRowView As DataRowView In dvAllTaxes
                        ' A group break happens on a change of name or rate only; Type is not part
                        ' of the test.
                        If tRowView("OtherSalesTaxName") <> lastName Or (tRowView("OtherSalesTaxName") = lastName And tRowView("OtherTaxRate") <> lastRate) Then
                            If tFilter.Length > 0 Then tFilter += " Or "
                            If lastName <> "" Then
                                tFilter += "(InvoiceLineKey=" & tInvoiceLineKey & " AND SalesTaxKey=" & tSalesTaxKey & " AND OtherTaxRate=" & lastRate & " AND OtherSalesTaxName='" & Replace(lastName, "'", "''") & "')"
                            End If

                            currentTaxable = 0
                            lastTaxable = 0
                        End If

                        lastName = tRowView("OtherSalesTaxName")
                        lastRate = tRowView("OtherTaxRate")
                        tSalesTaxKey = tRowView("SalesTaxKey")
                        tInvoiceLineKey = tRowView("InvoiceLineKey")
                        ' As above, each row receives the running sums, so the group's last row
                        ' carries the totals that the filter keeps.
                        currentTaxable += tRowView("OtherSalesTaxAmount")
                        lastTaxable += tRowView("TaxRemaining")


                        tRowView("OtherSalesTaxAmount") = currentTaxable
                        tRowView("TaxRemaining") = lastTaxable
                    Next

                    If tFilter.Length > 0 Then
                        tFilter += " OR "
                    End If
                    ' Adds the clause for the final group, which the loop never closes.
                    If lastName <> "" Then
                        tFilter += "(InvoiceLineKey=" & tInvoiceLineKey & " AND SalesTaxKey=" & tSalesTaxKey & " AND OtherTaxRate=" & lastRate & " AND OtherSalesTaxName='" & Replace(lastName, "'", "''") & "')"
                    End If

                    dvAllTaxes.RowFilter = tFilter

                    If dvAllTaxes.Count > 0 Then
                        Me.allTaxes.Visible = True

                        ' Shows the AllTaxSubDetail and AllTaxSubHeader sections as well as the
                        ' subreport whenever any tax row survives the filter.
                        Dim det As ActiveReports.SectionReportModel.Section = getSection("AllTaxSubDetail"), head As ActiveReports.SectionReportModel.Section = getSection("AllTaxSubHeader")

                        det.Visible = True
                        head.Visible = True

                        Me.allTaxes.Report.DataSource = dvAllTaxes
                    Else : Me.HideControl(Me.allTaxes)
                    End If
                Else : Me.HideControl(Me.allTaxes)
                End If
            End If
        End Sub

        Private Sub serviceItemDetail_Format(sender As Object, e As EventArgs) Handles serviceItemDetail.Format
            ' Every ServiceItemName text box in the formatting section is indented, while Entity
            ' and LayoutLevel use only their first matching text box.
            Dim Items As Array = Me.getSectionFieldsByDataField(sender, "ServiceItemName")
            Dim entity As ActiveReports.SectionReportModel.TextBox = Me.getSectionFieldsByDataField(sender, "Entity")(0)
            ' LayoutLevel 1 gives a modifier of 0, so top-level items get no indent.
            Dim layoutLevel As ActiveReports.SectionReportModel.TextBox = Me.getSectionFieldsByDataField(sender, "LayoutLevel")(0), modifier As Integer = layoutLevel.Value - 1, addWidth As Single, boldSummary As Boolean

            For i As Integer = 0 To Items.Length - 1
                With DirectCast(Items(i), ActiveReports.SectionReportModel.TextBox)
                    Dim layout As LayoutItem = Me.getControlLayoutProperties(.Name)

                    ' Converting 0.25 to text shows whether the current culture uses a comma as
                    ' its decimal separator; if it does, the configured IndentWidth text has its
                    ' period replaced before CSng parses it.
                    If InStr(0.25, ",") > 0 Then
                        addWidth = CSng(u.OverrideBlank(layout.configData("IndentWidth"), 0, , 2).ToString.Replace(".", ","))
                    Else : addWidth = CDbl(u.OverrideBlank(layout.configData("IndentWidth"), 0, , 2))
                    End If

                    ' Bold is applied only when BoldSummary is set and the line's Entity value is
                    ' "tWorkType"; VB's And evaluates both sides.
                    boldSummary = u.OverrideBlank(layout.configData("BoldSummary"), False) And entity.Value = "tWorkType"

                    ' Indent equals modifier times IndentWidth; for example, LayoutLevel 3 with an
                    ' IndentWidth of 0.25 gives 2 × 0.25 = 0.5.
                    Me.indentControl(Items(i), modifier * addWidth, layout)

                    ' The font is rebuilt with the same name, size, italic and underline, and only
                    ' bold changes.
                    .Font = Me.getFont(.Font.Name, .Font.Size, boldSummary, .Font.Italic, .Font.Underline)
                End With
            Next
        End Sub
    End Class
End Namespace
