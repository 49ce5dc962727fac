' Lets a user search billable transactions and attach chosen ones to a single invoice line.
' Page_Load looks up the line and then its invoice, takes the search filters from the query string
' on first load or from the posted form afterwards, and lists matches through GetList. GetList
' also packs the key of every listed row into msKeys, which travels in a hidden field. On "Add
' Selected", AddSelected walks those posted keys, stages the checked ones in a temporary table on
' one held connection, and hands them to sptInvoiceLineInsertTransactions before the opener is
' told to refresh.
Option Strict Off
Imports System
Imports System.Text
Imports System.Exception
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Forms
Imports GALTEVIO.Framework.Lists
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.Business
Imports wj.Business.CISBusObjs


Namespace Billing

Public Class invoice_transactions

    Inherits GALTEVIO.Framework.Page

    Protected mlInvoiceLineKey As Long
    Protected msSubject As String
    Protected msInvoiceNumber As String
    Protected mlLineProjectKey As Long
    Protected msLineProjectNumber As String = ""
    Protected msLineProjectName As String = ""
    Protected mlProjectKey As Long
    Protected msProjectNumber As String
    Protected msProjectName As String
    Protected msSort As String = ""
    ''' <summary>
    ''' Pipe-separated keys, each an Entity value followed by its EntityKey, one for every row in
    ''' the last list shown; it is round-tripped through the "Keys" form field.
    ''' </summary>
    Protected msKeys As String = ""
    Protected miTranType As Integer

    '1 = Labor
    '2 = Expense
    '3 = Purchase Orders
    '4 = Vouchers
    '5 = Media

    Protected WithEvents PageList As DataGrid
    Protected mlTransactionProjectCount As Long
    Protected mlTransactionCount As Long

    Protected mlInvoiceKey As Long
    Protected mlGLCompanyKey As Long
    Protected mlClientKey As Long
    Protected mlLineOfficeKey As Long
    Protected mlUserKey As Long

    Protected msTaskID As String = ""
    Protected msMediaEstimateID As String = ""
    Protected msItemID As String = ""
    Protected mdteStartDate As String
    Protected mdteEndDate As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DualModeQS = True
        UsingCalendar = True
        InitPage("billingeditinvoice", "")

        miTaskLookupRestrict = TaskRestriction.Billable

        mlUserKey = s.UserKey

        ' GetLineInfo must run before GetInvoiceInfo, because it sets mlInvoiceKey, and the
        ' invoice's GL company and client then feed the GetList filters.
        mlInvoiceLineKey = OverrideBlank(QS("InvoiceLineKey", False), 0L, "")

        GetLineInfo()
        GetInvoiceInfo()

        ' On first load the list is sorted by EntityDate, the type comes from the query string,
        ' and the project filter defaults to the invoice line's own project.
        If Not IsPostBack Then

            msSort = "EntityDate"
            miTranType = OverrideBlank(QS("TranType", False), 0L, "")
            msKeys = ""

            msProjectNumber = msLineProjectNumber
            mlProjectKey = mlLineProjectKey
            msProjectName = msLineProjectName

        Else
            ' On a postback every filter is taken from the posted form instead, so the search
            ' criteria survive each round trip.
            GetButton("Save", "CommandButton")
            miTranType = OverrideBlank(Request.Form("TranType"), 0L, "")

            msProjectNumber = OverrideBlank(Request.Form("ProjectNumber"), "")
            mlProjectKey = OverrideBlank(Request.Form("ProjectKey"), 0L, "")
            msProjectName = OverrideBlank(Request.Form("ProjectName"), "")
            msTaskID = OverrideBlank(Request.Form("TaskID"))
            msMediaEstimateID = OverrideBlank(Request.Form("MediaEstimateID"))
            msItemID = OverrideBlank(Request.Form("ItemID"))

            mdteStartDate = ToSystemDate(Request.Form("StartDate"), "", s.Culture)
            mdteEndDate = ToSystemDate(Request.Form("EndDate"), "", s.Culture)

            msSort = OverrideBlank(QS("_sort", False))
            msKeys = OverrideBlank(Request.Form("Keys"))

            Select Case msCommandButton
                Case "Search"
                ' Search needs no extra step, because the list is rebuilt below from the posted
                ' filters.
                Case "Add Selected"
                    ' AddSelected runs before GetList, so it sees msKeys as posted, which are the
                    ' rows the user actually saw and checked.
                    AddSelected()
                    AddScript("RefreshParent", "window.opener.Submit('RefreshSelected');")
            End Select
        End If

        ' With neither a project number nor a media estimate no search is run; msKeys then stays
        ' as posted, which on first load is empty, so Add Selected is not offered.
        If Len(msProjectNumber) + Len(msMediaEstimateID) = 0 Then
            u.ErrorAdd("Please select a Project or a Media Estimate")
        Else
            GetList()
        End If


        PageList.CurrentPage = OverrideBlank(Request.Form("PagePosition"), 1L, "")
        ' The posted paging choice is stored in the session and read back, so a blank post turns
        ' paging off.
        s.SetValue("ListUsePaging", OverrideBlank(Request.Form("ListUsePaging"), 0L, ""), False)
        PageList.UsePaging = s.Session("ListUsePaging", False)

        With ctlFormButtons
            .AddButton("Search")

            ' The add button appears only when the current list produced at least one key.
            If Len(msKeys) > 0 Then
                .AddButton("Add Selected")
            End If

        End With

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = CCSection.Billing

            .AddCrumb("Add Transactions (Invoice: " & msInvoiceNumber & ", Line: " & msSubject & ")", "")
        End With

        AddField("InvoiceLineKey", mlInvoiceLineKey)
        AddField("_sort", msSort)
        AddField("Keys", msKeys)
        AddField("PagePosition", "")

    End Sub


#Region " Functions "

    Private Function GetInvoiceInfo()
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBValue(mlInvoiceKey), 0, 0)
        With d.ExecuteDataRow("sptInvoiceGet")
            If d.Populated Then
                mlGLCompanyKey = OverrideNull(.Item("GLCompanyKey"), 0L)
                mlClientKey = OverrideNull(.Item("ClientKey"), 0L)
            End If
        End With
    End Function

    Private Function GetLineInfo()

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)

        With d.ExecuteDataRow("sptInvoiceLineGet")
            If d.Populated Then
                mlInvoiceKey = OverrideNull(.Item("InvoiceKey"), 0L)
                msSubject = .Item("LineSubject")
                msInvoiceNumber = OverrideNull(.Item("InvoiceNumber"))
                mlLineProjectKey = OverrideNull(.Item("ProjectKey"), 0L)
                msLineProjectNumber = OverrideNull(.Item("ProjectNumber"), "")
                msLineProjectName = OverrideNull(.Item("ProjectName"), "")
                mlLineOfficeKey = OverrideNull(.Item("OfficeKey"), 0L)
                mlTransactionProjectCount = OverrideNull(.Item("TransactionProjectCount"), 0L)
                mlTransactionCount = OverrideNull(.Item("TransactionCount"), 0L)
            End If
        End With
    End Function

    Private Sub GetList()
        Dim dv As dataview

        Try

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
            d.AddParameter("@Type", SqlDbType.Int, 16, miTranType, 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, mlGLCompanyKey, 0, 0)
            d.AddParameter("@ClientKey", SqlDbType.Int, 16, mlClientKey, 0, 0)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, DBValue(msProjectNumber), 0, 0)
            d.AddParameter("@TaskID", SqlDbType.VarChar, 50, DBValue(msTaskID), 0, 0)
            d.AddParameter("@EstimateID", SqlDbType.VarChar, 50, DBValue(msMediaEstimateID), 0, 0)
            d.AddParameter("@ItemID", SqlDbType.VarChar, 50, DBValue(msItemID), 0, 0)
            d.AddParameter("@StartDate", SqlDbType.DateTime, 16, DBValue(mdteStartDate), 0, 0)
            d.AddParameter("@ThruDate", SqlDbType.DateTime, 16, DBValue(mdteEndDate), 0, 0)


            dv = d.ExecuteDataView(CommandType.StoredProcedure, "sptInvoiceLineGetTransactions")

            If u.ErrorCount = 0 Then
                'no need to get the data if there are errors
                Select Case d.ReturnValue
                    ' A return value of 1 means the search ran; each negative value names the
                    ' filter that could not be resolved.
                    Case 1

                        If d.Populated Then
                            ' At most 500 rows are shown; above that nothing is bound and msKeys
                            ' is left as it was.
                            If dv.Count <= 500 Then

                                ' Keys come from every row in the view, not just the visible page,
                                ' so checked rows on any page can be added.
                                msKeys = PackKeys(dv)

                                PageList.s = s
                                PageList.Theme = mlTheme
                                PageList.DataSource = dv
                                PageList.Sort = msSort

                                DataBind()

                                mlRecordCount = PageList.RecordCount
                            Else
                                u.ErrorAdd("The number of transactions is too large, please use the search criteria.")
                            End If
                        End If


                    Case -4
                        u.ErrorAdd("Invalid Task")

                    Case -3
                        u.ErrorAdd("Invalid Project")

                    Case -2
                        u.ErrorAdd("Invalid Item")

                    Case -1
                        u.ErrorAdd("Invalid Media Estimate")

                End Select
            End If

        Catch ex As Exception
            ' Any exception is reported as a page error rather than aborting the request.
            u.ErrorAdd(ex.Message)
        End Try


    End Sub

    Private Function PackKeys(ByVal dv As DataView) As String
        Dim row As DataRowView

        Dim sb As StringBuilder = New StringBuilder
        Dim s As String

        For Each row In dv
            sb.Append(OverrideNull(row.Item("Entity")) & OverrideNull(row.Item("EntityKey")) & "|")
        Next

        s = sb.ToString()

        If s.Length = 0 Then
            Return ""
        Else
            ' The trailing pipe is removed; for example two rows giving "ab" and "cd" build
            ' "ab|cd|", which is returned as "ab|cd".
            Return Mid(s, 1, s.Length - 1)
        End If

    End Function

    Private Sub AddSelected()
        Dim sKey As String
        Dim aKeys() As String
        Dim lRowCount As Long
        Dim sSQL As String

        Dim lKey As String
        Dim lGuid As String
        Dim lTable As String
        Dim lKeyValue As Long
        Dim gGuidValue As Guid

        ' Splitting an empty string yields one empty element, which the second check below
        ' catches.
        aKeys = Split(msKeys, "|")

        If aKeys.Length = 0 Then Exit Sub
        If Len(aKeys(0)) = 0 Then Exit Sub

        sSQL = "create table #tInvoiceLineTransaction ("
        sSQL = sSQL & "Entity varchar(50) null,"
        sSQL = sSQL & "EntityKey int null,"
        sSQL = sSQL & "EntityGuid uniqueidentifier null)"

        d.RemoveParameters(False)
        ' Keeping the connection open lets the temporary table outlive each statement until the
        ' stored procedure reads it.
        d.AutoCloseConnection = False

        d.ExecNonQuery(CommandType.Text, sSQL, True)

        For lRowCount = 0 To aKeys.Length - 1
            sKey = aKeys(lRowCount)

            ' Only keys whose matching checkbox was posted as checked are staged.
            If u.CheckBoxBoolVal(Request.Form(sKey)) Then
                ' The first character of the key picks the source table, and the text from the
                ' third character onward is the row's identifier.
                Select Case Left(sKey, 1)

                    Case "T"
                        lTable = "tTime"
                        lKey = "null"
                        lGuid = Mid(sKey, 3)

                    Case "M"
                        lTable = "tMiscCost"
                        lKey = Mid(sKey, 3)
                        lGuid = "null"

                    Case "E"
                        lTable = "tExpenseReceipt"
                        lKey = Mid(sKey, 3)
                        lGuid = "null"

                    Case "V"
                        lTable = "tVoucherDetail"
                        lKey = Mid(sKey, 3)
                        lGuid = "null"

                    Case "P"
                        lTable = "tPurchaseOrderDetail"
                        lKey = Mid(sKey, 3)
                        lGuid = "null"

                End Select

                ' Every type except "T" supplies an integer key with a null guid; for example a
                ' key starting "M" whose text from the third character is "42" stages
                ' ('tMiscCost', 42, null).
                If lGuid = "null" Then

                    ' A key that does not parse as a number is skipped instead of being staged.
                    If Long.TryParse(lKey, lKeyValue) Then
                        d.ExecNonQuery(CommandType.Text, "insert #tInvoiceLineTransaction (Entity,EntityKey,EntityGuid) values ('" & lTable & "'," & lKeyValue & "," & lGuid & ")", True)
                    End If

                Else
                    'quotes around guid
                    If Guid.TryParse(lGuid, gGuidValue) Then
                        ' Labor rows are identified by a guid, so EntityKey is the literal null
                        ' and the parsed guid is quoted.
                        d.ExecNonQuery(CommandType.Text, "insert #tInvoiceLineTransaction (Entity,EntityKey,EntityGuid) values ('" & lTable & "'," & lKey & ",'" & gGuidValue.ToString() & "')", True)
                    End If

                End If

            End If
        Next


        d.RemoveParameters(False)
        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
        ' The procedure receives only the line key; the chosen transactions come from the
        ' temporary table.
        d.ExecNonQuery("sptInvoiceLineInsertTransactions")

    End Sub

#End Region

#Region " HTML Functions "

    Protected Function TransactionTypesDD() As String
        Dim sHTML As String

        sHTML = "<option value='0'>All</option>" _
          & "<option value='1'>Labor</option>" _
          & "<option value='2'>Expenses</option>"

        ' DDSetSelected marks the option matching miTranType, where 0 means all types.
        Return DDSetSelected(sHTML, miTranType)

    End Function

    ''' <summary>
    ''' Always reports the project as unlocked.
    ''' </summary>
    Protected Function ProjectLocked() As Boolean
        Return False

    End Function

#End Region

End Class

End Namespace
