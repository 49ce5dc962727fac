' Turns a profit-and-loss tree of ASObject nodes into a DataTable of string columns, and adds
' search parameters for trial balance, balance sheet and P&L requests. Each build function creates
' the NodeKey, Parent and Type columns plus one column per definition, then writes a header row of
' labels. It then passes each top-level node to getNode, which walks the children before writing
' the node itself. When search fields hold several names separated by pipes, getClassKeys and
' getGLCompanyKeys look each name up and join the keys they find with commas.
Imports WJFramework = GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Partial Public Class Reports
        Inherits APIBase


#Region "Report Constants"

#End Region


#Region "Functions"


        ''' <summary>
        ''' Adds one row per node to dt in post-order, so every row comes after the rows of all its
        ''' descendants, and returns the same table. The columns it writes depend on runMode and
        ''' must already exist in dt; a missing column makes the DataRow indexer throw.
        ''' </summary>
        Private Function getNode(ByVal dt As DataTable, ByVal dataNode As ASObject, ByVal runMode As Integer, ByVal numColumns As Integer, Optional ByVal parent As String = "", Optional ByVal sumSubTotals As Boolean = False, Optional ByVal includeYTD As Boolean = False) As DataTable
            Dim dr As DataRow

            ' A node with no children, or an empty list, skips the recursion and only adds its own
            ' row.
            If dataNode("children") IsNot Nothing Then
                If dataNode("children").Count > 0 Then
                    For Each child As ASObject In dataNode("children")
                        ' The parent link holds this node's label, not its nodeKey, so duplicate
                        ' labels cannot be told apart through Parent. The return value is ignored
                        ' because the child rows go straight into dt.
                        getNode(dt, child, runMode, numColumns, dataNode("label"), sumSubTotals, includeYTD)
                    Next
                End If
            End If

            dr = dt.NewRow()
            dr("NodeKey") = dataNode("nodeKey")
            dr("Parent") = parent
            ' The category check is made before the total check, so a node with both flags becomes
            ' Summary.
            If u.OverrideBlank(dataNode("category"), False, "") Then
                dr("Type") = "Summary"
            Else
                If u.OverrideBlank(dataNode("total"), False, "") Then
                    dr("Type") = "Total"
                Else
                    dr("Type") = "Detail"
                End If
            End If

            ' Mode 1 without YTD fills only amount1 and pct1. Setting includeYTD switches mode 1
            ' to the two-column comparative layout below.
            dr("label") = dataNode("label")
            'single or comparative
            If runMode = 1 And Not includeYTD Then
                If u.OverrideBlank(dataNode("category"), False, "") Then
                    ' Category nodes read the categoryTotal and categoryPct keys instead of amount
                    ' and pct. Amounts are rounded to two places with Decimal midpoint-to-even
                    ' rounding, so 2.345 becomes 2.34, while percentages are copied unrounded.
                    dr("amount1") = Math.Round(Convert.ToDecimal(dataNode("categoryTotal1")), 2)
                    dr("pct1") = dataNode("categoryPct1")
                Else
                    dr("amount1") = Math.Round(Convert.ToDecimal(dataNode("amount1")), 2)
                    dr("pct1") = dataNode("pct1")
                End If

            ElseIf runMode = 2 Or (runMode = 1 And includeYTD) Then
                If u.OverrideBlank(dataNode("category"), False, "") Then
                    dr("amount1") = Math.Round(Convert.ToDecimal(dataNode("categoryTotal1")), 2)
                    dr("pct1") = dataNode("categoryPct1")
                    dr("amount2") = Math.Round(Convert.ToDecimal(dataNode("categoryTotal2")), 2)
                    dr("pct2") = dataNode("categoryPct2")
                    dr("diff") = Math.Round(Convert.ToDecimal(dataNode("categoryDiff")), 2)
                    dr("diffPct") = dataNode("categoryDiffPct")
                Else
                    dr("amount1") = Math.Round(Convert.ToDecimal(dataNode("amount1")), 2)
                    dr("pct1") = dataNode("pct1")
                    dr("amount2") = Math.Round(Convert.ToDecimal(dataNode("amount2")), 2)
                    dr("pct2") = dataNode("pct2")
                    ' Here a blank detail diff or diffPct falls back to 0 before conversion. Mode
                    ' 4 further down converts diff directly, with no fallback.
                    dr("diff") = Math.Round(Convert.ToDecimal(u.OverrideBlank(dataNode("diff"), 0L, "")), 2)
                    dr("diffPct") = u.OverrideBlank(dataNode("diffPct"), 0L, "")
                End If

            ElseIf runMode = 3 Then
                'monthly
                For i As Integer = 1 To numColumns
                    ' Writes amount1 through amountN for N = numColumns, so numColumns must not
                    ' exceed the number of amount columns the table defines.
                    If u.OverrideBlank(dataNode("category"), False, "") Then
                        dr("amount" & i) = Math.Round(Convert.ToDecimal(dataNode("categoryTotal" & i)), 2)
                        dr("pct" & i) = dataNode("categoryPct" & i)
                    Else
                        dr("amount" & i) = Math.Round(Convert.ToDecimal(dataNode("amount" & i)), 2)
                        dr("pct" & i) = dataNode("pct" & i)
                    End If

                Next

            ElseIf runMode = 4 Then
                'both
                If u.OverrideBlank(dataNode("category"), False, "") Then
                    dr("amount1") = Math.Round(Convert.ToDecimal(dataNode("categoryTotal1")), 2)
                    dr("pct1") = dataNode("categoryPct1")
                    dr("amount2") = Math.Round(Convert.ToDecimal(dataNode("categoryTotal2")), 2)
                    dr("pct2") = dataNode("categoryPct2")
                    dr("diff") = Math.Round(Convert.ToDecimal(dataNode("categoryDiff")), 2)
                    dr("diffPct") = dataNode("categoryDiffPct")
                Else
                    dr("amount1") = Math.Round(Convert.ToDecimal(dataNode("amount1")), 2)
                    dr("pct1") = dataNode("pct1")
                    dr("amount2") = Math.Round(Convert.ToDecimal(dataNode("amount2")), 2)
                    dr("pct2") = dataNode("pct2")
                    dr("diff") = Math.Round(Convert.ToDecimal(dataNode("diff")), 2)
                    dr("diffPct") = dataNode("diffPct")
                End If
            ElseIf runMode = 6 Then
                'vs Budget
                For i As Integer = 1 To numColumns
                    If u.OverrideBlank(dataNode("category"), False, "") Then
                        dr("amount" & i) = Math.Round(Convert.ToDecimal(dataNode("categoryTotal" & i)), 2)
                        ' Budget values sit twelve keys after the actuals. Because + binds tighter
                        ' than &, i = 3 reads "categoryTotal15" into budget3. Budgets are not
                        ' rounded.
                        dr("budget" & i) = dataNode("categoryTotal" & i + 12)
                        dr("diff" & i) = Math.Round(Convert.ToDecimal(dataNode("categoryDiff" & i)), 2)
                    Else
                        dr("amount" & i) = Math.Round(Convert.ToDecimal(dataNode("amount" & i)), 2)
                        dr("budget" & i) = dataNode("amount" & i + 12)
                        dr("diff" & i) = Math.Round(Convert.ToDecimal(dataNode("diff" & i)), 2)
                    End If
                Next
            End If

            ' The row is added only after every field is set. An unknown runMode still adds a row,
            ' holding only the key, parent, type and label.
            dt.Rows.Add(dr)

            Return dt

        End Function

        ''' <summary>
        ''' Builds the client P&amp;L table. In mode 6, amount fields numbered above 12 are renamed
        ''' to budget columns so they match the keys getNode writes.
        ''' </summary>
        Private Function buildClientPAndLDetailDataTable(ByVal columnDefinitions As ArrayList, ByVal PLTree As System.Array, ByVal numColumns As Integer, ByVal runMode As Integer, ByVal sumSubTotals As Boolean) As DataTable
            Dim dt As New DataTable
            Dim hDr As DataRow
            Dim itemIndex As Integer
            dt.Columns.Add("NodeKey", Type.GetType("System.String"))
            dt.Columns.Add("Parent", Type.GetType("System.String"))
            dt.Columns.Add("Type", Type.GetType("System.String"))


            For Each columnDef As ASObject In columnDefinitions
                'for any column key and compare column change the name appropriately
                If runMode = 6 And Strings.Left(columnDef("field"), 6) = "amount" Then
                    Dim record As Int16 = 0
                    record = System.Convert.ToInt16(Right(columnDef("field"), columnDef.Item("field").Length - 6))
                    If record > 12 Then
                        dt.Columns.Add("budget" & (record - 12), Type.GetType("System.String"))
                    Else
                        dt.Columns.Add(columnDef("field"), Type.GetType("System.String"))
                    End If
                Else
                    dt.Columns.Add(columnDef("field"), Type.GetType("System.String"))
                End If

            Next

            ' The header row lives inside the table as its first row, so anyone reading the table
            ' must treat row 0 as labels, not data.
            hDr = dt.NewRow()
            hDr("NodeKey") = "NodeKey"
            hDr("Parent") = "Parent"
            hDr("Type") = "Type"

            ' Applies the same renaming as the column loop so each label lands in the renamed
            ' column. The two loops must stay in step.
            For Each columnDef As ASObject In columnDefinitions
                If runMode = 6 And Strings.Left(columnDef("field"), 6) = "amount" Then
                    Dim record As Int16 = 0
                    record = System.Convert.ToInt16(Right(columnDef("field"), columnDef.Item("field").Length - 6))
                    If record > 12 Then
                        hDr("budget" & (record - 12)) = columnDef("label")
                    Else
                        hDr(columnDef("field")) = columnDef("label")
                    End If
                Else
                    hDr(columnDef("field")) = columnDef("label")
                End If
            Next


            dt.Rows.Add(hDr)

            itemIndex = 0
            For Each item As ASObject In PLTree
                ' includeYTD is not passed, so it stays False for client reports, and top-level
                ' nodes get an empty Parent.
                dt = getNode(dt, item, runMode, numColumns, "", sumSubTotals)
                itemIndex += 1
            Next

            Return dt

        End Function

        ''' <summary>
        ''' Builds the project P&amp;L table. Unlike the client version it does no budget renaming
        ''' and passes includeYTD through to getNode.
        ''' </summary>
        Private Function buildProjectPAndLDetailDataTable(ByVal columnDefinitions As ArrayList, ByVal PLTree As System.Array, ByVal numColumns As Integer, ByVal runMode As Integer, ByVal sumSubTotals As Boolean, ByVal includeYTD As Boolean) As DataTable
            Dim dt As New DataTable
            Dim hDr As DataRow
            Dim itemIndex As Integer
            dt.Columns.Add("NodeKey", Type.GetType("System.String"))
            dt.Columns.Add("Parent", Type.GetType("System.String"))
            dt.Columns.Add("Type", Type.GetType("System.String"))


            For Each columnDef As ASObject In columnDefinitions
                dt.Columns.Add(columnDef("field"), Type.GetType("System.String"))
            Next

            hDr = dt.NewRow()
            hDr("NodeKey") = "NodeKey"
            hDr("Parent") = "Parent"
            hDr("Type") = "Type"

            For Each columnDef As ASObject In columnDefinitions
                hDr(columnDef("field")) = columnDef("label")
            Next
            dt.Rows.Add(hDr)

            itemIndex = 0
            For Each item As ASObject In PLTree
                dt = getNode(dt, item, runMode, numColumns, "", sumSubTotals, includeYTD)
                itemIndex += 1
            Next

            Return dt

        End Function

        ''' <summary>
        ''' Adds request parameters that depend on the report id. An id that matches none of the
        ''' three cases adds nothing.
        ''' </summary>
        Private Sub addSearchDisplayOptions(ByVal rptId As String, ByVal rpt As WJFramework.RemoteObjectRequest, ByVal item As ASObject)
            Select Case rptId
                Case TrialBalance
                    rpt.addParam("AsOfDate", u.OverrideBlank(item("asOfDate")))
                    ' The company and class fields hold pipe-separated names, which are turned
                    ' into comma-separated keys before they are sent.
                    rpt.addParam("GLCompanyKeys", getGLCompanyKeys(u.OverrideBlank(item("glCompanies"))))
                    rpt.addParam("ClassKeys", getClassKeys(u.OverrideBlank(item("class"))))
                    rpt.addParam("IsPlatinum", True)
                    rpt.addParam("RevalueRates", New Object() {})
                Case BalanceSheet
                    rpt.addParam("BalanceDate", u.OverrideBlank(item("balanceDate")))
                    rpt.addParam("RevalueRates", New Object() {})
                    rpt.addParam("RunMode", 1)
                Case ProfitAndLoss
                    rpt.addParam("StartDate", u.OverrideBlank(item("startDate")))
                    rpt.addParam("EndDate", u.OverrideBlank(item("endDate")))
                    ' The same start and end dates are sent both as the range and as the
                    ' single-period dates.
                    rpt.addParam("Range", 1)
                    rpt.addParam("SingleStartDate", u.OverrideBlank(item("startDate")))
                    rpt.addParam("SingleEndDate", u.OverrideBlank(item("endDate")))
                    rpt.addParam("RevalueRates", New Object() {})
            End Select

        End Sub

        ''' <summary>
        ''' Splits the names on '|' and looks up each one. Keys for found names are joined with
        ''' commas, and names that are not found are skipped without leaving an empty slot. For
        ''' example, "A|B|C" with B missing gives "k1,k3". An empty input still splits into one
        ''' empty name and does one lookup.
        ''' </summary>
        Private Function getClassKeys(ByVal val As String) As String
            Dim classNameArray As Array = val.Split("|"c)
            Dim classKeys As String = ""
            Dim i As Integer
            Dim dr As DataRow

            For i = 0 To classNameArray.Length - 1
                ' Called at the start of each pass, before this name's two parameters are added.
                d.RemoveParameters(False)
                d.AddParameter("CompanyKey", companyKey, 0, 0)
                d.AddParameter("ClassName", classNameArray(i), 0, 0)
                dr = d.ExecuteDataRow("sptClassGetByName")
                ' dr is read only when the lookup populated a row. The first key found goes in
                ' without a leading comma.
                If d.Populated Then
                    If classKeys <> "" Then
                        classKeys = classKeys & ","
                    End If
                    classKeys = classKeys & dr("ClassKey")
                End If
            Next

            Return classKeys

        End Function
        ''' <summary>
        ''' Follows the same split, lookup and join pattern as getClassKeys, but for GL company
        ''' names and GLCompanyKey values.
        ''' </summary>
        Private Function getGLCompanyKeys(ByVal val As String) As String
            Dim GLCompanyNameArray As Array = val.Split("|"c)
            Dim GLCompanyKeys As String = ""
            Dim i As Integer
            Dim dr As DataRow

            For i = 0 To GLCompanyNameArray.Length - 1
                d.RemoveParameters(False)
                d.AddParameter("CompanyKey", companyKey, 0, 0)
                d.AddParameter("GLCompanyName", GLCompanyNameArray(i), 0, 0)
                dr = d.ExecuteDataRow("sptGLCompanyGetByGLCompanyName")
                If d.Populated Then
                    If GLCompanyKeys <> "" Then
                        GLCompanyKeys = GLCompanyKeys & ","
                    End If
                    GLCompanyKeys = GLCompanyKeys & dr("GLCompanyKey")
                End If
            Next

            Return GLCompanyKeys

        End Function


#End Region

    End Class
End Namespace
