' Backs an admin page that creates, edits and deletes one custom field definition, chosen by the
' FieldDefKey query value. Page_Load reads the context keys from the query string. On first load
' it either resets the fields to defaults or loads the stored row through GetData. On postback it
' rebuilds state with ReadForm and then acts on the posted command. Insert and Update both run
' ValidateForm first and call GetData after success. The protected fields are the shared state
' that the markup and the three dropdown builders read when rendering.
Imports ADO

Namespace CustomFields
''' <summary>
''' State lives in the protected fields below, which the markup reads. Between requests it is
''' carried only by the query string and by the hidden fields written at the end of Page_Load.
''' </summary>
Public Class custom_field_detail
    Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


    ''' <summary>
    ''' Zero marks a new, unsaved definition. Page_Load uses that to choose add mode on first load,
    ''' and Insert replaces it with the new identity.
    ''' </summary>
    Protected mlFieldDefKey As Long
    Protected mlOwnerEntityKey As Long
    Protected msAssociatedEntity As String = ""
    Protected msFieldName As String
    Protected msDescription As String
    ''' <summary>
    ''' Default 4 is the Text option in DisplayTypeDD. ClearForm resets to the same 4, 35 and 8000
    ''' defaults, and RefreshScreen's case 4 matches them.
    ''' </summary>
    Protected miDisplayType As Long = 4
    Protected msCaption As String
    Protected msHint As String
    Protected mlSize As Long = 35
    Protected mlGridSize As Long = 0
    Protected mlMinSize As Long = 0
    Protected mlMaxSize As Long = 8000
    Protected mlTextRows As Long = 0
    ''' <summary>
    ''' Held in two forms: joined with pipes after ReadForm for saving, and split by CR LF for the
    ''' textarea after GetData, after RefreshScreen's default branch, or after failed validation.
    ''' </summary>
    Protected msValueList As String = ""
    ''' <summary>
    ''' Checkbox flags. ClearForm turns Active and DisplayViewMode on (1) and the others off (0).
    ''' </summary>
    Protected miRequired As Short
    Protected miActive As Short = 1
    Protected miDisplayViewMode As Short = 1
    ''' <summary>
    ''' When this is 1, ValidateForm requires both the controlling field key and the value to
    ''' compare against.
    ''' </summary>
    Protected miDisplayWhen As Short = 0
    Protected mlDisplayWhenFieldDefKey As Long
    Protected msDisplayWhenValue As String
    Protected miOnlyAuthorEdit As Short = 0
    Protected mlFieldSetKey As Long
    Protected mlReturnKey As Long
    Protected msReturnEntity As String
    Protected msReturnPage As String
    Protected msReturnLabel As String
    ''' <summary>
    ''' ValidateForm clamps this to the range 0 to 6. New records start at 2, but a blank posted
    ''' value reads as 0.
    ''' </summary>
    Protected mlDecimalPlaces As Integer = 2
    Protected miAllFields As Short
    Protected miShowUpDown As Short
    Protected msPushbackControl As String
    Protected mbDirectPushback As Boolean
    Protected msBodyText As String = ""
    ''' <summary>
    ''' Key of a definition taken from the General list that MapToDD offers; defaults to 0.
    ''' </summary>
    Protected mlMapTo As Long

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        InitPage()
        ' Both branches below replace this with a link that carries the context keys.
        msListingPage = "custom_field_detail.aspx"

        ' The context keys are read on every request, postbacks included. ReadForm then takes
        ' FieldDefKey from the posted form, because after an insert the new key is only carried by
        ' the hidden field.
        mlFieldDefKey = u.OverrideBlank(QS("FieldDefKey"), 0)
        msAssociatedEntity = u.OverrideBlank(QS("AE"), "")
        mlOwnerEntityKey = u.OverrideBlank(QS("OEK"), 0)
        msReturnPage = u.OverrideBlank(QS("ReturnPage"), "")
        msReturnLabel = u.OverrideBlank(QS("ReturnLabel"), "")
        mlFieldSetKey = u.OverrideBlank(QS("FieldSetKey"), 0)
        mlReturnKey = u.OverrideBlank(QS("ReturnKey"), 0)
        msReturnEntity = u.OverrideBlank(QS("ReturnEntity"), "")

        If Not IsPostBack Then
            ' The listing link carries all context keys, so returning to custom_fields.aspx keeps
            ' the same entity, owner and breadcrumb chain. The postback branch builds the
            ' identical string.
            msListingPage = u.BuildLink("custom_fields.aspx", "AE=" & msAssociatedEntity & "&OEK=" & mlOwnerEntityKey & "&ReturnPage=" & msReturnPage & "&ReturnLabel=" & msReturnLabel & "&FieldSetKey=" & mlFieldSetKey & "&ReturnEntity=" & msReturnEntity & "&ReturnKey=" & mlReturnKey)

            ' A key of 0 means a new definition, so the code starts from defaults instead of
            ' reading the database.
            If mlFieldDefKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If
        Else
            ' ReadForm must run before the dispatch, since Insert, Update and RefreshScreen all
            ' work on the posted values and on the add mode read from the hidden field.
            ReadForm()
            msListingPage = u.BuildLink("custom_fields.aspx", "AE=" & msAssociatedEntity & "&OEK=" & mlOwnerEntityKey & "&ReturnPage=" & msReturnPage & "&ReturnLabel=" & msReturnLabel & "&FieldSetKey=" & mlFieldSetKey & "&ReturnEntity=" & msReturnEntity & "&ReturnKey=" & mlReturnKey)

            Select Case msCommandButton
                Case "Save"
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
                    ' Runs after every Save, whether or not validation or the stored procedure
                    ' succeeded.
                    AddRefreshListScript(LIST_cfFieldSets)
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                ' ChangeType and DisplayWhen only re-render through RefreshScreen. Both reset the
                ' size fields to the defaults for the current type, and nothing is saved.
                Case "ChangeType"
                    RefreshScreen()
                    SetFocus("DisplayType")
                Case "DisplayWhen"
                    RefreshScreen()
                    SetFocus("DisplayWhenFieldDefKey")
                ' Any other command, including an empty one, goes to Update regardless of add
                ' mode.
                Case Else
                    Update()
            End Select
        End If

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
            ' The first crumb leads back to the page that opened this one, and the key name it
            ' passes depends on the return entity. For example, ReturnEntity=Forms with
            ' ReturnKey=12 gives FormDefKey=12, while an unknown entity passes ReturnKey=12.
            Select Case msReturnEntity
                Case "Forms"
                    .AddCrumb(msReturnLabel, u.BuildLink(msReturnPage, "AssociatedEntity=" & msReturnEntity & "&FieldSetKey=" & mlFieldSetKey & "&FormDefKey=" & mlReturnKey))
                Case "RequestDef"
                    .AddCrumb(msReturnLabel, u.BuildLink(msReturnPage, "AssociatedEntity=" & msReturnEntity & "&FieldSetKey=" & mlFieldSetKey & "&RequestDefKey=" & mlReturnKey))
                Case Else
                    .AddCrumb(msReturnLabel, u.BuildLink(msReturnPage, "AssociatedEntity=" & msReturnEntity & "&FieldSetKey=" & mlFieldSetKey & "&ReturnKey=" & mlReturnKey))
            End Select
            .AddCrumb("Custom Fields", msListingPage)
            .AddCrumb("Custom Field Detail")
        End With

        With ctlFormButtons
            ' Add mode is settled by this point, so the buttons match the outcome of this request,
            ' such as edit mode after a successful insert.
            .AddStandardButtons(mbAddMode)
            .StatusMsg = msStatus
        End With

        AddSecondButton()

        ' These hidden fields carry state across postbacks. ReadForm reads AddMode and FieldDefKey
        ' back under exactly these names.
        AddField("AddMode", mbAddMode)
        AddField("FieldDefKey", mlFieldDefKey)
        AddField("ReturnKey", mlReturnKey)
        AddField("AE", msAssociatedEntity)
        AddField("OEK", mlOwnerEntityKey)
        AddField("ReturnPage", msReturnPage)
        AddField("ReturnLabel", msReturnLabel)
        AddField("FieldSetKey", mlFieldSetKey)
        AddField("ReturnEntity", msReturnEntity)

        If mbAddMode = True Then
            SetFocus("FieldName")
        Else
            SetFocus("Caption")
        End If

    End Sub

    ''' <summary>
    ''' Resets the editable values to the same defaults as the field initializers, except that text
    ''' values become Nothing rather than empty strings. Owner, entity and return keys are left
    ''' alone, so a New command stays in the same listing context.
    ''' </summary>
    Private Sub ClearForm()

        mlFieldDefKey = 0
        msFieldName = Nothing
        msDescription = Nothing
        miDisplayType = 4
        msCaption = Nothing
        msHint = Nothing
        msDisplayWhenValue = Nothing
        mlSize = 35
        mlGridSize = 0
        mlMinSize = 0
        mlMaxSize = 8000
        mlTextRows = 0
        msValueList = Nothing
        miRequired = 0
        miActive = 1
        miDisplayViewMode = 1
        miDisplayWhen = 0
        mlDisplayWhenFieldDefKey = 0
        miOnlyAuthorEdit = 0
        mlMapTo = 0
        mlDecimalPlaces = 2
    End Sub

    ''' <summary>
    ''' Rebuilds the editable state from posted values. Blank numeric inputs become 0 rather than
    ''' the ClearForm defaults, and the size fields pass a message for use when the input is not
    ''' numeric.
    ''' </summary>
    Private Sub ReadForm()
        GetButton("Save", "CommandButton")

        mlFieldDefKey = u.OverrideBlank(Request.Form("FieldDefKey"), 0)
        ' Add mode comes from the hidden field written on the previous render, not from whether
        ' the key is 0.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
        msFieldName = u.OverrideBlank(Request.Form("FieldName"), "")
        msDescription = u.OverrideBlank(Request.Form("Description"), "")
        miDisplayType = u.OverrideBlank(Request.Form("DisplayType"), 0)
        msCaption = u.OverrideBlank(Request.Form("Caption"), "")
        msHint = u.OverrideBlank(Request.Form("Hint"), "")
        mlSize = u.OverrideBlank(Request.Form("Size"), 0, "The Display Width is not a valid number")
        mlGridSize = u.OverrideBlank(Request.Form("GridSize"), 0)
        mlMinSize = u.OverrideBlank(Request.Form("MinSize"), 0, "The Min Size is not a valid number")
        mlMaxSize = u.OverrideBlank(Request.Form("MaxSize"), 0, "The Max Size is not a valid number")
        mlTextRows = u.OverrideBlank(Request.Form("TextRows"), 0, "The Text Rows value is not a valid number")
        msValueList = u.OverrideBlank(Request.Form("ValueList"), "")

        Dim ValueList As Array
        ' The textarea gives one value per line. Splitting on CR leaves the LF at the start of
        ' each later piece, and Trim removes it. The pieces are rejoined with pipes. For example,
        ' "Red CR LF Blue CR LF" splits into Red, LF Blue and LF, which gives "Red|Blue|": the
        ' trailing empty piece still adds a pipe, while a leading empty piece adds none.
        ValueList = msValueList.Split(Chr(13))
        msValueList = ""
        If ValueList.Length > 0 Then
            Dim i As Short
            For i = 0 To ValueList.Length - 1
                If msValueList.Length > 0 Then
                    msValueList &= "|" & ValueList(i).ToString.Trim
                Else
                    msValueList &= ValueList(i).ToString.Trim
                End If
            Next
        End If

        ' Browsers post nothing for an unchecked checkbox, so an absent field has to stand for
        ' off.
        miRequired = u.CheckBoxDBVal(Request.Form("Required"))
        miActive = u.CheckBoxDBVal(Request.Form("Active"))
        miDisplayViewMode = u.CheckBoxDBVal(Request.Form("DisplayViewMode"))
        miDisplayWhen = u.CheckBoxDBVal(Request.Form("DisplayWhen"))
        mlDisplayWhenFieldDefKey = u.OverrideBlank(Request.Form("DisplayWhenFieldDefKey"), 0)
        msDisplayWhenValue = u.OverrideBlank(Request.Form("DisplayWhenValue"), "")
        miOnlyAuthorEdit = u.CheckBoxDBVal(Request.Form("OnlyAuthorEdit"))
        mlMapTo = u.OverrideBlank(Request.Form("MapTo"), 0)
        ' A blank entry here gives 0 decimal places, not the default 2.
        mlDecimalPlaces = u.OverrideBlank(Request.Form("DecimalPlaces"), 0)
    End Sub

    ''' <summary>
    ''' Collects every applicable error instead of stopping at the first, and returns True only when
    ''' the error count is zero. Type 8 skips all size checks. It also changes values as it checks
    ''' them: Date gets fixed limits, and decimal places are clamped even when validation fails.
    ''' </summary>
    Private Function ValidateForm() As Boolean


        u.Required(msFieldName, "A Field Name is required")
        u.Required(miDisplayType, "A Display Type is required")
        u.Required(msCaption, "A Caption is required")
        If miDisplayType <> 8 Then
            ' Bug 1374 - Display Width not required for... Separator Text (8), Tab Type (11), or Display Only (12)
            If miDisplayType <= 5 Then
                ' Only types 5 and below need a width, so checkbox, radio, dropdown, tab and
                ' display-only types skip it.
                u.Required(mlSize, "A Display Width is required")
            End If
            ' Min and max are required for Numeric-range types 1 and 2 and for Text (4).
            If miDisplayType <= 2 Or miDisplayType = 4 Then
                u.Required(mlMinSize, "A Min Size is required")
                u.Required(mlMaxSize, "A Max Size is required")
            End If
            ' Date ignores the posted limits. For example, a posted max of 10 is saved as 50.
            If miDisplayType = 3 Then
                mlMinSize = 0
                mlMaxSize = 50
            End If
            If miDisplayType = 5 Then
                u.Required(mlTextRows, "A Text Rows value is required")
            End If
            If miDisplayType = 6 Or miDisplayType = 7 Then
                u.Required(msValueList, "A Value List is required")
            End If
            ' Only negative values fail here; 0 passes, and types 1 and 2 are not checked.
            If miDisplayType > 2 Then
                If mlMinSize < 0 Then u.ErrorAdd("The minimum size must be greater than 0")
            End If
            ' Text and Text Area are capped at 8000, numeric types at 999,999,999. For example, a
            ' max of 9000 fails for Text (4) but passes for Numeric (1).
            If miDisplayType = 4 Or miDisplayType = 5 Then
                If mlMaxSize > 8000 Then u.ErrorAdd("The maximum field size is 8000 characters")
            End If
            If miDisplayType = 1 Or miDisplayType = 2 Then
                If mlMaxSize > 999999999 Then u.ErrorAdd("The maximum field size is 999,999,999")
            End If
        End If

        If miDisplayWhen = 1 Then
            If mlDisplayWhenFieldDefKey = 0 Then u.ErrorAdd("A Field is required")
            u.Required(msDisplayWhenValue, "A value is required")
        End If

        ' Compared through LCase, so FormNumber and formnumber are both rejected for Forms, while
        ' other entities may use these names.
        If msAssociatedEntity = "Forms" Then
            Select Case LCase(msFieldName)
                Case "projectname", "formnumber", "author", "datecreated", "dateclosed", "assignedto", "duedate", "priority"
                    AppendError("This field name is a system name and can not be used")
            End Select
        End If

        If Left(msFieldName, 1) = "~" Then
            AppendError("The field name cannot begin with a '~'")
        End If


        If Left(msFieldName, 3) = "---" Then
            AppendError("The field name cannot begin with a '---'")
        End If


        ' Each character kind is checked on its own, so a name with several kinds collects one
        ' message per kind. A name with both quote kinds gets the same quote message twice.
        If InStr(1, msFieldName, " ") <> 0 Then
            AppendError("The field name cannot have spaces")
        End If
        If InStr(1, msFieldName, "'") <> 0 Then
            AppendError("The field name cannot have any quotes")
        End If
        If InStr(1, msFieldName, Chr(34)) <> 0 Then
            AppendError("The field name cannot have any quotes")
        End If
        If InStr(1, msFieldName, "/") <> 0 Then
            AppendError("The field name cannot have any /")
        End If
        If u.SpecialCharacters(msFieldName) Then
            AppendError("The field name cannot contain any special characters '@#$%^&*(){}[];?")
        End If
        ' Applies to every display type, since the value list is posted whatever type is chosen.
        If u.SpecialCharacters(msValueList) Then
            AppendError("The value list cannot contain any special characters '@#$%^&*(){}[];""?")
        End If

        ' Commas are refused only for Radio Button (6), Dropdown (7) and type 102, which
        ' DisplayTypeDD does not list.
        If miDisplayType = 6 Or miDisplayType = 7 Or miDisplayType = 102 Then
            If InStr(1, msValueList, ",") <> 0 Then
                AppendError("The value list cannot have any commas")
            End If
        End If

        ' For example, 9 becomes 6 and -1 becomes 0.
        If mlDecimalPlaces < 0 Then mlDecimalPlaces = 0
        If mlDecimalPlaces > 6 Then mlDecimalPlaces = 6

        If u.ErrorCount > 0 Then
            ' On failure the pipes go back to line breaks, so the textarea re-renders one value
            ' per line. On success the pipe form is kept for saving.
            msValueList = Replace(msValueList, "|", Chr(13) & Chr(10))
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Sets per-type size defaults when the type or DisplayWhen setting changes; it validates
    ''' nothing. For example, switching to Numeric (1) gives width 15, min 0 and max 999,999,999.
    ''' Only the default branch turns the value list back into lines, so for types 1 to 5 it stays
    ''' pipe-joined.
    ''' </summary>
    Private Sub RefreshScreen()
        Select Case miDisplayType
            Case 1, 2
                mlSize = 15
                mlMinSize = 0
                mlMaxSize = 999999999
            Case 3
                mlSize = 12
                mlMinSize = 0
                mlMaxSize = 0
            Case 4
                mlSize = 35
                mlMinSize = 0
                mlMaxSize = 8000
            Case 5
                mlSize = 45
                mlMinSize = 0
                mlMaxSize = 0
                ' Only Text Area gets 5 rows here; other types keep the posted TextRows.
                mlTextRows = 5
            Case Else
                mlSize = 0
                mlMinSize = 0
                mlMaxSize = 0

                msValueList = Replace(msValueList, "|", Chr(13) & Chr(10))
        End Select
    End Sub

    Private Sub Cancel()
        ' With the default end-response behaviour, Response.Redirect stops the request, so the
        ' rest of Page_Load does not run.
        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Loads one definition by key through spCF_tFieldDefGet. The owner key and associated entity
    ''' are overwritten from the row, so stored values win over the query string. When no row is
    ''' found, the form is cleared and d.ErrorsHTML is copied into msErrors.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters()
        d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, mlFieldDefKey)
        row = d.ExecuteDataRow("spCF_tFieldDefGet")

        If d.Populated Then
            mlOwnerEntityKey = u.OverrideNull(row("OwnerEntityKey"), 0)
            msAssociatedEntity = u.OverrideNull(row("AssociatedEntity"), "")
            msFieldName = u.OverrideNull(row("FieldName"), "")
            msDescription = u.OverrideNull(row("Description"), "")
            miDisplayType = u.OverrideNull(row("DisplayType"), 0)
            msCaption = u.OverrideNull(row("Caption"), "")
            msHint = u.OverrideNull(row("Hint"), "")
            mlSize = u.OverrideNull(row("Size"), 0)
            mlGridSize = u.OverrideNull(row("GridSize"), 0)
            mlMinSize = u.OverrideNull(row("MinSize"), 0)
            mlMaxSize = u.OverrideNull(row("MaxSize"), 0)
            mlTextRows = u.OverrideNull(row("TextRows"), 0)
            msValueList = u.OverrideNull(row("ValueList"), "")
            ' Reverses ReadForm's joining, so a stored "Red|Blue" shows as two lines.
            msValueList = Replace(msValueList, "|", Chr(13) & Chr(10))
            miRequired = u.OverrideNull(row("Required"), 0)
            ' Missing flags load as 0, unlike ClearForm, which turns Active on.
            miActive = u.OverrideNull(row("Active"), 0)
            miDisplayViewMode = u.OverrideNull(row("DisplayViewMode"), 0)
            miDisplayWhen = u.OverrideNull(row("DisplayWhen"), 0)
            mlDisplayWhenFieldDefKey = u.OverrideNull(row("DisplayWhenFieldDefKey"), 0)
            msDisplayWhenValue = u.OverrideNull(row("DisplayWhenValue"), "")
            miOnlyAuthorEdit = u.OverrideNull(row("OnlyAuthorEdit"), 0)
            mlMapTo = u.OverrideNull(row("MapTo"), 0)
            mlDecimalPlaces = u.OverrideNull(row("DecimalPlaces"), 0)
        Else
            ClearForm()
            msErrors = d.ErrorsHTML
        End If
    End Sub

    ''' <summary>
    ''' Saves only when ValidateForm passes. A negative return value keeps the posted data on
    ''' screen, with a message only for -1. On success GetData reloads the row, which also restores
    ''' the line-split value list.
    ''' </summary>
    Private Sub Update()
        If ValidateForm() Then

            d.RemoveParameters()

            d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, u.DBValue(mlFieldDefKey))
            d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, u.DBValue(mlOwnerEntityKey))
            d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, u.DBValue(msAssociatedEntity))
            d.AddParameter("@FieldName", SqlDbType.VarChar, 75, u.DBValue(msFieldName))
            d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(msDescription))
            d.AddParameter("@DisplayType", SqlDbType.SmallInt, 16, u.DBValue(miDisplayType))
            d.AddParameter("@Caption", SqlDbType.VarChar, 1000, u.DBValue(msCaption))
            d.AddParameter("@Hint", SqlDbType.VarChar, 1000, u.DBValue(msHint))
            d.AddParameter("@Size", SqlDbType.Int, 16, u.DBValue(mlSize))
            d.AddParameter("@MinSize", SqlDbType.Int, 16, u.DBValue(mlMinSize))
            d.AddParameter("@MaxSize", SqlDbType.Int, 16, u.DBValue(mlMaxSize))
            d.AddParameter("@TextRows", SqlDbType.Int, 16, u.DBValue(mlTextRows))
            ' The Text parameter is sized to the current string length, so it grows with the list.
            d.AddParameter("@ValueList", SqlDbType.Text, Len(msValueList), u.DBValue(msValueList))
            d.AddParameter("@Required", SqlDbType.TinyInt, 16, miRequired)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)
            d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, u.DBValue(miOnlyAuthorEdit))
            d.AddParameter("@MapTo", SqlDbType.Int, 16, mlMapTo)
            d.AddParameter("@DisplayViewMode", SqlDbType.TinyInt, 16, u.OverrideBlank(miDisplayViewMode, 0))
            d.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, miDisplayWhen)
            d.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.Int, 16, u.DBValue(mlDisplayWhenFieldDefKey, 0))
            d.AddParameter("@DisplayWhenValue", SqlDbType.VarChar, 1000, u.DBValue(msDisplayWhenValue))
            d.AddParameter("@DecimalPlaces", SqlDbType.Int, 16, u.OverrideBlank(mlDecimalPlaces, 0))
            d.ExecNonQuery("spCF_tFieldDefUpdate")

            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("This value could not be updated")
                End If
            Else
                mbAddMode = False
                msStatus = "(Updated)"
                GetData()
            End If
        End If

    End Sub

    Private Sub Insert()


        If ValidateForm() Then

            d.RemoveParameters()

            'Populate table values
            d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, u.DBValue(mlOwnerEntityKey))
            d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, u.DBValue(msAssociatedEntity))
            d.AddParameter("@FieldName", SqlDbType.VarChar, 75, u.DBValue(msFieldName))
            d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(msDescription))
            d.AddParameter("@DisplayType", SqlDbType.SmallInt, 16, u.DBValue(miDisplayType))
            d.AddParameter("@Caption", SqlDbType.VarChar, 1000, u.DBValue(msCaption))
            d.AddParameter("@Hint", SqlDbType.VarChar, 1000, u.DBValue(msHint))
            d.AddParameter("@Size", SqlDbType.Int, 16, u.DBValue(mlSize))
            d.AddParameter("@MinSize", SqlDbType.Int, 16, u.DBValue(mlMinSize))
            d.AddParameter("@MaxSize", SqlDbType.Int, 16, u.DBValue(mlMaxSize))
            d.AddParameter("@TextRows", SqlDbType.Int, 16, u.DBValue(mlTextRows))
            d.AddParameter("@ValueList", SqlDbType.Text, Len(msValueList), u.DBValue(msValueList))
            d.AddParameter("@Required", SqlDbType.TinyInt, 16, miRequired)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive)
            d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, miOnlyAuthorEdit)
            d.AddParameter("@MapTo", SqlDbType.Int, 16, mlMapTo)
            d.AddParameter("@DisplayViewMode", SqlDbType.TinyInt, 16, miDisplayViewMode)
            d.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, miDisplayWhen)
            d.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.Int, 16, u.DBValue(mlDisplayWhenFieldDefKey, 0))
            d.AddParameter("@DisplayWhenValue", SqlDbType.VarChar, 1000, u.DBValue(msDisplayWhenValue))

            d.AddParameter("@DecimalPlaces", SqlDbType.Int, 16, u.OverrideBlank(mlDecimalPlaces, 0))

            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

            d.ExecNonQuery("spCF_tFieldDefInsert")

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("A field with this name already exists")
                    End If
                    ' Stays in add mode, so the next Save tries Insert again.
                    mbAddMode = True
                Else
                    ' The key must be set before GetData, which looks the row up by it, and
                    ' Page_Load then writes it to the FieldDefKey hidden field.
                    mlFieldDefKey = d.GetParameterValue("@oIdentity")
                    mbAddMode = False
                    msStatus = "(Added)"
                    GetData()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes by key and leaves for the listing on success. A -1 return is reported as the field
    ''' still having values, and the page re-renders in edit mode with the posted values.
    ''' </summary>
    Private Sub Delete()
        d.RemoveParameters()
        d.AddParameter("@FieldDefKey", SqlDbType.Int, 16, mlFieldDefKey)
        d.ExecNonQuery("spCF_tFieldDefDelete")
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    u.ErrorAdd("Field values exist for this field, it cannot be deleted")
                End If
                mbAddMode = False
            Else
                Response.Redirect(msListingPage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Options follow display order, not numeric order, and 2 and 102 are not offered. The markup
    ''' is passed with miDisplayType to u.DDSetSelected.
    ''' </summary>
    Protected Function DisplayTypeDD() As String
        Dim sDD As String
        sDD = "<option value='1'>Numeric</option>" & _
            "<option value='3'>Date</option>" & _
            "<option value='4'>Text</option>" & _
            "<option value='5'>Text Area</option>" & _
            "<option value='9'>Single Checkbox</option>" & _
            "<option value='10'>Multiple Checkbox</option>" & _
            "<option value='6'>Radio Button</option>" & _
            "<option value='7'>Dropdown</option>" & _
            "<option value='8'>Separator Text</option>" & _
            "<option value='11'>Tab</option>" & _
            "<option value='12'>Display Only</option>"
        Return u.DDSetSelected(sDD, miDisplayType)
    End Function

    ''' <summary>
    ''' Lists definitions for this field's associated entity, shown by FieldName and keyed by
    ''' FieldDefKey. It passes s.CompanyKey as the owner key rather than the OEK query value.
    ''' </summary>
    Protected Function DisplayWhenDD() As String
        d.RemoveParameters()
        d.AddParameter("@OwnerEntityKey", s.CompanyKey)
        d.AddParameter("@AssociatedEntity", msAssociatedEntity)
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldDefGetList"), "FieldName", "FieldDefKey"), mlDisplayWhenFieldDefKey)
    End Function

    ''' <summary>
    ''' Runs the same list query, but always for the General entity, whatever this field's own
    ''' entity is.
    ''' </summary>
    Protected Function MapToDD() As String
        d.RemoveParameters()
        d.AddParameter("@OwnerEntityKey", s.CompanyKey)
        d.AddParameter("@AssociatedEntity", "General")
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldDefGetList"), "FieldName", "FieldDefKey"), mlMapTo)
    End Function
End Class
End Namespace
