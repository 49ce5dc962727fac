' Loads, checks and stores custom-field values attached to business records, and prepares them for
' reports. loadCF builds the object the client edits: "fields" (definition rows), "values" keyed
' "f" plus FieldDefKey, and "hier" (display-when rules). validate, save, Copy, UpdateDatabase and
' updateMergedCustomFields all read that same shape back. Day-first and year-first culture dates
' go through FormatDate with the user's culture on load and are rearranged into month/day/year
' before writing. Every method shares one DAL, clearing and refilling its parameters per call, and
' the errors list, change lists and temp-table counter persist on the instance between calls.
Imports EWSoftware.PDI
Imports EWSoftware.PDI.Data
Imports com.TheSilentGroup.Fluorine
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web
Imports Google.GData.Client
Imports Google.GData.Calendar
Imports Google.GData.Extensions
Imports ITHit.WebDAV.Client
Imports PreMailer.Net
Imports DDay.iCal
Imports DDay.iCal.Serialization.iCalendar
Imports log4net

''' <summary>
''' Instances are stateful: validation results, change-history text and the temp-table counter live
''' on the object, so one instance is meant to serve a related sequence of calls rather than be
''' shared freely.
''' </summary>
Public Class CFManager
    ''' <summary>
    ''' Every data method calls RemoveParameters before adding its own, so calls on one instance
    ''' must not interleave; parameters from one call would otherwise leak into another.
    ''' </summary>
    Private d As New DAL
    Private u As New Utilities
    ''' <summary>
    ''' Filled by save and updateMergedCustomFields with readable change messages and never cleared
    ''' here, so it accumulates across every save made through this instance.
    ''' </summary>
    Private changedValuesList As New ArrayList
    ''' <summary>
    ''' Parallel to changedValuesList: each add here is immediately followed by an add there, so
    ''' entry i of both lists describes the same change.
    ''' </summary>
    Private changedFieldDefList As New ArrayList

    ''' <summary>
    ''' Cached by the first loadCF call with a positive userKey; later calls reuse it even if they
    ''' pass a different userKey.
    ''' </summary>
    Private rights As Object

    ''' <summary>
    ''' Reset to True at the start of validate and set to False by addError, so it reflects the most
    ''' recent validate call plus any errors save added afterwards.
    ''' </summary>
    Public Validated As Boolean
    Public errors As ArrayList
    ''' <summary>
    ''' Entity names accepted by getBaseTable and tested in save; note the opportunity entity's
    ''' stored name is "Lead".
    ''' </summary>
    Public Const ENTITY_Activity As String = "Activity"
    Public Const ENTITY_Campaign As String = "Campaign"
    Public Const ENTITY_Company As String = "Company"
    Public Const ENTITY_Contact As String = "Contact"
    Public Const ENTITY_Employees As String = "Employees"
    Public Const ENTITY_Opportunity As String = "Lead"
    Public Const ENTITY_Project As String = "Project"
    Public Const ENTITY_Retainer As String = "Retainer"
    Public Const ENTITY_Forms As String = "Forms"
    Public Const ENTITY_PO_Detail As String = "PO_Detail"
    Public Const ENTITY_PO_Header As String = "PO_Header"
    Public Const ENTITY_Quote_Header As String = "Quote_Header"
    Public Const ENTITY_Quote_Detail As String = "Quote_Detail"
    Public Const ENTITY_VI_Detail As String = "VI_Detail"
    Public Const ENTITY_VI_Header As String = "VI_Header"
    Public Const ENTITY_RequestDef As String = "RequestDef"
    Public Const ENTITY_Change As String = "Change"
    Public Const ENTITY_Change_Entity As String = "ChangeEntity"
    Public Const ENTITY_Spec As String = "Spec"
    Public Const ENTITY_TaskAssignmentTypes As String = "TaskAssignmentTypes"
    Public Const ENTITY_Deliverable As String = "Deliverable"
    Public Const ENTITY_DeliverableType As String = "DeliverableType"
    Public Const ENTITY_LeadCompany As String = "LeadCompany"
    Public Const ENTITY_LeadUser As String = "LeadUser"
    Public Const ENTITY_LeadOpp As String = "LeadOpp"
    Public Const ENTITY_Calendar As String = "Calendar"
    ''' <summary>
    ''' Suffix for the temp table names in mergeSPCustomFields, starting at 1 and incremented only
    ''' after a run completes, so successive runs on one instance use #tCustomFields1,
    ''' #tCustomFields2 and so on.
    ''' </summary>
    Private createCount As Integer


    Public Sub New()
        Validated = True
        errors = New ArrayList
        createCount = 1
    End Sub


    ''' <summary>
    ''' Replacing the DAL redirects every later call of this instance, including the parameter
    ''' handling each method does.
    ''' </summary>
    Public Property DAL() As DAL
        Get
            Return d
        End Get
        Set(ByVal value As DAL)
            d = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy, so a caller that clears it also clears the instance's
    ''' history.
    ''' </summary>
    Public ReadOnly Property ChangedValues() As ArrayList
        Get
            Return changedValuesList
        End Get
    End Property

    Public ReadOnly Property ChangedFieldDefs() As ArrayList
        Get
            Return changedFieldDefList
        End Get
    End Property


    ''' <summary>
    ''' Numeric codes matching the DisplayType column of field definitions; buildFormats tests the
    ''' raw numbers 1 to 13 rather than these names, so renumbering would break it.
    ''' </summary>
    Public Enum STCFDisplayType
        Numeric = 1
        Currency = 2
        DateFormat = 3
        TextBox = 4
        TextArea = 5
        RadioButton = 6
        DropDown = 7
        Separator = 8
        SingleCheckbox = 9
        MultiCheckbox = 10
        Tab = 11
        DisplayOnly = 12
        SelectList = 13
        UserLookup = 14
        ContactLookup = 15
        HTMLArea = 16
    End Enum

    ''' <summary>
    ''' Returns the stored procedure's return value as the field set key for an entity and owner;
    ''' RequireFields is passed through unchanged.
    ''' </summary>
    Public Function getFieldSetKey(ByVal Entity As String, ByVal EntityKey As Long, Optional ByVal RequireFields As Int16 = 0) As Long
        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", Entity)
        d.AddParameter("@OwnerEntityKey", EntityKey)
        d.AddParameter("@RequireFields", RequireFields)
        d.ExecNonQuery("spCF_GetAEFieldSet")

        Return d.ReturnValue
    End Function

    ''' <summary>
    ''' Inserts a new field set row and returns the identity read from the output parameter.
    ''' </summary>
    Public Function GetNewFieldSetKey(ByVal sAssociatedEntity As String, ByVal lOwnerEntityKey As Long, ByVal sFieldSetName As String, ByVal userKey As Long) As Long
        d.RemoveParameters()
        d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lOwnerEntityKey)
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sAssociatedEntity)
        d.AddParameter("@FieldSetName", SqlDbType.VarChar, 75, sFieldSetName)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
        d.ExecNonQuery("spCF_tFieldSetInsert")
        Return d.GetParameterValue("@oIdentity")
    End Function


    ''' <summary>
    ''' Maps an object field set (one record's set of values) back to the field set that defines it;
    ''' returns 0 when the lookup yields no row, which Copy then passes on to loadCF and CreateNew.
    ''' </summary>
    Private Function getFieldSetKey(ByVal lObjectFieldSetKey As Long) As Long
        d.RemoveParameters()
        d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, lObjectFieldSetKey)

        Dim dr As DataRow = d.ExecuteDataRow("spCF_tObjectFieldSetGet")
        If d.Populated Then
            Return dr("FieldSetKey")
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the field definitions for an owner and entity as a raw table.
    ''' </summary>
    Public Function loadFieldDefs(ByVal entity As String, ByVal entityKey As Long) As DataTable
        d.RemoveParameters()
        d.AddParameter("@OwnerEntityKey", entityKey)
        d.AddParameter("@AssociatedEntity", entity)
        Return d.ExecuteDataTable("spCF_tFieldDefGetList")
    End Function

    ''' <summary>
    ''' Builds, per FieldSetKey, one pipe-delimited string of field names with a leading and
    ''' trailing pipe so callers can search for "|Name|". For rows (5, "Size") then (5, "Color") the
    ''' entry for 5 becomes "|Size|Color|".
    ''' </summary>
    Public Function loadFieldDefTypeMap(ByVal entity As String, ByVal entityKey As Long) As ASObject
        d.RemoveParameters()
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        Dim dt As DataTable = d.ExecuteDataTable("spCF_GetFieldDefs")
        Dim result As New ASObject
        For Each dr As DataRow In dt.Rows
            ' Only when the key has no text yet is the opening pipe added; each name then brings
            ' its own closing pipe.
            If u.OverrideBlank(result(dr.Item("FieldSetKey"))).Length = 0 Then result(dr.Item("FieldSetKey")) &= "|"
            result(dr.Item("FieldSetKey")) &= dr.Item("FieldName") & "|"
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the client object for a field set: "fields", "values" keyed "f"+FieldDefKey, "hier",
    ''' plus the two keys echoed back. With customFieldKey 0 it describes a new blank record seeded
    ''' from defaults; otherwise it reads an existing record's stored values.
    ''' </summary>
    Public Function loadCF(Optional ByVal fieldSetKey As Long = 0, Optional ByVal customFieldKey As Long = 0, Optional ByVal requiredFieldsOnly As Boolean = False, Optional ByVal userKey As Integer = 0,
                           Optional ByVal displayEntity As String = "", Optional ByVal forCopy As Boolean = False, Optional ByVal priorCustomFieldKey As Long = 0) As ASObject
        Dim result As New ASObject
        Dim dt As DataTable
        ' Culture used for date formatting when no user is given; replaced by the user's culture
        ' from the rights object when userKey is positive.
        Dim culture As Integer = 1033
        If userKey > 0 Then
            If rights Is Nothing Then
                rights = New Framework.Rights(userKey, True)
            End If
            culture = rights.Culture
        End If
        Dim ci As CultureInfo = u.ci(culture)

        ' With neither key there is nothing to load, so the empty shape is returned without any
        ' database call and without the fieldSetKey and customFieldKey entries.
        If fieldSetKey = 0 And customFieldKey = 0 Then
            result("fields") = New Object() {}
            result("values") = New ASObject
            result("hier") = New Object() {}
            Return result
        End If
        ' No record instance yet: list the field set's definitions and fill values from their
        ' defaults.
        If customFieldKey = 0 Then
            'load up the empty fields
            d.RemoveParameters()
            d.AddParameter("@FieldSetKey", fieldSetKey)
            dt = d.ExecuteDataTable("spCF_GetFieldSetFields")

            Dim fields As New ArrayList
            Dim field As ASObject
            For Each dr As DataRow In dt.Rows
                ' When requiredFieldsOnly is set, a field is kept only if it is required or has a
                ' default value; otherwise every field is kept.
                If Not requiredFieldsOnly Or u.OverrideNull(dr.Item("Required"), 0) = 1 Or u.OverrideNull(dr.Item("DefaultValue"), "").Length > 0 Then
                    field = u.getASObjectFromDataRow(dr, False)
                    ' Lets the caller relabel every field with the entity it is being shown under.
                    If displayEntity.Length > 0 Then
                        field("AssociatedEntity") = displayEntity
                    End If
                    fields.Add(field)
                End If
            Next
            result("fields") = fields.ToArray
            result("values") = New ASObject

            'now set the values from any defaults
            For Each field In fields
                result("values").Add("f" & field("FieldDefKey").ToString, field("DefaultValue"))
            Next
        Else
            'load an existing record
            d.RemoveParameters()
            d.AddParameter("@ObjectFieldSetKey", customFieldKey)
            ' The prior object field set key lets the procedure return previous values alongside
            ' current ones; 0 is passed when there is none.
            d.AddParameter("@PriorOFSKey", priorCustomFieldKey)
            dt = d.ExecuteDataTable("spCF_GetFieldData")

            'now set the values from any defaults
            Dim val As New ASObject
            Dim pattern As String = ci.DateTimeFormat.ShortDatePattern
            ' True for day-first cultures using slash, dot or dash separators and for year-first
            ' cultures with slashes; these are the patterns whose stored dates need reformatting
            ' for display.
            Dim format1 As Boolean = pattern.StartsWith("dd/M") Or pattern.StartsWith("d/M") Or pattern.StartsWith("dd.M") Or pattern.StartsWith("d.M") _
                Or pattern.StartsWith("dd-M") Or pattern.StartsWith("d-M") Or pattern.StartsWith("yyyy/")
            ' The OldFieldValue column is only reformatted when the procedure actually returned
            ' it.
            Dim hasValues As Boolean = dt.Columns.Contains("OldFieldValue")

            For Each dr As DataRow In dt.Rows
                'correct any date issues ... this should only be in the field value by design
                If hasValues And format1 And Not forCopy AndAlso dr.Item("DisplayType") = STCFDisplayType.DateFormat AndAlso u.OverrideNull(dr.Item("OldFieldValue"), "") <> "" Then
                    Dim v As String = u.FormatDate(u.OverrideBlank(dr.Item("OldFieldValue")), culture, 0)
                    ' An empty formatting result leaves the stored old value in place rather than
                    ' blanking it.
                    If v.Length > 0 Then dr.Item("OldFieldValue") = v
                End If
                ' Same culture pattern test as format1, applied to the current value. Non-empty
                ' dates in those cultures are passed through FormatDate for the user's culture;
                ' every other value is copied as stored.
                If dr.Item("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd/M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d/M" _
                    Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd.M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d.M" _
                    Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd-M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d-M" _
                    Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 5) = "yyyy/") _
                    And u.OverrideNull(dr.Item("FieldValue"), "") <> "" And Not forCopy Then

                    val("f" & dr.Item("FieldDefKey").ToString) = u.FormatDate(u.OverrideBlank(dr.Item("FieldValue")), culture, 0)
                Else
                    ' Display-only fields always show their definition default, never a stored
                    ' value, which matches save writing nothing for them.
                    If dr.Item("DisplayType") = STCFDisplayType.DisplayOnly Then
                        val("f" & dr.Item("FieldDefKey").ToString) = dr.Item("DefaultValue")
                    Else
                        val("f" & dr.Item("FieldDefKey").ToString) = dr.Item("FieldValue")
                    End If
                End If
            Next
            result("values") = val
            ' For existing records the field list comes from the data rows themselves, so each
            ' field object carries its definition columns and its stored FieldValue.
            result("fields") = u.getArrayFromDataTable(dt)
        End If

        ' The display-when rules are loaded for both new and existing records because validate
        ' needs them to blank hidden fields.
        result("hier") = u.getArrayFromDataTable(loadDisplayWhenHierarchy(fieldSetKey, customFieldKey))
        result("fieldSetKey") = fieldSetKey
        result("customFieldKey") = customFieldKey


        Return result
    End Function

    ''' <summary>
    ''' Returns the rows that make one field's visibility depend on another field's value; validate
    ''' reads FieldDefKey, DisplayWhenFieldDefKey, DisplayWhenValue, DisplayWhenMatchType and
    ''' DisplayWhenFieldDefType from them.
    ''' </summary>
    Private Function loadDisplayWhenHierarchy(ByVal fieldSetKey As Long, ByVal customFieldKey As Long) As DataTable
        d.RemoveParameters()
        d.AddParameter("@FieldSetKey", fieldSetKey)
        d.AddParameter("@ObjectFieldSetKey", customFieldKey)
        Return d.ExecuteDataTable("spCF_GetDisplayWhenHierarchy")
    End Function

    ''' <summary>
    ''' Checks a loadCF-shaped object in two passes and returns Validated, with details in errors.
    ''' The first pass blanks values of fields hidden by display-when rules; the second checks
    ''' required, numeric, date, list and checkbox rules. The object is changed in place, so a
    ''' following save writes the blanked values.
    ''' </summary>
    Public Function validate(ByVal cfObject As ASObject, Optional ByVal skipValidate As Boolean = False) As Boolean
        errors.Clear()
        Validated = True
        If skipValidate Then
            Return Validated
        End If
        ' A missing object counts as valid, after errors has already been cleared.
        If cfObject Is Nothing Then
            Return Validated
        End If
        Dim cfValue, thisFieldName, cfKey As String
        Dim includedValues, preValidateValue As String
        Dim pMat, cfFieldDefKey, cfDisplayWhenFieldDefKey As Long
        Dim cfDisplayWhenValue As String
        Dim cfDisplayWhenMatchType As Short

        ' This is the same values object the caller holds, so clearing entries below changes the
        ' caller's data.
        Dim cfValues As ASObject = cfObject("values")
        Dim fields() As Object = cfObject("fields")
        Dim hier() As Object = cfObject("hier")

        Dim ok As Boolean = False
        If hier IsNot Nothing Then
            ' Hier rows are processed in the order received and values are cleared in place, so a
            ' row whose controlling field was blanked by an earlier row sees it empty; chains of
            ' dependent fields cascade in that order.
            For Each field In hier
                cfFieldDefKey = u.OverrideBlank(field("FieldDefKey"), 0, "")
                cfDisplayWhenFieldDefKey = u.OverrideBlank(field("DisplayWhenFieldDefKey"), 0, "")
                cfDisplayWhenValue = u.OverrideBlank(field("DisplayWhenValue"))
                cfDisplayWhenMatchType = u.OverrideBlank(field("DisplayWhenMatchType"), 0, "")
                For Each cfField In fields
                    ' Only the first field whose key matches the controlling key is examined; the
                    ' Exit For below ends the search.
                    If cfDisplayWhenFieldDefKey = cfField("FieldDefKey") Then
                        If cfDisplayWhenFieldDefKey = 15132 Then
                            Debug.Print("STOP")
                        End If
                        preValidateValue = u.OverrideBlank(cfValues("f" & cfField("FieldDefKey")))
                        pMat = u.OverrideBlank(field("DisplayWhenFieldDefType"), 0, "")
                        Dim valueList() As String
                        ' Drop-down values are compared whole, since they may contain commas;
                        ' other types are split on commas so each selected item is tested
                        ' separately.
                        If pMat = STCFDisplayType.DropDown Then
                            valueList = New String() {preValidateValue}
                        Else
                            valueList = Split(preValidateValue, ",")
                        End If
                        ' Match type 2 means "show when the controlling field is empty": the
                        ' dependent value survives only if some item is blank, otherwise it is
                        ' cleared.
                        If cfDisplayWhenMatchType = 2 Then
                            ok = False
                            For i2 As Int32 = 0 To valueList.Length - 1
                                If u.OverrideBlank(valueList(i2), "") = "" Then
                                    ok = True
                                    Exit For
                                End If
                            Next
                            If Not ok Then
                                cfValues("f" & cfFieldDefKey) = Nothing
                            End If
                        Else
                            ' For the other match types an empty controlling value always hides
                            ' the dependent field.
                            If preValidateValue.Length > 0 Then
                                ok = False
                                For i1 As Int32 = 0 To valueList.Length - 1
                                    ' Match type 0 tests whether the trimmed, upper-cased item
                                    ' contains the expected text; type 1 requires them equal. Any
                                    ' other type never sets ok, so the value is cleared. For a
                                    ' controlling value "Red, Blue" with DisplayWhenValue "blue"
                                    ' and type 1, the item " Blue" trims to "BLUE", matches, and
                                    ' the dependent value is kept.
                                    If cfDisplayWhenMatchType = 0 Then
                                        If InStr(1, Trim(valueList(i1).ToUpper), Trim(cfDisplayWhenValue.ToUpper)) > 0 Then
                                            ok = True
                                            Exit For
                                        End If
                                    ElseIf cfDisplayWhenMatchType = 1 Then
                                        If Trim(valueList(i1).ToUpper) = Trim(cfDisplayWhenValue.ToUpper) Then
                                            ok = True
                                            Exit For
                                        End If
                                    End If
                                Next
                                If Not ok Then
                                    cfValues("f" & cfFieldDefKey) = Nothing
                                End If
                            Else
                                cfValues("f" & cfFieldDefKey) = Nothing
                            End If
                        End If
                        Exit For
                    End If
                Next
            Next
        End If
        ' Second pass: each field's current value is checked against its display type, adding
        ' errors keyed "f"+FieldDefKey.
        For Each cfField In fields
            cfKey = "f" & cfField("FieldDefKey")
            cfFieldDefKey = cfField("FieldDefKey")
            cfValue = u.OverrideBlank(cfValues("f" & cfFieldDefKey))
            ' Holds the field's stored value from loadCF, not its name; it is used to skip checks
            ' for values the user left unchanged.
            thisFieldName = u.OverrideBlank(cfField("FieldValue"))

            ' For fields with a parent field, "::" separators in ValueList become "|" so the
            ' pipe-based list checks below work; this rewrites the field object itself.
            If Not IsNothing(cfField("ParentFieldDefKey")) AndAlso u.OverrideBlank(cfField("ParentFieldDefKey")) > 0 Then
                If Not IsNothing(cfField("ValueList")) Then
                    cfField("ValueList") = cfField("ValueList").Replace("::", "|")
                End If
            End If

            'check the coded values are as expected
            If (thisFieldName <> cfValue Or thisFieldName.Length = 0) Then
                ' Separators carry no value, so they are never reported as missing.
                If cfValue.Length = 0 And cfField("Required") = 1 And _
                        cfField("DisplayType") <> STCFDisplayType.Separator Then
                    ' Conditionally displayed fields are required only when the controlling
                    ' field's value equals DisplayWhenValue case-insensitively; this is an exact
                    ' comparison whatever the rule's match type.
                    If u.OverrideBlank(cfField("DisplayWhen"), 0, "") = 1 Then
                        Dim displayValue As String
                        Dim cfDisplayFieldDefKey As Long = u.OverrideBlank(cfField("DisplayWhenFieldDefKey"), 0, "")
                        'loop over the fields to find the defkey
                        displayValue = u.OverrideBlank(cfValues("f" & cfDisplayFieldDefKey))
                        If displayValue.ToUpper = u.OverrideBlank(cfField("DisplayWhenValue")).ToUpper Then
                            addError("The field '" & cfField("Caption") & "' is required", cfKey)
                        End If
                    Else
                        addError("The field '" & cfField("Caption") & "' is required", cfKey)
                    End If
                End If

                If (cfField("DisplayType") = STCFDisplayType.Numeric OrElse cfField("DisplayType") = STCFDisplayType.Currency) Then
                    If Not IsNumeric(cfValue) And cfValue.Length > 0 Then
                        addError("The field '" & cfField("Caption") & "' is not numeric", cfKey)
                    Else
                        If cfValue.Length > 0 Then
                            ' A MaxSize of 0 is rewritten to Int64.MaxValue on the field object,
                            ' so later size checks see no limit.
                            If cfField("MaxSize") = 0 Then cfField("MaxSize") = Int64.MaxValue
                        End If
                    End If
                ElseIf (cfField("DisplayType") = STCFDisplayType.DateFormat) Then
                    If cfValue.Length > 0 Then
                        If Not u.ValidateDate(cfValue, "") Then
                            addError("The field '" & cfField("Caption") & "' is not a date value", cfKey)
                        End If
                    End If
                ElseIf (cfField("DisplayType") = STCFDisplayType.TextBox) Then
                Else
                    ' Drop-down and radio values must appear as a whole entry in the trimmed list.
                    ' For ValueList " Small| Large " the list becomes "|Small|Large|", and the
                    ' value " Large" trims to "|Large|", which is found.
                    If (cfField("DisplayType") = STCFDisplayType.DropDown OrElse cfField("DisplayType") = STCFDisplayType.RadioButton) Then
                        'check it's in the approved list
                        includedValues = trimValueList(cfField("ValueList"))
                        ' An empty value passes here. Whether a value is required is checked
                        ' above.
                        If cfValue.Length > 0 AndAlso InStr(1, includedValues, "|" & cfValue.Trim & "|") = 0 Then
                            addError("The value in field '" & cfField("Caption") & "' is not one of the possible options", cfKey)
                        End If
                    ElseIf (cfField("DisplayType") = STCFDisplayType.MultiCheckbox) Then
                        'check it's in the approved list
                        includedValues = trimValueList(cfField("ValueList"))
                        Dim items2check As String() = Split(cfValue, ",")
                        Dim i As Int16
                        If cfValue.Length > 0 Then
                            For i = 0 To items2check.Length - 1
                                If InStr(1, includedValues, "|" & items2check(i).Trim & "|") = 0 Then
                                    addError("The value in field '" & cfField("Caption") & "' is not one of the possible options", cfKey)
                                End If
                            Next
                        End If
                    ElseIf (cfField("DisplayType") = STCFDisplayType.SelectList) Then
                        'check it's in the approved list
                        includedValues = trimValueList(cfField("ValueList"))
                        Dim items2check As String() = Split(cfValue, "|")
                        Dim i As Int16
                        'check all the items are in the approved list
                        If cfValue.Length > 0 Then
                            For i = 0 To items2check.Length - 1
                                If InStr(1, includedValues, "|" & items2check(i).Trim & "|") = 0 Then
                                    addError("The value in field '" & cfField("Caption") & "' is not one of the possible options", cfKey)
                                End If
                            Next
                        End If
                    ElseIf (cfField("DisplayType") = STCFDisplayType.SingleCheckbox) Then
                        'check the value is valid
                        If cfValue.Length > 0 Then
                            Dim cb As String = cfValue.ToUpper
                            Select Case cb
                                Case "YES", "Y", "TRUE", "ON", "1", "CHECKED", "ACTIVE"  'valid checked value
                                    Me.Validated = (errors.Count = 0)
                                Case "NO", "N", "FALSE", "OFF", "0", "UNCHECKED", "IN-ACTIVE", "INACTIVE" 'valid unchecked value
                                    Me.Validated = (errors.Count = 0)
                                Case Else
                                    ' This error is filed under "row" rather than the field's key,
                                    ' so the client cannot tie it to the checkbox.
                                    addError("The value in field '" & cfField("Caption") & "' is not a valid boolean", "row")
                                    Me.Validated = False
                            End Select
                        End If
                    End If
                End If
            End If
        Next
        Return Validated
    End Function

    ''' <summary>
    ''' Maps an entity name to its base table, or with getField to that table's key column; an
    ''' unknown entity returns "". Contact and Employees share tUser, the three lead entities share
    ''' tUserLead with different key columns, the raw "tUserLead..." table names are also accepted,
    ''' and ChangeEntity has no key column.
    ''' </summary>
    Public Function getBaseTable(ByVal entity As String, Optional ByVal getField As Boolean = False) As String
        Select Case entity
            Case ENTITY_Activity : Return IIf(getField, "ActivityKey", "tActivity")
            Case ENTITY_Campaign : Return IIf(getField, "CampaignKey", "tCampaign")
            Case ENTITY_Company : Return IIf(getField, "CompanyKey", "tCompany")
            Case ENTITY_Contact : Return IIf(getField, "UserKey", "tUser")
            Case ENTITY_Employees : Return IIf(getField, "UserKey", "tUser")
            Case ENTITY_Opportunity : Return IIf(getField, "LeadKey", "tLead")
            Case ENTITY_Project : Return IIf(getField, "ProjectKey", "tProject")
            Case ENTITY_Retainer : Return IIf(getField, "RetainerKey", "tRetainer")
            Case ENTITY_Forms : Return IIf(getField, "FormKey", "tForm")
            Case ENTITY_PO_Detail : Return IIf(getField, "PurchaseOrderDetailKey", "tPurchaseOrderDetail")
            Case ENTITY_PO_Header : Return IIf(getField, "PurchaseOrderKey", "tPurchaseOrder")
            Case ENTITY_Quote_Header : Return IIf(getField, "QuoteKey", "tQuote")
            Case ENTITY_Quote_Detail : Return IIf(getField, "QuoteDetailKey", "tQuoteDetail")
            Case ENTITY_RequestDef : Return IIf(getField, "RequestKey", "tRequest")
            Case ENTITY_Spec : Return IIf(getField, "SpecSheetKey", "tSpecSheet")
            Case ENTITY_TaskAssignmentTypes : Return IIf(getField, "TaskKey", "tTask")
            Case ENTITY_Change : Return IIf(getField, "ChangeKey", "tChange")
            Case ENTITY_Change_Entity : Return IIf(getField, "", "tChangeEntity")
            Case ENTITY_Deliverable : Return IIf(getField, "ReviewDeliverableKey", "tReviewDeliverable")
            Case ENTITY_DeliverableType : Return IIf(getField, "ReviewDeliverableKey", "tReviewDeliverable")
            Case ENTITY_LeadCompany : Return IIf(getField, "CompanyCustomFieldKey", "tUserLead")
            Case ENTITY_LeadUser : Return IIf(getField, "UserCustomFieldKey", "tUserLead")
            Case "tUserLeadContact" : Return IIf(getField, "UserCustomFieldKey", "tUserLeadContact")
            Case "tUserLeadCompany" : Return IIf(getField, "CompanyCustomFieldKey", "tUserLeadCompany")
            Case "tUserLeadOpportunity" : Return IIf(getField, "OppCustomFieldKey", "tUserLeadOpportunity")
            Case ENTITY_LeadOpp : Return IIf(getField, "OppCustomFieldKey", "tUserLead")
            Case ENTITY_VI_Detail : Return IIf(getField, "VoucherDetailKey", "tVoucherDetail")
            Case ENTITY_VI_Header : Return IIf(getField, "VoucherKey", "tVoucher")
            Case ENTITY_Calendar : Return IIf(getField, "CalendarKey", "tCalendar")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Writes every field's value for one base record, tracking readable changes for some entities,
    ''' then updates the record's modified date. Returns the date-modified procedure's return value,
    ''' baseTableKey when there is nothing to save, or 0 (Return Nothing in a Long function) after a
    ''' malformed date, by which time earlier fields in the list have already been written.
    ''' </summary>
    Public Function save(ByVal cfObject As ASObject, ByVal entity As String, ByVal baseTableKey As Long,
                         ByVal sessionUserKey As Long) As Long
        If cfObject Is Nothing Then
            Return baseTableKey
        End If
        ' A new rights object is built per call here, unlike loadCF's cached one, to get the
        ' session user's culture.
        Dim Rights As New Framework.Rights(sessionUserKey, True)
        Dim ci As CultureInfo = u.ci(Rights.Culture)

        Dim baseTable As String = getBaseTable(entity)
        Dim cfFieldName, newFieldValue As String
        Dim cfFieldDefKey As Long
        Dim parts(3) As String

        Dim userValues As ASObject = cfObject("values")
        Dim fields() As Object = cfObject("fields")
        ' Kept for the placeholder write below when the object has no fields.
        Dim fieldSetKey As Long = u.OverrideBlank(cfObject("fieldSetKey"), 0, "")
        Dim newFields As Boolean = False
        Dim dr As DataRow
        For Each field As Object In fields
            newFields = True
            cfFieldName = field("FieldName")
            cfFieldDefKey = field("FieldDefKey")
            ' The user's value for the field, looked up under the same "f"+FieldDefKey key loadCF
            ' produced.
            newFieldValue = u.OverrideBlank(userValues("f" & cfFieldDefKey))

            'special case for date values:
            If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd/M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d/M") _
                And u.OverrideNull(userValues("f" & cfFieldDefKey), "") <> "" Then
                parts = newFieldValue.Split("/")
                If parts.Length = 1 Then
                    addError(newFieldValue & " is not a valid date format", cfFieldName)
                    Return Nothing
                End If
                newFieldValue = parts(1) & "/" & parts(0) & "/" & parts(2)
            End If

            ' Dotted day-first input such as "DD.MM.YYYY" is also stored with slashes, as
            ' "MM/DD/YYYY".
            If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd.M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d.M") _
              And u.OverrideNull(userValues("f" & cfFieldDefKey), "") <> "" Then
                parts = newFieldValue.Split(".")
                If parts.Length = 1 Then
                    addError(newFieldValue & " is not a valid date format", cfFieldName)
                    Return Nothing
                End If
                newFieldValue = parts(1) & "/" & parts(0) & "/" & parts(2)
            End If

            If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd-M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d-M") _
                And u.OverrideNull(userValues("f" & cfFieldDefKey), "") <> "" Then
                parts = newFieldValue.Split("-")
                If parts.Length = 1 Then
                    addError(newFieldValue & " is not a valid date format", cfFieldName)
                    Return Nothing
                End If
                newFieldValue = parts(1) & "/" & parts(0) & "/" & parts(2)
            End If

            ' Year-first input "YYYY/MM/DD" is reordered to "MM/DD/YYYY".
            If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 5) = "yyyy/") _
                And u.OverrideNull(userValues("f" & cfFieldDefKey), "") <> "" Then
                parts = newFieldValue.Split("/")
                If parts.Length = 1 Then
                    addError(newFieldValue & " is not a valid date format", cfFieldName)
                    Return Nothing
                End If
                newFieldValue = parts(1) & "/" & parts(2) & "/" & parts(0)
            End If

            ' Any recognised spelling is stored as "YES" or "NO"; an unrecognised value is saved
            ' as typed, so validate must run first to reject it.
            If field("DisplayType") = STCFDisplayType.SingleCheckbox Then
                'convert the value to yes or no
                Dim cb As String = newFieldValue.ToUpper
                Select Case cb
                    Case "YES", "Y", "TRUE", "ON", "1", "CHECKED", "ACTIVE"
                        newFieldValue = "YES"
                    Case "NO", "N", "FALSE", "OFF", "0", "UNCHECKED", "IN-ACTIVE", "INACTIVE"
                        newFieldValue = "NO"
                End Select
            End If

            'special code to handle number formatting only on save
            If field("DisplayType") = STCFDisplayType.Numeric And newFieldValue <> "" Then
                newFieldValue = CStr(u.OverrideBlank(newFieldValue, 0.0, "", CShort(u.OverrideBlank(field("DecimalPlaces"), 2, ""))))
            End If

            'don't save anything for display only fields
            If field("DisplayType") = STCFDisplayType.DisplayOnly Then newFieldValue = ""
            ' Change history is kept only for these five entities, and never for separators, tabs
            ' or display-only fields, which hold no user value.
            If entity = ENTITY_RequestDef Or entity = ENTITY_Spec Or entity = ENTITY_Project Or entity = ENTITY_Company Or entity = ENTITY_Contact Then
                If field("DisplayType") <> STCFDisplayType.Separator And field("DisplayType") <> STCFDisplayType.Tab And field("DisplayType") <> STCFDisplayType.DisplayOnly Then
                    'set the changevalue if appropriate
                    d.RemoveParameters()
                    d.AddParameter("@Entity", baseTable)
                    d.AddParameter("@EntityKey", baseTableKey)
                    d.AddParameter("@FieldDefKey", cfFieldDefKey)
                    ' Reads the currently stored value so the new value can be compared before it
                    ' is overwritten; without this order the history would compare against the new
                    ' value.
                    dr = d.ExecuteDataRow("spCF_GetFieldDefWithValues")
                    If Not dr Is Nothing Then
                        'create an entry if one is needed
                        If dr("FieldValue").ToString.ToLower <> newFieldValue.ToLower Then
                            ' For plain single-value types one of three messages is produced from
                            ' the HTML-stripped text: changed (both non-empty), updated (old
                            ' empty), or removed (new empty). For Caption "Status" going from
                            ' "Open" to "Closed" the entry is "Status was changed from 'Open' to
                            ' 'Closed'". Exceptions while building messages are ignored so the
                            ' write below still happens.
                            If field("DisplayType") = STCFDisplayType.Numeric OrElse field("DisplayType") = STCFDisplayType.Currency OrElse field("DisplayType") = STCFDisplayType.TextBox _
                                 OrElse field("DisplayType") = STCFDisplayType.TextArea OrElse field("DisplayType") = STCFDisplayType.DropDown OrElse field("DisplayType") = STCFDisplayType.RadioButton _
                            OrElse field("DisplayType") = STCFDisplayType.SingleCheckbox OrElse field("DisplayType") = STCFDisplayType.UserLookup OrElse field("DisplayType") = STCFDisplayType.ContactLookup Then
                                Try
                                    If u.StripHTML(dr("FieldValue"), False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was changed from '" & u.StripHTML(dr("FieldValue"), False, True) & "' to '" & u.StripHTML(newFieldValue, False, True) & "'")
                                    End If
                                    If u.StripHTML(dr("FieldValue"), False, True).Length = 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was updated to '" & u.StripHTML(newFieldValue, False, True) & "'")
                                    End If
                                    If u.StripHTML(dr("FieldValue"), False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length = 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " '" & u.StripHTML(dr("FieldValue"), False, True) & "' was removed")
                                    End If
                                Catch ex As Exception

                                End Try
                            ElseIf field("DisplayType") = STCFDisplayType.DateFormat Then
                                Try
                                    If u.StripHTML(dr("FieldValue"), False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was changed from '" & u.FormatDate(u.StripHTML(dr("FieldValue").Replace("|", ", "), False, True), Rights.Culture, 0) & "' to '" & u.FormatDate(u.StripHTML(newFieldValue, False, True).Replace("|", ", "), Rights.Culture, 0) & "'")
                                    End If
                                    If u.StripHTML(dr("FieldValue"), False, True).Length = 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was updated to '" & u.StripHTML(newFieldValue, False, True) & "'")
                                    End If
                                    If u.StripHTML(dr("FieldValue"), False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length = 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " '" & u.StripHTML(dr("FieldValue"), False, True) & "' was removed")
                                    End If
                                Catch ex As Exception

                                End Try

                            ElseIf field("DisplayType") = STCFDisplayType.MultiCheckbox OrElse field("DisplayType") = STCFDisplayType.SelectList Then
                                If u.StripHTML(dr("FieldValue"), False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                    changedFieldDefList.Add(cfFieldDefKey)
                                    changedValuesList.Add(field("Caption") & " was changed from '" & u.StripHTML(dr("FieldValue").Replace("|", ", "), False, False) & "' to '" & u.StripHTML(newFieldValue, False, True).Replace("|", ", ") & "'")
                                End If
                                If u.StripHTML(dr("FieldValue"), False, True).Length = 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                    changedFieldDefList.Add(cfFieldDefKey)
                                    changedValuesList.Add(field("Caption") & " was updated to '" & u.StripHTML(newFieldValue, False, True).Replace("|", ", ") & "'")
                                End If
                                If u.StripHTML(dr("FieldValue"), False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length = 0 Then
                                    changedFieldDefList.Add(cfFieldDefKey)
                                    changedValuesList.Add(field("Caption") & " '" & u.StripHTML(dr("FieldValue").Replace("|", ", "), False, False) & "' was removed")
                                End If
                            Else
                                'DO nothing
                            End If

                        End If
                    End If
                End If
            End If

            ' Upsert of one field value, keyed by base table and record plus the field's own
            ' FieldSetKey and FieldDefKey.
            d.RemoveParameters()
            d.AddParameter("@Entity", baseTable)
            d.AddParameter("@EntityKey", baseTableKey)
            d.AddParameter("@FieldSetKey", field("FieldSetKey"))
            d.AddParameter("@FieldDefKey", field("FieldDefKey"))
            d.AddParameter("@FieldValue", u.DBValue(newFieldValue))
            d.AddParameter("@UserKey", sessionUserKey)
            d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
        Next

        ' newFields stays False only when the object has no fields; a row with null definition and
        ' value is then written so the record is still linked to its field set.
        If Not newFields And fieldSetKey > 0 Then
            'create a dummy value to represent an empty field
            d.RemoveParameters()
            d.AddParameter("@Entity", baseTable)
            d.AddParameter("@EntityKey", baseTableKey)
            d.AddParameter("@FieldSetKey", fieldSetKey)
            d.AddParameter("@FieldDefKey", System.DBNull.Value)
            d.AddParameter("@FieldValue", System.DBNull.Value)
            d.AddParameter("@UserKey", sessionUserKey)
            d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
        End If

        'update the date modified
        d.RemoveParameters()
        d.AddParameter("@UserKey", sessionUserKey)
        d.AddParameter("@BaseTable", baseTable)
        d.AddParameter("@KeyValue", baseTableKey)
        d.ExecNonQuery("spCF_UpdateDateModified")

        Return d.ReturnValue
    End Function


    ''' <summary>
    ''' Adds report format entries to CF for each requested column named with the custom-field
    ''' prefix. With Prefix "Proj" and Fields "Name,CF_Proj_Budget", "CF_Proj_Budget" is looked up
    ''' as "Budget"; if it is a currency field CF("CF_Proj_Budget") becomes format "n", width 9 and
    ''' its caption as label.
    ''' </summary>
    Public Sub buildFormats(ByVal CF As ASObject, ByVal Entity As String, ByVal EntityKey As Long, ByVal Fields As String, Optional ByVal Prefix As String = "")
        ' Without any "CF_" column there is nothing to format, so the database is not queried.
        If Fields.IndexOf("CF_") = -1 Then
            Exit Sub
        End If
        ' Names are not trimmed, so a space after a comma stops a column from matching the prefix.
        Dim fieldNames() As String = Fields.Split(",")

        If Prefix.Length > 0 Then
            Prefix = "CF_" & Prefix & "_"
        Else
            Prefix = "CF_"
        End If

        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", Entity)
        d.AddParameter("@OwnerEntityKey", EntityKey)
        Dim dv As DataView = d.ExecuteDataView("spCF_GetFieldDefs")
        ' DataView.Find searches the sort key, so sorting by FieldName is required before the
        ' lookups below; Find returns -1 for an unknown name.
        dv.Sort = "FieldName"

        Dim cfName As String
        For Each fieldName As String In fieldNames
            If fieldName.StartsWith(Prefix) Then
                ' Replace removes every occurrence of the prefix, not just the leading one.
                cfName = fieldName.Replace(Prefix, "")
                Dim i As Integer = dv.Find(cfName)
                If i > -1 Then
                    'look up the field definition
                    Dim fd As DataRowView = dv.Item(i)
                    Dim rec As New ASObject
                    Select Case fd.Item("DisplayType")
                        Case 1, 2 'Numeric/Currency
                            rec("format") = "n"
                            rec("width") = 9
                        Case 3 'Date
                            rec("format") = "d"
                            rec("width") = 9
                        Case 4, 5 'Text box/Text area
                            rec("width") = 20
                        Case 6, 7, 13 'Radio/Drop Down/Select List
                            rec("width") = 10
                        Case 9, 10 'Single/Multi Checkbox
                            rec("width") = 7
                        ' Separators, tabs, display-only, lookup and HTML fields get no entry.
                        Case Else
                            Continue For
                    End Select
                    rec("label") = fd.Item("Caption")
                    CF(fieldName) = rec
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' The second argument is stored as "entity" and the third as "rowIndex"; validate passes the
    ''' field key as the second, so errors name the field under "entity". Any call marks the
    ''' instance invalid.
    ''' </summary>
    Private Sub addError(ByVal msg As String, Optional ByVal field As String = "row", Optional ByVal key As String = "")
        Dim a As New ASObject
        a("entity") = field
        a("message") = msg
        a("rowIndex") = key
        errors.Add(a)
        Validated = False
    End Sub

    ''' <summary>
    ''' Creates a new object field set for the given field set and returns its identity, or -1 when
    ''' no identity came back.
    ''' </summary>
    Public Function CreateNew(ByVal mlFieldSetKey As Long) As Long
        Dim lOFSKey As Long
        With d
            .RemoveParameters()
            .AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
            .AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

            .ExecNonQuery("spCF_tObjectFieldSetInsert")

            lOFSKey = u.OverrideNull(.GetParameterValue("@oIdentity"), -1)
            If lOFSKey = -1 Then
                u.ErrorAdd("The field set did not exist")
            End If

        End With
        Return lOFSKey
    End Function

    ''' <summary>
    ''' Duplicates one record's custom values into a new object field set and returns its key, or 0
    ''' for key 0. Loading with forCopy keeps stored date text as is, so it can be written straight
    ''' back. With checkNoCopyCF, DoNotCopy fields revert to defaults only when projReqCopy is also
    ''' set, and other empty fields take their default; without it all values are copied unchanged.
    ''' </summary>
    Public Function Copy(ByVal objectFieldSetKey As Long, ByVal userKey As Long, Optional ByVal checkNoCopyCF As Boolean = False, Optional ByVal projReqCopy As Boolean = False) As Long
        Dim newOFSKey As Long
        If objectFieldSetKey = 0 Then Return 0
        Dim fieldSetKey As Long = getFieldSetKey(objectFieldSetKey)
        Dim cf As ASObject = loadCF(fieldSetKey, objectFieldSetKey, False, userKey, , True)
        newOFSKey = CreateNew(fieldSetKey)

        For Each rec In cf("fields")
            If checkNoCopyCF Then
                If u.OverrideNull(rec("DoNotCopy"), 0) = 1 And projReqCopy Then
                    cf("values")("f" & rec("FieldDefKey")) = u.OverrideNull(rec("DefaultValue"))
                Else
                    If u.OverrideBlank(cf("values")("f" & rec("FieldDefKey")), "") = "" Then
                        cf("values")("f" & rec("FieldDefKey")) = u.OverrideNull(rec("DefaultValue"))
                    End If
                End If
            End If
        Next
        ' UpdateDatabase writes nothing if CreateNew returned -1, since it skips keys that are not
        ' positive.
        UpdateDatabase(cf, newOFSKey, userKey)
        Return newOFSKey
    End Function

    ''' <summary>
    ''' Writes each field's value from a loadCF-shaped object to an existing object field set, with
    ''' no conversion or validation; a non-positive key skips every write.
    ''' </summary>
    Public Sub UpdateDatabase(ByVal cfObject As ASObject, ByVal objectFieldSetKey As Long, ByVal userKey As Long)
        Dim userValue As String
        Dim fieldDefKey As Long
        Dim userValues As ASObject = cfObject("values")
        Dim fields() As Object = cfObject("fields")
        For Each field As Object In fields
            fieldDefKey = field("FieldDefKey")
            userValue = u.OverrideNull(userValues("f" & fieldDefKey))
            If objectFieldSetKey > 0 Then UpdateDatabaseField(fieldDefKey, objectFieldSetKey, userValue)
        Next
    End Sub

    ''' <summary>
    ''' Updates one stored value identified by field definition and object field set.
    ''' </summary>
    Private Sub UpdateDatabaseField(ByVal fieldDefKey As Long, ByVal objectFieldSetKey As Long, ByVal fieldValue As String)
        With d
            .RemoveParameters()
            .AddParameter("@FieldDefKey", SqlDbType.Int, 16, u.DBValue(fieldDefKey))
            .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(objectFieldSetKey))
            .AddParameter("@FieldValue", u.DBValue(fieldValue))

            .ExecNonQuery("spCF_tFieldValueUpdate")
        End With

    End Sub
    ''' <summary>
    ''' Turns a field name into the column-name form used in reports, for example "Due Date-1.x"
    ''' becomes "Due_Date_1_x".
    ''' </summary>
    Private Function safeAsName(ByVal fieldName As String) As String
        Return Replace(Replace(Replace(fieldName, " ", "_"), ".", "_"), "-", "_")
    End Function

    ''' <summary>
    ''' Rebuilds a pipe-delimited option list with each entry trimmed and wraps it in pipes so whole
    ''' entries can be found as "|value|". For " A | B " the result is "|A|B|"; an empty list gives
    ''' "||".
    ''' </summary>
    Private Function trimValueList(ByVal currentValueList As Object) As String
        'remove spaces and empty values that ram into the database from time to time
        Dim result As String = ""
        Dim str As String = u.OverrideBlank(currentValueList)
        Dim i As Int16
        Dim entry() As String = Split(str, "|")

        If str.Length > 0 Then
            For i = 0 To entry.Length - 1
                Dim trim As String = entry(i).Trim
                If result.Length = 0 Then
                    result = trim
                Else
                    result &= "|" & trim
                End If
            Next
        End If
        Return "|" & result & "|"
    End Function

    ''' <summary>
    ''' Creates and fills a temp table #tCustomFieldsN on the caller's DAL, with a CustomFieldKey
    ''' column plus one typed column per custom field named in FieldList, so a report query can join
    ''' it. Returns "" on success or an error message when the create or the key insert fails.
    ''' </summary>
    Public Function mergeSPCustomFields(ByRef dtran As DAL, ByVal CompanyKey As Long, _
        ByVal FieldList As String, _
        ByVal FieldSetEntity As String, ByVal RootTableName As String, _
        Optional ByVal FieldDefEntity As String = "", Optional ByVal RestrictClause As String = "", Optional ByVal fieldPrefix As String = "") As String
        Dim Table As String = "#tCustomFields"
        Dim Value As String = "CREATE TABLE " & Table & Me.createCount.ToString & " (CustomFieldKey int null"
        Dim cfFieldName, cfFieldName2 As String
        Dim dv As DataView
        Dim cfType As Int16
        Dim HasCustomFields As Boolean = False
        Dim savedList As New Hashtable
        Dim dateList As New ArrayList

        dtran.RemoveParameters()
        dtran.AddParameter("@CompanyKey", CompanyKey)
        ' The RowFilter below is applied only when the load returned rows; otherwise the table is
        ' still created with just the key column.
        dv = dtran.ExecuteDataView("spCF_InitLoadFieldSets")
        If fieldPrefix.Length > 0 Then fieldPrefix &= "_"
        If dtran.Populated Then
            ' Accepts a field when either the field set or the definition itself belongs to the
            ' requested entity; single quotes are doubled inside the filter literal.
            dv.RowFilter = "FSAssociatedEntity = '" & Replace(FieldSetEntity, "'", "''") & "' OR AssociatedEntity = '" & Replace(FieldSetEntity, "'", "''") & "'"
            For Each rec As DataRowView In dv
                cfFieldName = safeAsName("CF_" & fieldPrefix & u.OverrideNull(rec.Item("FieldName")))
                cfType = u.OverrideNull(rec.Item("DisplayType"), 0)
                ' FieldList is tested with a substring search, so a name that is the start of
                ' another listed column is also included.
                If FieldList.IndexOf(cfFieldName) > -1 Then
                    HasCustomFields = True
                    ' The same field name can appear in several field sets; savedList keeps the
                    ' first, so each column is declared once.
                    If Not savedList.ContainsKey(rec.Item("FieldName")) Then
                        Select Case cfType
                            ' Numeric and currency become decimal(24,4), dates datetime and
                            ' everything else nvarchar(max); date field names are remembered so
                            ' their update can guard non-date text.
                            Case 1, 2
                                Value &= ", [" & Replace(cfFieldName, "]", "]]") & "] decimal(24,4) null"
                            Case 3
                                Value &= ", [" & Replace(cfFieldName, "]", "]]") & "] datetime null"
                                dateList.Add(rec.Item("FieldName"))
                            Case Else
                                Value &= ", [" & Replace(cfFieldName, "]", "]]") & "] nvarchar(max) null"
                        End Select
                        savedList.Add(rec.Item("FieldName"), "")
                    End If
                End If
            Next
        End If
        Value &= ")"
        dtran.RemoveParameters()
        Try
            dtran.ExecNonQuery(CommandType.Text, Value, True)
        Catch ex As Exception
            Dim result As String = "Error creating temp tables for custom fields"

            Return result
        End Try
        If HasCustomFields Then
            'insert the custom field records
            If RestrictClause.Length = 0 Then RestrictClause = "CompanyKey = " & CompanyKey
            ' One row per distinct positive CustomFieldKey in the root table; the updates below
            ' then fill columns by matching on this key.
            Value = "INSERT INTO " & Table & Me.createCount.ToString & " (CustomFieldKey) SELECT DISTINCT CustomFieldKey FROM " & RootTableName & " (nolock) WHERE CustomFieldKey > 0 AND " & RestrictClause
            dtran.RemoveParameters()
            Try
                dtran.ExecNonQuery(CommandType.Text, Value, True)
            Catch ex As Exception
                Dim result As String = "Error creating temp tables for custom fields"

                Return result
            End Try
            If FieldDefEntity.Length = 0 Then
                FieldDefEntity = FieldSetEntity
            End If
            ' Keys are the raw field names, converted to column form again to find them in
            ' FieldList.
            For Each kvp In savedList
                cfFieldName = CStr(kvp.Key)
                cfFieldName2 = safeAsName(cfFieldName)
                If FieldList.IndexOf(cfFieldName2) > -1 Then
                    If dateList.Contains(cfFieldName) Then
                        ' Text that ISDATE rejects is replaced by a fixed fallback date so the
                        ' datetime column accepts it; empty values are skipped and leave the
                        ' column null.
                        Value = "UPDATE " & Table & Me.createCount.ToString & " SET [CF_" & Replace(fieldPrefix & cfFieldName2, "]", "]]") & "] = CASE WHEN ISDATE(FieldValue) = 1 then FieldValue Else '01/01/1900' END FROM vCFValues WHERE vCFValues.FieldName = '" & Replace(cfFieldName, "'", "''") & "' AND EntityKey = " & CompanyKey & " AND Entity = '" & Replace(FieldDefEntity, "'", "''") & "' AND " & Table & Me.createCount.ToString & ".CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                    Else
                        Value = "UPDATE " & Table & Me.createCount.ToString & " SET [CF_" & Replace(fieldPrefix & cfFieldName2, "]", "]]") & "] = FieldValue FROM vCFValues WHERE vCFValues.FieldName = '" & Replace(cfFieldName, "'", "''") & "' AND EntityKey = " & CompanyKey & " AND Entity = '" & Replace(FieldDefEntity, "'", "''") & "' AND " & Table & Me.createCount.ToString & ".CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                    End If
                    ' A non-blank "directCF" app setting replaces the statement with one that
                    ' reads tFieldValue and tFieldDef instead of vCFValues, copying FieldValue for
                    ' every type, dates included.
                    If u.OverrideBlank(u.GetAppSetting("directCF")).Length > 0 Then
                        Value = "UPDATE " & Table & Me.createCount.ToString & " SET [CF_" & Replace(fieldPrefix & cfFieldName2, "]", "]]") & "] = FieldValue FROM tFieldValue fv (nolock) inner join tFieldDef fd (nolock) on fd.FieldDefKey = fv.FieldDefKey "
                        Value &= "WHERE fd.FieldName = '" & Replace(cfFieldName, "'", "''") & "' AND fd.OwnerEntityKey = " & CompanyKey & " AND fd.AssociatedEntity = '" & Replace(FieldDefEntity, "'", "''") & "' AND " & Table & Me.createCount.ToString & ".CustomFieldKey = fv.ObjectFieldSetKey AND LEN(ISNULL(FieldValue, '')) > 0"
                    End If
                    Diagnostics.Debug.WriteLine(Value)
                    ' A failed update is ignored, leaving that column null, so one bad field does
                    ' not stop the others.
                    Try
                        dtran.ExecNonQuery(CommandType.Text, Value, True)
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If

        ' Only reached after a successful run, so an early error return leaves the counter
        ' unchanged.
        Me.createCount += 1
        Return ""
    End Function

    ''' <summary>
    ''' Writes values edited in a flat entity row (columns CF_[prefix_]FieldName) back to the
    ''' record's custom fields, skipping unchanged ones. Returns the object field set key, or a
    ''' negative code at the first invalid field: -9998 missing required, -9997 over 8000
    ''' characters, -9996 not numeric, -9995 bad date, -9994 not in the list, -9993 bad checkbox.
    ''' Fields before the failing one are already written.
    ''' </summary>
    Public Function updateMergedCustomFields(ByVal cfObject As ASObject, ByVal entity As String, ByVal entityData As ASObject,
                                             ByVal sessionUserKey As Long, ByVal FieldList As String, Optional ByVal fieldPrefix As String = "") As Long
        Dim Rights As New Framework.Rights(sessionUserKey, True)
        Dim ci As CultureInfo = u.ci(Rights.Culture)

        Dim objectFieldSetKey As Long = u.OverrideBlank(cfObject("customFieldKey"), 0, "")
        Dim fieldSetKey As Long = u.OverrideBlank(cfObject("fieldSetKey"), 0, "")
        Dim baseTable As String = getBaseTable(entity, False)
        ' The record's key is read from the entity row's column named by getBaseTable with
        ' getField set.
        Dim baseTableKey As Long = entityData(getBaseTable(entity, True))
        Dim cfFieldName2, newFieldValue, currentFieldValue, prefixedCFFieldName As String
        Dim cfFieldDefKey As Long
        Dim parts(3) As String

        Dim userValues As ASObject = cfObject("values")
        Dim fields() As Object = cfObject("fields")
        For Each field As Object In fields
            ' With prefix "Proj" the column is "CF_Proj_Budget"; without one it is "CF_Budget".
            If fieldPrefix.Length > 0 Then
                prefixedCFFieldName = "CF_" & fieldPrefix & "_" & u.OverrideNull(field("FieldName"))
            Else
                prefixedCFFieldName = "CF_" & fieldPrefix & u.OverrideNull(field("FieldName"))
            End If
            cfFieldName2 = safeAsName(prefixedCFFieldName)
            cfFieldDefKey = field("FieldDefKey")
            ' The value as loadCF returned it, compared against the row's value to skip fields the
            ' user did not change.
            currentFieldValue = u.OverrideNull(userValues("f" & cfFieldDefKey))
            newFieldValue = u.OverrideBlank(entityData(cfFieldName2))


            ' Separators, tabs and display-only fields hold no user value and are never written.
            If field("DisplayType") <> STCFDisplayType.Separator And field("DisplayType") <> STCFDisplayType.Tab And field("DisplayType") <> STCFDisplayType.DisplayOnly Then

                If FieldList.IndexOf(cfFieldName2) > -1 Then
                    ' Checkboxes are always processed so spellings such as "Y" get normalised even
                    ' when they equal the loaded text.
                    If currentFieldValue <> newFieldValue Or field("DisplayType") = STCFDisplayType.SingleCheckbox Then
                        'validate the field
                        If field("DisplayType") = STCFDisplayType.DateFormat Then
                            'convert to a valid date
                            'first wack off the time portion of the string from any datepicker values

                            If newFieldValue.IndexOf("T") > -1 Then
                                Dim d As DateTime = DateTime.Parse(newFieldValue)
                                newFieldValue = d.Month & "/" & d.Day & "/" & d.Year
                            Else

                                ' Day-first entries are reordered to month/day/year as in save,
                                ' but fewer than three parts returns -9995 instead of adding an
                                ' error.
                                If (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd/M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d/M") _
                                    And u.OverrideNull(entityData(cfFieldName2), "") <> "" Then
                                    parts = newFieldValue.Split("/")
                                    If parts.Length < 3 Then Return -9995
                                    newFieldValue = parts(1) & "/" & parts(0) & "/" & parts(2)
                                End If
                                If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd.M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d.M") _
                                  And u.OverrideNull(entityData(cfFieldName2), "") <> "" Then
                                    parts = newFieldValue.Split(".")
                                    If parts.Length < 3 Then Return -9995
                                    newFieldValue = parts(1) & "/" & parts(0) & "/" & parts(2)
                                End If

                                If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 4) = "dd-M" Or ci.DateTimeFormat.ShortDatePattern.Substring(0, 3) = "d-M") _
                                    And u.OverrideNull(entityData(cfFieldName2), "") <> "" Then
                                    parts = newFieldValue.Split("-")
                                    If parts.Length < 3 Then Return -9995
                                    newFieldValue = parts(1) & "/" & parts(0) & "/" & parts(2)
                                End If


                                If field("DisplayType") = STCFDisplayType.DateFormat And (ci.DateTimeFormat.ShortDatePattern.Substring(0, 5) = "yyyy/") _
                                    And u.OverrideNull(entityData(prefixedCFFieldName), "") <> "" Then
                                    parts = newFieldValue.Split("/")
                                    newFieldValue = parts(1) & "/" & parts(2) & "/" & parts(0)
                                End If

                            End If

                        End If

                        If field("DisplayType") = STCFDisplayType.SingleCheckbox Then
                            'convert the value to yes or no
                            Dim cb As String = newFieldValue.ToUpper
                            Select Case cb
                                Case "YES", "Y", "TRUE", "ON", "1", "CHECKED", "ACTIVE"
                                    newFieldValue = "YES"
                                Case "NO", "N", "FALSE", "OFF", "0", "UNCHECKED", "IN-ACTIVE", "INACTIVE"
                                    newFieldValue = "NO"
                            End Select
                        End If


                        ' Checked after normalisation, so a checkbox left empty on a required
                        ' field returns -9998.
                        If newFieldValue.Length = 0 And field("Required") = 1 And field("DisplayType") <> STCFDisplayType.Separator Then
                            Return -9998
                        End If


                        ' Values longer than 8000 characters are refused before any type check.
                        If newFieldValue.Length > 8000 Then
                            Return -9997
                        End If

                        Select Case field("DisplayType")
                            Case STCFDisplayType.Numeric, STCFDisplayType.Currency
                                If Not IsNumeric(newFieldValue) And newFieldValue.Length > 0 Then
                                    Return -9996
                                End If
                            Case STCFDisplayType.DateFormat
                                If newFieldValue.Length > 0 Then
                                    If Not u.ValidateDate(newFieldValue, "") Then
                                        Return -9995
                                    End If
                                End If
                            Case STCFDisplayType.DropDown, STCFDisplayType.RadioButton
                                ' Drop-down and radio values are matched against the trimmed list;
                                ' the multi-checkbox and select-list checks below wrap the raw
                                ' ValueList instead, so their entries must match including spaces.
                                Dim pos As String = trimValueList(field("ValueList"))
                                If newFieldValue.Length > 0 AndAlso InStr(1, pos, "|" & newFieldValue.Trim & "|") = 0 Then
                                    Return -9994
                                End If
                            Case STCFDisplayType.MultiCheckbox
                                Dim pos As String = "|" & field("ValueList") & "|"
                                Dim i As Int16
                                Dim entry() As String = Split(newFieldValue, ",")
                                If newFieldValue.Length > 0 Then
                                    For i = 0 To entry.Length - 1
                                        If InStr(1, pos, "|" & entry(i) & "|") = 0 Then
                                            Return -9994
                                        End If
                                    Next
                                End If
                            Case STCFDisplayType.SelectList
                                Dim pos As String = "|" & field("ValueList") & "|"
                                Dim i As Int16
                                Dim entry() As String = Split(newFieldValue, "|")
                                If newFieldValue.Length > 0 Then
                                    For i = 0 To entry.Length - 1
                                        If InStr(1, pos, "|" & entry(i) & "|") = 0 Then
                                            Return -9994
                                        End If
                                    Next
                                End If
                            ' Any unrecognised spelling stops the whole update with -9993.
                            Case STCFDisplayType.SingleCheckbox
                                'check for length if no length then there is nothing to do as it will be set to null
                                If newFieldValue.Length > 0 Then
                                    Select Case newFieldValue.ToUpper
                                        Case "YES", "Y", "TRUE", "ON", "1", "CHECKED", "ACTIVE"  'valid checked value
                                            Me.Validated = True
                                        Case "NO", "N", "FALSE", "OFF", "0", "UNCHECKED", "IN-ACTIVE", "INACTIVE"
                                            Me.Validated = True
                                        Case Else
                                            Return -9993
                                    End Select
                                End If
                        End Select
                        'special save code to handle text comparions (strip out html etc)
                        If u.StripHTML(newFieldValue, False, True) <> u.StripHTML(currentFieldValue, False, True) Then
                            If entity = ENTITY_Project Or entity = ENTITY_Campaign Then
                                If field("DisplayType") = STCFDisplayType.Numeric OrElse field("DisplayType") = STCFDisplayType.Currency OrElse field("DisplayType") = STCFDisplayType.TextBox _
                                  OrElse field("DisplayType") = STCFDisplayType.DateFormat OrElse field("DisplayType") = STCFDisplayType.TextArea OrElse field("DisplayType") = STCFDisplayType.DropDown OrElse field("DisplayType") = STCFDisplayType.RadioButton _
                                  OrElse field("DisplayType") = STCFDisplayType.SingleCheckbox OrElse field("DisplayType") = STCFDisplayType.UserLookup _
                                  OrElse field("DisplayType") = STCFDisplayType.ContactLookup Then
                                    If u.StripHTML(currentFieldValue, False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was changed from '" & u.StripHTML(currentFieldValue, False, False) & "' to '" & u.StripHTML(newFieldValue, False, False) & "'")
                                    End If
                                    If u.StripHTML(currentFieldValue, False, True).Length = 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was updated to '" & u.StripHTML(newFieldValue, False, False) & "'")
                                    End If
                                    If u.StripHTML(currentFieldValue, False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length = 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " '" & u.StripHTML(currentFieldValue, False, False) & "' was removed")
                                    End If

                                ElseIf field("DisplayType") = STCFDisplayType.MultiCheckbox OrElse field("DisplayType") = STCFDisplayType.SelectList Then
                                    If u.StripHTML(currentFieldValue, False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was changed from '" & u.StripHTML(currentFieldValue.Replace("|", ", "), False, False) & "' to '" & u.StripHTML(newFieldValue, False, False).Replace("|", ", ") & "'")
                                    End If
                                    If u.StripHTML(currentFieldValue, False, True).Length = 0 And u.StripHTML(newFieldValue, False, True).Length > 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " was updated to '" & u.StripHTML(newFieldValue, False, True).Replace("|", ", ") & "'")
                                    End If
                                    If u.StripHTML(currentFieldValue, False, True).Length > 0 And u.StripHTML(newFieldValue, False, True).Length = 0 Then
                                        changedFieldDefList.Add(cfFieldDefKey)
                                        changedValuesList.Add(field("Caption") & " '" & u.StripHTML(currentFieldValue.Replace("|", ", "), False, False) & "' was removed")
                                    End If
                                Else
                                    'DO nothing
                                End If

                            End If
                        End If

                        ' Each changed field is written with the current object field set key.
                        d.RemoveParameters()
                        d.AddParameter("@Entity", baseTable)
                        d.AddParameter("@EntityKey", baseTableKey)
                        d.AddParameter("@FieldSetKey", fieldSetKey)
                        d.AddParameter("@FieldDefKey", cfFieldDefKey)
                        d.AddParameter("@FieldValue", u.DBValue(newFieldValue))
                        d.AddParameter("@UserKey", sessionUserKey)
                        d.AddParameter("@CustomFieldKey", objectFieldSetKey)
                        d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                        ' The returned value is passed as @CustomFieldKey to every later write and
                        ' is what the method finally returns.
                        objectFieldSetKey = d.ReturnValue
                    End If
                End If
            End If
        Next

        Return objectFieldSetKey
    End Function


End Class
