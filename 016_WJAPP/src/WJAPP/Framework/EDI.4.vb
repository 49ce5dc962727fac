#Region " Imports "

Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient

#End Region

Namespace WJAPP.Framework
    Partial Public Class EDI


#Region " Class Level and Shared Declarations "

        ' Class level and Shared Declarations

#Region "Helper utilities "

#End Region

#End Region

#Region " Public Methods "
        Private Function getExistingDetail(ByVal key As Long, ByVal keyName As String, ByRef existingDetailArray As Array) As ASObject
            Dim existing As New ASObject
            ' Keys of zero or less never match. The caller gets an empty ASObject, both here and
            ' when no detail matches.
            If Not key > 0 Then
                Return existing
            Else
                For Each detail As Object In existingDetailArray
                    ' A blank key on a detail counts as 0, so it never equals a positive key.
                    If u.OverrideBlank(detail(keyName), 0L, "") = key Then Return detail
                Next
                Return existing
            End If
        End Function
        Private Sub updateFields(ByRef rec As ASObject, ByRef row As ASObject, Optional ByVal validationScope As GALTEVIO.Framework.Validation.ValidationFieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.AllFields)
            Dim de As DictionaryEntry
            Dim fld As String
            Dim CFkey As String = ""
            Dim CFvalues As String = ""
            Dim CFfields As String = ""

            ' When more than one CF key column is present the last one wins, so CF3Key takes
            ' precedence over CF2Key, and CF2Key over CF1Key.
            If row.ContainsKey("CF1Key") Then CFkey = row.Item("CF1Key")
            If row.ContainsKey("CF2Key") Then CFkey = row.Item("CF2Key")
            If row.ContainsKey("CF3Key") Then CFkey = row.Item("CF3Key")
            'ONLY to Remove EAM project estimate entry dates entry if validation scope specific in file map
            'Added to fed EAM project estimate records to prevent estimate header and detail updates in case of revisions to estimates in V3 since they are driven from EAM 
            'estimate header will be updated from EAM when EAM estimate is approved and or locked and detail values in labor, material, expense, fee, and labor burden forecast will be updated from the EAM when the Pricing 
            If validationScope = GALTEVIO.Framework.Validation.ValidationFieldScope.CustomFieldsHeader Then
                rec.Item("details") = row.Item("details")
                For Each de In columnMapValidationHeader
                    fld = u.OverrideBlank(de.Key)
                    If fld.Length > 0 Then
                        If row.ContainsKey(fld) Then
                            rec.Item(fld) = row.Item(fld)
                        End If
                    End If
                Next
            Else
                For Each de In row
                    fld = u.OverrideBlank(de.Key)

                    If fld = CFkey Or fld = CFvalues Or fld = CFfields Then
                        ' A custom field entry without a values collection is skipped entirely, so
                        ' nothing of it reaches the record.
                        If row.Item(fld).ContainsKey("values") Then
                            If Not rec.ContainsKey(fld) Then
                                rec.Add(fld, New ASObject)
                                rec.Item(fld).Add("values", New ASObject)
                            End If
                            rec.Item(fld).Item("fields") = row.Item(fld).Item("fields")
                            ' Custom field values are merged key by key, not replaced, so values
                            ' already on the record that the row does not mention are kept. The
                            ' field list and hierarchy are replaced outright.
                            If Not rec.Item(fld).Item("values").Equals(row.Item(fld).Item("values")) Then
                                For Each ce As DictionaryEntry In row.Item(fld).Item("values")
                                    rec.Item(fld).Item("values").Item(ce.Key) = ce.Value
                                Next
                            End If
                            rec.Item(fld).Item("hier") = row.Item(fld).Item("hier")
                        End If
                    Else
                        If fld.Length > 0 Then
                            rec.Item(fld) = row.Item(fld)
                        End If
                    End If
                Next
            End If
        End Sub
        Private Sub updateSingleField(ByVal row As ASObject, ByRef dest As ASObject, ByVal fromField As String, ByRef toField As String)
            Try
                If row.ContainsKey(fromField) Then
                    dest.Item(toField) = row.Item(fromField)
                End If
            Catch ex As Exception
                ' Errors are logged and not rethrown, so one bad field does not stop the row.
                appendError("updateSingleField: " & ex.Message, "", 0, "")
            End Try
        End Sub
        Private Function getCF(ByVal entity As String, ByVal prefix As String, ByRef row As ASObject, Optional ByVal CustomFieldKey As Long = 0, Optional ByVal FieldSetKey As Long = 0) As GALTEVIO.Framework.CustomFields
            Dim prefixLen As Integer = prefix.Length
            Dim cf As New GALTEVIO.Framework.CustomFields(s, u.GetConnectionString)
            ' An existing custom field record takes precedence over a field set. If both keys are
            ' zero and entity is empty, no field set is chosen.
            If CustomFieldKey > 0 Then
                cf.ObjectFieldSetKey = CustomFieldKey
            Else
                If FieldSetKey = 0 And entity.Length > 0 Then
                    cf.FieldSetKey = cf.GetFieldSetKey(entity, companyKey)
                Else
                    If FieldSetKey > 0 Then
                        cf.FieldSetKey = FieldSetKey
                    End If
                End If
            End If
            cf.getData(False)

            For Each de As DictionaryEntry In row
                Dim field As String = de.Key.ToString
                If field.Length > prefixLen Then
                    ' For example, prefix "CF_Lead_" and column "CF_Lead_Budget" update field
                    ' "Budget". Mid is 1-based, hence prefixLen + 1. A column equal to the bare
                    ' prefix is skipped.
                    If Left(field, prefixLen) = prefix Then
                        ' Blank cells are skipped so an empty import value does not clear a stored
                        ' custom field.
                        If row.Item(field).Length > 0 Then
                            cf.UpdateField(Mid(field, prefixLen + 1), row.Item(field).ToString, False)
                        End If
                    End If
                End If
            Next

            Return cf
        End Function
        Private Function validateCF(ByVal cf As GALTEVIO.Framework.CustomFields, ByVal cfKey As String, ByRef row As ASObject, ByVal customFieldKey As Long, Optional ByVal updateExisting As Boolean = False) As Boolean
            Dim CFDK As String
            'declare a reference to our data layer framework object
            Dim bCF As New GALTEVIO.Framework.CFManager
            Dim er As ASObject
            Dim fieldKey As String
            Dim strErrors As String

            'reset the newCustomFieldKey
            newCustomFieldKey = 0

            cf.ClearErrors()
            If customFieldKey > 0 Then
                cf.ObjectFieldSetKey = customFieldKey
                cf.getData(False)
            Else
                ' A new custom field record is only created when a field set is known. With
                ' neither key there is nothing to validate and the row passes.
                If cf.FieldSetKey > 0 Then
                    newCustomFieldKey = cf.CreateNew
                Else
                    Return True
                End If
            End If

            'lets pull in the custom fields for our company specific Field Set on page load
            Dim result As ASObject = bCF.loadCF(cf.FieldSetKey, _
                                                0, _
                                                False, _
                                                userKey, _
                                                "", _
                                                False, 0)

            ' populate our field values -  at this time we need to
            ' create a loop that goes through all CF fields
            ' that may exist and update all fields in the
            ' customFields object (which will in turn create our xml
            ' used to save the custom fields.
            For Each lif As ASObject In result.Item("fields")
                ' Row values are keyed by "f" plus the definition key, so FieldDefKey 12 is looked
                ' up as "f12".
                fieldKey = "f" & lif.Item("FieldDefKey")
                If row.Item(cfKey).Item("values").ContainsKey(fieldKey) Then
                    cf.UpdateField(lif.Item("FieldName"), u.OverrideBlank(row.Item(cfKey).Item("values").Item(fieldKey)), False)
                End If
            Next

            'Validate in the Data Layer
            cf.Validated = cf.Validate(updateExisting)
            'Set the Force Update check initially to false, (1: all required fields, 2: only the custom fields passed via xml)
            cf.ForceUpdate = False

            cf.UpdateDatabase()

            If cf.ErrorCount > 0 Then
                addRowError(row, cf.ErrorString, 0)
                Return False
            Else
                'keep the changed CF values to log them to the entity if impType is Project
                If impType = ImportType.Projects Or impType = ImportType.ProjectUpdate Then
                    ' Only the latest call's changes are kept; logCFs logs whatever this list
                    ' holds when it runs.
                    Me.CFchangedValuesList = cf.ChangedValues
                End If
                Return True
            End If
        End Function

        Private Sub logCFs(ByVal projectKey As Long)
            Dim detail As String = String.Empty
            Dim pRow As DataRow = f.GetProjectRow(projectKey)
            Dim PN As String = String.Empty
            ' If the project row is not found, events are still logged, with a blank project
            ' number.
            If Not IsNothing(pRow) Then PN = u.OverrideBlank(pRow("ProjectNumber"), String.Empty)
            If Not IsNothing(CFchangedValuesList) Then 'log the changed CF values to the project
                ' Inside this loop s is the changed-value string and hides the session field s, so
                ' the DBSession cannot be reached here under that name.
                For Each s As String In CFchangedValuesList
                    detail = "Custom Field " & s
                    f.LogEvent(Me.companyKey, Me.userKey, "Project", projectKey, "CF_Field Updated", projectKey, detail, PN, "", 0)
                Next
            End If
        End Sub
        Private Function GetCFPrefix(ByVal ImportType As ImportType, Optional ByVal Scope As EntityUsage = EntityUsage.CustomFieldsDetail) As String
            ' Scope: CustomFields2 is used for Lead company, CustomFields3 is used for Leads contact
            ' CustomFieldsHeader can be used for chidren of leads (Activities, Contacts, Opportunities)
            Select Case ImportType
                Case EDI.ImportType.Leads, EDI.ImportType.Opportunities
                    Select Case Scope
                        Case EntityUsage.CustomFields
                            Return "CF_Lead_"
                        Case EntityUsage.CustomFields2
                            Return "CF_Company_"
                        Case EntityUsage.CustomFields3
                            Return "CF_Contact_"
                        Case Else
                            Return "CF_"
                    End Select
                Case EDI.ImportType.Activities
                    Return "CF_Activity_"
                Case EDI.ImportType.Contacts
                    Return "CF_Contact_"
                Case EDI.ImportType.Projects
                    If Scope = EntityUsage.CustomFieldsHeader Then Return "CF_Project_"
                    ' Projects only take header custom fields; any other scope gets a prefix meant
                    ' to match no ordinary column.
                    Return "CF_NOT_SUPPORTED_"
                Case EDI.ImportType.Employees
                    Return "CF_Employees_"
                Case EDI.ImportType.Companies
                    Return "CF_Company_"
                Case EDI.ImportType.PurchaseOrders, EDI.ImportType.InsertionOrders, EDI.ImportType.BroadcastOrder
                    If Scope = EntityUsage.CustomFieldsHeader Then Return "CF_PO_Header_"
                    Return "CF_PO_Detail_"
                Case EDI.ImportType.Vouchers
                    ' Vouchers share the purchase order custom field prefixes.
                    If Scope = EntityUsage.CustomFieldsHeader Then Return "CF_PO_Header_"
                    Return "CF_PO_Detail_"
                Case Else
                    Return "CF_"
            End Select
        End Function
        Private Function entityModuleImplementsIValidation(ByVal entityModule As Object) As Boolean
            ' A missing module counts as not implementing IValidation.
            If Not (entityModule Is Nothing) Then
                If TypeOf entityModule Is GALTEVIO.Framework.IValidation Then
                    Return True
                End If
            End If
            Return False
        End Function
        Private Function createValidateRow(ByRef row As ASObject) As ASObject
            Dim vrow As New ASObject
            Dim de As DictionaryEntry
            Dim key As String
            Dim fld As String

            For Each de In row
                key = de.Key
                'calling IValidation subclasses to identify the field alias so we can use our standard field names
                If validateRowMap IsNot Nothing Then
                    ' With a map, only mapped keys plus tagged and errors are kept, renamed to the
                    ' standard field names the validators expect. Without a map, every key except
                    ' _updateMode is copied.
                    If validateRowMap.Contains(key) Or key = "tagged" Or key = "errors" Then
                        If key = "tagged" Or key = "errors" Then
                            fld = key
                        Else
                            fld = validateRowMap(key)
                        End If
                        vrow.Item(fld) = de.Value
                    End If
                Else
                    'ignore _updateMode setting, if validateRowMap is Nothing
                    If key <> "_updateMode" Then
                        vrow.Item(key) = de.Value
                    End If
                End If

                ' Details are rebuilt after the key step, so they appear in the validation row
                ' even when the map does not list them. Each detail row is mapped with the same
                ' map.
                If key = "details" Then
                    'go through children
                    Dim vDetail As New ArrayList
                    For x As Integer = 0 To de.Value.Length - 1
                        vDetail.Add(createValidateRow(de.Value(x)))
                    Next
                    vrow.Item("details") = vDetail.ToArray
                End If
            Next

            Return vrow
        End Function
        Private Function validateEntity(ByVal ImportType As ImportType, ByRef Row As ASObject, Optional ByVal EntityModule As Object = Nothing, Optional ByVal ValidationScope As GALTEVIO.Framework.Validation.ValidationFieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.AllFields) As Boolean
            ' This function requires a FunctionObjectName created in the RulesEngine_Audit table UPDATE FunctionObjectName SET FunctionObjectName=SpFunctionName where WhereClause like 'Validate%' or SpFunctionName LIKE 'Data_spValidate%'  
            ' Create validation object and fill it with the data from the import row

            ' We need to call prepImport before validation because the module can manipulate the valRow and manipulate columnMas accordingly (it can delete /add columnMap rows to tell validateData what value(s) to validate)
            v.row = Row


            ' prepImport runs first because the module may add or remove column map entries that
            ' validateData then relies on.
            If EntityModule.prepImport(v) Then
                'validate row (call data level routines). Sets v.errors array using addRowError
                If EntityModule.validateData(v) Then

                    For Each vDeInternalColumnsHeader As DictionaryEntry In v.internalColumnsHeader
                        Dim key As String = u.OverrideBlank(vDeInternalColumnsHeader.Key)
                        If key.Length > 0 Then
                            Row(vDeInternalColumnsHeader.Key) = v.row(vDeInternalColumnsHeader.Key)
                        End If
                    Next
                    For Each vDeInternalColumnsDetail As DictionaryEntry In v.internalColumnsDetail
                        Dim key As String = u.OverrideBlank(vDeInternalColumnsDetail.Key)
                        If key.Length > 0 Then

                            If Row.ContainsKey("details") Then
                                For i As Integer = 0 To Row.Item("details").Length - 1
                                    ' Detail internal columns are copied back by position, so
                                    ' v.row must hold the same details in the same order and count
                                    ' as Row, or the wrong line gets the value or the index runs
                                    ' past the end.
                                    Row.Item("details")(i).Item(vDeInternalColumnsDetail.Key) = v.row.Item("details")(i).Item(vDeInternalColumnsDetail.Key)

                                    ' Internal detail columns are registered in the detail map so
                                    ' later steps treat them as mapped; the check keeps a second
                                    ' row from adding the same key twice.
                                    If Not columnMapValidationDetail.ContainsKey(vDeInternalColumnsDetail.Key) Then
                                        columnMapValidationDetail.Add(vDeInternalColumnsDetail.Key, vDeInternalColumnsDetail.Key)
                                    End If
                                Next
                            End If
                        End If
                    Next

                    Return True
                Else
                    'row errors are packaged up and sent back to the form in processFile
                    Return False
                End If
            Else
                Return False
            End If
        End Function
        Private Sub updateExistingAddr(ByRef req As GALTEVIO.Framework.RemoteObjectRequest, ByRef row As ASObject, ByVal addrType As String, ByRef addrList As Array, ByVal addrTargetName As String)
            Dim x As Integer

            Dim addr As New ASObject
            Dim thisAddr As New ASObject
            For x = 0 To addrList.Length - 1
                thisAddr = addrList(x)
                ' The first address with a matching name is used. If none matches, an empty
                ' ASObject is passed to updateAddress.
                If thisAddr.Item("AddressName") = addrTargetName Then
                    addr = thisAddr
                    Exit For
                End If
            Next

            updateAddress(req, addr, row, addrType)

        End Sub

#End Region

    End Class

End Namespace
