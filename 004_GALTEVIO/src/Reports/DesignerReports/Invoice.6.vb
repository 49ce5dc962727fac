' Configures the invoice's order and expense subreports at run time from per-control layout
' settings. Insertion-order grouping adds up to five dynamic header/footer pairs, guarded by
' ioGroupsLoaded so this happens once per report instance. The broadcast and insertion breakout
' methods collect order rows for a comma-separated list of invoice lines into one table. They sort
' it by the configured grouping fields and bind it, or hide the subreport. The subtotal footer
' handler rewrites labels each time a group footer formats, and the expense breakout fills the
' expense subreport only when it sits in the report footer.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework.ReportDesigner

Namespace Reports.DesignerReports
    Partial Public Class Invoice
        Inherits DesignerReportBase

#Region " Private Globals "

#End Region

#Region " Constants "
#End Region

#Region " Dynamic Group Header/Footers "

        ''' <summary>
        ''' Adds the insertion-order subreport's dynamic groups from the IOGroupingField1 to
        ''' IOGroupingField5 layout settings. It does nothing when the subreport control is absent
        ''' or the groups were already added.
        ''' </summary>
        Private Sub setupInsertionOrderGroups()
            'only do things if the insertion orders subreport actually exists
            If insertionOrders IsNot Nothing Then

                'dynamically add groups if necessary
                If Not Me.ioGroupsLoaded Then
                    'Add what the subreport is hard-coded to, so the layout manager will put whatever the user selects
                    'for "insertion orders" as the thing to fill the subreport, which means the user can replace it with whatever
                    insertionOrders.Tag = "IO"

                    ' When no layout entry exists for the control, no groups are added and
                    ' ioGroupsLoaded stays False, so a later call will try again.
                    Dim layout As LayoutItem = getControlLayoutProperties(insertionOrders.Name)

                    If layout IsNot Nothing Then
                        Dim groupingFont As System.Drawing.Font
                        ' Counts the groups actually added so far, so that blank slots leave no
                        ' gap in indentation or position. With slots 1 and 3 set and slot 2 blank,
                        ' slot 1 gets indent 0 and position 0, and slot 3 gets indentWidth times 1
                        ' and position 1.
                        Dim subReportGroupCount = 0
                        Dim indentWidth As Single

                        ' The five slots are read in fixed order, and a slot takes part only if
                        ' its translated field, tested below, is non-empty.
                        Dim GroupingField1 As String = u.OverrideBlank(layout.configData("IOGroupingField1"))
                        Dim GroupingField2 As String = u.OverrideBlank(layout.configData("IOGroupingField2"))
                        Dim GroupingField3 As String = u.OverrideBlank(layout.configData("IOGroupingField3"))
                        Dim GroupingField4 As String = u.OverrideBlank(layout.configData("IOGroupingField4"))
                        Dim GroupingField5 As String = u.OverrideBlank(layout.configData("IOGroupingField5"))

                        ' The group translation is what the group is keyed and formatted on, while
                        ' the sort translation is passed separately to insertOrderSubreportGroup
                        ' as its sort field.
                        Dim GroupingField1Translation As String = Me.groupFieldTranslation(GroupingField1)
                        Dim GroupingField2Translation As String = Me.groupFieldTranslation(GroupingField2)
                        Dim GroupingField3Translation As String = Me.groupFieldTranslation(GroupingField3)
                        Dim GroupingField4Translation As String = Me.groupFieldTranslation(GroupingField4)
                        Dim GroupingField5Translation As String = Me.groupFieldTranslation(GroupingField5)

                        Dim groupingSortField1Translation As String = Me.groupSortFieldTranslation(GroupingField1)
                        Dim groupingSortField2Translation As String = Me.groupSortFieldTranslation(GroupingField2)
                        Dim groupingSortField3Translation As String = Me.groupSortFieldTranslation(GroupingField3)
                        Dim groupingSortField4Translation As String = Me.groupSortFieldTranslation(GroupingField4)
                        Dim groupingSortField5Translation As String = Me.groupSortFieldTranslation(GroupingField5)

                        If InStr(0.25, ",") > 0 Then
                            indentWidth = u.OverrideBlank(layout.configData("IndentWidth"), 0.0, "", 2).ToString.Replace(".", ",")
                        Else
                            indentWidth = u.OverrideBlank(layout.configData("IndentWidth"), 0.0, "", 2)
                        End If

                        ' Each active slot follows the same three steps: build its font from the
                        ' slot's font settings, insert its header/footer pair
                        ' (ioSubtotalHeaderN/ioSubtotalFooterN), then format it with its own
                        ' txtGroupHeaderN box. The subtotal flag, the shared HideDetail flag and
                        ' an indent scaled by the number of groups already added are also passed.
                        If GroupingField1Translation.Length > 0 Then
                            groupingFont = getFont(u.OverrideBlank(layout.configData("IOGroupingFont1")), u.OverrideBlank(layout.configData("IOGroupingFontSize1"), 8), u.OverrideBlank(layout.configData("IOGroupingFontBold1"), False), u.OverrideBlank(layout.configData("IOGroupingFontItalic1"), False), u.OverrideBlank(layout.configData("IOGroupingFontUnderline1"), False))
                            Me.insertOrderSubreportGroup(insertionOrders, GroupingField1Translation, groupingSortField1Translation, "1", ioSubtotalHeader1, ioSubtotalFooter1)
                            ' The indent grows with the running group count rather than with the
                            ' slot number, so nesting depth follows the groups that actually
                            ' exist.
                            formatSubreportGroups(insertionOrders, GroupingField1Translation, 1, "txtGroupHeader1", Me.insertionOrders.Width, u.OverrideBlank(layout.configData("IOGroupSubtotal1"), False), u.OverrideBlank(layout.configData("HideDetail"), False), indentWidth * subReportGroupCount, subReportGroupCount, groupingFont)
                            subReportGroupCount += 1
                        End If
                        If GroupingField2Translation.Length > 0 Then
                            groupingFont = getFont(u.OverrideBlank(layout.configData("IOGroupingFont2")), u.OverrideBlank(layout.configData("IOGroupingFontSize2"), 8), u.OverrideBlank(layout.configData("IOGroupingFontBold2"), False), u.OverrideBlank(layout.configData("IOGroupingFontItalic2"), False), u.OverrideBlank(layout.configData("IOGroupingFontUnderline2"), False))
                            Me.insertOrderSubreportGroup(insertionOrders, GroupingField2Translation, groupingSortField2Translation, "2", ioSubtotalHeader2, ioSubtotalFooter2)
                            formatSubreportGroups(insertionOrders, GroupingField2Translation, 2, "txtGroupHeader2", Me.insertionOrders.Width, u.OverrideBlank(layout.configData("IOGroupSubtotal2"), False), u.OverrideBlank(layout.configData("HideDetail"), False), indentWidth * subReportGroupCount, subReportGroupCount, groupingFont)
                            subReportGroupCount += 1
                        End If
                        If GroupingField3Translation.Length > 0 Then
                            groupingFont = getFont(u.OverrideBlank(layout.configData("IOGroupingFont3")), u.OverrideBlank(layout.configData("IOGroupingFontSize3"), 8), u.OverrideBlank(layout.configData("IOGroupingFontBold3"), False), u.OverrideBlank(layout.configData("IOGroupingFontItalic3"), False), u.OverrideBlank(layout.configData("IOGroupingFontUnderline3"), False))
                            Me.insertOrderSubreportGroup(insertionOrders, GroupingField3Translation, groupingSortField3Translation, "3", ioSubtotalHeader3, ioSubtotalFooter3)
                            formatSubreportGroups(insertionOrders, GroupingField3Translation, 3, "txtGroupHeader3", Me.insertionOrders.Width, u.OverrideBlank(layout.configData("IOGroupSubtotal3"), False), u.OverrideBlank(layout.configData("HideDetail"), False), indentWidth * subReportGroupCount, subReportGroupCount, groupingFont)
                            subReportGroupCount += 1
                        End If
                        If GroupingField4Translation.Length > 0 Then
                            groupingFont = getFont(u.OverrideBlank(layout.configData("IOGroupingFont4")), u.OverrideBlank(layout.configData("IOGroupingFontSize4"), 8), u.OverrideBlank(layout.configData("IOGroupingFontBold4"), False), u.OverrideBlank(layout.configData("IOGroupingFontItalic4"), False), u.OverrideBlank(layout.configData("IOGroupingFontUnderline4"), False))
                            Me.insertOrderSubreportGroup(insertionOrders, GroupingField4Translation, groupingSortField4Translation, "4", ioSubtotalHeader4, ioSubtotalFooter4)
                            formatSubreportGroups(insertionOrders, GroupingField4Translation, 4, "txtGroupHeader4", Me.insertionOrders.Width, u.OverrideBlank(layout.configData("IOGroupSubtotal4"), False), u.OverrideBlank(layout.configData("HideDetail"), False), indentWidth * subReportGroupCount, subReportGroupCount, groupingFont)
                            subReportGroupCount += 1
                        End If
                        If GroupingField5Translation.Length > 0 Then
                            groupingFont = getFont(u.OverrideBlank(layout.configData("IOGroupingFont5")), u.OverrideBlank(layout.configData("IOGroupingFontSize5"), 8), u.OverrideBlank(layout.configData("IOGroupingFontBold5"), False), u.OverrideBlank(layout.configData("IOGroupingFontItalic5"), False), u.OverrideBlank(layout.configData("IOGroupingFontUnderline5"), False))
                            Me.insertOrderSubreportGroup(insertionOrders, GroupingField5Translation, groupingSortField5Translation, "5", ioSubtotalHeader5, ioSubtotalFooter5)
                            formatSubreportGroups(insertionOrders, GroupingField5Translation, 5, "txtGroupHeader5", Me.insertionOrders.Width, u.OverrideBlank(layout.configData("IOGroupSubtotal5"), False), u.OverrideBlank(layout.configData("HideDetail"), False), indentWidth * subReportGroupCount, subReportGroupCount, groupingFont)
                        End If

                        ' Set only after all slots are processed, which stops a repeat call from
                        ' inserting the same sections a second time.
                        Me.ioGroupsLoaded = True
                    End If
                End If
            End If
        End Sub
#End Region

#Region " Subreports "
        'Analog to the NoDetail Option in detailSection_Format for the older versions of Invoice 
        Private Sub broadcastOrderBreakout_Detail(lineDisplayOption As DisplayOption, invoiceLineKeys As String)
            Dim sort As String
            Dim orderTable As DataTable

            ' Nothing happens when the broadcast subreport control is absent. NO_DETAIL hides it
            ' without querying, and an empty result hides it after querying.
            If Not broadcastOrders Is Nothing Then
                If Not lineDisplayOption = DisplayOption.NO_DETAIL Then
                    orderTable = Nothing
                    sort = ""
                    ' Each comma-separated piece is converted to Long, so a blank or non-numeric
                    ' piece, including an empty invoiceLineKeys, raises InvalidCastException
                    ' before any query runs.
                    For Each lineKey As Long In invoiceLineKeys.Split(",")
                        perfLog("Invoice GET BO START", Me.invoiceKey, "detailSection_Format", 3, 5, lineKey) 'Invoice Detail
                        ' Parameters are cleared on every pass so the previous line's key is not
                        ' sent again alongside the new one.
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceLineKey", lineKey)
                        d.AddParameter("@Type", 2L)
                        d.AddParameter("@Percentage", Me.percentageSplit)

                        ' The first result becomes the accumulator, and later results are copied
                        ' row by row through ItemArray. For this to work, every call must return
                        ' the same column layout as the first.
                        If orderTable Is Nothing Then
                            orderTable = d.ExecuteDataTable("sptInvoiceLineGetOrders")
                        Else
                            With d.ExecuteDataTable("sptInvoiceLineGetOrders")
                                For Each row As DataRow In .Rows
                                    orderTable.Rows.Add(row.ItemArray)
                                Next
                            End With
                        End If
                        perfLog("Invoice GET BO COMPLETE", Me.invoiceKey, "detailSection_Format", 3, 6, lineKey)
                    Next
                    ' A row count of zero converts to False, so an empty combined table hides the
                    ' subreport just like a missing one.
                    If orderTable IsNot Nothing AndAlso orderTable.Rows.Count Then
                        broadcastOrders.Visible = True
                        broadcastOrders.Tag = "BO"

                        Dim layout As LayoutItem = getControlLayoutProperties(broadcastOrders.Name)

                        ' Both sections are looked up by name and are shown or hidden below
                        ' according to the display option.
                        Dim subdetail As Section = getSection("BroadcastOrdersSubDetail")
                        Dim subheader As Section = getSection("BroadcastOrdersSubHeader")

                        Dim SortField1 As String = u.OverrideBlank(layout.configData("BOGroupingField1"))
                        Dim SortField2 As String = u.OverrideBlank(layout.configData("BOGroupingField2"))
                        Dim SortField3 As String = u.OverrideBlank(layout.configData("BOGroupingField3"))
                        Dim SortField4 As String = u.OverrideBlank(layout.configData("BOGroupingField4"))
                        Dim SortField5 As String = u.OverrideBlank(layout.configData("BOGroupingField5"))

                        Dim sort1Translation As String = Me.groupSortFieldTranslation(SortField1)
                        Dim sort2Translation As String = Me.groupSortFieldTranslation(SortField2)
                        Dim sort3Translation As String = Me.groupSortFieldTranslation(SortField3)
                        Dim sort4Translation As String = Me.groupSortFieldTranslation(SortField4)
                        Dim sort5Translation As String = Me.groupSortFieldTranslation(SortField5)

                        Dim OrderDateIsGrouped As Boolean

                        ' Date grouping is detected by comparing each slot's sort translation with
                        ' orderMonthSortField; any one of the five matching is enough.
                        OrderDateIsGrouped = (sort1Translation = orderMonthSortField OrElse _
                                              sort2Translation = orderMonthSortField OrElse _
                                              sort3Translation = orderMonthSortField OrElse _
                                              sort4Translation = orderMonthSortField) OrElse _
                                              sort5Translation = orderMonthSortField

                        ' The month column has to exist in the table before the sort string names
                        ' it, because DataView.Sort rejects columns the table lacks.
                        If OrderDateIsGrouped Then addOrderMonthSortField(orderTable)

                        ' The sort string is built up across these calls in slot order, so slot 1
                        ' is the primary sort key and blank slots contribute nothing.
                        appendSortField(sort, sort1Translation)
                        appendSortField(sort, sort2Translation)
                        appendSortField(sort, sort3Translation)
                        appendSortField(sort, sort4Translation)
                        appendSortField(sort, sort5Translation)

                        ' The order-date key is added after all grouping fields, so dates only
                        ' order rows within the groups set by the earlier keys.
                        If OrderDateIsGrouped Then appendOrderDateSortField(sort, orderTable)

                        ' SUB_ITEM_DETAIL hides both the subreport header and detail sections. Any
                        ' other option keeps the header and shows detail unless the layout's
                        ' HideDetail setting is on.
                        If lineDisplayOption = DisplayOption.SUB_ITEM_DETAIL Then
                            subdetail.Visible = False
                            subheader.Visible = False
                        Else
                            If u.OverrideBlank(layout.configData("HideDetail"), False) Then
                                subdetail.Visible = False
                            Else
                                subdetail.Visible = True
                            End If
                            subheader.Visible = True
                        End If

                        ' Setting the sort on DefaultView and binding that view, not the table, is
                        ' what makes the subreport read rows in grouped order.
                        orderTable.DefaultView.Sort = sort
                        Me.broadcastOrders.Report.DataSource = orderTable.DefaultView
                    Else
                        ' Reached when no line returned any rows.
                        Me.HideControl(broadcastOrders)
                    End If
                Else
                    ' Reached for NO_DETAIL, where no query is made at all.
                    Me.HideControl(broadcastOrders)
                End If
            End If
        End Sub

        'Analog to the NoDetail Option in detailSection_Format for the older versions of Invoice 
        Private Sub insertionOrderBreakout_Detail(lineDisplayOption As DisplayOption, invoiceLineKeys As String)
            ' Same flow as the broadcast breakout, but with @Type 1 and the IO-prefixed settings.
            ' These are the same IOGroupingField keys setupInsertionOrderGroups uses for its
            ' groups, so the sort order matches the group breaks.
            Dim sort As String = ""
            Dim orderTable As DataTable

            If Not insertionOrders Is Nothing Then
                If Not lineDisplayOption = DisplayOption.NO_DETAIL Then
                    orderTable = Nothing
                    ' A blank or non-numeric key piece raises InvalidCastException here, just as
                    ' in the broadcast loop.
                    For Each lineKey As Long In invoiceLineKeys.Split(",")

                        perfLog("Invoice GET IO START", Me.invoiceKey, "detailSection_Format", 3, 7, lineKey) 'Invoice Detail
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceLineKey", lineKey)
                        d.AddParameter("@Type", 1L)
                        d.AddParameter("@Percentage", Me.percentageSplit)

                        ' Later lines' rows are appended through ItemArray, which assumes each
                        ' result has the first result's columns.
                        If orderTable Is Nothing Then
                            orderTable = d.ExecuteDataTable("sptInvoiceLineGetOrders")
                        Else
                            With d.ExecuteDataTable("sptInvoiceLineGetOrders")
                                For Each row As DataRow In .Rows
                                    orderTable.Rows.Add(row.ItemArray)
                                Next
                            End With
                        End If
                        perfLog("Invoice GET IO COMPLETE", Me.invoiceKey, "detailSection_Format", 3, 8, lineKey)
                    Next
                    ' Zero rows converts to False and falls through to hiding the control.
                    If orderTable IsNot Nothing AndAlso orderTable.Rows.Count Then
                        insertionOrders.Visible = True
                        ' The tag marks the control as the insertion-order subreport, matching the
                        ' value setupInsertionOrderGroups assigns.
                        insertionOrders.Tag = "IO"

                        Dim layout As LayoutItem = getControlLayoutProperties(insertionOrders.Name)

                        Dim subdetail As Section = getSection("InsertionOrdersSubDetail")
                        Dim subheader As Section = getSection("InsertionOrdersSubHeader")

                        Dim SortField1 As String = u.OverrideBlank(layout.configData("IOGroupingField1"))
                        Dim SortField2 As String = u.OverrideBlank(layout.configData("IOGroupingField2"))
                        Dim SortField3 As String = u.OverrideBlank(layout.configData("IOGroupingField3"))
                        Dim SortField4 As String = u.OverrideBlank(layout.configData("IOGroupingField4"))
                        Dim SortField5 As String = u.OverrideBlank(layout.configData("IOGroupingField5"))

                        Dim sort1Translation As String = Me.groupSortFieldTranslation(SortField1)
                        Dim sort2Translation As String = Me.groupSortFieldTranslation(SortField2)
                        Dim sort3Translation As String = Me.groupSortFieldTranslation(SortField3)
                        Dim sort4Translation As String = Me.groupSortFieldTranslation(SortField4)
                        Dim sort5Translation As String = Me.groupSortFieldTranslation(SortField5)

                        Dim OrderDateIsGrouped As Boolean

                        ' True when any slot sorts by the order month, which triggers both the
                        ' extra month column and the trailing order-date sort key.
                        OrderDateIsGrouped = (sort1Translation = orderMonthSortField OrElse _
                                              sort2Translation = orderMonthSortField OrElse _
                                              sort3Translation = orderMonthSortField OrElse _
                                              sort4Translation = orderMonthSortField) OrElse _
                                              sort5Translation = orderMonthSortField

                        ' Must run before the sort string is applied, since the sort may name this
                        ' column.
                        If OrderDateIsGrouped Then addOrderMonthSortField(orderTable)

                        appendSortField(sort, sort1Translation)
                        appendSortField(sort, sort2Translation)
                        appendSortField(sort, sort3Translation)
                        appendSortField(sort, sort4Translation)
                        appendSortField(sort, sort5Translation)

                        If OrderDateIsGrouped Then appendOrderDateSortField(sort, orderTable)

                        ' SUB_ITEM_DETAIL hides header and detail; otherwise the header shows and
                        ' HideDetail decides the detail.
                        If lineDisplayOption = DisplayOption.SUB_ITEM_DETAIL Then
                            subdetail.Visible = False
                            subheader.Visible = False
                        Else
                            If u.OverrideBlank(layout.configData("HideDetail"), False) Then
                                subdetail.Visible = False
                            Else
                                subdetail.Visible = True
                            End If
                            subheader.Visible = True
                        End If

                        ' The sort is applied to the default view, and that sorted view is what
                        ' gets bound.
                        orderTable.DefaultView.Sort = sort
                        insertionOrders.Report.DataSource = orderTable.DefaultView
                    Else
                        Me.HideControl(insertionOrders)
                    End If
                Else
                    Me.HideControl(insertionOrders)
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Handles Format for all ten subtotal footers, both insertion-order and broadcast, so a
        ''' label's text is set just before each footer is rendered.
        ''' </summary>
        Private Sub orderSubtotalFooter_Format(sender As Object, e As EventArgs) Handles _
        ioSubtotalFooter1.Format, ioSubtotalFooter2.Format, ioSubtotalFooter3.Format,
        ioSubtotalFooter4.Format, ioSubtotalFooter5.Format,
        boSubtotalFooter1.Format, boSubtotalFooter2.Format, boSubtotalFooter3.Format,
        boSubtotalFooter4.Format, boSubtotalFooter5.Format

            For Each ctrl As ARControl In sender.Controls
                ' Only controls whose names start with SubtotalLabel_ are touched, using an
                ' ordinal, case-sensitive comparison.
                If ctrl.Name.StartsWith("SubtotalLabel_", StringComparison.Ordinal) Then

                    Dim lbl As GrapeCity.ActiveReports.SectionReportModel.Label
                    ' The implicit cast assumes every SubtotalLabel_ control is a Label; any other
                    ' control type with that prefix raises InvalidCastException here.
                    lbl = ctrl

                    ' The label's Tag chooses its text. A label whose value is "Region" becomes
                    ' "Region Subtotal" under the first case and "Subtotal" under the second. The
                    ' third case hides the label, and any other tag leaves it unchanged.
                    Select Case lbl.Tag
                        Case "Subject plus ""Subtotal"""
                            lbl.Value = lbl.Value & " Subtotal"

                        Case """Subtotal"" only"
                            lbl.Value = "Subtotal"

                        Case "Hidden"
                            lbl.Visible = False

                    End Select
                End If
            Next
        End Sub

#Region " Item Breakout "

        ''' <summary>
        ''' Fills the expense subreport for the whole invoice when its control is in the report
        ''' footer, and hides it when the control sits anywhere else.
        ''' </summary>
        Private Sub expensesBreakout_Footer()
            If expenses IsNot Nothing Then
                Dim layout As LayoutItem = getControlLayoutProperties(expenses.Name)
                ' The roll level passed to expensesRollup is 2 when OneRowPerExp is "Item" and 1
                ' for any other value, including a missing one.
                Dim roll As Integer = 0

                Select Case layout.configData("OneRowPerExp")
                    Case "Item"
                        roll = 2
                    Case Else
                        roll = 1
                End Select

                ' The expense query runs only for a control placed in the report footer; a control
                ' in any other section is hidden instead.
                If expenses.Parent.Type = SectionType.ReportFooter Then
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    d.AddParameter("@Percentage", Me.percentageSplit)
                    ' Unlike the order breakouts, this query is keyed by the invoice rather than
                    ' by individual lines.
                    d.AddParameter("@Mode", 1L)

                    Dim expenseTable As DataTable = d.ExecuteDataTable("sptInvoiceExpenseGetAll")
                    ' When Populated is false the control is hidden. When it is true but the table
                    ' is Nothing, visibility is left as it was.
                    If d.Populated Then
                        If expenseTable IsNot Nothing Then
                            expenses.Visible = True
                            Dim view As DataView = expenseTable.DefaultView
                            ' suppressMarkup runs on the default view before the rollup, and the
                            ' table itself is bound afterwards rather than the view.
                            suppressMarkup(view)
                            expensesRollup(expenseTable, roll)
                            expenses.Report.DataSource = expenseTable
                        End If
                    Else
                        HideControl(expenses)
                    End If
                Else
                    HideControl(expenses)
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
