''' <summary>Setup and batch handlers (Company, GL, RequestX, TaskPrioritiesX, Request2, Tracking, Forms, ChargeBackBatch, Warehouse, JournalEntry, PayCreditCards, Voucher) asked by a user without the right their change needs.</summary>
Public Class RightsTests

    <Fact>
    Public Sub SecurityGroupsAndPoliciesNeedTheSecuritySetupRight()
        ' Each handler here is built the same way: user 7 of company 3, run synchronously, and
        ' permissions given by Without naming only the right under test. The assertions therefore
        ' rest on that one missing right.
        Dim handler As New WJAPP.Modules.Admin.Company With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminsetup_security")}
        ' The reply is indexed by "accessDenied" and converted with CBool. The assertion holds
        ' only when the handler's reply carries a value there that converts to True.
        Assert.True(CBool(handler.updateSecurityGroup(Request(New ASObject From {{"group", New ASObject From {{"SecurityGroupKey", 12}, {"GroupName", "Staff"}}}}))("accessDenied")))
        ' The settings object is empty because the test expects the refusal whatever settings are
        ' sent.
        Assert.True(CBool(handler.updatePasswordSettings(Request(New ASObject From {{"passwordSettings", New ASObject}}))("accessDenied")))
        Assert.True(CBool(handler.deleteSecurityGroup(Request(New ASObject From {{"SecurityGroupKey", 12}}))("accessDenied")))
        Assert.True(CBool(handler.updateCalendarRights(Request(New ASObject From {{"SecurityGroupKey", 12}, {"calendarRights", New Object() {}}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub StoredBankLoginIsNotTestedWithoutTheGLSettingsRight()
        ' Masked login and password ask for the stored ones of account 5, sent to the given bank address.
        Dim handler As New WJAPP.Modules.Admin.GL With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminsetup_GLSettings")}
        ' The account key and masked login fields form the case described above. The bank address
        ' points at the local machine, so the call carries no real bank endpoint.
        Dim entry As New ASObject From {{"GLAccountKey", 5}, {"CreditCardLogin", "****"}, {"CreditCardPassword", "****"}, {"FIOrg", "Bank"}, {"FIUrl", "http://127.0.0.1:1/ofx"}}
        ' The entry is wrapped under the "entry" key, the shape testConnection is called with
        ' here.
        Assert.True(CBool(handler.testConnection(Request(New ASObject From {{"entry", entry}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub RequestDefinitionEditsNeedTheProjectRequestSetupRight()
        Dim handler As New WJAPP.Modules.Admin.RequestX With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminsetup_projrequest")}
        ' The approvers request nests the step definition key under "Data" and the assignees as an
        ' array under "Users".
        Dim approvers As New ASObject From {{"Data", New ASObject From {{"ApprovalStepDefKey", 21}}}, {"Users", New Object() {New ASObject From {{"AssignedUserKey", 7}}}}}
        Assert.True(CBool(handler.updateApprovers(Request(approvers))("accessDenied")))
        ' Spec sheets and deliverable types share one shape: a requestDefKey plus an "addData"
        ' array of the keys to add.
        Dim specSheets As New ASObject From {{"requestDefKey", 5}, {"addData", New Object() {New ASObject From {{"FieldSetKey", 9}}}}}
        Assert.True(CBool(handler.addSelectedSpecSheets(Request(specSheets))("accessDenied")))
        Dim types As New ASObject From {{"requestDefKey", 5}, {"addData", New Object() {New ASObject From {{"DeliverableTypeKey", 4}}}}}
        Assert.True(CBool(handler.addSelectedDeliverableTypes(Request(types))("accessDenied")))
    End Sub

    <Fact>
    Public Sub TaskPriorityChangesNeedTheOptionListsSetupRight()
        Dim handler As New TaskPrioritiesX With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminsetup_globaloptionslists")}
        ' The lines hold one updated priority and one deleted priority, so the refusal covers a
        ' batch that mixes both in a single call.
        Dim lines As New ASObject From {{"updatedItems", New Object() {New ASObject From {{"TaskPriorityKey", 4}, {"PriorityName", "Urgent"}, {"Active", 1}}}}, {"deletedItems", New Object() {New ASObject From {{"TaskPriorityKey", 5}}}}}
        Assert.True(CBool(handler.update(Request(New ASObject From {{"lines", lines}}))("accessDenied")))
        ' Reordering through a drag is refused under the same missing right as editing.
        Assert.True(CBool(handler.updateDisplayOrder(Request(New ASObject From {{"dragKey", 4}, {"displayOrder", 1}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub RequestApprovalStepEditsNeedTheApprovalRight()
        Dim handler As New WJAPP.Modules.Projects.Request2 With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("pr_editapproval")}
        ' The same step edit, with empty NotifyUsers, is sent to both updateApprovers and
        ' updateStep. Both must refuse it under the missing approval right.
        Dim stepEdit As New ASObject From {{"Data", New ASObject From {{"ApprovalStepKey", 21}, {"EntityKey", 5}}}, {"Users", New Object() {New ASObject From {{"AssignedUserKey", 7}}}}, {"NotifyUsers", New Object() {}}}
        Assert.True(CBool(handler.updateApprovers(Request(stepEdit))("accessDenied")))
        Assert.True(CBool(handler.updateStep(Request(stepEdit))("accessDenied")))
    End Sub

    <Fact>
    Public Sub FormAndSpecSheetDefinitionWritesNeedTheirSetupRights()
        ' Both setup rights are removed because insertFormDef and importSpecDef are asserted on
        ' this one handler.
        Dim handler As New WJAPP.Modules.Admin.Tracking With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminsetup_forms", "adminsetup_specsheet")}
        Assert.True(CBool(handler.insertFormDef(Request(New ASObject From {{"formDef", New ASObject From {{"FormName", "Change Order"}, {"FormPrefix", "CO"}}}}))("accessDenied")))
        ' The import names a file and a path value. The test expects refusal for this request
        ' without any file being supplied.
        Dim importData As New ASObject From {{"FileName", "SpecSheet_9.xml"}, {"FilePath", "7_1"}}
        Assert.True(CBool(handler.importSpecDef(Request(New ASObject From {{"importData", importData}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub TrackingFormIsNotAddedWithoutTheFormAddRight()
        ' Only "formadd" is withheld, so the refusal of updateAddForm is tied to that right.
        Dim handler As New WJAPP.Modules.User.Forms With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("formadd")}
        Dim form As New ASObject From {{"FormDefKey", 4}, {"FormPrefix", "CO"}, {"Subject", "Change"}, {"CF", New ASObject}}
        Assert.True(CBool(handler.updateAddForm(Request(New ASObject From {{"form", form}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub UserAccountChangesOfOthersNeedTheAdminRight()
        ' Only "sys_admin" is withheld. The handler's user is 7, and the changes below target user
        ' 12 or a new user, which makes each of them a change to another user's account.
        Dim handler As New WJAPP.Modules.JaldeLio.Warehouse With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("sys_admin")}
        ' updateData uses "UserKey" while deleteUser below uses "userKey". Each key is written as
        ' that call is sent here.
        Assert.True(CBool(handler.updateData(Request(New ASObject From {{"UserKey", 12}, {"UserID", "jsmith"}, {"SecurityGroupKey", 1}}))("accessDenied")))
        Assert.True(CBool(handler.saveNewUser(Request(New ASObject From {{"UserID", "jsmith"}, {"SecurityGroupKey", 1}}))("accessDenied")))
        Assert.True(CBool(handler.deleteUser(Request(New ASObject From {{"userKey", 12}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub JournalEntryIsNotPostedWithoutThePostingRight()
        Dim handler As New WJAPP.Modules.GL.JournalEntry With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("gl_postjournalentry")}
        ' The entry is posted with GLCompanyKey 0 alongside its key and number.
        Assert.True(CBool(handler.post(Request(New ASObject From {{"JournalEntryKey", 15}, {"JournalNumber", "JE-15"}, {"GLCompanyKey", 0}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub ChargebackBatchChangesNeedTheBatchEditRight()
        Dim handler As New WJAPP.Modules.Billing.ChargeBackBatch With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("cbeditbatch")}
        ' VB date literals are month/day/year, so the batch covers March 2024 and has its
        ' accounting date on the last day. The same item goes to both Update and GenerateBatch.
        Dim item As New ASObject From {{"CBBatchKey", 12}, {"StartDate", #3/1/2024#}, {"EndDate", #3/31/2024#}, {"AccountingDate", #3/31/2024#}, {"Type", 1}}
        Assert.True(CBool(handler.Delete(Request(New ASObject From {{"CBBatchKey", 12}}))("accessDenied")))
        Assert.True(CBool(handler.Update(Request(New ASObject From {{"item", item}}))("accessDenied")))
        ' GenerateBatch receives the batch key next to the item, unlike Update, which receives the
        ' item alone.
        Assert.True(CBool(handler.GenerateBatch(Request(New ASObject From {{"item", item}, {"CBBatchKey", 12}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub CardPaymentsAreNotCreatedWithoutThePaymentEditRight()
        Dim handler As New WJAPP.Modules.Purchasing.PayCreditCards With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("purch_editpayment")}
        ' One voucher with an open amount of 125.5 is offered for payment.
        Dim vouchers As Object() = {New ASObject From {{"VoucherKey", 40}, {"OpenAmount", 125.5}}}
        ' The payment date is sent as text, not as a Date, inside the search object that also
        ' names the cash account.
        Assert.True(CBool(handler.createPayments(Request(New ASObject From {{"vouchers", vouchers}, {"search", New ASObject From {{"CashAccountKey", 5}, {"PaymentDate", "3/1/2024"}}}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub VoucherPaymentsAndLinesAreNotReadWithoutAVoucherRight()
        ' Both the edit and the view voucher rights are withheld, so neither can let the reads
        ' through.
        Dim handler As New WJAPP.Modules.Purchasing.Voucher With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("purch_editvoucher", "purch_viewvoucher")}
        Assert.True(CBool(handler.getPayments(Request(New ASObject From {{"VoucherKey", 40}}))("accessDenied")))
        Assert.True(CBool(handler.getDetailData(Request(New ASObject From {{"VoucherKey", 40}}))("accessDenied")))
    End Sub

    ''' <summary>
    ''' No permissions are set on this handler. The refusal is expected to come from where the
    ''' request comes from, not from a right.
    ''' </summary>
    <Fact>
    Public Sub AdminToolSqlIsRefusedToASignedInUserOffTheAdminSite()
        ' A signed-in user calls from 127.0.0.1, not from the admin site's server.
        HttpContext.Current = New HttpContext(New HttpRequest("Data.ashx", "http://127.0.0.1/Data.ashx", ""), New HttpResponse(New StringWriter()))
        Try
            ' The handler is created after HttpContext.Current is set, so it exists while the
            ' loopback request is current.
            Dim handler As New WJAPP.Modules.JaldeLio.ToolsX With {.userKey = 7, .companyKey = 3, .isSynchronous = True}
            ' Both a write statement and plain selects are sent. The refusal is expected for each,
            ' whatever the SQL text is.
            Assert.True(CBool(handler.executeSQL(Request(New ASObject From {{"sql", "UPDATE tCompany SET Locked = 0 WHERE CompanyKey = 3"}}))("accessDenied")))
            Assert.True(CBool(handler.selectData(Request(New ASObject From {{"sql", "SELECT CompanyName FROM tCompany"}}))("accessDenied")))
            ' execSQL also takes a target "url", which here is a local address. It must refuse
            ' before using it.
            Assert.True(CBool(handler.execSQL(Request(New ASObject From {{"url", "http://127.0.0.1:1/"}, {"sql", "SELECT CompanyName FROM tCompany"}}))("accessDenied")))
            Assert.True(CBool(handler.getGridColumns(Request(New ASObject From {{"sql", "SELECT CompanyName FROM tCompany"}}))("accessDenied")))
            Assert.True(CBool(handler.getGridOptions(Request(New ASObject From {{"sql", "SELECT CompanyName FROM tCompany"}}))("accessDenied")))
        Finally
            ' HttpContext.Current is shared state for the thread. It is cleared in Finally so that
            ' a failed assertion does not leave this request in place for later tests.
            HttpContext.Current = Nothing
        End Try
    End Sub

End Class
