Option Strict Off
Option Explicit On

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports GALTEVIO.Framework.Controls

Namespace Admin
''' <summary>
''' Adds, renames and deletes one attribute, and repeats the attribute grid below the form.
''' </summary>
Public Class attribute_detail : Inherits Page

    Protected mlAttributeKey As Long

    '* Module-Specific Form Fields
    Protected msEntity As String
    Protected mlEntityKey As Long
    Protected msAttributeName As String
    Protected mlDisplayOrder As Long

    '* Page-Specific Variables
    Protected msEntityName As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    '***********************************************************************
    '* PageLoad():
    '*  Load data and display page
    '***********************************************************************
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '* Initialize page
        InitPage("", "")

        '* Set focus
        SetFocus("AttributeName")

        '* Update List Link to pass the return parameters
        msEntity = u.OverrideBlank(QS("Entity", False), "")
        ' On a postback ReadForm reads EntityKey again with 0, not s.CompanyKey, as the fallback.
        mlEntityKey = u.OverrideBlank(QS("EntityKey", False), s.CompanyKey, "")
        ' Built from the query string before the form is read. Cancel and a successful Delete
        ' return here.
        msListingPage = u.BuildLink("attribute.aspx", "Entity=" & msEntity & "&EntityKey=" & mlEntityKey, False)

        '* Set the entity name
        Select Case msEntity
            Case "File"
                msEntityName = "Digital Asset Attributes"
        End Select

        '* Form control based on User entry and Data in form
        If Not IsPostBack Then

            '* Load the Screen with Data from the Database.
            '* Only retrieve when true because this is the first load
            mlAttributeKey = u.OverrideBlank(QS("AttributeKey", False), 0L, "")
            ' A zero key, including a missing one, means a new record.
            If mlAttributeKey = 0 Then
                'Clear fields in preparation for a New Record
                ClearForm()
                ' On a postback mbAddMode comes back from the posted AddMode field, not from this
                ' branch.
                mbAddMode = True
            Else
                'Read one record from the database, and fill the form fields
                GetData()
                mbAddMode = False
            End If

        Else

            'Read the editable fields from the Form into variables.
            ReadForm()

            '* Respond to the user selection
            Select Case msCommandButton
                Case "Save"
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                ' Any other command, including an empty one, runs Update, which saves only when
                ' validation passes.
                Case Else
                    Update()
            End Select
        End If

        '* Do Module Configuration
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = CCSection.Admin
            .AddCrumb(msEntityName, "")
        End With

        '* Do Form Button Configuration
        With ctlFormButtons
            ' Set after the command is handled so the buttons and the status reflect the resulting
            ' mode.
            .AddStandardButtons(mbAddMode, False)
            .StatusMsg = msStatus
        End With

        '* Refresh List
        d.RemoveParameters(False)
        ' The list is fetched after any save so the grid shows the stored names.
        d.AddParameter("@Entity", msEntity, 0, 0)
        d.AddParameter("@EntityKey", mlEntityKey, 0, 0)
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataSource = d.ExecuteDataView("sptAttributeGetListForGrid")
        PageList.DataBind()

        AddSecondButton()

        '* Add Fields
        AddField("Entity", msEntity)
        AddField("EntityKey", mlEntityKey)
        ' Posted back so ReadForm can read the key. After Insert it holds the new identity.
        AddField("AttributeKey", mlAttributeKey)

    End Sub


    '* Clear():
    '*  Reset the value of fields to ""
    '******
    Private Sub ClearForm()

        ' msEntity and mlEntityKey are kept, so a new record is added under the same entity.
        mlAttributeKey = 0
        msAttributeName = Nothing
        mlDisplayOrder = 0

    End Sub


    '***********************************************************************
    '* ReadForm():
    '*  Transfer FORM values into variables and object properties
    '***********************************************************************
    Private Sub ReadForm()

        'Set passback variables for the Save command button
        GetButton("Save", "CommandButton")

        'Record Identifiers 
        mlAttributeKey = u.OverrideBlank(Request.Form.Item("AttributeKey").ToString, 0L, "")
        ' AddMode, Entity and EntityKey all come from the posted form, not the query string.
        mbAddMode = u.OverrideBlank(Request.Form.Item("AddMode"), False, "")
        msEntity = u.OverrideBlank(Request.Form.Item("Entity"), "")
        mlEntityKey = u.OverrideBlank(Request.Form.Item("EntityKey"), 0L, "")

        'Editable fields
        msAttributeName = u.OverrideBlank(Request.Item("AttributeName"), "")

        '* Programmatic field readers
        mlDisplayOrder = u.OverrideBlank(Request.Form("DisplayOrder"), 0L, "")

    End Sub


    '***********************************************************************
    '* ValidateForm():
    '*  Check form values for consistency and additional requirements.
    '***********************************************************************
    Private Function ValidateForm() As Boolean

        u.Required(msAttributeName, "An Attribute Name is required")

        ' The result rests on u.ErrorCount, so any error already in u also fails validation.
        If u.ErrorCount > 0 Then Return False

        Return True

    End Function


    '***********************************************************************
    '* Cancel():
    '*  Do the Cancel command function
    '***********************************************************************
    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub

    '***********************************************************************
    '* GetData():
    '*  Get one record
    '***********************************************************************
    Private Sub GetData()

        d.RemoveParameters(False)
        ' The key goes out as SQL int, so it must fit in Int32.
        d.AddParameter("@AttributeKey", SqlDbType.Int, 16, mlAttributeKey, 0, 0)
        row = d.ExecuteDataRow("sptAttributeGet")
        ' When no row comes back, ClearForm sets the key to 0 but leaves mbAddMode as it was, and
        ' the errors from d are shown.
        If d.Populated Then

            '* Do NOT want the mbaddmode to change because of other time
            '* changeing getdata procedures are ran (such as on a provision).
            '* This is the entire reason also why populate form is not standard
            '* it only does the populating of the form but not any other
            '* vbfalse settings.  
            mlAttributeKey = u.OverrideNull(row("AttributeKey"), 0L)
            ' Entity and EntityKey are reloaded from the stored row, replacing the values read
            ' from the query string or form.
            msEntity = u.OverrideNull(row("Entity"), "")
            mlEntityKey = u.OverrideNull(row("EntityKey"), 0L)
            msAttributeName = u.OverrideNull(row("AttributeName"), "")
        Else
            ClearForm()
            msErrors = d.ErrorsHTML()
        End If

    End Sub


    '* Update():
    '*  Save modified data record
    '*  Validate
    '*  Update
    '******
    Private Sub Update()
        If ValidateForm() Then

            d.RemoveParameters(False)
            d.AddParameter("@AttributeKey", SqlDbType.Int, 16, u.DBValue(mlAttributeKey), 0, 0)
            d.AddParameter("@AttributeName", SqlDbType.VarChar, 200, u.DBValue(msAttributeName), 0, 0)
            d.ExecNonQuery("sptAttributeUpdate")
            ' Only -1 gets a message. Any other negative value leaves no error and no status.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        u.ErrorAdd("This value could not be updated")
                End Select
            Else
                '* Set the addmode false because the insert record is complete
                mbAddMode = False
                ' Shown through ctlFormButtons.StatusMsg later in Page_Load.
                msStatus = "(Updated)"

                '* Refresh Variables with current db values
                GetData()
            End If
        End If
    End Sub


    '* Insert():
    '*  Insert new data record
    '*  Validate
    '*  Insert
    '*  Set New Key
    '******
    Private Sub Insert()
        If ValidateForm() Then

            d.RemoveParameters(False)
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(msEntity), 0, 0)
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(mlEntityKey), 0, 0)
            d.AddParameter("@AttributeName", SqlDbType.VarChar, 200, u.DBValue(msAttributeName), 0, 0)
            ' Receives the key of the new row. It is read only after a non-negative return value.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptAttributeInsert")
            ' Unlike Update, the return value is read only when d reported no errors.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            u.ErrorAdd("This value could not be added")
                    End Select
                    ' Stays in add mode so the next Save tries the insert again.
                    mbAddMode = True
                Else
                    '* Retrieve the new key
                    mlAttributeKey = d.GetParameterValue("@oIdentity")
                    ViewState("AttributeKey") = mlAttributeKey

                    '* Set the addmode false because the insert record is complete
                    mbAddMode = False
                    msStatus = "(Added)"

                    '* Refresh Variables with current db values
                    GetData()
                End If
            End If
        End If
    End Sub


    '* Delete():
    '*  Delete a data record confirmed by the user
    '******
    Private Sub Delete()

        d.RemoveParameters(False)
        d.AddParameter("@AttributeKey", SqlDbType.Int, 16, mlAttributeKey, 0, 0)
        d.ExecNonQuery("sptAttributeDelete")
        ' On success the redirect ends the request. On failure the form stays on the current
        ' record.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        u.ErrorAdd("This value could not be deleted")
                End Select
                mbAddMode = False
            Else

                '* Full success
                '* Redirect to New Page
                Response.Redirect(msListingPage)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same markup as on attribute.aspx. Up and Down link to attribute.aspx, which performs the
    ''' move, so a move leaves this page.
    ''' </summary>
    Protected Function FormatAttribute(ByVal row As DataRowView) As String

        '* Move
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey") & "&Action=Up", False) & """><img src=""../images/" & mlTheme & "/up.gif"" border=""0"" align=""absmiddle""></a>"
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey") & "&Action=Down", False) & """><img src=""../images/" & mlTheme & "/dn.gif"" border=""0"" align=""absmiddle""></a>"

        '* Edit
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute_detail.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey"), False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0"" align=""absmiddle""></a>"
        FormatAttribute &= "<a href=""" & u.BuildLink("attribute_value_detail.aspx", "Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey"), False) & """><img src=""../images/" & mlTheme & "/icon_plus.gif"" border=""0"" align=""absmiddle""></a>"

        '* Field
        FormatAttribute &= "&nbsp;&nbsp;"
        FormatAttribute &= System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("AttributeName")))

    End Function

    ''' <summary>
    ''' Same as on attribute.aspx: rows without a value render an empty cell.
    ''' </summary>
    Protected Function FormatValue(ByVal row As DataRowView) As String

        FormatValue = ""

        '* Value
        If u.OverrideNull(row("AttributeValue")).Length > 0 Then
            FormatValue = "<a href=""" & u.BuildLink("attribute_value_detail.aspx", "AttributeValueKey=" & row("AttributeValueKey") & "&Entity=" & row("Entity") & "&EntityKey=" & row("EntityKey") & "&AttributeKey=" & row("AttributeKey"), False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif""  border=""0"" align=""absmiddle""></a>"
            FormatValue &= "&nbsp;&nbsp;"
            FormatValue &= System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("AttributeValue")))
        End If

    End Function

End Class
End Namespace
