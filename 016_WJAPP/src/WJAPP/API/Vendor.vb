' Exposes a batch endpoint that creates companies through POST and updates them through PUT, while
' GET and DELETE are turned away. Both write handlers first check the size of parms("array"). For
' each record they copy its camel-cased fields into an ASObject under the names the EDI importer
' reads. They then attach custom-field sets loaded through CFManager and pass the result to one
' EDI instance built for company imports. Each record adds its own success or error entry, so one
' failing record does not stop the rest of the batch. The request state used here (parms,
' companyKey, userKey, context) is not declared in this class.
Imports System
Imports System.Web

Imports WJFramework.Types
Imports WJFramework.Resources
Imports WJFramework.Security
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

Namespace WJAPP.API
    Public Class Vendor
        Inherits APIBase

        ''' <summary>
        ''' Stores the given path in the path member, which this class does not declare; neither
        ''' handler reads it.
        ''' </summary>
        Sub New(ByVal path As String)
            Me.path = path
        End Sub
        ''' <summary>
        ''' Creates one company per element of parms("array"). It rejects the whole batch on size,
        ''' then maps, attaches custom fields, processes and reports each record in turn.
        ''' </summary>
        Public Overrides Sub postHandler()
            ' A single importer serves the whole request: its type and the companyKey and userKey
            ' it is given are fixed here and reused for every record in the loop.
            Dim EDI As New Framework.EDI(Framework.EDI.ImportType.Companies, companyKey, userKey)
            ' These three objects are created once and reused for every record; the loop clears
            ' them at the top of each pass so no keys carry over from the previous record.
            Dim params As New ASObject
            Dim result As New ASObject
            Dim outData As New ASObject
            ' Batch limit: 101 elements gets code -900 and nothing is processed, while exactly 100
            ' still reaches the loop.
            If parms("array").Length > 100 Then
                outData.Clear()
                outData.Add("error", responseErrors(-900, "company", StatusCodes.BAD_REQUEST))
                appendError(outData)
                ' The response status is set here only for whole-batch rejections; per-record
                ' failures in the loop add an error entry but never call setupResponse.
                setupResponse(context, StatusCodes.BAD_REQUEST)
            ElseIf parms("array").Length = 0 Then
                outData.Clear()
                ' An empty batch gets code -901 instead, so only batches of 1 to 100 elements
                ' reach the loop.
                outData.Add("error", responseErrors(-901, "company", StatusCodes.BAD_REQUEST))
                appendError(outData)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                ' Records are processed one at a time in array order, and each produces exactly
                ' one appended entry, either an error or a success.
                For Each cData In parms("array")
                    outData.Clear()
                    result.Clear()
                    params.Clear()

                    ' Only the POST path sets AddCompany; the PUT path leaves it out and sends
                    ' CompanyKey from the record instead.
                    params.Add("AddCompany", 1)

                    ' Each addField call names the target object, the source record, the key the
                    ' importer reads and the key looked up in the record. Some key-type fields
                    ' also pass True as a fifth argument.
                    addField(params, cData, "CompanyName", "companyName")
                    addField(params, cData, "SourceKey", "sourceKey", True)
                    addField(params, cData, "CompanyTypeKey", "companyTypeKey", True)
                    addField(params, cData, "PrimaryContact", "primaryContact")
                    addField(params, cData, "Phone", "phone")
                    addField(params, cData, "Fax", "fax")
                    addField(params, cData, "WebSite", "website")
                    addField(params, cData, "Active", "active")
                    addField(params, cData, "CMFolderKey", "folderKey", True)
                    addField(params, cData, "ContactOwnerKey", "contactOwnerKey", True)
                    addField(params, cData, "AccountManagerKey", "accountManagerKey", True)
                    addField(params, cData, "SalesPersonKey", "salesPersonKey", True)
                    addField(params, cData, "Comments", "comments")
                    addField(params, cData, "CompanyAddress1", "address1")
                    addField(params, cData, "CompanyAddress2", "address2")
                    addField(params, cData, "CompanyAddress3", "address3")
                    addField(params, cData, "CompanyCity", "city")
                    addField(params, cData, "CompanyState", "state")
                    addField(params, cData, "CompanyPostalCode", "postalCode")
                    addField(params, cData, "CompanyCountry", "country")
                    addField(params, cData, "ContactOwnerKey", "contactOwnerKey")
                    addField(params, cData, "AccountManagerKey", "accountManagerKey")
                    addField(params, cData, "SalesPersonKey", "salesPersonKey")
                    addField(params, cData, "CMFolderKey", "cmFolderKey")
                    addField(params, cData, "DateConverted", "dateConverted")
                    addField(params, cData, "GLCompanies", "glCompanies")
                    addField(params, cData, "GLCompanyKey", "gLCompanyKey")
                    addField(params, cData, "DefaultTeamKey", "defaultTeamKey")
                    addField(params, cData, "GetRateFrom", "getRateFrom")
                    addField(params, cData, "HourlyRate", "hourlyRate")
                    addField(params, cData, "TimeRateSheetKey", "timeRateSheetKey")
                    addField(params, cData, "GetMarkupFrom", "getMarkupFrom")
                    addField(params, cData, "ItemMarkup", "itemMarkup")
                    addField(params, cData, "IOCommission", "iOCommission")
                    addField(params, cData, "BCCommission", "bCCommission")
                    addField(params, cData, "ItemRateSheetKey", "itemRateSheetKey")
                    addField(params, cData, "IOBillAt", "iOBillAt")
                    addField(params, cData, "BCBillAt", "bCBillAt")
                    addField(params, cData, "OfficeKey", "officeKey")
                    addField(params, cData, "LockLaborRate", "lockLaborRate")
                    addField(params, cData, "LockMarkupFrom", "lockMarkupFrom")
                    addField(params, cData, "Vendor", "vendor")
                    addField(params, cData, "VendorID", "vendorID")
                    addField(params, cData, "OverheadVendor", "")
                    addField(params, cData, "OnHold", "onHold")
                    addField(params, cData, "VendorDownloaded", "")
                    addField(params, cData, "TermsPercent", "termsPercent")
                    addField(params, cData, "TermsDays", "termsDays")
                    addField(params, cData, "TermsNet", "termsNet")
                    addField(params, cData, "DefaultExpenseAccountKey", "defaultExpenseAccountKey")
                    addField(params, cData, "DefaultAPAccountKey", "defaultAPAccountKey")
                    addField(params, cData, "VendorSalesTaxKey", "vendorSalesTaxKey")
                    addField(params, cData, "VendorSalesTax2Key", "vendorSalesTax2Key")
                    addField(params, cData, "Type1099", "type1099")
                    addField(params, cData, "Box1099", "box1099")
                    addField(params, cData, "FATCAFilingRequirement", "fATCAFilingRequirement")
                    addField(params, cData, "DBA", "dBA")
                    addField(params, cData, "UseDBAForPayment", "useDBAForPayment")
                    addField(params, cData, "OnePaymentPerVoucher", "onePaymentPerVoucher")
                    addField(params, cData, "EINNumber", "eINNumber")
                    addField(params, cData, "DefaultMemo", "defaultMemo")
                    addField(params, cData, "PaymentAddressKey", "paymentAddressKey")
                    addField(params, cData, "CCAccepted", "cCAccepted")
                    addField(params, cData, "BankAccountNumber", "bankAccountNumber")
                    addField(params, cData, "BankRoutingNumber", "bankRoutingNumber")
                    addField(params, cData, "BankAccountName", "bankAccountName")

                    ' UserKey comes from the request, not from the record, and is added after the
                    ' mapped fields.
                    params.Add("UserKey", userKey)

                    ' A new CFManager is built on every pass. The Company field set is looked up
                    ' for the current companyKey and loaded with (fieldSetKey, 0, True, userKey).
                    ' Unlike PUT, no values are copied from the record into these custom fields.
                    Dim cfManager As New GALTEVIO.Framework.CFManager
                    Dim fieldSetKey As Long = cfManager.getFieldSetKey("Company", companyKey)
                    params("CF_Company") = cfManager.loadCF(fieldSetKey, 0, True, userKey)
                    ' This flag is set on every POST record, whatever the record contains.
                    params("skip_cf_validation") = True

                    ' The result object is replaced by whatever ProcessData returns, so the
                    ' Clear() at the top of the loop only matters before this point.
                    result = EDI.ProcessData(params)
                    ' POST reads the lower-case "companyKey" from the result. The key is encrypted
                    ' before it goes back to the caller, and it is added before the error check,
                    ' so it can appear on an error entry too.
                    If result.ContainsKey("companyKey") Then outData.Add("companyKey", Encrypt(result("companyKey")))
                    ' Only the presence of an "errors" key decides failure; its contents are
                    ' passed to responseErrors for formatting.
                    If result.ContainsKey("errors") Then
                        outData.Add("error", responseErrors(result, "company", StatusCodes.BAD_REQUEST))
                        appendError(outData)
                    Else
                        ' On success the caller gets back its own input record, not the stored
                        ' values.
                        outData.Add("data", cData)
                        appendSuccess(outData)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Updates one company per element of parms("array"). It uses the same size checks and the
        ''' same field mapping as POST, plus custom-field values read from each record.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim EDI As New Framework.EDI(Framework.EDI.ImportType.Companies, companyKey, userKey)
            Dim params As New ASObject
            Dim result As New ASObject
            Dim outData As New ASObject
            ' Same limits as POST: more than 100 elements gives -900, and zero gives -901.
            If parms("array").Length > 100 Then
                outData.Clear()
                outData.Add("error", responseErrors(-900, "company", StatusCodes.BAD_REQUEST))
                appendError(outData)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            ElseIf parms("array").Length = 0 Then
                outData.Clear()
                outData.Add("error", responseErrors(-901, "company", StatusCodes.BAD_REQUEST))
                appendError(outData)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                ' Each element yields one error or success entry; a failure on one record does not
                ' skip the records after it.
                For Each data In parms("array")
                    outData.Clear()
                    result.Clear()
                    params.Clear()

                    ' CompanyKey is mapped first, and PUT sends it where POST sends AddCompany.
                    addField(params, data, "CompanyKey", "companyKey", True)
                    addField(params, data, "CompanyName", "companyName")
                    addField(params, data, "SourceKey", "sourceKey", True)
                    addField(params, data, "CompanyTypeKey", "companyTypeKey", True)
                    addField(params, data, "PrimaryContact", "primaryContact")
                    addField(params, data, "Phone", "phone")
                    addField(params, data, "Fax", "fax")
                    addField(params, data, "WebSite", "website")
                    addField(params, data, "Active", "active")
                    addField(params, data, "CMFolderKey", "folderKey", True)

                    addField(params, data, "ContactOwnerKey", "contactOwnerKey", True)
                    addField(params, data, "AccountManagerKey", "accountManagerKey", True)
                    addField(params, data, "SalesPersonKey", "salesPersonKey", True)
                    addField(params, data, "Comments", "comments")
                    addField(params, data, "CompanyAddress1", "address1")
                    addField(params, data, "CompanyAddress2", "address2")
                    addField(params, data, "CompanyAddress3", "address3")
                    addField(params, data, "CompanyCity", "city")
                    addField(params, data, "CompanyState", "state")
                    addField(params, data, "CompanyPostalCode", "postalCode")
                    addField(params, data, "CompanyCountry", "country")
                    addField(params, data, "ContactOwnerKey", "contactOwnerKey")
                    addField(params, data, "AccountManagerKey", "accountManagerKey")
                    addField(params, data, "SalesPersonKey", "salesPersonKey")
                    addField(params, data, "CMFolderKey", "cmFolderKey")
                    addField(params, data, "DateConverted", "dateConverted")
                    addField(params, data, "GLCompanies", "glCompanies")
                    addField(params, data, "GLCompanyKey", "gLCompanyKey")
                    addField(params, data, "DefaultTeamKey", "defaultTeamKey")
                    addField(params, data, "GetRateFrom", "getRateFrom")
                    addField(params, data, "HourlyRate", "hourlyRate")
                    addField(params, data, "TimeRateSheetKey", "timeRateSheetKey")
                    addField(params, data, "GetMarkupFrom", "getMarkupFrom")
                    addField(params, data, "ItemMarkup", "itemMarkup")
                    addField(params, data, "IOCommission", "iOCommission")
                    addField(params, data, "BCCommission", "bCCommission")
                    addField(params, data, "ItemRateSheetKey", "itemRateSheetKey")
                    addField(params, data, "IOBillAt", "iOBillAt")
                    addField(params, data, "BCBillAt", "bCBillAt")
                    addField(params, data, "OfficeKey", "officeKey")
                    addField(params, data, "LockLaborRate", "lockLaborRate")
                    addField(params, data, "LockMarkupFrom", "lockMarkupFrom")
                    addField(params, data, "VendorID", "vendorID")
                    addField(params, data, "OverheadVendor", "")
                    addField(params, data, "OnHold", "onHold")
                    addField(params, data, "VendorDownloaded", "")
                    addField(params, data, "TermsPercent", "termsPercent")
                    addField(params, data, "TermsDays", "termsDays")
                    addField(params, data, "TermsNet", "termsNet")
                    addField(params, data, "DefaultExpenseAccountKey", "defaultExpenseAccountKey")
                    addField(params, data, "DefaultAPAccountKey", "defaultAPAccountKey")
                    addField(params, data, "VendorSalesTaxKey", "vendorSalesTaxKey")
                    addField(params, data, "VendorSalesTax2Key", "vendorSalesTax2Key")
                    addField(params, data, "Type1099", "type1099")
                    addField(params, data, "Box1099", "box1099")
                    addField(params, data, "FATCAFilingRequirement", "fATCAFilingRequirement")
                    addField(params, data, "DBA", "dBA")
                    addField(params, data, "UseDBAForPayment", "useDBAForPayment")
                    addField(params, data, "OnePaymentPerVoucher", "onePaymentPerVoucher")
                    addField(params, data, "EINNumber", "eINNumber")
                    addField(params, data, "DefaultMemo", "defaultMemo")
                    addField(params, data, "PaymentAddressKey", "paymentAddressKey")
                    addField(params, data, "CCAccepted", "cCAccepted")
                    addField(params, data, "BankAccountNumber", "bankAccountNumber")
                    addField(params, data, "BankRoutingNumber", "bankRoutingNumber")
                    addField(params, data, "BankAccountName", "bankAccountName")
                    ' Vendor is fixed at 1 here rather than read from the record, which POST does
                    ' through addField.
                    params.Add("UserKey", userKey)
                    params.Add("Vendor", 1)

                    ' The CFManager and all three field-set lookups run again for every record,
                    ' each scoped to the request's companyKey.
                    Dim cfManager As New GALTEVIO.Framework.CFManager
                    Dim fieldSetKey As Long = cfManager.getFieldSetKey("Company", companyKey)
                    params("CF_Company") = cfManager.loadCF(fieldSetKey, 0, True, userKey)
                    ' For every Company custom field, the record key is built from the field name
                    ' and written to the top level of params. For example, a FieldName of "Region"
                    ' reads "CF_Company_Region" from the record and stores it under that same
                    ' name.
                    For Each fld As ASObject In params("CF_Company")("fields")
                        addField(params, data, "CF_Company_" & fld("FieldName"), "CF_Company_" & fld("FieldName"))
                    Next

                    fieldSetKey = cfManager.getFieldSetKey("Contact", companyKey)
                    params("CF_Contact") = cfManager.loadCF(fieldSetKey, 0, True, userKey)
                    For Each fld As ASObject In params("CF_Contact")("fields")
                        ' Contact custom values go into the CF_Contact object itself, not into
                        ' params, so they travel inside the loaded field set.
                        addField(params("CF_Contact"), data, "CF_Contact_" & fld("FieldName"), "CF_Contact_" & fld("FieldName"))
                    Next

                    fieldSetKey = cfManager.getFieldSetKey("Lead", companyKey)
                    params("CF_Lead") = cfManager.loadCF(fieldSetKey, 0, True, userKey)
                    For Each fld As ASObject In params("CF_Lead")("fields")
                        ' Lead custom values are likewise written into the CF_Lead object, keyed
                        ' as "CF_Lead_" plus the field name.
                        addField(params("CF_Lead"), data, "CF_Lead_" & fld("FieldName"), "CF_Lead_" & fld("FieldName"))
                    Next

                    ' Set after all three custom-field sets are filled, and on every PUT record.
                    params("skip_cf_validation") = True

                    ' PUT passes True as a second argument to ProcessData, which the POST call
                    ' omits.
                    result = EDI.ProcessData(params, True)
                    ' PUT checks the capitalised "CompanyKey" in the result, while POST checks
                    ' "companyKey". The value is encrypted before it is returned.
                    If result.ContainsKey("CompanyKey") Then outData.Add("companyKey", Encrypt(result("CompanyKey")))
                    ' As in POST, only the presence of "errors" selects the error entry; the
                    ' encrypted key added just above stays in outData either way.
                    If result.ContainsKey("errors") Then
                        outData.Add("error", responseErrors(result, "company", StatusCodes.BAD_REQUEST))
                        appendError(outData)
                    Else
                        ' Success echoes the caller's input record, including any CF_ keys it
                        ' sent.
                        outData.Add("data", data)
                        appendSuccess(outData)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Reading is not offered on this endpoint; the request gets the shared invalid-request
        ''' response.
        ''' </summary>
        Public Overrides Sub getHandler()
            responseInvalid()
        End Sub
        ''' <summary>
        ''' Deleting goes through the same invalid-request response as GET, so no records are
        ''' touched.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            responseInvalid()
        End Sub
    End Class
End Namespace
