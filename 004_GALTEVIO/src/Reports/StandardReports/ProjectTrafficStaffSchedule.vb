' Builds a spreadsheet of scheduled hours laid out as one column per day, week or month slot, from
' nested group, user and task data passed in parms. buildSheet writes the title, filter conditions
' and header columns, computes a data-field key for every slot, then merges extra task fields
' (loadTaskData) and folds timesheet hours into matching tasks (updateDetailTasks) before walking
' the groups. User rows and optional detail rows with subtotal rows come from renderUserRows. Each
' slot value is colored by setCellFillColor against the maximum hours and a block-out table from
' buildBlockOutHash. Header code and row code compute column positions separately, so every option
' flag must shift both by the same amount.
Imports GrapeCity.SpreadBuilder
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
    ''' <summary>
    ''' Report builder whose entry point is the buildSheet override; it reads options from the
    ''' inherited parms collection and writes cells through the inherited xl member, tracking row
    ''' and column positions itself.
    ''' </summary>
    Public Class ProjectTrafficStaffSchedule
        Inherits ExcelBuilderBase
        ''' <summary>
        ''' Orders task ASObjects by the "sortValue" string that sortDetail stores on each task just
        ''' before calling Array.Sort with this comparer.
        ''' </summary>
        Private Class TaskComparer : Implements IComparer
            Public Sub New()
            End Sub
            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                ' If reading "sortValue" or comparing the two values throws, the pair is reported
                ' as x before y rather than stopping the sort.
                Try
                    ' CaseInsensitiveComparer compares strings without regard to case, so sort
                    ' keys that differ only in letter case tie.
                    Dim c As IComparer = New CaseInsensitiveComparer()
                    Return c.Compare(x("sortValue"), y("sortValue"))
                Catch ex As Exception
                    Return -1
                End Try
            End Function
        End Class
        ''' <summary>
        ''' Values expected in parms("zoom"). Any other value matches no Case in the Select blocks
        ''' below, so captions and data-field keys stay unset and slot headers stay empty.
        ''' </summary>
        Private Const ZOOM_DAYS As Integer = 0
        Private Const ZOOM_WEEKS As Integer = 1
        Private Const ZOOM_MONTHS As Integer = 2

        ''' <summary>
        ''' groupBy value for client/project grouping: the Project header column is left out, each
        ''' top-level group holds user groups with their own total rows, and task rows skip the
        ''' project cell. groupBy is forced to 0 when allUsers is False.
        ''' </summary>
        Private Const GROUPBY_CLIENTPROJECT As Integer = 3
        ''' <summary>
        ''' Base for a row of per-slot formula cells. Subclasses fill slotItems at indexes 1 to
        ''' numPeriods to match slotColumns, whose index 0 is never used.
        ''' </summary>
        Private Class SlotFormula
            Private rowCounter As Integer
            Private slotColumns As Integer()
            ''' <summary>
            ''' Subclasses point this at their own typed array, so complete() here reaches the same
            ''' ExcelSum or ExcelAvg objects that their add methods update.
            ''' </summary>
            Protected slotItems As ExcelFormula()
            Public Sub New(ByVal rowCounter As Integer, ByRef slotColumns() As Integer, ByRef xl As ExcelBuilder)
                Me.rowCounter = rowCounter
                Me.slotColumns = slotColumns
            End Sub
            ''' <summary>
            ''' Starts at 1 because index 0 is never filled. Callers run it once every value for the
            ''' row has been added, before a new group row replaces this object.
            ''' </summary>
            Public Sub complete()
                For i As Integer = 1 To slotItems.Length - 1
                    If slotItems(i) IsNot Nothing Then
                        slotItems(i).complete()
                    End If
                Next
            End Sub
        End Class
        ''' <summary>
        ''' Sum cells across every slot column of one subtotal row; renderUserRows makes one for
        ''' each status, project or priority label row and adds every task's slot values to it.
        ''' </summary>
        Private Class SlotSum : Inherits SlotFormula
            Private slotSums As ExcelSum()
            Public Sub New(ByVal rowCounter As Integer, ByRef slotColumns() As Integer, ByRef xl As ExcelBuilder, Optional fontBold As Boolean = True)
                MyBase.New(rowCounter, slotColumns, xl)
                ' The array has slotColumns.Length + 1 elements. With numPeriods = 4, slotColumns
                ' has 5 entries, this has 6, and indexes 1 to 4 hold sums while 0 and 5 stay
                ' Nothing.
                Me.slotSums = New ExcelSum(slotColumns.Length) {}
                Me.slotItems = slotSums
                For i As Integer = 1 To slotColumns.Length - 1
                    Me.slotSums(i) = xl.addSumCell(rowCounter, slotColumns(i), "0.0", fontBold)
                Next
            End Sub
            ''' <summary>
            ''' Periods outside the filled range are ignored: a period of 0 or above the array bound
            ''' fails the range test, and the unfilled last index fails the Nothing test.
            ''' </summary>
            Public Sub add(ByVal period As Integer, ByVal val As Double)
                If period >= 1 And period < slotSums.Length Then
                    If slotSums(period) IsNot Nothing Then
                        slotSums(period).add(val)
                    End If
                End If
            End Sub
        End Class
        ''' <summary>
        ''' Per-slot average cells on a group header row; renderUserRows adds each member row's slot
        ''' values to it while that group is open.
        ''' </summary>
        Private Class SlotAvg : Inherits SlotFormula
            Private slotAvgs As ExcelAvg()
            Public Sub New(ByVal rowCounter As Integer, ByRef slotColumns() As Integer, ByRef xl As ExcelBuilder)
                MyBase.New(rowCounter, slotColumns, xl)
                Me.slotAvgs = New ExcelAvg(slotColumns.Length) {}
                Me.slotItems = slotAvgs
                For i As Integer = 1 To slotColumns.Length - 1
                    Me.slotAvgs(i) = xl.addAvgCell(rowCounter, slotColumns(i), "0.0", True)
                Next
            End Sub
            ''' <summary>
            ''' Forwards the addToCount flag, which renderUserRows sets from whether the row's
            ''' Entity is "Users". Out-of-range periods are skipped in the same way as in
            ''' SlotSum.add.
            ''' </summary>
            Public Sub addItem(ByVal period As Integer, ByVal val As Double, Optional ByVal addToCount As Boolean = True)
                If period >= 1 And period < slotAvgs.Length Then
                    If slotAvgs(period) IsNot Nothing Then
                        slotAvgs(period).addItem(val, addToCount)
                    End If
                End If
            End Sub
        End Class
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Writes the title block, header row and slot headers, prepares slot keys and task data,
        ''' then renders each top-level group and its children from parms("data").
        ''' </summary>
        Protected Overrides Sub buildSheet()

            Me.reportName = "TrafficStaffSchedules"

            Dim item, res As Array
            ' allUsers defaults to True and picks between the staff layout (Name, Totals, % Util,
            ' Remaining) and the single-user layout (Task, Project, Comments, Totals).
            Dim includeDetail As Boolean = u.OverrideBlank(parms("includeDetail"), False, "")
            Dim DetailOptions As ASObject = CType(parms("detailOptions"), ASObject)
            Dim allUsers As Boolean = u.OverrideBlank(parms("allUsers"), True, "")
            ' groupBy is read only in the all-users layout; otherwise it is 0, which turns off
            ' group header rows and group averages.
            Dim groupBy As Short = CType(IIf(allUsers, u.OverrideBlank(parms("groupBy"), 0, ""), 0), Short)
            Dim platPrint As Boolean = u.OverrideBlank(parms("platPrint"), False, "")
            Dim prs As ASObject
            Dim currRow As Integer
            Dim currCol As Short
            Dim cell As Cells.DDCell
            'Options
            Dim GroupByPriority As Boolean
            Dim GroupByStatus As Boolean
            Dim RollupToProject As Boolean
            Dim Sort As Short
            'Options from Detail Grid UI
            If DetailOptions IsNot Nothing Then
                GroupByPriority = u.DBBool(u.OverrideBlank(DetailOptions("GroupByPriority"), 0, ""))
                GroupByStatus = u.DBBool(u.OverrideBlank(DetailOptions("GroupByStatus"), 0, ""))
                RollupToProject = u.DBBool(u.OverrideBlank(DetailOptions("RollupToProject"), 0, ""))
                ' Sort 0 orders detail tasks by project and project order; Sort 1 orders them by
                ' PlanComplete date and adds the Plan Complete column.
                Sort = u.OverrideBlank(DetailOptions("Sort"), 0, "")
            End If
            ' item is the top-level group array used for every later step; the merge runs before
            ' any row is written so the merged task fields are in place when renderUserRows reads
            ' them.
            item = CType(parms("data"), Array)
            loadTaskData(item, CType(parms("taskItems"), ASObject))

            ' currRow starts at 0, so the title sits in the first row and the conditions and print
            ' date go in the next two.
            cell = xl.addCell(currRow, 0, "Traffic - Staff Schedules", False)
            cell.FontBold = True
            cell.FontSize = 12
            currRow = currRow + 1
            ' A filter key of 0 or blank adds no condition line; the start date, period count and
            ' maximum hours are always listed.
            If u.OverrideBlank(parms("projectStatusKey"), 0, "") > 0 Then
                addCondition("Project Status: " + f.GetProjectStatus(parms("projectStatusKey"), True), 100)
            End If
            If u.OverrideBlank(parms("officeKey"), 0, "") > 0 Then
                addCondition("Office: " + f.GetOfficeName(parms("officeKey")), 100)
            End If
            If u.OverrideBlank(parms("departmentKey"), 0, "") > 0 Then
                addCondition("Department: " + f.GetDepartmentName(parms("departmentKey")), 100)
            End If
            If u.OverrideBlank(parms("skillKey"), 0, "") > 0 Then
                addCondition("Skill: " + f.GetSkillName(parms("skillKey")), 100)
            End If
            If u.OverrideBlank(parms("assignedStaffKey"), 0, "") > 0 Then
                addCondition("Assigned Staff: " + f.GetUserName(parms("assignedStaffKey")), 100)
            End If
            addCondition("Start Date: " + u.FormatDate(parms("startDate"), runMgr.culture, 0), 100)

            Dim totalsColumn As Integer
            ' numPeriods defaults to 1 and sizes dataField and slotColumns to numPeriods + 1
            ' elements, with index 0 left unused.
            Dim numPeriods As Short = u.OverrideBlank(parms("numPeriods"), 1, "")
            Dim zoom As Short = u.OverrideBlank(parms("zoom"), 0, "")
            ' Only the day zoom replaces this empty table with the block-out lookup, which is
            ' Nothing when parms holds no blockOut. Week and month zooms keep the empty table, so
            ' setCellFillColor can color only over-maximum cells red for them.
            Dim htBlockOut As New Hashtable
            Dim zoomText As String = numPeriods & " "
            Select Case zoom
                Case ZOOM_DAYS
                    htBlockOut = buildBlockOutHash(CType(parms("blockOut"), ASObject), platPrint)
                    zoomText = zoomText & "Days"
                Case ZOOM_WEEKS
                    zoomText = zoomText & "Weeks"
                Case ZOOM_MONTHS
                    zoomText = zoomText & "Months"
            End Select
            addCondition(zoomText, 100)
            ' maxHours defaults to 0, so with no setting every slot value above zero counts as
            ' over the maximum and is filled red.
            Dim maxHours As Integer = u.OverrideBlank(parms("maxHours"), 0, "")
            addCondition("Max Hours: " & maxHours, 100)
            cell = xl.addCell(currRow, 0, conditions, False)
            cell.FontItalic = True
            currRow = currRow + 1
            xl.addCell(currRow, 0, datePrinted, False)
            ' Leaves a gap so that row currRow - 1, just above the header row, is free for the
            ' month or quarter captions written over the slot columns.
            currRow = currRow + 3
            ' In the all-users layout column 0 stays blank (group names go there on group rows)
            ' and column 1 holds Name; otherwise Task sits in column 0.
            If allUsers Then
                cell = xl.addCell(currRow, currCol, "", False)
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
                cell = xl.addCell(currRow, currCol, "Name", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
            Else
                cell = xl.addCell(currRow, currCol, "Task", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
            End If
            ' Optional detail columns come in this order: status, two unlabeled priority-group
            ' columns or Project, Task and Service Code, Plan Complete, then Totals, % Util and
            ' Remaining. renderUserRows and the group rows below skip columns with matching
            ' counts.
            If allUsers Then
                'Create columns for additional items
                If includeDetail Then
                    If GroupByStatus Then
                        cell = xl.addCell(currRow, currCol, "", False)
                        cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                        xl.setColumnWidth(currCol, 33)
                        currCol = currCol + 1
                    End If
                    'Only display client and project when we are not grouping by client/project
                    If GroupByPriority Then
                        cell = xl.addCell(currRow, currCol, "", False)
                        cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                        currCol = currCol + 1
                        cell = xl.addCell(currRow, currCol, "", False)
                        cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                        xl.setColumnWidth(currCol, 33)
                        currCol = currCol + 1
                    Else
                        If groupBy <> GROUPBY_CLIENTPROJECT Then
                            cell = xl.addCell(currRow, currCol, "Project", False)
                            cell.FontBold = True
                            cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                            cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                            currCol = currCol + 1
                        End If
                    End If
                    'Only display the task column if we are not rolling up to the project
                    If Not RollupToProject Then
                        cell = xl.addCell(currRow, currCol, "Task", False)
                        cell.FontBold = True
                        cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                        cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                        xl.setColumnWidth(currCol, 200)
                        currCol = currCol + 1
                        cell = xl.addCell(currRow, currCol, "Service Code", False)
                        cell.FontBold = True
                        cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                        cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                        xl.setColumnWidth(currCol, 200)
                        currCol = currCol + 1
                    End If

                    'Only display plan complete if sorting is Flat Sort
                    If Sort = 1 Then
                        cell = xl.addCell(currRow, currCol, "Plan Complete", False)
                        cell.FontBold = True
                        cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                        cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                        currCol = currCol + 1
                    End If
                End If
                cell = xl.addCell(currRow, currCol, "Totals", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                ' Saved so that renderUserRows can put subtotal sum cells under Totals. In the
                ' single-user layout it stays 0.
                totalsColumn = currCol
                currCol = currCol + 1
                cell = xl.addCell(currRow, currCol, "% Util", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
                cell = xl.addCell(currRow, currCol, "Remaining", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
            Else
                cell = xl.addCell(currRow, currCol, "Project", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
                cell = xl.addCell(currRow, currCol, "Comments", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
                cell = xl.addCell(currRow, currCol, "Totals", False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                currCol = currCol + 1
            End If

            'Build columns for slots
            Dim workDate As Date = parms("startDate")
            Dim fillMonth As Integer
            Dim fillCaption As String
            Dim slotHeader As String = ""
            Dim dataField(numPeriods) As String
            Dim slotColumns(numPeriods) As Integer
            For i As Integer = 1 To numPeriods
                fillCaption = ""
                Select Case zoom
                    Case ZOOM_DAYS
                        If workDate.DayOfWeek = DayOfWeek.Monday Then
                            fillCaption = u.FormatDate(workDate, runMgr.culture, 1)
                        End If
                        workDate = workDate.AddDays(1)
                    Case ZOOM_WEEKS
                        If i = 1 Then
                            ' Week slots begin on a Monday: a start date on a Wednesday steps back
                            ' two days, and every later slot adds seven days from there.
                            Do While workDate.DayOfWeek <> DayOfWeek.Monday
                                workDate = workDate.AddDays(-1)
                            Loop
                            fillMonth = workDate.Month
                            fillCaption = MonthName(workDate.Month) & " " & workDate.Year
                        Else
                            If workDate.Month <> fillMonth Then
                                fillMonth = workDate.Month
                                fillCaption = MonthName(workDate.Month) & " " & workDate.Year
                            End If
                        End If
                        workDate = workDate.AddDays(7)
                    Case ZOOM_MONTHS
                        ' fillMonth is taken before the date is moved to day 1, which keeps the
                        ' month unchanged. A first slot in month 5 gives "Q2"; after that only
                        ' months 1, 4, 7 and 10 get a caption, so a start in month 2 labels slot 1
                        ' "Q1" and slot 3 "Q2".
                        fillMonth = workDate.Month
                        If i = 1 Then
                            ' Subtracts Day - 1 days to reach the first of the month: day 17 goes
                            ' back 16 days.
                            workDate = workDate.AddDays(0 - (workDate.Day - 1))
                            If fillMonth <= 3 Then
                                fillCaption = "Q1, " & workDate.Year
                            ElseIf fillMonth <= 6 Then
                                fillCaption = "Q2, " & workDate.Year
                            ElseIf fillMonth <= 9 Then
                                fillCaption = "Q3, " & workDate.Year
                            Else
                                fillCaption = "Q4, " & workDate.Year
                            End If
                        Else
                            If fillMonth = 1 Then
                                fillCaption = "Q1, " & workDate.Year
                            ElseIf fillMonth = 4 Then
                                fillCaption = "Q2, " & workDate.Year
                            ElseIf fillMonth = 7 Then
                                fillCaption = "Q3, " & workDate.Year
                            ElseIf fillMonth = 10 Then
                                fillCaption = "Q4, " & workDate.Year
                            End If
                        End If
                        workDate = workDate.AddMonths(1)
                End Select

                If fillCaption.Length > 0 Then
                    ' Slot i sits at column currCol + i - 1, where currCol is the first column
                    ' after the fixed header columns; the captions use the same formula as the
                    ' headers and slotColumns.
                    cell = xl.addCell(currRow - 1, i + currCol - 1, fillCaption, False)
                    cell.FontBold = True
                End If
            Next

            ' Second pass starts again from the start date and repeats the Monday and
            ' first-of-month moves, so each data-field key lines up with the captions above it.
            workDate = parms("startDate")
            For i As Integer = 1 To numPeriods
                Select Case zoom
                    Case ZOOM_DAYS
                        slotHeader = workDate.Day.ToString
                        If platPrint Then
                            ' Key format is the four-digit year, two-digit month and day from
                            ' padZero, then "0000"; year Y, month 3, day 5 gives Y & "03" & "05" &
                            ' "0000". platPrint adds a "Slot_" prefix, and buildBlockOutHash adds
                            ' the same prefix so block-out lookups still match.
                            dataField(i) = "Slot_" & workDate.Year.ToString & padZero(workDate.Month) & padZero(workDate.Day) & "0000"
                        Else
                            dataField(i) = workDate.Year.ToString & padZero(workDate.Month) & padZero(workDate.Day) & "0000"
                        End If
                        workDate = workDate.AddDays(1)
                    Case ZOOM_WEEKS
                        If i = 1 Then
                            Do While workDate.DayOfWeek <> DayOfWeek.Monday
                                workDate = workDate.AddDays(-1)
                            Loop
                        End If
                        slotHeader = workDate.Day.ToString
                        If platPrint Then
                            dataField(i) = "Slot_" & workDate.Year.ToString & padZero(workDate.Month) & padZero(workDate.Day) & "0000"
                        Else
                            dataField(i) = workDate.Year.ToString & padZero(workDate.Month) & padZero(workDate.Day) & "0000"
                        End If
                        workDate = workDate.AddDays(7)
                    Case ZOOM_MONTHS
                        If i = 1 Then
                            workDate = workDate.AddDays(0 - (workDate.Day - 1))
                        End If
                        ' Month headers use the abbreviated month name; month keys are always the
                        ' first of the month and never take the "Slot_" prefix.
                        slotHeader = MonthName(workDate.Month, True)
                        dataField(i) = workDate.Year.ToString & padZero(workDate.Month) & padZero(workDate.Day) & "0000"
                        workDate = workDate.AddMonths(1)
                End Select
                cell = xl.addCell(currRow, i + currCol - 1, slotHeader, False)
                cell.FontBold = True
                cell.Alignment = GrapeCity.SpreadBuilder.Style.HorzAlignments.Center
                cell.BorderBottomStyle = GrapeCity.SpreadBuilder.Style.BorderLineStyle.Thin
                ' Records each slot's sheet column so SlotSum and SlotAvg can place their formula
                ' cells under the right header.
                slotColumns(i) = i + currCol - 1

            Next
            ' Must run after dataField is filled, because timesheet hours are added into tasks
            ' under those keys. The groups are changed in place and the returned array is not
            ' needed.
            updateDetailTasks(item, u.OverrideBlank(parms("numPeriods"), 1, ""), dataField)
            currRow = currRow + 1
            ' One group average row stays open across loop passes: each new group header completes
            ' the previous one, and the last is completed after the loop.
            Dim groupSlotAvg As SlotAvg = Nothing
            For i As Integer = 0 To item.Length - 1
                'Instantiate slot averaging object for current group if we are grouping
                If groupBy > 0 Then
                    currCol = 0
                    prs = CType(item(i), ASObject)
                    cell = xl.addCell(currRow, currCol, u.OverrideBlank(prs("FormattedName")), False)
                    cell.FontBold = True
                    currCol = currCol + 2
                    If includeDetail Then
                        currCol = currCol + 1
                        If Not RollupToProject Then currCol += 2
                        If GroupByStatus Then currCol += 1
                        If GroupByPriority Then currCol += 1
                        If Sort = 1 And Not RollupToProject Then currCol += 1
                    End If
                    cell = xl.addCell(currRow, currCol, u.OverrideBlank(prs("Totals"), 0.0, "", 2), "0.0", False, False)
                    cell.FontBold = True
                    currCol = currCol + 1
                    cell = xl.addCell(currRow, currCol, u.OverrideBlank(prs("PercentUtil"), 0.0, "", 2), "0.0", False, False)
                    cell.FontBold = True
                    currCol = currCol + 1
                    cell = xl.addCell(currRow, currCol, u.OverrideBlank(prs("Remaining"), 0.0, "", 2), "0.0", False, False)
                    cell.FontBold = True
                    currCol = currCol + 1
                    ' The previous group's averages must be completed before this group's member
                    ' rows start feeding the new SlotAvg.
                    If groupSlotAvg IsNot Nothing Then
                        groupSlotAvg.complete()
                    End If
                    ' Averages are placed on the group header row itself, across every slot
                    ' column.
                    groupSlotAvg = New SlotAvg(currRow, slotColumns, xl)

                    res = CType(prs("children"), Array)
                Else
                    ' Without grouping, the label is written only for entries that have children,
                    ' but the row still advances below, leaving a blank row for entries without
                    ' children.
                    prs = CType(item(i), ASObject)
                    res = CType(prs("children"), Array)
                    currCol = 0
                    If res IsNot Nothing Then
                        cell = xl.addCell(currRow, currCol, u.OverrideBlank(prs("label")), False)
                        cell.FontBold = True
                    End If
                End If

                currRow = currRow + 1
                If Not res Is Nothing Then
                    ' Client/project grouping holds one more level: each child is a user group
                    ' with its own bold totals row starting in column 1, and its children are
                    ' rendered under it unless rolling up to project.
                    If groupBy = GROUPBY_CLIENTPROJECT Then
                        'Render out the grouped users/family members
                        For ug As Integer = 0 To res.Length - 1
                            Dim userGrp As ASObject = CType(res(ug), ASObject)
                            currCol = 1
                            cell = xl.addCell(currRow, currCol, u.OverrideBlank(userGrp("FormattedName")), False)
                            cell.FontBold = True
                            currCol = currCol + 2
                            If includeDetail Then
                                currCol = currCol + 1
                                If Not RollupToProject Then currCol += 2
                                If GroupByStatus Then currCol += 1
                                If GroupByPriority Then currCol += 1
                                If Sort = 1 And Not RollupToProject Then currCol += 1
                            End If
                            cell = xl.addCell(currRow, currCol, u.OverrideBlank(userGrp("Totals"), 0.0, "", 2), "0.0", False, False)
                            cell.FontBold = True
                            currCol = currCol + 1
                            cell = xl.addCell(currRow, currCol, u.OverrideBlank(userGrp("PercentUtil"), 0.0, "", 2), "0.0", False, False)
                            cell.FontBold = True
                            currCol = currCol + 1
                            cell = xl.addCell(currRow, currCol, u.OverrideBlank(userGrp("Remaining"), 0.0, "", 2), "0.0", False, False)
                            cell.FontBold = True
                            currRow = currRow + 1
                            If Not RollupToProject Then

                                Dim userChildren As Array = CType(userGrp("children"), Array)
                                If userChildren IsNot Nothing Then
                                    ' Passes False for rollup because this branch is reached only
                                    ' when RollupToProject is off. groupSlotAvg still belongs to
                                    ' the outer group, so these nested rows feed its averages.
                                    renderUserRows(userChildren, currRow, allUsers, includeDetail, GroupByStatus, GroupByPriority, False, Sort, platPrint, groupBy, numPeriods, dataField, slotColumns, maxHours, htBlockOut, totalsColumn, groupSlotAvg)
                                End If
                            End If
                        Next

                    Else
                        ' rowCounter is passed ByRef, so currRow comes back pointing below the
                        ' last row renderUserRows wrote.
                        renderUserRows(res, currRow, allUsers, includeDetail, GroupByStatus, GroupByPriority, RollupToProject, Sort, platPrint, groupBy, numPeriods, dataField, slotColumns, maxHours, htBlockOut, totalsColumn, groupSlotAvg)
                    End If
                End If

            Next
            If groupSlotAvg IsNot Nothing Then
                groupSlotAvg.complete()
            End If
            ' Fixed widths for the first two columns are set last, after any widths set while
            ' adding detail columns.
            xl.setColumnWidth(0, 33)
            xl.setColumnWidth(1, 183)
        End Sub
        ''' <summary>
        ''' Writes one summary row per entry in data, then with includeDetail its sorted tasks as
        ''' detail rows, inserting a label row with sum formulas whenever the status, project or
        ''' priority value changes. rowCounter is ByRef so the caller continues below the rows
        ''' written here.
        ''' </summary>
        Private Sub renderUserRows(ByVal data As Array, ByRef rowCounter As Integer, ByVal allUsers As Boolean, ByVal includeDetail As Boolean, ByVal groupByStatus As Boolean, ByVal groupByPriority As Boolean, ByVal rollupToProject As Boolean, ByVal sort As Short, ByVal platPrint As Boolean, ByVal groupBy As Short, ByVal numPeriods As Short, ByVal dataFields() As String, ByVal slotColumns() As Integer, ByVal maxHours As Integer, ByVal htBlockOut As Hashtable, ByVal totalsColumn As Integer, ByVal groupSlotAvg As SlotAvg)
            Dim slotVal As Double
            Dim UserTotals As ASObject
            Dim items As ASObject
            Dim tasks As Array
            Dim task As ASObject
            Dim currCol As Short
            Dim slotCell As Cells.DDCell
            Dim isUser As Boolean
            Dim groupSum As ExcelSum
            Dim statusSum As ExcelSum
            Dim projectSum As ExcelSum
            Dim groupSlotSum As SlotSum
            Dim statusSlotSum As SlotSum
            Dim projectSlotSum As SlotSum


            For i As Integer = 0 To data.Length - 1
                currCol = 1
                items = CType(data(i), ASObject)
                slotCell = xl.addCell(rowCounter, currCol, u.OverrideBlank(items("FormattedName")), False)
                If includeDetail Then slotCell.FontBold = True
                currCol = currCol + 1
                ' A missing or blank Entity counts as "Users". Non-user rows still add their slot
                ' values to the group average, but with isUser False as the addToCount flag.
                If u.OverrideBlank(items("Entity"), "Users") = "Users" Then
                    isUser = True
                Else
                    isUser = False
                End If
                If allUsers Then
                    If includeDetail Then
                        ' The skips here mirror the header: Project or the two priority columns,
                        ' Task and Service Code, status, and Plan Complete, leaving currCol on
                        ' Totals.
                        If groupBy <> GROUPBY_CLIENTPROJECT Then currCol += 1

                        If Not rollupToProject Then currCol += 2

                        If groupByStatus Then currCol += 1

                        If groupByPriority Then currCol += 1

                        If sort = 1 And Not rollupToProject Then currCol += 1
                    End If
                    slotCell = xl.addCell(rowCounter, currCol, u.OverrideBlank(items("Totals"), 0.0, "", 2), "0.0", False, False)
                    If includeDetail Then slotCell.FontBold = True
                    currCol = currCol + 1
                    slotCell = xl.addCell(rowCounter, currCol, u.OverrideBlank(items("PercentUtil"), 0.0, "", 2), "0.0", False, False)
                    If includeDetail Then slotCell.FontBold = True
                    currCol = currCol + 1
                    slotCell = xl.addCell(rowCounter, currCol, u.OverrideBlank(items("Remaining"), 0.0, "", 2), "0.0", False, False)
                    If includeDetail Then slotCell.FontBold = True
                    currCol = currCol + 1

                Else
                    xl.addCell(rowCounter, currCol, u.OverrideBlank(items("ProjectFullName")), False)
                    currCol = currCol + 1
                    xl.addCell(rowCounter, currCol, u.OverrideBlank(items("Comments")), False)
                    currCol = currCol + 1
                    xl.addCell(rowCounter, currCol, u.OverrideBlank(items("Totals"), 0.0, "", 2), "0.0", False, False)
                    currCol = currCol + 1
                End If
                ' When an entry has no "items" object every slot shows 0. The value is read with
                ' the same key as the header's dataField for that slot.
                For j As Integer = 1 To numPeriods
                    UserTotals = CType(items("items"), ASObject)
                    If UserTotals IsNot Nothing Then
                        slotVal = u.OverrideBlank(UserTotals(dataFields(j)), 0.0, "", 5)
                    Else
                        slotVal = 0
                    End If
                    ' Averages are collected only under group header rows; without grouping
                    ' groupSlotAvg is Nothing.
                    If groupBy > 0 AndAlso groupSlotAvg IsNot Nothing Then
                        groupSlotAvg.addItem(j, slotVal, isUser)
                    End If
                    slotCell = xl.addCell(rowCounter, j + currCol - 1, slotVal, "0.0", False, False)
                    If includeDetail Then slotCell.FontBold = True
                    ' UserKey defaults to 0 when blank, so such rows match block-out entries only
                    ' for key 0 or the all-users key -1.
                    setCellFillColor(slotCell, slotVal, maxHours, htBlockOut, dataFields(j), u.OverrideBlank(items("UserKey"), 0, ""))
                Next
                rowCounter = rowCounter + 1
                If includeDetail Then
                    tasks = CType(items("tasks"), Array)
                    ' sortDetail sorts the array in place and returns it. The change-detection
                    ' below relies on tasks with the same status, project or priority being next
                    ' to each other after sorting.
                    tasks = sortDetail(tasks, groupByStatus, groupByPriority, sort)
                    ' The "last" values hold the open group for each level; a label row and new
                    ' sum cells are added only when the current value differs from them.
                    Dim currProject, currProjectStatus, currPriority, currServiceCode, lastProject, lastProjectStatus, lastPriority As String
                    Dim taskTotalsVal As Double
                    currProject = ""
                    currProjectStatus = ""
                    currPriority = ""
                    currServiceCode = ""
                    lastProject = ""
                    lastProjectStatus = ""
                    lastPriority = ""

                    ' Reset for each user, so subtotal groups never span two users' task lists.
                    groupSum = Nothing
                    statusSum = Nothing
                    projectSum = Nothing
                    groupSlotSum = Nothing
                    statusSlotSum = Nothing
                    projectSlotSum = Nothing
                    For j As Integer = 0 To tasks.Length - 1
                        ' Detail cells start at column 2, after the blank column 0 and the Name
                        ' column.
                        currCol = 2
                        task = CType(tasks(j), ASObject)
                        ' Status grouping opens a bold status row whose totals and slot sums go
                        ' into projectSum and projectSlotSum; the previous status's sums are
                        ' completed first, so each status row covers only its own tasks.
                        If groupByStatus Then
                            currProjectStatus = u.OverrideBlank(task("ProjectStatus"))
                            If currProjectStatus <> lastProjectStatus Then
                                'End out the status group
                                If projectSum IsNot Nothing Then
                                    projectSum.complete()
                                End If
                                If projectSlotSum IsNot Nothing Then
                                    projectSlotSum.complete()
                                End If
                                slotCell = xl.addCell(rowCounter, currCol, currProjectStatus, False)
                                slotCell.FontBold = True
                                projectSum = xl.addSumCell(rowCounter, totalsColumn, "0.0", True)
                                projectSlotSum = New SlotSum(rowCounter, slotColumns, xl, True)
                                lastProjectStatus = currProjectStatus

                                rowCounter = rowCounter + 1
                            End If
                            currCol = currCol + 1
                        End If
                        ' Priority grouping nests two levels: a project row (groupSum,
                        ' groupSlotSum) and beneath it a priority row (statusSum, statusSlotSum).
                        If groupByPriority Then
                            currProject = u.OverrideBlank(task("ProjectFullName"))
                            currServiceCode = u.OverrideBlank(task("UserServiceName"))
                            If currProject <> lastProject Then
                                'End out the project group
                                If groupSum IsNot Nothing Then
                                    groupSum.complete()
                                End If
                                If groupSlotSum IsNot Nothing Then
                                    groupSlotSum.complete()
                                End If
                                slotCell = xl.addCell(rowCounter, currCol, currProject, False)
                                slotCell.FontBold = True
                                xl.setColumnWidth(currCol, 33)
                                groupSum = xl.addSumCell(rowCounter, totalsColumn, "0.0", True)
                                groupSlotSum = New SlotSum(rowCounter, slotColumns, xl, True)
                                lastProject = currProject
                                ' Clearing lastPriority forces a new priority row under each new
                                ' project, even when the priority name equals the last one under
                                ' the previous project.
                                lastPriority = ""

                                rowCounter = rowCounter + 1
                            End If
                            currCol = currCol + 1
                            currPriority = u.OverrideBlank(task("PriorityName"))
                            If currPriority <> lastPriority Then
                                'End out the priority group
                                If statusSum IsNot Nothing Then
                                    statusSum.complete()
                                End If
                                If statusSlotSum IsNot Nothing Then
                                    statusSlotSum.complete()
                                End If
                                slotCell = xl.addCell(rowCounter, currCol, currPriority, False)
                                slotCell.FontBold = True
                                xl.setColumnWidth(currCol, 33)
                                statusSum = xl.addSumCell(rowCounter, totalsColumn, "0.0", True)
                                statusSlotSum = New SlotSum(rowCounter, slotColumns, xl, True)
                                lastPriority = currPriority

                                rowCounter = rowCounter + 1
                            End If
                            currCol = currCol + 1
                        Else
                            currProject = u.OverrideBlank(task("ProjectFullName"))
                            currServiceCode = u.OverrideBlank(task("UserServiceName"))
                            ' With rollup a single non-bold row per project carries the sums of
                            ' all its tasks; the tasks themselves get no rows, except calendar
                            ' entries without a project, handled below.
                            If rollupToProject Then
                                If currProject <> lastProject Then
                                    'End out the project group
                                    If groupSum IsNot Nothing Then
                                        groupSum.complete()
                                    End If
                                    If groupSlotSum IsNot Nothing Then
                                        groupSlotSum.complete()
                                    End If
                                    xl.addCell(rowCounter, currCol, currProject, False)
                                    xl.setColumnWidth(currCol, 200)
                                    groupSum = xl.addSumCell(rowCounter, totalsColumn, "0.0", False)
                                    groupSlotSum = New SlotSum(rowCounter, slotColumns, xl, False)
                                    lastProject = currProject

                                    rowCounter = rowCounter + 1
                                    currCol = currCol + 1
                                End If
                            Else
                                ' Without rollup every task row repeats its project name, except
                                ' under client/project grouping where the group rows already show
                                ' it.
                                If groupBy <> GROUPBY_CLIENTPROJECT Then
                                    xl.addCell(rowCounter, currCol, currProject, False)
                                    xl.setColumnWidth(currCol, 200)
                                    currCol = currCol + 1
                                End If
                            End If
                        End If
                        currServiceCode = u.OverrideBlank(task("UserServiceName"))
                        taskTotalsVal = u.OverrideBlank(task("Totals"), 0.0, "", 2)
                        ' A task row is written when not rolling up, or for a tCalendar entry with
                        ' a blank ProjectFullName, which has no project row to be rolled into.
                        If Not rollupToProject Or (u.OverrideBlank(task("Entity")) = "tCalendar" And u.OverrideBlank(task("ProjectFullName"), "") = "") Then
                            xl.addCell(rowCounter, currCol, u.OverrideBlank(task("FormattedName")), False)
                            currCol = currCol + 1
                            If Not rollupToProject Then
                                xl.addCell(rowCounter, currCol, currServiceCode, False)
                                xl.setColumnWidth(currCol, 200)
                                currCol = currCol + 1
                            End If
                            ' Plan Complete appears only for flat sort; with platPrint the value
                            ' goes through u.FormatDate, otherwise the raw field value is written.
                            If sort = 1 Then
                                If platPrint Then
                                    xl.addCell(rowCounter, currCol, u.FormatDate(task("PlanComplete"), -1, 0), False)
                                Else
                                    xl.addCell(rowCounter, currCol, task("PlanComplete"))
                                End If
                                currCol = currCol + 1
                            End If
                            xl.addCell(rowCounter, currCol, taskTotalsVal, "0.0", False, False)
                        End If
                        ' Every open subtotal gets the task total, including rolled-up tasks whose
                        ' own rows are not written.
                        If groupSum IsNot Nothing Then
                            groupSum.add(taskTotalsVal)
                        End If
                        If statusSum IsNot Nothing Then
                            statusSum.add(taskTotalsVal)
                        End If
                        If projectSum IsNot Nothing Then
                            projectSum.add(taskTotalsVal)
                        End If
                        ' After the Totals cell, adding 3 steps past Totals, % Util and Remaining
                        ' to the first slot column, matching the header layout.
                        currCol = currCol + 3
                        For k As Integer = 1 To numPeriods
                            ' Each slot value goes to every open SlotSum whether or not the task
                            ' has its own row, so project rows under rollup show the full per-slot
                            ' hours.
                            slotVal = u.OverrideBlank(task(dataFields(k)), 0.0, "", 5)
                            If Not rollupToProject Or (u.OverrideBlank(task("Entity")) = "tCalendar" And u.OverrideBlank(task("ProjectFullName"), "") = "") Then
                                'Add slot val to cell
                                slotCell = xl.addCell(rowCounter, k + currCol - 1, slotVal, "0.0", False, False)
                                ' Detail cells are colored with the parent entry's UserKey, not
                                ' the task's, so block-outs apply to the user being listed.
                                setCellFillColor(slotCell, slotVal, maxHours, htBlockOut, dataFields(k), u.OverrideBlank(items("UserKey"), 0, ""))
                            End If
                            If groupSlotSum IsNot Nothing Then
                                groupSlotSum.add(k, slotVal)
                            End If
                            If statusSlotSum IsNot Nothing Then
                                statusSlotSum.add(k, slotVal)
                            End If
                            If projectSlotSum IsNot Nothing Then
                                projectSlotSum.add(k, slotVal)
                            End If
                        Next
                        ' Advances only when a task row was written, so rolled-up tasks take no
                        ' sheet rows.
                        If Not rollupToProject Or (u.OverrideBlank(task("Entity")) = "tCalendar" And u.OverrideBlank(task("ProjectFullName"), "") = "") Then
                            rowCounter = rowCounter + 1
                        End If


                    Next
                    ' Closes whatever groups are still open after this user's last task so their
                    ' formulas cover the final rows.
                    If groupSum IsNot Nothing Then
                        groupSum.complete()
                    End If
                    If statusSum IsNot Nothing Then
                        statusSum.complete()
                    End If
                    If projectSum IsNot Nothing Then
                        projectSum.complete()
                    End If
                    If groupSlotSum IsNot Nothing Then
                        groupSlotSum.complete()
                    End If
                    If statusSlotSum IsNot Nothing Then
                        statusSlotSum.complete()
                    End If
                    If projectSlotSum IsNot Nothing Then
                        projectSlotSum.complete()
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Merges extra task fields into every task in the tree; if either the group data or the
        ''' taskItems lookup is missing, nothing changes.
        ''' </summary>
        Private Sub loadTaskData(ByVal groupData As Array, ByVal taskItems As ASObject)
            If groupData Is Nothing Then Exit Sub
            If taskItems Is Nothing Then Exit Sub
            For Each item As ASObject In groupData
                setTaskItem(item, taskItems)
            Next
        End Sub
        ''' <summary>
        ''' For each task, looks up "T" &amp; TaskKey and "W" &amp; TimeKey in taskItems and merges
        ''' any entry found with the task, then recurses into children so every nesting level is
        ''' covered. A blank TaskKey becomes 0 and is looked up as "T0"; a blank TimeKey skips the
        ''' "W" lookup.
        ''' </summary>
        Private Sub setTaskItem(ByVal item As ASObject, ByVal taskItems As ASObject)
            If item("tasks") IsNot Nothing Then
                Dim taskKey As Long, timeKey As String
                For Each task As ASObject In item("tasks")
                    taskKey = u.OverrideBlank(task("TaskKey"), 0, "")
                    If taskItems("T" & taskKey.ToString) IsNot Nothing Then
                        u.mergeASObjects(CType(taskItems("T" & taskKey.ToString), ASObject), task)
                    End If
                    timeKey = u.OverrideBlank(task("TimeKey"))
                    If timeKey.Length > 0 Then
                        If taskItems("W" & timeKey) IsNot Nothing Then
                            u.mergeASObjects(CType(taskItems("W" & timeKey), ASObject), task)
                        End If
                    End If

                Next
            End If
            If item("children") IsNot Nothing Then
                For Each subitem As ASObject In item("children")
                    setTaskItem(subitem, taskItems)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Stores a composite "sortValue" string on each task and sorts with TaskComparer. Keys are
        ''' status, then priority (blank becomes 2), then either project name and zero-padded
        ''' project order, or PlanComplete ticks for flat sort, joined with "|".
        ''' </summary>
        Private Function sortDetail(ByVal tasks As Array, ByVal groupByStatus As Boolean, ByVal groupByPriority As Boolean, ByVal sort As Short) As Array
            Dim sortVal As String = ""
            Dim planComplete As String = ""
            For Each task As ASObject In tasks
                sortVal = ""
                If groupByStatus Then
                    sortVal = sortVal & u.OverrideBlank(task("ProjectStatus")) & "|"
                End If
                If groupByPriority Then
                    sortVal = sortVal & u.OverrideBlank(task("Priority"), 2, "") & "|"
                End If
                If sort = 0 Then
                    ' ProjectOrder is left-padded to five characters with zeros so that text
                    ' comparison follows numeric order: 7 becomes "00007" and sorts before
                    ' "00012". Longer values are not cut.
                    sortVal = sortVal & u.OverrideBlank(task("ProjectFullName")) & "|" & u.OverrideBlank(task("ProjectOrder")).PadLeft(5).Replace(" ", "0")

                Else
                    'Flat Sort uses a date value
                    planComplete = u.OverrideBlank(task("PlanComplete"))
                    If planComplete.Length > 0 Then
                        ' DateTime.Parse uses the current culture and throws on text it cannot
                        ' read. Tasks with no PlanComplete keep only their prefix, which is
                        ' shorter and sorts before dated tasks with the same prefix.
                        sortVal = sortVal & u.OverrideBlank(DateTime.Parse(planComplete).Ticks)
                    End If
                End If
                task("sortValue") = sortVal
            Next
            ' Array.Sort is not stable, so tasks with equal sort values can end up in any order
            ' relative to each other.
            Array.Sort(tasks, New TaskComparer())
            Return tasks
        End Function
        ''' <summary>
        ''' Applies the timesheet merge to each top-level group in place and returns the same array,
        ''' or Nothing when given Nothing.
        ''' </summary>
        Private Function updateDetailTasks(ByVal groupData As Array, ByVal numPeriods As Short, ByVal dataFields() As String) As Array
            If groupData Is Nothing Then Return groupData
            For i As Integer = 0 To groupData.Length - 1
                updateDetailTasksForGroup(groupData(i), numPeriods, dataFields)
            Next
            Return groupData
        End Function
        ''' <summary>
        ''' Recurses until it reaches rows without children; for such a row it splits the task list
        ''' into tTime entries and other entries. Hours of every timesheet whose TaskKey matches a
        ''' task are added into that task's slot fields, and the row's task list is then replaced by
        ''' the non-timesheet entries only.
        ''' </summary>
        Private Sub updateDetailTasksForGroup(ByVal groupRow As ASObject, ByVal numPeriods As Short, ByVal dataFields() As String)
            Dim subRows As Array = CType(groupRow("children"), Array)
            If subRows Is Nothing OrElse subRows.Length = 0 Then Return
            Dim tasks As New ArrayList
            Dim task As ASObject
            Dim timesheets As New ArrayList
            Dim timesheet As ASObject
            Dim taskItems As Array
            For i As Integer = 0 To subRows.Length - 1
                task = subRows(i)
                If task("children") IsNot Nothing Then
                    updateDetailTasksForGroup(task, numPeriods, dataFields)
                Else
                    'we have a working detail task check for timesheets
                    taskItems = CType(task("tasks"), Array)
                    ' The two lists are reused for every leaf row, so they are cleared first to
                    ' keep one row's entries out of the next.
                    tasks.Clear()
                    timesheets.Clear()
                    If Not taskItems Is Nothing AndAlso taskItems.Length > 0 Then
                        'Split tasks and timesheets into separate collections
                        For j As Integer = 0 To taskItems.Length - 1
                            Dim taskItem As ASObject = taskItems(j)
                            If taskItem("Entity") = "tTime" Then
                                timesheets.Add(taskItem)
                            Else
                                tasks.Add(taskItem)
                            End If
                        Next
                        'Add timesheet data to task for timesheets that have that taskkey
                        If timesheets.Count > 0 AndAlso tasks.Count > 0 Then
                            For j As Integer = 0 To tasks.Count - 1
                                task = tasks(j)
                                If task IsNot Nothing Then
                                    Dim taskKey As Long = u.OverrideBlank(task("TaskKey"), 0, "")
                                    For k As Integer = 0 To timesheets.Count - 1
                                        timesheet = timesheets(k)
                                        If timesheet IsNot Nothing Then
                                            If u.OverrideBlank(timesheet("TaskKey"), 0, "") = taskKey Then
                                                ' Runs from 0 but dataFields(0) is never set, so the
                                                ' Nothing test skips it. Example: a slot holding 4
                                                ' with two matching timesheets of 1.5 and 2 ends up
                                                ' at 7.5.
                                                For p As Integer = 0 To numPeriods
                                                    Dim fld As String = dataFields(p)
                                                    If fld IsNot Nothing Then
                                                        task(fld) = u.OverrideBlank(task(fld), 0.0, "", 2) + u.OverrideBlank(timesheet(fld), 0.0, "", 2)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' The new list holds only the non-timesheet entries, so merged
                            ' timesheets are not rendered again as separate task rows.
                            Dim updatedTasks As Array = tasks.ToArray
                            subRows(i)("tasks") = updatedTasks
                        End If

                    End If

                End If

            Next
        End Sub
        ''' <summary>
        ''' Colors one slot cell. Over maxHours: yellow when the block-out entry for this slot lists
        ''' the user, black with white text when it lists -1 (all users, which wins when both
        ''' match), otherwise red. At or under maxHours the same yellow and black apply, and
        ''' otherwise the cell is left as it is. Example: maxHours 8, value 9, slot blocked for this
        ''' user gives yellow rather than red.
        ''' </summary>
        Private Sub setCellFillColor(ByRef cell As Cells.DDCell, ByVal slotVal As Double, ByVal maxHours As Integer, ByRef htBlockOut As Hashtable, ByVal dataField As String, ByVal userKey As Long)
            ' -1 is the user key that marks a slot as blocked for everyone.
            Dim generalUser As Long = -1
            Dim isValid As Boolean
            If slotVal > maxHours Then
                If htBlockOut Is Nothing Then
                    cell.FillColor = Drawing.Color.Red
                ElseIf htBlockOut.Contains(dataField) Then
                    If htBlockOut(dataField) IsNot Nothing Then
                        isValid = False
                        ' userKey is a Long and buildBlockOutHash stores Long keys, so the boxed
                        ' values compare equal when the numbers match.
                        If htBlockOut(dataField).Contains(userKey) Then
                            If Not isValid Then isValid = True
                            cell.FillColor = Drawing.Color.Yellow
                        End If
                        If htBlockOut(dataField).Contains(generalUser) Then
                            If Not isValid Then isValid = True
                            cell.FillColor = Drawing.Color.Black
                            cell.ForeColor = Drawing.Color.White
                        End If
                        ' isValid records whether any block-out entry matched; if none did, the
                        ' over-maximum cell falls back to red.
                        If Not isValid Then
                            cell.FillColor = Drawing.Color.Red
                        End If
                    Else
                        cell.FillColor = Drawing.Color.Red
                    End If
                Else
                    cell.FillColor = Drawing.Color.Red
                End If
            Else
                ' With a Nothing table no block-out coloring applies and cells under the maximum
                ' keep their default look.
                If htBlockOut Is Nothing Then Return 'No blacked out slots
                If htBlockOut.Contains(dataField) Then
                    If htBlockOut(dataField) IsNot Nothing Then
                        If htBlockOut(dataField).Contains(userKey) Then
                            cell.FillColor = Drawing.Color.Yellow
                        End If
                        If htBlockOut(dataField).Contains(generalUser) Then
                            cell.FillColor = Drawing.Color.Black
                            cell.ForeColor = Drawing.Color.White
                        End If
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Gives a two-digit month or day for slot keys: 9 becomes "09" and 12 stays "12".
        ''' </summary>
        Public Function padZero(ByVal val As Short) As String
            If val < 10 Then
                Return "0" & val.ToString
            Else
                Return val.ToString
            End If
        End Function

        ''' <summary>
        ''' Turns the block-out keys "userKey|slotKey" into a table mapping each slot key to a
        ''' Hashtable of user keys; entry values are not read. Returns Nothing when no block-out
        ''' object is given, which setCellFillColor treats as no block-outs.
        ''' </summary>
        Private Function buildBlockOutHash(ByVal blockOut As ASObject, Optional ByVal platPrint As Boolean = False) As Hashtable
            If blockOut Is Nothing Then Return Nothing


            Dim htBlockOut As New Hashtable
            Dim users As Hashtable
            Dim o As Object
            Dim e As DictionaryEntry
            Dim key As String
            Dim sArray() As String
            Dim userKey As Long
            Dim hKey As String

            ' The ASObject is enumerated as a Hashtable, yielding DictionaryEntry items; a Nothing
            ' item becomes an empty entry whose blank key is skipped below.
            For Each o In CType(blockOut, Hashtable)
                If o Is Nothing Then
                    e = New DictionaryEntry
                Else
                    e = CType(o, DictionaryEntry)
                End If
                key = u.OverrideBlank(e.Key)
                If key.Length > 0 Then
                    sArray = key.Split("|")
                    ' Keys without exactly one "|" are ignored. A blank user part becomes user key
                    ' 0.
                    If sArray.Length = 2 Then
                        userKey = u.OverrideBlank(sArray(0), 0, "")
                        hKey = u.OverrideBlank(sArray(1))
                        ' Gets the same "Slot_" prefix that buildSheet adds to dataField keys
                        ' under platPrint, so both sides use the same keys.
                        If platPrint Then hKey = "Slot_" & hKey
                        If htBlockOut.Contains(hKey) Then
                            users = CType(htBlockOut(hKey), Hashtable)
                            ' Duplicate user keys for the same slot are added once; the user key
                            ' is stored as both key and value.
                            If Not users.Contains(userKey) Then
                                users.Add(userKey, userKey)
                            End If
                        Else
                            users = New Hashtable
                            users.Add(userKey, userKey)
                            htBlockOut(hKey) = users
                        End If
                    End If
                End If

            Next

            Return htBlockOut
        End Function

    End Class
End Namespace
