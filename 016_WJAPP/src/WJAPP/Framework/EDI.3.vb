' Runs one incoming record through the standard import path. It builds column maps, looks up an
' existing entity to decide between add and update, then validates the header fields and up to
' three custom-field sets. In parent/child mode it also validates each detail line. The validated
' rows go into a request whose sub-parameters split rows into inserted, updated and deleted arrays
' by import type, and the request goes to the entity-module method for that type only when no
' error was recorded. The work runs through state held on the class, such as impType, companyKey,
' req, v, resp, hasErrors, newCustomFieldKey and parentChildMode.
Imports MELVOTRO
Imports System.Collections.Generic
Imports System.Web.HttpUtility
Imports nsoftware.InEBank
Imports nsoftware.IPWorksSSL
Imports ComponentSpace.Saml2
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Framework
Partial Public Class EDI

#Region " Standard Processing System "

    ''' <summary>
    ''' Returns one of three things. If the lookup flags an error it returns the input row
    ''' unchanged. If custom-field or detail custom-field validation fails it returns parm with its
    ''' errors. Otherwise it returns resp, which is the module's response, or parm itself when
    ''' errors were found after validation. UpdateExisiting controls whether an existing record is
    ''' looked up and whether existing detail rows are reused; it defaults to True.
    ''' </summary>
    Function ProcessDataStandard(data As Object, Optional UpdateExisiting As Boolean = True) As ASObject

        Dim dataRow As ASObject
        ' dataRow is the same object as data, only typed, so later reads of dataRow("...") see the
        ' caller's incoming values.
        dataRow = CType(data, ASObject)
        ' Each call rebuilds the header column maps from the record's own validationFieldMap, so
        ' records with different maps can pass through the same instance.
        createColumnMaps(CType(data("validationFieldMap"), Hashtable))
        ' Detail maps are read only from the first detail row, so every detail line is validated
        ' against that row's validationFieldMapDetail. A missing, empty or blank details list
        ' leaves only the header maps.
        If Not data("details") Is Nothing Then
            If data("details").Length > 0 Then
                If OverrideBlank(data("details")(0)("validationFieldMapDetail")).Length > 0 Then
                    appendDetailColumnMaps(data("details")(0)("validationFieldMapDetail"))
                End If
            End If
        End If

        ' The flag is reset per record because the lookup, the detail loop and the error branches
        ' below all set it, and a value left over from the previous record would block dispatch.
        hasErrors = False

        'do a data lookup to see if we need to add or update
        Dim parm As New ASObject
        ' Companies and contacts are scoped by OwnerCompanyKey; every other type is scoped by
        ' CompanyKey. This starting parm is only kept when UpdateExisiting is False, because the
        ' lookup below replaces parm entirely.
        If impType = ImportType.Companies Or impType = ImportType.Contacts Then
            parm("OwnerCompanyKey") = companyKey
        Else
            parm("CompanyKey") = companyKey
        End If

        If UpdateExisiting Then
            ' parm becomes whatever the lookup returns for this import type and row, so from here
            ' on it carries any existing keys, detail rows and address data found for the record.
            parm = FindMatchingEntityRecord(impType, dataRow)
        End If

        'check for errors from the lookup.  If errors exist, return out now
        If hasErrors Then
            ' The original input row is returned, not the lookup result, so nothing past this
            ' point runs for a record whose lookup failed.
            Return dataRow
        End If

        ' Each of the three custom-field sets can name, through the row's CFnEntityKeyField, which
        ' parm column holds the existing custom-field record key. For example, if
        ' CF1EntityKeyField names a column whose parm value is 42, then cf1key is 42. If the field
        ' is absent the key stays at the Long default of 0, and a null value is overridden to 0 as
        ' well.
        Dim cf1key As Long
        Dim cf2key As Long
        Dim cf3key As Long
        If dataRow.ContainsKey("CF1EntityKeyField") Then
            cf1key = OverrideNull(parm(dataRow("CF1EntityKeyField")), 0)
        End If
        If dataRow.ContainsKey("CF2EntityKeyField") Then
            cf2key = OverrideNull(parm(dataRow("CF2EntityKeyField")), 0)
        End If
        If dataRow.ContainsKey("CF3EntityKeyField") Then
            cf3key = OverrideNull(parm(dataRow("CF3EntityKeyField")), 0)
        End If

        'run a data validation on the entire record
        Dim vr As ASObject = createValidateRow(dataRow)
        ' In parent/child mode only header fields are validated here and the details get their own
        ' pass later; otherwise all fields are checked at once. A truthy isImport selects import
        ' mode. v is replaced for each detail line later, so the failure branch at the end reads
        ' this header instance only because the detail loop is never reached on that path.
        v = New Validation(entityModule, columnMapValidationHeader, vr, userKey, IIf(parentChildMode, ValidationScope.HeaderOnly, ValidationScope.AllFields), IIf(OverrideBlank(data("isImport"), False, ""), Validation.ValidationMode.ImportMode, Validation.ValidationMode.NormalMode))

        ' Errors go into the "errors" column, the same key that parm, vd and resp are checked for
        ' throughout the rest of the method.
        v.errorColumn = "errors"
        ' The field update runs before validateEntity, so the entity check sees parm after the
        ' validated row's header fields have been applied.
        updateFields(parm, vr, Validation.ValidationFieldScope.HeaderOnly)
        ' A failed entity check skips everything below and falls through to the final Else, which
        ' copies the validator's error text onto parm.
        If validateEntity(impType, parm, entityModule, IIf(parentChildMode, ValidationScope.HeaderOnly, ValidationScope.AllFields)) Then
            'validate the custom fields
            If Not OverrideBlank(data("skip_cf_validation"), False, "") Then
                ' Each custom-field set is only processed when the lookup result defines its
                ' CFnKey. The value of CFnKey is itself a column name, so parm(parm("CF1Key"))
                ' reads the record key stored under that column.
                If parm.ContainsKey("CF1Key") Then
                    'check if we are coming in from an update or not
                    CFH = getCF(parm("CF1Entity"), parm("CF1Prefix"), parm(parm("CF1Key")), cf1key, parm("FieldSetKey"))
                    ' Custom fields are treated as an update only for a non-import call that is
                    ' allowed to update. For example, UpdateExisiting True with isImport True
                    ' gives isUpdate False.
                    Dim isUpdate As Boolean
                    If UpdateExisiting And Not OverrideBlank(data("isImport"), False, "") Then
                        isUpdate = True
                    Else
                        isUpdate = False
                    End If
                    ' The method stops at the first failing set and returns parm. A pre-existing
                    ' "errors" key on parm also counts as failure even when validateCF returns
                    ' True.
                    If Not validateCF(CFH, parm("CF1Key"), parm, cf1key, isUpdate) Or parm.ContainsKey("errors") Then
                        Return parm
                    End If
                    'check to see if a new record was added so the CF_Audit is not done twice
                    If newCustomFieldKey > 0 Then
                        ' The new key is written into the column that CF1EntityKeyField names, so
                        ' the later save targets the record that was just created instead of
                        ' creating another one.
                        parm("UpdateCustomFieldKey") = 1
                        parm(parm("CF1EntityKeyField")) = newCustomFieldKey
                    End If
                    ' newCustomFieldKey is shared state, so it is cleared after each set. Without
                    ' this, the CF2 and CF3 checks would see the key left over from CF1.
                    newCustomFieldKey = 0
                End If
                If parm.ContainsKey("CF2Key") Then
                    ' The second and third custom-field sets pass 0 as the field set key, whereas
                    ' the first set passes parm("FieldSetKey").
                    CFH = getCF(parm("CF2Entity"), parm("CF2Prefix"), parm(parm("CF2Key")), cf2key, 0)
                    Dim isUpdate As Boolean
                    If UpdateExisiting And Not OverrideBlank(data("isImport"), False, "") Then
                        isUpdate = True
                    Else
                        isUpdate = False
                    End If
                    If Not validateCF(CFH, parm("CF2Key"), parm, cf2key, isUpdate) Or parm.ContainsKey("errors") Then
                        Return parm
                    End If
                    If newCustomFieldKey > 0 Then
                        ' Each set has its own flag (UpdateCustomFieldKey, UpdateCustomFieldKey2,
                        ' UpdateCustomFieldKey3), so a new record in one set does not mark the
                        ' others.
                        parm("UpdateCustomFieldKey2") = 1
                        parm(parm("CF2EntityKeyField")) = newCustomFieldKey
                    End If
                    newCustomFieldKey = 0
                End If
                If parm.ContainsKey("CF3Key") Then
                    CFH = getCF(parm("CF3Entity"), parm("CF3Prefix"), parm(parm("CF3Key")), cf3key, 0)
                    Dim isUpdate As Boolean
                    If UpdateExisiting And Not OverrideBlank(data("isImport"), False, "") Then
                        isUpdate = True
                    Else
                        isUpdate = False
                    End If
                    If Not validateCF(CFH, parm("CF3Key"), parm, cf3key, isUpdate) Or parm.ContainsKey("errors") Then
                        Return parm
                    End If
                    If newCustomFieldKey > 0 Then
                        parm("UpdateCustomFieldKey3") = 1
                        parm(parm("CF3EntityKeyField")) = newCustomFieldKey
                    End If
                    newCustomFieldKey = 0
                End If
            End If

            'clear any loaded parameters
            req.clearParams()

            ' The header goes into the request under the entity name that GetEntity returns for
            ' update usage. The type-specific parameters added below sit alongside it in the same
            ' request.
            req.addParam(GetEntity(impType, EntityUsage.Update), parm)
            'run a data validation on the detail lines
            Dim aic As ArrayList = Nothing
            ' Detail lines are only validated in parent/child mode with a clean header. aic
            ' gathers the detail rows that pass validation; it stays Nothing on every other path,
            ' and the ProjectTasks and Campaign branches below iterate it.
            If parentChildMode And Not hasErrors Then
                Dim details As Array = vr("details")
                aic = New ArrayList
                If details IsNot Nothing Then
                    ' taskMatch is declared outside the loop so each new matcher can be built from
                    ' the previous one.
                    Dim taskMatch As ProjectTaskMatch = Nothing
                    For i As Integer = 0 To details.Length - 1
                        'header has no errors.  run detail validations
                        Dim vd As New ASObject
                        If impType = ImportType.Campaign Then
                            'set defaults for the campaign
                            vd = data("details")(i)
                            ' For campaign rows whose Action is u, update, d or delete (in any
                            ' case), the segment key is resolved by name. For example, Action "U"
                            ' with SegmentName "West" takes the key only if exactly one row in
                            ' parm("segments") has that name; zero or several matches give 0.
                            If OverrideBlank(vd("Action")).ToString.ToLower = "u" Or OverrideBlank(vd("Action")).ToString.ToLower = "update" Or OverrideBlank(vd("Action")).ToString.ToLower = "d" Or OverrideBlank(vd("Action")).ToString.ToLower = "delete" Then

                                Dim csDT As DataTable = parm("segments")
                                Dim vRows As New DataView(csDT)
                                ' Single quotes are doubled because DataView.RowFilter uses quoted
                                ' string literals, so a name like O'Neil would otherwise break the
                                ' filter expression.
                                vRows.RowFilter = "SegmentName = '" + Replace(CStr(vd("SegmentName")), "'", "''") + "'"
                                Dim csKey As Long = 0
                                If vRows.Count = 1 Then
                                    csKey = Long.Parse(vRows(0).Item("CampaignSegmentKey").ToString)
                                End If
                                ' A CampaignSegmentKey supplied on the detail row takes priority
                                ' over the one looked up by name.
                                If IsNothing(vd("CampaignSegmentKey")) Then
                                    vd("CampaignSegmentKey") = csKey
                                End If
                            End If

                        End If

                        'set vd if existing detail is found
                        If UpdateExisiting And Not IsNothing(parm(DetailObjectName)) Then
                            ' Project tasks are matched by content, not by position. The incoming
                            ' row's ServiceKey and UserID are lowercased and searched for in the
                            ' existing detail list, and the incoming row is used when no existing
                            ' assignment matches.
                            If impType = ImportType.ProjectTasks Then
                                taskMatch = New ProjectTaskMatch(taskMatch)
                                Dim srcHash As List(Of ASObject) = parm(DetailObjectName)
                                Dim srcData As ASObject = data("details")(i)
                                taskMatch.serviceKey = OverrideBlank(srcData("ServiceKey")).ToString.ToLower
                                taskMatch.useridKey = OverrideBlank(srcData("UserID")).ToString.ToLower
                                vd = srcHash.Find(AddressOf taskMatch.ProjectTasksCompare)
                                If IsNothing(vd) Then
                                    vd = data("details")(i)
                                End If
                            Else
                                ' Other types pair detail i with existing detail i by position.
                                ' When fewer existing rows exist than incoming ones, the index
                                ' exception falls back to the incoming row, and an empty existing
                                ' list does the same without trying.
                                If parm(DetailObjectName).length > 0 Then
                                    Try
                                        vd = parm(DetailObjectName)(i)
                                    Catch ex As IndexOutOfRangeException
                                        vd = data("details")(i)
                                    End Try
                                Else
                                    vd = data("details")(i)
                                End If
                            End If
                        Else
                            vd = data("details")(i)
                        End If

                        ' A fresh validator is built for each detail, using the detail column maps
                        ' and that detail's entry in the validation row. It replaces the header
                        ' validator held in v.
                        v = New Validation(entityModule, columnMapValidationDetail, vr("details")(i), userKey, Validation.ValidationFieldScope.DetailOnly, IIf(OverrideBlank(data("isImport")), Validation.ValidationMode.ImportMode, Validation.ValidationMode.NormalMode))
                        v.errorColumn = "errors"
                        ' Values from the validation row are applied to vd, which may be an
                        ' existing record found above, before the entity check runs on it.
                        updateFields(vd, vr("details")(i), Validation.ValidationFieldScope.DetailOnly)
                        If validateEntity(impType, vd, entityModule, Validation.ValidationFieldScope.DetailOnly) Then
                            'update the hash for each item so the errors are set for the detail
                            aic.Add(vd)

                            'validate any detail custom fields
                            CFD = getCF(GetEntity(impType, EntityUsage.CustomFieldsDetail), GetCFPrefix(impType, EntityUsage.CustomFieldsDetail), parm("details")(i), cf1key, OverrideBlank(vd("FieldSetKey"), 0, ""))
                            Dim isUpdate As Boolean
                            If UpdateExisiting And Not OverrideBlank(data("isImport"), False, "") Then
                                isUpdate = True
                            Else
                                isUpdate = False
                            End If
                            If Not IsNothing(vd("CF1Key")) Then
                                ' A failing detail custom-field check copies that detail's errors
                                ' onto the matching parm detail row, marks the header, and returns
                                ' immediately, so later detail lines are never validated.
                                If Not validateCF(CFD, vd("CF1Key"), vd, cf1key, isUpdate) Or dataRow("1") <> "" Then
                                    parm("details")(i)("errors") = vd("errors")
                                    addRowError(parm, "One of the children rows has an error.", 0)
                                    hasErrors = True
                                    Return parm
                                End If
                            End If
                            'check to see if a new record was added so the CF_Audit is not done twice
                            If newCustomFieldKey > 0 Then
                                ' When a custom-field record was created during detail validation,
                                ' its key is stored on the detail row under CustomFieldKey.
                                vd("UpdateCustomFieldKey") = 1
                                vd("CustomFieldKey") = newCustomFieldKey
                            End If
                            If dataRow("1") <> "" Then
                                hasErrors = True
                            End If

                        Else
                            ' A detail that fails entity validation gets its errors recorded on
                            ' parm's copy of that row. The loop keeps going so that every line
                            ' reports its own problems.
                            addRowError(parm("details")(i), vd("errors"), 0)
                            hasErrors = True
                        End If
                    Next


                    'add the new and updated detail lines to the request header
                    If Not hasErrors Then
                        ' Validated detail rows are split by their flags. updateItem = 1 is tested
                        ' first, so a row with both updateItem and deleteItem set to 1 is treated
                        ' as an update. A row with neither flag set is inserted.
                        Dim alAdd As New ArrayList
                        Dim alUp As New ArrayList
                        Dim alDel As New ArrayList
                        Dim ParamsInsDetail As New ASObject
                        For Each x In aic
                            If OverrideBlank(x("updateItem"), 0, "") = 1 Then
                                alUp.Add(x)
                            ElseIf OverrideBlank(x("deleteItem"), 0, "") = 1 Then
                                alDel.Add(x)
                            Else
                                alAdd.Add(x)
                            End If
                        Next
                        ' ToArray turns each list into a plain array. An empty list still yields
                        ' an empty array rather than Nothing.
                        ParamsInsDetail("insertedItems") = alAdd.ToArray
                        ParamsInsDetail("updatedItems") = alUp.ToArray
                        ParamsInsDetail("deletedItems") = alDel.ToArray
                        req.addParam("lines", ParamsInsDetail)
                    Else
                        ' The header gets a generic message only if nothing more specific is
                        ' already recorded on it.
                        If Not parm.ContainsKey("errors") Then
                            If parentChildMode Then
                                addRowError(parm, "not imported.  Please click the Details column to see more information.", 0)
                            Else
                                addRowError(parm, "not imported", 0)
                            End If
                        End If
                        'if detail validation failed, set the error on each line
                        For i As Integer = 0 To details.Length - 1
                            ' Every detail line that has no error of its own is marked as not
                            ' imported, so the caller can see that the whole set was rejected and
                            ' not just the failing lines.
                            If Not parm("details")(i).ContainsKey("errors") Then
                                addRowError(parm("details")(i), "not imported", 0)
                            End If
                        Next
                    End If
                End If


            End If

            ' This block adds the type-specific sub-parameters the entity module expects. Most
            ' simple list types send the single header row as a one-row "lines" set: it is an
            ' update when its key field is greater than 0 and an insert otherwise, and the deleted
            ' set is always empty.
            Select Case impType
                Case ImportType.Contacts, ImportType.Employees, ImportType.Leads
                    'entities with contact addresses
                    req.addParam("addresses", New ASObject)
                    ' When parm's _updateMode is set, each of the four address kinds is matched
                    ' against the existing itemAddress rows. Otherwise each kind is built from
                    ' parm into a fresh ASObject, so one kind's values never carry into the next.
                    If parm("_updateMode") Then
                        updateExistingAddr(req, parm, "Business", itemAddress, "Business")
                        updateExistingAddr(req, parm, "PersonalWork", itemAddress, "PersonalWork")
                        updateExistingAddr(req, parm, "Home", itemAddress, "Home")
                        updateExistingAddr(req, parm, "Other", itemAddress, "Other")
                    Else
                        Dim addVar As New ASObject
                        updateAddress(req, addVar, parm, "Business")
                        addVar = New ASObject
                        updateAddress(req, addVar, parm, "PersonalWork")
                        addVar = New ASObject
                        updateAddress(req, addVar, parm, "Home")
                        addVar = New ASObject
                        updateAddress(req, addVar, parm, "Other")
                    End If
                ' For example, an ActivityTypeKey of 17 puts parm in updatedItems and leaves
                ' insertedItems empty. A blank key falls back to 0 and makes it an insert.
                Case ImportType.ActivityTypes
                    'activity types
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("ActivityTypeKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split as above, decided by CalendarResourceKey.
                Case ImportType.CalendarResources
                    'calendar resources
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("CalendarResourceKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by CalendarTypeKey. These rows are later sent
                ' through updateMeetingTypes.
                Case ImportType.CalendarTypes
                    'calendar types
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("CalendarTypeKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Company imports send an address object under tAddress instead of a "lines" set.
                Case ImportType.Companies
                    'company
                    req.addParam("tAddress", New ASObject())
                    ' This branch reads _updateMode from the incoming data, whereas the contact
                    ' branch reads it from parm.
                    If data("_updateMode") Then
                        Dim addressName As String = "Company Address"
                        ' The existing address whose AddressKey equals parm's DefaultAddressKey
                        ' supplies the address name. If no address matches, the name stays
                        ' "Company Address".
                        For pL As Integer = 0 To itemAddress.Length - 1
                            If parm("DefaultAddressKey") = itemAddress(pL)("AddressKey") Then
                                addressName = itemAddress(pL)("AddressName")
                                Exit For
                            End If
                        Next
                        updateExistingAddr(req, parm, "Company", itemAddress, addressName)
                    Else
                        Dim addVar As New ASObject
                        updateAddress(req, addVar, parm, "Company")
                    End If
                ' Same single-row split, decided by CompanyTypeKey.
                Case ImportType.CompanyTypes
                    'company types
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("CompanyTypeKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by CurrencyRateKey. The dispatch below also
                ' copies these lines into a "rates" parameter.
                Case ImportType.CurrencyRates
                    'currencyrates
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("CurrencyRateKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by CCEntryKey.
                Case 62
                    'currency type (costcenters)
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("CCEntryKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by DepartmentKey.
                Case ImportType.Departments
                    'departments
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("DepartmentKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by ClassKey. These rows are sent through
                ' updateClass.
                Case ImportType.GLClasses
                    'classes
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("ClassKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Invoice lines are only built when no "lines" parameter is present on the request
                ' already.
                Case ImportType.Invoices
                    'invoices
                    If IsNothing(req("parameters")("lines")) Then
                        Dim alAdd As New ArrayList
                        Dim alUp As New ArrayList
                        Dim alDel As New ArrayList
                        Dim ParamsInsDetail As New ASObject

                        'get existing custom fields and details
                        Dim invReq As New RemoteObjectRequest(companyKey, userKey)
                        ' The existing invoice is loaded with the key taken from the header
                        ' parameter already in the request, so that its current lines can be sent
                        ' back with the header.
                        invReq.addParam("InvoiceKey", req("parameters")("Invoice")("InvoiceKey"))
                        invReq.addParam("lists", "")

                        Dim getData As ASObject = entityModule.loadModule(invReq)

                        ' Nothing is inserted or deleted here. Every existing line is resent as an
                        ' update.
                        ParamsInsDetail("insertedItems") = New Object() {}
                        If Not IsNothing(getData("data")("lines")) Then
                            ParamsInsDetail("updatedItems") = getArrayListFromDataTable(getData("data")("lines"), Nothing).ToArray
                            ' Each reloaded line carries its key as InvoiceLineKey, and that value
                            ' is copied into InvoiceDetailKey on the same row.
                            For Each x In ParamsInsDetail("updatedItems")
                                x("InvoiceDetailKey") = x("InvoiceLineKey")
                            Next
                        Else
                            ' An invoice with no loaded lines still sends an empty updated set, so
                            ' the "lines" parameter always has all three keys.
                            ParamsInsDetail("updatedItems") = New Object() {}
                        End If
                        ParamsInsDetail("deletedItems") = New Object() {}
                        req.addParam("lines", ParamsInsDetail)
                    End If
                ' Same single-row split, decided by MediaMarketKey.
                Case ImportType.MediaMarkets
                    'media markets (shares)

                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("MediaMarketKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by OfficeKey.
                Case ImportType.Office
                    'office
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("OfficeKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by OpportunityOutcomeKey.
                Case ImportType.OpportunityOutcome
                    'opportunity outcome
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("OpportunityOutcomeKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by OpportunityStageKey.
                Case ImportType.OpportunityStage
                    'opportunity stage
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("OpportunityStageKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by OpportunityStatusKey.
                Case ImportType.OpportunityStatus
                    'opportunity status
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("OpportunityStatusKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by PaymentMethodKey.
                Case ImportType.PaymentMethods
                    'payment method
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("PaymentMethodKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)

                ' Same single-row split, decided by PaymentTermsKey.
                Case ImportType.PaymentTerms
                    'payment terms
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("PaymentTermsKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by ProjectBillingStatusKey.
                Case ImportType.ProjectBillingStatus
                    'project - billing status
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("ProjectBillingStatusKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by ProjectStatusKey.
                Case ImportType.ProjectStatus
                    'project status
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("ProjectStatusKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)


                ' Project task rows are sent under "assignments" instead of "lines". Each
                ' validated detail row is classified separately by checking the database.
                Case ImportType.ProjectTasks
                    'project staff
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    For Each x In aic

                        ' Only the exact lowercase Action "delete" sends a row to the deleted set.
                        ' Any other value, including "d" or "Delete", goes on to the lookup.
                        If OverrideBlank(x("Action"), "") = "delete" Then
                            alDel.Add(x)
                        Else
                            'look up an existing task assignment
                            d.RemoveParameters(False)
                            ' Parameters from the previous loop pass are cleared first, so each
                            ' lookup sends only this row's task, user and service keys.
                            d.AddParameter("@TaskKey", x("TaskKey"), 0, 0)
                            d.AddParameter("@UserKey", x("UserKey"), 0, 0)
                            d.AddParameter("@ServiceKey", x("ServiceKey"), 0, 0)
                            ' A row that already exists for the same task, user and service
                            ' becomes an update and carries the found TaskUserKey. If no row is
                            ' found, it is inserted.
                            Dim TempRow As DataRow = d.ExecuteDataRow("sptTaskUserGetByTaskServiceUser")
                            If Not IsNothing(TempRow) Then
                                x("TaskUserKey") = OverrideBlank(TempRow("TaskUserKey"), 0, "")
                                alUp.Add(x)
                            Else
                                alAdd.Add(x)
                            End If
                        End If

                    Next
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = alDel.ToArray
                    req.addParam("assignments", ParamsInsDetail)

                ' The four item import types share one split, decided by ItemKey.
                Case ImportType.ExpenseReportItems, ImportType.PurchaseItems, ImportType.BroadcastItems, ImportType.PrintItems
                    'Item (Products or Services)
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("ItemKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)

                ' Same single-row split, decided by ReportGroupKey.
                Case ImportType.ReportGroups
                    'Report Groups
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("ReportGroupKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)

                ' Same single-row split, decided by RequestRejectReasonKey.
                Case ImportType.RequestRejectReasons
                    'Rejection Reasons
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("RequestRejectReasonKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)

                ' Same single-row split, decided by SourceKey.
                Case ImportType.Sources
                    'Lead Sources
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("SourceKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by TitleKey. These rows are sent through
                ' updateTitle.
                Case ImportType.Titles
                    'titles
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("TitleKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by WorkTypeKey.
                Case ImportType.WorkTypes
                    'work types
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("WorkTypeKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by WriteOffReasonKey.
                Case ImportType.WriteOffReason
                    'WriteOff Reasons
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("WriteOffReasonKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)
                Case ImportType.Conversations
                    'conversations
                    Dim alTo As New ArrayList
                    ' Conversations always send an empty recipient array.
                    req.addParam("emailTo", alTo.ToArray)
                ' Campaign segment rows come from the validated details. d/delete and u/update are
                ' matched in any case, and any other Action, including blank, makes the row an
                ' insert.
                Case ImportType.Campaign
                    'campaign segments
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim segmentRows As Object() = parm("details")
                    For Each x In aic
                        If OverrideBlank(x("Action"), "").ToLower = "delete" Or OverrideBlank(x("Action"), "").ToLower = "d" Then
                            alDel.Add(x)
                        ElseIf OverrideBlank(x("Action"), "").ToLower = "update" Or OverrideBlank(x("Action"), "").ToLower = "u" Then
                            ' An update row that still has no CampaignSegmentKey, even after the
                            ' name lookup above, gets 255.
                            If IsNothing(x("CampaignSegmentKey")) Then
                                x("CampaignSegmentKey") = 255
                            End If
                            alUp.Add(x)
                        Else
                            alAdd.Add(x)
                        End If
                    Next
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = alDel.ToArray
                    req.addParam("lines", ParamsInsDetail)
                ' Same single-row split, decided by AssignmentKey.
                Case ImportType.ProjectStaffRates
                    'project staff rates
                    Dim alAdd As New ArrayList
                    Dim alUp As New ArrayList
                    Dim alDel As New ArrayList
                    Dim ParamsInsDetail As New ASObject
                    Dim x As ASObject = parm
                    If OverrideBlank(x("AssignmentKey"), 0, "") > 0 Then
                        alUp.Add(x)
                    Else
                        alAdd.Add(x)
                    End If
                    ParamsInsDetail("insertedItems") = alAdd.ToArray
                    ParamsInsDetail("updatedItems") = alUp.ToArray
                    ParamsInsDetail("deletedItems") = New Object() {}
                    req.addParam("lines", ParamsInsDetail)


            End Select

            ' The request is only sent when neither the header nor any detail recorded an error.
            ' Each import type is routed to its own module method, and types not listed fall
            ' through to UpdateEDI.
            If Not hasErrors Then
                Select Case impType
                    Case ImportType.Vouchers, ImportType.JournalEntries, ImportType.Leads, ImportType.MediaPlans, ImportType.MediaPlanVouchers, ImportType.MediaPlanRelease
                        resp = entityModule.updateData(req)
                    Case ImportType.GLClasses 'classes
                        resp = entityModule.updateClass(req)
                    Case ImportType.Titles
                        resp = entityModule.updateTitle(req)
                    Case ImportType.WriteOffReason
                        resp = entityModule.updateData(req)
                    Case 62 'cost centers
                        resp = entityModule.updateData(req)
                    Case ImportType.RequestRejectReasons 'rejection reasons
                        resp = entityModule.updateRequestRejectReasons(req)
                    Case ImportType.MediaMarkets 'media markets
                        resp = entityModule.updateMediaMarkets(req)
                    Case ImportType.CalendarTypes 'calendar types
                        resp = entityModule.updateMeetingTypes(req)
                    Case ImportType.Office
                        resp = entityModule.updateOffice(req)
                    Case ImportType.OpportunityOutcome
                        resp = entityModule.updateOppOutcomes(req)
                    Case ImportType.OpportunityStage
                        resp = entityModule.updateOppStages(req)
                    Case ImportType.OpportunityStatus 'opportunity status
                        resp = entityModule.updateOppStatus(req)
                    Case ImportType.CompanyTypes 'company types
                        resp = entityModule.updateCompanyTypes(req)
                    Case ImportType.PaymentMethods
                        resp = entityModule.updateData(req)
                    Case ImportType.PaymentTerms
                        resp = entityModule.updateData(req)
                    Case ImportType.ProjectBillingStatus 'project billing status
                        resp = entityModule.updateProjectBillingStatus(req)
                    Case ImportType.ProjectStatus 'project status
                        resp = entityModule.updateProjectStatus(req)
                    Case ImportType.ReportGroups
                        resp = entityModule.updateReportGroup(req)
                    Case ImportType.Sources
                        resp = entityModule.updateSources(req)
                    Case ImportType.CalendarResources
                        resp = entityModule.updateCalendarResources(req)
                    Case ImportType.ActivityTypes
                        resp = entityModule.updateActivityTypes(req)
                    Case ImportType.Departments
                        resp = entityModule.updateDepartment(req)
                    Case ImportType.CurrencyRates
                        ' The lines built earlier for currency rates are sent a second time under
                        ' "rates", because this route uses updateRates.
                        Dim rateLines As Object = req("parameters")("lines")
                        req.addParam("rates", rateLines)
                        resp = entityModule.updateRates(req)

                    Case ImportType.Projects
                        'update an existing project or add a new one

                        Dim projectKey As Long = 0
                        ' A positive entity key means the project already exists and is updated;
                        ' otherwise a new project is added. The two calls return the new key in
                        ' different places, resp("data")("ProjectKey") and resp("projectKey"), and
                        ' logCFs then uses that key.
                        If parm(GetEntityKeyField(ImportType.Projects, ValidationScope.AllFields)) > 0 Then
                            resp = entityModule.update(req)
                            projectKey = resp("data")("ProjectKey")
                        Else
                            'add a new project
                            resp = entityModule.addNewProject(req)
                            projectKey = resp("projectKey")
                        End If

                        logCFs(projectKey)

                    Case ImportType.ProjectUpdate
                        'only update existing projects
                        If parm(GetEntityKeyField(ImportType.ProjectUpdate, ValidationScope.AllFields)) > 0 Then
                            ' When the project key is not positive, no request is sent from this
                            ' branch and no custom fields are logged.
                            resp = entityModule.update(req)
                            logCFs(resp("data")("ProjectKey"))
                        End If

                    ' AddMultiple passes the whole prepared request to updateMultiple.
                    Case ImportType.AddMultiple
                        resp = entityModule.updateMultiple(req)
                    Case ImportType.TimeSheets
                        'Time
                        resp = entityModule.updateTimeEntry(req)
                    Case ImportType.PurchaseItems
                        resp = entityModule.updateItem(req)
                    Case ImportType.ExpenseReportItems, ImportType.BroadcastItems, ImportType.PrintItems
                        'items
                        resp = entityModule.updateItem(req)
                    Case Else
                        resp = entityModule.UpdateEDI(req)

                End Select

                'check for errors
                If resp.ContainsKey("errors") Then
                    ' Each returned error is added to parm. Its "message" value is used when
                    ' present, and otherwise the entry's string form.
                    For i As Integer = 0 To resp("errors").Count - 1
                        If resp("errors")(i).ContainsKey("message") Then
                            addRowError(parm, resp("errors")(i)("message"), 0)
                        Else
                            addRowError(parm, resp("errors")(i).ToString, 0)
                        End If
                    Next
                ElseIf resp.ContainsKey("accessDenied") Then
                    ' An access-denied response has its error recorded on resp itself, which is
                    ' the object this method returns.
                    addRowError(resp, "Access Denied", 0)
                Else
                    ' On success, the entity key is moved to the top level of resp from
                    ' resp("data") when it is missing there, so callers can read it under the same
                    ' field name for every import type.
                    If Not resp.ContainsKey(GetEntityKeyField(impType, ValidationScope.AllFields)) Then
                        resp(GetEntityKeyField(impType, ValidationScope.AllFields)) = resp("data")(GetEntityKeyField(impType, ValidationScope.AllFields))
                    End If
                End If

            Else
                'copy validation row into resp, to preserve the original data that was sent
                resp = parm
            End If

        Else
            ' The validator's error text is read as a single string. parm's errors are then
            ' replaced by a new list holding only that text.
            Dim exisError As String = CType(v.row("errors"), String)
            parm("errors") = New ArrayList
            addRowError(parm, exisError, 0)
            resp = parm
        End If

        ' Depending on the branch taken above, resp is the module response, parm when errors were
        ' found after validation, or parm when entity validation failed.
        Return resp
    End Function

#End Region

End Class
End Namespace
