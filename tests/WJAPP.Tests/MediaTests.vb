''' <summary>Insertion and broadcast order notifications (InsertionOrder, BroadcastOrder).</summary>
Public Class MediaTests

    <Fact>
    Public Sub NotificationsTakeTheRecipientListTheClientSends()
        ' The one recipient was mailed before, so no mail is sent and the list comes back as given.
        Dim recipients As Object() = {New ASObject From {{"UserKey", 12}, {"Email", "jsmith@agency.example"}, {"NotificationSent", 1}}}
        Dim parameters As New ASObject From {{"PurchaseOrder", New ASObject From {{"PurchaseOrderKey", 40}, {"PurchaseOrderNumber", "IO-40"}}}, {"Recipients", recipients}}
        Dim request As New ASObject From {{"parameters", parameters}, {"authentication", ""}}
        Assert.Same(recipients, New WJAPP.Modules.Media.InsertionOrder With {.userKey = 7, .companyKey = 3, .isSynchronous = True}.sendNotifications(request)("recipients"))
        Assert.Same(recipients, New WJAPP.Modules.Media.BroadcastOrder With {.userKey = 7, .companyKey = 3, .isSynchronous = True}.sendNotifications(request)("recipients"))
    End Sub

End Class
