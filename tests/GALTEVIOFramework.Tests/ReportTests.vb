<Collection("web context")>
Public Class ReportTests

    <Fact>
    Public Sub ExcelBuilder_WritesCellsTotalsAndAverages()
        Dim xl As New ExcelBuilder()
        xl.init()
        xl.addCell(0, 0, "Project")
        xl.addCell(1, 0, 0.0)                       ' a zero stays blank
        xl.addCell(1, 1, 0.0, "0.00", True)         ' unless asked for
        Dim total As ExcelSum = xl.addSumCell(2, 0)
        total.add(2.5) : total.add(4)
        total.complete()
        Dim mean As ExcelAvg = xl.addAvgCell(2, 1)
        mean.addItem(2) : mean.addItem(4) : mean.addItem(9)
        mean.complete()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Try
            xl.save(file)
            Dim doc As New XmlDocument()
            doc.Load(file)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("ss", "urn:schemas-microsoft-com:office:spreadsheet")
            Dim cell = Function(row As Integer, col As Integer) doc.SelectSingleNode(String.Format("//ss:Row[@ss:Index='{0}']/ss:Cell[@ss:Index='{1}']", row, col), ns)
            Assert.Equal("Project", cell(1, 1).InnerText)
            Assert.Null(cell(2, 1).SelectSingleNode("ss:Data", ns))
            Assert.Equal("0", cell(2, 2).InnerText)
            Assert.Equal("6.5", cell(3, 1).InnerText)
            Assert.Equal("5", cell(3, 2).InnerText)
        Finally
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

    Private Shared Function ListingWhere(conditions As String) As Services
        Dim svc As New Services()
        svc.isSynchronous = True
        svc.initRequest(New ASObject From {{"parameters", New ASObject From {{"userName", "me"}}}})
        svc.permissions = New GALTEVIO.Framework.Rights(1, 1, False)
        svc.restrictWhereClause = ""
        Dim doc As New XmlDocument()
        doc.LoadXml("<listing><S7><prompts>" & conditions & "</prompts></S7></listing>")
        Dim setField = Sub(name As String, value As Object) GetType(Services).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(svc, value)
        setField("reportKey", 7L) : setField("rptConditions", doc.DocumentElement)
        setField("cfPrefix1", "CF_") : setField("cfEntity2", "") : setField("cfEntity3", "")
        GetType(Services).GetMethod("buildListingWhere", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(svc, Nothing)
        Return svc
    End Function

    <Fact>
    Public Sub ListingWhere_JoinsConditionsByConnectorAndParentheses_RefusesUnbalanced()
        Dim svc As Services = ListingWhere(
            "<condition columnName='Client' condition='1' parameter1='Acme' dataType='string' leftParenthesis='(' andOr='or'/>" &
            "<condition columnName='Amount' condition='3' parameter1='10' parameter2='20' dataType='numeric' rightParenthesis=')'/>" &
            "<condition columnName='Owner' condition='26' parameter1='a|b' dataType='string'/>" &
            "<condition columnName='Notes' condition='13' parameter1='' dataType='string'/>")
        Dim sqlWhere = GetType(Services).GetField("sqlWhere", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.Equal(" where  ([Client] = 'Acme' or [Amount] BETWEEN 10 AND 20) and [Owner] IN ('a', 'b')" & vbCrLf, sqlWhere.GetValue(svc).ToString())
        Assert.False(svc.response.ContainsKey("errors"))

        Dim bad As Services = ListingWhere("<condition columnName='Client' condition='1' parameter1='Acme' dataType='string' leftParenthesis='((' rightParenthesis=')'/>")
        Assert.Contains("errors in your filter", CStr(CType(CType(bad.response("errors"), ArrayList)(0), ASObject)("message")))
    End Sub

End Class
