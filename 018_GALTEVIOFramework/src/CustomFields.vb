' Loads, renders, validates and saves user-defined custom field values that are grouped into field
' sets and tied to entity rows through an object field set key. The single-object path needs
' Session and Connection set first, then FieldSetKey or ObjectFieldSetKey. getData then fills the
' shared DataView mdvFields, which UpdateField edits, Validate checks, UpdateDatabase writes
' (calling CreateNew when no key exists yet) and RenderForDisplay turns into HTML. The batch
' document path stages rows in session temp tables on one DAL whose AutoCloseConnection is
' switched off. The order is saveDataInit, setNewEntityKey, saveData, saveDataComplete, or
' saveDataMultiple then saveDataCompleteMultiple. Error messages build up in the Utilities
' instance and are read through ErrorCount and ErrorString.
Imports com.TheSilentGroup.Fluorine
Imports System.Text

Public Class CustomFields
    ''' <summary>
    ''' Data access object for every database call; replaced by the Connection setter, by the batch
    ''' getData overload, and by the caller's DAL in saveDataInit and saveDataMultiple so temp
    ''' tables share that caller's connection.
    ''' </summary>
    Private d As New DAL
    ''' <summary>
    ''' Dictionary of client custom field entries keyed by object field set key, kept by
    ''' saveDataInit or saveDataMultiple so saveDataComplete can re-key and return it.
    ''' </summary>
    Private _cfData As ASObject
    ''' <summary>
    ''' Holds the error list plus the null, blank, date and number helpers; its session is set by
    ''' the Session setter.
    ''' </summary>
    Private u As New Utilities
    Private s As DBSession
    Private msConnection As String = ""
    ''' <summary>
    ''' Copied from the session theme and used only to build the required icon path.
    ''' </summary>
    Private mlTheme As Long = 0
    ''' <summary>
    ''' Key of the stored value set; 0 means no set exists yet, and CreateNew fills it in.
    ''' </summary>
    Private mlObjectFieldSetKey As Long = 0
    ''' <summary>
    ''' Gate for UpdateDatabase: getData sets it True, UpdateField sets it False, Validate
    ''' recomputes it.
    ''' </summary>
    Private mbValidated As Boolean = True
    ''' <summary>
    ''' One row per field definition with a FieldValue column; Validate and UpdateDatabase compare
    ''' its Current and Original row versions to find edits.
    ''' </summary>
    Private mdvFields As DataView
    ''' <summary>
    ''' RenderForDisplay, UpdateField, Validate and UpdateDatabase do nothing until getData sets
    ''' this.
    ''' </summary>
    Private mbIsPopulated As Boolean = False
    Private mlFieldSetKey As Long = 0
    Private mbEnforceOnlyAuthorEdit As Boolean = False
    ''' <summary>
    ''' When True, UpdateDatabase writes every non-empty value instead of only changed ones.
    ''' </summary>
    Private mbForceUpdate As Boolean = False
    ''' <summary>
    ''' Pixel widths for the value and label cells, emitted only when mbAddTableTags is set.
    ''' </summary>
    Private miInputWidth As Long = 300
    Private miLabelWidth As Long = 120
    Private mbAddTableTags As Boolean = False
    Private msRequiredIcon As String
    Private msLabelClass As String = "formlabel"
    ''' <summary>
    ''' Emitted as a height attribute on table cells while greater than 0.
    ''' </summary>
    Private miRowHeight As Long = 20
    Private msSeparatorClass As String = "formsubsectionheader"
    Private miDisplayMode As CMPDisplayMode = CMPDisplayMode.DisplaySideBySide
    Private msEditClass As String = "formedit"

    ''' <summary>
    ''' Readable change messages appended by UpdateField; they build up across calls for the life of
    ''' the instance.
    ''' </summary>
    Protected changedValuesList As List(Of String)

    ''' <summary>
    ''' Table layout for RenderForDisplay. DisplaySideBySide keeps caption and value in one row and
    ''' lets separators span two columns. DisplayStacked moves the value into its own row. Other
    ''' values get the same row layout with no separator colspan.
    ''' </summary>
    Public Enum CMPDisplayMode
        DisplaySideBySide = 1
        DisplayStacked = 2
        View = 3
        ReadOnlybyDB = 4
    End Enum

    ''' <summary>
    ''' Values of the DisplayType column; they pick the rendering, validation and change-logging
    ''' branch for each field.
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
    End Enum

    ''' <summary>
    ''' Leaves Session and Connection unset, so they must be assigned before rendering (Rights needs
    ''' s.UserKey) or before date edits in UpdateField (s.Culture).
    ''' </summary>
    Public Sub New()
        changedValuesList = New List(Of String)()
    End Sub

    Public Sub New(ByRef dbSession As DBSession, ByVal connectionString As String)
        ' Assigning through the properties also sets the theme, the utilities session and a DAL
        ' for the given connection string.
        Session = dbSession
        Connection = connectionString
        changedValuesList = New List(Of String)()
    End Sub

    Public Property Session() As DBSession
        Get
            Return s
        End Get
        Set(ByVal value As DBSession)
            s = value
            ' Reads Theme immediately, so assigning Nothing throws here.
            mlTheme = s.Theme
            u.s = s
        End Set
    End Property

    Public Property Connection() As String
        Get
            Return Me.msConnection
        End Get
        Set(ByVal value As String)
            Me.msConnection = value
            ' Each assignment builds a fresh DAL on the new string, which discards any parameters
            ' left on the previous one.
            d = New DAL(msConnection)
        End Set
    End Property

    Public Property ObjectFieldSetKey() As Long
        Get
            Return mlObjectFieldSetKey
        End Get
        Set(ByVal Value As Long)
            ' Setting 0 discards the loaded fields so the render, validate and update methods
            ' become no-ops until getData runs again; a non-zero value only stores the key and
            ' does not reload.
            If Value = 0 Then
                mbValidated = True
                mbIsPopulated = False
                mdvFields = Nothing
            End If
            mlObjectFieldSetKey = Value
        End Set
    End Property
    Public Property FieldSetKey() As Long
        Get
            Return mlFieldSetKey
        End Get
        Set(ByVal Value As Long)
            mlFieldSetKey = Value
        End Set
    End Property

    Public ReadOnly Property ErrorCount() As Long
        Get
            ' Counts every error recorded since the last ClearErrors, not just those from the
            ' latest call.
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
        Set(ByVal Value As Boolean)
            mbValidated = Value
        End Set
    End Property

    Public Property ForceUpdate() As Boolean
        Get
            Return mbForceUpdate
        End Get
        Set(ByVal value As Boolean)
            mbForceUpdate = value
        End Set
    End Property

    Public Property InputWidth() As Short
        Get
            Return miInputWidth
        End Get
        Set(ByVal value As Short)
            miInputWidth = value
        End Set
    End Property
    Public Property LabelWidth() As Short
        Get
            Return miLabelWidth
        End Get
        Set(ByVal value As Short)
            miLabelWidth = value
        End Set
    End Property
    Public Property AddTableTags() As Boolean
        Get
            Return mbAddTableTags
        End Get
        Set(ByVal Value As Boolean)
            mbAddTableTags = Value
        End Set
    End Property
    Public Property DisplayMode() As CMPDisplayMode
        Get
            Return miDisplayMode
        End Get
        Set(ByVal Value As CMPDisplayMode)
            miDisplayMode = Value
        End Set
    End Property

    Public ReadOnly Property ChangedValues() As List(Of String)
        Get
            ' Returns the live list itself, so the caller sees later additions and can clear it.
            Return changedValuesList
        End Get
    End Property

    Public Sub ClearErrors()
        u.ErrorClearAll()
    End Sub

    ''' <summary>
    ''' Builds the temp table #tCFEntityData and inserts one row per data row whose entity key and
    ''' custom field key are both positive. It then runs spCF_GetDocData on the same open connection
    ''' and adds the result under "cf_&lt;entity&gt;_data", for example "cf_Invoice_data" for entity
    ''' "Invoice". The owner key comes from the associated column when one is named; otherwise
    ''' companyKey is used for every row.
    ''' </summary>
    Public Sub getData(ByRef responseData As ASObject, ByVal entity As String, ByRef data As DataTable, ByVal entityKeyField As String, Optional ByVal associatedEntityKeyField As String = "", Optional companyKey As Long = 0, Optional ByVal customFieldKeyField As String = "CustomFieldKey")
        d = New DAL
        ' The temp table exists only on the connection that created it, so the connection must
        ' stay open until the procedure has read it.
        d.AutoCloseConnection = False

        initGetTempTable()

        Dim dr As DataRow
        Dim dt As DataTable

        If associatedEntityKeyField.Length > 0 Then
            For Each dr In data.Rows
                ' OverrideNull maps null keys to 0, so rows with missing keys fail the > 0 test
                ' and are not staged.
                If u.OverrideNull(dr(entityKeyField), 0) > 0 And u.OverrideNull(dr(customFieldKeyField), 0) > 0 Then insertEntity(u.OverrideNull(dr(entityKeyField), 0), u.OverrideNull(dr(associatedEntityKeyField), 0), u.OverrideNull(dr(customFieldKeyField), 0))
            Next
        Else
            For Each dr In data.Rows
                If u.OverrideNull(dr(entityKeyField), 0) > 0 And u.OverrideNull(dr(customFieldKeyField), 0) > 0 Then insertEntity(u.OverrideNull(dr(entityKeyField), 0), companyKey, u.OverrideNull(dr(customFieldKeyField), 0))
            Next
        End If

        ' Clears parameters left by the inserts so the procedure is called without any.
        d.RemoveParameters()

        dt = d.ExecuteDataTable("spCF_GetDocData")

        ' If the procedure returns nothing, no key is added to responseData.
        If d.Populated Then responseData.Add("cf_" + entity + "_data", dt)

        d.AutoCloseConnection = True
        ' Closing the connection ends the session, and the temp table goes with it.
        d.CloseConnection()

    End Sub

    ''' <summary>
    ''' Fills mdvFields in one of two ways. With only FieldSetKey set, spCF_GetFieldSetFields
    ''' returns the bare definitions. With ObjectFieldSetKey set, spCF_GetFieldData returns the
    ''' definitions with stored values and also supplies FieldSetKey. With both keys at 0, loaded
    ''' state is cleared.
    ''' </summary>
    Public Sub getData(Optional ByVal useNoPrintOption As Boolean = False)
        ' A fresh load counts as validated until UpdateField marks it dirty.
        mbValidated = True
        If mlFieldSetKey = 0 And mlObjectFieldSetKey = 0 Then
            mdvFields = Nothing
            mbIsPopulated = False
            Exit Sub
        End If

        If mlObjectFieldSetKey = 0 Then
            With d
                .RemoveParameters()
                .AddParameter("@FieldSetKey", SqlDbType.Int, 16, (u.DBValue(mlFieldSetKey)))
                mdvFields = .ExecuteDataView("spCF_GetFieldSetFields")
                If mdvFields Is Nothing Then
                    u.ErrorAdd("The data requested cannot be found")
                Else
                    ' Columns.Add throws if the column already exists, so this path relies on the
                    ' definitions result lacking FieldValue; adding it lets the other methods
                    ' treat both load paths alike.
                    mdvFields.Table.Columns.Add("FieldValue", Type.GetType("System.String"))
                    mbIsPopulated = True
                End If
            End With
        Else
            With d
                .RemoveParameters()
                .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlObjectFieldSetKey))
                'Added print mode parameter
                If (useNoPrintOption) Then
                    .AddParameter("@PrintMode", SqlDbType.Int, 16, 1)
                Else
                    .AddParameter("@PrintMode", SqlDbType.Int, 16, 0)
                End If
                mdvFields = .ExecuteDataView("spCF_GetFieldData")
                If mdvFields Is Nothing Then
                    u.ErrorAdd("The data requested cannot be found")
                Else
                    ' An empty result adds no error and leaves mbIsPopulated and mlFieldSetKey as
                    ' they were.
                    If mdvFields.Count > 0 Then
                        mlFieldSetKey = mdvFields(0)("FieldSetKey")
                        mbIsPopulated = True
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Writes one staging row with the keys written directly into the SQL text; the keys are Long,
    ''' so only digits and signs reach it. For example, entity 5, owner 0 and custom field 9 become
    ''' values (5, null, 9), since an owner of 0 is stored as NULL.
    ''' </summary>
    Private Sub insertEntity(ByVal entityKey As Long, ByVal ownerEntityKey As Long, ByVal customFieldKey As Long)
        Dim sql As String

        If ownerEntityKey = 0 Then
            sql = "insert #tCFEntityData (EntityKey, OwnerEntityKey, ObjectFieldSetKey) values (" & entityKey & ", null, " & customFieldKey & ")"
        Else
            sql = "insert #tCFEntityData (EntityKey, OwnerEntityKey, ObjectFieldSetKey) values (" & entityKey & "," & u.DBValue(ownerEntityKey, 0) & "," & customFieldKey & ")"
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Drops and recreates the staging table on d; d must already have AutoCloseConnection off or
    ''' the table is lost before insertEntity runs.
    ''' </summary>
    Private Sub initGetTempTable()
        Dim sql As String

        sql = "if exists (select * from sysobjects where name = '#tCFEntityData') drop table #tCFEntityData"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        sql = "create table #tCFEntityData"
        sql += "(EntityKey int null"
        sql += ",OwnerEntityKey int null"
        sql += ",ObjectFieldSetKey int null)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Fetches every field definition for the company and entity, then filters the rows by
    ''' FieldSetKey through the default view and copies the surviving rows into a new table. Any
    ''' fieldSetKey of 0 or more filters, so the default 0 returns only rows whose FieldSetKey is 0;
    ''' pass a negative value to get every set.
    ''' </summary>
    Public Function getFieldDefinitions(ByVal companyKey As Long, ByVal associatedEntity As String, Optional ByVal fieldSetKey As Long = 0) As DataTable

        Dim dt As DataTable
        Dim dv As DataView
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@AssociatedEntity", associatedEntity)
        dt = d.ExecuteDataTable("spCF_tFieldSetGetEntityFields")

        dv = dt.DefaultView
        If fieldSetKey >= 0 Then
            dv.RowFilter = "FieldSetKey = " & fieldSetKey.ToString
        End If

        dt = dv.ToTable()

        Return dt
    End Function

    Public Function getFieldValues(ByVal customFieldKey As Long) As DataTable

        Dim dt As DataTable

        With d
            .RemoveParameters()
            .AddParameter("@ObjectFieldSetKey", customFieldKey)
            dt = .ExecuteDataTable("spCF_GetFieldData")
        End With

        Return dt
    End Function

    ''' <summary>
    ''' Reads the procedure's return value rather than a result set and also stores it in
    ''' mlFieldSetKey, so a following getData or CreateNew uses that field set.
    ''' </summary>
    Public Function GetFieldSetKey(ByVal sAssociatedEntity As String, ByVal lOwnerEntityKey As Long) As Long
        With d
            .RemoveParameters()
            .AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, sAssociatedEntity)
            .AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, lOwnerEntityKey)
            .ExecNonQuery("spCF_GetAEFieldSet")
            mlFieldSetKey = .ReturnValue
        End With

        Return mlFieldSetKey
    End Function

    ''' <summary>
    ''' Builds HTML from mdvFields and returns an empty string when nothing is loaded. With
    ''' isMobile, each field becomes a div. Otherwise each field becomes table rows, optionally
    ''' wrapped in table tags. Field values are HTML-encoded; number, currency and date values are
    ''' formatted with the user's culture.
    ''' </summary>
    Public Function RenderForDisplay(Optional ByVal dbSession As DBSession = Nothing, Optional ByVal isMobile As Boolean = False, Optional ByVal isPlatinum As Boolean = False) As String
        ' Swaps only the session reference; mlTheme and the utilities session keep the values from
        ' the last Session assignment.
        If Not IsNothing(dbSession) Then s = dbSession
        Dim sRow As String
        Dim sFieldValue As String
        Dim sb As StringBuilder
        Dim dr As DataRow
        Dim dv As DataView
        ' Rights supplies the Culture used for number, currency and date formatting; s must not be
        ' Nothing here.
        Dim userRights As New Rights(s.UserKey)

        sb = New StringBuilder

        ' Example: theme 3 gives ../images/3/required.gif.
        msRequiredIcon = "../images/" & mlTheme & "/required.gif"

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = ""
            If isMobile = True Then
                ' Walks dv.Table.Rows, which ignores any row filter on the view.
                For Each dr In dv.Table.Rows
                    sRow = "<div class=""" & msLabelClass & """>"

                    'build caption
                    sRow = sRow & "<span class=""bold"">" & dr("Caption") & "</span>"

                    'add value cell if not separator
                    If dr("DisplayType") = STCFDisplayType.Separator Then
                        'nop
                    Else
                        ' In this layout, a separator row's caption is built but never appended,
                        ' so separators produce no output. Currency and date values are formatted
                        ' without the numeric or date checks used in the table layout.
                        sFieldValue = u.OverrideNull(dr("FieldValue"), "")

                        'tweak field value based on data type
                        Select Case dr("DisplayType")
                            Case STCFDisplayType.Currency
                                sFieldValue = u.FormatCurrency(sFieldValue, userRights.Culture)
                            Case STCFDisplayType.DateFormat
                                sFieldValue = u.ToLocalDate(sFieldValue, userRights.Culture)
                        End Select

                        sRow = sRow + "<span>" + HttpUtility.HtmlEncode(sFieldValue) + "</span>"

                        sRow = sRow + "</div><hr />"

                        sb.Append(sRow)
                    End If 'not separator row
                Next 'each custom field
            Else
                If mbAddTableTags Then sb.Append("<table border=""0"" cellspacing=""0"" cellpadding=""0"">")
                For Each dr In dv.Table.Rows
                    '2023.010.003 - Add option to only show these fields in platinum that are populated
                    '2023.012.008 - Add option to only show fields in platinum if field is not blank or is a separator
                    If Not isPlatinum Or (u.OverrideNull(dr("FieldValue"), "") <> "" Or dr("DisplayType") = STCFDisplayType.Separator) Then
                        sRow = "<tr><td"
                        If miRowHeight > 0 Then sRow = sRow + " height=""" & miRowHeight & """"
                        If dr("DisplayType") = STCFDisplayType.TextArea Then sRow = sRow + " valign=""top"""

                        'add style fields
                        If dr("DisplayType") = STCFDisplayType.Separator Then
                            sRow = sRow + " height=20 class=""" & msSeparatorClass & """"
                            If isPlatinum = True Then sRow = sRow + " style=""font-weight: bold;"""
                            ' In side-by-side mode a separator has no value cell, so it spans both
                            ' columns.
                            If miDisplayMode = CMPDisplayMode.DisplaySideBySide Then sRow = sRow + " colspan=2"
                        Else
                            If msLabelClass.Length > 0 Then sRow = sRow + " class=""" & msLabelClass & """"
                            If mbAddTableTags Then sRow = sRow + " width=""" & miLabelWidth & """"
                        End If

                        'build caption
                        If isPlatinum Then
                            ' The platinum branch adds a grey caption style to the opening cell
                            ' tag before closing it.
                            sRow = sRow & " style=""color: #b4b4b4"";>" & dr("Caption") & "</td>"
                        Else
                            sRow = sRow & ">" & dr("Caption") & "</td>"
                        End If

                        ' Closes the caption row and opens a new row, so the value cell sits below
                        ' the caption.
                        If miDisplayMode = CMPDisplayMode.DisplayStacked Then sRow = sRow + "</tr><tr>"

                        'add value cell if not separator
                        If dr("DisplayType") = STCFDisplayType.Separator Then
                            ' Separators end after the caption cell with no value cell.
                            sRow = sRow + "</tr>"
                        Else
                            If msEditClass.Length > 0 Then sRow = sRow + "<td class=""" & msEditClass & """"
                            If mbAddTableTags Then sRow = sRow + " width=""" & miInputWidth & """"
                            If miRowHeight > 0 Then sRow = sRow + " height=""" & miRowHeight & """ "

                            sFieldValue = u.OverrideNull(dr("FieldValue"), "")
                            If sFieldValue.Length = 0 Then
                                ' An empty value still gets a cell holding a non-breaking space so
                                ' the row keeps its shape.
                                sRow = sRow + ">&nbsp;</td></tr>"
                            Else
                                'tweak field value based on data type
                                Select Case dr("DisplayType")
                                    Case STCFDisplayType.Numeric
                                        If IsNumeric(sFieldValue) Then
                                            ' DecimalPlaces falls back to 4 when blank;
                                            ' non-numeric text in a numeric field is shown encoded
                                            ' instead of formatted.
                                            sRow = sRow + ">" & u.FormatNumber(sFieldValue, userRights.Culture, u.OverrideBlank(dr("DecimalPlaces"), 4)) & "</td></tr>"
                                        Else
                                            sRow = sRow + ">" + HttpUtility.HtmlEncode(sFieldValue) + "&nbsp;</td></tr>"
                                        End If
                                    Case STCFDisplayType.Currency
                                        If IsNumeric(sFieldValue) Then
                                            sRow = sRow + ">" & u.FormatCurrency(sFieldValue, userRights.Culture) & "</td></tr>"
                                        Else
                                            sRow = sRow + ">" + HttpUtility.HtmlEncode(sFieldValue) + "&nbsp;</td></tr>"
                                        End If
                                    Case STCFDisplayType.DateFormat
                                        If IsDate(sFieldValue) Then
                                            sRow = sRow + ">" + u.ToLocalDate(sFieldValue, userRights.Culture) + "</td></tr>"
                                        Else
                                            sRow = sRow + ">" + HttpUtility.HtmlEncode(sFieldValue) + "&nbsp;</td></tr>"
                                        End If
                                    Case Else
                                        ' Text types are encoded and then CRLF becomes <br>; for
                                        ' example, "a" CRLF "b" renders as a<br>b followed by a
                                        ' non-breaking space.
                                        sRow = sRow + ">" & Replace(HttpUtility.HtmlEncode(sFieldValue), vbCrLf, "<br>") & "&nbsp;</td></tr>"
                                End Select
                            End If
                        End If

                        'Add empty row at the end of each row in platinum to add extra padding to screen for mobile
                        If isPlatinum = True Then sRow = sRow + "<tr><td>&nbsp;</td></tr>"

                        sb.Append(sRow)
                    End If
                Next 'each custom field
            End If
            dv = Nothing
            ' Closes the table opened at the top when table tags are enabled.
            If mbAddTableTags Then sb.Append("</table>")
        End If

        RenderForDisplay = sb.ToString
    End Function

    ''' <summary>
    ''' Stages a document save in two temp tables and classifies each entry of cfData. A deleted
    ''' entry becomes deleteOFS. An inserted entry becomes insertEntity when its entityKey is below
    ''' 1 and insertOFS otherwise. A dirty entry becomes updateField; any other entry stages
    ''' nothing. cfData is then reset to its saved state before any real write happens, and saveData
    ''' does the writing.
    ''' </summary>
    Public Sub saveDataInit(ByRef entityDAL As DAL, ByRef cfData As ASObject)
        Dim sql As String
        Dim sObjectFieldSetKey As String
        Dim en As IDictionaryEnumerator
        Dim de As DictionaryEntry
        Dim de2 As DictionaryEntry
        Dim sValidAction As String
        Dim sFieldSetKey As String
        Dim sEntityKey As String
        Dim sFieldDefKey As String
        Dim sFieldValue As String

        ' Keeping the caller's DAL means setNewEntityKey, saveData and saveDataComplete all run on
        ' the connection that owns these temp tables.
        d = entityDAL
        _cfData = cfData

        ' Must stay off until saveDataComplete; closing the connection would drop both temp
        ' tables.
        d.AutoCloseConnection = False

        'create temp keys table
        sql = "if exists (select * from sysobjects where name = '#tCFDocSaveKeys') drop table #tCFDocSaveKeys"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        sql = "create table #tCFDocSaveKeys"
        sql = sql & " (EntityKey int NULL,"
        sql = sql & " NewEntityKey int NULL,"
        sql = sql & " CustomFieldKey int NULL,"
        sql = sql & " NewCustomFieldKey int NULL,"
        sql = sql & " FieldSetKey int NULL,"
        sql = sql & " Action varchar(20) NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        'create temp data table
        sql = "if exists (select * from sysobjects where name = '#tCFDocSaveData') drop table #tCFDocSaveData"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        sql = "create table #tCFDocSaveData"
        sql = sql & " (CustomFieldKey int NULL,"
        sql = sql & " FieldDefKey int NULL,"
        sql = sql & " FieldValue varchar(8000) NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)


        'add entity fields to temp keys and data tables
        If Not cfData Is Nothing Then

            en = cfData.GetEnumerator()

            'loop through entities and custom fields and create temporary data
            While en.MoveNext()
                de = CType(en.Current, DictionaryEntry)
                ' Keys are held as strings and passed as Int parameters; a missing value becomes
                ' 0.
                sEntityKey = u.OverrideBlank(de.Value("entityKey"), 0)
                sObjectFieldSetKey = u.OverrideBlank(de.Value("objectFieldSetKey"), 0)
                sFieldSetKey = u.OverrideBlank(de.Value("fieldSetKey"), 0)

                'determine action to take
                sValidAction = ""
                ' Deleted is tested first, so an entry flagged both deleted and inserted is staged
                ' as a delete.
                If u.OverrideBlank(de.Value("deleted"), False, "") Then
                    sValidAction = "deleteOFS"
                Else
                    If u.OverrideBlank(de.Value("inserted"), False) Then
                        ' Example: inserted with entityKey 0 or -3 gives insertEntity because the
                        ' entity has no real key yet; entityKey 42 gives insertOFS.
                        If u.OverrideBlank(de.Value("entityKey"), 0, "") < 1 Then
                            sValidAction = "insertEntity"
                        Else
                            sValidAction = "insertOFS"
                        End If
                    Else
                        If u.OverrideBlank(de.Value("dirty"), False, "") Then
                            sValidAction = "updateField"
                        End If
                    End If
                End If

                Select Case sValidAction
                    Case "insertEntity", "insertOFS"
                        'save key data
                        sql = "insert #tCFDocSaveKeys (EntityKey, NewEntityKey, CustomFieldKey, FieldSetKey, Action) values (@EntityKey, @EntityKey, @CustomFieldKey, @FieldSetKey, @Action)"
                        d.RemoveParameters()
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, sEntityKey)
                        d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, sObjectFieldSetKey)
                        d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, sFieldSetKey)
                        d.AddParameter("@Action", SqlDbType.VarChar, 20, sValidAction)
                        d.ExecNonQuery(CommandType.Text, sql)

                        'save all fields in insert list
                        For Each de2 In de.Value("fields")
                            If u.OverrideBlank(de2.Value("dirty"), False, "") Then
                                sFieldDefKey = u.OverrideBlank(de2.Value("fieldDefKey"), 0, "")
                                sFieldValue = u.OverrideBlank(de2.Value("fieldValue"), "")

                                'save temp data
                                sql = "insert #tCFDocSaveData (CustomFieldKey, FieldDefKey, FieldValue) values (@CustomFieldKey, @FieldDefKey, @FieldValue)"
                                d.RemoveParameters()
                                d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, sObjectFieldSetKey)
                                d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, sFieldDefKey)
                                d.AddParameter("@FieldValue", SqlDbType.VarChar, 8000, sFieldValue)
                                d.ExecNonQuery(CommandType.Text, sql)
                            End If
                        Next
                    Case "updateField"
                        'save all fields in update list
                        For Each de2 In de.Value("fields")
                            If u.OverrideBlank(de2.Value("dirty"), False, "") Then
                                sFieldDefKey = u.OverrideBlank(de2.Value("fieldDefKey"), 0, "")
                                sFieldValue = u.OverrideBlank(de2.Value("fieldValue"), "")

                                'save temp data
                                sql = "insert #tCFDocSaveData (CustomFieldKey, FieldDefKey, FieldValue) values (@CustomFieldKey, @FieldDefKey, @FieldValue)"
                                d.RemoveParameters()
                                d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, sObjectFieldSetKey)
                                d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, sFieldDefKey)
                                d.AddParameter("@FieldValue", SqlDbType.VarChar, 8000, sFieldValue)
                                d.ExecNonQuery(CommandType.Text, sql)
                            End If
                        Next
                    Case "deleteOFS"
                        'save key data
                        sql = "insert #tCFDocSaveKeys (CustomFieldKey, Action) values (@CustomFieldKey, @Action)"
                        d.RemoveParameters()
                        d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, sObjectFieldSetKey)
                        d.AddParameter("@Action", SqlDbType.VarChar, 20, sValidAction)
                        d.ExecNonQuery(CommandType.Text, sql)
                End Select

            End While 'each custom field

            'remove deleted objects from the cf data
            en = New Hashtable(cfData).GetEnumerator()
            While en.MoveNext()
                de = CType(en.Current, DictionaryEntry)
                If u.OverrideBlank(de.Value("deleted"), False, "") Then
                    ' Removes by the entry's objectFieldSetKey, which assumes each entry is stored
                    ' under its own objectFieldSetKey.
                    cfData.Remove(de.Value("objectFieldSetKey"))
                Else
                    de.Value("dirty") = False
                    de.Value("inserted") = False
                    'loop through fields and set dirty flag to false 
                    For Each de2 In de.Value("fields")
                        ' The current value becomes the new baseline, and all flags are cleared so
                        ' a repeat save stages nothing for this entry.
                        de2.Value("originalFieldValue") = de2.Value("fieldValue")
                        de2.Value("dirty") = False
                        de2.Value("valid") = False
                        de2.Value("inserted") = False
                    Next
                End If
            End While

        End If 'cfData not nothing

    End Sub

    ''' <summary>
    ''' Maps a temporary entity key to the real one once the caller has inserted the entity; for
    ''' example, -1 becomes 1234. It must run after saveDataInit and before saveDataComplete. Both
    ''' keys are Long, so only numbers reach the SQL text.
    ''' </summary>
    Public Sub setNewEntityKey(ByVal oldKey As Long, ByVal newKey As Long)
        Dim sql As String

        sql = "update #tCFDocSaveKeys set NewEntityKey = " & newKey & " where EntityKey = " & oldKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Takes no parameters; the procedure works only from the temp tables staged on this
    ''' connection.
    ''' </summary>
    Public Sub saveData()
        d.RemoveParameters()
        d.ExecNonQuery("spCF_DocProcessUpdates")
    End Sub

    ''' <summary>
    ''' Writes NewCustomFieldKey back to the entity table: insertEntity rows match on NewEntityKey
    ''' and insertOFS rows on the original EntityKey. It then returns the keys table under
    ''' "cf_&lt;entity&gt;_keys" and moves each inserted entry in _cfData from its temporary key to
    ''' its new key. Finally it runs the defaults procedure for every entry left and returns _cfData
    ''' under "cf_&lt;entity&gt;_data".
    ''' </summary>
    Public Sub saveDataComplete(ByVal entity As String, ByVal entityTableName As String, ByVal entityKeyName As String, ByRef response As ASObject, Optional ByVal customFieldKeyField As String = "CustomFieldKey")
        'Update statements include an explicit field list to avoid issues with logged document table joins
        Dim sql As String

        'Check for insertEntity and insertOFS
        'to avoid overwriting newer updates with older values if a user is making and then saving consecutive updates.
        sql = "update " & entityTableName & " set " & customFieldKeyField & " = NewCustomFieldKey"
        sql = sql + " from #tCFDocSaveKeys "
        sql = sql + " where " & entityKeyName & " = #tCFDocSaveKeys.NewEntityKey"
        sql = sql + " and #tCFDocSaveKeys.Action = 'insertEntity'"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        'Can't count only on the main entity key because it may be bogus. Check for the original entity key as well.
        sql = "update " & entityTableName & " set " & customFieldKeyField & " = NewCustomFieldKey"
        sql = sql + " from #tCFDocSaveKeys "
        sql = sql + " where " & entityKeyName & " = #tCFDocSaveKeys.EntityKey"
        sql = sql + " and #tCFDocSaveKeys.Action = 'insertOFS'"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        d.RemoveParameters()
        ' Reads the keys table after the save so NewCustomFieldKey values written during the save
        ' are included.
        Dim o As DataTable = d.ExecuteDataTable(CommandType.Text, "select * from #tCFDocSaveKeys order by NewEntityKey")

        'update NewCustomFieldKey from keys table
        Dim key As Object
        Dim dr As DataRow
        Dim e As Object

        If d.Populated Then
            response.Add("cf_" + entity + "_keys", o)

            For Each dr In o.Rows
                If dr("Action") = "insertEntity" Or dr("Action") = "insertOFS" Then
                    ' Example: a row with CustomFieldKey -2, NewCustomFieldKey 87 and NewEntityKey
                    ' 1234 moves the entry from key -2 to key 87, with entityKey 1234 and
                    ' objectFieldSetKey 87. When NewCustomFieldKey is 0 or null, the entry is only
                    ' removed.
                    e = _cfData(u.OverrideNull(dr("CustomFieldKey")))
                    If Not IsNothing(e) Then
                        If u.OverrideNull(dr("NewCustomFieldKey"), 0) > 0 Then
                            _cfData.Add(dr("NewCustomFieldKey"), e)
                            e("entityKey") = dr("NewEntityKey")
                            e("objectFieldSetKey") = dr("NewCustomFieldKey")
                        End If
                        'temp set to old custom field key to change hashtable key
                        _cfData.Remove(u.OverrideNull(dr("CustomFieldKey")))
                    End If
                End If
            Next
        End If

        ' Runs for every remaining entry, including updated ones, and not only those inserted in
        ' this save.
        For Each key In _cfData.Keys
            d.RemoveParameters()
            d.AddParameter("@CustomFieldKey", _cfData(key)("objectFieldSetKey"))
            d.ExecNonQuery("spCF_tFieldValueSetDefaults")
        Next

        ' Only restores automatic closing; the connection is not closed here.
        d.AutoCloseConnection = True
        response.Add("cf_" + entity + "_data", _cfData)

        'cleaned up because subsequent save updates will create a new cf data.
    End Sub

    ''' <summary>
    ''' Applies one template entry, keyed "-1" in cfData, to many entities at once. Each entity gets
    ''' a key row with its array index as a temporary CustomFieldKey, plus a data row for every
    ''' field that is both dirty and valid. Entities that already have a custom field key are
    ''' switched to updateField before spCF_DocProcessUpdatesMultiple runs. Any entity still without
    ''' a key gets one from the staged data.
    ''' </summary>
    Public Sub saveDataMultiple(ByRef entityDAL As DAL, ByRef cfData As ASObject, ByRef entityKeys() As String, ByVal entityTableName As String, ByVal entityKeyName As String, Optional ByVal customFieldKeyField As String = "CustomFieldKey")
        Dim sql As String
        Dim de As DictionaryEntry
        Dim sValidAction As String
        Dim sFieldSetKey As String
        Dim sEntityKey As String
        Dim sFieldDefKey As String
        Dim sFieldValue As String
        Dim x As Long
        Dim ol As ASObject

        d = entityDAL
        _cfData = cfData

        ' Kept off so both temp tables survive until saveDataCompleteMultiple restores it.
        d.AutoCloseConnection = False

        'create temp keys table
        sql = "if exists (select * from sysobjects where name = '#tCFDocSaveKeys') drop table #tCFDocSaveKeys"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        sql = "create table #tCFDocSaveKeys"
        sql = sql & " (EntityKey int NULL,"
        sql = sql & " CustomFieldKey int NULL,"
        sql = sql & " NewCustomFieldKey int NULL,"
        sql = sql & " FieldSetKey int NULL,"
        sql = sql & " Action varchar(20) NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        'create temp data table
        sql = "if exists (select * from sysobjects where name = '#tCFDocSaveData') drop table #tCFDocSaveData"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        sql = "create table #tCFDocSaveData"
        sql = sql & " (EntityKey int NULL,"
        sql = sql & " CustomFieldKey int NULL,"
        sql = sql & " FieldDefKey int NULL,"
        sql = sql & " FieldValue varchar(8000) NULL)"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        'get temp field set key and valid action to use for all entities
        ol = CType(cfData.Item("-1"), ASObject)
        sFieldSetKey = u.OverrideBlank(ol.Item("fieldSetKey"), 0, "")
        sValidAction = "insertOFS"

        'for each entity, create temp keys and cf data
        For x = 0 To entityKeys.Length - 1
            'get entity key
            sEntityKey = u.OverrideBlank(entityKeys(x), 0, "")

            'save key data
            sql = "insert #tCFDocSaveKeys (EntityKey, CustomFieldKey, FieldSetKey, Action) values (@EntityKey, @CustomFieldKey, @FieldSetKey, @Action)"
            d.RemoveParameters()
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, sEntityKey)
            ' The index is the temporary key; for example, entity keys {"10", "11"} get temporary
            ' keys 0 and 1.
            d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, x)
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, sFieldSetKey)
            d.AddParameter("@Action", SqlDbType.VarChar, 20, sValidAction)
            d.ExecNonQuery(CommandType.Text, sql)

            'add cf data
            For Each de In ol.Item("fields")

                ' Unlike saveDataInit, a field must be both dirty and valid to be staged here.
                If u.OverrideBlank(de.Value("dirty"), False, "") And u.OverrideBlank(de.Value("valid"), False, "") Then
                    sFieldDefKey = u.OverrideBlank(de.Value("fieldDefKey"), 0, "")
                    sFieldValue = u.OverrideBlank(de.Value("fieldValue"), "")

                    'save temp data
                    sql = "insert #tCFDocSaveData (EntityKey, CustomFieldKey, FieldDefKey, FieldValue) values (@EntityKey, @CustomFieldKey, @FieldDefKey, @FieldValue)"
                    d.RemoveParameters()
                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, sEntityKey)
                    d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, x)
                    d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, sFieldDefKey)
                    d.AddParameter("@FieldValue", SqlDbType.VarChar, 8000, sFieldValue)
                    d.ExecNonQuery(CommandType.Text, sql)
                End If

            Next 'each cf data
        Next 'each entity

        'update keys table
        sql = "update #tCFDocSaveKeys set NewCustomFieldKey = " & entityTableName & "." & customFieldKeyField & " from " & entityTableName & " where EntityKey = " & entityKeyName
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        sql = "update #tCFDocSaveKeys set Action = 'updateField' where ISNULL(NewCustomFieldKey, 0) > 0"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        'call document save procedure
        d.RemoveParameters()
        d.ExecNonQuery("spCF_DocProcessUpdatesMultiple")

        'Make sure cf key is populated on all tables
        sql = "UPDATE " & entityTableName & " SET " & customFieldKeyField & " = #tCFDocSaveData.CustomFieldKey FROM #tCFDocSaveData WHERE " + entityTableName + "." & entityKeyName & " = #tCFDocSaveData.EntityKey AND ISNULL(" & entityTableName & "." & customFieldKeyField & ", 0) = 0"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)
    End Sub

    ''' <summary>
    ''' Writes NewCustomFieldKey into the entity table for rows still marked insertOFS, then
    ''' restores automatic closing. It must run on the same instance after saveDataMultiple, while
    ''' the temp tables still exist.
    ''' </summary>
    Public Sub saveDataCompleteMultiple(ByVal entityTableName As String, ByVal entityKeyName As String, Optional ByVal customFieldKeyField As String = "CustomFieldKey")
        Dim sql As String

        'update entity table with cf data
        sql = "update " & entityTableName & " set " & customFieldKeyField & " = NewCustomFieldKey"
        sql = sql + " from #tCFDocSaveKeys "
        sql = sql + " where " & entityKeyName & " = #tCFDocSaveKeys.EntityKey"
        sql = sql + " and #tCFDocSaveKeys.Action = 'insertOFS'"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        'cleaned up by stored procedure
        d.AutoCloseConnection = True
    End Sub

    ' ** CLIENT METHODS

    Public Sub UpdateField(ByVal sFieldName As String, ByVal sNewValue As String, Optional ByVal ignoreFieldExistence As Boolean = False)
        'Added check for OnlyAuthorEdit property
        Dim dr() As DataRow
        ' UpdateField finds the row by FieldName, doubling quotes for the Select filter (O'Brien
        ' becomes 'O''Brien'). It skips separators, and skips author-only fields while enforcement
        ' is on. It logs a change message comparing HTML-stripped values without regard to case,
        ' then stores the new value as the row's Current version. An unknown name adds an error
        ' unless ignoreFieldExistence is set.
        Dim drField As DataRow
        Dim dt As DataTable

        ' Any edit call marks the data unvalidated, so UpdateDatabase writes nothing until
        ' Validate passes again.
        mbValidated = False
        If mbIsPopulated Then
            dt = mdvFields.Table
            dr = dt.Select("FieldName = '" & Replace(sFieldName, "'", "''") & "'")
            If dr.Length > 0 Then
                drField = dr(0)

                If drField("DisplayType") <> STCFDisplayType.Separator Then 'separator row
                    If Not (mbEnforceOnlyAuthorEdit And drField("OnlyAuthorEdit") = 1) Then
                        'Changed value push code is placed in each if block
                        Select Case drField("DisplayType")
                            Case STCFDisplayType.DateFormat
                                ' Dates are logged when changed between two non-empty values, or
                                ' when filled in from empty ("was updated to"); clearing a date is
                                ' not logged. Pipes become ", " in the message.
                                If u.StripHTML(drField("FieldValue").ToString).Length > 0 And u.StripHTML(sNewValue).Length > 0 Then
                                    If u.StripHTML(drField("FieldValue").ToString).ToLower <> u.StripHTML(sNewValue).ToLower Then
                                        changedValuesList.Add(sFieldName & " was changed from '" & u.FormatDate(u.StripHTML(drField("FieldValue").ToString).Replace("|", ", "), s.Culture) & "' to '" & u.FormatDate(u.StripHTML(sNewValue).Replace("|", ", "), s.Culture) & "'")
                                    End If
                                ElseIf u.StripHTML(drField("FieldValue").ToString).Length = 0 And u.StripHTML(sNewValue).Length > 0 Then
                                    If u.StripHTML(drField("FieldValue").ToString).ToLower <> u.StripHTML(sNewValue).ToLower Then
                                        changedValuesList.Add(sFieldName & " was updated to '" & u.FormatDate(u.StripHTML(sNewValue).Replace("|", ", "), s.Culture) & "'")
                                    End If
                                End If
                                If sNewValue.Length > 0 Then
                                    ' Stores the date converted to system format when conversion
                                    ' succeeds; otherwise the raw text is kept for Validate to
                                    ' check.
                                    If u.ToSystemDate(sNewValue, "", s.Culture).Length > 0 Then
                                        drField("FieldValue") = u.ToSystemDate(sNewValue, "", s.Culture)
                                    Else
                                        drField("FieldValue") = sNewValue
                                    End If
                                Else
                                    drField("FieldValue") = sNewValue
                                End If
                            Case STCFDisplayType.SingleCheckbox
                                If u.StripHTML(drField("FieldValue").ToString).Length > 0 And u.StripHTML(sNewValue).Length > 0 Then
                                    If u.StripHTML(drField("FieldValue").ToString).ToLower <> u.StripHTML(sNewValue).ToLower Then
                                        changedValuesList.Add(sFieldName & " was changed from '" & u.StripHTML(u.OverrideBlank(drField("FieldValue"))) & "' to '" & u.StripHTML(u.OverrideBlank(sNewValue)) & "'")
                                    End If
                                ElseIf u.StripHTML(drField("FieldValue").ToString).Length > 0 And u.StripHTML(sNewValue).Length = 0 Then
                                    changedValuesList.Add(sFieldName & " was changed from '" & u.StripHTML(u.OverrideBlank(drField("FieldValue"))) & "' to '" & u.StripHTML(u.OverrideBlank(sNewValue)) & "'")
                                End If
                                ' OverrideBlank supplies "NO" in place of a blank value, so an
                                ' unticked checkbox stores "NO" rather than empty text.
                                drField("FieldValue") = u.OverrideBlank(sNewValue, "NO")
                            Case Else
                                ' Example: "" to "Red" is stored but not logged, "Red" to "blue"
                                ' is logged, and "Red" to "red" is not logged because the
                                ' comparison ignores case.
                                If u.StripHTML(drField("FieldValue").ToString).Length > 0 And u.StripHTML(sNewValue).Length > 0 Then
                                    If u.StripHTML(drField("FieldValue").ToString).ToLower <> u.StripHTML(sNewValue).ToLower Then
                                        changedValuesList.Add(sFieldName & " was changed from '" & u.StripHTML(u.OverrideBlank(drField("FieldValue"))) & "' to '" & u.StripHTML(u.OverrideBlank(sNewValue)) & "'")
                                    End If
                                ElseIf u.StripHTML(drField("FieldValue").ToString).Length > 0 And u.StripHTML(sNewValue).Length = 0 Then
                                    changedValuesList.Add(sFieldName & " was changed from '" & u.StripHTML(u.OverrideBlank(drField("FieldValue"))) & "' to '" & u.StripHTML(u.OverrideBlank(sNewValue)) & "'")
                                End If
                                drField("FieldValue") = sNewValue
                        End Select
                    End If 'not author only or author only but not current author
                End If 'not separator row
            Else
                ' An unknown field changes nothing; the error is recorded only when
                ' ignoreFieldExistence is False.
                If Not ignoreFieldExistence Then u.ErrorAdd("Field '" & sFieldName & "' was not found")
            End If
            dt = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Checks each loaded field for required values, length, type, and membership in its value
    ''' list, recording one error per failure. updateExisting skips fields whose non-empty value is
    ''' unchanged from the Original version. The result is False whenever any error is recorded.
    ''' </summary>
    Public Function Validate(Optional ByVal updateExisting As Boolean = False) As Boolean
        Dim dr As DataRow
        Dim sDisplayValues As String
        Dim sFieldValue As String
        Dim sOriginalFieldValue As String
        Dim displayWhenFieldDefKey As Long
        Dim displayWhenFieldValue As String
        displayWhenFieldValue = ""

        mbValidated = True
        Dim dt As New DataTable()
        If mbIsPopulated Then
            ' The copy lets the display-when lookup scan current values without walking the table
            ' being looped over.
            dt = mdvFields.Table.Copy()
            With mdvFields
                .RowFilter = ""
                For Each dr In .Table.Rows
                    sFieldValue = u.OverrideNull(dr("FieldValue", DataRowVersion.Current), "")
                    sOriginalFieldValue = u.OverrideNull(dr("FieldValue", DataRowVersion.Original), "")

                    'If update existing then only validate fields that have been changed
                    If updateExisting And sFieldValue = sOriginalFieldValue And sFieldValue.Length > 0 And sOriginalFieldValue.Length > 0 Then Continue For

                    'Check if field has a value if required
                    'Add display when feature
                    If sFieldValue.Length = 0 And dr("Required") = 1 And dr("DisplayType") <> STCFDisplayType.Separator Then
                        'See if Display When logic is set
                        If u.OverrideBlank(dr("DisplayWhen"), 0, "") = 1 Then
                            displayWhenFieldDefKey = u.OverrideBlank(dr("DisplayWhenFieldDefKey"), 0, "")


                            For Each dr2 As DataRow In dt.Rows
                                ' Example: DisplayWhenFieldDefKey 12 holding "Yes" with
                                ' DisplayWhenValue "Yes" gives the required error; "No" gives
                                ' none.
                                If dr2("FieldDefKey") = displayWhenFieldDefKey Then
                                    displayWhenFieldValue = u.OverrideBlank(dr2("FieldValue"), "")
                                End If
                            Next


                            If displayWhenFieldValue = u.OverrideBlank(dr("DisplayWhenValue"), "").ToString And displayWhenFieldValue <> "" Then
                                u.ErrorAdd("The field '" & dr("Caption") & "' is required")
                                mbValidated = False
                            End If
                        Else
                            u.ErrorAdd("The field '" & dr("Caption") & "' is required")
                            mbValidated = False 'no match found
                        End If
                    End If

                    'Check that text is less than 8000 characters long
                    If sFieldValue.Length > 8000 Then
                        u.ErrorAdd("The field '" & dr("Caption") & "' is too long. Field values must be smaller than 8000 characters")
                        mbValidated = False
                    End If

                    '  Check that data is correct type and format
                    Select Case dr("DisplayType")
                        Case STCFDisplayType.Numeric, STCFDisplayType.Currency
                            If Not u.IsStringNumeric(sFieldValue) And sFieldValue.Length > 0 Then
                                u.ErrorAdd("The field '" & dr("Caption") & "' is not numeric")
                                mbValidated = False
                            End If
                        Case STCFDisplayType.DateFormat
                            If sFieldValue.Length > 0 Then
                                If Not u.ValidateDate(sFieldValue) Then
                                    u.ErrorAdd("The field '" & dr("Caption") & "' is not a date value")
                                    mbValidated = False
                                End If
                            End If
                        Case STCFDisplayType.TextBox
                            If sFieldValue.Length > 8000 Then
                                u.ErrorAdd("The field '" & dr("Caption") & "' is too large")
                                mbValidated = False
                            End If
                        Case STCFDisplayType.RadioButton, STCFDisplayType.DropDown
                            ' Wrapping in pipes forces exact matches: ValueList "Red|Blue" accepts
                            ' "Red" because "|Red|" is in "|Red|Blue|", but rejects "Re".
                            sDisplayValues = "|" & dr("ValueList") & "|"
                            If sFieldValue.Length > 0 And InStr(1, sDisplayValues, "|" & sFieldValue & "|") = 0 Then
                                u.ErrorAdd("The value in field '" & dr("Caption") & "' is not one of the possible options")
                                mbValidated = False
                            End If
                        Case STCFDisplayType.MultiCheckbox
                            sDisplayValues = "|" & dr("ValueList") & "|"
                            Dim i As Int16
                            Dim arValues() As String
                            ' Values are split on commas and trimmed; for example, "Red, Blue"
                            ' checks "Red" and "Blue", and each bad value adds its own error.
                            arValues = Split(sFieldValue, ",")

                            If sFieldValue.Length > 0 Then
                                For i = 0 To arValues.Length - 1
                                    If InStr(1, sDisplayValues, "|" + arValues(i).Trim + "|") = 0 Then
                                        u.ErrorAdd("The value in field '" & dr("Caption") & "' is not one of the possible options")
                                        mbValidated = False
                                    End If
                                Next
                            End If
                        Case STCFDisplayType.SingleCheckbox
                            Select Case sFieldValue.ToUpper
                                ' The comparison ignores case through ToUpper. The assignments in
                                ' this branch can reset mbValidated to True after an earlier field
                                ' failed, which is why the ErrorCount check follows.
                                Case "YES", "Y", "TRUE", "ON", "1", "CHECKED", "ACTIVE", "NO", "N", "FALSE", "OFF", "0", "UNCHECKED", "IN-ACTIVE", "INACTIVE"
                                    mbValidated = True
                                Case ""
                                    'check if checkbox is required
                                    If dr("Required") = True Then
                                        u.ErrorAdd("The field '" & dr("Caption") & "' is required")
                                        mbValidated = False
                                    Else
                                        mbValidated = True
                                    End If
                                Case Else
                                    u.ErrorAdd("The value in field '" & dr("Caption") & "' is not a valid boolean")
                                    mbValidated = False
                            End Select
                    End Select
                Next
            End With
        End If

        'Use ErrorCount instead of mbValidated, which the loop may reset
        If ErrorCount > 0 Then mbValidated = False

        Return mbValidated
    End Function

    ''' <summary>
    ''' Writes only when fields are loaded and mbValidated is True. Each non-separator field is
    ''' written when its Current value differs from Original, or, with ForceUpdate, whenever it is
    ''' non-empty. Example: Original "5" and Current "" is written as "" in normal mode but skipped
    ''' with ForceUpdate. The first write creates the object field set through CreateNew.
    ''' </summary>
    Public Sub UpdateDatabase()
        Dim sFieldValue As String
        Dim sOriginalFieldValue As String
        Dim dr As DataRow
        Dim dv As DataView

        If mbIsPopulated Then
            dv = mdvFields
            dv.RowFilter = ""
            If mbValidated Then
                For Each dr In dv.Table.Rows
                    If dr("DisplayType") <> STCFDisplayType.Separator Then 'separator row
                        sFieldValue = u.OverrideNull(dr("FieldValue", DataRowVersion.Current), "")
                        sOriginalFieldValue = u.OverrideNull(dr("FieldValue", DataRowVersion.Original), "")
                        If mbForceUpdate Then
                            If sFieldValue.Length > 0 Then
                                If mlObjectFieldSetKey = 0 Then
                                    ' After the first CreateNew succeeds, mlObjectFieldSetKey is
                                    ' non-zero, so later fields reuse the same set.
                                    CreateNew()
                                End If
                                ' Any recorded error, including ones from before this call, stops
                                ' the loop; fields already written stay written.
                                If ErrorCount > 0 Then
                                    Exit Sub
                                End If
                                UpdateDatabaseField(dr("FieldDefKey"), mlObjectFieldSetKey, dr("FieldValue"))
                            End If
                        Else
                            If sFieldValue <> sOriginalFieldValue Then
                                If mlObjectFieldSetKey = 0 Then
                                    CreateNew()
                                End If
                                If ErrorCount > 0 Then
                                    Exit Sub
                                End If
                                UpdateDatabaseField(dr("FieldDefKey"), mlObjectFieldSetKey, dr("FieldValue"))
                            End If
                        End If

                    End If 'not separator row
                Next
            End If
            dv = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes one value through spCF_tFieldValueUpdate; the value parameter is added without an
    ''' explicit type.
    ''' </summary>
    Private Sub UpdateDatabaseField(ByVal lFieldDefKey As Long, ByVal lObjectFieldSetKey As Long, ByVal sFieldValue As String)
        With d
            .RemoveParameters()
            .AddParameter("@FieldDefKey", SqlDbType.Int, 16, u.DBValue(lFieldDefKey))
            .AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(lObjectFieldSetKey))
            .AddParameter("@FieldValue", u.DBValue(sFieldValue))
            .ExecNonQuery("spCF_tFieldValueUpdate")
        End With
    End Sub

    ''' <summary>
    ''' Creates a value set for mlFieldSetKey and reads its new key from the output parameter. A
    ''' null output becomes -1, records an error and leaves mlObjectFieldSetKey unchanged; success
    ''' stores the key so UpdateDatabase writes against it.
    ''' </summary>
    Public Function CreateNew() As Long
        Dim lObjectFieldSetKey As Long

        With d
            .RemoveParameters()
            .AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(mlFieldSetKey))
            .AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            .ExecNonQuery("spCF_tObjectFieldSetInsert")
            lObjectFieldSetKey = u.OverrideNull(.GetParameterValue("@oIdentity"), -1)
            If lObjectFieldSetKey = -1 Then
                u.ErrorAdd("The field set did not exist")
                Return lObjectFieldSetKey
            End If
            mlObjectFieldSetKey = lObjectFieldSetKey
        End With

        Return lObjectFieldSetKey
    End Function

End Class
