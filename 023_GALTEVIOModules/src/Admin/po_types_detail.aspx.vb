' Edit page for one purchase order type record. On first load the PurchaseOrderTypeKey query value
' decides the mode: 0 clears the form for adding, and any other key loads the row through GetData.
' On postback, ReadForm rebuilds the fields from the posted form and msCommandButton picks Insert,
' Update, Cancel, Delete or New. A Save that succeeds reloads the fields from the database, so the
' page shows what was stored. Between requests the only state kept is the AddMode and
' PurchaseOrderTypeKey hidden fields, which are written at the end of Page_Load and read back by
' ReadForm.
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace Admin
    ''' <summary>
    ''' The page's state lives in protected fields that are filled from the query string, the posted
    ''' form or a database row, and then rendered; the markup can read them because it derives from
    ''' this class.
    ''' </summary>
    Public Class po_types_detail
        Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' A key of 0 means the record has not been stored yet; Insert replaces it with the
        ''' identity that the insert procedure returns.
        ''' </summary>
        Protected mlPurchaseOrderTypeKey As Long
        Protected msPurchaseOrderTypeName As String
        Protected msDescription As String
        Protected mlHeaderFieldSetKey As Long
        Protected mlDetailFieldSetKey As Long
        Protected mlHeaderTextKey As Long
        Protected mlFooterTextKey As Long
        ''' <summary>
        ''' New forms default to 1, but a postback that carries no Active value reads as 0.
        ''' </summary>
        Protected miActive As Short

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            '
            ' CODEGEN: This method call is required by the Web Form Designer
            ' Do not modify it using the code editor.
            '
            InitializeComponent()
        End Sub

#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

#End Region

        ''' <summary>
        ''' The order matters: msListingPage has to be set before the command switch, because Cancel
        ''' and Delete redirect to it, and the hidden fields are added last so that they carry the
        ''' mode and key after any command has run.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            'Put user code to initialize the page here

            'Initialize page. This always goes first in Load event.
            InitPage("adminsetup_purchasing")

            'Set the focus on the specified ID
            SetFocus("PurchaseOrderTypeName")

            'Make sure you fill in "newpage" with your page name
            msListingPage = "po_types.aspx"

            '--- Page Load ---
            If Not IsPostBack Then
                '### First time form is loaded, do the following
                mlPurchaseOrderTypeKey = u.OverrideBlank(QS("PurchaseOrderTypeKey", False), 0, "")

                'Set Add Mode and Clear Form
                If mlPurchaseOrderTypeKey = 0 Then
                    ' ClearForm also sets the key back to 0, which keeps it consistent with add
                    ' mode.
                    ClearForm()
                    mbAddMode = True
                Else
                    'Load the data from the DB into the form
                    GetData()
                    mbAddMode = False
                End If

                '--End First Time Load--
            Else
                '### On Every PostBack/Refresh, do the following

                'Read values from form fields
                ReadForm()

                '--Begin: Handle Commands ---
                Select Case msCommandButton
                    ' mbAddMode comes from the AddMode hidden field that ReadForm has just read,
                    ' so the mode rendered on the previous response decides between insert and
                    ' update.
                    Case "Save"

                        If mbAddMode Then
                            Insert()
                        Else
                            Update()
                        End If

                    Case "New"
                        'Clear form and start again.
                        ClearForm()
                        ' The key is already 0 after ClearForm, so the next Save inserts a new
                        ' record.
                        mbAddMode = True

                    Case "Cancel"
                        Cancel()
                    Case "Delete"
                        Delete()
                    ' Any command value not matched above, such as one the buttons control adds,
                    ' runs Update, which still validates before writing.
                    Case Else
                        Update()

                End Select
                '--End: Handle Commands---
            End If

            '   -- Page Framework -- 

            With ctlFormTabs
                .Theme = mlTheme
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
                'Setup Bread Crumb Trail
                .AddCrumb("Purchase Order Types", "po_types.aspx")
                .AddCrumb("Edit Purchase Order Type", "")
            End With

            With ctlFormButtons
                ' This is called after the command has been handled, so a successful insert
                ' already shows the edit-mode buttons.
                .AddStandardButtons(mbAddMode, False) 'Udpate Buttons based on Add/Edit/Delete
                .StatusMsg = msStatus 'Show any status information in message bar
            End With
            AddSecondButton()

            'Add Page Variables
            AddField("AddMode", mbAddMode)
            ' ReadForm reads this value back on the next postback, so after an insert it carries
            ' the new identity and later saves update that record.
            AddField("PurchaseOrderTypeKey", mlPurchaseOrderTypeKey)
        End Sub

        Private Sub ClearForm()
            mlPurchaseOrderTypeKey = 0
            msPurchaseOrderTypeName = Nothing
            msDescription = Nothing
            ' Assigning Nothing to a Long stores 0, the same value ReadForm uses for an empty
            ' selection.
            mlHeaderFieldSetKey = Nothing
            mlDetailFieldSetKey = Nothing
            mlHeaderTextKey = Nothing
            mlFooterTextKey = Nothing
            miActive = 1 'default active to yes
        End Sub

        ''' <summary>
        ''' The key and the AddMode flag are read only from Request.Form, while the other values use
        ''' Request, which also looks in the query string and cookies. Blank numeric inputs become
        ''' 0.
        ''' </summary>
        Private Sub ReadForm()
            'Get Command Button
            GetButton("Save", "CommandButton")

            mlPurchaseOrderTypeKey = u.OverrideBlank(Request.Form("PurchaseOrderTypeKey"), 0, "")
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

            msPurchaseOrderTypeName = u.OverrideBlank(Request("PurchaseOrderTypeName"), "")
            msDescription = u.OverrideBlank(Request("Description"), "")
            mlHeaderFieldSetKey = u.OverrideBlank(Request("HeaderFieldSetKey"), 0, "")
            mlDetailFieldSetKey = u.OverrideBlank(Request("DetailFieldSetKey"), 0, "")
            mlHeaderTextKey = u.OverrideBlank(Request("StandardHeaderTextKey"), 0, "")
            mlFooterTextKey = u.OverrideBlank(Request("StandardFooterTextKey"), 0, "")
            ' CShort throws if the posted Active value is not a number in Short range.
            miActive = CShort(u.OverrideBlank(Request("Active"), 0, ""))

        End Sub

        ''' <summary>
        ''' Only the name is checked. The result depends on u.ErrorCount after that check, so it is
        ''' False whenever that count is above zero.
        ''' </summary>
        Private Function ValidateForm() As Boolean
            u.Required(msPurchaseOrderTypeName, "A Name is required")

            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' This relies on msListingPage, which Page_Load sets before commands run.
        ''' </summary>
        Private Sub Cancel()
            Response.Redirect(msListingPage)
        End Sub

        ''' <summary>
        ''' When no row comes back, the form is cleared, which also sets the key to 0, and the data
        ''' layer's errors are copied into msErrors for display.
        ''' </summary>
        Private Sub GetData()

            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)

            row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
            If d.Populated Then
                msPurchaseOrderTypeName = u.OverrideNull(row("PurchaseOrderTypeName"), "")
                msDescription = u.OverrideNull(row("Description"), "")
                mlHeaderFieldSetKey = u.OverrideNull(row("HeaderFieldSetKey"), 0)
                mlDetailFieldSetKey = u.OverrideNull(row("DetailFieldSetKey"), 0)
                mlHeaderTextKey = u.OverrideNull(row("StandardHeaderTextKey"), 0)
                mlFooterTextKey = u.OverrideNull(row("StandardFooterTextKey"), 0)
                ' Null columns become "" or 0, the same empty values that ReadForm produces.
                miActive = u.OverrideNull(row("Active"), 0)
            Else
                ClearForm()
                msErrors = d.ErrorsHTML()

            End If

        End Sub

        ''' <summary>
        ''' A return value of -1 adds a message. Other negative values add none and leave the fields
        ''' as posted. Zero or above reloads the record and refreshes the listing.
        ''' </summary>
        Private Sub Update()
            If ValidateForm() Then

                d.RemoveParameters(False)

                ' Each key goes through u.DBValue before it is sent, just as in Insert.
                d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderTypeKey), 0, 0)
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey), 0, 0)
                d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, 200, u.DBValue(msPurchaseOrderTypeName), 0, 0)
                d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(msDescription), 0, 0)
                d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlHeaderFieldSetKey), 0, 0)
                d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlDetailFieldSetKey), 0, 0)
                d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey), 0, 0)
                d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey), 0, 0)
                'The fields below are no longer used, but they are required for the stored procedures
                d.AddParameter("@MarkupType", SqlDbType.SmallInt, 16, 0, 0, 0)
                ' These fixed values must stay in step with the parameter list that the update
                ' procedure expects.
                d.AddParameter("@SubjectLabel", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@QtyLabel", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate1Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate2Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate3Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate4Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate5Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate6Label", SqlDbType.VarChar, 50, "", 0, 0)

                ' Active is sent as it is, without u.DBValue.
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive, 0, 0)

                d.ExecNonQuery("sptPurchaseOrderTypeUpdate")

                ' The return value is checked here without first looking at d.ErrorCount, unlike
                ' Insert and Delete.
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value can not be updated")
                    End If
                Else
                    'update succeeded
                    mbAddMode = False
                    msStatus = "(Updated)"

                    ' refresh grid:
                    GetData()
                    AddRefreshListScript(LIST_PurchaseOrderType)
                End If
            End If
        End Sub

        Private Sub Insert()
            If ValidateForm() Then
                d.RemoveParameters(False)

                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(s.CompanyKey), 0, 0)
                d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, 200, u.DBValue(msPurchaseOrderTypeName), 0, 0)
                d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(msDescription), 0, 0)
                d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlHeaderFieldSetKey), 0, 0)
                d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, 16, u.DBValue(mlDetailFieldSetKey), 0, 0)
                d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey), 0, 0)
                d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey), 0, 0)

                'The fields below are no longer used, but they are required for the stored procedures
                d.AddParameter("@MarkupType", SqlDbType.SmallInt, 16, 0, 0, 0)
                ' These fixed values must stay in step with the parameter list that the insert
                ' procedure expects.
                d.AddParameter("@SubjectLabel", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@QtyLabel", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate1Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate2Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate3Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate4Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate5Label", SqlDbType.VarChar, 50, "", 0, 0)
                d.AddParameter("@UserDate6Label", SqlDbType.VarChar, 50, "", 0, 0)

                d.AddParameter("@Active", SqlDbType.TinyInt, 16, miActive, 0, 0)
                ' The new row's key comes back in this parameter and is read after a successful
                ' execute.
                d.AddIdentity("@oIdentity")

                d.ExecNonQuery("sptPurchaseOrderTypeInsert")

                If d.ErrorCount = 0 Then

                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            AppendError("This value can not be inserted")
                        End If
                        ' The page stays in add mode, so the next Save tries an insert again
                        ' instead of updating a missing record.
                        mbAddMode = True
                    Else
                        'insert successful

                        'Put back in edit mode.
                        mlPurchaseOrderTypeKey = d.GetParameterValue("@oIdentity")
                        mbAddMode = False
                        msStatus = "(Added)"
                        ' GetData runs with the new key that was just read, so the form shows the
                        ' stored row.
                        GetData()
                        AddRefreshListScript(LIST_PurchaseOrderType)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Nothing is validated before deleting. A return of -1 means purchase orders use this type
        ''' and -2 means quotes do; either way the page stays put with a message. Any other result
        ''' redirects to the listing.
        ''' </summary>
        Private Sub Delete()
            'Delete Row from Table here.

            d.RemoveParameters(False)

            d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderTypeKey), 0, 0)
            d.ExecNonQuery("sptPurchaseOrderTypeDelete")

            If d.ErrorCount = 0 Then
                If d.ReturnValue = -1 Then
                    AppendError("This PO Type can not be deleted because there are POs of this type")
                ElseIf d.ReturnValue = -2 Then
                    AppendError("This PO Type can not be deleted because there are quotes of this type")
                Else
                    AddRefreshListScript(LIST_PurchaseOrderType)
                    ' Response.Redirect ends the response, so the rest of Page_Load does not run
                    ' after a delete.
                    Response.Redirect(msListingPage)
                End If
            End If
        End Sub

        ''' <summary>
        ''' This returns dropdown HTML for the company's field sets of the given associated entity,
        ''' led by a "None" option, with SetKey marked as selected.
        ''' </summary>
        Protected Function FieldSetDD(AssociatedEntity As String, SetKey As Long) As String
            d.RemoveParameters(False)
            d.AddParameter("@OwnerEntityKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, AssociatedEntity, 0, 0)

            FieldSetDD = u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetGetList"), "FieldSetName", "FieldSetKey", "None"), SetKey)
        End Function

        Protected Function StandardTextDD(sTextType As String, SetKey As Long) As String
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@Type", SqlDbType.VarChar, 50, sTextType, 0, 0)
            d.AddParameter("@StandardTextKey", SetKey, 0, 0)

            StandardTextDD = u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptStandardTextGetDD"), "TextName", "StandardTextKey", "", ""), SetKey)
        End Function
    End Class
End Namespace
