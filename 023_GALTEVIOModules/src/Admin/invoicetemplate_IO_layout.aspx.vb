' Edits the insertion-order layout of one invoice template: five grouping levels with subtotal
' settings, seven display columns with widths, a hide-details flag and a group-by-order flag. On
' first load the key comes from the query string and GetData fills the page fields from
' sptInvoiceTemplateGet. On post-back ReadForm refills the fields from the posted form, and Update
' validates them, saves them through sptInvoiceTemplateUpdateIO and then reloads them. The page
' fields are the shared state: the GroupByDD and ColNameDD functions read them to mark the current
' choices when the markup renders.
Imports GALTEVIO.Framework.Controls

Namespace Admin
Public Class invoicetemplate_IO_layout
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Key of the template being edited; it is written to the InvoiceTemplateKey hidden field and
    ''' ReadForm takes it back from the posted form on each post-back.
    ''' </summary>
    Protected mlInvoiceTemplateKey As Long
    Protected msTemplateName As String
    ''' <summary>
    ''' Grouping level choices, the option values 1 to 7 from the GroupByDD lists, or 0 for no
    ''' grouping; ValidateForm rejects the same nonzero value at two levels.
    ''' </summary>
    Protected miGroupBy1 As Integer
    Protected miGroupBy2 As Integer
    Protected miGroupBy3 As Integer
    Protected miGroupBy4 As Integer
    Protected miGroupBy5 As Integer
    ''' <summary>
    ''' Subtotal settings for the matching grouping level; Update sends them as TinyInt, so a stored
    ''' value must fit 0 to 255.
    ''' </summary>
    Protected miSubTotal1 As Integer
    Protected miSubTotal2 As Integer
    Protected miSubTotal3 As Integer
    Protected miSubTotal4 As Integer
    Protected miSubTotal5 As Integer
    ''' <summary>
    ''' Column field names chosen through ColNameDD; an empty name is the Don't Show choice, and it
    ''' also turns off the width check for that column.
    ''' </summary>
    Protected msColName1 As String
    Protected msColName2 As String
    Protected msColName3 As String
    Protected msColName4 As String
    Protected msColName5 As String
    Protected msColName6 As String
    Protected msColName7 As String
    ''' <summary>
    ''' Column widths; ValidateForm keeps shown columns between 0 and 10, and Update sends them as
    ''' Decimal with precision 9 and scale 3.
    ''' </summary>
    Protected mdColWidth1 As Double
    Protected mdColWidth2 As Double
    Protected mdColWidth3 As Double
    Protected mdColWidth4 As Double
    Protected mdColWidth5 As Double
    Protected mdColWidth6 As Double
    Protected mdColWidth7 As Double
    ''' <summary>
    ''' A value of 1 makes ValidateForm require at least one grouping level.
    ''' </summary>
    Protected miIOHideDetails As Integer
    ''' <summary>
    ''' Nonzero removes the Ad#/Caption choice from the column lists built by ColNameDD.
    ''' </summary>
    Protected miGroupByOrder As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Loading or saving happens first, and only then are the crumbs, tabs, buttons and hidden
    ''' fields built, so they use the field values left after the load or save.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sCommand As String

        InitPage("adminsetup_billing", "")
        SetFocus("GroupBy1")
        ' Set before the post-back branch because Cancel redirects here; Response.Redirect with
        ' one argument ends the response, so nothing below runs after Cancel.
        msListingPage = "invoicetemplate.aspx"

        If Not IsPostBack Then
            ' First visit: the key comes from the query string, with 0 passed as the fallback.
            mlInvoiceTemplateKey = u.OverrideBlank(QS("InvoiceTemplateKey", False), 0L, "")
            GetData()
            mbAddMode = False
        Else
            ' The posted values replace the fields before any save, so when validation fails the
            ' page shows what the user entered, along with the errors.
            ReadForm()
            sCommand = msCommandButton
            Select Case sCommand
                Case "Save"
                    Update()
                Case "Cancel"
                    Cancel()
                ' Any command other than Save or Cancel is also treated as a save.
                Case Else
                    Update()
            End Select
        End If

        ' Runs after the save branch and repeats the template query, so the crumb uses the name
        ' stored for the current key.
        GetTemplateName()

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = CCSection.Admin
            .AddCrumb("Invoice Layouts", msListingPage)
            .AddCrumb("Edit Invoice Layout: " + msTemplateName, "")
            ' The other tabs link to sibling pages with the same key; this page is the selected
            ' Insertion Orders tab.
            .AddTab("Options", u.BuildLink("invoicetemplate_detail.aspx", "InvoiceTemplateKey=" + CStr(mlInvoiceTemplateKey), False), 80, False)
            If Not mbAddMode Then
                .AddTab("Layout", u.BuildLink("invoicetemplate_layout.aspx", "InvoiceTemplateKey=" + CStr(mlInvoiceTemplateKey), False), 80, False)
                .AddTab("Broadcast Orders", u.BuildLink("invoicetemplate_BC_layout.aspx", "InvoiceTemplateKey=" + CStr(mlInvoiceTemplateKey), False), 80, False)
                .AddSelectedTab("Insertion Orders", 80)
                .AddTab("Logo", u.BuildLink("invoicetemplate_logo.aspx", "InvoiceTemplateKey=" + CStr(mlInvoiceTemplateKey), False), 80, False)
            End If
        End With

        With ctlFormButtons
            .AddButton(" Save ")
            .AddButton("Cancel")
            .StatusMsg = msStatus
        End With
        AddSecondButton()

        ' Hidden fields that ReadForm reads back on the next post-back; without them ReadForm
        ' would find no key or add mode to restore.
        AddField("AddMode", CStr(mbAddMode))
        AddField("InvoiceTemplateKey", CStr(mlInvoiceTemplateKey))
    End Sub

    ''' <summary>
    ''' Refills every page field from the posted form. The No Grouping option posts an empty value,
    ''' and each group read passes 0, the value the rest of the page treats as no grouping.
    ''' </summary>
    Private Sub ReadForm()
        GetButton("Save", "CommandButton")

        mlInvoiceTemplateKey = u.OverrideBlank(Request.Form("InvoiceTemplateKey"), 0L, "")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")

        miGroupBy1 = u.OverrideBlank(Request.Form("GroupBy1"), 0L, "")
        miGroupBy2 = u.OverrideBlank(Request.Form("GroupBy2"), 0L, "")
        miGroupBy3 = u.OverrideBlank(Request.Form("GroupBy3"), 0L, "")
        miGroupBy4 = u.OverrideBlank(Request.Form("GroupBy4"), 0L, "")
        miGroupBy5 = u.OverrideBlank(Request.Form("GroupBy5"), 0L, "")
        miSubTotal1 = u.OverrideBlank(Request.Form("SubTotal1"), 0L, "")
        miSubTotal2 = u.OverrideBlank(Request.Form("SubTotal2"), 0L, "")
        miSubTotal3 = u.OverrideBlank(Request.Form("SubTotal3"), 0L, "")
        miSubTotal4 = u.OverrideBlank(Request.Form("SubTotal4"), 0L, "")
        miSubTotal5 = u.OverrideBlank(Request.Form("SubTotal5"), 0L, "")

        ' Column names are read through Request.Item, which also searches the query string and
        ' cookies, while widths come from Request.Form only.
        msColName1 = u.OverrideBlank(Request.Item("ColName1"), "")
        ' Width reads also pass a message for non-numeric input along with the 0.0 fallback.
        mdColWidth1 = u.OverrideBlank(Request.Form("ColWidth1"), 0.0#, "Not all dimesions are numeric", 1S)

        msColName2 = u.OverrideBlank(Request.Item("ColName2"), "")
        mdColWidth2 = u.OverrideBlank(Request.Form("ColWidth2"), 0.0#, "Not all dimesions are numeric", 1S)

        msColName3 = u.OverrideBlank(Request.Item("ColName3"), "")
        mdColWidth3 = u.OverrideBlank(Request.Form("ColWidth3"), 0.0#, "Not all dimesions are numeric", 1S)

        msColName4 = u.OverrideBlank(Request.Item("ColName4"), "")
        mdColWidth4 = u.OverrideBlank(Request.Form("ColWidth4"), 0.0#, "Not all dimesions are numeric", 1S)

        msColName5 = u.OverrideBlank(Request.Item("ColName5"), "")
        mdColWidth5 = u.OverrideBlank(Request.Form("ColWidth5"), 0.0#, "Not all dimesions are numeric", 1S)

        msColName6 = u.OverrideBlank(Request.Item("ColName6"), "")
        mdColWidth6 = u.OverrideBlank(Request.Form("ColWidth6"), 0.0#, "Not all dimesions are numeric", 1S)

        msColName7 = u.OverrideBlank(Request.Item("ColName7"), "")
        mdColWidth7 = u.OverrideBlank(Request.Form("ColWidth7"), 0.0#, "Not all dimesions are numeric", 1S)
        miIOHideDetails = u.OverrideBlank(Request.Form("IOHideDetails"), 0L, "")
        miGroupByOrder = u.OverrideBlank(Request.Form("GroupByOrder"), 0L, "")
    End Sub

    ''' <summary>
    ''' Runs every rule so several errors can show at once, then returns False when u.ErrorCount is
    ''' above zero; Update saves nothing in that case.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        ' Holds the nonzero grouping values seen so far, each stored as both key and value.
        ' Example: levels 2, 0, 2, 0, 0 give an error for Grouping 3 only, and because zeros are
        ' skipped, several No Grouping levels are allowed.
        Dim oHash As New Hashtable()

        ' Level 1 has nothing to clash with, so it is added without a check.
        If miGroupBy1 > 0 Then
            oHash.Add(miGroupBy1, miGroupBy1)
        End If
        If miGroupBy2 > 0 Then
            ' The check must come before Add, because adding a key that is already present throws
            ' ArgumentException.
            If oHash.ContainsValue(miGroupBy2) Then
                AppendError("Invalid grouping, Grouping 2 is a duplicate of another level")
            Else
                oHash.Add(miGroupBy2, miGroupBy2)
            End If
        End If
        If miGroupBy3 > 0 Then
            If oHash.ContainsValue(miGroupBy3) Then
                AppendError("Invalid grouping, Grouping 3 is a duplicate of another level")
            Else
                oHash.Add(miGroupBy3, miGroupBy3)
            End If
        End If
        If miGroupBy4 > 0 Then
            If oHash.ContainsValue(miGroupBy4) Then
                AppendError("Invalid grouping, Grouping 4 is a duplicate of another level")
            Else
                oHash.Add(miGroupBy4, miGroupBy4)
            End If
        End If
        If miGroupBy5 > 0 Then
            If oHash.ContainsValue(miGroupBy5) Then
                AppendError("Invalid grouping, Grouping 5 is a duplicate of another level")
            Else
                oHash.Add(miGroupBy5, miGroupBy5)
            End If
        End If

        ' A sum of 0 means every level is No Grouping when no level is negative; for example,
        ' levels 0, 0, 3, 0, 0 sum to 3 and pass.
        If miIOHideDetails = 1 And (miGroupBy1 + miGroupBy2 + miGroupBy3 + miGroupBy4 + miGroupBy5) = 0 Then
            AppendError("At least one group must be selected when you choose to hide details")
        End If

        ' Widths are checked only for shown columns, and 0 and 10 themselves pass; a Don't Show
        ' column may keep any width.
        If msColName1.Length > 0 And (mdColWidth1 < 0 Or mdColWidth1 > 10) Then
            AppendError("Column width 1 must be between 0 and 10")
        End If

        If msColName2.Length > 0 And (mdColWidth2 < 0 Or mdColWidth2 > 10) Then
            AppendError("Column width 2 must be between 0 and 10")
        End If

        If msColName3.Length > 0 And (mdColWidth3 < 0 Or mdColWidth3 > 10) Then
            AppendError("Column width 3 must be between 0 and 10")
        End If

        If msColName4.Length > 0 And (mdColWidth4 < 0 Or mdColWidth4 > 10) Then
            AppendError("Column width 4 must be between 0 and 10")
        End If

        If msColName5.Length > 0 And (mdColWidth5 < 0 Or mdColWidth5 > 10) Then
            AppendError("Column width 5 must be between 0 and 10")
        End If

        If msColName6.Length > 0 And (mdColWidth6 < 0 Or mdColWidth6 > 10) Then
            AppendError("Column width 6 must be between 0 and 10")
        End If

        If msColName7.Length > 0 And (mdColWidth7 < 0 Or mdColWidth7 > 10) Then
            AppendError("Column width 7 must be between 0 and 10")
        End If

        If u.ErrorCount > 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Leaves without saving, so the posted changes are discarded.
    ''' </summary>
    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Fills the fields from the template row, passing defaults of 0 or empty text to
    ''' u.OverrideNull, except for widths, which get 1.0. If no row comes back, the fields are left
    ''' as they were and the data errors go to msErrors.
    ''' </summary>
    Private Sub GetData()
        ' GetData, Update and GetTemplateName all run on d in one post-back, so each one clears
        ' the parameters left by the previous call first.
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0S, 0S)
        row = d.ExecuteDataRow("sptInvoiceTemplateGet")

        If d.Populated Then
            miGroupBy1 = u.OverrideNull(row("IOGroup1"), 0L)
            miGroupBy2 = u.OverrideNull(row("IOGroup2"), 0L)
            miGroupBy3 = u.OverrideNull(row("IOGroup3"), 0L)
            miGroupBy4 = u.OverrideNull(row("IOGroup4"), 0L)
            miGroupBy5 = u.OverrideNull(row("IOGroup5"), 0L)
            miSubTotal1 = u.OverrideNull(row("IOTotal1"), 0L)
            miSubTotal2 = u.OverrideNull(row("IOTotal2"), 0L)
            miSubTotal3 = u.OverrideNull(row("IOTotal3"), 0L)
            miSubTotal4 = u.OverrideNull(row("IOTotal4"), 0L)
            miSubTotal5 = u.OverrideNull(row("IOTotal5"), 0L)
            miIOHideDetails = u.OverrideNull(row("IOHideDetails"), 0L)

            msColName1 = u.OverrideNull(row("IOCol1"), "")
            msColName2 = u.OverrideNull(row("IOCol2"), "")
            msColName3 = u.OverrideNull(row("IOCol3"), "")
            msColName4 = u.OverrideNull(row("IOCol4"), "")
            msColName5 = u.OverrideNull(row("IOCol5"), "")
            msColName6 = u.OverrideNull(row("IOCol6"), "")
            msColName7 = u.OverrideNull(row("IOCol7"), "")

            mdColWidth1 = u.OverrideNull(row("IOColWidth1"), 1.0#, 2S)
            mdColWidth2 = u.OverrideNull(row("IOColWidth2"), 1.0#, 2S)
            mdColWidth3 = u.OverrideNull(row("IOColWidth3"), 1.0#, 2S)
            mdColWidth4 = u.OverrideNull(row("IOColWidth4"), 1.0#, 2S)
            mdColWidth5 = u.OverrideNull(row("IOColWidth5"), 1.0#, 2S)
            mdColWidth6 = u.OverrideNull(row("IOColWidth6"), 1.0#, 2S)
            mdColWidth7 = u.OverrideNull(row("IOColWidth7"), 1.0#, 2S)

            miGroupByOrder = u.OverrideNull(row("IOGroupByOrder"), 0L)
        Else
            msErrors = d.ErrorsHTML()
        End If
    End Sub

    ''' <summary>
    ''' Saves only when ValidateForm passes; otherwise nothing is sent, and the posted values stay
    ''' in the fields for redisplay.
    ''' </summary>
    Private Sub Update()
        If ValidateForm() Then

            d.RemoveParameters(False)

            ' Key and grouping levels are Int, subtotals and both flags are TinyInt, and column
            ' names are VarChar(60).
            d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0S, 0S)

            d.AddParameter("@IOGroup1", SqlDbType.Int, 16, u.DBValue(miGroupBy1), 0S, 0S)
            d.AddParameter("@IOGroup2", SqlDbType.Int, 16, u.DBValue(miGroupBy2), 0S, 0S)
            d.AddParameter("@IOGroup3", SqlDbType.Int, 16, u.DBValue(miGroupBy3), 0S, 0S)
            d.AddParameter("@IOGroup4", SqlDbType.Int, 16, u.DBValue(miGroupBy4), 0S, 0S)
            d.AddParameter("@IOGroup5", SqlDbType.Int, 16, u.DBValue(miGroupBy5), 0S, 0S)
            d.AddParameter("@IOTotal1", SqlDbType.TinyInt, 16, u.DBValue(miSubTotal1), 0S, 0S)
            d.AddParameter("@IOTotal2", SqlDbType.TinyInt, 16, u.DBValue(miSubTotal2), 0S, 0S)
            d.AddParameter("@IOTotal3", SqlDbType.TinyInt, 16, u.DBValue(miSubTotal3), 0S, 0S)
            d.AddParameter("@IOTotal4", SqlDbType.TinyInt, 16, u.DBValue(miSubTotal4), 0S, 0S)
            d.AddParameter("@IOTotal5", SqlDbType.TinyInt, 16, u.DBValue(miSubTotal5), 0S, 0S)
            d.AddParameter("@IOHideDetails", SqlDbType.TinyInt, 16, u.DBValue(miIOHideDetails), 0S, 0S)
            d.AddParameter("@IOGroupByOrder", SqlDbType.TinyInt, 16, u.DBValue(miGroupByOrder), 0S, 0S)

            d.AddParameter("@IOCol1", SqlDbType.VarChar, 60, u.DBValue(msColName1), 0S, 0S)
            d.AddParameter("@IOCol2", SqlDbType.VarChar, 60, u.DBValue(msColName2), 0S, 0S)
            d.AddParameter("@IOCol3", SqlDbType.VarChar, 60, u.DBValue(msColName3), 0S, 0S)
            d.AddParameter("@IOCol4", SqlDbType.VarChar, 60, u.DBValue(msColName4), 0S, 0S)
            d.AddParameter("@IOCol5", SqlDbType.VarChar, 60, u.DBValue(msColName5), 0S, 0S)
            d.AddParameter("@IOCol6", SqlDbType.VarChar, 60, u.DBValue(msColName6), 0S, 0S)
            d.AddParameter("@IOCol7", SqlDbType.VarChar, 60, u.DBValue(msColName7), 0S, 0S)

            ' Precision 9 with scale 3 holds the full validated range; for example, 10 becomes
            ' 10.000.
            d.AddParameter("@IOColWidth1", SqlDbType.Decimal, 16, u.DBValue(mdColWidth1), 9S, 3S)
            d.AddParameter("@IOColWidth2", SqlDbType.Decimal, 16, u.DBValue(mdColWidth2), 9S, 3S)
            d.AddParameter("@IOColWidth3", SqlDbType.Decimal, 16, u.DBValue(mdColWidth3), 9S, 3S)
            d.AddParameter("@IOColWidth4", SqlDbType.Decimal, 16, u.DBValue(mdColWidth4), 9S, 3S)
            d.AddParameter("@IOColWidth5", SqlDbType.Decimal, 16, u.DBValue(mdColWidth5), 9S, 3S)
            d.AddParameter("@IOColWidth6", SqlDbType.Decimal, 16, u.DBValue(mdColWidth6), 9S, 3S)
            d.AddParameter("@IOColWidth7", SqlDbType.Decimal, 16, u.DBValue(mdColWidth7), 9S, 3S)

            d.ExecNonQuery("sptInvoiceTemplateUpdateIO")

            ' The procedure's return value decides the outcome. A negative value skips the success
            ' path, and -1 also adds a message for the user.
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then
                    AppendError("This value can not be updated")
                End If
            Else
                ' After a successful save the fields are reloaded, so the page shows what the
                ' database stored, not just what was posted.
                mbAddMode = False
                msStatus = "(Updated)"
                GetData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up only the template name for the crumb. For an unknown key msTemplateName stays
    ''' unset, and the crumb text ends right after the colon.
    ''' </summary>
    Private Sub GetTemplateName()
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0S, 0S)
        row = d.ExecuteDataRow("sptInvoiceTemplateGet")

        If d.Populated Then
            msTemplateName = u.OverrideNull(row("TemplateName"), "")
        End If
    End Sub

    ''' <summary>
    ''' Builds the options for grouping level 1 and passes the current level as text, so 3 becomes
    ''' "3", the Estimate option's value. ValidateForm compares these numbers and Update stores
    ''' them, so all five level lists have to keep the same values.
    ''' </summary>
    Function GroupByDD1() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
        "<option value='1'>Division</option>" & _
        "<option value='2'>Product</option>" & _
        "<option value='3'>Estimate</option>" & _
        "<option value='4'>Market</option>" & _
        "<option value='5'>Publication</option>" & _
        "<option value='6'>Vendor</option>" & _
        "<option value='7'>Item</option>", CStr(miGroupBy1))
    End Function

    ''' <summary>
    ''' Same list as GroupByDD1, marked with the level 2 value.
    ''' </summary>
    Function GroupByDD2() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
        "<option value='1'>Division</option>" & _
        "<option value='2'>Product</option>" & _
        "<option value='3'>Estimate</option>" & _
        "<option value='4'>Market</option>" & _
        "<option value='5'>Publication</option>" & _
        "<option value='6'>Vendor</option>" & _
        "<option value='7'>Item</option>", CStr(miGroupBy2))

    End Function

    ''' <summary>
    ''' Same list as GroupByDD1, marked with the level 3 value.
    ''' </summary>
    Function GroupByDD3() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
         "<option value='1'>Division</option>" & _
         "<option value='2'>Product</option>" & _
         "<option value='3'>Estimate</option>" & _
         "<option value='4'>Market</option>" & _
         "<option value='5'>Publication</option>" & _
         "<option value='6'>Vendor</option>" & _
         "<option value='7'>Item</option>", CStr(miGroupBy3))

    End Function

    ''' <summary>
    ''' Same list as GroupByDD1, marked with the level 4 value.
    ''' </summary>
    Function GroupByDD4() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
         "<option value='1'>Division</option>" & _
         "<option value='2'>Product</option>" & _
         "<option value='3'>Estimate</option>" & _
         "<option value='4'>Market</option>" & _
         "<option value='5'>Publication</option>" & _
         "<option value='6'>Vendor</option>" & _
         "<option value='7'>Item</option>", CStr(miGroupBy4))

    End Function

    ''' <summary>
    ''' Same list as GroupByDD1, marked with the level 5 value.
    ''' </summary>
    Function GroupByDD5() As String
        Return u.DDSetSelected("<option value=''>No Grouping</option>" & _
         "<option value='1'>Division</option>" & _
         "<option value='2'>Product</option>" & _
         "<option value='3'>Estimate</option>" & _
         "<option value='4'>Market</option>" & _
         "<option value='5'>Publication</option>" & _
         "<option value='6'>Vendor</option>" & _
         "<option value='7'>Item</option>", CStr(miGroupBy5))

    End Function

    ''' <summary>
    ''' Builds the choices for column Col, from 1 to 7; any other number leaves the selection empty.
    ''' The option values are what gets saved as a column name, so a saved name with no matching
    ''' option here has nothing to select.
    ''' </summary>
    Protected Function ColNameDD(ByVal Col As Short) As String
        Dim result As String
        Dim sSelected As String = ""

        Select Case Col
            Case 1
                sSelected = msColName1
            Case 2
                sSelected = msColName2
            Case 3
                sSelected = msColName3
            Case 4
                sSelected = msColName4
            Case 5
                sSelected = msColName5
            Case 6
                sSelected = msColName6
            Case 7
                sSelected = msColName7
        End Select

        ' The empty value is the Don't Show choice, which matches the empty-name rule in
        ' ValidateForm.
        result = "<option value=''>Don't Show</option>"

        result += "<option value='PurchaseOrderNumber'>Order Number</option>"
        result += "<option value='EstimateName'>Estimate</option>"
        result += "<option value='StationID'>Publication</option>"
        result += "<option value='VendorID'>Vendor ID</option>"
        result += "<option value='VendorName'>Vendor Name</option>"
        result += "<option value='VendorNameID'>Vendor ID & Name</option>"
        result += "<option value='DetailOrderDate'>Insertion Date</option>"
        ' Ad#/Caption is offered only while miGroupByOrder is 0, a value filled by GetData or
        ' ReadForm before the page renders.
        If miGroupByOrder = 0 Then
            result += "<option value='ShortDescription'>Ad#/Caption</option>"
        End If
        result += "<option value='pAmountBilled'>Total Cost</option>"
        ' Each user date option appears only when the s.LangS text for its label key is non-empty,
        ' and that text becomes the option label; for example, if only MediaPrint2 has text,
        ' UserDate2 is the only extra option.
        If Len(s.LangS("MediaPrint1")) > 0 Then
            result = result & "<option value='UserDate1'>" & s.LangS("MediaPrint1") & "</option>"
        End If
        If Len(s.LangS("MediaPrint2")) > 0 Then
            result = result & "<option value='UserDate2'>" & s.LangS("MediaPrint2") & "</option>"
        End If
        If Len(s.LangS("MediaPrint3")) > 0 Then
            result = result & "<option value='UserDate3'>" & s.LangS("MediaPrint3") & "</option>"
        End If
        If Len(s.LangS("MediaPrint4")) > 0 Then
            result = result & "<option value='UserDate4'>" & s.LangS("MediaPrint4") & "</option>"
        End If
        If Len(s.LangS("MediaPrint5")) > 0 Then
            result = result & "<option value='UserDate5'>" & s.LangS("MediaPrint5") & "</option>"
        End If
        If Len(s.LangS("MediaPrint6")) > 0 Then
            result = result & "<option value='UserDate6'>" & s.LangS("MediaPrint6") & "</option>"
        End If

        ' The current column name for Col is passed as the value to select.
        Return u.DDSetSelected(result, sSelected)

    End Function

End Class
End Namespace
