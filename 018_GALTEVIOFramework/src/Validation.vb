' Validates and normalizes one row of imported or API-submitted data held in an ASObject. Problems
' are written as text into the row's error column, and accepted raw values are replaced with typed
' ones: 1/0 booleans, converted dates, integers and looked-up keys. A caller builds a Validation
' with a column map of field names to display names and a session or user key, calls the valid*,
' required and set*Key methods field by field, and finally reads rowErrorsExist. The valid*
' methods and required catch their own exceptions and pass them to appendError, which forwards
' them to the RemoteObjectHandler and counts them in the shared Utilities instance. Fields written
' that the row did not already hold are recorded in internalColumnsHeader or internalColumnsDetail
' according to fieldScope.
Imports com.TheSilentGroup.Fluorine

Public Class Validation

    ''' <summary>
    ''' Decides which internal-column list setFieldValue records new fields in. Every name after
    ''' DetailFieldsOnly is an alias of HeaderFieldsOnly or DetailFieldsOnly, except
    ''' CustomFieldsHeader, which is its own value 3. No alias maps to AllFields.
    ''' </summary>
    Public Enum ValidationFieldScope
        AllFields = 0
        HeaderFieldsOnly = 1
        DetailFieldsOnly = 2
        Header = HeaderFieldsOnly
        HeaderRow = HeaderFieldsOnly
        fsHeader = HeaderFieldsOnly
        headerFields = HeaderFieldsOnly
        fieldsInFile = HeaderFieldsOnly
        ROW = HeaderFieldsOnly
        server = HeaderFieldsOnly
        Master = HeaderFieldsOnly
        fsHeaderOnly = HeaderFieldsOnly
        field = HeaderFieldsOnly
        Header_Only = HeaderFieldsOnly
        Document = HeaderFieldsOnly
        fSimple = HeaderFieldsOnly
        Schedule = HeaderFieldsOnly
        Assignments = DetailFieldsOnly
        HeaderOnly = HeaderFieldsOnly
        DetailOnly = DetailFieldsOnly
        CustomFieldsHeader = 3
        rowBuffer = HeaderFieldsOnly
        CheckHeader = HeaderFieldsOnly
        All = HeaderFieldsOnly
    End Enum

    ''' <summary>The decimals a parsed field value is rounded to (OverrideBlank's RoundTo): currency takes 2.</summary>
    Public Enum ValidationFields
        isCurrency = 2
    End Enum

    ''' <summary>
    ''' Import and Api are the only distinct values, and the other names alias them. The mode
    ''' changes how field labels appear in setEntityKey error messages.
    ''' </summary>
    Public Enum ValidationMode
        [Import] = 0
        Api = 1
        ImportMode = [Import]
        standard = [Import]
        NormalMode = Api
        cell = Api
    End Enum

    ''' <summary>
    ''' Receives every appendError call. When it is Nothing, errors are neither forwarded nor
    ''' counted in u.
    ''' </summary>
    Dim remoteObjectHandler As RemoteObjectHandler = Nothing
    ''' <summary>
    ''' Maps a field name to the display name used in error messages; fields missing from it are
    ''' shown by their raw name.
    ''' </summary>
    Dim columnMap As Hashtable = Nothing
    ''' <summary>
    ''' Supplies CompanyKey and UserKey for rights. Either it is loaded from a user key in the
    ''' constructor, or the caller's session replaces it.
    ''' </summary>
    Dim _s As DBSession = New DBSession
    ''' <summary>
    ''' Its ErrorCount is read by validDate and rowErrorsExist, so errors counted through
    ''' appendError on this instance affect later checks on the same row.
    ''' </summary>
    Dim u As New Utilities
    Dim f As New Functions
    Dim _fieldScope As Validation.ValidationFieldScope
    ''' <summary>
    ''' Stays Import unless a constructor is explicitly given Api.
    ''' </summary>
    Dim mode As ValidationMode = ValidationMode.Import

    Dim _rights As Rights

    ''' <summary>
    ''' Public lists of fields that validation added to the row, keyed and valued by the field name.
    ''' Each setFieldValue call on a field not yet in the row adds the field here or to
    ''' internalColumnsDetail.
    ''' </summary>
    Public internalColumnsHeader As Hashtable = New Hashtable
    Public internalColumnsDetail As Hashtable = New Hashtable
    ''' <summary>
    ''' The row being validated. Validators read it, overwrite fields in place, and append messages
    ''' to its errorColumn entry.
    ''' </summary>
    Public row As ASObject
    ''' <summary>
    ''' Key of the row entry that collects error text. It can be changed before validation starts,
    ''' since addRowError and rowErrorsExist read it on every call.
    ''' </summary>
    Public errorColumn As String = "1"

    ''' <summary>
    ''' Any currentMode other than Api leaves the default Import mode in place.
    ''' </summary>
    Public Sub New(ByRef remoteObjectHandler As RemoteObjectHandler, ByRef columnMap As Hashtable, ByRef row As ASObject, ByVal userKey As Long, ByVal fieldScope As Validation.ValidationFieldScope, Optional ByVal currentMode As ValidationMode = ValidationMode.Import)
        Me.columnMap = columnMap
        Me._fieldScope = fieldScope
        Me.remoteObjectHandler = remoteObjectHandler
        Me.row = row
        ' Loads the default DBSession for the given user so that companyKey, userKey and rights
        ' can be resolved.
        Me.s.Load("user", userKey, False)
        If currentMode = ValidationMode.Api Then Me.mode = currentMode
    End Sub

    Public Sub New(ByRef remoteObjectHandler As RemoteObjectHandler, ByRef columnMap As Hashtable, ByRef row As ASObject, ByVal fieldScope As Validation.ValidationFieldScope, ByVal session As DBSession, Optional ByVal currentMode As ValidationMode = ValidationMode.Import)
        Me.columnMap = columnMap
        Me._fieldScope = fieldScope
        Me.remoteObjectHandler = remoteObjectHandler
        Me.row = row
        ' Uses the caller's session instead of loading one, so no user lookup is done here.
        Me._s = session
        If currentMode = ValidationMode.Api Then Me.mode = currentMode
    End Sub

    ''' <summary>
    ''' fieldScope keeps its default AllFields, so setFieldValue records new fields in
    ''' internalColumnsDetail. The mode stays Import.
    ''' </summary>
    Public Sub New(ByRef remoteObjectHandler As RemoteObjectHandler, ByRef columnMap As Hashtable, ByRef row As ASObject, ByVal userKey As Long)
        Me.columnMap = columnMap
        Me.remoteObjectHandler = remoteObjectHandler
        Me.row = row
        Me.s.Load("user", userKey, False)
    End Sub

    Public Sub New(ByRef remoteObjectHandler As RemoteObjectHandler, ByRef row As ASObject, ByVal userKey As Long)
        ' No map is supplied, so one is built that maps each row key to itself. Error messages
        ' then name fields by their raw keys.
        Me.columnMap = New Hashtable
        For Each arrayItem In row
            Dim d As DictionaryEntry : If IsNothing(arrayItem) Then d = New DictionaryEntry Else d = arrayItem
            columnMap.Add(d.Key, d.Key)
        Next
        Me.remoteObjectHandler = remoteObjectHandler
        Me.row = row
        Me.s.Load("user", userKey, False)
    End Sub

    Public ReadOnly Property s As DBSession
        Get
            Return Me._s
        End Get
    End Property

    Public ReadOnly Property companyKey As Long
        Get
            Return _s.CompanyKey
        End Get
    End Property

    Public ReadOnly Property userKey As Long
        Get
            Return _s.UserKey
        End Get
    End Property

    ''' <summary>
    ''' Created once on first access from the session's user and company keys, with the company
    ''' preferences loaded. Later calls reuse the cached object, including its Culture used by the
    ''' date and time checks.
    ''' </summary>
    Public ReadOnly Property rights As Rights
        Get
            If IsNothing(_rights) Then
                _rights = New Rights(userKey, companyKey, True)
                _rights.loadPreferences(companyKey, "")
            End If
            Return _rights
        End Get
    End Property

    Public ReadOnly Property fieldScope As Validation.ValidationFieldScope
        Get
            Return _fieldScope
        End Get
    End Property

    Public Function columnExists(ByVal field As String) As Boolean
        ' A field whose value is present but blank counts as not existing. Most validators use
        ' this to pass blank fields without changes.
        If u.OverrideBlank(row(field)).Length > 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns True as soon as any row entry outside ignoreFields has a non-blank value. The error
    ''' column and internal fields count as data unless the caller lists them. Duplicate ignore
    ''' names are collapsed first, since Hashtable.Add would throw on a repeat.
    ''' </summary>
    Public Function rowHasData(ParamArray ignoreFields() As String) As Boolean
        Dim headerIgnoreFields As New Hashtable
        For Each field In ignoreFields
            If Not headerIgnoreFields.Contains(field) Then headerIgnoreFields.Add(field, field)
        Next
        Dim i As IDictionaryEnumerator = row.GetEnumerator()
        Do While i.MoveNext
            Dim d As DictionaryEntry : If IsNothing(i.Current) Then d = New DictionaryEntry Else d = i.Current
            If Not headerIgnoreFields.Contains(d.Key) Then
                If u.OverrideBlank(d.Value).Length > 0 Then
                    Return True
                End If
            End If
        Loop
        Return False
    End Function

    Public Function getFriendlyFieldName(ByVal field As String) As String
        ' Both branches give the same result, the mapped display name or else the field name
        ' itself. The Api branch gets it through OverrideBlank's fallback argument.
        If mode = ValidationMode.Api Then
            Return u.OverrideBlank(columnMap(field), field)
        Else
            Dim sName As String = u.OverrideBlank(columnMap(field))
            If sName.Length > 0 Then
                Return u.OverrideBlank(columnMap(field))
            Else
                Return field
            End If
        End If
    End Function

    Public Function validLength(ByVal field As String, ByVal length As Long) As Boolean
        Try
            Dim sField As String = getFieldValue(field)
            ' Length is measured on the blank-normalized value. For example, length 10 with
            ' "ABCDEFGHIJK" (11 characters) adds an error and returns False.
            If sField.Length > length Then
                addRowError("The value in field " & getFriendlyFieldName(field) & " is longer (" & u.OverrideNull(row(field)).Length & " characters) than the allowed value of " & length)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            appendError("validLength: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validBoolean(ByVal field As String, Optional defaultEmptyField As Object = False) As Boolean
        Try
            ' A blank or absent field is valid and is set to 1 or 0 from defaultEmptyField, so the
            ' field always ends up numeric.
            If columnExists(field) = False Then
                setFieldValue(field, IIf(defaultEmptyField, 1, 0)) ' we have a valid field and a blank value, so use the default.
                Return True
            End If
            Dim sValue As String = getFieldValue(field)
            ' The comparison is case-insensitive because the value is upper-cased first, so "yes",
            ' "Yes" and "YES" all store 1.
            Select Case sValue.ToUpper
                Case "YES", "Y", "TRUE", "ON", "1", "CHECKED", "ACTIVE"
                    setFieldValue(field, 1)
                    Return True
                Case "NO", "N", "FALSE", "OFF", "0", "UNCHECKED", "IN-ACTIVE", "INACTIVE"
                    setFieldValue(field, 0)
                    Return True
                Case Else
                    addRowError("The value '" & sValue & "' in field " & getFriendlyFieldName(field) & " is not a valid boolean")
                    ' An unrecognized value is still overwritten with 0 after the error, so the
                    ' raw text no longer remains in the row.
                    setFieldValue(field, 0)
                    Return False
            End Select
        Catch ex As Exception
            appendError("validBoolean: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validDate(ByVal field As String) As Boolean
        Try
            If columnExists(field) = False Then
                Return True
            End If
            ' Failure is detected by comparing u's error count before and after conversion: if
            ' ToSystemDate raised the count, or its result fails ValidateDate, the value is
            ' rejected.
            Dim iErrorCount As Integer = u.ErrorCount
            ' A value that is already a DateTime is accepted as is, without culture conversion.
            If row(field).GetType().ToString() = "System.DateTime" Then
                setFieldValue(field, row(field))
                Return True
            End If
            Dim sValue As String = getFieldValue(field)
            If sValue.Length > 0 Then
                Dim sDate As String = u.ToSystemDate(sValue, "Error", rights.Culture)
                If u.ErrorCount > iErrorCount Or Not u.ValidateDate(sDate, "") Then
                    addRowError("The value '" & sValue & "' in field " & getFriendlyFieldName(field) & " is not a valid date")
                    Return False
                Else
                    ' The value is converted a second time, with an empty error label, and that
                    ' result replaces the raw text.
                    setFieldValue(field, u.ToSystemDate(sValue, "", rights.Culture))
                    Return True
                End If
            End If
            Return True
        Catch ex As Exception
            appendError("validDate: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validTime(ByVal field As String) As Boolean
        Dim bIsValid As Boolean = True
        Try
            If Not columnExists(field) Then Return bIsValid
            Dim sTime As String = u.ParseStringToDate(getFieldValue(field), rights.Culture)
            If sTime.Length > 0 Then
                If IsDate(sTime) Then
                    Dim dDate As DateTime = getFieldValue(field)
                    ' Any parsed value later than 1/2/0001 carries a calendar date, so it is
                    ' rejected. Only values whose date part stays at the minimum, such as a bare
                    ' "14:30", pass as times.
                    If dDate > "1/2/0001" Then
                        bIsValid = False
                    End If
                Else
                    bIsValid = False
                End If
            End If
            If Not bIsValid Then
                addRowError("The value '" & sTime & "' in field " & getFriendlyFieldName(field) & " is not a valid time")
            End If
            Return bIsValid
        Catch ex As Exception
            appendError("validTime: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validDateTime(ByVal field As String) As Boolean
        Try
            If Not columnExists(field) Then Return True
            ' Only checks that the culture-parsed text is a date; unlike validDate, the field is
            ' left unchanged.
            Dim sDateTime As String = u.ParseStringToDate(getFieldValue(field), rights.Culture)
            If sDateTime.Length > 0 Then
                If Not IsDate(sDateTime) Then
                    addRowError("The value '" & sDateTime & "' in field " & getFriendlyFieldName(field) & " is not a valid datetime")
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            appendError("validTime: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the format, integer and maximum checks first; the sign and zero rules are applied only
    ''' if those pass. A blank field reads as 0 here, so with zeroAllowed False a blank value fails
    ''' as "may not be 0".
    ''' </summary>
    Public Function validNumber(ByVal field As String, ByVal negaitveAllowed As Boolean, Optional zeroAllowed As Boolean = True, Optional ByVal maxSize As Double = Nothing, Optional isInteger As Boolean = False) As Boolean
        Dim bResult As Boolean = validNumber(field, maxSize, isInteger)
        If bResult Then
            Try
                Dim value As Double = getFieldValue(field, 0R)
                ' The first matching branch wins. With both flags False, -3 and 0 each get only
                ' the "greater than 0" message. With only negaitveAllowed False, -3 gets "0 or
                ' greater" and 0 passes.
                If Not negaitveAllowed And Not zeroAllowed And value <= 0 Then
                    addRowError("The value '" & value.ToString() & "' in field " & getFriendlyFieldName(field) & " is not valid. The value must be greater than 0.")
                    bResult = False
                ElseIf Not negaitveAllowed And value < 0 Then
                    addRowError("The value '" & value.ToString() & "' in field " & getFriendlyFieldName(field) & " is not valid. The value must be 0 or greater.")
                    bResult = False
                ElseIf Not zeroAllowed And value = 0 Then
                    addRowError("The value '" & value.ToString() & "' in field " & getFriendlyFieldName(field) & " is not valid. The value may not be 0.")
                    bResult = False
                End If
            Catch ex As Exception
                appendError("validNumber: " & ex.Message)
                Return False
            End Try
        End If
        Return bResult
    End Function

    Public Function validNumber(ByVal field As String, Optional ByVal maxSize As Double = Nothing, Optional isInteger As Boolean = False) As Boolean
        Try
            If Not columnExists(field) Then Return True
            Dim sValue As String = getFieldValue(field)
            If sValue.Length > 0 Then
                If Not u.ValidateNumber(sValue, "") Then
                    addRowError("The value '" & sValue.ToString & "' in field " & getFriendlyFieldName(field) & " is not a valid number")
                    Return False
                End If
                If isInteger Then
                    ' The string is converted implicitly for Mod. "4.5" Mod 1 is 0.5 and is
                    ' rejected, while "7.0" passes and is stored as the Long 7.
                    If sValue Mod 1 <> 0 Then
                        addRowError("The value '" & sValue.ToString & "' in field " & getFriendlyFieldName(field) & " is not a valid integer")
                        Return False
                    End If
                    setFieldValue(field, CLng(sValue)) ' Truncate any remaining fractional portion.
                End If
                ' A Double optional left at Nothing is 0, so a maxSize of 0 means no upper limit.
                If maxSize = Nothing Then Return True
                ' The string is compared numerically against maxSize. With maxSize 100, "150"
                ' fails and "99.5" passes.
                If sValue > maxSize Then
                    addRowError("The value '" & sValue.ToString & "' in field " & getFriendlyFieldName(field) & " exceeds the allowed value of " & maxSize.ToString)
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            appendError("validNumber: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validHexColor(ByVal stringField As String) As Boolean
        Try
            If Not columnExists(stringField) Then Return True
            Dim sValue As String = getFieldValue(stringField)
            If sValue.Length > 0 Then
                If Not u.validateHexColor(sValue) Then
                    addRowError("The value '" & sValue & "' in field " & getFriendlyFieldName(stringField) & " is not a valid hex color")
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            appendError("validHexColor: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function required(ByVal field As String) As Boolean
        Try
            ' Skips the check only when the row's _updateMode entry is true and the field is
            ' blank. Outside update mode, a blank value always adds the "required" error.
            If row("_updateMode") And Not columnExists(field) Then Return True ' if in update mode the field may not be in the file. Since it's required during loading it can be ommited during updates.
            Dim sValue As String = getFieldValue(field)
            If sValue.Length = 0 Then
                addRowError("The field " & getFriendlyFieldName(field) & " is required")
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            appendError("required: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validEmail(ByVal field As String) As Boolean
        Try
            If Not columnExists(field) Then Return True
            Dim sValue As String = getFieldValue(field)
            If sValue.Length > 0 Then
                If Not u.ValidateEMail(sValue, "") Then
                    addRowError("The value '" & sValue & "' in field " & getFriendlyFieldName(field) & " is not a valid email address")
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            appendError("validEmail: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function validTimeZone(ByVal field As String) As Boolean
        Try
            If Not columnExists(field) Then Return True
            ' The number is checked with maxSize 0 (no limit) and isInteger False, so any numeric
            ' text reaches the lookup. Non-numbers have already had their error added.
            If validNumber(field, 0, False) Then
                ' Assigning the string to an Integer converts it implicitly, so a fractional index
                ' is turned into a whole number before f.TimeZone is asked for it.
                Dim iValue As Integer = getFieldValue(field)
                Dim z As Win32TimeZone = f.TimeZone(iValue)
                If z Is Nothing Then
                    addRowError("The value '" & iValue.ToString() & "' in field " & getFriendlyFieldName(field) & " is not a valid time zone index")
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            appendError("validTimeZone: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keys are blank-normalized and lower-cased so that validStaticValue can match
    ''' case-insensitively. The first value added for a key is kept and later duplicates are
    ''' ignored. A Nothing list does nothing.
    ''' </summary>
    Public Sub addStaticValue(ByRef valueList As Hashtable, ByVal key As String, ByVal val As Object)
        If valueList Is Nothing Then Exit Sub
        key = u.OverrideBlank(key).ToLower
        If Not valueList.Contains(key) Then
            valueList.Add(key, val)
        End If
    End Sub

    Public Function validStaticValue(ByVal field As String, ByVal valueList As Hashtable, Optional ByVal defaultValue As Object = Nothing) As Boolean
        Try
            If Not columnExists(field) Then
                If Not defaultValue Is Nothing Then
                    setFieldValue(field, defaultValue)
                End If
                Return True
            End If
            ' Lower-casing the value matches the keys stored by addStaticValue. After
            ' addStaticValue(list, "Open", 1), an input of "OPEN" becomes "open" and the field is
            ' replaced by 1.
            Dim sValue As String = getFieldValue(field).ToLower
            If sValue.Length > 0 Then
                If valueList.Contains(sValue) Then
                    setFieldValue(field, valueList(sValue))
                    Return True
                Else
                    addRowError("The value '" & sValue & "' in field " & getFriendlyFieldName(field) & " is not valid")
                    Return False
                End If
            Else
                If Not defaultValue Is Nothing Then
                    setFieldValue(field, defaultValue)
                End If
                Return True
            End If
        Catch ex As Exception
            appendError("validStaticValue: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Blank values give sOverride. Results are rounded to 2 decimals, the same count
    ''' ValidationFields.isCurrency holds. On an exception, the error is reported and 0 is returned.
    ''' </summary>
    Public Overloads Function getFieldValue(ByVal field As String, ByVal sOverride As Double) As Double
        Try
            Return u.OverrideBlank(row(field), sOverride, "", 2)
        Catch ex As Exception
            appendError("getField: " & ex.Message)
        End Try
        Return 0D
    End Function

    Public Overloads Function getFieldValue(ByVal field As String, ByVal sOverride As Double, ByVal RoundTo As Short) As Double
        Try
            Return u.OverrideBlank(row(field), sOverride, "", RoundTo)
        Catch ex As Exception
            appendError("getField: " & ex.Message)
        End Try
        Return 0D
    End Function

    Public Overloads Function getFieldValue(ByVal field As String, ByVal sOverride As Long) As Long
        Try
            Return u.OverrideBlank(row(field), sOverride, "")
        Catch ex As Exception
            appendError("getField: " & ex.Message)
        End Try
        Return 0L
    End Function

    ''' <summary>
    ''' The basic read used by every validator. On an exception it reports the error and returns an
    ''' empty string, which most validators then treat as blank.
    ''' </summary>
    Public Overloads Function getFieldValue(ByVal field As String) As String
        Try
            Return u.OverrideBlank(row(field))
        Catch ex As Exception
            appendError("getField: " & ex.Message)
        End Try
        Return ""
    End Function

    Public Sub addRowError(ByVal err As String)
        ' Messages from successive checks build up in one cell, separated by CRLF, so all of a
        ' row's problems are shown together.
        If u.OverrideBlank(row(errorColumn)).Length > 0 Then
            row(errorColumn) = row(errorColumn) & vbCrLf & err
        Else
            row(errorColumn) = err
        End If
    End Sub

    ReadOnly Property rowErrorsExist As Boolean
        Get
            Dim bRowHasErrors As Boolean = u.OverrideBlank(row(errorColumn)).Length > 0
            ' Errors that only reached appendError, such as caught exceptions, leave the error
            ' column empty. Writing a generic message here marks the row as failed, and a second
            ' read then finds the column filled and adds nothing more.
            If Not bRowHasErrors AndAlso u.ErrorCount > 0 Then
                addRowError("An unknown error occurred. If this error persists, please notify support.")
                bRowHasErrors = True
            End If
            Return bRowHasErrors
        End Get
    End Property

    ''' <summary>
    ''' This method sets a field value in a specified row object. This method is used when you want to set the value of a field on a specified row.
    ''' </summary>
    ''' <param name="field">The name of the field you want to set the value for.</param>
    ''' <param name="val">The value you want to set that field to.</param>
    Public Sub setFieldValue(ByVal field As String, ByVal val As Object)
        ' A field the row lacked is recorded once as an internal column: in the header list when
        ' fieldScope is HeaderFieldsOnly or one of its aliases, and in the detail list for any
        ' other scope.
        If Not row.ContainsKey(field) Then
            If fieldScope = ValidationFieldScope.HeaderFieldsOnly Then
                internalColumnsHeader.Add(field, field)
            Else
                internalColumnsDetail.Add(field, field)
            End If
        End If
        row(field) = val
    End Sub

    Public Sub setEntityKey(ByVal entity As String, ByVal key As Long, Optional ByVal overrideZeroKey As Boolean = False, Optional ByVal alternateLabelEntity As String = "")
        ' Resolved values are written as a Long or DBNull, so a second call finds a non-string and
        ' leaves the field alone. Only Nothing or raw string text gets through to resolution.
        If Not TypeOf (row(entity)) Is String And row(entity) IsNot Nothing Then Exit Sub ' some keys are processed twice if they have no match, let's not do that.
        alternateLabelEntity = u.OverrideBlank(alternateLabelEntity, entity)
        ' key is a lookup result code: -1 means blank input, 0 means no match, -99 means matched
        ' but not allowed for the GL Company, and any other value is the found key. For -99 the
        ' field keeps its raw text, so a later call can process it again.
        Select Case key
            Case -1
                setFieldValue(entity, DBNull.Value) ' the query returned an empty string "", so null it
            Case 0
                If Not overrideZeroKey Then
                    If mode = Validation.ValidationMode.Api Then
                        addRowError("The value '" & getFieldValue(entity) & "' in field " & alternateLabelEntity & " is not valid")
                    Else
                        addRowError("The value '" & getFieldValue(entity) & "' in field " & getFriendlyFieldName(alternateLabelEntity) & " is not valid")
                    End If
                    setFieldValue(entity, DBNull.Value) ' we did not find a match in our query, so say it's null
                Else
                    ' With overrideZeroKey, a 0 result is stored as the key itself instead of
                    ' being rejected.
                    setFieldValue(entity, key)
                End If
            Case -99
                If mode = Validation.ValidationMode.Api Then
                    addRowError("The value '" & getFieldValue(entity) & "' in field " & alternateLabelEntity & " is valid, but it does not have access to the GL Company")
                Else
                    addRowError("The value '" & getFieldValue(entity) & "' in field " & getFriendlyFieldName(alternateLabelEntity) & " is valid, but it does not have access to the GL Company")
                End If
            Case Else
                setFieldValue(entity, key)
        End Select
    End Sub

    Public Sub setListEntityKey(ByVal entity As String, ByVal key As Long)
        If Not TypeOf (row(entity)) Is String And row(entity) IsNot Nothing Then Exit Sub ' some keys are processed twice if they have no match, let's not do that.
        ' Here -2, not 0, means no match, so a key of 0 falls to Case Else and is stored as is.
        Select Case key
            Case -1
                setFieldValue(entity, DBNull.Value) ' the query returned an empty string "", so null it
            Case -2
                addRowError("The value '" & getFieldValue(entity) & "' in field " & getFriendlyFieldName(entity) & " is not valid")
                setFieldValue(entity, DBNull.Value) ' we did not find a match in our query, so say it's null
            Case Else
                setFieldValue(entity, key)
        End Select
    End Sub

    Public Sub setFolderEntityKey(ByVal entity As String, ByVal key As Long, ByVal importType As String)
        If Not TypeOf (row(entity)) Is String And row(entity) IsNot Nothing Then Exit Sub ' some keys are processed twice if they have no match, let's not do that.
        ' The submitted folder text is read before the field is overwritten, because the -2
        ' message has to quote it.
        Dim sFolderName As String = getFieldValue(entity)
        Select Case key
            Case -1
                setFieldValue(entity, DBNull.Value) ' no value was submitted, so null it
            Case -2
                ' Both failure codes store 0 rather than DBNull, unlike the blank case -1. The
                ' message names the field by its raw key, not through the column map.
                setFieldValue(entity, 0)
                addRowError("The value '" & sFolderName & "' in field " & entity & " is not a valid folder name")
            Case -3
                setFieldValue(entity, 0)
                addRowError("The " & importType & " owner does not have permission to add items to this folder")
            Case Else
                setFieldValue(entity, key)
        End Select

    End Sub

    ''' <summary>
    ''' Only acts when the row's "details" entry is an Array of ASObject rows; anything else is
    ''' ignored. The field is recorded once in internalColumnsDetail, whatever the number of detail
    ''' rows.
    ''' </summary>
    Public Sub setValueOnEveryDetailRow(ByVal field As String, ByVal val As Object)
        If row("details") IsNot Nothing Then
            If TypeOf (row("details")) Is Array Then
                For Each itm As ASObject In row("details")
                    itm(field) = val
                    If Not internalColumnsDetail.ContainsKey(field) Then
                        internalColumnsDetail.Add(field, field)
                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Non-numeric or missing values are skipped, and a row without a details array sums to 0. For
    ''' example, values 10, "abc" and 2.5 give 12.5.
    ''' </summary>
    Public Function getSumOfAllDetailRows(ByVal field As String) As Decimal
        Dim iSum As Decimal = 0D
        If row("details") IsNot Nothing Then
            If TypeOf (row("details")) Is Array Then
                For Each itm As ASObject In row("details")
                    If IsNumeric(itm(field)) Then
                        iSum += itm(field)
                    End If

                Next
            End If
        End If
        Return iSum
    End Function
    Public Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindex As Long = Nothing, Optional ByVal errorType As String = "")
        ' Counting in u happens only alongside forwarding, so with no handler the error is lost
        ' and rowErrorsExist cannot see it.
        If Not remoteObjectHandler Is Nothing Then
            remoteObjectHandler.appendError(message, entity, rowindex, errorType)
            u.ErrorAdd(message)
        End If
    End Sub

    Public Function convertLineAmount(ByVal lineAmountField As String, ByVal headerExchRateField As String, ByVal lineExchRateField As String) As Double
        Dim dLineAmount As Double = getFieldValue(lineAmountField, 0R)
        Dim dHeaderExchRate As Double = getFieldValue(headerExchRateField, 1R)
        Dim dLineExchRate As Double = getFieldValue(lineExchRateField, 1R)
        ' A missing rate reads as 1, and zero or negative rates are also forced to 1, which keeps
        ' the division from dividing by zero.
        If dLineExchRate <= 0 Then dLineExchRate = 1
        If dHeaderExchRate <= 0 Then dHeaderExchRate = 1

        ' The amount is scaled by the header rate and divided by the line rate. For example, 100 ×
        ' 1.5 / 1.2 = 125.00, and with a line rate of 0 the result is 100 × 1.5 / 1 = 150.00.
        Dim dAmount As Double = dLineAmount * dHeaderExchRate / dLineExchRate
        Return u.Round(dAmount, 2)
    End Function

End Class
