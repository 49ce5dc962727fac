Public Class GridTests

    ''' <summary>The grid's HTML, bound and rendered inside a request on 127.0.0.1.</summary>
    Private Shared Function Rendered(grid As DataGrid) As String
        ' InRequest sets HttpContext.Current only for this work, then clears it and puts back the
        ' configuration system.
        Return InRequest(Function()
                             Dim sw As New StringWriter()
                             ' The grid is bound before it renders, so its rows come from the
                             ' DataSource view.
                             grid.DataBind()
                             grid.RenderControl(New HtmlTextWriter(sw))
                             Return sw.ToString()
                         End Function)
    End Function

    ' The grid sorts its view, marks the sorted column, alternates the row classes, encodes text,
    ' formats numbers and writes the total row.
    <Fact>
    Public Sub DataGrid_RendersSortedRowsWithTotals()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim rows As New DataTable()
        rows.Columns.Add("Name", GetType(String))
        rows.Columns.Add("Amount", GetType(Double))
        rows.Rows.Add("A&B", 1.5)
        rows.Rows.Add("C", 2.25)
        ' A user session with no language strings loaded.
        Dim session As New GALTEVIO.Framework.DBSession()
        ' The session's private strings field gets a second, empty DBSession, so no language
        ' strings are loaded.
        GetType(GALTEVIO.Framework.DBSession).GetField("strings", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(session, New GALTEVIO.Framework.DBSession())

        ' Sorting on "Amount DESC" puts C (2.25) before A&B (1.5).
        Dim grid As New DataGrid With {.s = session, .DataSource = rows.DefaultView, .Sort = "Amount DESC", .ShowTotals = True}
        grid.AddDataItem(New DataItem With {.DataField = "Name", .HeaderText = "Name"})
        grid.AddDataItem(New DataItem With {.DataField = "Amount", .HeaderText = "Amount", .FormatString = "Number", .DecimalPlaces = 2, .ShowSubTotal = True, .Align = "right"})

        Dim html As String = Rendered(grid)

        ' The descending sort adds the sort_dn image after the Amount header.
        Assert.Contains("Amount&nbsp;<img align=absmiddle src=""../images/0/sort_dn.gif""></td>", html)
        ' Row classes alternate between list1 and list2, and "A&B" is encoded as A&amp;B. With two
        ' decimal places, 1.5 is written as 1.50, and the footer total is 1.5 + 2.25 = 3.75.
        Assert.EndsWith("</tr><tr><td height=""20"" class=""list1"">C</td>" & vbCrLf & "<td height=""20"" align=""right"" class=""list1"">2.25</td>" & vbCrLf &
                        "</tr><tr><td height=""20"" class=""list2"">A&amp;B</td>" & vbCrLf & "<td height=""20"" align=""right"" class=""list2"">1.50</td>" & vbCrLf &
                        "</tr><tr><td class=""listfooter"">&nbsp;</td>" & vbCrLf & "<td class=""listfooter"" align=""right"">3.75</td>" & vbCrLf & "</tr></table>", html)
    End Sub

    ' A summed column shown through DisplayText still adds its fields into the total row.
    <Fact>
    Public Sub DataGrid_TotalsSummedColumnShownAsText()
        Dim rows As New DataTable()
        rows.Columns.Add("Price", GetType(Double))
        rows.Columns.Add("Tax", GetType(Double))
        rows.Rows.Add(10, 2.5)
        rows.Rows.Add(4, 0.5)
        Dim session As New GALTEVIO.Framework.DBSession()
        GetType(GALTEVIO.Framework.DBSession).GetField("strings", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(session, New GALTEVIO.Framework.DBSession())

        Dim grid As New DataGrid With {.s = session, .DataSource = rows.DefaultView, .ShowTotals = True}
        ' "Price|Tax" names two fields. The total row sums both of them, although each row shows
        ' only "incl. tax".
        grid.AddDataItem(New DataItem With {.DataField = "Price|Tax", .HeaderText = "Gross", .DisplayText = "incl. tax", .ShowSubTotal = True})

        ' The footer total is 10 + 2.5 + 4 + 0.5 = 17.
        Assert.EndsWith("<td class=""listfooter"">17</td>" & vbCrLf & "</tr></table>", Rendered(grid))
    End Sub

End Class
