''' <summary>Changes to records of another user or company (SocialMedia, Contact, Plan, ToDo, Request, file server) asked by a user without the right they need.</summary>
Public Class RecordAccessTests

    <Fact>
    Public Sub ContactSocialMediaEditTakesTheOwnerFromTheContactNotTheRequest()
        ' User 7 may use contacts but not edit others'; contact 12 is not theirs, though the request names 7 as owner.
        Dim rights = Without("editOtherContacts")
        ' Without only turns rights off, so useContacts is set True in the same private cache.
        ' This leaves the contact's ownership as the one thing that can refuse the edit.
        CType(GetType(Rights).GetField("right", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(rights), ASObject)("useContacts") = True
        Dim handler As New WJAPP.Modules.CM.SocialMedia With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = rights}
        ' ownerKey 7 is the caller's own key, sent for contact 12. The edit is still refused, so
        ' this key is not what decides who owns the contact.
        Dim parameters As New ASObject From {{"contactKey", 12}, {"ownerKey", 7}, {"socialMediaKey", 0}, {"Entity", "tUser"}, {"EntityKey", 12}, {"SocialMediaSiteID", "twitter"}, {"SocialMediaUserID", "jsmith"}}
        ' A refusal shows as a true accessDenied in the response.
        Assert.True(CBool(handler.updateData(Request(parameters))("accessDenied")))
    End Sub

    <Fact>
    Public Sub ContactEditTakesTheOwnerFromTheContactNotTheRequest()
        ' As above, for the contact itself: the request names user 7 as owner of contact 12.
        Dim rights = Without("editOtherContacts")
        ' As above, only editOtherContacts is off and useContacts is forced on.
        CType(GetType(Rights).GetField("right", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(rights), ASObject)("useContacts") = True
        Dim handler As New WJAPP.Modules.CM.Contact With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = rights}
        ' OwnerKey 7 is given for user 12's contact; the update must be refused all the same.
        Dim contactData As New ASObject From {{"UserKey", 12}, {"OwnerKey", 7}, {"FirstName", "John"}, {"LastName", "Smith"}}
        Assert.True(CBool(handler.updateData(Request(New ASObject From {{"contactData", contactData}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub MediaPlanIsNotDeletedWithoutThePlanEditRight()
        Dim handler As New WJAPP.Modules.Media.Plan With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("media_editplan")}
        ' Without media_editplan, deleting plan 40 is refused.
        Assert.True(CBool(handler.deleteData(Request(New ASObject From {{"MediaPlanKey", 40}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub MediaPlansAreNotChangedTogetherWithoutThePlanEditRight()
        Dim handler As New WJAPP.Modules.Media.Plan With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("media_editplan")}
        ' A real change is asked for (a new description), so the refusal comes from the missing
        ' right and not from an empty request.
        Dim options As New ASObject From {{"changeDescription", True}, {"Description", "Spring radio"}, {"changeActive", False}}
        Assert.True(CBool(handler.updateMultiple(Request(New ASObject From {{"keys", "40,41"}, {"options", options}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub ToDoGridChangesToSeveralNeedTheToDoEditRight()
        Dim handler As New WJAPP.Modules.Project.ToDo With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("prjEditToDos")}
        Dim options As New ASObject From {{"changeDescription", True}, {"Notes", "Call the printer"}}
        ' Two to-dos, 12 and 13, have only Notes changed from the grid.
        Dim parameters As New ASObject From {{"columns", "Notes"}, {"selectedKeys", "12,13"}, {"options", options}, {"validUpdateProjectKeys", ""}, {"validTaskChangeKeys", ""}}
        Assert.True(CBool(handler.updateFromGridMultiple(Request(parameters))("accessDenied")))
    End Sub

    <Fact>
    Public Sub ToDoReassignNeedsTheToDoEditRight()
        Dim handler As New WJAPP.Modules.Project.ToDo With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("prjEditToDos")}
        ' Every change flag except changeAssignedTo is False, so a reassignment on its own still
        ' needs the right.
        Dim options As New ASObject From {{"changeAssignedTo", True}, {"AssignedUserKey", 7}, {"changeStatus", False}, {"changeCompleted", False}, {"changeProject", False}, {"SendNotification", False}}
        Dim parameters As New ASObject From {{"todos", New ASObject From {{"ActivityKey", 12}}}, {"options", options}}
        ' Without prjEditToDos, reassigning to-do 12 is refused.
        Assert.True(CBool(handler.updateMultipleToDoReassign(Request(parameters))("accessDenied")))
    End Sub

    <Fact>
    Public Sub ProjectRequestCustomFieldsAreNotChangedTogetherWithoutTheRequestEditRight()
        ' User 7 did not make request 40 and may not edit requests.
        Dim handler As New WJAPP.Modules.Projects.Request With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("pr_editrequests", "client_predit")}
        ' Field set 1 defines one field with FieldDefKey 5, and its value goes in under "f5".
        Dim cf As New ASObject From {{"fields", New ASObject() {New ASObject From {{"FieldDefKey", 5}}}}, {"values", New ASObject From {{"f5", "Spring"}}}, {"fieldSetKey", 1}}
        ' change5 is set for the same field, and both requests 40 and 41 are named.
        Dim options As New ASObject From {{"CF", cf}, {"change5", 1}}
        Assert.True(CBool(handler.multipleUpdateRequestCF(Request(New ASObject From {{"keys", "40,41"}, {"options", options}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub FileServerIsNotAddedWithoutTheGlobalOptionsRight()
        Dim handler As New WJAPP.Modules.Admin.Company With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminsetup_globaloptions")}
        ' The key 0 and the test name mark this server as new; without adminsetup_globaloptions,
        ' adding it is refused.
        Dim server As New ASObject From {{"WebDavServerKey", 0}, {"Type", 0}, {"Name", "Studio"}, {"URL", "https://files.example.com/dav"}}
        Assert.True(CBool(handler.updateWebDavServer(Request(New ASObject From {{"server", server}}))("accessDenied")))
    End Sub

End Class
