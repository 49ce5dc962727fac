' Lists one project's billable transactions for one billing worksheet, filtered by type and status
' and sorted, and lets the user tick rows to add to that worksheet. Every request loads the
' worksheet row. On postback it reads filters, sort and keys through QS and the form, then runs
' ProcessWorkSheet when "Add Selected" was pressed. It then rebuilds the SQL, binds the list and
' writes hidden fields. PackKeys turns the listed rows into a pipe-delimited key list that makes a
' round trip in the Keys field, so the next postback knows which checkbox names to read.
Imports System.Text
Imports System.Text.RegularExpressions
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Billing
Public Class worksheet_transactions
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Worksheet key taken from the query string. Every worksheet lookup and every staged insert
    ''' uses it.
    ''' </summary>
    Protected mlBillingKey As Long
    Protected mlBillingID As Long
    Protected mlProjectKey As Long
    Protected msSort As String = ""
    ''' <summary>
    ''' Pipe-delimited list of Type plus TranKey for each listed row, for example "LABORg1|ORDER42".
    ''' It doubles as the checkbox names.
    ''' </summary>
    Protected msKeys As String
    ''' <summary>
    ''' Type filter code 0 to 3, the same codes TransactionTypesDD offers.
    ''' </summary>
    Protected miTranType As Integer
    ''' <summary>
    ''' Status filter code 0 to 4, the same codes StatusDD offers.
    ''' </summary>
    Protected miStatus As Integer
    Protected moBillingRow As DataRow
    Protected msEditComments As String
    Protected miWorkSheetStatus As Short
    Protected mbUseBillingTitles As Boolean = False

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DualModeQS = True
        InitPage("billingaddtran")
        mbUseBillingTitles = s.Session("UseBillingTitles", False)
        mlBillingKey = u.OverrideBlank(QS("BillingKey", False), 0)
        ' Runs before the postback branch, so on postback the project key and worksheet ID from
        ' the row are replaced by the posted values, which default to 0 when blank.
        GetWorksheet()
        ' First request: sort by date, no type or status filter.
        If Not IsPostBack Then
            msSort = "TransactionDate"
            miTranType = 0
            miStatus = 0
            msKeys = ""
        Else
            GetButton("Save")
            mlProjectKey = u.OverrideBlank(QS("ProjectKey", False), 0)
            mlBillingID = u.OverrideBlank(QS("BillingID", False), 0)
            msSort = u.OverrideBlank(QS("_sort", False))
            miTranType = CInt(u.OverrideBlank(QS("TranType", False), 0))
            miStatus = CInt(u.OverrideBlank(QS("Status", False), 0))
            ' These keys were written on the previous render, so processing covers the rows the
            ' user actually saw.
            msKeys = u.OverrideBlank(Request.Form.Item("Keys"))
            msEditComments = u.OverrideBlank(Request.Form.Item("EditComments"))

            ' Adding happens before GetList, so the list rebuilt below reflects the new billing
            ' state.
            Select Case msCommandButton
                Case "Add Selected"
                    ProcessWorkSheet()
            End Select

            PageList.CurrentPage = u.OverrideBlank(Request.Form.Item("PagePosition"), 1)
            s.SetValue("ListUsePaging", u.OverrideBlank(Request.Form.Item("ListUsePaging"), 0))
        End If

        If Not mbUseBillingTitles Then
            PageList.RemoveItem("title")
        End If
        PageList.UsePaging = s.Session("ListUsePaging", False)
        ' GetList replaces msKeys with the keys of the freshly queried rows before AddField writes
        ' them out.
        GetList()

        ' Populated reflects the list query just run, so the button appears only when there are
        ' rows to tick.
        If d.Populated Then
            ctlFormButtons.AddButton("Add Selected")
        End If

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = Framework.Controls.CCSection.Billing
            .AddCrumb("Add Transactions (Worksheet ID-" & mlBillingID.ToString & ")")
        End With


        ' These hidden fields carry page state into the next postback, where Page_Load reads them
        ' back.
        AddField("ProjectKey", CStr(mlProjectKey))
        AddField("BillingKey", CStr(mlBillingKey))
        AddField("BillingID", CStr(mlBillingID))
        AddField("_sort", msSort)
        AddField("Keys", msKeys)
        AddField("PagePosition")  ' Added for paging
    End Sub

    Private Sub GetWorksheet()

        d.RemoveParameters()
        d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        moBillingRow = d.ExecuteDataRow("sptBillingGet")
        ' The worksheet row is expected to exist with a non-null ProjectKey, because CLng converts
        ' it directly.
        mlProjectKey = CLng(moBillingRow.Item("ProjectKey"))
        mlBillingID = u.OverrideNull(moBillingRow.Item("BillingID"), 0)
        miWorkSheetStatus = u.OverrideNull(moBillingRow.Item("Status"), 0)

    End Sub

    Private Sub GetList()

        Dim sSQL As String
        Dim dv As DataView

        sSQL = BuildSQL()
        ' Errors already queued, for example by a failed ProcessWorkSheet, skip the query and
        ' binding entirely.
        If u.ErrorCount = 0 Then
            dv = d.ExecuteDataView(CommandType.Text, sSQL)
            If d.Populated Then
                ' With no rows, msKeys keeps the value it already had.
                msKeys = PackKeys(dv)
            End If

            PageList.s = s
            PageList.Theme = mlTheme
            PageList.DataSource = dv
            DataBind()
            mlRecordCount = PageList.RecordCount
        End If

    End Sub

    Private Function BuildSQL() As String
        Dim sb As New StringBuilder

        sb.Append("SELECT * from vBillingItemSelect")
        sb.Append(" WHERE ProjectKey = " & CStr(mlProjectKey))

        ' Code 0, or any other value, adds no type filter. Code 2 groups the three expense-like
        ' types.
        Select Case miTranType
            Case 1
                sb.Append(" and Type='LABOR'")
            Case 2
                sb.Append(" and Type in ('EXPRPT','MISCCOST','VOUCHER')")
            Case 3
                sb.Append(" and Type='ORDER'")
        End Select

        ' Code 1 ("To Bill") means not on an invoice line, not on hold and not written off. A null
        ' flag counts as 0.
        Select Case miStatus
            Case 1
                sb.Append(" and (InvoiceLineKey is null and isnull(OnHold,0) = 0 and isnull(WriteOff,0) = 0)")
            Case 2
                sb.Append(" and InvoiceLineKey = 0")
            Case 3
                sb.Append(" and isnull(OnHold,0) = 1")
            Case 4
                sb.Append(" and isnull(WriteOff,0) = 1")
        End Select

        ' Under this customization written-off rows are always excluded, whatever the status
        ' filter, and StatusDD drops that option to match.
        If s.HasCustomization("rendarex") Then
            sb.Append(" and isnull(WriteOff,0) = 0")
        End If

        ' The sort must be one or more comma-separated column names, optionally bracketed and
        ' followed by asc or desc. For example, "[Type] desc, TransactionDate" passes. A blank or
        ' any other text falls back to TransactionDate.
        If msSort Is Nothing OrElse Not Regex.IsMatch(msSort, "^\[?\w+\]?(\s+(asc|desc))?(\s*,\s*\[?\w+\]?(\s+(asc|desc))?)*$", RegexOptions.IgnoreCase) Then
            msSort = "TransactionDate"
        End If
        sb.Append(" Order By " & msSort)

        BuildSQL = sb.ToString

    End Function

    ''' <summary>
    ''' Builds the key list by concatenating Type and TranKey per row and joining with "|". The
    ''' trailing pipe is trimmed off. An empty view gives "".
    ''' </summary>
    Private Function PackKeys(ByVal dv As DataView) As String

        Dim oRow As DataRowView
        Dim sb As New StringBuilder
        Dim sPack As String

        For Each oRow In dv
            sb.Append(u.OverrideNull(oRow.Item("Type")) & u.OverrideNull(oRow.Item("TranKey")) & "|")
        Next

        sPack = sb.ToString
        If sPack.Length = 0 Then
            Return ""
        Else
            Return Mid(sPack, 1, sPack.Length - 1)
        End If

    End Function

    Private Sub ProcessWorkSheet()

        Dim sKey As String
        Dim i As Long
        Dim asKey() As String
        Dim sEntityKey As String
        Dim sEntityGuid As String
        Dim sSQL As String
        Dim sEntity As String
        Dim lEntityKey As Long
        Dim gEntityGuid As Guid

        ' Splitting an empty string yields one empty element, which the second check catches.
        asKey = Split(msKeys, "|")
        If asKey.Length = 0 Then Exit Sub
        If Len(asKey(0)) = 0 Then Exit Sub

        ' The temp table exists only on this connection. Auto-close is turned off so the inserts
        ' and spBillingAddItems all run on that same connection.
        sSQL = "create table #tBillingDetail ("
        sSQL &= "BillingKey int null,"
        sSQL &= "Entity varchar(50) null,"
        sSQL &= "EntityKey int null,"
        sSQL &= "EntityGuid uniqueidentifier null,"
        sSQL &= "Action smallint null,"
        sSQL &= "Quantity decimal(24,4) null,"
        sSQL &= "Rate money null,"
        sSQL &= "Total money null,"
        sSQL &= "Comments varchar(2000) null,"
        sSQL &= "ServiceKey int null,"
        sSQL &= "RateLevel int null,"
        sSQL &= "WriteOffReasonKey int null,"
        sSQL &= "TransferProjectKey int null,"
        sSQL &= "TransferTaskKey int null,"
        sSQL &= "FFPercentage decimal(24,4) null,"
        sSQL &= "FFAmount money null,"
        sSQL &= "FFTaxable1 money null,"
        sSQL &= "FFTaxable2 money null,"
        sSQL &= "AsOfDate smalldatetime null)"

        d.RemoveParameters()
        d.AutoCloseConnection = False
        d.ExecNonQuery(CommandType.Text, sSQL, True)

        For i = 0 To asKey.Length - 1
            sKey = asKey(i)
            ' Each row's checkbox is named by its key, so only ticked rows are staged.
            If u.CheckBoxBoolVal(Request.Form.Item(sKey)) Then
                ' The first letter identifies the Type prefix, and Mid skips that prefix's full
                ' length. For example, "LABOR" is 5 characters so the key starts at 6, and
                ' "MISCCOST" is 8 so it starts at 9. "ORDER42" yields "42".
                Select Case Microsoft.VisualBasic.Left(sKey, 1)
                    Case "L"
                        sEntity = "tTime"
                        sEntityKey = "null"
                        sEntityGuid = Mid(sKey, 6)
                    Case "M"
                        sEntity = "tMiscCost"
                        sEntityKey = Mid(sKey, 9)
                        sEntityGuid = "null"
                    Case "E"
                        sEntity = "tExpenseReceipt"
                        sEntityKey = Mid(sKey, 7)
                        sEntityGuid = "null"
                    Case "V"
                        sEntity = "tVoucherDetail"
                        sEntityKey = Mid(sKey, 8)
                        sEntityGuid = "null"
                    Case "O"
                        sEntity = "tPurchaseOrderDetail"
                        sEntityKey = Mid(sKey, 6)
                        sEntityGuid = "null"
                End Select

                ' Non-labor rows need an integer key. Only the parsed Long is concatenated, and a
                ' key that fails to parse is skipped.
                If sEntityGuid = "null" Then
                    If Long.TryParse(sEntityKey, lEntityKey) Then
                        d.ExecNonQuery(CommandType.Text, "insert #tBillingDetail (BillingKey,Entity,EntityKey,EntityGuid) values (" & mlBillingKey & ",'" & sEntity & "'," & lEntityKey.ToString & "," & sEntityGuid & ")", True)
                    End If
                Else
                    ' Labor rows are identified by GUID with a null integer key. The GUID must
                    ' parse and is written in its reformatted form.
                    If (sEntityKey = "null" OrElse Long.TryParse(sEntityKey, lEntityKey)) AndAlso Guid.TryParse(sEntityGuid, gEntityGuid) Then
                        d.ExecNonQuery(CommandType.Text, "insert #tBillingDetail (BillingKey,Entity,EntityKey,EntityGuid) values (" & mlBillingKey & ",'" & sEntity & "'," & sEntityKey & ",'" & gEntityGuid.ToString & "')", True)
                    End If
                End If

            End If

        Next

        d.RemoveParameters()
        d.AddParameter("@BillingKey", mlBillingKey)
        d.AddParameter("@UserKey", s.UserKey)
        ' Edit comments are truncated to 2000 characters.
        d.AddParameter("@EditComments", Left(msEditComments, 2000))
        d.ExecNonQuery("spBillingAddItems")
        ' Any return value other than 1 queues an error, which also stops GetList from binding the
        ' list.
        If d.ReturnValue <> 1 Then
            u.ErrorAdd("The items could not be added to the billing worksheet")
        End If

    End Sub

    ''' <summary>
    ''' Order types show TransactionDate2 instead of TransactionDate. Broadcast orders may hold a
    ''' "start+end" range. For example, "1/1+1/31" becomes the formatted start, a space, then the
    ''' formatted end. The end is omitted if it formats to empty.
    ''' </summary>
    Protected Function FormatTransactionDate(ByVal row As DataRowView) As String

        Dim sValue As String
        Dim sType As String

        sType = UCase(u.OverrideNull(row.Item("TypeName"), ""))
        Select Case sType
            Case "INSERTION ORDER"
                sValue = u.OverrideNull(row.Item("TransactionDate2"), "")
                sValue = u.FormatDate(sValue, s.Culture)
            Case "BROADCAST ORDER"
                sValue = u.OverrideNull(row.Item("TransactionDate2"), "")
                If InStr(sValue, "+") Then
                    Dim sStart As String
                    Dim sEnd As String
                    Dim asDates() As String
                    asDates = Split(sValue, "+")
                    sStart = asDates(0)
                    sEnd = asDates(1)
                    sValue = u.FormatDate(sStart, s.Culture)
                    sEnd = u.FormatDate(sEnd, s.Culture)
                    If sEnd.Length > 0 Then
                        sValue = sValue & " " & sEnd
                    End If
                Else
                    sValue = u.FormatDate(sValue, s.Culture)
                End If
            Case Else
                sValue = u.OverrideNull(row.Item("TransactionDate"), "")
                sValue = u.FormatDate(sValue, s.Culture)
        End Select

        Return sValue

    End Function

    ''' <summary>
    ''' Appends " Out of WIP" whenever the row has a positive WIPPostingOutKey.
    ''' </summary>
    Protected Function FormatBillingStatus(ByVal row As DataRowView) As String

        Dim sValue As String
        sValue = u.OverrideNull(row.Item("BillingStatus"), "")
        If u.OverrideNull(row.Item("WIPPostingOutKey"), 0) > 0 Then
            sValue &= " Out of WIP"
        End If
        Return sValue

    End Function

    ''' <summary>
    ''' Option values match the type codes in BuildSQL. DDSetSelected marks the current filter.
    ''' </summary>
    Protected Function TransactionTypesDD() As String

        Dim sHTML As String = ""

        sHTML = "<option value='0'>All</option>"
        sHTML &= "<option value='1'>Labor</option>"
        sHTML &= "<option value='2'>Expenses</option>"
        sHTML &= "<option value='3'>Orders</option>"

        Return u.DDSetSelected(sHTML, CStr(miTranType))

    End Function

    ''' <summary>
    ''' Option values match the status codes in BuildSQL. "Written Off" is left out under the
    ''' customization that already excludes those rows.
    ''' </summary>
    Protected Function StatusDD() As String

        Dim sHTML As String = ""

        sHTML = "<option value='0'>All</option>"
        sHTML &= "<option value='1'>To Bill</option>"
        sHTML &= "<option value='2'>Marked Billed</option>"
        sHTML &= "<option value='3'>On Hold</option>"
        If s.HasCustomization("rendarex") = False Then
            sHTML &= "<option value='4'>Written Off</option>"
        End If
        Return u.DDSetSelected(sHTML, CStr(miStatus))

    End Function

End Class
End Namespace
