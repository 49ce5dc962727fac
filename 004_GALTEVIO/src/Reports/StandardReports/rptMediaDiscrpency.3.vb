' Drives the runtime layout and invoice text of the media discrepancy report through ActiveReports
' section events. All handlers share the invoice view mdvInvoices and rewrite its RowFilter before
' reading it. ReportStart runs once: when miHideDetails is 1 it collapses the report to summary
' rows at the deepest visible group level, and otherwise it hides the group-level invoice boxes so
' invoices appear per detail row. Detail_Format filters the view by purchase order or purchase
' order detail key and lists that record's net and gross invoice numbers. GroupHeader1_Format
' stores a level-one clause in sGroupRowFilter, and GroupHeader2_Format appends its own clause to
' it, so the level-one header must format before the level-two header for the combined filter to
' be right.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.StandardReports.MediaDiscrepancy
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.BL
Imports GALTEVIO.Common
Imports GALTEVIO.Objects

Namespace Reports.StandardReports
    Partial Public Class rptMediaDiscrpency
        Inherits ActiveReportBase

#Region " Report Events "

        Private Sub rptMediaDiscrpency_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

            txtDatePrinted.Text = datePrinted

            ' Summary mode: a value of 1 hides the detail band so totals are shown in group
            ' footers; any other value keeps detail rows and only hides the group-level invoice
            ' boxes.
            If miHideDetails = 1 Then
                'Hide and remove space used by the line number column
                lblLineNumber.Visible = False
                txtLineNumber.Visible = False
                Detail.Visible = False
                ' With the detail band hidden, keep-together is cleared on all three group
                ' headers, so ActiveReports no longer moves a whole group to the next page to keep
                ' it in one piece.
                GroupHeader1.GroupKeepTogether = GroupKeepTogether.None
                GroupHeader2.GroupKeepTogether = GroupKeepTogether.None
                GroupHeader3.GroupKeepTogether = GroupKeepTogether.None

                ' Each footer caption box takes its header caption box's position and width, so
                ' the header text that Detail_Format copies into it prints in the same place.
                txtFooter1.Left = txtHeader1.Left
                txtFooter1.Width = txtHeader1.Width
                txtFooter2.Left = txtHeader2.Left
                txtFooter2.Width = txtHeader2.Width
                txtFooter3.Left = txtHeader3.Left
                txtFooter3.Width = txtHeader3.Width

                ' The branch is chosen by the deepest visible group header: level 3 if shown, else
                ' level 2, else level 1. That level's header is hidden and its footer becomes the
                ' summary row, while the outer headers and footers are forced visible.
                If GroupHeader3.Visible Then
                    GroupHeader1.Visible = True
                    GroupHeader2.Visible = True
                    GroupFooter3.Visible = True
                    GroupFooter2.Visible = True
                    GroupFooter1.Visible = True

                    ' The top borders on this footer's totals are removed; with no detail rows
                    ' above them, the separator line would print on every summary row.
                    txtGF3NetOrdered.Border.TopStyle = BorderLineStyle.None
                    txtGF3NetInvoiced.Border.TopStyle = BorderLineStyle.None
                    txtGF3NetDifference.Border.TopStyle = BorderLineStyle.None
                    txtGF3GrossOrdered.Border.TopStyle = BorderLineStyle.None
                    txtGF3GrossInvoiced.Border.TopStyle = BorderLineStyle.None
                    txtGF3GrossDifference.Border.TopStyle = BorderLineStyle.None


                    ' Only the level-3 group invoice boxes are left visible; the level-1 and
                    ' level-2 lists are hidden.
                    GroupHeader3.Visible = False
                    txtGrp1NetInvoices.Visible = False
                    txtGrp1GrsInvoices.Visible = False
                    txtGrp2NetInvoices.Visible = False
                    txtGrp2GrsInvoices.Visible = False
                ElseIf GroupHeader2.Visible Then 'group on level 2

                    GroupHeader1.Visible = True
                    GroupFooter2.Visible = True
                    GroupFooter1.Visible = True

                    txtGF2NetOrdered.Border.TopStyle = BorderLineStyle.None
                    txtGF2NetInvoiced.Border.TopStyle = BorderLineStyle.None
                    txtGF2NetDifference.Border.TopStyle = BorderLineStyle.None
                    txtGF2GrossOrdered.Border.TopStyle = BorderLineStyle.None
                    txtGF2GrossInvoiced.Border.TopStyle = BorderLineStyle.None
                    txtGF2GrossDifference.Border.TopStyle = BorderLineStyle.None


                    ' Level 2 is the summary level here: its header and everything at level 3 is
                    ' hidden, and only the level-2 invoice boxes stay visible.
                    GroupHeader2.Visible = False
                    GroupHeader3.Visible = False
                    GroupFooter3.Visible = False
                    txtGrp1NetInvoices.Visible = False
                    txtGrp1GrsInvoices.Visible = False
                    txtGrp3NetInvoices.Visible = False
                    txtGrp3GrsInvoices.Visible = False

                Else

                    ' Grouping stops at level 1: GroupFooter1 alone carries the summary, every
                    ' header and the level-2 and level-3 footers are hidden, and only the level-1
                    ' invoice boxes stay visible.
                    GroupFooter1.Visible = True

                    txtGF1NetOrdered.Border.TopStyle = BorderLineStyle.None
                    txtGF1NetInvoiced.Border.TopStyle = BorderLineStyle.None
                    txtGF1NetDifference.Border.TopStyle = BorderLineStyle.None
                    txtGF1GrossOrdered.Border.TopStyle = BorderLineStyle.None
                    txtGF1GrossInvoiced.Border.TopStyle = BorderLineStyle.None
                    txtGF1GrossDifference.Border.TopStyle = BorderLineStyle.None

                    GroupHeader1.Visible = False
                    GroupHeader2.Visible = False
                    GroupHeader3.Visible = False
                    GroupFooter2.Visible = False
                    GroupFooter3.Visible = False

                    txtGrp2NetInvoices.Visible = False
                    txtGrp2GrsInvoices.Visible = False
                    txtGrp3NetInvoices.Visible = False
                    txtGrp3GrsInvoices.Visible = False

                End If

                'Add width of the line number column to the purchase order and name columns.
                lblOrderNumber.Width = lblOrderNumber.Width + (lblLineNumber.Width / 2)
                ' The line number column's width is split evenly between the two neighbouring
                ' columns; for example, a line number width of 0.6 adds 0.3 to the order number
                ' column and 0.3 to the name column. The data boxes copy the label widths so the
                ' columns stay aligned.
                txtPurchaseOrderNumber.Width = lblOrderNumber.Width
                lblName.Width = lblName.Width + (lblLineNumber.Width / 2)
                txtShortDescription.Width = lblName.Width
                ' The name column is moved to start at the new right edge of the widened order
                ' number column, filling the space the line number column used.
                lblName.Left = lblOrderNumber.Left + lblOrderNumber.Width
                txtShortDescription.Left = lblName.Left

            Else
                ' Detail mode: all six group-level invoice boxes are hidden, because each detail
                ' row lists its own invoices in txtNetInvoices and txtGrossInvoices.
                txtGrp1NetInvoices.Visible = False
                txtGrp1GrsInvoices.Visible = False
                txtGrp2NetInvoices.Visible = False
                txtGrp2GrsInvoices.Visible = False
                txtGrp3NetInvoices.Visible = False
                txtGrp3GrsInvoices.Visible = False
            End If

        End Sub

        ''' <summary>
        ''' Runs per detail record. It narrows mdvInvoices to the current record's invoices and
        ''' splits them into comma-separated net and gross lists. When miHideDetails is 1, it also
        ''' copies the header caption into the summary footer.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            'Make sure we have something to work on and set the record filter.
            Dim vendorKey As Long
            Dim netInvoices As String = ""
            Dim grossInvoices As String = ""

            'Data has been prefiltered to only include paid and unpaid invoices.
            Dim strPaid As String = "pd."

            ' If no invoice view has been supplied, the handler returns before touching any filter
            ' or text box.
            If mdvInvoices Is Nothing Then
                Exit Sub
            End If

            If miHideDetails = 1 Then
                'Get data to filter by purchase order
                vendorKey = OverrideNull(Fields("PurchaseOrderKey").Value, 0L)
                ' In summary mode the filter uses PurchaseOrderKey, gathering invoices for the
                ' whole order; a null key becomes 0, which gives the filter PurchaseOrderKey = 0.
                mdvInvoices.RowFilter = "PurchaseOrderKey = " & CStr(vendorKey)

                ' Only the deepest visible footer, which is the summary level chosen in
                ' ReportStart, receives the current header caption.
                If GroupFooter3.Visible Then
                    txtFooter3.Text = txtHeader3.Text  ' Order Level
                ElseIf GroupFooter2.Visible Then
                    txtFooter2.Text = txtHeader2.Text  ' Vendor Level
                Else
                    txtFooter1.Text = txtHeader1.Text  ' Estimate Level
                End If

            Else

                'Get data to filter invoices.
                vendorKey = OverrideNull(Fields("PurchaseOrderDetailKey").Value, 0L)
                ' In detail mode the filter uses the row's PurchaseOrderDetailKey, so only that
                ' line's invoices are listed; a null key filters on 0.
                mdvInvoices.RowFilter = "PurchaseOrderDetailKey = " & CStr(vendorKey)

            End If

            'Get invoice information
            If mdvInvoices.Count > 0 Then

                For Each row As System.Data.DataRowView In mdvInvoices

                    ' The prefix is reset for every row, so an unpaid invoice never inherits the
                    ' paid prefix of the row before it.
                    strPaid = String.Empty

                    If OverrideNull(row.Item("Paid"), 0L) = PaidByClient.Paid Then strPaid = localize("|35972|pd.|")

                    ' A row whose InvoiceType equals EdiInvoiceType.NET goes to the net list; any
                    ' other value, including a null converted to 0, goes to the gross list unless
                    ' it equals NET.
                    If OverrideNull(row.Item("InvoiceType"), 0L) = EdiInvoiceType.NET Then ' net
                        ' Each entry is the prefix, a space and the invoice number, and later
                        ' entries are joined with ', '. With a localized prefix of pd., a paid 101
                        ' followed by an unpaid 102 builds 'pd. 101' and then appends ', ' plus '
                        ' 102'.
                        If Len(netInvoices) = 0 Then ' First one
                            netInvoices = strPaid & " " & OverrideNull(row.Item("InvoiceNumber"), "")
                        Else
                            netInvoices = netInvoices & ", " & strPaid & " " & OverrideNull(row.Item("InvoiceNumber"), "")
                        End If
                    Else ' gross
                        If Len(grossInvoices) = 0 Then ' First one
                            grossInvoices = strPaid & " " & OverrideNull(row.Item("InvoiceNumber"), "")
                        Else
                            grossInvoices = grossInvoices & ", " & strPaid & " " & OverrideNull(row.Item("InvoiceNumber"), "")
                        End If
                    End If
                Next
            End If

            ' Both boxes are assigned on every pass that gets this far, so a record with no
            ' matching invoices shows empty lists.
            txtNetInvoices.Text = netInvoices
            txtGrossInvoices.Text = grossInvoices

            ' When notToWrap is set, the listed boxes are forced to single lines on each detail
            ' pass; nothing here switches wrapping back on.
            If notToWrap Then
                ' Setting CanShrink to false did not work, so the WrapMode of the
                ' text boxes is set to 'no wrap' in code
                txtPurchaseOrderNumber.WrapMode = WrapMode.NoWrap
                txtShortDescription.WrapMode = WrapMode.NoWrap
                txtNameDetail.WrapMode = WrapMode.NoWrap
                txtAcctMgr.WrapMode = WrapMode.NoWrap
                txtHeader1.WrapMode = WrapMode.NoWrap
                txtHeader2.WrapMode = WrapMode.NoWrap
                txtStartDate.WrapMode = WrapMode.NoWrap
                txtEndDate.WrapMode = WrapMode.NoWrap
                txtNetInvoices.WrapMode = WrapMode.NoWrap
                txtGrossInvoices.WrapMode = WrapMode.NoWrap
            End If

        End Sub

        ''' <summary>
        ''' Builds the level-one filter for the current group value and lists that group's invoices.
        ''' sGroupRowFilter is reset first, so a clause from an earlier group is not carried into
        ''' GroupHeader2_Format.
        ''' </summary>
        Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
            'This filters the invoices and gets the invoice list when details are hidden.

            Dim netInvoiceNumber As String = ""
            Dim grossInvoiceNumber As String = ""
            sGroupRowFilter = ""

            'Make sure we have something to work on.
            If Not IsNothing(mdvInvoices) And sGroupBy1.Length > 0 And miHideDetails = 1 Then
                ' Group lists are built only in summary mode, with a level-one grouping column
                ' named and the invoice view present; in every other case both level-one boxes are
                ' set to empty text.
                Dim invNumber As String

                'Get invoice information 
                Select Case sGroupBy1
                    ' Each case reads the current group value and doubles any apostrophe so the
                    ' value is a valid DataView string literal; for example, X'Y becomes
                    ' CompanyName = 'X''Y'. A grouping name not listed here leaves sGroupRowFilter
                    ' empty and the view's current filter unchanged.
                    Case "CompanyName"
                        invNumber = OverrideNull(Fields("CompanyName").Value, "")
                        sGroupRowFilter = "CompanyName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "StationName"
                        invNumber = OverrideNull(Fields("StationName").Value, "")
                        sGroupRowFilter = "StationName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "ProjectName"
                        invNumber = OverrideNull(Fields("ProjectName").Value, "")
                        sGroupRowFilter = "ProjectName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "EstimateName"
                        invNumber = OverrideNull(Fields("EstimateName").Value, "")
                        sGroupRowFilter = "EstimateName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "TransactionType"
                        invNumber = OverrideNull(Fields("TransactionType").Value, "")
                        sGroupRowFilter = "TransactionType = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "TransactionMonth"
                        invNumber = OverrideNull(Fields("TransactionMonth").Value, "")
                        sGroupRowFilter = "TransactionMonth = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "VendorName"
                        invNumber = OverrideNull(Fields("VendorName").Value, "")
                        'Vendor names are stored without apostrophes in the invoice data
                        invNumber = invNumber.Replace("'", "")
                        ' Here the apostrophe is removed rather than doubled, so a vendor X'Y
                        ' filters as VendorName = 'XY'.
                        sGroupRowFilter = "VendorName = '" & invNumber & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                    Case "MarketName"
                        invNumber = OverrideNull(Fields("MarketName").Value, "")
                        sGroupRowFilter = "MarketName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter

                End Select

                ' Unlike the detail lists, these show bare invoice numbers joined by ', ', with no
                ' paid prefix and no leading space.
                If mdvInvoices.Count > 0 Then
                    For Each row As Object In mdvInvoices
                        If OverrideNull(row("InvoiceType"), 0L) = EdiInvoiceType.NET Then ' net
                            If Len(netInvoiceNumber) = 0 Then ' First one
                                netInvoiceNumber = OverrideNull(row("InvoiceNumber"), "")
                            Else
                                netInvoiceNumber = netInvoiceNumber & ", " & OverrideNull(row("InvoiceNumber"), "")
                            End If
                        Else ' gross
                            If Len(grossInvoiceNumber) = 0 Then ' First one
                                grossInvoiceNumber = OverrideNull(row("InvoiceNumber"), "")
                            Else
                                grossInvoiceNumber = grossInvoiceNumber & ", " & OverrideNull(row("InvoiceNumber"), "")
                            End If
                        End If
                    Next
                Else
                    netInvoiceNumber = ""
                    grossInvoiceNumber = ""
                End If
            Else
                netInvoiceNumber = ""
                grossInvoiceNumber = ""
            End If

            'Fill in the invoice information
            txtGrp1NetInvoices.Text = netInvoiceNumber
            txtGrp1GrsInvoices.Text = grossInvoiceNumber

        End Sub

        ''' <summary>
        ''' Adds the level-two clause to the level-one filter left in sGroupRowFilter and lists the
        ''' invoices that match both. It depends on GroupHeader1_Format having already run for the
        ''' enclosing group.
        ''' </summary>
        Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format
            Dim netInvoiceNumber As String = ""
            Dim grossInvoiceNumber As String = ""
            Dim operand As String = ""
            ' The clause is cleared before the &= below, so it holds only the current level-two
            ' group's clause.
            sGroup2RowFilter = ""

            'Make sure we have something to work on.
            If Not IsNothing(mdvInvoices) And sGroupBy2.Length > 0 And miHideDetails = 1 Then
                Dim invNumber As String

                ' ' AND ' is inserted only when a non-blank level-one clause exists. For example,
                ' VendorName = 'XY' combined with market St. Louis gives VendorName = 'XY' AND
                ' MarketName = 'St. Louis'. An empty level-one filter leaves the level-two clause
                ' on its own.
                If Len(sGroupRowFilter.Trim) > 0 Then
                    operand = " AND "
                Else
                    operand = ""
                End If

                'Get invoice information 
                Select Case sGroupBy2
                    ' The per-column handling is the same as at level one: apostrophes are
                    ' doubled, except for VendorName, which strips them. The view is filtered on
                    ' the level-one and level-two clauses together.
                    Case "CompanyName"
                        invNumber = OverrideNull(Fields("CompanyName").Value, "")
                        sGroup2RowFilter &= operand & "CompanyName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "StationName"
                        invNumber = OverrideNull(Fields("StationName").Value, "")
                        sGroup2RowFilter &= operand & "StationName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "ProjectName"
                        invNumber = OverrideNull(Fields("ProjectName").Value, "")
                        sGroup2RowFilter &= operand & "ProjectName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "EstimateName"
                        invNumber = OverrideNull(Fields("EstimateName").Value, "")
                        sGroup2RowFilter &= operand & "EstimateName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "TransactionType"
                        invNumber = OverrideNull(Fields("TransactionType").Value, "")
                        sGroup2RowFilter &= operand & "TransactionType = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "TransactionMonth"
                        invNumber = OverrideNull(Fields("TransactionMonth").Value, "")
                        sGroup2RowFilter &= operand & "TransactionMonth = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "VendorName"
                        invNumber = OverrideNull(Fields("VendorName").Value, "")
                        'Vendor names are stored without apostrophes in the invoice data
                        invNumber = invNumber.Replace("'", "")
                        ' Vendor names again have apostrophes stripped, so the combined filter
                        ' matches the invoice data's stored form.
                        sGroup2RowFilter &= operand & "VendorName = '" & invNumber & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter

                    Case "MarketName"
                        invNumber = OverrideNull(Fields("MarketName").Value, "")
                        sGroup2RowFilter &= operand & "MarketName = '" & invNumber.Replace("'", "''") & "'"
                        mdvInvoices.RowFilter = sGroupRowFilter & sGroup2RowFilter
                End Select


                ' The lists are built from the combined filter, so they contain only invoices that
                ' fall in both the outer and the inner group; if no row matches, both boxes are
                ' emptied.
                If mdvInvoices.Count > 0 Then
                    For Each row As Object In mdvInvoices
                        If OverrideNull(row("InvoiceType"), 0L) = EdiInvoiceType.NET Then ' net
                            If Len(netInvoiceNumber) = 0 Then ' First one
                                netInvoiceNumber = OverrideNull(row("InvoiceNumber"), "")
                            Else
                                netInvoiceNumber = netInvoiceNumber & ", " & OverrideNull(row("InvoiceNumber"), "")
                            End If
                        Else ' gross
                            If Len(grossInvoiceNumber) = 0 Then ' First one
                                grossInvoiceNumber = OverrideNull(row("InvoiceNumber"), "")
                            Else
                                grossInvoiceNumber = grossInvoiceNumber & ", " & OverrideNull(row("InvoiceNumber"), "")
                            End If
                        End If
                    Next
                Else
                    netInvoiceNumber = ""
                    grossInvoiceNumber = ""
                End If
            Else
                netInvoiceNumber = ""
                grossInvoiceNumber = ""
            End If

            'Fill in the invoice information
            txtGrp2NetInvoices.Text = netInvoiceNumber
            txtGrp2GrsInvoices.Text = grossInvoiceNumber
        End Sub

#End Region

    End Class
End Namespace
