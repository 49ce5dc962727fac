''' <summary>The list editors' CSV export, the import's file parser (Admin/ImportX) and an imported address's company.</summary>
Public Class ImportTests

    ''' <summary>ImportX with access to its CSV export.</summary>
    Private Class Exporter
        Inherits WJAPP.Admin.ImportX
        Public Function Csv(table As DataTable, headers As String) As String
            ' The builder starts with the header line. Each row is then appended and ended with
            ' Environment.NewLine, as the expected text shows.
            Return generateExportCsv(table, New System.Text.StringBuilder(headers))
        End Function
    End Class

    <Fact>
    Public Sub ExportDoublesQuotesInsideTextValues()
        Dim table As New DataTable()
        table.Columns.Add("Name", GetType(String))
        table.Columns.Add("Rate", GetType(Decimal))
        table.Rows.Add("Monitor 27"" wide", 12.5D)
        ' A text value is quoted and its inner quote doubled; the Decimal 12.5 is written without
        ' quotes.
        Assert.Equal("Name,Rate" & Environment.NewLine & """Monitor 27"""" wide"",12.5" & Environment.NewLine, New Exporter().Csv(table, "Name,Rate"))
    End Sub

    ''' <summary>Parses CSV text with a header line through the import's parser; returns the rows' field values.</summary>
    Private Shared Function Parse(text As String) As DataTable
        ' Parse is a non-public type nested in ImportX, so it is built and driven by reflection.
        ' setupTable must read the header from the reader before addData reads the remaining lines
        ' from that same reader.
        Dim parserType = GetType(WJAPP.Admin.ImportX).GetNestedType("Parse", Reflection.BindingFlags.NonPublic)
        Dim parser = Activator.CreateInstance(parserType, True)
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        ' The flag is the string "true", not a Boolean; it makes the first line the column names.
        parserType.GetField("inclFieldNames", flags).SetValue(parser, "true")
        ' An empty import map is given so that the parser has a map to read.
        parserType.GetField("importMap", flags).SetValue(parser, New Object() {})
        Using reader As New StreamReader(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(text)))
            parserType.GetMethod("setupTable", flags).Invoke(parser, New Object() {reader})
            parserType.GetMethod("addData", flags).Invoke(parser, New Object() {reader})
        End Using
        ' dtData holds the rows that addData parsed.
        Return CType(parserType.GetField("dtData", flags).GetValue(parser), DataTable)
    End Function

    <Fact>
    Public Sub ImportKeepsQuotesInsideMarkupTagsOfPlainAndQuotedFields()
        Dim rows = Parse("Key,Note" & vbCrLf &
                         "1,see <img alt=""5""> here" & vbCrLf &
                         "2,""<a href=""""x,y"""">l</a>""" & vbCrLf)
        ' In a plain field the quotes inside the tag are kept as they are.
        Assert.Equal("see <img alt=""5""> here", rows.Rows(0)(2))
        ' In a quoted field the doubled quotes become single, and the comma inside the tag does
        ' not split the field.
        Assert.Equal("<a href=""x,y"">l</a>", rows.Rows(1)(2))
    End Sub

    <Fact>
    Public Sub AddressRowKeepsItsCompanyKeyWhenItsCompanyNameMatchesNone()
        Dim row As New ASObject From {{"CompanyKey", "12"}, {"CompanyName", "Acme Printing"}, {"AddressName", "Main"}}
        ' CompanyKey arrives as the text "12" beside a company name.
        Dim validation As New Validation(New WJAPP.Modules.CM.Address, New Hashtable, row, 0, New DBSession)
        Assert.True(New WJAPP.Modules.CM.Address().prepImport(validation))
        ' The name matches no company, so the given key is kept, now as the Long 12.
        Assert.Equal(12L, row("CompanyKey"))
    End Sub

End Class
