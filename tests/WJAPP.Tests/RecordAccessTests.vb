''' <summary>Changes to records of another user or company (SocialMedia, Plan, ToDo) asked by a user without the right they need.</summary>
Public Class RecordAccessTests

    <Fact>
    Public Sub ContactSocialMediaEditTakesTheOwnerFromTheContactNotTheRequest()
        ' User 7 may use contacts but not edit others'; contact 12 is not theirs, though the request names 7 as owner.
        Dim rights = Without("editOtherContacts")
        CType(GetType(Rights).GetField("right", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(rights), ASObject)("useContacts") = True
        Dim handler As New WJAPP.Modules.CM.SocialMedia With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = rights}
        Dim parameters As New ASObject From {{"contactKey", 12}, {"ownerKey", 7}, {"socialMediaKey", 0}, {"Entity", "tUser"}, {"EntityKey", 12}, {"SocialMediaSiteID", "twitter"}, {"SocialMediaUserID", "jsmith"}}
        Assert.True(CBool(handler.updateData(Request(parameters))("accessDenied")))
    End Sub

    <Fact>
    Public Sub MediaPlanIsNotDeletedWithoutThePlanEditRight()
        Dim handler As New WJAPP.Modules.Media.Plan With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("media_editplan")}
        Assert.True(CBool(handler.deleteData(Request(New ASObject From {{"MediaPlanKey", 40}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub ToDoGridChangesToSeveralNeedTheToDoEditRight()
        Dim handler As New WJAPP.Modules.Project.ToDo With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("prjEditToDos")}
        Dim options As New ASObject From {{"changeDescription", True}, {"Notes", "Call the printer"}}
        Dim parameters As New ASObject From {{"columns", "Notes"}, {"selectedKeys", "12,13"}, {"options", options}, {"validUpdateProjectKeys", ""}, {"validTaskChangeKeys", ""}}
        Assert.True(CBool(handler.updateFromGridMultiple(Request(parameters))("accessDenied")))
    End Sub

End Class
