Public Class ExportTests

    ' No SQL Server runs here: the BACS export stops at its first database call (numbering the
    ' selected payments), reports that on the response and writes no file.
    <Fact>
    Public Sub Bacs_CreateFile_ReportsTheDatabaseFailureAndNamesNoFile()
        Dim bacs As New GALTEVIO.Modules.Purchasing.Bacs()
        bacs.isSynchronous = True
        Dim parms As New ASObject
        parms("GLAccountKey") = 7
        parms("CurrencyID") = "GBP"
        parms("ValueDate") = "2026-12-14"
        parms("SelectedKeys") = "3,4"
        Dim request As New ASObject
        request("parameters") = parms

        Dim response As ASObject = bacs.createFile(request)

        Dim errors As ArrayList = response("errors")
        Assert.Equal(1, errors.Count)
        Assert.Null(response("FileName"))
    End Sub

End Class
