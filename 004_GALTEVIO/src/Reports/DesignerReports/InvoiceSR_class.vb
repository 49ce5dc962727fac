Imports GALTEVIO.Framework.Cryptography
Imports GALTEVIO.BusinessObjects
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.MathLib
Imports GALTEVIO.Framework.Database.Extensions
Imports GALTEVIO.Framework.General
Imports GALTEVIO.Framework.General.Strings
Imports GALTEVIO.Framework.String.Extensions
Imports GALTEVIO.Applications
Imports GALTEVIO.Applications.ConfigurationBO
Imports GALTEVIO.Reports.Extension
Imports GALTEVIO.Framework.Objects.ExtensionMethods


Namespace Reports.DesignerReports
Partial Public Class Invoice
    Inherits DesignerReportBase
    '
#Region "data members"
#End Region

    '***********************************************************************************************************
    '   Name:   rollupData 
    '   Does:   when firm sets the options to rollup data by project
    '   Params: invoiceData and ProjectKey 
    '   Out: DataTable containing the rolled up invoice rows
    '   2/22/16 
    '**********************************************************************************************************

#Region "datarollup"

    ''' <summary>
    ''' Adds subtotal, budget and QR columns to invoiceData and rolls child amounts into their
    ''' subtotal rows. Returns a new table without the rolled-up children. A positive projectKey
    ''' takes every task budget from that one project.
    ''' </summary>
    Private Function rollupData(
                                       ByVal invoiceData As DataTable,
                                       ByVal projectKey As Long
                                       ) As DataTable

        '
        ' Description: Rolls up the total for line items and adds subtotals to the parent row
        '
        ' There are multiple levels of subtotals to roll into. Each row gets
        ' SubtotalSubject and SubtotalLineType columns holding the subjects of its parents.
        ' So, depending on the row's depth, it could have a subject in SubtotalSubject1, etc.
        ' on up to SubtotalSubject5. 

        ' Subtotal slots deeper than the row's own level carry its subject forward.
        '
        ' Project fee payment subtotals are rolled up even when firm selects not to display
        ' the subtotal.


        Dim iRow As DataRow
        Dim pInvoiceLineKeys As String = ""
        Dim pSubtotalToRow As Long = -1
        Dim pSubtotalAtLevel As Integer = 0

        Const SUBTOTAL_DEPTH = 5
        ' Sized 0 to SUBTOTAL_DEPTH, and slot 0 is never used.
        Dim Subjects(SUBTOTAL_DEPTH) As String
        Dim LineTypes(SUBTOTAL_DEPTH) As Integer
        Dim Depth As Integer = 0
        Dim PrevDepth As Integer = 0
        Dim subDepth As Integer = 1
        Dim prevSubDepth As Integer = 1
        Dim resultView As DataView


        Dim TaskBudgetFields As Array = getSectionFieldsByDataField(detailSection, "TaskBudget")
        Dim hashCachedRTDV As New DataView()
        Dim taskBudget As Decimal = 0
        Dim taskBudgetTotal As Decimal = 0
        Dim hashCachedProjectTaskBudgetTotals As Collections.Hashtable = Nothing
        Dim countedTaskKeys As New Collections.Generic.HashSet(Of String)
        Dim subtotalTaskKeys As New Collections.Generic.HashSet(Of String)


        perfLog("Invoice DATAROLLUP START", invoiceKey, "rollupData", 2, 0, 0, 0)

        Try

            ' Add columns for subtotal data to data from the stored procedure

            For dt As Integer = 1 To SUBTOTAL_DEPTH
                ' The columns are added to the caller's table. Running this twice on the same
                ' table fails here because the names already exist.
                invoiceData.Columns.Add("SubtotalSubject" & dt.ToString, Type.GetType("System.String"))
                invoiceData.Columns.Add("SubtotalLineType" & dt.ToString, Type.GetType("System.String"))
            Next

            invoiceData.Columns.Add("InvoiceLineKeyArray", Type.GetType("System.String"))

            invoiceData.Columns.Add("SubtotalSubjectIndentWidth", Type.GetType("System.String"))

            invoiceData.Columns.Add("SubtotalAmountIndentWidth", Type.GetType("System.String"))

            'this column will tell the level of the rolled subtotal in relationship to the invoice display options
            invoiceData.Columns.Add("SubtotalLineLevel", Type.GetType("System.String"))

            'columns for budgeting data lifted from Project Fee
            invoiceData.Columns.Add("TaskBudget", Type.GetType("System.Double"))
            invoiceData.Columns.Add("EstimatePct", Type.GetType("System.Double"))
            invoiceData.Columns.Add("PreviousBilledPct", Type.GetType("System.Double"))
            invoiceData.Columns.Add("TotalBilledPct", Type.GetType("System.Double"))
            invoiceData.Columns.Add("TaskBudgetTotal", Type.GetType("System.Double"))
            invoiceData.Columns.Add("EstimatePctTotal", Type.GetType("System.Double"))
            invoiceData.Columns.Add("PreviousBilledPctTotal", Type.GetType("System.Double"))
            invoiceData.Columns.Add("TotalBilledPctTotal", Type.GetType("System.Double"))

            'columns for eInvoice
            invoiceData.Columns.Add("EInvoiceCode", Type.GetType("System.String"))

            '
            ' Initialize the Subjects and LineTypes arrays
            '
            For i As Integer = 1 To SUBTOTAL_DEPTH
                Subjects(i) = ""
                ' Slots hold line type 1 until a row fills them.
                LineTypes(i) = 1
            Next

            'Get task budgets
            'Use Seperate dv in case user wants both the budget analysis report and invoice synch'd to same project 
            If taskBudgetFields.Length > 0 Then
                ' A positive projectKey loads one budget view for the whole invoice. Otherwise
                ' projectKey becomes -1, the marker tested in the loop, and budgets are loaded for
                ' each row's ProjectKey.
                If projectKey > 0 Then
                    'assumes the project is at the lowest level
                    'of WBS
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", companyKey, 0, 0)
                    d.AddParameter("@ProjectKey", projectKey, 0, 0)
                    d.AddParameter("@DetailGroupBy", 1, 0, 0)
                    dv = d.ExecuteDataView("spRptProjectBudgetAnalysisOneProject")
                Else

                    projectKey = -1
                    hashCachedProjectTaskBudgetTotals = New Collections.Hashtable
                End If

            End If

            Dim p As New Framework.TagLengthValueReport
            Dim qrData As String
            ' The QR code is built once from the first row and written to every row. An empty
            ' table throws here, so the loop is skipped and an empty table is returned.
            qrData = p.getQRCode(invoiceData.Rows.Item(0))

            For i As Long = 0 To invoiceData.Rows.Count - 1
                perfLog("Invoice DATAROLLUP Loop start", invoiceKey, "rollupData", 2, i + 1, 0, 0)

                ' Loop through Invoice Data and obtain the parents of that row
                iRow = invoiceData.Rows(CInt(i))
                iRow("EInvoiceCode") = qrData

                Depth = u.OverrideBlank(iRow("LineLevel"), 0, "")

                If taskBudgetFields.Length > 0 Then
                    If projectKey = -1 Then
                        'see if we have added the taskKeys for this project thus if we 
                        'have RT for this proejct in the hastTable
                        If Not hashCachedProjectTaskBudgetTotals.ContainsKey(u.OverrideBlank(iRow("ProjectKey"), 0, "")) Then
                            d.RemoveParameters(False)
                            d.AddParameter("@CompanyKey", companyKey, 0, 0)
                            d.AddParameter("@ProjectKey", u.OverrideBlank(iRow("ProjectKey"), 0, ""), 0, 0)
                            d.AddParameter("@DetailGroupBy", 1, 0, 0)
                            ' Cached by ProjectKey, so the stored procedure runs once per distinct
                            ' project.
                            hashCachedProjectTaskBudgetTotals.Add(u.OverrideBlank(iRow("ProjectKey"), 0, ""), d.ExecuteDataView("spRptProjectBudgetAnalysisOneProject"))
                        End If
                        dv = CType(hashCachedProjectTaskBudgetTotals(u.OverrideBlank(iRow("ProjectKey"), 0, "")), DataView)
                    End If

                    ' The filter is replaced on every row, including on cached views.
                    dv.RowFilter = "TaskKey = " & u.OverrideNull(iRow("TaskKey"), 0).ToString
                    If dv.Count > 0 Then


                        ' Only the first matching row's CurrentTotalBudget is used.
                        taskBudget = u.OverrideNull(dv(0).Item("CurrentTotalBudget"), 0.0#, 2)

                        ' Only LineType 2 rows show TaskBudget. taskBudget still feeds this row's
                        ' percentages, the parent's budget and taskBudgetTotal once per task.
                        If taskBudgetFields.Length > 0 And invoiceData.Rows.Item(CInt(i)).Item("LineType") = 2 Then
                            invoiceData.Rows.Item(CInt(i)).Item("TaskBudget") = taskBudget
                        Else
                            invoiceData.Rows.Item(CInt(i)).Item("TaskBudget") = DBNull.Value
                        End If
                    Else
                        invoiceData.Rows.Item(CInt(i)).Item("TaskBudget") = DBNull.Value
                        taskBudget = 0
                    End If
                Else
                    invoiceData.Rows.Item(CInt(i)).Item("TaskBudget") = DBNull.Value
                    taskBudget = 0
                End If

                'calc the budget percent values
                If taskBudget > CDec(0) Then
                    invoiceData.Rows(i)("EstimatePct") = u.OverrideNull(invoiceData.Rows(i)("TotalAmount"), 0.0#, 2) / CDbl(taskBudget) * 100
                    invoiceData.Rows(i)("PreviousBilledPct") = u.OverrideNull(invoiceData.Rows(i)("PrevAmountBilled"), 0.0#, 2) / CDbl(taskBudget) * 100


                    invoiceData.Rows(i)("TotalBilledPct") = invoiceData.Rows(i)("EstimatePct") + invoiceData.Rows(i)("PreviousBilledPct")

                End If


                ' Zero defaults so every row has a value. The loop after the rollup overwrites
                ' them when the invoice has any budget.
                invoiceData.Rows(i)("TaskBudgetTotal") = 0.0
                invoiceData.Rows(i)("EstimatePctTotal") = 0.0
                invoiceData.Rows(i)("PreviousBilledPctTotal") = 0.0
                invoiceData.Rows(i)("TotalBilledPctTotal") = 0.0

                If taskBudget > CDec(0) AndAlso countedTaskKeys.Add(u.OverrideNull(iRow("TaskKey"), 0).ToString) Then
                    taskBudgetTotal = taskBudgetTotal + taskBudget
                End If

                ' calcs for subtotals - Task Budget and percentages.  Others below

                subDepth = subDepth + (Depth - PrevDepth)
                If subDepth < 1 Then subDepth = 1

                ' Build Subjects array
                If subDepth = prevSubDepth And subDepth <= SUBTOTAL_DEPTH Then
                    ' Shift these down because we are on a new subject at the level above

                    Subjects(subDepth) = Subjects(prevSubDepth)

                ElseIf subDepth <= SUBTOTAL_DEPTH Then

                    ' Subject is at previous depth. Save it into subdepth.
                    Subjects(subDepth) = invoiceData.Rows(CInt(i - 1)).Item("LineSubject")
                End If

                ' Set subject and line type values for subtotals at equal or deeper levels at the current subdepth
                ' (copy-forward data)
                For d As Integer = subDepth To SUBTOTAL_DEPTH
                    ' Slots from subDepth up to 5 take this row's subject and type, while
                    ' shallower slots keep their parents' values. When subDepth passes 5 the loop
                    ' does not run, and the row repeats the previous row's slots.
                    Subjects(d) = u.OverrideBlank(invoiceData.Rows(i).Item("LineSubject"))
                    LineTypes(d) = u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("LineType"), 0, "")
                Next

                ' Write the subtotal subjects and line types to the row

                For c As Integer = 1 To SUBTOTAL_DEPTH
                    iRow("SubtotalSubject" & c.ToString) = Subjects(c)
                    iRow("SubtotalLineType" & c.ToString) = LineTypes(c)
                Next


                ' OK, now perform the invoiceLineKey slicing and roll-up amounts 
                ' modifying the innate amount field of the parent rows


                iRow("SubtotalLineLevel") = u.OverrideBlank(iRow("LineLevel"), 0, "") + 1

                ' Only one subtotal is open at a time. A row with DisplayOption 1 or 3 opens it at
                ' its own LineLevel. Every later, deeper row rolls into it, even a row that has
                ' DisplayOption 1 or 3 itself. A row at the same or a shallower level closes it,
                ' and then either opens the next subtotal or leaves none open.
                If pSubtotalToRow < 0 Then
                    ' new subtotal, if we are at the bottom of a subtotal

                    If u.OverrideBlank(iRow("DisplayOption"), 0, "") = 3 Or u.OverrideBlank(iRow("DisplayOption"), 0, "") = 1 Then

                        pSubtotalToRow = i

                        pSubtotalAtLevel = iRow("LineLevel")


                    End If


                Else
                    ' rolling up
                    ' Fixed so the Employee level of the subtotal will display


                    If u.OverrideBlank(iRow("LineLevel"), 9999, "") <= pSubtotalAtLevel Then


                        ' Because of the 9999 default above, a row with a blank LineLevel counts
                        ' as deeper than any subtotal and never closes it.
                        If u.OverrideBlank(iRow("DisplayOption"), 0, "") = 3 Or u.OverrideBlank(iRow("DisplayOption"), 0, "") = 1 Then

                            pSubtotalAtLevel = iRow("LineLevel")

                            pSubtotalToRow = i


                        Else 'no parent row to sum the children

                            pSubtotalToRow = -1

                        End If


                    End If

                End If

                ' The subtotal row lists its own key first in InvoiceLineKeyArray, then each
                ' rolled child, e.g. "101,102,103". Only the children go into pInvoiceLineKeys, so
                ' the subtotal row itself stays visible.
                If pSubtotalToRow >= 0 Then
                    If i = pSubtotalToRow Then
                        subtotalTaskKeys.Clear()
                        If Not IsDBNull(iRow("TaskBudget")) Then subtotalTaskKeys.Add(u.OverrideNull(iRow("TaskKey"), 0).ToString)
                    End If

                    ' The column starts as DBNull, whose ToString is empty, so the first key gets
                    ' no leading comma.
                    If invoiceData.Rows(CInt(pSubtotalToRow)).Item("InvoiceLineKeyArray").ToString.Length > 0 Then
                        invoiceData.Rows(CInt(pSubtotalToRow)).Item("InvoiceLineKeyArray") &= ","
                    End If
                    invoiceData.Rows(CInt(pSubtotalToRow)).Item("InvoiceLineKeyArray") &= iRow("InvoiceLineKey").ToString

                    If i <> pSubtotalToRow Then
                        If pInvoiceLineKeys.Length > 0 Then
                            pInvoiceLineKeys &= ","
                        End If
                        pInvoiceLineKeys &= iRow("InvoiceLineKey").ToString

                        invoiceData.Rows(pSubtotalToRow)("ExpenseAmount") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("ExpenseAmount") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("ExpenseAmount") _
                            , 0.0#, "", 2))


                        'NetExpenseAmount

                        invoiceData.Rows(pSubtotalToRow)("NetExpenseAmount") =
                           CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("NetExpenseAmount") _
                           , 0.0#, "", 2)) +
                           CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("NetExpenseAmount") _
                           , 0.0#, "", 2))


                        invoiceData.Rows(pSubtotalToRow)("LaborAmount") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("LaborAmount") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("LaborAmount") _
                            , 0.0#, "", 2))


                        invoiceData.Rows(pSubtotalToRow)("TotalAmount") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("TotalAmount") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("TotalAmount") _
                            , 0.0#, "", 2))

                        invoiceData.Rows(pSubtotalToRow)("PrevAmountBilled") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("PrevAmountBilled") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("PrevAmountBilled") _
                            , 0.0#, "", 2))

                        invoiceData.Rows(pSubtotalToRow)("TotalAmountBilled") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("TotalAmountBilled") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("TotalAmountBilled") _
                            , 0.0#, "", 2))

                        invoiceData.Rows(pSubtotalToRow)("LineSalesTaxAmount") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("LineSalesTaxAmount") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("LineSalesTaxAmount") _
                            , 0.0#, "", 2))

                        invoiceData.Rows(pSubtotalToRow)("LineSalesTax1Amount") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("LineSalesTax1Amount") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("LineSalesTax1Amount") _
                            , 0.0#, "", 2))


                        invoiceData.Rows(pSubtotalToRow)("LineSalesTax2Amount") =
                            CDbl(u.OverrideBlank(invoiceData.Rows(pSubtotalToRow)("LineSalesTax2Amount") _
                            , 0.0#, "", 2)) +
                            CDbl(u.OverrideBlank(invoiceData.Rows(CInt(i)).Item("LineSalesTax2Amount") _
                            , 0.0#, "", 2))

                        ' Recomputed from the parent's running totals instead of summed from the
                        ' children. The Tax1 and Tax2 amounts do not enter it.
                        invoiceData.Rows(pSubtotalToRow)("TotalWithSalesTax") =
                            invoiceData.Rows(pSubtotalToRow)("TotalAmount") +
                            invoiceData.Rows(pSubtotalToRow)("LineSalesTaxAmount")

                        ' Adds the child's budget to the parent's own budget once per task, then recomputes the
                        ' parent's percentages from its rolled totals. Children with budgets 6000
                        ' and 4000 under a parent with none give 10000, and a rolled TotalAmount
                        ' of 2500 then gives 25.
                        If taskBudget > CDec(0) Or u.OverrideNull(invoiceData.Rows(CInt(pSubtotalToRow)).Item("TaskBudget"), 0.0#, 2) > 0 Then

                            invoiceData.Rows(pSubtotalToRow)("TaskBudget") = u.OverrideNull(invoiceData.Rows(pSubtotalToRow)("TaskBudget"), 0.0#, 2) + If(subtotalTaskKeys.Add(u.OverrideNull(iRow("TaskKey"), 0).ToString), CDbl(taskBudget), 0.0#)

                            invoiceData.Rows(pSubtotalToRow)("EstimatePct") = u.OverrideNull(invoiceData.Rows(pSubtotalToRow)("TotalAmount"), 0.0#, 2) / invoiceData.Rows(pSubtotalToRow)("TaskBudget") * 100
                            invoiceData.Rows(pSubtotalToRow)("PreviousBilledPct") = u.OverrideNull(invoiceData.Rows(pSubtotalToRow)("PrevAmountBilled"), 0.0#, 2) / invoiceData.Rows(pSubtotalToRow)("TaskBudget") * 100
                            invoiceData.Rows(pSubtotalToRow)("TotalBilledPct") = invoiceData.Rows(pSubtotalToRow)("EstimatePct") + invoiceData.Rows(pSubtotalToRow)("PreviousBilledPct")


                        End If

                        'roll up the taxable indicator

                        If u.OverrideBlank(invoiceData.Rows.Item(i)("Taxable")) = "*" Then
                            invoiceData.Rows(pSubtotalToRow)("Taxable") = "*"
                        End If
                        If u.OverrideBlank(invoiceData.Rows.Item(i)("Taxable2")) = "*" Then
                            invoiceData.Rows(pSubtotalToRow)("Taxable2") = "*"
                        End If


                    End If

                End If


                ' PrevDepth keeps the raw LineLevel, so the next subDepth moves by the level
                ' change even after subDepth was floored at 1.
                PrevDepth = Depth
                prevSubDepth = subDepth

            Next


            'need to add  percentages

            If taskBudgetTotal > CDec(0) Then
                ' Every row gets the same invoice-wide figures, built from the InvoiceTotalAmount
                ' and PrevAmountBilledTotal columns. A total budget of 20000 and an
                ' InvoiceTotalAmount of 5000 give 25.
                For i As Long = 0 To invoiceData.Rows.Count - 1

                    invoiceData.Rows(i)("TaskBudgetTotal") = taskBudgetTotal
                    invoiceData.Rows(i)("EstimatePctTotal") = u.OverrideNull(invoiceData.Rows(i)("InvoiceTotalAmount"), 0.0#, 2) / CDbl(taskBudgetTotal) * 100
                    invoiceData.Rows(i)("PreviousBilledPctTotal") = u.OverrideNull(invoiceData.Rows(i)("PrevAmountBilledTotal"), 0.0#, 2) / CDbl(taskBudgetTotal) * 100
                    invoiceData.Rows(i)("TotalBilledPctTotal") = invoiceData.Rows(i)("EstimatePctTotal") + invoiceData.Rows(i)("PreviousBilledPctTotal")
                Next
            End If

        Catch ex As Exception
            ' The error is only recorded. Rows not yet reached keep their raw values, and the
            ' filter below still removes the children rolled up so far.
            appendError(ex.Message, "row", "", "")
        End Try

        ' When nothing was rolled up the filter stays empty and every row is returned.
        If pInvoiceLineKeys.Length > 0 Then
            pInvoiceLineKeys = "InvoiceLineKey NOT IN (" & pInvoiceLineKeys & ")"
        End If
        resultView = invoiceData.DefaultView
        ' The filter stays on invoiceData.DefaultView after return. ToTable copies only the
        ' visible rows into a new table.
        resultView.RowFilter = pInvoiceLineKeys

        perfLog("Invoice DATAROLLUP COMPLETE", invoiceKey, "rollupData", 2, 9999, 0, 0)
        Return resultView.ToTable

    End Function

#End Region

End Class
End Namespace
