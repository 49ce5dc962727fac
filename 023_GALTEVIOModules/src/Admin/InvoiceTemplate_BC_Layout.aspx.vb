' Edits the broadcast-order layout of one invoice template: up to five grouping levels, each with
' a subtotal setting, a hide-details flag, eight column choices with widths, and a group-by order
' setting. On a first request the template key comes from the query string and the fields are
' filled from sptInvoiceTemplateGet. On a postback the fields are read back from the form. Cancel
' then redirects to the listing page, and any other command validates, saves through
' sptInvoiceTemplateUpdateBC and reloads. The key and the add-mode flag travel between requests as
' hidden fields written at the end of Page_Load. The markup builds its dropdowns from GroupByDD1
' to GroupByDD5 and ColNameDD, passing the current field values as the selection.
Namespace Admin
''' <summary>
''' Every field is filled again on each request, from the database or from the posted form. Between
''' requests, values carry over only through the hidden fields and the form inputs.
''' </summary>
Public Class invoicetemplate_BC_layout
  Inherits GALTEVIO.Framework.Page

  Protected mlInvoiceTemplateKey As Long
  Protected msTemplateName As String

  ''' <summary>
  ''' Grouping level values are 0 for none or 1 to 7 as listed in the GroupByDD options.
  ''' ValidateForm rejects a nonzero value that repeats an earlier level.
  ''' </summary>
  Protected miGroupBy1 As Integer
  Protected miGroupBy2 As Integer
  Protected miGroupBy3 As Integer
  Protected miGroupBy4 As Integer
  Protected miGroupBy5 As Integer
  ''' <summary>
  ''' A value of 1 hides detail lines. ValidateForm allows this only when at least one grouping
  ''' level is set.
  ''' </summary>
  Protected miBCHideDetails As Integer

  ''' <summary>
  ''' Subtotal setting for the grouping level with the same number, saved as TinyInt.
  ''' </summary>
  Protected miSubTotal1 As Integer
  Protected miSubTotal2 As Integer
  Protected miSubTotal3 As Integer
  Protected miSubTotal4 As Integer
  Protected miSubTotal5 As Integer

  ''' <summary>
  ''' Column choices hold ColNameDD option values such as StationID or pQuantity. An empty name
  ''' means the column is not shown.
  ''' </summary>
  Protected msColName1 As String
  Protected msColName2 As String
  Protected msColName3 As String
  Protected msColName4 As String
  Protected msColName5 As String
  Protected msColName6 As String
  Protected msColName7 As String
  Protected msColName8 As String

  ''' <summary>
  ''' A width is range-checked, 0 through 10 inclusive, only for a column that has a name.
  ''' </summary>
  Protected mdColWidth1 As Double
  Protected mdColWidth2 As Double
  Protected mdColWidth3 As Double
  Protected mdColWidth4 As Double
  Protected mdColWidth5 As Double
  Protected mdColWidth6 As Double
  Protected mdColWidth7 As Double
  Protected mdColWidth8 As Double

  ''' <summary>
  ''' A value of 0 adds Program, Days, Time and Length to the column choices in ColNameDD; any other
  ''' value leaves them out.
  ''' </summary>
  Protected miGroupByOrder As Integer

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("adminsetup_billing", "")
    SetFocus("GroupBy1")

    ' Set before the postback branch because Cancel redirects here and the crumb links here.
    msListingPage = "invoicetemplate.aspx"

    ' On the first request the fields come from the database. On a postback they come from the
    ' form, and the layout is saved before the page is drawn unless the command is Cancel.
    If Not IsPostBack Then
      ' The key is taken from the query string only here. Later requests read it back from the
      ' hidden field written at the end of this method.
      mlInvoiceTemplateKey = u.OverrideBlank(QS("InvoiceTemplateKey", False), 0L, "")
      GetData()
      mbAddMode = False

    Else
      ReadForm()

      ' Only Cancel skips saving. Save and any other command value, including an empty one, go
      ' through Update.
      Select Case msCommandButton
        Case "Save"
          Update()
        Case "Cancel"
          Cancel()
        Case Else
          Update()
      End Select

    End If

    ' Runs on every request, after any save, using the key from either source. If no row comes
    ' back the name stays unset, and since & treats Nothing as empty, the crumb reads just "Edit
    ' Invoice Layout: ".
    GetTemplateName()

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Admin
      .AddCrumb("Invoice Layouts", msListingPage)
      .AddCrumb("Edit Invoice Layout: " & msTemplateName, "")

      .AddTab("Options", u.BuildLink("invoicetemplate_detail.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)

      ' mbAddMode is False after a first load or a successful save, and otherwise holds the posted
      ' AddMode value. The sibling tabs appear only when it is False.
      If Not mbAddMode Then
        .AddTab("Layout", u.BuildLink("invoicetemplate_layout.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
        ' The tab for this page is added as selected and has no link.
        .AddSelectedTab("Broadcast Orders", 80)
        .AddTab("Insertion Orders", u.BuildLink("invoicetemplate_IO_layout.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
        .AddTab("Logo", u.BuildLink("invoicetemplate_logo.aspx", "InvoiceTemplateKey=" & mlInvoiceTemplateKey, False), 80, False)
      End If
    End With

    With ctlFormButtons
      .AddButton(" Save ")
      .AddButton("Cancel")
      .StatusMsg = msStatus
    End With
    AddSecondButton()

    ' Written last so the values reflect any change Update made. ReadForm reads both back on the
    ' next postback.
    AddField("AddMode", CStr(mbAddMode))
    AddField("InvoiceTemplateKey", CStr(mlInvoiceTemplateKey))
  End Sub

  ''' <summary>
  ''' Fills every field from the posted form so ValidateForm and Update work on the user's input. A
  ''' failed save therefore redisplays what was entered rather than the stored values.
  ''' </summary>
  Private Sub ReadForm()
    GetButton("Save", "CommandButton")
    mlInvoiceTemplateKey = u.OverrideBlank(Request.Form("InvoiceTemplateKey"), 0L, "")
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    ' The "No Grouping" option posts an empty value, and 0L is passed for the blank case.
    ' ValidateForm and the hide-details rule treat 0 as no grouping.
    miGroupBy1 = CInt(u.OverrideBlank(Request.Form("GroupBy1"), 0L, ""))
    miGroupBy2 = CInt(u.OverrideBlank(Request.Form("GroupBy2"), 0L, ""))
    miGroupBy3 = CInt(u.OverrideBlank(Request.Form("GroupBy3"), 0L, ""))
    miGroupBy4 = CInt(u.OverrideBlank(Request.Form("GroupBy4"), 0L, ""))
    miGroupBy5 = CInt(u.OverrideBlank(Request.Form("GroupBy5"), 0L, ""))
    miBCHideDetails = CInt(u.OverrideBlank(Request.Form("BCHideDetails"), 0L, ""))

    miSubTotal1 = CInt(u.OverrideBlank(Request.Form("SubTotal1"), 0L, ""))
    miSubTotal2 = CInt(u.OverrideBlank(Request.Form("SubTotal2"), 0L, ""))
    miSubTotal3 = CInt(u.OverrideBlank(Request.Form("SubTotal3"), 0L, ""))
    miSubTotal4 = CInt(u.OverrideBlank(Request.Form("SubTotal4"), 0L, ""))
    miSubTotal5 = CInt(u.OverrideBlank(Request.Form("SubTotal5"), 0L, ""))

    ' Column names are read through Request(...), which looks in the query string before the form.
    ' The widths are read from Request.Form alone.
    msColName1 = u.OverrideBlank(Request("ColName1"), "")
    mdColWidth1 = u.OverrideBlank(Request.Form("ColWidth1"), 0.0, "Not all dimesions are numeric", 1S)
    msColName2 = u.OverrideBlank(Request("ColName2"), "")
    mdColWidth2 = u.OverrideBlank(Request.Form("ColWidth2"), 0.0, "Not all dimesions are numeric", 1S)
    msColName3 = u.OverrideBlank(Request("ColName3"), "")
    mdColWidth3 = u.OverrideBlank(Request.Form("ColWidth3"), 0.0, "Not all dimesions are numeric", 1S)
    msColName4 = u.OverrideBlank(Request("ColName4"), "")
    mdColWidth4 = u.OverrideBlank(Request.Form("ColWidth4"), 0.0, "Not all dimesions are numeric", 1S)
    msColName5 = u.OverrideBlank(Request("ColName5"), "")
    mdColWidth5 = u.OverrideBlank(Request.Form("ColWidth5"), 0.0, "Not all dimesions are numeric", 1S)
    msColName6 = u.OverrideBlank(Request("ColName6"), "")
    mdColWidth6 = u.OverrideBlank(Request.Form("ColWidth6"), 0.0, "Not all dimesions are numeric", 1S)
    msColName7 = u.OverrideBlank(Request("ColName7"), "")
    mdColWidth7 = u.OverrideBlank(Request.Form("ColWidth7"), 0.0, "Not all dimesions are numeric", 1S)
    msColName8 = u.OverrideBlank(Request("ColName8"), "")
    mdColWidth8 = u.OverrideBlank(Request.Form("ColWidth8"), 0.0, "Not all dimesions are numeric", 1S)

    ' Decides which column options ColNameDD offers when the page is drawn after this postback.
    miGroupByOrder = CInt(u.OverrideBlank(Request.Form("GroupByOrder"), 0L, ""))
  End Sub

  ''' <summary>
  ''' Appends a message for each problem found rather than stopping at the first one, so every
  ''' problem is shown together.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    ' Each chosen grouping value is stored as both key and value. The ContainsValue checks
    ' therefore find repeats from earlier levels, and Add never meets a key that is already
    ' present.
    Dim oHashtable As New Hashtable

    ' Level 1 needs no check because the table is still empty. Gaps are allowed: level 1 blank
    ' with level 2 set to 3 passes.
    If miGroupBy1 > 0 Then oHashtable.Add(miGroupBy1, miGroupBy1)
    ' Example: if levels 1 to 3 are all 5, errors are added for levels 2 and 3. A duplicate is
    ' never added, so only level 1's 5 stays in the table.
    If miGroupBy2 > 0 Then
      If oHashtable.ContainsValue(miGroupBy2) Then
        AppendError("Invalid grouping, Grouping 2 is a duplicate of another level")
      Else
        oHashtable.Add(miGroupBy2, miGroupBy2)
      End If
    End If
    If miGroupBy3 > 0 Then
      If oHashtable.ContainsValue(miGroupBy3) Then
        AppendError("Invalid grouping, Grouping 3 is a duplicate of another level")
      Else
        oHashtable.Add(miGroupBy3, miGroupBy3)
      End If
    End If
    If miGroupBy4 > 0 Then
      If oHashtable.ContainsValue(miGroupBy4) Then
        AppendError("Invalid grouping, Grouping 4 is a duplicate of another level")
      Else
        oHashtable.Add(miGroupBy4, miGroupBy4)
      End If
    End If
    If miGroupBy5 > 0 Then
      If oHashtable.ContainsValue(miGroupBy5) Then
        AppendError("Invalid grouping, Grouping 5 is a duplicate of another level")
      Else
        oHashtable.Add(miGroupBy5, miGroupBy5)
      End If
    End If

    ' With dropdown values of 0 to 7, the sum is 0 only when every level is "No Grouping".
    If miBCHideDetails = 1 And (miGroupBy1 + miGroupBy2 + miGroupBy3 + miGroupBy4 + miGroupBy5) = 0 Then _
      AppendError("At least one group must be selected when you choose to hide details")

    ' Widths matter only for shown columns. StationID with width 10 passes, with 10.5 it fails,
    ' and a blank name with width 99 passes.
    If msColName1.Length > 0 And (mdColWidth1 < 0 Or mdColWidth1 > 10) Then AppendError("Column width 1 must be between 0 and 10")
    If msColName2.Length > 0 And (mdColWidth2 < 0 Or mdColWidth2 > 10) Then AppendError("Column width 2 must be between 0 and 10")
    If msColName3.Length > 0 And (mdColWidth3 < 0 Or mdColWidth3 > 10) Then AppendError("Column width 3 must be between 0 and 10")
    If msColName4.Length > 0 And (mdColWidth4 < 0 Or mdColWidth4 > 10) Then AppendError("Column width 4 must be between 0 and 10")
    If msColName5.Length > 0 And (mdColWidth5 < 0 Or mdColWidth5 > 10) Then AppendError("Column width 5 must be between 0 and 10")
    If msColName6.Length > 0 And (mdColWidth6 < 0 Or mdColWidth6 > 10) Then AppendError("Column width 6 must be between 0 and 10")
    If msColName7.Length > 0 And (mdColWidth7 < 0 Or mdColWidth7 > 10) Then AppendError("Column width 7 must be between 0 and 10")
    If msColName8.Length > 0 And (mdColWidth8 < 0 Or mdColWidth8 > 10) Then AppendError("Column width 8 must be between 0 and 10")

    If u.ErrorCount > 0 Then Return False Else Return True
  End Function

  ''' <summary>
  ''' Response.Redirect with a single argument ends the response, so the rest of Page_Load does not
  ''' run after Cancel.
  ''' </summary>
  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  ''' <summary>
  ''' Loads the template row and fills every layout field, falling back to defaults where the stored
  ''' column is null.
  ''' </summary>
  Private Sub GetData()
    ' RemoveParameters is called first because Update builds a long parameter list before calling
    ' here. GetTemplateName also runs the same procedure later in the request.
    d.RemoveParameters(False)
    d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0S, 0S)
    row = d.ExecuteDataRow("sptInvoiceTemplateGet")

    If d.Populated Then
      ' A null first grouping falls back to 5 (Station in the GroupByDD list) and a null first
      ' subtotal to 1. A template with nothing stored therefore opens grouped and subtotalled by
      ' Station, and the other levels fall back to 0.
      miGroupBy1 = CInt(u.OverrideNull(row("BCGroup1"), 5L))
      miGroupBy2 = CInt(u.OverrideNull(row("BCGroup2"), 0L))
      miGroupBy3 = CInt(u.OverrideNull(row("BCGroup3"), 0L))
      miGroupBy4 = CInt(u.OverrideNull(row("BCGroup4"), 0L))
      miGroupBy5 = CInt(u.OverrideNull(row("BCGroup5"), 0L))
      miSubTotal1 = CInt(u.OverrideNull(row("BCTotal1"), 1L))
      miSubTotal2 = CInt(u.OverrideNull(row("BCTotal2"), 0L))
      miSubTotal3 = CInt(u.OverrideNull(row("BCTotal3"), 0L))
      miSubTotal4 = CInt(u.OverrideNull(row("BCTotal4"), 0L))
      miSubTotal5 = CInt(u.OverrideNull(row("BCTotal5"), 0L))
      miBCHideDetails = CInt(u.OverrideNull(row("BCHideDetails"), 0L))
      msColName1 = u.OverrideNull(row("BCCol1"), "")
      msColName2 = u.OverrideNull(row("BCCol2"), "")
      msColName3 = u.OverrideNull(row("BCCol3"), "")
      msColName4 = u.OverrideNull(row("BCCol4"), "")
      msColName5 = u.OverrideNull(row("BCCol5"), "")
      msColName6 = u.OverrideNull(row("BCCol6"), "")
      msColName7 = u.OverrideNull(row("BCCol7"), "")
      msColName8 = u.OverrideNull(row("BCCol8"), "")
      ' Null widths come back as 1.0, which is inside the 0 to 10 range ValidateForm enforces.
      mdColWidth1 = u.OverrideNull(row("BCColWidth1"), 1.0, 2S)
      mdColWidth2 = u.OverrideNull(row("BCColWidth2"), 1.0, 2S)
      mdColWidth3 = u.OverrideNull(row("BCColWidth3"), 1.0, 2S)
      mdColWidth4 = u.OverrideNull(row("BCColWidth4"), 1.0, 2S)
      mdColWidth5 = u.OverrideNull(row("BCColWidth5"), 1.0, 2S)
      mdColWidth6 = u.OverrideNull(row("BCColWidth6"), 1.0, 2S)
      mdColWidth7 = u.OverrideNull(row("BCColWidth7"), 1.0, 2S)
      mdColWidth8 = u.OverrideNull(row("BCColWidth8"), 1.0, 2S)
      miGroupByOrder = CInt(u.OverrideNull(row("BCGroupByOrder"), 0L))
    Else
      ' When no row comes back the fields keep whatever they held, and the error text is shown
      ' instead.
      msErrors = d.ErrorsHTML()
    End If

  End Sub

  ''' <summary>
  ''' Saves only when ValidateForm passes. On failure nothing is written and the posted values stay
  ''' in the fields for redisplay.
  ''' </summary>
  Private Sub Update()
    If ValidateForm() Then
    	d.RemoveParameters(False)
			' Groups are sent as Int, while the hide, order and subtotal values go as TinyInt,
			' which holds 0 to 255. Names go as VarChar of 60 and widths as Decimal.
			d.AddParameter("@InvoiceTemplateKey", System.Data.SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0S, 0S)
      d.AddParameter("@BCGroup1", System.Data.SqlDbType.Int, 16, u.DBValue(miGroupBy1), 0S, 0S)
      d.AddParameter("@BCGroup2", System.Data.SqlDbType.Int, 16, u.DBValue(miGroupBy2), 0S, 0S)
      d.AddParameter("@BCGroup3", System.Data.SqlDbType.Int, 16, u.DBValue(miGroupBy3), 0S, 0S)
      d.AddParameter("@BCGroup4", System.Data.SqlDbType.Int, 16, u.DBValue(miGroupBy4), 0S, 0S)
      d.AddParameter("@BCGroup5", System.Data.SqlDbType.Int, 16, u.DBValue(miGroupBy5), 0S, 0S)
      d.AddParameter("@BCHideDetails", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miBCHideDetails), 0S, 0S)
      d.AddParameter("@BCGroupByOrder", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miGroupByOrder), 0S, 0S)
      d.AddParameter("@BCTotal1", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miSubTotal1), 0S, 0S)
      d.AddParameter("@BCTotal2", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miSubTotal2), 0S, 0S)
      d.AddParameter("@BCTotal3", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miSubTotal3), 0S, 0S)
      d.AddParameter("@BCTotal4", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miSubTotal4), 0S, 0S)
      d.AddParameter("@BCTotal5", System.Data.SqlDbType.TinyInt, 16, u.DBValue(miSubTotal5), 0S, 0S)
      d.AddParameter("@BCCol1", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName1), 0S, 0S)
      d.AddParameter("@BCCol2", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName2), 0S, 0S)
      d.AddParameter("@BCCol3", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName3), 0S, 0S)
      d.AddParameter("@BCCol4", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName4), 0S, 0S)
      d.AddParameter("@BCCol5", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName5), 0S, 0S)
      d.AddParameter("@BCCol6", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName6), 0S, 0S)
      d.AddParameter("@BCCol7", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName7), 0S, 0S)
      d.AddParameter("@BCCol8", System.Data.SqlDbType.VarChar, 60, u.DBValue(msColName8), 0S, 0S)
		  d.AddParameter("@BCColWidth1", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth1), 9S, 3S)
      d.AddParameter("@BCColWidth2", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth2), 9S, 3S)
      d.AddParameter("@BCColWidth3", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth3), 9S, 3S)
      d.AddParameter("@BCColWidth4", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth4), 9S, 3S)
      d.AddParameter("@BCColWidth5", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth5), 9S, 3S)
      d.AddParameter("@BCColWidth6", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth6), 9S, 3S)
      d.AddParameter("@BCColWidth7", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth7), 9S, 3S)
      d.AddParameter("@BCColWidth8", System.Data.SqlDbType.Decimal, 16, u.DBValue(mdColWidth8), 9S, 3S)
      d.ExecNonQuery("sptInvoiceTemplateUpdateBC")
      ' A negative return means the save was refused. Only -1 gets a message here, so any other
      ' negative value leaves the page with neither status nor error text.
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then AppendError("This value can not be updated")

      Else
        ' On success the page leaves add mode and shows the status text. It then reloads from the
        ' database so the form shows what was stored.
        mbAddMode = False
        msStatus = "(Updated)"
        GetData()

      End If
    End If
  End Sub

  ''' <summary>
  ''' Runs sptInvoiceTemplateGet again only for the template name used in the crumb. On a first load
  ''' this repeats GetData's query.
  ''' </summary>
  Private Sub GetTemplateName()
    d.RemoveParameters(False)
    d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0S, 0S)
    row = d.ExecuteDataRow("sptInvoiceTemplateGet")

    ' msTemplateName is assigned only when a row comes back.
    If d.Populated Then msTemplateName = u.OverrideNull(row("TemplateName"), "")
  End Sub

  ''' <summary>
  ''' Option values 1 to 7 are the numbers saved in BCGroup1 to BCGroup5 and checked by
  ''' ValidateForm. For a level value of 0, CStr gives "0", which is not the value of any option;
  ''' "No Grouping" has an empty value.
  ''' </summary>
  Public Function GroupByDD1() As String
    Return (u.DDSetSelected("<option value=''>No Grouping</option><option value='1'>Division</option>" &
                                      "<option value='2'>Product</option><option value='3'>Estimate</option>" &
                                      "<option value='4'>Market</option><option value='5'>Station</option>" &
                                      "<option value='6'>Vendor</option><option value='7'>Item</option>", CStr(miGroupBy1)))
  End Function

  ''' <summary>
  ''' GroupByDD2 to GroupByDD5 repeat this option list exactly. A change to the options has to be
  ''' made in all five and must keep the numbers ValidateForm and the database use.
  ''' </summary>
  Public Function GroupByDD2() As String
    Return (u.DDSetSelected("<option value=''>No Grouping</option><option value='1'>Division</option>" &
                                      "<option value='2'>Product</option><option value='3'>Estimate</option>" &
                                      "<option value='4'>Market</option><option value='5'>Station</option>" &
                                      "<option value='6'>Vendor</option><option value='7'>Item</option>", CStr(miGroupBy2)))
  End Function

  Public Function GroupByDD3() As String
    Return (u.DDSetSelected("<option value=''>No Grouping</option><option value='1'>Division</option>" &
                                      "<option value='2'>Product</option><option value='3'>Estimate</option>" &
                                      "<option value='4'>Market</option><option value='5'>Station</option>" &
                                      "<option value='6'>Vendor</option><option value='7'>Item</option>", CStr(miGroupBy3)))
  End Function

  Public Function GroupByDD4() As String
    Return (u.DDSetSelected("<option value=''>No Grouping</option><option value='1'>Division</option>" &
                                      "<option value='2'>Product</option><option value='3'>Estimate</option>" &
                                      "<option value='4'>Market</option><option value='5'>Station</option>" &
                                      "<option value='6'>Vendor</option><option value='7'>Item</option>", CStr(miGroupBy4)))
  End Function

  Public Function GroupByDD5() As String
    Return (u.DDSetSelected("<option value=''>No Grouping</option><option value='1'>Division</option>" &
                                      "<option value='2'>Product</option><option value='3'>Estimate</option>" &
                                      "<option value='4'>Market</option><option value='5'>Station</option>" &
                                      "<option value='6'>Vendor</option><option value='7'>Item</option>", CStr(miGroupBy5)))
  End Function

  ''' <summary>
  ''' Builds the column option list for slot Col (1 to 8) and passes that slot's current name as the
  ''' selection. Any other Col leaves the selection empty.
  ''' </summary>
  Protected Function ColNameDD(ByVal Col As Int16) As String
    Dim sVal As String
    Dim sSelectedValue As String = ""

    Select Case Col
      Case 1
        sSelectedValue = msColName1
      Case 2
        sSelectedValue = msColName2
      Case 3
        sSelectedValue = msColName3
      Case 4
        sSelectedValue = msColName4
      Case 5
        sSelectedValue = msColName5
      Case 6
        sSelectedValue = msColName6
      Case 7
        sSelectedValue = msColName7
      Case 8
        sSelectedValue = msColName8
    End Select

	  ' Option values are the strings saved in BCCol1 to BCCol8; the labels are only display text.
	  sVal = "<option value=''>Don't Show</option>"
    sVal = sVal & "<option value='PurchaseOrderNumber'>Order Number</option>"
    sVal = sVal & "<option value='EstimateName'>Estimate</option>"
    sVal = sVal & "<option value='StationID'>Station</option>"
    sVal = sVal & "<option value='VendorID'>Vendor ID</option>"
    sVal = sVal & "<option value='VendorName'>Vendor Name</option>"
    sVal = sVal & "<option value='VendorNameID'>Vendor ID & Name</option>"
    ' Program, Days, Time and Length are offered only when miGroupByOrder is 0. Example: with
    ' miGroupByOrder 1, a column saved as OrderDays has no matching option in the list.
    If miGroupByOrder = 0 Then sVal = sVal & "<option value='ShortDescription'>Program</option>"
		sVal = sVal & "<option value='StartEndDate'>Start/End Date</option>"
    If miGroupByOrder = 0 Then
		  sVal = sVal & "<option value='OrderDays'>Days</option>"
      sVal = sVal & "<option value='OrderTime'>Time</option>"
		  sVal = sVal & "<option value='OrderLength'>Length</option>"
    End If
    sVal = sVal & "<option value='pQuantity'># Spots</option>"
    sVal = sVal & "<option value='pUnitCost'>Cost Per Spot</option>"
    sVal = sVal & "<option value='pAmountBilled'>Total Cost</option>"
    ' Each of the six user date options appears only when s.LangS returns non-empty text for the
    ' matching MediaBroadcast key. That text becomes the option's label.
    If Len(s.LangS("MediaBroadcast1")) > 0 Then sVal = sVal & "<option value='UserDate1'>" & s.LangS("MediaBroadcast1") & "</option>"
    If Len(s.LangS("MediaBroadcast2")) > 0 Then sVal = sVal & "<option value='UserDate2'>" & s.LangS("MediaBroadcast2") & "</option>"
    If Len(s.LangS("MediaBroadcast3")) > 0 Then sVal = sVal & "<option value='UserDate3'>" & s.LangS("MediaBroadcast3") & "</option>"
    If Len(s.LangS("MediaBroadcast4")) > 0 Then sVal = sVal & "<option value='UserDate4'>" & s.LangS("MediaBroadcast4") & "</option>"
    If Len(s.LangS("MediaBroadcast5")) > 0 Then sVal = sVal & "<option value='UserDate5'>" & s.LangS("MediaBroadcast5") & "</option>"
    If Len(s.LangS("MediaBroadcast6")) > 0 Then sVal = sVal & "<option value='UserDate6'>" & s.LangS("MediaBroadcast6") & "</option>"

    ColNameDD = u.DDSetSelected(sVal, sSelectedValue)
  End Function

End Class
End Namespace
