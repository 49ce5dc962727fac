Public Class MediaBuyTests

    ' Reaches the internet buy's own line update (a Protected step of its save).
    Private Class SpreadingBuy
        Inherits IntBuy
        Public Sub New()
            MyBase.New(1, 1, Nothing)
        End Sub
        Public Sub Spread(ByVal request As POUpdateRequest, ByVal item As ASObject)
            customUpdateLine(request, item, "order")
        End Sub
    End Class

    ' A new internet buy line (no loaded flight dates) is spread over the calendar months of its flight
    ' by days, and the last month takes what rounding left, so the bucket rows add up to the line.
    <Fact>
    Public Sub IntBuy_NewLine_SpreadsAmountsOverTheFlightMonths()
        Dim item As New ASObject
        item("FlightStartDate") = #1/15/2026#
        item("FlightEndDate") = #3/10/2026#
        item("Quantity") = 100.0
        item("GrossAmount") = 1000.0
        item("TotalCost") = 850.0
        item("Commission") = 15.0
        Dim request As New POUpdateRequest(New ASObject)

        Call New SpreadingBuy().Spread(request, item)

        Assert.Equal(3, request.updatedLines.Count)
        Dim gross = request.updatedLines.Cast(Of ASObject).Select(Function(l) CDbl(l("GrossAmount"))).ToArray()
        Assert.Equal(314.81, gross(0), 2)
        Assert.Equal(1000.0, gross.Sum(), 6)
        Dim last As ASObject = request.updatedLines(2)
        Assert.Equal(#3/1/2026#, CDate(last("UserDate1")))
        Assert.Equal(#3/10/2026#, CDate(last("UserDate2")))
        Assert.Equal("order", last("LineType"))
    End Sub

    ' A DFA placement priced by CPM within one month becomes one order line: units at the rate per
    ' thousand, linked to the DFA order.
    <Fact>
    Public Sub DFA_SplitPlacement_OneMonthCpmGivesOneLine()
        Dim period As New Google.Api.Ads.Dfa.v1_19.PricingPeriod With {
            .startDate = #4/6/2026#, .endDate = #4/20/2026#, .units = 250000, .rateOrCost = 4.2}

        Dim lines As ArrayList = New DFA().SplitPlacement(period, "77", 1)

        Assert.Equal(1, lines.Count)
        Dim line As Hashtable = lines(0)
        Assert.Equal("DFA-77-0-0", line("PODLinkID"))
        Assert.Equal(1050D, CDec(line("TotalGross")))
        Assert.Equal(250000L, CLng(line("Quantity")))
    End Sub

End Class
