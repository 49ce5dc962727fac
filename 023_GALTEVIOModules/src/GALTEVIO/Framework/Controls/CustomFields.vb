' Loads, edits, validates, renders and saves the values of a configurable set of extra fields
' attached to one record. It also has a separate batch path that moves many records' field values
' through XML. The usual flow is to set FieldSetKey (definitions only) or ObjectFieldSetKey (a
' stored record), call GetData to fill the shared mdvFields view, and render with RenderForInput
' or RenderForDisplay. On post-back, prefixed form values go through UpdateField, then Validate,
' then UpdateDatabase. UpdateField clears the validated flag, Validate sets it again, and
' UpdateDatabase writes only while it is set, so that order matters. The Doc* methods share one
' DAL with AutoCloseConnection off, because the # temporary tables they create live only on that
' database connection.
Imports GALTEVIO.Modules
Imports GALTEVIO.Framework.Utilities
Imports System.Web
Imports GALTEVIO.Framework
Imports System.Text


Namespace Global.GALTEVIO.Framework.Controls


''' <summary>
''' An instance holds the state for one field set at a time: the two keys, the loaded rows in
''' mdvFields, the IsPopulated, Validated and ForceUpdate flags, and the render settings. Methods
''' read and change that state in place, so reusing an instance for another record means resetting
''' ObjectFieldSetKey and calling GetData again.
''' </summary>
Public Class CustomFields

    'properties and enums
    Public Enum CMPDisplayMode As Integer
        ''' <summary>
        ''' Side by side puts label and input in two cells of one table row; stacked closes the row
        ''' after the label so the input sits in its own row below.
        ''' </summary>
        DisplaySideBySide = 1
        DisplayStacked = 2
    End Enum

    ''' <summary>
    ''' The numbers match the DisplayType column returned by the field procedures and are compared
    ''' against it directly; GetFormatedValue also tests the literals 1, 2 and 3, so renumbering
    ''' these breaks both.
    ''' </summary>
    Public Enum STCFDisplayType As Integer
        Numeric = 1
        Currency = 2
        DateFormat = 3
        TextBox = 4
        TextArea = 5
        RadioButton = 6
        DropDown = 7
        ''' <summary>
        ''' Separator rows carry only a caption: UpdateField and UpdateDatabase skip them, they get
        ''' no input, and they render as a header cell.
        ''' </summary>
        Separator = 8
        ''' <summary>
        ''' Stored as YES when ticked and NO otherwise, as set in UpdateField and read back in
        ''' CreateInput.
        ''' </summary>
        SingleCheckbox = 9
        ''' <summary>
        ''' Stored as one comma-joined string of the ticked options, such as Red,Blue.
        ''' </summary>
        MultiCheckbox = 10
    End Enum

    'property variables
    Private d As New DAL
    ''' <summary>
    ''' Set through Session; later methods read Culture and UserKey from it, so those that format
    ''' dates or create field sets need it set first.
    ''' </summary>
    Private s As DBSession
    Private u As New Utilities
    ''' <summary>
    ''' Side by side unless the DisplayMode property changes it.
    ''' </summary>
    Private miDisplayMode As CustomFields.CMPDisplayMode = CMPDisplayMode.DisplaySideBySide
    Private msLabelClass As String = "formlabel"
    Private msEditClass As String = "formedit"
    Private msSeparatorClass As String = "formsubsectionheader"
    Private msInputClass As String = "textbox"
    ''' <summary>
    ''' Widths and row height are stored as Long but exposed as Short by their properties, so values
    ''' set through the properties are limited to the Short range. The defaults give a 420-pixel
    ''' table (300 + 120) when AddTableTags is on.
    ''' </summary>
    Private miInputWidth As Long = 300
    Private miLabelWidth As Long = 120
    Private mlFieldSetKey As Long = 0
    Private miRowHeight As Long = 20
    ''' <summary>
    ''' Prepended to FieldName in each rendered input's name and in every Request.Form lookup; a
    ''' field named Color is posted as CF_Color, so render and read must use the same prefix.
    ''' </summary>
    Private msPrefix As String = "CF_"
    ''' <summary>
    ''' Both render methods overwrite this with the themed required.gif path before using it, so a
    ''' value set through RequiredFlag lasts only until the next render.
    ''' </summary>
    Private msRequiredIcon As String
    Private msConnection As String = ""
    ''' <summary>
    ''' Zero means no stored record yet; CreateNew and CopyTo set it, and while it is zero
    ''' CreateInput shows blanks unless validation has failed.
    ''' </summary>
    Private mlObjectFieldSetKey As Long = 0
    ''' <summary>
    ''' Most methods that touch mdvFields do nothing when this is False; DV and GetData do not check
    ''' it.
    ''' </summary>
    Private mbIsPopulated As Boolean = False
    ''' <summary>
    ''' View over the loaded rows, one per field definition, with columns such as FieldName,
    ''' DisplayType, Caption, Required, MinSize, MaxSize, ValueList and FieldValue. GetCaption,
    ''' GetValue, GetFormatedValue and RenderControl leave a RowFilter on it; the loops walk
    ''' Table.Rows, which a filter does not affect.
    ''' </summary>
    Private mdvFields As DataView
    ''' <summary>
    ''' When True, rows with OnlyAuthorEdit = 1 render as text on stored records and UpdateField
    ''' ignores new values for them.
    ''' </summary>
    Private mbEnforceOnlyAuthorEdit As Boolean = False
    ''' <summary>
    ''' When True, UpdateDatabase writes every non-empty value instead of only changed ones; Copy
    ''' and CopyTo set it and no method here clears it again.
    ''' </summary>
    Private mbForceUpdate As Boolean = False
    Private mbAddTableTags As Boolean = False
    ''' <summary>
    ''' Copied from the session and used as a folder name in image paths, such as
    ''' ../images/3/required.gif for theme 3.
    ''' </summary>
    Private mlTheme As Long = 0
    ''' <summary>
    ''' Starts True; UpdateField sets it False and Validate recomputes it. UpdateDatabase writes
    ''' nothing while it is False, and CreateInput uses False to redisplay the values that were
    ''' posted.
    ''' </summary>
    Private mbValidated As Boolean = True
    ''' <summary>
    ''' Set by RenderForInput so that CreateInput adds SetDirty() handlers to each input.
    ''' </summary>
    Private mbSetDirtyFlag As Boolean
    ''' <summary>
    ''' Used only by the Doc* batch methods: DocDAL is the DAL handed to DocGetInit or DocSaveInit
    ''' and kept for the later Doc* calls, and dsResponse holds the last dataset read.
    ''' </summary>
    Private dsResponse As DataSet
    Private DocDAL As DAL

    ''' <summary>
    ''' Setting Connection afterwards replaces whatever DAL was set here.
    ''' </summary>
    Public Property DAL() As DAL
        Get
            Return d
        End Get
        Set(value As DAL)
            d = value
        End Set
    End Property

    Public Property Session() As DBSession
        Get
            Return s
        End Get
        Set(Value As DBSession)
            s = Value
            ' Theme is read at once, so assigning Nothing fails here; the session is also handed
            ' to the utility object.
            mlTheme = s.Theme
            u.s = s
        End Set
    End Property

    Public Property FieldSetKey() As Long
        Get
            Return mlFieldSetKey
        End Get
        Set(value As Long)
            mlFieldSetKey = value
        End Set
    End Property

    Public Property DisplayMode() As CMPDisplayMode
        Get
            Return miDisplayMode
        End Get
        Set(Value As CMPDisplayMode)
            miDisplayMode = Value
        End Set
    End Property

    Public Property EnforceOnlyAuthorEdit() As Boolean
        Get
            Return mbEnforceOnlyAuthorEdit
        End Get
        Set(Value As Boolean)
            mbEnforceOnlyAuthorEdit = Value
        End Set
    End Property

    Public Property AddTableTags() As Boolean
        Get
            Return mbAddTableTags
        End Get
        Set(Value As Boolean)
            mbAddTableTags = Value
        End Set
    End Property

    Public Property LabelClass() As String
        Get
            Return msLabelClass
        End Get
        Set(Value As String)
            msLabelClass = Value
        End Set
    End Property

    Public Property EditClass() As String
        Get
            Return msEditClass
        End Get
        Set(Value As String)
            msEditClass = Value
        End Set
    End Property

    Public Property SeparatorClass() As String
        Get
            Return msSeparatorClass
        End Get
        Set(Value As String)
            msSeparatorClass = Value
        End Set
    End Property

    Public Property InputClass() As String
        Get
            Return msInputClass
        End Get
        Set(Value As String)
            msInputClass = Value
        End Set
    End Property

    Public Property InputWidth() As Short
        Get
            Return miInputWidth
        End Get
        Set(Value As Short)
            miInputWidth = Value
        End Set
    End Property

    Public Property LabelWidth() As Short
        Get
            Return miLabelWidth
        End Get
        Set(Value As Short)
            miLabelWidth = Value
        End Set
    End Property

    Public Property RowHeight() As Short
        Get
            Return miRowHeight
        End Get
        Set(Value As Short)
            miRowHeight = Value
        End Set
    End Property

    Public Property Connection() As String
        Get
            Return msConnection
        End Get
        Set(Value As String)
            msConnection = Value
            ' Builds a new DAL from the string, dropping any DAL set earlier through the DAL
            ' property.
            d = New DAL(msConnection)
        End Set
    End Property

    Public Property ObjectFieldSetKey() As Long
        Get
            Return mlObjectFieldSetKey
        End Get
        Set(value As Long)

            ' A zero key clears the loaded rows and marks the state unloaded and valid; a non-zero
            ' key only stores the value, so GetData must be called to load it.
            If value = 0 Then
                mbValidated = True
                mbIsPopulated = False
                mdvFields = Nothing
            End If

            mlObjectFieldSetKey = value
        End Set
    End Property

    Public Property Prefix() As String
        Get
            Return msPrefix
        End Get
        Set(Value As String)
            msPrefix = Value
        End Set
    End Property

    Public Property RequiredFlag() As String
        Get
            Return msRequiredIcon
        End Get
        Set(Value As String)
            msRequiredIcon = Value
        End Set
    End Property

    Public ReadOnly Property DV() As DataView
        Get
            ' Returns a view over a copy of the table, so edits to it reach neither mdvFields nor
            ' the database. It throws when nothing has been loaded, since mdvFields is Nothing
            ' then.
            Return mdvFields.Table.Copy.DefaultView
        End Get
    End Property

    Public ReadOnly Property DVIsPopulated() As Boolean
        Get
            Return mbIsPopulated
        End Get
    End Property

    Public ReadOnly Property ErrorCount() As Long
        Get
            Return u.ErrorCount
        End Get
    End Property

    Public ReadOnly Property ErrorString() As String
        Get
            Return u.ErrorGetHTML(False)
        End Get
    End Property

    Public Property Validated() As Boolean
        Get
            Return mbValidated
        End Get
        Set(Value As Boolean)
            ' Setting this True lets UpdateDatabase write without running Validate first.
            mbValidated = Value
        End Set
    End Property

    Public Property ForceUpdate() As Boolean
        Get
            Return mbForceUpdate
        End Get
        Set(Value As Boolean)
            mbForceUpdate = Value
        End Set
    End Property

    ' NEW

    Public Sub New()
    End Sub

    Public Sub New(ByRef session As DBSession)
        ' Goes through the Session property so that Theme and the utility object are set as well.
        Me.Session = session
    End Sub

    Public Sub New(objectFieldSetKey As Long)
        ' Only stores the key; GetData still has to be called before anything is loaded.
        Me.ObjectFieldSetKey = objectFieldSetKey
    End Sub

    Public Sub New(ByRef session As DBSession, objectFieldSetKey As Long)
        Me.Session = session
        Me.ObjectFieldSetKey = objectFieldSetKey
    End Sub

    Public Sub New(ByRef session As DBSession, connectionString As String)
        Me.Session = session
        Me.Connection = connectionString
    End Sub

    Public Sub New(ByRef session As DBSession, connectionString As String, objectFieldSetKey As Long)
        ' Session is set before Connection, and the key is stored last; none of these steps loads
        ' data.
        Me.Session = session
        Me.Connection = connectionString
        Me.ObjectFieldSetKey = objectFieldSetKey
    End Sub


    'METHODS

    Public Sub ClearErrors()

        u.ErrorClearAll()
    End Sub

    Public Function ErrorGetHTML() As String

        ' Returns an empty string when there are no errors instead of asking the utility object
        ' for HTML.
        Dim sError As String = ""

        If u.ErrorCount = 0 Then
            Return sError
        Else
            Return u.ErrorGetHTML(False)
        End If

    End Function

    Public Sub Delete(ByVal CustomFieldKey As Long)

        ' Keys of zero or less are ignored. The argument is sent as @ObjectFieldSetKey, so it
        ' identifies a stored record, not a field definition; the loaded rows in memory are left
        ' unchanged.
        If CustomFieldKey > 0 Then
            With d
                .RemoveParameters(False)
                .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, CustomFieldKey, 0, 0)
                .ExecNonQuery("spCF_tObjectFieldSetDelete")
            End With
        End If

    End Sub

    ''' <summary>
    ''' Inserts a new stored record for the current FieldSetKey and, on success, makes its key
    ''' current so that later UpdateDatabase calls write under it.
    ''' </summary>
    Public Function CreateNew() As Long

        With d
            .RemoveParameters(False)
            .AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey), 0, 0)
            .AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            .ExecNonQuery("spCF_tObjectFieldSetInsert")
            ' A NULL output becomes -1 through OverrideNull's fallback and is reported as an
            ' error; the function then returns -1 and mlObjectFieldSetKey is left as it was.
            CreateNew = u.OverrideNull(.GetParameterValue("@oIdentity"), -1)
            If CreateNew = -1 Then
                'sql is not default and in the custom field setup screen it allows for fieldsetkey =0 as a completely valid combination.
                u.ErrorAdd("The field set did not exist")

            Else
                mlObjectFieldSetKey = CreateNew
            End If
        End With

    End Function

    ''' <summary>
    ''' Clones a stored record. For example, Copy(42) loads the field set and values of 42,
    ''' CreateNew returns 57 and makes it current, and UpdateDatabase writes the loaded values under
    ''' 57; 57 is returned.
    ''' </summary>
    Public Function Copy(ByVal lObjectFieldSetKey As Long) As Long

        If lObjectFieldSetKey = 0 Then
            ' Return Nothing in a Long function yields 0.
            Return Nothing
        End If

        mlObjectFieldSetKey = lObjectFieldSetKey
        GetFieldSetKey()
        GetData()
        ' CreateNew must come after GetData: the loaded rows keep their values while the current
        ' key switches to the new record, and ForceUpdate makes unchanged values count as writes.
        ' If CreateNew fails, the source key stays current and UpdateDatabase stops at its
        ' ErrorCount check before writing.
        Copy = CreateNew()
        mbForceUpdate = True
        UpdateDatabase()

    End Function

    ''' <summary>
    ''' Writes the currently loaded values to another record. A zero target gets a new record; a
    ''' non-zero target must belong to the same field set as the loaded one, or it is returned with
    ''' nothing written. Example: with FieldSetKey 5 loaded, CopyTo(80) where record 80 belongs to
    ''' field set 9 returns 80 untouched.
    ''' </summary>
    Public Function CopyTo(ByVal lToObjectFieldSetKey As Long, Optional ByVal bReadFromForm As Boolean = False, Optional ByVal bValidate As Boolean = False) As Long
        Dim ToFieldSetKey As Long
        If lToObjectFieldSetKey = 0 Then
            lToObjectFieldSetKey = CreateNew()
        Else
            ToFieldSetKey = GetFieldSetKey(lToObjectFieldSetKey)
            If ToFieldSetKey <> mlFieldSetKey Then
                Return lToObjectFieldSetKey
            End If
        End If
        mlObjectFieldSetKey = lToObjectFieldSetKey
        mbForceUpdate = True
        ' ReadFromForm goes through UpdateField, which clears Validated, so with bReadFromForm
        ' True and bValidate False, UpdateDatabase skips the write.
        If bReadFromForm = True Then
            ReadFromForm()
        End If
        If bValidate = True Then
            Validate()
        End If
        UpdateDatabase()
        Return lToObjectFieldSetKey
    End Function

    ''' <summary>
    ''' Looks up another record's field set without changing this instance's state; returns 0 when
    ''' the record is not found.
    ''' </summary>
    Private Function GetFieldSetKey(ByVal lObjectFieldSetKey As Long) As Long

        Dim drTmp As DataRow

        With d
            .RemoveParameters(False)
            .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, lObjectFieldSetKey, 0, 0)
            drTmp = .ExecuteDataRow("spCF_tObjectFieldSetGet")
            If .Populated Then
                GetFieldSetKey = drTmp("FieldSetKey")
            Else
                GetFieldSetKey = 0
            End If
        End With

    End Function

    ''' <summary>
    ''' Same lookup for the current ObjectFieldSetKey, but stores the result as FieldSetKey; a
    ''' missing record sets it to 0.
    ''' </summary>
    Public Function GetFieldSetKey() As Long

        Dim drTmp As DataRow

        With d
            .RemoveParameters(False)
            .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, mlObjectFieldSetKey, 0, 0)
            drTmp = .ExecuteDataRow("spCF_tObjectFieldSetGet")
            If .Populated Then
                mlFieldSetKey = drTmp("FieldSetKey")
            Else
                mlFieldSetKey = 0
            End If
        End With

        Return mlFieldSetKey

    End Function

    ''' <summary>
    ''' Resolves the field set for an entity type and owner from the procedure's return value rather
    ''' than a result row, and makes it the current FieldSetKey.
    ''' </summary>
    Public Function GetFieldSetKey(ByVal sAssociatedEntity As String, ByVal lOwnerEntityKey As Long) As Long

        With d
            .RemoveParameters(False)
            .AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sAssociatedEntity, 0, 0)
            .AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lOwnerEntityKey, 0, 0)
            .ExecNonQuery("spCF_GetAEFieldSet")
            mlFieldSetKey = .ReturnValue
        End With

        Return mlFieldSetKey

    End Function

    ''' <summary>
    ''' Creates a new field set definition owned by lOwnerEntityKey and stamped with the session's
    ''' UserKey, so Session must be set first; the new key becomes the current FieldSetKey.
    ''' </summary>
    Public Function GetNewFieldSetKey(ByVal sAssociatedEntity As String, ByVal lOwnerEntityKey As Long, ByVal sFieldSetName As String) As Long

        Dim drTmp As DataRow

        With d
            .RemoveParameters(False)
            .AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lOwnerEntityKey, 0, 0)
            .AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sAssociatedEntity, 0, 0)
            .AddParameter("@FieldSetName", SqlDbType.VarChar, 75, sFieldSetName, 0, 0)
            .AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
            .AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            .ExecNonQuery("spCF_tFieldSetInsert")
            mlFieldSetKey = .GetParameterValue("@oIdentity")
        End With

        Return mlFieldSetKey

    End Function

    ''' <summary>
    ''' Loads mdvFields in one of three ways. With both keys zero it unloads. With only FieldSetKey
    ''' it loads the definitions for a new, unsaved record. With ObjectFieldSetKey it loads a stored
    ''' record's definitions together with their values and takes FieldSetKey from the first row.
    ''' </summary>
    Public Sub GetData()

        ' Freshly loaded data counts as valid until UpdateField changes it.
        mbValidated = True

        If mlFieldSetKey = 0 And mlObjectFieldSetKey = 0 Then
            mdvFields = Nothing
            mbIsPopulated = False

        ElseIf mlObjectFieldSetKey = 0 Then
            With d
                .RemoveParameters(False)
                .AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey), 0, 0)
                mdvFields = .ExecuteDataView("spCF_GetFieldSetFields")
                If mdvFields Is Nothing Then
                    u.ErrorAdd("The data requested cannot be found")
                Else
                    ' The added column starts as DBNull in every row, so Validate and
                    ' UpdateDatabase see an empty original value and any value entered later
                    ' counts as changed.
                    mdvFields.Table.Columns.Add("FieldValue", Type.GetType("System.String"))
                    mbIsPopulated = True
                End If
            End With

        Else
            With d
                .RemoveParameters(False)
                .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlObjectFieldSetKey), 0, 0)
                mdvFields = .ExecuteDataView("spCF_GetFieldData")
                If mdvFields Is Nothing Then
                    u.ErrorAdd("The data requested cannot be found")
                Else
                    ' A record with no field rows leaves IsPopulated and FieldSetKey as they were
                    ' before the call.
                    If mdvFields.Count > 0 Then
                        mlFieldSetKey = mdvFields(0)("FieldSetKey")
                        mbIsPopulated = True
                    End If
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Changes one field's value in memory only; nothing reaches the database until UpdateDatabase.
    ''' Validated is cleared even when the field is skipped or missing, so Validate must run before
    ''' UpdateDatabase will write. Separator rows, and author-only rows under EnforceOnlyAuthorEdit,
    ''' keep their values.
    ''' </summary>
    Public Sub UpdateField(ByVal sFieldName As String, ByVal sNewValue As String)

        mbValidated = False

        If mbIsPopulated Then
            Dim drFields() As DataRow, drField As DataRow
            Dim dtFields As DataTable = mdvFields.Table

            ' Selects on the table, not the view, so a RowFilter left by GetValue or GetCaption
            ' cannot hide the row; when names repeat, only the first match is used.
            drFields = dtFields.Select("FieldName = '" + sFieldName + "'")

            If drFields.Length > 0 Then
                drField = drFields(0)

                If drField("DisplayType") <> STCFDisplayType.Separator Then
                    If Not (mbEnforceOnlyAuthorEdit And drField("OnlyAuthorEdit") = 1) Then
                        ' Dates are stored in the system format produced by ToSystemDate for the
                        ' session culture; input it cannot convert is kept as typed, and
                        ' Validate's date check then sees that text.
                        If drField("DisplayType") = STCFDisplayType.DateFormat Then
                            If sNewValue.Length > 0 Then
                                If (u.ToSystemDate(sNewValue, "", s.Culture)).Length > 0 Then
                                    drField("FieldValue") = u.ToSystemDate(sNewValue, "", s.Culture)
                                Else
                                    'if the date is invalid, put sNewValue in the database rather than the toSystemDate value
                                    drField("FieldValue") = sNewValue
                                End If
                            Else
                                drField("FieldValue") = sNewValue
                            End If
                        ElseIf drField("DisplayType") = STCFDisplayType.SingleCheckbox Then
                            ' An unticked checkbox is not posted at all, so the value read is
                            ' blank and is stored as NO; a ticked box posts YES from the value
                            ' attribute set in CreateInput.
                            drField("FieldValue") = u.OverrideBlank(sNewValue, "NO")
                        Else
                            drField("FieldValue") = sNewValue
                        End If

                    End If

                End If

            Else
                u.ErrorAdd("Field '" + sFieldName + "' was not found")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs a full post-back save: reads each prefixed form value into the rows unless AlreadyRead,
    ''' creates the stored record if none exists, validates if asked, then writes. Returns False
    ''' when any error was recorded and True otherwise, and returns True without doing anything when
    ''' no data is loaded.
    ''' </summary>
    Public Function UpdateFromForm(Optional ByVal AlreadyRead As Boolean = False, Optional ByVal ValidateForm As Boolean = True) As Boolean

        Dim dv As DataView
        Dim drv As DataRowView
        Dim request As HttpRequest = HttpContext.Current.Request

        If mbIsPopulated Then
            ' Earlier errors are cleared so that the result reflects only this save.
            ClearErrors()
            ' Only field names are read from this copy; UpdateField changes the rows of mdvFields
            ' itself.
            dv = mdvFields.Table.Copy.DefaultView

            If Not AlreadyRead Then
                For Each drv In dv
                    UpdateField(drv("FieldName"), u.OverrideBlank(request.Form(msPrefix & drv("FieldName"))))
                Next
            End If

            ' The record is created before validation, so a new stored record exists even if the
            ' values then fail Validate.
            If mlObjectFieldSetKey = 0 Then CreateNew()
            ' With ValidateForm False, Validated stays False after the reads above and
            ' UpdateDatabase writes nothing, unless AlreadyRead skipped those reads.
            If ValidateForm Then Validate()
            UpdateDatabase()
            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Copies posted values into the rows through UpdateField without creating or saving anything,
    ''' for example to refill a form. An exception while reading is recorded as an error message
    ''' instead of being thrown.
    ''' </summary>
    Public Function ReadFromForm() As Boolean
        'Reads from form, without creating or updating object - used for pre-loading fields

        Dim drTmp As DataRow
        Dim lRow As Long
        Dim request As HttpRequest = HttpContext.Current.Request

        If mbIsPopulated Then
            ClearErrors()

            Try
                For lRow = 0 To mdvFields.Table.Rows.Count - 1
                    drTmp = mdvFields.Table.Rows(lRow)
                    UpdateField(drTmp("FieldName"), u.OverrideBlank(request.Form(msPrefix & drTmp("FieldName"))))
                Next
            Catch ex As Exception
                u.ErrorAdd(ex.Message)
            End Try
        Else
            ReadFromForm = True
        End If

    End Function

    ''' <summary>
    ''' Returns True at the first field whose prefixed form value is non-blank, and False when
    ''' nothing is loaded.
    ''' </summary>
    Public Function formHasValues() As Boolean
        'Checks form to see if it was submitted with values in any field

        Dim drTmp As DataRow
        Dim lRow As Long
        Dim request As HttpRequest = HttpContext.Current.Request

        If mbIsPopulated Then

            Try
                For lRow = 0 To mdvFields.Table.Rows.Count - 1
                    drTmp = mdvFields.Table.Rows(lRow)
                    If u.OverrideBlank(request.Form(msPrefix & drTmp("FieldName"))).Length > 0 Then
                        Return True
                    End If
                Next
            Catch ex As Exception
                u.ErrorAdd(ex.Message)
            End Try
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Checks every loaded row's current value against its definition and records one message per
    ''' broken rule, so one field can collect several messages. The result is stored in Validated
    ''' and returned. Any error already counted, including one from an earlier call, also makes it
    ''' False.
    ''' </summary>
    Public Function Validate() As Boolean

        Dim dv As DataView
        Dim drTmp As DataRow
        Dim sNewValue As String
        Dim sOldValue As String
        Dim sValueList As String

        mbValidated = True

        If mbIsPopulated Then
            dv = mdvFields
            ' Clears any filter left by the single-field lookups; the loop itself walks
            ' Table.Rows.
            dv.RowFilter = ""
            For Each drTmp In dv.Table.Rows
                sNewValue = (u.OverrideNull(drTmp("FieldValue", DataRowVersion.Current), ""))
                sOldValue = (u.OverrideNull(drTmp("FieldValue", DataRowVersion.Original), ""))

                ' Required applies to every display type. The type checks below all let a blank
                ' value through, so only this check rejects it.
                If sNewValue.Length = 0 And drTmp("Required") = 1 Then
                    u.ErrorAdd("The field '" & drTmp("Caption") & "' is required")
                    mbValidated = False
                End If

                ' 8000 matches the VarChar(8000) parameter that UpdateDatabaseField sends.
                If sNewValue.Length > 8000 Then
                    u.ErrorAdd("The field '" & drTmp("Caption") & "' is too long. Field values must be smaller than 8000 characters")
                    mbValidated = False
                End If

                Select Case drTmp("DisplayType")
                    Case STCFDisplayType.Numeric, STCFDisplayType.Currency
                        ' A non-blank numeric or currency value must pass IsStringNumeric with a
                        ' dot as separator and then lie within MinSize..MaxSize inclusive.
                        ' Example: with MinSize 0 and MaxSize 100, 12.5 passes and 150 is reported
                        ' as too large.
                        If Not u.IsStringNumeric(sNewValue, ".") And sNewValue.Length > 0 Then
                            u.ErrorAdd("The field '" & drTmp("Caption") & "' is not numeric")
                            mbValidated = False
                        Else
                            If sNewValue.Length > 0 Then
                                If CDbl(sNewValue) < drTmp("MinSize") Then
                                    u.ErrorAdd("The field '" & drTmp("Caption") & "' is too small")
                                    mbValidated = False
                                End If
                                If CDbl(sNewValue) > drTmp("MaxSize") Then
                                    u.ErrorAdd("The field '" & drTmp("Caption") & "' is too large")
                                    mbValidated = False
                                End If
                            End If
                        End If

                    Case STCFDisplayType.DateFormat
                        If sNewValue.Length > 0 Then
                            If Not u.ValidateDate(sNewValue, "") Then
                                u.ErrorAdd("The field '" & drTmp("Caption") & "' is not a date value")
                                mbValidated = False
                            End If
                        End If

                    Case STCFDisplayType.TextBox
                        If sNewValue.Length > 0 Then
                            ' For text boxes, MinSize and MaxSize are character counts: with 2 and
                            ' 10, abc passes and a is too small.
                            If sNewValue.Length < drTmp("MinSize") Then
                                u.ErrorAdd("The field '" & drTmp("Caption") & "' is too small")
                                mbValidated = False
                            End If
                            If sNewValue.Length > drTmp("MaxSize") Then
                                u.ErrorAdd("The field '" & drTmp("Caption") & "' is too large")
                                mbValidated = False
                            End If
                        End If

                    Case STCFDisplayType.DropDown, STCFDisplayType.RadioButton
                        ' Wrapping in pipes makes the search match whole options: with ValueList
                        ' Red|Green|Blue, Gre looks for |Gre| in |Red|Green|Blue| and fails, while
                        ' Green matches.
                        sValueList = "|" & drTmp("ValueList") & "|"
                        ' An empty value always passes here. Emptiness is covered only by the
                        ' Required check above.
                        If sNewValue.Length > 0 And InStr(1, sValueList, "|" & sNewValue & "|") = 0 Then
                            u.ErrorAdd("The value in field '" & drTmp("Caption") & "' is not one of the possible options")
                            mbValidated = False
                        End If

                    Case STCFDisplayType.MultiCheckbox
                        sValueList = "|" & drTmp("ValueList") & "|"
                        Dim i As Short
                        Dim aValues() As String
                        ' Checkboxes that share one name arrive comma-joined, so the value is
                        ' split on commas and each trimmed part must be an option: Red, Blue
                        ' checks |Red| and then |Blue|.
                        aValues = Split(sNewValue, ",")
                        If sNewValue.Length > 0 Then
                            For i = 0 To aValues.Length - 1
                                If InStr(1, sValueList, "|" & aValues(i).Trim & "|") = 0 Then
                                    u.ErrorAdd("The value in field '" & drTmp("Caption") & "' is not one of the possible options")
                                    mbValidated = False
                                End If
                            Next
                        End If

                End Select

            Next

            dv = Nothing

        End If

        ' This also catches errors recorded outside this loop, such as a failed read in
        ' ReadFromForm.
        If ErrorCount > 0 Then
            mbValidated = False
        End If

        Return mbValidated

    End Function

    ''' <summary>
    ''' Writes loaded values with one procedure call per field, and writes nothing when no data is
    ''' loaded or Validated is False. Normally only fields whose current value differs from the
    ''' original are written, including values cleared to blank. With ForceUpdate, every non-empty
    ''' value is written, changed or not. Separators are skipped.
    ''' </summary>
    Public Sub UpdateDatabase()

        Dim drTmp As DataRow
        Dim sCurrentValue As String
        Dim sOriginalValue As String
        Dim dv As DataView

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = ""

            If mbValidated Then
                For Each drTmp In dv.Table.Rows
                    If (drTmp("DisplayType") <> STCFDisplayType.Separator) Then

                        sCurrentValue = (u.OverrideNull(drTmp("FieldValue", DataRowVersion.Current), ""))
                        ' Original is the value as loaded, or DBNull for a new record. Nothing in
                        ' this class accepts changes, so a value written once still differs on a
                        ' second call and is written again.
                        sOriginalValue = (u.OverrideNull(drTmp("FieldValue", DataRowVersion.Original), ""))

                        If mbForceUpdate Then
                            If sCurrentValue.Length > 0 Then
                                ' The stored record is created lazily at the first value to write,
                                ' so a submission with nothing changed creates no record; if
                                ' creating it fails, the method stops before writing.
                                If mlObjectFieldSetKey = 0 Then CreateNew()
                                If ErrorCount > 0 Then Exit Sub
                                UpdateDatabaseField(drTmp("FieldDefKey"), mlObjectFieldSetKey, drTmp("FieldValue"))
                            End If
                        Else
                            If sCurrentValue <> sOriginalValue Then
                                If mlObjectFieldSetKey = 0 Then CreateNew()
                                If ErrorCount > 0 Then Exit Sub
                                UpdateDatabaseField(drTmp("FieldDefKey"), mlObjectFieldSetKey, drTmp("FieldValue"))
                            End If
                        End If

                    End If
                Next

            End If

            dv = Nothing

        End If

    End Sub

    Private Sub UpdateDatabaseField(ByVal lFieldDefKey As Long, ByVal lObjectFieldSetKey As Long, ByVal sFieldValue As String)

        With d
            .RemoveParameters(False)
            .AddParameter("@FieldDefKey", SqlDbType.Int, 16, u.DBValue(lFieldDefKey), 0, 0)
            .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(lObjectFieldSetKey), 0, 0)
            .AddParameter("@FieldValue", SqlDbType.VarChar, 8000, u.DBValue((sFieldValue)), 0, 0)
            .ExecNonQuery("spCF_tFieldValueUpdate")
        End With

    End Sub

    ''' <summary>
    ''' Builds HTML table rows, one per loaded row, each with a label cell and an input cell; the
    ''' caller supplies the surrounding table unless AddTableTags is on. Returns an empty string
    ''' when nothing is loaded. With SetDirtyFlag, inputs call a page-level SetDirty() when changed.
    ''' </summary>
    Public Function RenderForInput(Optional ByVal SetDirtyFlag As Boolean = False) As String
        Dim sOut As New StringBuilder()
        Dim sTmp As String
        Dim sFieldValue As String
        Dim drTmp As DataRow
        Dim dv As DataView
        Dim lTableWidth As Short
        ' Overwrites any RequiredFlag value with the theme's icon path, for example
        ' ../images/2/required.gif for theme 2.
        msRequiredIcon = "../images/" & mlTheme & "/required.gif"

        If mbIsPopulated Then
            mbSetDirtyFlag = SetDirtyFlag
            dv = mdvFields
            dv.RowFilter = ""
            lTableWidth = miInputWidth + miLabelWidth

            If mbAddTableTags Then
                ' The table width is InputWidth + LabelWidth; with the defaults that is 300 + 120
                ' = 420.
                sOut.Append("<table border=""0"" cellspacing=""0"" cellpadding=""0"" width=""" & (miInputWidth + miLabelWidth) & """ >")
            End If

            For Each drTmp In dv.Table.Rows
                sTmp = "<tr><td"

                ' A separator becomes a single header cell that spans both columns in side-by-side
                ' mode, with its hint shown as an info icon.
                If drTmp("DisplayType") = STCFDisplayType.Separator Then
                    sTmp = sTmp & " height=20 class=""" & msSeparatorClass & """"
                    If miDisplayMode = CMPDisplayMode.DisplaySideBySide Then
                        sTmp &= " colspan=2"
                    End If
                    sTmp += ">" & drTmp("Caption")
                    If Not u.OverrideNull(drTmp("Hint")).Length = 0 Then
                        sTmp = sTmp + " <img align=""absmiddle"" src=""../images/" & mlTheme & "/icon_info.gif"" alt=""" & drTmp("Hint") & """ title=""" & drTmp("Hint") & """>&nbsp;"
                    End If
                Else
                    If msEditClass.Length > 0 Then sTmp = sTmp & " class=""" & msLabelClass & """"
                    If mbAddTableTags Then sTmp = sTmp & " width=""" & miLabelWidth & """"
                    If drTmp("DisplayType") = STCFDisplayType.TextArea Then sTmp = sTmp & " valign=""top"" "
                    sTmp += ">" & drTmp("Caption")
                    If msRequiredIcon.Length > 0 And drTmp("Required") = 1 Then
                        sTmp = sTmp & " &nbsp;<img src=""" & msRequiredIcon & """ >"
                    End If
                End If

                sTmp += "</td>"

                ' In stacked mode the label cell ends its row, so the input cell starts a new one.
                If miDisplayMode = CMPDisplayMode.DisplayStacked Then
                    sTmp = sTmp & "</tr><tr>"
                End If

                If drTmp("DisplayType") <> STCFDisplayType.Separator Then

                    If msEditClass.Length > 0 Then
                        sTmp = sTmp & "<td class=""" & msEditClass & """"
                    End If

                    If mbAddTableTags Then
                        sTmp = sTmp & " width=""" & miInputWidth & """"
                    End If

                    If miRowHeight > 0 Then sTmp = sTmp & " height=""" & miRowHeight & """ "
                    sTmp = sTmp & " valign=top"

                    ' On stored records, author-only fields under EnforceOnlyAuthorEdit are shown
                    ' as formatted text instead of inputs; new records always get inputs.
                    If mlObjectFieldSetKey > 0 Then
                        sFieldValue = u.OverrideNull(drTmp("FieldValue"), "")
                        If mbEnforceOnlyAuthorEdit And drTmp("OnlyAuthorEdit") = 1 Then

                            If (sFieldValue.Length > 0) Then
                                Select Case drTmp("DisplayType")
                                    Case STCFDisplayType.Numeric
                                        If IsNumeric(sFieldValue) Then
                                            ' Numbers show two decimals with digit grouping in the
                                            ' current culture, for example 1234.5 as 1,234.50
                                            ' under en-US; currency uses the culture's symbol and
                                            ' parentheses for negatives. Non-numeric stored text
                                            ' is HTML-encoded and shown as is.
                                            sTmp = sTmp & ">" & Strings.FormatNumber(sFieldValue, 2, TriState.True, TriState.False, TriState.True)
                                        Else
                                            sTmp = sTmp & ">" & HttpUtility.HtmlEncode(sFieldValue) & "&nbsp;</td></tr>"
                                        End If

                                    Case STCFDisplayType.Currency
                                        If IsNumeric(sFieldValue) Then
                                            sTmp = sTmp & ">" & Strings.FormatCurrency(sFieldValue, 2, TriState.True, TriState.True, TriState.True)
                                        Else
                                            sTmp = sTmp & ">" + HttpUtility.HtmlEncode(sFieldValue) & "&nbsp;</td></tr>"
                                        End If

                                    Case STCFDisplayType.DateFormat
                                        If IsDate(sFieldValue) Then
                                            sTmp = sTmp & ">" & HttpUtility.HtmlEncode(u.ToLocalDate(sFieldValue, s.Culture))
                                        Else
                                            sTmp = sTmp & ">" + HttpUtility.HtmlEncode(sFieldValue) & "&nbsp;</td></tr>"
                                        End If

                                    Case Else
                                        ' Other types are HTML-encoded, and CR LF pairs become
                                        ' line-break tags so multi-line text keeps its breaks.
                                        sTmp = sTmp & ">" & Strings.Replace(HttpUtility.HtmlEncode(sFieldValue), Chr(13) & Chr(10), "<br>") & "&nbsp;"

                                End Select
                            Else
                                sTmp += ">" & "&nbsp;"
                            End If
                        Else
                            sTmp = sTmp & ">" & CreateInput(drTmp)
                        End If
                    Else
                        sTmp = sTmp & ">" & CreateInput(drTmp)
                    End If

                End If

                If drTmp("DisplayType") <> STCFDisplayType.Separator Then
                    ' Non-separator rows show their hint as an info icon after the input.
                    If Not u.OverrideNull(drTmp("Hint")).Length = 0 Then
                        sTmp = sTmp + " <img align=""absmiddle"" src=""../images/" & mlTheme & "/icon_info.gif"" alt=""" & drTmp("Hint") & """ title=""" & drTmp("Hint") & """>&nbsp;"
                    End If
                End If
                sTmp = sTmp & "</td></tr>"
                sOut.Append(sTmp)
            Next
            dv = Nothing
            If mbAddTableTags Then
                sOut.Append("</table>")
            End If
        End If

        Return sOut.ToString

    End Function

    ''' <summary>
    ''' Formats numeric values with 4 decimals, currency with 2, and dates for the given session's
    ''' culture. It returns the loaded table itself, not a copy, so the formatted strings replace
    ''' the loaded values in mdvFields. When nothing is loaded it returns a new, empty table.
    ''' </summary>
    Public Function GetDataTable(s As DBSession) As DataTable
        Dim dt As New DataTable
        Dim drTmp As DataRow
        Dim sFieldValue As String


        If mbIsPopulated Then
            dt = mdvFields.Table

            For Each drTmp In dt.Rows
                ' The s parameter shadows the field of the same name throughout this method.
                sFieldValue = u.OverrideNull(drTmp("FieldValue"), "")

                Select Case drTmp("DisplayType")
                    Case STCFDisplayType.Numeric
                        If IsNumeric(sFieldValue) Then
                            drTmp("FieldValue") = u.FormatNumber(sFieldValue, s.Culture, 4)
                        End If

                    Case STCFDisplayType.Currency
                        If IsNumeric(sFieldValue) Then
                            If IsNumeric(sFieldValue) Then
                                drTmp("FieldValue") = u.FormatCurrency(sFieldValue, s.Culture, 2)
                            End If
                        End If

                    Case STCFDisplayType.DateFormat
                        If IsDate(sFieldValue) Then
                            drTmp("FieldValue") = u.ToLocalDate(sFieldValue, s.Culture)
                        End If

                End Select

            Next
        End If

        Return dt

    End Function


    ''' <summary>
    ''' Renders read-only output: one div per row for mobile, or table rows laid out like
    ''' RenderForInput for desktop, with values formatted for the session culture and HTML-encoded.
    ''' A session passed in replaces the stored one for later calls as well.
    ''' </summary>
    Public Function RenderForDisplay(Optional ByVal session As DBSession = Nothing, Optional ByVal isMobile As Boolean = False) As String
        If Not IsNothing(session) Then s = session

        Dim sOut As New StringBuilder
        Dim sTmp As String
        Dim sFieldValue As String
        Dim drTmp As DataRow
        Dim dv As DataView
        msRequiredIcon = "../images/" & mlTheme & "/required.gif"

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = ""

            If isMobile Then
                'Mobile
                For Each drTmp In dv.Table.Rows
                    sTmp = "<div class=""" & msLabelClass & """>"
                    sTmp = sTmp & ("<span class=""bold"">" & drTmp("Caption") & "</span>")
                    ' The mobile output handles separators like any other row and formats only
                    ' currency and dates; numbers are shown as stored.
                    sFieldValue = CStr(drTmp("FieldValue"))
                    Select Case drTmp("DisplayType")
                        Case STCFDisplayType.Currency
                            sFieldValue = u.FormatCurrency(sFieldValue, s.Culture, 2)
                        Case STCFDisplayType.DateFormat
                            sFieldValue = u.ToLocalDate(sFieldValue, s.Culture)
                    End Select
                    sTmp = sTmp & "<span>" & HttpUtility.HtmlEncode(sFieldValue) & "</span>"
                    sTmp = sTmp & "</div><hr />"

                    sOut.Append(sTmp)
                Next
            Else
                'Desktop
                If mbAddTableTags Then
                    sOut.Append("<table border=""0"" cellspacing=""0"" cellpadding=""0"">")
                End If

                For Each drTmp In dv.Table.Rows

                    sTmp = "<tr><td"
                    If miRowHeight > 0 Then sTmp = sTmp & " height=""" & miRowHeight & """"
                    If drTmp("DisplayType") = STCFDisplayType.TextArea Then sTmp = sTmp & " valign=""top"""

                    ' Separator rows get a single header cell and end their row without a value
                    ' cell.
                    If drTmp("DisplayType") = STCFDisplayType.Separator Then
                        sTmp = sTmp & " height=20 class=""" & msSeparatorClass & """"
                        If miDisplayMode = CMPDisplayMode.DisplaySideBySide Then
                            sTmp &= " colspan=2"
                        End If
                    Else
                        If msLabelClass.Length > 0 Then sTmp = sTmp & " class=""" & msLabelClass & """"
                        If mbAddTableTags Then sTmp = sTmp & " width=""" & miLabelWidth & """"
                    End If

                    sTmp = sTmp & ">" & drTmp("Caption") & "</td>"

                    If miDisplayMode = CMPDisplayMode.DisplayStacked Then
                        sTmp = sTmp & "</tr><tr>"
                    End If

                    If drTmp("DisplayType") = STCFDisplayType.Separator Then
                        sTmp = sTmp & "</tr>"
                        sOut.Append(sTmp)
                    Else
                        If msEditClass.Length > 0 Then sTmp = sTmp & "<td class=""" & msEditClass & """"
                        If mbAddTableTags Then sTmp = sTmp & " width=""" & miInputWidth & """"
                        If miRowHeight > 0 Then sTmp = sTmp & " height=""" & miRowHeight & """ "

                        sFieldValue = u.OverrideNull(drTmp("FieldValue"), "")

                        ' A blank value renders a non-breaking space so the cell keeps its height.
                        If sFieldValue.Length = 0 Then
                            sTmp = sTmp & ">&nbsp;</td></tr>"
                        Else
                            Select Case drTmp("DisplayType")
                                Case STCFDisplayType.Numeric
                                    If IsNumeric(sFieldValue) Then
                                        ' Numbers get four decimals here, against two in
                                        ' RenderForInput.
                                        sTmp = sTmp & ">" & u.FormatNumber(sFieldValue, s.Culture, 4) & "</td></tr>"
                                    Else
                                        sTmp = sTmp & ">" & HttpUtility.HtmlEncode(sFieldValue) & "&nbsp;</td></tr>"
                                    End If

                                Case STCFDisplayType.Currency
                                    If IsNumeric(sFieldValue) Then
                                        sTmp = sTmp & ">" & u.FormatCurrency(sFieldValue, s.Culture, 2) & "</td></tr>"
                                    Else
                                        sTmp = sTmp & ">" + HttpUtility.HtmlEncode(sFieldValue) & "&nbsp;</td></tr>"
                                    End If

                                Case STCFDisplayType.DateFormat
                                    If IsDate(sFieldValue) Then
                                        sTmp = sTmp & ">" & HttpUtility.HtmlEncode(u.ToLocalDate(sFieldValue, s.Culture)) & "</td></tr>"
                                    Else
                                        sTmp = sTmp & ">" + HttpUtility.HtmlEncode(sFieldValue) & "&nbsp;</td></tr>"
                                    End If

                                Case Else
                                    sTmp = sTmp & ">" & Strings.Replace(HttpUtility.HtmlEncode(sFieldValue), Chr(13) & Chr(10), "<br>") & "&nbsp;</td></tr>"

                            End Select
                        End If

                        sOut.Append(sTmp)
                    End If
                Next

                If mbAddTableTags Then
                    sOut.Append("</table>")
                End If
            End If

            dv = Nothing
        End If

        Return sOut.ToString

    End Function

    ''' <summary>
    ''' Builds the HTML input for one row. Its name is Prefix plus FieldName, which is the key that
    ''' ReadFromForm, UpdateFromForm and formHasValues read back.
    ''' </summary>
    Private Function CreateInput(ByVal Row As DataRow) As String

        Dim i As Long
        Dim sOut As New StringBuilder()
        Dim aValueList() As String
        Dim sFieldValue As String = ""

        ' Values are shown for stored records, or after failed validation so the user sees what
        ' was posted; a new record otherwise starts blank.
        If mlObjectFieldSetKey > 0 Or Not mbValidated Then
            sFieldValue = u.OverrideNull(Row("FieldValue"))
        Else
            sFieldValue = ""
        End If

        Select Case Row("DisplayType")
            Case STCFDisplayType.TextBox
                If mbSetDirtyFlag Then
                    sOut.Append("<input onchange=""SetDirty();"" type=""text""")
                Else
                    sOut.Append("<input type=""text""")
                End If
                If msInputClass.Length > 0 Then
                    sOut.Append(" class=""" & msInputClass & """")
                End If
                sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                sOut.Append(" size=""" & Row("Size") & """")
                ' Only text boxes get a maxlength, taken from MaxSize; for numeric and date
                ' inputs, length and range are checked only by Validate.
                sOut.Append(" maxlength=""" & Row("MaxSize") & """")
                sOut.Append(" value=""" & HttpUtility.HtmlEncode(sFieldValue) & """>")

            Case STCFDisplayType.Numeric, STCFDisplayType.Currency
                If mbSetDirtyFlag Then
                    sOut.Append("<input onchange=""SetDirty();"" type=""text""")
                Else
                    sOut.Append("<input type=""text""")
                End If
                If msInputClass.Length > 0 Then
                    sOut.Append(" class=""" & msInputClass & """")
                End If
                sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                sOut.Append(" size=""" & Row("Size") & """")
                sOut.Append(" value=""" & HttpUtility.HtmlEncode(sFieldValue) & """>")

            Case STCFDisplayType.DateFormat
                If mbSetDirtyFlag Then
                    sOut.Append("<input onchange=""SetDirty();"" type=""text""")
                Else
                    sOut.Append("<input type=""text""")
                End If
                If msInputClass.Length > 0 Then
                    sOut.Append(" class=""" & msInputClass & """")
                End If
                sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                sOut.Append(" size=""" & Row("Size") & """")
                ' The stored system-format date is converted to the session culture for editing;
                ' UpdateField converts it back on submit.
                sFieldValue = u.ToLocalDate(sFieldValue, s.Culture)
                sOut.Append(" value=""" & HttpUtility.HtmlEncode(sFieldValue) & """>")

            Case STCFDisplayType.TextArea
                If mbSetDirtyFlag Then
                    sOut.Append("<textarea wrap onchange=""SetDirty();""")
                Else
                    sOut.Append("<textarea wrap ")
                End If
                If msInputClass.Length > 0 Then
                    sOut.Append(" class=""" & msInputClass & """")
                End If
                sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                sOut.Append(" cols=""" & Row("Size") & """")
                sOut.Append(" rows=""" & Row("TextRows") & """")
                sOut.Append(">" & HttpUtility.HtmlEncode(sFieldValue) & "</textarea>")

            Case STCFDisplayType.RadioButton
                ' ValueList is pipe-separated, and empty entries are skipped: A||B gives two
                ' options, A and B. Option text and values are written as stored.
                aValueList = Split(Row("ValueList"), "|")
                For i = LBound(aValueList) To UBound(aValueList)
                    If aValueList(i).Length > 0 Then
                        If mbSetDirtyFlag Then
                            sOut.Append("<input onclick=""SetDirty();"" type=""radio""")
                        Else
                            sOut.Append("<input type=""radio""")
                        End If
                        If msInputClass.Length > 0 Then
                            sOut.Append(" class=""" & msInputClass & """")
                        End If
                        sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                        sOut.Append(" value=""" & aValueList(i) & """")
                        If aValueList(i) = sFieldValue Then
                            sOut.Append(" checked")
                        End If
                        sOut.Append(">" & aValueList(i) & "<br>")
                    End If
                Next

            Case STCFDisplayType.DropDown
                aValueList = Split(Row("ValueList"), "|")
                If mbSetDirtyFlag Then
                    sOut.Append("<select onchange=""SetDirty();""")
                Else
                    sOut.Append("<select ")
                End If
                If msInputClass.Length > 0 Then
                    sOut.Append(" class=""" & msInputClass & """")
                End If
                sOut.Append(" name=""" & msPrefix & Row("FieldName") & """>")
                ' The leading empty option lets a user choose nothing, which posts an empty value
                ' that only the Required check rejects.
                sOut.Append("<option value=""""></option>")
                For i = LBound(aValueList) To UBound(aValueList)
                    If aValueList(i).Length > 0 Then
                        sOut.Append("<option value=""" & aValueList(i) & """")
                        If aValueList(i) = sFieldValue Then
                            sOut.Append(" selected>" & aValueList(i) & "</option>")
                        Else
                            sOut.Append(">" & aValueList(i) & "</option>")
                        End If
                    End If
                Next
                sOut.Append("</select>")

            Case STCFDisplayType.SingleCheckbox
                If mbSetDirtyFlag Then
                    sOut.Append("<input onchange=""SetDirty();"" type=""checkbox""")
                Else
                    sOut.Append("<input type=""checkbox""")
                End If
                sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                ' Matching against YES ignores case, and a ticked box always posts YES.
                If sFieldValue.ToUpper = "YES" Then
                    sOut.Append(" checked")
                End If
                sOut.Append(" value=""YES"">")


            Case STCFDisplayType.MultiCheckbox
                aValueList = Split(u.OverrideNull(Row("ValueList")), "|")
                ' Turning the comma-joined stored value into |Red|Blue| lets each option be
                ' matched whole, so Green looks for |Green| and stays unticked.
                sFieldValue = "|" + u.Replace(sFieldValue, ",", "|") + "|"
                For i = LBound(aValueList) To UBound(aValueList)
                    If aValueList(i).Length > 0 Then
                        If mbSetDirtyFlag Then
                            sOut.Append("<input onclick=""SetDirty();"" type=""checkbox""")
                        Else
                            sOut.Append("<input type=""checkbox""")
                        End If
                        sOut.Append(" name=""" & msPrefix & Row("FieldName") & """")
                        sOut.Append(" value=""" & aValueList(i) & """")
                        If InStr(sFieldValue, "|" & aValueList(i) & "|") > 0 Then
                            sOut.Append(" checked")
                        End If
                        sOut.Append(">" & aValueList(i) & "<br>")
                    End If
                Next

        End Select

        Return sOut.ToString

    End Function

    ''' <summary>
    ''' Starts the batch read path: keeps the passed DAL as DocDAL, turns off AutoCloseConnection
    ''' and recreates the #tCFEntityCFKeys temp table. Then call DocGetEntityInsert for each entity
    ''' to include, followed by DocGet on the same instance.
    ''' </summary>
    Public Function DocGetInit(ByRef d As DAL)

        Dim sql As String
        DocDAL = d
        ' A # table exists only for the database session that created it, so the connection has to
        ' stay open between these calls; DocGet turns automatic closing back on at the end.
        DocDAL.AutoCloseConnection = False

        sql = "if exists (select * from sysobjects where name = '#tCFEntityCFKeys') drop table #tCFEntityCFKeys"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

        sql = "create table #tCFEntityCFKeys"
        sql = sql & " (EntityKey int NULL,"
        sql = sql & " OwnerEntityKey int NULL,"
        sql = sql & " ObjectFieldSetKey int NULL)"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

    End Function

    ''' <summary>
    ''' Adds one entity, owner and object field set key triple to the temp table; the keys arrive as
    ''' strings and are passed as parameters without an explicit type.
    ''' </summary>
    Public Function DocGetEntityInsert(ByVal EntityKey As String, ByVal OwnerEntityKey As String, ByVal CustomFieldKey As String)
        Dim sql As String

        sql = "insert #tCFEntityCFKeys (EntityKey, OwnerEntityKey , ObjectFieldSetKey) values (@EntityKey, @OwnerEntityKey, @ObjectFieldSetKey)"
        DocDAL.RemoveParameters(False)
        DocDAL.AddParameter("@EntityKey", EntityKey, 0, 0)
        DocDAL.AddParameter("@OwnerEntityKey", OwnerEntityKey, 0, 0)
        DocDAL.AddParameter("@ObjectFieldSetKey", CustomFieldKey, 0, 0)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

    End Function

    ''' <summary>
    ''' Appends an element named after Entity, then up to three XML blocks under CF plus Entity plus
    ''' Data: the field set list, the field definitions and the field values. Each block is added
    ''' only when its procedure returned rows. Each dataset is renamed so its XML reads FieldSets,
    ''' FieldDefs or FieldValues with Row elements.
    ''' </summary>
    Public Function DocGet(ByVal Entity As String, ByVal AssociatedEntity As String, ByVal CompanyKey As Long, ByVal ResponseDoc As System.Xml.XmlDocument, ByVal Response As System.Xml.XmlElement)
        Dim CFData As System.Xml.XmlElement
        CFData = u.XMLAppendChildXML(ResponseDoc, Response, Entity, "", False)

        DocDAL.RemoveParameters(False)
        DocDAL.AddParameter("@AssociatedEntity", AssociatedEntity, 0, 0)
        dsResponse = DocDAL.ExecuteDataset("spCF_tFieldSetGetEntityList")
        If DocDAL.Populated Then
            dsResponse.DataSetName = "FieldSets"
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(ResponseDoc, Response, "CF" & Entity & "Data", dsResponse.GetXml, False)
        End If

        DocDAL.RemoveParameters(False)
        ' CompanyKey is sent as @EntityKey.
        DocDAL.AddParameter("@EntityKey", CompanyKey, 0, 0)
        DocDAL.AddParameter("@AssociatedEntity", AssociatedEntity, 0, 0)
        dsResponse = DocDAL.ExecuteDataset("spCF_tFieldSetGetEntityFields")
        If DocDAL.Populated Then
            dsResponse.DataSetName = "FieldDefs"
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(ResponseDoc, Response, "CF" & Entity & "Data", dsResponse.GetXml, False)
        End If

        DocDAL.RemoveParameters(False)
        ' No parameters are passed here; the call runs on the connection that holds the
        ' #tCFEntityCFKeys rows.
        dsResponse = DocDAL.ExecuteDataset("spCF_tFieldSetGetEntityValues")
        If DocDAL.Populated Then
            dsResponse.DataSetName = "FieldValues"
            dsResponse.Tables(0).TableName = "Row"
            u.XMLAppendChildXML(ResponseDoc, Response, "CF" & Entity & "Data", dsResponse.GetXml, False)
        End If

        DocDAL.AutoCloseConnection = True

    End Function

    ''' <summary>
    ''' Starts the batch save path: keeps the DAL, recreates two temp tables and fills them from the
    ''' request XML. Example: an Update with Action updateField, ObjectFieldSetKey 42 and one Field
    ''' child with FieldDefKey 7 and text Blue adds only the data row (42, 7, Blue).
    ''' </summary>
    Public Function DocSaveInit(ByVal d As DAL, ByVal Request As System.Xml.XmlElement, ByVal Entity As String)

        Dim sql As String

        Dim CFUpdate As System.Xml.XmlElement
        Dim CFField As System.Xml.XmlElement

        Dim Action As String
        Dim EntityKey As String
        Dim ObjectFieldSetKey As String
        Dim FieldSetKey As String

        Dim FieldDefKey As String
        Dim FieldValue As String

        DocDAL = d
        DocDAL.AutoCloseConnection = False

        sql = "if exists (select * from sysobjects where name = '#tCFDocSaveKeys') drop table #tCFDocSaveKeys"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

        sql = "create table #tCFDocSaveKeys"
        sql = sql & " (EntityKey int NULL,"
        sql = sql & " NewEntityKey int NULL,"
        sql = sql & " CustomFieldKey int NULL,"
        sql = sql & " NewCustomFieldKey int NULL,"
        sql = sql & " FieldSetKey int NULL,"
        sql = sql & " Action varchar(20) NULL)"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

        sql = "if exists (select * from sysobjects where name = '#tCFDocSaveData') drop table #tCFDocSaveData"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

        sql = "create table #tCFDocSaveData"
        sql = sql & " (CustomFieldKey int NULL,"
        sql = sql & " FieldDefKey int NULL,"
        sql = sql & " FieldValue varchar(8000) NULL)"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)


        ' Only CFUpdates elements whose Entity attribute equals the Entity argument are read, and
        ' actions other than the four handled below are ignored.
        For Each CFUpdate In Request.SelectNodes("CFUpdates[@Entity='" & Entity & "']/Update")
            Action = u.OverrideBlank(u.XMLGetAttrValue(CFUpdate, "Action"), "")
            EntityKey = u.OverrideBlank(u.XMLGetAttrValue(CFUpdate, "EntityKey"), "")
            ObjectFieldSetKey = u.OverrideBlank(u.XMLGetAttrValue(CFUpdate, "ObjectFieldSetKey"), "")
            FieldSetKey = u.OverrideBlank(u.XMLGetAttrValue(CFUpdate, "FieldSetKey"), "")

            Select Case Action
                ' Each insert adds one key row with the incoming EntityKey, object field set key,
                ' FieldSetKey and Action, plus one data row per Field child; the rows are tied
                ' together by CustomFieldKey.
                Case "insertEntity", "insertOFS"
                    sql = "insert #tCFDocSaveKeys (EntityKey, CustomFieldKey, FieldSetKey, Action) values (@EntityKey, @CustomFieldKey, @FieldSetKey, @Action)"
                    DocDAL.RemoveParameters(False)
                    DocDAL.AddParameter("@EntityKey", EntityKey, 0, 0)
                    DocDAL.AddParameter("@CustomFieldKey", ObjectFieldSetKey, 0, 0)
                    DocDAL.AddParameter("@FieldSetKey", FieldSetKey, 0, 0)
                    DocDAL.AddParameter("@Action", Action, 0, 0)
                    DocDAL.ExecNonQuery(CommandType.Text, sql, True)
                    For Each CFField In CFUpdate.SelectNodes("Field")
                        FieldDefKey = u.OverrideBlank(u.XMLGetAttrValue(CFField, "FieldDefKey"), "")
                        FieldValue = u.OverrideBlank(CFField.InnerText, "")
                        sql = "insert #tCFDocSaveData (CustomFieldKey, FieldDefKey, FieldValue) values (@CustomFieldKey, @FieldDefKey, @FieldValue)"
                        DocDAL.RemoveParameters(False)
                        DocDAL.AddParameter("@CustomFieldKey", ObjectFieldSetKey, 0, 0)
                        DocDAL.AddParameter("@FieldDefKey", FieldDefKey, 0, 0)
                        DocDAL.AddParameter("@FieldValue", FieldValue, 0, 0)
                        DocDAL.ExecNonQuery(CommandType.Text, sql, True)
                    Next
                ' Field updates for an existing record add data rows only, with no key row.
                Case "updateField"
                    For Each CFField In CFUpdate.SelectNodes("Field")
                        FieldDefKey = u.OverrideBlank(u.XMLGetAttrValue(CFField, "FieldDefKey"), "")
                        FieldValue = u.OverrideBlank(CFField.InnerText, "")
                        sql = "insert #tCFDocSaveData (CustomFieldKey, FieldDefKey, FieldValue) values (@CustomFieldKey, @FieldDefKey, @FieldValue)"
                        DocDAL.RemoveParameters(False)
                        DocDAL.AddParameter("@CustomFieldKey", ObjectFieldSetKey, 0, 0)
                        DocDAL.AddParameter("@FieldDefKey", FieldDefKey, 0, 0)
                        DocDAL.AddParameter("@FieldValue", FieldValue, 0, 0)
                        DocDAL.ExecNonQuery(CommandType.Text, sql, True)
                    Next
                Case "deleteOFS"
                    'CustomFieldKey is the key of the object field set (OFS) we want to delete.
                    sql = "insert #tCFDocSaveKeys (CustomFieldKey, Action) values (@CustomFieldKey, @Action)"
                    DocDAL.RemoveParameters(False)
                    DocDAL.AddParameter("@CustomFieldKey", ObjectFieldSetKey, 0, 0)
                    DocDAL.AddParameter("@Action", Action, 0, 0)
                    DocDAL.ExecNonQuery(CommandType.Text, sql, True)
            End Select

        Next

    End Function

    ''' <summary>
    ''' After the caller saves a new entity, maps its incoming key to the key the database assigned;
    ''' DocSaveUpdateEntityFieldSetKeys matches insertEntity rows on NewEntityKey.
    ''' </summary>
    Public Function DocSaveEntityNewKey(ByVal EntityKey As String, ByVal NewEntityKey As String)

        Dim sql As String
        sql = "update #tCFDocSaveKeys set NewEntityKey = @NewEntityKey where EntityKey = @EntityKey"
        DocDAL.RemoveParameters(False)
        DocDAL.AddParameter("@NewEntityKey", NewEntityKey, 0, 0)
        DocDAL.AddParameter("@EntityKey", EntityKey, 0, 0)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

    End Function

    ''' <summary>
    ''' Hands the filled temp tables to spCF_DocProcessUpdates on the same open connection.
    ''' </summary>
    Public Function DocSaveProcessFieldSets()

        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery("spCF_DocProcessUpdates")

    End Function

    ''' <summary>
    ''' Writes NewCustomFieldKey back into the caller's entity table. The insertEntity rows match on
    ''' the mapped NewEntityKey and the insertOFS rows on the original EntityKey. Table and
    ''' EntityKey must be a table name and a key column name, not values. No statement in this class
    ''' fills NewCustomFieldKey, so rows where it is NULL set CustomFieldKey to NULL.
    ''' </summary>
    Public Function DocSaveUpdateEntityFieldSetKeys(ByVal Table As String, ByVal EntityKey As String)

        Dim sql As String
        sql = "update " & Table & " set CustomFieldKey = NewCustomFieldKey"
        sql = sql & " from #tCFDocSaveKeys "
        sql = sql & " where " & EntityKey & " = #tCFDocSaveKeys.NewEntityKey"
        sql = sql & " and #tCFDocSaveKeys.Action = 'insertEntity'"

        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

        sql = "update " & Table & " set CustomFieldKey = NewCustomFieldKey"
        sql = sql & " from #tCFDocSaveKeys "
        sql = sql & " where " & EntityKey & " = #tCFDocSaveKeys.EntityKey"
        sql = sql & " and #tCFDocSaveKeys.Action = 'insertOFS'"
        DocDAL.RemoveParameters(False)
        DocDAL.ExecNonQuery(CommandType.Text, sql, True)

    End Function

    ''' <summary>
    ''' Returns the procedure's rows as XML with root CFDocSaveResponse and Row elements, or an
    ''' empty CFSaveResponse element when it returns none.
    ''' </summary>
    Public Function DocSaveGetResponse() As String

        DocDAL.RemoveParameters(False)
        dsResponse = DocDAL.ExecuteDataset("spCF_DocGetResponse")
        If DocDAL.Populated Then
            dsResponse.DataSetName = "CFDocSaveResponse"
            dsResponse.Tables(0).TableName = "Row"
            Return dsResponse.GetXml
        Else
            Return "<CFSaveResponse />"
        End If

    End Function

    ''' <summary>
    ''' Returns the caption of the first row named sFieldName, or an empty string when nothing is
    ''' loaded or no row matches. The RowFilter stays on the shared view afterwards; the methods
    ''' that loop over rows clear it first.
    ''' </summary>
    Public Function GetCaption(ByVal sFieldName As String) As String

        Dim drTmp As DataRow
        Dim dv As DataView

        GetCaption = ""

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = "FieldName = '" & sFieldName & "'"
            If dv.Count > 0 Then
                drTmp = dv(0).Row
                GetCaption = drTmp("Caption")
            End If
            dv = Nothing
        End If

    End Function

    ''' <summary>
    ''' Uses the same lookup but returns the raw stored value, which for date fields is the
    ''' system-format string.
    ''' </summary>
    Public Function GetValue(ByVal sFieldName As String) As String

        Dim drTmp As DataRow
        Dim dv As DataView

        GetValue = ""

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = "FieldName = '" & sFieldName & "'"
            If dv.Count > 0 Then
                drTmp = dv(0).Row
                GetValue = drTmp("FieldValue")
            End If
            dv = Nothing
        End If

    End Function

    ''' <summary>
    ''' Cases 1, 2 and 3 are the Numeric, Currency and DateFormat display types: two decimals with
    ''' grouping, currency in the current culture, and a date converted to the session culture.
    ''' </summary>
    Public Function GetFormatedValue(ByVal sFieldName As String) As String

        Dim drTmp As DataRow
        Dim dv As DataView

        GetFormatedValue = ""

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = "FieldName = '" & sFieldName & "'"
            If dv.Count > 0 Then
                drTmp = dv(0).Row
                Select Case drTmp("DisplayType")
                    Case 1
                        GetFormatedValue = Strings.FormatNumber(drTmp("FieldValue"), 2, TriState.True, TriState.False, TriState.True)
                    Case 2
                        GetFormatedValue = Strings.FormatCurrency(drTmp("FieldValue"), 2, TriState.True, TriState.True, TriState.True)
                    Case 3
                        GetFormatedValue = u.OverrideNull(drTmp("FieldValue"))
                        GetFormatedValue = u.ToLocalDate(GetFormatedValue, s.Culture)
                    Case Else
                        GetFormatedValue = drTmp("FieldValue")
                End Select
            End If
            dv = Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns the input HTML for one named field so a page can place fields one at a time; when
    ''' nothing is loaded or the name is not found, the function returns Nothing.
    ''' </summary>
    Public Function RenderControl(ByVal sFieldName As String) As String

        Dim drTmp As DataRow
        Dim dv As DataView

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = "FieldName = '" & sFieldName & "'"
            If dv.Count > 0 Then
                drTmp = dv(0).Row
                RenderControl = CreateInput(drTmp)
            End If
            dv = Nothing
        End If

    End Function


End Class
End Namespace
