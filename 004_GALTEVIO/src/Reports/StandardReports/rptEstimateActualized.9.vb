' Builds and fills the page header of an estimate-versus-actual ActiveReports report. NoTemplate
' gives each named stylesheet entry an Arial 8-point font and resets several display settings. It
' then repacks the Top positions of the header's label/text-box rows so that hidden product or
' division rows leave no gap. GetExpenseOptions scans six expense option fields into a compact
' list of labels and option numbers, and calls GetExpenseSalesTaxes for each entry to store two
' tax amounts at the same index. GroupHeader1_Format builds the revision line whenever the group
' header is formatted.
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
    Partial Public Class rptEstimateActualized
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ' Label and field for Client Project Number


        Private Sub NoTemplate()
            ' Applies fixed fonts to the report's named styles, then moves the header rows so that
            ' only shown rows occupy consecutive vertical slots.
            Dim oStyle As GrapeCity.ActiveReports.SectionReportModel.Style
            Dim dTemp As Double = 0
            oStyle = StyleSheet.Item("Label")
            ' The 14-point size is overwritten two lines later, so the Label style ends at 8
            ' points like every other style set here.
            oStyle.FontSize = 14.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F

            oStyle = StyleSheet.Item("Address")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = True
            oStyle.FontItalic = False

            oStyle = StyleSheet.Item("Header")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = True
            oStyle.FontItalic = False

            oStyle = StyleSheet.Item("SummarySubject")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = True
            oStyle.FontItalic = False

            oStyle = StyleSheet.Item("SummaryDescription")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = False
            oStyle.FontItalic = True

            oStyle = StyleSheet.Item("TrackingSubject")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = False
            oStyle.FontItalic = True

            oStyle = StyleSheet.Item("TrackingDescription")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = False
            oStyle.FontItalic = False

            oStyle = StyleSheet.Item("DetailHeader")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = True
            oStyle.FontItalic = False

            oStyle = StyleSheet.Item("DetailBody")
            oStyle.FontSize = 8.0F
            oStyle.FontName = "Arial"
            oStyle.FontSize = 8.0F
            oStyle.FontBold = False
            oStyle.FontItalic = False

            ' These settings are reset on every call. miEstShowProduct and miEstShowDivision are
            ' not set here, so the hide checks below depend on values assigned before NoTemplate
            ' runs.
            miHeaderBorderStyle = 3
            mbShowProjectDescription = False
            miEstShowRate = 0
            miEstShowQuantity = 0
            miEstShowExpQuantity = 0
            miEstShowExpRate = 0

            ' Slots 0 to 18 hold the designed Top of each header row in display order, and a value
            ' of -1 marks a slot that has no position. Each slot is later applied to both the
            ' label and its text box.
            Dim vBlockLabelTop(18) As Single
            Dim iLastBlockIndex As Integer = 0
            Dim iLastShownIndex As Integer = 0

            vBlockLabelTop(0) = lblProductName.Top
            vBlockLabelTop(1) = lblDivisionName.Top
            vBlockLabelTop(2) = lblProjectName.Top
            vBlockLabelTop(3) = lblProjectNumber.Top
            vBlockLabelTop(4) = lblProjectDesc.Top
            vBlockLabelTop(5) = lblEstimateName.Top
            vBlockLabelTop(6) = lblEstimateNumber.Top
            vBlockLabelTop(7) = lblCustom1.Top
            vBlockLabelTop(8) = lblCustom2.Top
            vBlockLabelTop(9) = lblCustom3.Top
            vBlockLabelTop(10) = lblCustom4.Top
            vBlockLabelTop(11) = lblCustom5.Top
            vBlockLabelTop(12) = lblCustom6.Top
            vBlockLabelTop(13) = lblCustom7.Top
            vBlockLabelTop(14) = lblCustom8.Top
            vBlockLabelTop(15) = lblCustom9.Top
            vBlockLabelTop(16) = lblCustom10.Top
            vBlockLabelTop(17) = lblEstimateDesc.Top
            vBlockLabelTop(18) = lblClientProjectNumber.Top

            miShowClientProjectNumber = 1
            miShowEstimateNumber = 1

            ' Hide Client Project Number if set to not show
            If miShowClientProjectNumber <> 1 Then
                lblClientProjectNumber.Visible = False
                txtClientProjectNumber.Visible = False
            End If

            Dim idx As Short
            If miShowEstimateNumber <> 1 Then
                For idx = 18 To 7 Step -1
                    vBlockLabelTop(idx) = vBlockLabelTop(idx - 1)
                Next idx
                vBlockLabelTop(6) = -1
                lblEstimateNumber.Visible = False
                txtRevision.Visible = False
            End If

            ' Hiding the product row shifts every row up by one position. The loop runs from slot
            ' 18 down to 1, so when slot idx copies slot idx-1, slot idx-1 still holds its
            ' original value. For example, slot 1 (division) takes slot 0's Top and slot 2
            ' (project name) takes slot 1's old Top, while slot 0 keeps its value for the
            ' now-invisible product row.
            If miEstShowProduct <> 1 Then
                For idx = 18 To 1 Step -1
                    If vBlockLabelTop(idx) <> -1 Then
                        For iStep As Short = 1 To idx
                            ' The inner loop searches backwards past any -1 slots to the nearest
                            ' real position, reaching as far as index 0. A row therefore never
                            ' inherits the -1 marker.
                            If vBlockLabelTop(idx - iStep) > -1 Then
                                vBlockLabelTop(idx) = vBlockLabelTop(idx - iStep)
                                Exit For
                            End If
                        Next iStep
                    End If
                Next idx
                txtProductName.Visible = False
                lblProductName.Visible = False
            End If
            ' This is the same shift starting at slot 2, so the division row keeps slot 1 while
            ' everything below moves up one. If product is also hidden, both passes combine: slot
            ' 1 ends at the original Top(0) and slot 2 ends at the original Top(0). In general
            ' slot k ends at the original Top(k-2), so project name lands on the first line.
            If miEstShowDivision <> 1 Then
                For idx = 18 To 2 Step -1
                    If vBlockLabelTop(idx) <> -1 Then
                        For iStep As Short = 1 To idx
                            If vBlockLabelTop(idx - iStep) > -1 Then
                                vBlockLabelTop(idx) = vBlockLabelTop(idx - iStep)
                                Exit For
                            End If
                        Next iStep
                    End If
                Next idx
                txtDivisionName.Visible = False
                lblDivisionName.Visible = False
            End If

            ' Each label and its text box receive the same slot, which keeps every pair on one
            ' line. Hidden rows still get a Top, but they are invisible, so overlapping a visible
            ' row has no effect.
            lblProductName.Top = vBlockLabelTop(0)
            txtProductName.Top = vBlockLabelTop(0)
            lblDivisionName.Top = vBlockLabelTop(1)
            txtDivisionName.Top = vBlockLabelTop(1)
            lblProjectName.Top = vBlockLabelTop(2)
            txtProjectShortName.Top = vBlockLabelTop(2)
            lblProjectNumber.Top = vBlockLabelTop(3)
            txtProjectNumber.Top = vBlockLabelTop(3)
            lblProjectDesc.Top = vBlockLabelTop(4)
            txtProjectDescription.Top = vBlockLabelTop(4)
            lblEstimateName.Top = vBlockLabelTop(5)
            txtEstimateName.Top = vBlockLabelTop(5)
            lblEstimateNumber.Top = vBlockLabelTop(6)
            txtRevision.Top = vBlockLabelTop(6)
            lblCustom1.Top = vBlockLabelTop(7)
            txtCustom1.Top = vBlockLabelTop(7)
            lblCustom2.Top = vBlockLabelTop(8)
            txtCustom2.Top = vBlockLabelTop(8)
            lblCustom3.Top = vBlockLabelTop(9)
            txtCustom3.Top = vBlockLabelTop(9)
            lblCustom4.Top = vBlockLabelTop(10)
            txtCustom4.Top = vBlockLabelTop(10)
            lblCustom5.Top = vBlockLabelTop(11)
            txtCustom5.Top = vBlockLabelTop(11)
            lblCustom6.Top = vBlockLabelTop(12)
            txtCustom6.Top = vBlockLabelTop(12)
            lblCustom7.Top = vBlockLabelTop(13)
            txtCustom7.Top = vBlockLabelTop(13)
            lblCustom8.Top = vBlockLabelTop(14)
            txtCustom8.Top = vBlockLabelTop(14)
            lblCustom9.Top = vBlockLabelTop(15)
            txtCustom9.Top = vBlockLabelTop(15)
            lblCustom10.Top = vBlockLabelTop(16)
            txtCustom10.Top = vBlockLabelTop(16)
            lblEstimateDesc.Top = vBlockLabelTop(17)
            txtHeaderDescription.Top = vBlockLabelTop(17)
            lblClientProjectNumber.Top = vBlockLabelTop(18)
            txtClientProjectNumber.Top = vBlockLabelTop(18)

        End Sub


        Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
            ' Runs on each group header format, so the revision line follows the current record.
            ' Its shape is the estimate number, then " Rev: ", then the revision. For example,
            ' EstimateNumber "E100" and Revision "2" give "E100 Rev: 2".
            txtRevision.Text = m.OverrideNull(Me.Fields("EstimateNumber").Value, "") & " Rev: " & m.OverrideNull(Me.Fields("Revision").Value, "")
        End Sub

        ''' <summary>
        ''' Packs the non-empty Expense1 to Expense6 fields into consecutive slots of
        ''' msExpenseLabel, miExpenseOption and the two tax arrays, with a single running index.
        ''' Empty options are skipped, so a slot index can differ from its option number. Slot
        ''' indexes stay between 0 and 5, so these arrays need at least six entries.
        ''' </summary>
        Private Sub GetExpenseOptions()
            Dim iStartingIndex As Integer = 0
            Dim sOption As String = m.OverrideNull(Me.Fields("Expense1").Value, "")
            ' The approved option number is compared against the fixed numbers 1 to 6 below, and
            ' only the matching non-empty option receives the trailing " *".
            Dim iApprovedQty As Integer = m.OverrideNull(Me.Fields("SelectedApprovedQty").Value, 1L)
            ' Worked case: Expense1 "A", Expense2 "" and Expense3 "C" with approved 3 give slot 0
            ' = "A" (option 1) and slot 1 = "C *" (option 3). The index ends at 2.
            If iApprovedQty = 1 Then
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption & " *"
                    GetExpenseSalesTaxes(iStartingIndex, 1)
                    Me.miExpenseOption(iStartingIndex) = 1
                    iStartingIndex += 1
                End If
            Else
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption
                    GetExpenseSalesTaxes(iStartingIndex, 1)
                    Me.miExpenseOption(iStartingIndex) = 1
                    iStartingIndex += 1
                End If
            End If

            ' Each of the five blocks that follow repeats the Expense1 logic for its own option
            ' number, carrying on from the running index.
            sOption = m.OverrideNull(Me.Fields("Expense2").Value, "")
            If iApprovedQty = 2 Then
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption & " *"
                    GetExpenseSalesTaxes(iStartingIndex, 2)
                    Me.miExpenseOption(iStartingIndex) = 2
                    iStartingIndex += 1
                End If
            Else
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption
                    GetExpenseSalesTaxes(iStartingIndex, 2)
                    Me.miExpenseOption(iStartingIndex) = 2
                    iStartingIndex += 1
                End If
            End If

            sOption = m.OverrideNull(Me.Fields("Expense3").Value, "")
            If iApprovedQty = 3 Then
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption & " *"
                    GetExpenseSalesTaxes(iStartingIndex, 3)
                    Me.miExpenseOption(iStartingIndex) = 3
                    iStartingIndex += 1
                End If
            Else
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption
                    GetExpenseSalesTaxes(iStartingIndex, 3)
                    Me.miExpenseOption(iStartingIndex) = 3
                    iStartingIndex += 1
                End If
            End If

            sOption = m.OverrideNull(Me.Fields("Expense4").Value, "")
            If iApprovedQty = 4 Then
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption & " *"
                    GetExpenseSalesTaxes(iStartingIndex, 4)
                    Me.miExpenseOption(iStartingIndex) = 4
                    iStartingIndex += 1
                End If
            Else
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption
                    GetExpenseSalesTaxes(iStartingIndex, 4)
                    Me.miExpenseOption(iStartingIndex) = 4
                    iStartingIndex += 1
                End If
            End If

            sOption = m.OverrideNull(Me.Fields("Expense5").Value, "")
            If iApprovedQty = 5 Then
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption & " *"
                    GetExpenseSalesTaxes(iStartingIndex, 5)
                    Me.miExpenseOption(iStartingIndex) = 5
                    iStartingIndex += 1
                End If
            Else
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption
                    GetExpenseSalesTaxes(iStartingIndex, 5)
                    Me.miExpenseOption(iStartingIndex) = 5
                    iStartingIndex += 1
                End If
            End If

            sOption = m.OverrideNull(Me.Fields("Expense6").Value, "")
            If iApprovedQty = 6 Then
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption & " *"
                    GetExpenseSalesTaxes(iStartingIndex, 6)
                    Me.miExpenseOption(iStartingIndex) = 6
                    iStartingIndex += 1
                End If
            Else
                If sOption.Length > 0 Then
                    Me.msExpenseLabel(iStartingIndex) = sOption
                    GetExpenseSalesTaxes(iStartingIndex, 6)
                    Me.miExpenseOption(iStartingIndex) = 6
                    iStartingIndex += 1
                End If
            End If

            ' In these two modes the count is forced to 0, even though the labels, options and tax
            ' amounts above were already written. Anything reading miNumExpenses then sees no
            ' expenses.
            If miCompareToOriginal = 1 Or miEstDisplayMode = 8 Then
                iStartingIndex = 0
            End If
            ' The final count is between 0 and 6 and equals the number of filled slots, except
            ' when the count was zeroed above.
            miNumExpenses = iStartingIndex
        End Sub


        ''' <summary>
        ''' Fetches the two sales-tax amounts for one expense option and stores them at slot iIndex
        ''' of the two tax arrays. It queries with the report's EstimateKey and the option number
        ''' iOption. It is called once per non-empty option, so it makes up to six calls per
        ''' GetExpenseOptions run.
        ''' </summary>
        Protected Sub GetExpenseSalesTaxes(ByVal iIndex As Integer, ByVal iOption As Integer)
            ' Parameters are cleared first so that values from the previous call for another
            ' option are not sent again.
            d.RemoveParameters(False)
            ' The option number is passed as @ApprovedQty, so each call asks for the taxes as if
            ' that option were the approved one.
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            d.AddParameter("@ApprovedQty", iOption, 0, 0)
            ' These two money parameters are declared as outputs, and their values are read back
            ' only after sptEstimateRecalcSalesTax has run.
            d.AddParameter("@oSalesTax1Amount", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@oSalesTax2Amount", SqlDbType.Money, ParameterDirection.Output)
            d.ExecuteDataView("sptEstimateRecalcSalesTax")
            ' The results go into slot iIndex, not the option number, so that the tax arrays line
            ' up with msExpenseLabel and miExpenseOption.
            mdExpenseSalesTaxAmount(iIndex) = d.GetParameterValue("@oSalesTax1Amount")
            mdExpenseSalesTax2Amount(iIndex) = d.GetParameterValue("@oSalesTax2Amount")
        End Sub

    End Class

End Namespace
