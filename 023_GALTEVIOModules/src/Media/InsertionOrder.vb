' Handles deletion and import validation for insertion orders, a kind of purchase order stored
' through the purchase-order procedures. deleteData reads a single key or a comma-separated list
' of keys from the request and passes each one to deleteOrder. deleteOrder checks task-completion
' rights and order status, then calls the delete procedure and logs the event. The validation
' framework calls prepImport and validateData once per field scope: the header pass resolves IDs
' into entity keys and checks approval limits, notification recipients and estimate/project
' consistency, and the detail pass resolves items, projects, tasks, offices and codes. The header
' pass pushes DefaultProjectKey and HeaderGLCompanyKey onto every detail row, so detail checks
' depend on header values.
Namespace Media
    Public Class InsertionOrder
        Inherits Modules.Purchasing.PurchaseOrder
        Implements Framework.IValidation

        Public Sub New()
            EntityName = "Insertion Order"
            entityID = "Order Number"
        End Sub

        ''' <summary>
        ''' Same display labels as the parameterless constructor, set after the base constructor has
        ''' received the user key.
        ''' </summary>
        Public Sub New(ByVal UserKey As Long)
            MyBase.New(UserKey)
            EntityName = "Insertion Order"
            entityID = "Order Number"
        End Sub

        ''' <summary>
        ''' Returns early with the response from initRequest when that fails. A positive
        ''' PurchaseOrderKey takes precedence, and PurchaseOrderKeys is read only when the single
        ''' key is zero or blank. Messages from each order build up through appendError and come
        ''' back together from setResponse.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response
            Dim lPurchaseOrderKey As Long = oUtils.overrideBlank(parms("PurchaseOrderKey"), 0)
            Dim MultiselectPurchaseOrders As String = oUtils.overrideBlank(parms("PurchaseOrderKeys"), "")
            If lPurchaseOrderKey > 0 Then
                deleteOrder(lPurchaseOrderKey)
            Else
                If MultiselectPurchaseOrders <> "" Then
                    ' Example: "12,15" splits into two strings, and the Long loop variable
                    ' converts each one before deleteOrder runs. Orders are handled one at a time,
                    ' and a refusal on one does not stop the rest.
                    Dim aPurchaseOrders As Array = MultiselectPurchaseOrders.Split(CType(",", Char()))
                    For Each lPurchaseOrderKey In aPurchaseOrders
                        deleteOrder(lPurchaseOrderKey)
                    Next
                End If
            End If
            Return setResponse()

        End Function

        ''' <summary>
        ''' Deletes one order after two guards, task completion and status. Each refusal adds a
        ''' message and returns False, and an order that cannot be read returns False with no
        ''' message.
        ''' </summary>
        Private Function deleteOrder(ByVal purchaseOrderKey As Long) As Boolean

            Dim oFunctions As New Framework.Functions
            Dim oSession As New Framework.DBSession
            Dim poKind As String = ""
            Dim poNumber As String = ""
            Dim VendorID As String = ""
            Dim iStatus As Integer = 0

            Dim iRowAmt As Integer = 0

            ' A result of -1 is treated as the header touching a task marked 100% complete that
            ' the session user may not change.
            iRowAmt = oFunctions.ValidTaskPercentCompleteDeleteHeader("tPurchaseOrder", purchaseOrderKey, oSession.UserKey, -1)

            If iRowAmt = -1 Then
                appendError("A task is 100% complete and you do not have the rights to change completed tasks.")
                Return False
            End If


            oData.RemoveParameters()
            oData.AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            ' The order is read before deletion so that its number and vendor ID are still
            ' available for the event log afterwards.
            dt = oData.ExecuteDataTable("sptPurchaseOrderGet")
            If oData.Populated Then
                poKind = getOrderType(oUtils.overrideBlank(dt.Rows(0).Item("POKind"), ""))
                poNumber = oUtils.overrideBlank(dt.Rows(0).Item("PurchaseOrderNumber"), "")
                VendorID = oUtils.overrideBlank(dt.Rows(0).Item("VendorID"), "")
                iStatus = CInt(oUtils.overrideBlank(dt.Rows(0).Item("Status"), 0))
            Else
                Return False
            End If

            ' Orders with status 4 or higher are refused with the approved-status message.
            If iStatus >= 4 Then
                appendError("You can not delete an order that is in approved status")
                Return False
            End If

            oData.RemoveParameters()
            oData.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, purchaseOrderKey)
            oData.ExecNonQuery("sptPurchaseOrderDelete")

            ' Only a run with no errors is examined. A return value of -1 adds the
            ' could-not-delete message, other negative values add nothing, and zero or more logs
            ' the deletion with the order number and vendor ID.
            If oData.ErrorCount = 0 Then
                If oData.ReturnValue < 0 Then
                    If oData.ReturnValue = -1 Then
                        appendError("This value could not be deleted")
                    End If
                Else
                    oFunctions.LogEvent(oSession, "Insertion Order", purchaseOrderKey, "Deleted", 0, "Insertion Order " & poNumber & " was deleted", poNumber, VendorID, 0)
                End If
            End If

        End Function

        ''' <summary>
        ''' fieldScope selects header or detail handling. IDs in the import are resolved into keys
        ''' with setEntityKey, problems are recorded as row errors, and the result is True only when
        ''' the row has none.
        ''' </summary>
        Public Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.prepImport

            Dim n As Long = 0
            Dim glCompanyKey As Long = 0
            Dim vendorKey As Long = 0
            Dim restrictGLCompanies As Boolean = False

            With validation
                restrictGLCompanies = .s.RestrictToGLCompany
                If validation.fieldScope = Framework.Validation.ValidationFieldScope.headerFields Then
                    .required("PurchaseOrderNumber")
                    ' A positive result from validPurchaseOrder is treated as the order number
                    ' already being in use.
                    n = oFunctions.validPurchaseOrder(.companyKey, .getFieldValue("PurchaseOrderKey"), 1)
                    If n > 0 Then .addRowError("This Order Number has already been used")

                    ' When the session restricts GL companies, the lookup also takes the user key.
                    ' The resolved key then decides whether the vendor lookup is restricted to
                    ' that company.
                    If restrictGLCompanies = True Then
                        glCompanyKey = oFunctions.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                    Else
                        glCompanyKey = oFunctions.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                    End If
                    .setEntityKey("GLCompanyKey", glCompanyKey)

                    .setEntityKey("CompanyMediaKey", oFunctions.ValidCompanyMedia(.companyKey, 1, .getFieldValue("VendorKey"), .getFieldValue("CompanyMediaKey")))

                    ' Vendor restriction applies only when a GL company resolved to a positive
                    ' key; otherwise the plain vendor lookup is used.
                    If restrictGLCompanies = True And glCompanyKey > 0 Then
                        vendorKey = oFunctions.ValidVendorRestrict(.companyKey, .getFieldValue("VendorKey"), 0, -1, glCompanyKey, .userKey, "transactions")
                    Else
                        vendorKey = oFunctions.ValidVendor(.companyKey, .getFieldValue("VendorKey"))
                    End If
                    .setEntityKey("VendorKey", vendorKey)
                    .setEntityKey("PurchaseOrderTypeKey", oFunctions.validPurchaseOrderType(.companyKey, .getFieldValue("PurchaseOrderTypeKey")))
                    ' The header project is copied to every detail row as DefaultProjectKey, which
                    ' detail rows without a ProjectKey column fall back to.
                    n = oFunctions.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey)
                    .setValueOnEveryDetailRow("DefaultProjectKey", n)
                    .setEntityKey("ProjectKey", n)
                    .setEntityKey("ClassKey", oFunctions.ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                    .validLength("Contact", 200)
                    .validDate("PODate")
                    .validBoolean("PrintClientOnOrder")
                    .validLength("OrderedBy", 200)
                    .setEntityKey("HeaderTextKey", oFunctions.validStandardText(.companyKey, .getFieldValue("HeaderTextKey")))
                    .setEntityKey("FooterTextKey", oFunctions.validStandardText(.companyKey, .getFieldValue("FooterTextKey")))
                    ' Text maps to codes: "Net Only" 1, "Gross Only" 2, either combined wording 3.
                    ' Any other text stays -1 and is still passed to setEntityKey.
                    n = -1
                    Select Case .getFieldValue("OrderDisplayMode")
                        Case "Net Only"
                            n = 1
                        Case "Gross Only"
                            n = 2
                        Case "Gross and Net", "Net and Gross"
                            n = 3
                    End Select
                    .setEntityKey("OrderDisplayMode", n)
                    ' "Gross" 0, "Net" 1, "Commission Only" 2, otherwise -1. Only this field
                    ' passes the extra True argument to setEntityKey.
                    n = -1
                    Select Case .getFieldValue("PrebillAt")
                        Case "Gross"
                            n = 0
                        Case "Net"
                            n = 1
                        Case "Commission Only"
                            n = 2
                    End Select
                    .setEntityKey("PrebillAt", n, True)
                    n = oFunctions.validUser(.companyKey, .getFieldValue("ApprovedByKey"))
                    .setEntityKey("ApprovedByKey", n)

                    'get the limit for the user to approve insertion orders 
                    Dim oLimit As Decimal = 0
                    Dim oAmt As Decimal = 0
                    Dim oRow As DataRow
                    ' Limit and amount are read only for a positive approver key; otherwise both
                    ' stay 0. The amount is the TotalCost sum over all detail rows, so lines of
                    ' 300 and 700 give 1000 and need an IOLimit of at least 1000.
                    If n > 0 Then
                        oRow = oFunctions.GetUserRow(n)
                        oAmt = .getSumOfAllDetailRows("TotalCost")
                        oLimit = CDec(oUtils.overrideBlank(oRow("IOLimit"), 0))
                    End If
                    ' Approval checks run only when Approved is a valid boolean. An order imported
                    ' as approved needs an approver whose limit covers the total. A negative
                    ' approver key is an error, and a zero key adds no error here.
                    If .validBoolean("Approved") Then
                        'Do not auto approve orders
                        If .getFieldValue("Approved") Then
                            If n < 0 Then
                                .addRowError("You may not insert an approved order without a valid approver")
                            ElseIf n > 0 Then
                                If oLimit < oAmt Then
                                    .addRowError("The approver specified is not authorized for this amount")
                                End If
                            End If

                        Else
                            'lets see if the default approver (the system level approver) is able to approve the order amount
                            If n > 0 And oLimit < oAmt Then
                                ' If the named approver's limit is too small, a positive
                                ' IOApprover preference takes over with its own limit.
                                ' ApprovedByKey becomes that approver when the limit covers the
                                ' amount, else 0. Example: total 5000, named limit 2000,
                                ' preference approver limit 10000 sets ApprovedByKey to the
                                ' preference approver.
                                oRow = oFunctions.GetPreferenceRow(.companyKey)
                                If CLng(oUtils.overrideBlank(oRow("IOApprover"), 0)) > 0 Then
                                    n = CLng(oRow("IOApprover"))
                                    oRow = oFunctions.GetUserRow(n)
                                    oLimit = CDec(oUtils.overrideBlank(oRow("IOLimit"), 0))
                                End If
                                If oLimit < oAmt Then
                                    .setFieldValue("ApprovedByKey", 0)
                                Else
                                    .setFieldValue("ApprovedByKey", n)
                                End If
                            End If
                        End If
                    End If
                    'implement notification using the basic email module
                    Dim notifyAry As New ArrayList
                    ' NotificationContact is split on semicolons. Each entry that resolves to a
                    ' positive user key becomes an object with UserKey in the recipients array, an
                    ' entry resolving to 0 is a row error, and negative results are skipped. Two
                    ' entries with only the first known give one recipient and one error.
                    For Each s As String In .getFieldValue("NotificationContact").Split(";"c)
                        Dim a As New com.TheSilentGroup.Fluorine.ASObject
                        n = oFunctions.validUser(.companyKey, s)
                        If n > 0 Then
                            a("UserKey") = n
                            notifyAry.Add(a)
                        ElseIf n = 0 Then
                            .addRowError("The email '" & s & "' in Notification Contact Email is not a valid recipient")
                        End If
                    Next
                    .setFieldValue("recipients", notifyAry.ToArray())

                    n = oFunctions.ValidMediaEstimate(.companyKey, .getFieldValue("MediaEstimateKey"))
                    .setEntityKey("MediaEstimateKey", n)
                    ' The estimate is cross-checked only when both the estimate key and the
                    ' project key are positive. ClassKey is reset with the estimate's ClassKey, or
                    ' -1, as the fallback for a blank header value. A differing OfficeKey or
                    ' GLCompanyKey between estimate and project adds a row error for each.
                    If n > 0 And oUtils.overrideBlank(.getFieldValue("ProjectKey"), 0) > 0 Then
                        Dim oEstimateRow As DataRow = oFunctions.GetMediaEstimateRow(n)
                        Dim oProjectRow As DataRow = oFunctions.GetProjectRow(CLng(.getFieldValue("ProjectKey")))
                        .setEntityKey("ClassKey", oUtils.overrideBlank(.getFieldValue("ClassKey"), oUtils.overrideBlank(oEstimateRow("ClassKey"), -1), ""))
                        If oUtils.overrideBlank(oEstimateRow("OfficeKey"), 0) <> oUtils.overrideBlank(oProjectRow("OfficeKey"), 0) Then .addRowError("The Office on the selected Project does not match the Office on the selected Media Estimate")
                        If oUtils.overrideBlank(oEstimateRow("GLCompanyKey"), 0) <> oUtils.overrideBlank(oProjectRow("GLCompanyKey"), 0) Then .addRowError("The GL Company of the selected Project does not match the GL Company of the selected Media Estimate")
                    End If
                    ' Detail rows read this back as HeaderGLCompanyKey to decide whether item and
                    ' office lookups are restricted, so the header pass must run first.
                    .setValueOnEveryDetailRow("HeaderGLCompanyKey", .getFieldValue("GLCompanyKey", 0))
                Else
                    glCompanyKey = .getFieldValue("HeaderGLCompanyKey", 0)
                    If restrictGLCompanies = True And glCompanyKey > 0 Then
                        .setEntityKey("ItemKey", oFunctions.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), Framework.ItemType.Component, -1, glCompanyKey, 0, "transactions"))
                    Else
                        .setEntityKey("ItemKey", oFunctions.ValidItem(.companyKey, .getFieldValue("ItemKey"), Framework.ItemType.Component))
                    End If

                    ' Without a ProjectKey column the header's DefaultProjectKey is used, or -1 if
                    ' absent. When a TaskKey column exists, a negative project is an error and a
                    ' zero project leaves TaskKey unresolved.
                    If Not .columnExists("ProjectKey") Then
                        n = .getFieldValue("DefaultProjectKey", -1)
                    Else
                        n = oFunctions.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey)
                    End If
                    .setEntityKey("ProjectKey", n)
                    If .columnExists("TaskKey") Then
                        If n < 0 Then
                            .addRowError("You may not specify a Task ID without providing a valid Project Number")
                        ElseIf n > 0 Then
                            .setEntityKey("TaskKey", oFunctions.ValidTask(n, .getFieldValue("TaskKey")))
                        End If
                    End If

                    .validDate("DetailOrderDate")
                    If restrictGLCompanies = True And glCompanyKey > 0 Then
                        .setEntityKey("OfficeKey", oFunctions.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"))
                    Else
                        .setEntityKey("OfficeKey", oFunctions.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                    End If
                    .setEntityKey("ClassKey", oFunctions.ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                    .setEntityKey("DepartmentKey", oFunctions.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1))
                    .setEntityKey("FieldSetKey", oFunctions.validPurchaseOrderLineType(.companyKey, .getFieldValue("FieldSetKey"), -2))
                    .validNumber("BillableCost")
                    .validNumber("TotalCost")
                    .validNumber("Markup")

                End If
            End With

            Return Not validation.rowErrorsExist

        End Function

        ''' <summary>
        ''' Applies required-field rules, using the company preference row and session settings. The
        ''' header pass also stamps POKind with the insertion-order kind.
        ''' </summary>
        Public Function validateData(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.validateData

            With validation
                Dim row As DataRow = oFunctions.GetPreferenceRow(.companyKey)
                If .fieldScope = Framework.Validation.ValidationFieldScope.headerFields Then
                    'first off set PO kind in the header
                    .setFieldValue("POKind", oUtils.overrideBlank(Modules.Purchasing.POKind.InsertionOrder, 0))
                    .required("VendorKey")
                    ' An IOClientLink preference of 1 makes ProjectKey required on header and
                    ' detail rows. On detail rows it also lets RequireTasks make TaskKey required.
                    If oUtils.overrideBlank(row("IOClientLink"), 0) = 1 Then .required("ProjectKey")
                    If .s.RequireClasses Then .required("ClassKey")
                    .required("PODate")

                    .required("OrderedBy")
                    If .s.RequireGLCompanies Then .required("GLCompanyKey")
                Else
                    If oUtils.overrideBlank(row("IOClientLink"), 0) = 1 Then .required("ProjectKey")
                    If .s.RequireOffices Then .required("OfficeKey")
                    If .s.RequireItems Then .required("ItemKey")
                    .required("DetailOrderDate")
                    If .s.RequireDepartments Then .required("DepartmentKey")
                    If .s.RequireTasks And u.overrideBlank(row("IOClientLink"), 0) = 1 Then .required("TaskKey")
                    If .s.RequireClasses Then .required("ClassKey")

                End If

            End With
            Return Not validation.rowErrorsExist

        End Function

    End Class
End Namespace
