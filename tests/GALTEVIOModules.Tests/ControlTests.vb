Public Class ControlTests

    <Fact>
    Public Sub ErrorBox_ListsErrorsUnderThemeIcon_AndStaysEmptyWithout()
        Dim box As New ErrorBox()
        Dim sw As New StringWriter()
        box.RenderControl(New HtmlTextWriter(sw))
        Assert.Equal("", sw.ToString())

        box.Theme = 3
        box.AddError("Date is required")
        box.AddError("Amount must be a number")
        sw = New StringWriter()
        box.RenderControl(New HtmlTextWriter(sw))
        Dim html As String = sw.ToString()
        Assert.Contains("Date is required<br>Amount must be a number", html)
        Assert.Contains("src=""../images/3/error.png""", html)
    End Sub

End Class
