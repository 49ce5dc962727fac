''' <summary>
''' Checks WJsonSerializer both ways. Parsed arrays keep nested objects, return integral numbers as
''' Long and keep both elements of a date array. A Decimal field is written with a point while the
''' thread culture is de-DE, whose decimal separator is a comma.
''' </summary>
Public Class SerializerTests

    <Fact>
    Public Sub JsonKeepsNestedObjectsDatesAndInvariantNumbers()
        Dim ser As New ObtaVia.WJsonSerializer
        Dim rows As Array = ser.DeserializeArray("[{""name"":""a"",""owner"":{""id"":1}},{""name"":""b""}]")
        Assert.Equal(2, rows.Length)
        Assert.Equal("a", rows(0)("name"))
        Assert.Equal(1L, rows(0)("owner")("id"))
        Assert.Equal("b", rows(1)("name"))

        Dim dates As Array = ser.DeserializeObject("{""due"":[""2024-03-05T14:30:00"",""2024-04-01T00:00:00""]}")("due")
        Assert.Equal(2, dates.Length)

        Dim table As New System.Data.DataTable
        table.Columns.Add("Rate", GetType(Decimal))
        table.Rows.Add(1.5D)
        Dim culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal("Rate=1.5", ser.SerializeField(table.Rows(0), "Rate"))
        Finally
            ' Restored in Finally so that a failed assertion does not leave the German culture on
            ' the test thread.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
