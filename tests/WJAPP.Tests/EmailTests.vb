''' <summary>EmailBase, the base of every e-mail design page: its HTML building blocks and the |nnnnn|text| translation tokens its Render replaces.</summary>
Public Class EmailTests

    ''' <summary>A design page as the e-mail pages are: it inherits EmailBase and builds its body with the base's helpers.</summary>
    Private Class DesignPage
        Inherits WJAPP.EmailBase
        ''' <summary>
        ''' The HTML goes in as a child control and the base's Render writes to a string, so the
        ''' result shows what Render does to the tokens.
        ''' </summary>
        Public Function RenderBody(html As String) As String
            Controls.Add(New LiteralControl(html))
            Dim sw As New StringWriter
            Render(New HtmlTextWriter(sw))
            Return sw.ToString
        End Function
        Public Function Field(label As String, value As String, Optional supressIfBlank As Boolean = False) As String
            Return labelAndValue(label, value, supressIfBlank)
        End Function
        Public Function NestedSections() As String
            ' Two begins and then two ends. The first begin opens level 1 with a heading and the
            ' second opens level 2 without one, so the end markers come out as level 2 and then
            ' level 1.
            Return beginSection("Heading") & beginSection() & endSection() & endSection()
        End Function
        Public Function RecordFields(item As ASObject) As String
            ' Values are read from the item by key; Address2 and Address3 are absent in the test's
            ' item.
            Return dataField("Project", "ProjectName", dataItem:=item) & addressField("Address", "Address1", "Address2", "Address3", "City", "State", "PostalCode", dataItem:=item)
        End Function
    End Class

    <Fact>
    Public Sub RenderReplacesTranslationTokensWithTheirEnglishText()
        ' In |36816|Calendar Event Update: | the bars and number are dropped and only the text is
        ' kept, and |0|Task | gives "Task ". The trailing " a|b" has no number, so it stays as
        ' written.
        Dim html = New DesignPage().RenderBody("<h4>|36816|Calendar Event Update: |</h4><p>|0|Task | a|b</p>")
        Assert.Equal("<h4>Calendar Event Update: </h4><p>Task  a|b</p>", html)
    End Sub

    <Fact>
    Public Sub LabelAndValueBreaksPlainLinesKeepsMarkupAndSuppressesBlanks()
        Dim page As New DesignPage
        ' In a plain value, CRLF becomes <br>. A value that already holds markup keeps its own
        ' break, and a blank value with suppression gives an empty string instead of a row.
        Dim plain = page.Field("Project", "Line1" & vbCrLf & "Line2")
        Assert.Contains(">Project</td>", plain)
        Assert.Contains(">Line1<br>Line2</td>", plain)
        Assert.StartsWith("<tr><td>", plain)

        Assert.Contains(">A<br/>" & vbLf & "B</td>", page.Field("", "A<br/>" & vbLf & "B"))
        Assert.Equal("", page.Field("Notes", "   ", True))
    End Sub

    <Fact>
    Public Sub RecordValuesShowAsTypedAndAddressesKeepTheirLineBreaks()
        Dim item As New ASObject From {{"ProjectName", "Logo <final>"}, {"Address1", "Unit <4>"}, {"City", "Springfield"}, {"State", "IL"}, {"PostalCode", "62701"}}
        Dim html = New DesignPage().RecordFields(item)
        ' Record values are HTML-encoded, so < and > come out as entities.
        Assert.Contains(">Logo &lt;final&gt;</td>", html)
        ' The address lines are joined with <br>, with City, State PostalCode on one line, and the
        ' absent Address2 and Address3 leave no empty line.
        Assert.Contains(">Unit &lt;4&gt;<br>Springfield, IL 62701</td>", html)
    End Sub

    <Fact>
    Public Sub SectionsNumberTheirLevelsAndCloseInReverse()
        Dim html = New DesignPage().NestedSections()
        Assert.EndsWith("<!-- End Section level: 2--></table></td></tr></table></td></tr><!-- End Section level: 1-->", html)
        Assert.Contains("<b>Heading</b>", html)
    End Sub

End Class
