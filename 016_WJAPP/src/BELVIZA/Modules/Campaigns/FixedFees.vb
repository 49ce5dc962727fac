' Serves the fixed-fee campaign billing screen and turns the user's choices on it into a client
' invoice. A load request gathers the campaign header, posting defaults, campaign amounts,
' estimates, lines, earlier invoices and extra transactions into one response; the extras can be
' reloaded alone for a new through date. Invoice creation first copies the chosen lines into a
' session temp table, then calls spFixedFeesCreateInvoice, writes an audit event, and may attach
' tagged extra transactions and mark campaign transactions as billed. When the company's tax
' preference is on, it then sends the invoice lines out for tax, stores each returned tax detail
' and recalculates the invoice totals. Every public function begins with initRequest, collects
' output in data and errors through appendError, and later steps test errorsExist before they run.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework


Namespace WJAPP.Modules.Campaigns
    ''' <summary>
    ''' Each public function takes the request ASObject and returns response untouched when
    ''' initRequest fails. Otherwise it returns setResponse() once its results are in data, so every
    ''' exit path has to end with one of those two returns.
    ''' </summary>
    Public Class FixedFees
        Inherits RemoteObjectHandler

        'Invoice types
        Const kInvoiceByOnLine As String = "OneLine"
        Const kInvoiceByServiceItem As String = "Item/Service"
        Const kInvoiceBySegment As String = "Segment"
        Const kInvoiceByProject As String = "Project"

        ''' <summary>
        ''' Builds everything the billing screen needs in one response: setup packages, campaign
        ''' header, default invoice options, the four result tables of spFixedFeesGetCampaignDetails
        ''' and the extras up to the through date.
        ''' </summary>
        Public Function loadBilling(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            ' Only billingeditinvoice is checked before any data is read; the longer rights list
            ' below is packaged for the client but is not tested here.
            If Not hasRight("billingeditinvoice") Then
                Return setResponseAccessDenied()
            End If

            ' These comma lists, with the "|"-separated grid names, go to packageSetup. The code
            ' below reads DefaultClassKey from data("init")("prefs") after that call, so
            ' packageSetup has to run before ffOptions is built.
            Dim rights As String = "adminUserSettings,billingeditinvoice,billingwriteofftran,billingtransfertran,billingunwriteofftran,billingedittran,adminviewcostrate"
            Dim prefs As String = "UseClass,RequireClasses,DefaultClassKey,UseTasks,RequireTasks,UseDepartment,RequireDepartment,UseBillingTitles,FirstMonth"
            prefs &= ",AllowTransferDate,DefaultARLineFormat,TrackWIP,UndoWOAfterWIP,ShowServicesOnGrid,ReqServiceOnTime"
            Dim userSettings As String = "campFFBillingAddProjectDescription,campFFBillingBillAs,campFFBillingMarkAsBilled"
            userSettings &= ",campbillSegmentsFFWidths,campbillServicesItemsFFWidths,campbillProjectsFFWidths"
            Dim grids As String = "projectFFBilling|campBillTransactions"
            packageSetup(data, userSettings, rights, prefs, grids, "")

            ' CampaignKey and EstimateKey fall back to 0 and InvoiceBy to the OneLine constant;
            ' all three are passed unchanged to spFixedFeesGetCampaignDetails further down.
            Dim campaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0, "")
            Dim invoiceBy As String = u.OverrideBlank(parms("InvoiceBy"), kInvoiceByOnLine)
            Dim estimateKey As Long = u.OverrideBlank(parms("EstimateKey"), 0, "")


            'Get the campaign information
            Dim campaignStuff As ASObject = getCampaignInfo(campaignKey)
            ' The header is kept in campaignStuff as well as sent to the client, because its
            ' GLCompanyKey seeds the invoice options below.
            data.Add("campaign", campaignStuff)

            'setup the invoice options (this should be a default, not a invoice/project setting)
            Dim dtToday As Date = Today
            ' The posting date is worked out from today's month and year alone; the day of the
            ' month plays no part.
            Dim reqMonth As Integer = dtToday.Month
            Dim reqYear As Integer = dtToday.Year
            ' Rebuilding the date as month/01/year gives the first of the current month, and
            ' subtracting one day lands on the last day of the previous month. Run in January,
            ' this gives the last day of the previous December; run in March, the last day of
            ' February, 28 or 29 as the year gives.
            dtToday = CDate(reqMonth & "/01/" & reqYear)

            'get the last day of the prev month
            dtToday = dtToday.AddDays(-1)
            ' The default invoice options. Rollup starts at 0 and ClassKey comes from the
            ' DefaultClassKey preference, so a company with no default class sends ClassKey 0.
            Dim ffOptions As New ASObject From {
                 {"PostingDate", dtToday},
                 {"Rollup", 0},
                 {"ClassKey", u.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0, "")}
             }
            ' Only a positive default class is looked up. ClassID and ClassName are added only
            ' when sptClassGet returns a row, so the client gets neither key when there is no
            ' default class or the class is not found.
            If ffOptions("ClassKey") > 0 Then
                d.RemoveParameters()
                d.AddParameter("@ClassKey", u.OverrideBlank(ffOptions("ClassKey"), 0, ""))
                Dim dr As DataRow = d.ExecuteDataRow("sptClassGet")
                If d.Populated Then
                    ffOptions("ClassID") = u.OverrideNull(dr("ClassID"), "")
                    ffOptions("ClassName") = u.OverrideNull(dr("ClassName"), "")
                End If
            End If
            ' The GL company in the options comes from the campaign header, not from the class,
            ' and falls back to 0 when the campaign has none.
            ffOptions("GLCompanyKey") = u.OverrideBlank(campaignStuff("GLCompanyKey"), 0, "")

            data.Add("ffoptions", ffOptions)

            'get the campaign details
            d.RemoveParameters()
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@InvoiceBy", invoiceBy)

            ' The result tables are used by position: 0 campaign amounts, 1 estimates, 2 campaign
            ' lines, 3 previous invoices. The stored procedure has to keep that order, or the keys
            ' sent to the client would carry the wrong tables.
            Dim ds As DataSet = d.ExecuteDataset("spFixedFeesGetCampaignDetails")

            'send bach the campaign amounts
            data.Add("campaignamounts", ds.Tables(0))

            'send back the estimate list
            data.Add("estimates", ds.Tables(1))

            'send back the campaign line items
            data.Add("lines", ds.Tables(2))

            'send back the previous invoices
            Dim dataDesc As String = ""
            ' The user session is loaded only when there is at least one earlier invoice, because
            ' its Culture is needed only to format those invoice dates.
            Dim dbInvoiceSession As New DBSession
            Dim dtInvoices As DataTable = ds.Tables(3)
            ' The display column is added before the loop, so every row has a place for the text
            ' written through its DataRowView.
            dtInvoices.Columns.Add("InvoiceNumberDate", GetType(String))
            If dtInvoices.Rows.Count > 0 Then
                dbInvoiceSession.Load("user", userKey)
            End If
            ' Each row gets text like "Invoice: 1042    Date: " followed by the invoice date in
            ' the user's culture. A blank invoice number or date leaves that part empty but keeps
            ' the labels.
            For Each drv As DataRowView In dtInvoices.DefaultView
                dataDesc = "Invoice: "
                dataDesc = dataDesc & u.OverrideNull(drv("InvoiceNumber"), "")
                dataDesc = dataDesc & "    Date: "
                dataDesc = dataDesc & u.FormatDate(u.OverrideNull(drv("InvoiceDate"), ""), dbInvoiceSession.Culture)
                ' Only AdvanceBill equal to 1 adds the "(Advance Bill)" tag; a null value counts
                ' as 0.
                If u.OverrideNull(drv("AdvanceBill"), 0) = 1 Then
                    dataDesc = dataDesc & "  (Advance Bill)"
                End If
                ' Writing through the view updates the rows of dtInvoices itself, so the table
                ' sent under "invoices" carries the new column.
                drv("InvoiceNumberDate") = dataDesc
            Next
            data.Add("invoices", dtInvoices)

            'Get the extra transactions
            Dim thruDate As String = u.OverrideBlank(parms("ThroughDate"), Today, "")
            d.RemoveParameters()
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@EndDate", Microsoft.VisualBasic.FormatDateTime(thruDate, DateFormat.ShortDate))
            ' This is the same query getExtraTransactions runs, and both send the result under the
            ' key "transactions".
            Dim dtExtras As DataTable = d.ExecuteDataTable("spFixedFeesCampaignGetExtras")
            data.Add("transactions", dtExtras)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Reloads only the extra transactions for a campaign up to a new through date and returns
        ''' them under the same "transactions" key loadBilling uses, leaving the rest of the
        ''' screen's data alone.
        ''' </summary>
        Public Function getExtraTransactions(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim campaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0, "")
            'Get the extra transactions
            Dim thruDate As String = u.OverrideBlank(parms("ThroughDate"), Today, "")
            d.RemoveParameters()
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@EndDate", Microsoft.VisualBasic.FormatDateTime(thruDate, DateFormat.ShortDate))
            dt = d.ExecuteDataTable("spFixedFeesCampaignGetExtras")
            data.Add("transactions", dt)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Reads one campaign row with its client name and its open billing reference and turns it
        ''' into an ASObject for the client and for loadBilling's option defaults.
        ''' </summary>
        Private Function getCampaignInfo(ByVal campaignKey As Long) As ASObject

            d.RemoveParameters()
            d.AddParameter("@campaignKey", campaignKey)

            ' MultipleSegments, LayoutKey and ExpensesNotIncluded are forced to 0 when null.
            ' BillingID and BillingKey are each the smallest value among the campaign's tBilling
            ' rows with Status below 5, taken separately, so they can come from different rows and
            ' are NULL when there are none. With the left join, a campaign with no client company
            ' gets a NULL CampaignFullName under SQL Server's default null concatenation.
            Dim sql As String = "select ca.CampaignKey, ca.ClientKey " & vbCrLf &
                ", isnull(ca.MultipleSegments, 0) as MultipleSegments, isnull(ca.LayoutKey, 0) as LayoutKey, isnull(ca.ExpensesNotIncluded,0) as ExpensesNotIncluded " &
                " , ca.CampaignID + ' - ' + ca.CampaignName + ' \ ' + c.CompanyName as CampaignFullName " & vbCrLf &
                " , (select min (b.BillingID) from tBilling b (nolock) where b.Entity = 'Campaign' and b.EntityKey = ca.CampaignKey and b.Status < 5) as BillingID " & vbCrLf &
                " , (select min (b.BillingKey) from tBilling b (nolock) where b.Entity = 'Campaign' and b.EntityKey = ca.CampaignKey and b.Status < 5) as BillingKey " & vbCrLf &
                " from tCampaign ca (nolock) " & vbCrLf &
                " left outer join tCompany c (nolock) on ca.ClientKey = c.CompanyKey " & vbCrLf &
                " where ca.CampaignKey = @campaignKey"
            ' The @campaignKey parameter added above is bound into this text command. The nolock
            ' hints let the read see uncommitted rows.
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            Return u.getASObjectFromDataRow(dr)

        End Function

        ''' <summary>
        ''' Creates one invoice for a campaign from the client's header values, tagged lines and
        ''' tagged extra transactions. Each stage runs only if no error has been recorded so far,
        ''' and InvoiceKey is sent back before the optional tax stage.
        ''' </summary>
        Public Function createCampaignInvoice(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim invoiceKey As Long = 0

            ' The tax preference is read once, up front. A zero value skips the whole tax block at
            ' the end, and the invoice keeps whatever tax spFixedFeesCreateInvoice gave it.
            Dim hasAvalara As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

            ' parameters carries the header values (CampaignKey, TotalToBill, AdvanceBill, flags
            ' and dates); lines and transactions are the rows of the two client grids, each row
            ' with a tagged flag.
            Dim parameters As Object = parms("parameters")
            Dim lines As Array = CType(parms("lines"), Array)
            Dim txs As Array = CType(parms("transactions"), Array)
            Dim invoiceBy As String = u.OverrideBlank(parameters("InvoiceBy"), kInvoiceByOnLine)
            ' #line is a session temp table, so its CREATE, the INSERTs and
            ' spFixedFeesCreateInvoice must all share one connection. AutoCloseConnection stays
            ' False from here until after that procedure has run.
            d.AutoCloseConnection = False

            'Create the tmp table to hold the lines to create
            Dim createTable As String = "CREATE TABLE #line ( "
            '1-Line information
            createTable = createTable & vbTab & "Entity" & vbTab & vbTab & vbTab & "    VARCHAR(50) NULL, " & vbCrLf
            createTable = createTable & vbTab & "EntityKey" & vbTab & vbTab & vbTab & "INT NULL, " & vbCrLf
            createTable = createTable & vbTab & "EntityName" & vbTab & vbTab & vbTab & "VARCHAR(250) NULL, " & vbCrLf
            createTable = createTable & vbTab & "EntityDescription" & vbTab & "TEXT NULL, " & vbCrLf
            'Amounts
            createTable = createTable & vbTab & "BillAmt             MONEY NULL, " & vbCrLf
            createTable = createTable & vbTab & "LineOrder           INT NULL, " & vbCrLf
            'Optional (can be ommitted or set to 0), but will be set from line info
            createTable = createTable & vbTab & "EntityAccountKey" & vbTab & "INT NULL, " & vbCrLf
            createTable = createTable & vbTab & "EntityDepartmentKey" & vbTab & "INT NULL, " & vbCrLf
            createTable = createTable & vbTab & "EntityClassKey" & vbTab & "    INT NULL, " & vbCrLf
            createTable = createTable & vbTab & "Taxable             INT NULL, " & vbCrLf
            createTable = createTable & vbTab & "Taxable2            INT NULL, " & vbCrLf
            createTable = createTable & " InvoiceLineKey      INT NULL, " & vbCrLf
            createTable = createTable & " Selected            INT NULL, " & vbCrLf
            createTable = createTable & " LineKey             INT NULL, " & vbCrLf
            createTable = createTable & " ParentLineKey" & vbTab & vbTab & "INT NULL, " & vbCrLf
            createTable = createTable & " ProjectKey   " & vbTab & vbTab & "INT NULL, " & vbCrLf
            createTable = createTable & " LineType   " & vbTab & "        INT NULL, " & vbCrLf
            createTable = createTable & vbTab & "GPFlag              INT NULL " & vbCrLf
            createTable = createTable & " ) "

            'DB SQL
            d.RemoveParameters()
            ' Parameters are cleared first so none left over from an earlier call go with the
            ' CREATE.
            d.ExecNonQuery(CommandType.Text, createTable)

            ' Only Segment and Item/Service modes take this branch, and Project mode the next one;
            ' in OneLine mode #line is created but left empty when spFixedFeesCreateInvoice runs.
            If invoiceBy = kInvoiceBySegment Or invoiceBy = kInvoiceByServiceItem Then

                'Populate the temp table
                Dim recurLineOrder As Integer = 1
                For Each plo As Object In lines

                    ' Untagged rows are skipped completely here; a missing tagged value counts as
                    ' 0.
                    Dim recurSelected As Integer = u.OverrideBlank(plo("tagged"), 0, "")
                    If recurSelected = 1 Then

                        d.RemoveParameters()
                        d.AddParameter("@entity", u.OverrideBlank(plo("Entity"), ""))
                        d.AddParameter("@entityKey", u.OverrideBlank(plo("EntityKey"), 0, ""))
                        d.AddParameter("@billAmt", u.OverrideBlank(plo("BillAmt"), 0, "", 2))
                        d.AddParameter("@lineOrder", CStr(recurLineOrder))
                        d.AddParameter("@lineKey", u.OverrideBlank(plo("LineKey"), 0, ""))
                        d.AddParameter("@parentLineKey", u.OverrideBlank(plo("ParentLineKey"), 0, ""))

                        createTable = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, LineKey, ParentLineKey ) " &
                            " Values ( @entity, @entityKey, @billAmt, @lineOrder, @lineKey, @parentLineKey)"

                        ' The counter moves before the insert runs, so an insert that fails still
                        ' uses up its LineOrder and leaves a gap.
                        recurLineOrder += 1
                        ' A failed insert records an error and the loop goes on.
                        ' spFixedFeesCreateInvoice is still called afterwards, and only the later
                        ' steps test errorsExist.
                        Try
                            d.ExecNonQuery(CommandType.Text, createTable)
                        Catch ex As Exception
                            appendError("An error occurred while saving lines before creating the invoice.")
                        End Try
                    End If
                Next

            End If

            ' Project mode inserts every grid row, tagged or not, and stores the tag in Selected
            ' together with LineType.
            If invoiceBy = kInvoiceByProject Then

                'when this is by project the lines do not have the campaign segment key
                'no need to track them by line, instead all lines for a timeperiod go into
                'one project invoice

                'Populate the temp table
                Dim recurLineOrder As Integer = 1
                For Each plo As Object In lines

                    d.RemoveParameters()
                    d.AddParameter("@entity", u.OverrideBlank(plo("Entity"), ""))
                    d.AddParameter("@entityKey", u.OverrideBlank(plo("EntityKey"), 0, ""))
                    d.AddParameter("@billAmt", u.OverrideBlank(plo("BillAmt"), 0, "", 2))
                    d.AddParameter("@lineOrder", CStr(recurLineOrder))
                    d.AddParameter("@lineKey", u.OverrideBlank(plo("LineKey"), 0, ""))
                    d.AddParameter("@parentLineKey", u.OverrideBlank(plo("ParentLineKey"), 0, ""))
                    d.AddParameter("@selected", u.OverrideBlank(plo("tagged"), 0, ""))
                    d.AddParameter("@lineType", u.OverrideBlank(plo("LineType"), 0, ""))

                    createTable = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, LineKey, ParentLineKey, Selected, LineType ) " &
                    " Values (@entity,@entityKey,@billAmt,@lineOrder,@lineKey,@parentLineKey,@selected,@lineType)"

                    recurLineOrder += 1
                    Try
                        d.ExecNonQuery(CommandType.Text, createTable)
                    Catch ex As Exception
                        appendError("An error occurred while saving lines before creating the invoice.")
                    End Try
                Next

            End If

            'Create the campaign invoice
            d.RemoveParameters()
            ' The invoice is created for the entity "tCampaign", with EntityKey taken from
            ' CampaignKey in parameters. The invoice mode, user and amount travel with it; the
            ' procedure can read the lines from #line in the same session.
            d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tCampaign")
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.OverrideBlank(parameters("CampaignKey"), 0, ""))
            d.AddParameter("@InvoiceBy", SqlDbType.VarChar, 20, invoiceBy)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameterDec("@InvoiceAmount", u.OverrideBlank(parameters("TotalToBill"), 0, "", 2))
            ' A blank AdvanceBill is sent to the procedure as 1 here, while the local advancedBill
            ' flag further down treats a blank value as 0.
            d.AddParameter("@AdvanceBilling", SqlDbType.Int, 16, u.OverrideBlank(parameters("AdvanceBill"), 1, ""))
            d.AddParameter("@DefaultClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("ClassKey"), 0, "")))
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("EstimateKey"), 0, "")))
            d.AddParameter("@DefaultDepartmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parameters("DepartmentKey"), 0, "")))
            d.AddParameter("@AddProjectDescription", SqlDbType.Int, 16, u.OverrideBlank(parameters("AddProjectDescription"), 0, ""))
            ' UpdateSchedule is always 1 on this path.
            d.AddParameter("@UpdateSchedule", SqlDbType.Int, 16, 1)
            Try
                ' A positive return value is the new invoice key; zero or negative values are
                ' error codes decoded below, and invoiceKey then stays 0.
                d.ExecNonQuery("spFixedFeesCreateInvoice")
                If d.ErrorCount = 0 Then
                    If d.ReturnValue > 0 Then
                        invoiceKey = d.ReturnValue
                    Else
                        ' -2 and -1 have their own messages. Neither falls in the numeric ranges
                        ' tested next, so each adds exactly one message.
                        Select Case d.ReturnValue
                            Case -2
                                appendError("Some projects have different GL companies, one invoice per GL company must be created")
                            Case -1
                                appendError("A class is missing")
                        End Select
                        ' The two ranges decide the wording: -1003 gives "The invoice could not be
                        ' created, an error -1003 occurred." and -2005 gives the invoice line
                        ' message. Values such as -5001, or any value from -3 to -999, add no
                        ' message here.
                        If d.ReturnValue > -2000 And d.ReturnValue <= -1000 Then
                            appendError("The invoice could not be created, an error " & d.ReturnValue & " occurred.")
                        End If
                        If d.ReturnValue > -3000 And d.ReturnValue <= -2000 Then
                            appendError("An invoice line could not be created, an error " & d.ReturnValue & " occurred.")
                        End If
                    End If
                Else
                    ' A nonzero ErrorCount after the call gives this generic message whatever the
                    ' return value was.
                    appendError("An unexpected error occurred while creating the invoice")
                End If
            Catch ex As Exception
                appendError("An unexpected error occurred while creating the invoice." & vbCrLf & ex.Message)
            End Try
            ' The #line work is done, so the connection goes back to closing automatically until
            ' the next temp-table span below.
            d.AutoCloseConnection = True


            'log the event for the v7 audit trail
            If Not errorsExist Then
                Dim invRow As DataRow = f.GetInvoiceRow(invoiceKey)
                Dim invEventDetailDesc As String = ""
                If u.OverrideNull(invRow("InvoiceNumber")).Length > 0 Then
                    invEventDetailDesc = "Invoice " & invRow("InvoiceNumber") & " was generated through campaign billing."
                Else
                    invEventDetailDesc = "Invoice was generated through campaign billing."
                End If
                ' The event is recorded against "Client Invoice" and the new invoice key, with the
                ' invoice's ProjectKey or 0.
                f.LogEvent(userKey, "Client Invoice", invoiceKey, "Invoice Created", u.OverrideNull(invRow("ProjectKey"), 0), invEventDetailDesc, "", "", 0)
            End If


            ' includeTX is read from the ExpensesNotIncluded value in parameters. Here a blank
            ' AdvanceBill counts as 0, so extras and mark-as-billed run unless the client sends 1.
            Dim includeTX As Long = u.OverrideBlank(parameters("ExpensesNotIncluded"), 0, "")
            Dim advancedBill As Long = u.OverrideBlank(parameters("AdvanceBill"), 0, "")
            Dim markAsBilled As Long = u.OverrideBlank(parameters("MarkAsBilled"), 0, "")

            'Add extra transactions
            d.AutoCloseConnection = False
            ' Extra transactions are attached only when the flag is 1, the invoice is not an
            ' advance bill and no earlier step has failed.
            If includeTX = 1 And advancedBill = 0 And Not errorsExist Then

                'Populate the temp table with the status and write-off action for non-WIP trans
                createTable = "create table #tProcWIPKeys ( " &
                "EntityType varchar(20) null " &
                ",EntityKey varchar(50) null " &
                ",Action int null " &
                ",InvoiceLineKey  int null" &
                ",WriteOff int null" &
                ",BillingID int null" &
                ",WIPPostingInKey int null" &
                ",WIPPostingOutKey int null" &
                ")"

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, createTable)

                'Loop thru the lines to add the tmp records
                For Each ntx As Object In txs
                    ' The Type and TranKey parameters are added for every row, but an INSERT runs
                    ' only for rows tagged 1.
                    Dim tagged As Integer = u.OverrideBlank(ntx("tagged"), 0, "")

                    d.RemoveParameters()
                    d.AddParameter("@type", u.OverrideBlank(ntx("Type"), ""))
                    d.AddParameter("@tranKey", u.OverrideBlank(ntx("TranKey"), ""))
                    If tagged = 1 Then

                        createTable = "INSERT #tProcWIPKeys ( EntityType, EntityKey) " &
                                    " Values (@type, @tranKey) "

                        Try
                            d.ExecNonQuery(CommandType.Text, createTable)
                        Catch ex As Exception
                            ' A failed insert adds the "-4001" code and the loop goes on;
                            ' spFixedFeesTransactionsAddExtras is still called below.
                            appendError("-4001")
                        End Try
                    End If

                Next

                ' The extras are attached to the new invoice by campaign, with @ProjectKey passed
                ' as NULL.
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey)
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBNull.Value)
                d.AddParameter("@CampaignKey", SqlDbType.Int, 16, u.OverrideBlank(parameters("CampaignKey"), 0, ""))
                d.ExecNonQuery("spFixedFeesTransactionsAddExtras")
                ' A negative result sets invoiceKey to 0, so the response reports no invoice; no
                ' delete is issued here for the invoice already created.
                If d.ReturnValue < 0 Then
                    invoiceKey = 0
                    appendError("-4001")
                End If

            End If
            d.AutoCloseConnection = True

            ' Marking the campaign's transactions as billed runs only when requested, not for
            ' advance bills, and only after every earlier step has succeeded. ThroughDate is
            ' passed as given.
            If markAsBilled = 1 And advancedBill = 0 And Not errorsExist Then

                d.RemoveParameters()
                d.AddParameter("@ThroughDate", u.OverrideBlank(parameters("ThroughDate")))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@CampaignKey", u.OverrideBlank(parameters("CampaignKey"), 0, ""))
                d.ExecNonQuery("spFixedFeesCampaignTransactionsMarkAsBilled")

            End If

            ' InvoiceKey goes into the response before the tax work, so each early return in the
            ' tax block still reports it. It is 0 when creation or the extras step failed.
            response("InvoiceKey") = invoiceKey

            ' The stored invoice row is read back here; it decides the advance-bill tax path and,
            ' as invoiceHeader, is handed on for the tax request.
            Dim oInvoice As ASObject = u.getASObjectFromDataRow(f.GetInvoiceRow(invoiceKey))

            ' The whole tax calculation is skipped when the tax preference is 0.
            If hasAvalara <> 0 Then
                'if this is an advance bill turn off tax calculation
                If u.OverrideBlank(oInvoice("AdvanceBill"), 0, "") = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    d.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    d.AddParameter("@SalesTaxAmount", 0)
                    d.ExecNonQuery("sptInvoiceUpdateTaxAvalara")

                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    d.ExecNonQuery("sptInvoiceRecalcAmounts")
                    Return setResponse()
                End If

                ' The GL company picks the from-address used for tax. It starts from the invoice
                ' row and may be replaced just below.
                Dim glCompanyKey As Integer = u.OverrideBlank(oInvoice("GLCompanyKey"), 0, "")

                Dim invoiceLine As Object
                Dim invoiceLines As Array
                ' invoiceLinesHash maps each InvoiceLineKey to its line object so tax returned per
                ' detail can be added up per line. The lists below sort lines into the expenses,
                ' labor and manualLines groups sent for tax.
                Dim invoiceLinesHash As New Hashtable
                Dim lineKeysList As New ArrayList
                Dim expensesList As New ArrayList
                Dim laborList As New ArrayList
                Dim manualLinesList As New ArrayList

                data("invoiceHeader") = oInvoice

                'Get the GL Entity to use
                If u.OverrideBlank(oInvoice("CampaignKey"), 0, "") > 0 And glCompanyKey = 0 Then
                    Dim hProject As ASObject = u.getASObjectFromDataRow(f.GetProjectRow(u.OverrideBlank(oInvoice("ProjectKey"), 0, "")))
                    glCompanyKey = u.OverrideBlank(hProject("GLCompanyKey"), 0, "")
                End If

                ' A missing from-address or client address stops tax work with "-701" or "-702".
                ' Unlike the tax-code failures below, the invoice is not deleted on these paths.
                Dim fromAddress As ASObject = f.GetCompanyAddress(glCompanyKey, companyKey)
                If fromAddress Is Nothing OrElse fromAddress.Count = 0 Then
                    appendError("-701")
                    Return setResponse()
                End If
                Dim toAddress As ASObject = f.GetClientAddress(oInvoice("ClientKey"), 0)
                If toAddress Is Nothing OrElse toAddress.Count = 0 Then
                    appendError("-702")
                    Return setResponse()
                End If
                data("fromAddress") = fromAddress
                data("toAddress") = toAddress

                ' sptInvoiceGetDetail is read by position: table 1 gives the invoice lines and
                ' table 3 the rows added to the expenses group further down.
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey)
                d.AddParameter("@AllDetails", 1)
                d.AddParameter("@Platinum", 1)
                'Line info
                Dim dsData As DataSet = d.ExecuteDataset("sptInvoiceGetDetail")
                Dim dt As DataTable = dsData.Tables(1)

                invoiceLines = u.getArrayFromDataTable(dt)
                data("invoiceLines") = invoiceLines

                ' Despite the name, these rows are sent for tax as expense lines, and only when
                ' includeTX is 1.
                Dim taxLines As Array = u.getArrayFromDataTable(dsData.Tables(3))

                ' Only the first line with a given InvoiceLineKey goes into the hash, with
                ' TotalTaxes starting at 0, so tax for a duplicated key is added to that first
                ' object.
                For Each invoiceLine In invoiceLines
                    If Not invoiceLinesHash.Contains(invoiceLine("InvoiceLineKey")) Then
                        invoiceLine("TotalTaxes") = 0
                        invoiceLinesHash.Add(invoiceLine("InvoiceLineKey"), invoiceLine)
                    End If
                Next

                Dim taxCodeRow As DataRow
                Dim avatax As AvalaraAvaTax
                Dim avatxResponse As AvaTaxResponse

                ' In OneLine mode every line that qualifies is sent as a manual line under the
                ' campaign itself.
                If kInvoiceByOnLine = invoiceBy And Not errorsExist Then

                    For Each ln As Object In invoiceLines
                        ' A line qualifies only with LineType 2 and BillFrom 1, and it must either
                        ' sit at a level above 0 or be a level-0 line with a positive TotalAmount.
                        ' A level-0 line with TotalAmount 0 is skipped; a level-1 line with
                        ' TotalAmount 0 is kept.
                        If (u.OverrideBlank(ln("LineType"), 1, "") = 2 And (u.OverrideBlank(ln("LineLevel"), 0, "") > 0 Or (u.OverrideBlank(ln("LineLevel"), 0, "") = 0 And u.OverrideBlank(ln("TotalAmount")) > 0))) And u.OverrideBlank(ln("BillFrom"), 1, "") = 1 Then

                            'Save the lines for the campaign
                            ln("Entity") = "MN"
                            ' EntityKey keeps the line's own value and otherwise falls back to the
                            ' line's CampaignKey, then the invoice's.
                            ln("EntityKey") = u.OverrideBlank(ln("EntityKey"), u.OverrideBlank(ln("CampaignKey"), oInvoice("CampaignKey")))

                            d.RemoveParameters()
                            d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                            d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                            d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                            d.AddParameter("@TaskKey", ln("TaskKey"))
                            d.AddParameter("@Entity", "MN")
                            d.AddParameter("@EntityKey", u.OverrideBlank(ln("EntityKey"), oInvoice("CampaignKey")))

                            'Get the avalara tax code hierarchy
                            taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                            If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                d.RemoveParameters()
                                d.AddParameter("@InvoiceKey", invoiceKey)
                                ' This branch calls sptInvoiceDelete without
                                ' @RemoveActionLogRecord, while the project-level, segment
                                ' zero-key, expense-row and sales-tax failure paths pass 1.
                                d.ExecNonQuery("sptInvoiceDelete")
                                appendError("-706")
                                Return setResponse()
                            End If
                            'Policy MU-27
                            ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                            ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                            ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                            'Key Value
                            ln("Key") = ln("InvoiceLineKey") & "|" & u.OverrideBlank(ln("EntityKey"), ln("InvoiceOrder"))

                            ln("AmountBilled") = ln("TotalAmount")

                            ln("Type") = "MN"
                            ' In OneLine mode each manual line is named after the campaign, not
                            ' after its own subject.
                            ln("ItemID") = oInvoice("CampaignID")
                            ln("ItemName") = oInvoice("CampaignName")

                            If u.OverrideBlank(ln("ProjectKey"), 0, "") > 0 Then
                                ' A tax address is added only when the line has a project;
                                ' otherwise none is set on the line.
                                ln("TaxAddress") = f.GetProjectAddress(ln("ProjectKey"))
                            End If

                            If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                lineKeysList.Add(ln("InvoiceLineKey"))
                            End If

                            manualLinesList.Add(ln)

                        End If
                    Next
                End If

                ' In project mode, qualifying level-0 lines with a positive amount become campaign
                ' manual lines with EntityKey 1; other qualifying lines keep their own Entity, or
                ' "MN" when it is blank.
                If kInvoiceByProject = invoiceBy And Not errorsExist Then
                    For Each ln As Object In invoiceLines
                        If (u.OverrideBlank(ln("LineType"), 1, "") = 2 And (u.OverrideBlank(ln("LineLevel"), 0, "") > 0 Or (u.OverrideBlank(ln("LineLevel"), 0, "") = 0 And u.OverrideBlank(ln("TotalAmount")) > 0))) And u.OverrideBlank(ln("BillFrom"), 1, "") = 1 Then

                            If u.OverrideBlank(ln("LineLevel"), 0, "") = 0 And u.OverrideBlank(ln("TotalAmount")) > 0 Then

                                'Save the lines for the campaign
                                ln("Entity") = "MN"
                                ' The fixed EntityKey 1 makes the key "InvoiceLineKey|1" and sets
                                ' ItemID to 1 for every such line.
                                ln("EntityKey") = 1

                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                                d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                                d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                                d.AddParameter("@TaskKey", ln("TaskKey"))
                                d.AddParameter("@Entity", "MN")
                                d.AddParameter("@EntityKey", u.OverrideBlank(ln("EntityKey"), 0, ""))

                                'Get the avalara tax code hierarchy
                                taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                    'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.AddParameter("@RemoveActionLogRecord", 1)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-706")
                                    Return setResponse()
                                End If

                                'Policy MU-27
                                ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                                ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                                ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                                'Key Value
                                ln("Key") = ln("InvoiceLineKey") & "|" & u.OverrideBlank(ln("EntityKey"), ln("InvoiceOrder"))

                                ln("AmountBilled") = ln("TotalAmount")

                                ln("Type") = "MN"
                                ln("ItemID") = ln("EntityKey")
                                ln("ItemName") = ln("LineSubject")

                                If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                    lineKeysList.Add(ln("InvoiceLineKey"))
                                End If

                                If u.OverrideBlank(ln("ProjectKey"), u.OverrideBlank(oInvoice("ProjectKey"), 0, ""), "") > 0 Then
                                    ln("TaxAddress") = f.GetProjectAddress(u.OverrideBlank(ln("ProjectKey")))
                                End If

                                manualLinesList.Add(ln)

                            Else

                                ' For lines below level 0 the Entity sent for the tax code is the
                                ' line's own, and the key keeps the line's EntityKey.
                                ln("Entity") = u.OverrideBlank(ln("Entity"), "MN")
                                ln("EntityKey") = ln("EntityKey")

                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                                d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                                d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                                d.AddParameter("@TaskKey", ln("TaskKey"))
                                d.AddParameter("@Entity", u.OverrideBlank(ln("Entity"), "MN"))
                                d.AddParameter("@EntityKey", ln("EntityKey"))

                                'Get the avalara tax code hierarchy
                                taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                    'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-706")
                                    Return setResponse()
                                End If

                                'Policy MU-27
                                ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                                ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                                ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                                'Key Value
                                ln("Key") = ln("InvoiceLineKey") & "|" & u.OverrideBlank(ln("EntityKey"), ln("InvoiceOrder"))

                                ln("AmountBilled") = ln("TotalAmount")

                                ln("Type") = "MN"
                                ln("ItemID") = ln("EntityKey")
                                ln("ItemName") = ln("LineSubject")

                                If u.OverrideBlank(ln("ProjectKey"), 0, "") > 0 Then
                                    ln("TaxAddress") = f.GetProjectAddress(ln("ProjectKey"))
                                End If

                                If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                    lineKeysList.Add(ln("InvoiceLineKey"))
                                End If

                                manualLinesList.Add(ln)

                            End If
                        End If
                    Next
                End If

                ' Segment and Item/Service modes sort qualifying lines by what they bill. A
                ' positive-amount line with EntityKey 0 goes as a manual line, tItem lines as
                ' expenses, tService lines as labor and tCampaignSegment lines as manual lines;
                ' qualifying lines with any other Entity go into no group.
                If (kInvoiceBySegment = invoiceBy Or kInvoiceByServiceItem = invoiceBy) And Not errorsExist Then
                    For Each ln As Object In invoiceLines
                        If (u.OverrideBlank(ln("LineType"), 1, "") = 2 And (u.OverrideBlank(ln("LineLevel"), 0, "") > 0 Or (u.OverrideBlank(ln("LineLevel"), 0, "") = 0 And u.OverrideBlank(ln("TotalAmount")) > 0))) And u.OverrideBlank(ln("BillFrom"), 1, "") = 1 Then
                            ' This test comes before the Entity checks, so a zero-key line with a
                            ' positive amount is a manual line whatever its Entity is.
                            If u.OverrideBlank(ln("EntityKey"), 0, "") = 0 And u.OverrideBlank(ln("TotalAmount")) > 0 Then
                                ln("Entity") = "MN"
                                ln("EntityKey") = 1

                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                                d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                                d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                                d.AddParameter("@TaskKey", ln("TaskKey"))
                                d.AddParameter("@Entity", "MN")
                                d.AddParameter("@EntityKey", u.OverrideBlank(ln("EntityKey"), 0, ""))

                                'Get the avalara tax code hierarchy
                                taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                    'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.AddParameter("@RemoveActionLogRecord", 1)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-706")
                                    Return setResponse()
                                End If

                                'Policy MU-27
                                ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                                ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                                ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                                'Key Value
                                ln("Key") = ln("InvoiceLineKey") & "|" & u.OverrideBlank(ln("EntityKey"), ln("InvoiceOrder"))

                                ln("AmountBilled") = ln("TotalAmount")

                                ln("Type") = "MN"
                                ln("ItemID") = ln("EntityKey")
                                ln("ItemName") = ln("LineSubject")

                                If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                    lineKeysList.Add(ln("InvoiceLineKey"))
                                End If

                                If u.OverrideBlank(ln("ProjectKey"), u.OverrideBlank(oInvoice("ProjectKey"), 0, ""), "") > 0 Then
                                    ln("TaxAddress") = f.GetProjectAddress(u.OverrideBlank(ln("ProjectKey")))
                                End If

                                manualLinesList.Add(ln)

                            ElseIf u.OverrideBlank(ln("Entity")) = "tItem" Then

                                ln("Entity") = ln("Entity")
                                ln("EntityKey") = ln("EntityKey")

                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                                d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                                d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                                d.AddParameter("@TaskKey", ln("TaskKey"))
                                d.AddParameter("@Entity", ln("Entity"))
                                d.AddParameter("@EntityKey", ln("EntityKey"))

                                'Get the avalara tax code hierarchy
                                taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                    'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-706")
                                    Return setResponse()
                                End If

                                'Policy MU-27
                                ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                                ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                                ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                                'Key Value
                                ln("Key") = ln("InvoiceLineKey") & "|" & ln("EntityKey")

                                ln("AmountBilled") = ln("TotalAmount")

                                ln("Type") = ln("Entity")
                                ln("BilledItem") = ln("EntityKey")
                                ln("BilledItemID") = ln("EntityKey")
                                ln("BilledItemName") = ln("LineSubject")

                                If u.OverrideBlank(ln("ProjectKey"), 0, "") > 0 Then
                                    ln("TaxAddress") = f.GetProjectAddress(ln("ProjectKey"))
                                End If

                                If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                    lineKeysList.Add(ln("InvoiceLineKey"))
                                End If

                                expensesList.Add(ln)

                            ElseIf ln("Entity") = "tService" Then

                                ln("Entity") = ln("Entity")
                                ln("EntityKey") = ln("EntityKey")

                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                                d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                                d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                                d.AddParameter("@TaskKey", ln("TaskKey"))
                                d.AddParameter("@Entity", ln("Entity"))
                                d.AddParameter("@EntityKey", ln("EntityKey"))

                                'Get the avalara tax code hierarchy
                                taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                    'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-706")
                                    Return setResponse()
                                End If

                                'Policy MU-27
                                ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                                ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                                ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                                'Key Value
                                ln("Key") = ln("InvoiceLineKey") & "|" & ln("EntityKey").ToString.ToUpper

                                ln("BilledHours") = ln("Quantity")
                                ln("BilledAmount") = ln("TotalAmount")
                                ln("BilledService") = ln("EntityKey")
                                ln("BilledServiceCode") = ln("EntityKey")
                                ln("BilledServiceDescription") = ln("LineSubject")

                                If u.OverrideBlank(ln("ProjectKey"), 0, "") > 0 Then
                                    ln("TaxAddress") = f.GetProjectAddress(ln("ProjectKey"))
                                End If

                                If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                    lineKeysList.Add(ln("InvoiceLineKey"))
                                End If

                                laborList.Add(ln)

                            ElseIf ln("Entity") = "tCampaignSegment" Then
                                ln("Entity") = ln("Entity")
                                ln("EntityKey") = ln("EntityKey")

                                d.RemoveParameters()
                                d.AddParameter("@ClientKey", u.OverrideBlank(ln("ClientKey"), u.OverrideBlank(oInvoice("ClientKey"), 0, ""), ""))
                                d.AddParameter("@CampaignKey", u.OverrideBlank(ln("CampaignKey"), u.OverrideBlank(oInvoice("CampaignKey"), 0, ""), ""))
                                d.AddParameter("@ProjectKey", u.OverrideBlank(ln("ProjectKey")))
                                d.AddParameter("@TaskKey", ln("TaskKey"))
                                d.AddParameter("@Entity", ln("Entity"))
                                d.AddParameter("@EntityKey", ln("EntityKey"))

                                'Get the avalara tax code hierarchy
                                taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                                If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                                    'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-706")
                                    Return setResponse()
                                End If

                                'Policy MU-27
                                ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Entity"))
                                ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("EntityKey"))
                                ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                                'Key Value
                                ln("Key") = ln("InvoiceLineKey") & "|" & u.OverrideBlank(ln("EntityKey"), ln("InvoiceOrder"))

                                ln("AmountBilled") = ln("TotalAmount")

                                ln("Type") = "MN"
                                ln("ItemID") = ln("CampaignSegmentKey")
                                ln("ItemName") = ln("LineSubject")

                                If u.OverrideBlank(ln("ProjectKey"), 0, "") > 0 Then
                                    ln("TaxAddress") = f.GetProjectAddress(ln("ProjectKey"))
                                End If

                                If Not lineKeysList.Contains(ln("InvoiceLineKey")) Then
                                    lineKeysList.Add(ln("InvoiceLineKey"))
                                End If

                                manualLinesList.Add(ln)
                            End If
                        End If
                    Next
                End If

                'Add any expenses
                If taxLines.Length > 0 And includeTX = 1 Then
                    For Each ln As Object In taxLines

                        'Hack since data objects are tType and grid objects are Type
                        ln("Entity") = ln("Type")
                        ln("EntityKey") = ln("BilledItem")

                        'The grid does not send us the required fields so they must be looked up
                        d.RemoveParameters()
                        d.AddParameter("@ClientKey", ln("ClientKey"))
                        d.AddParameter("@ProjectKey", ln("ProjectKey"))
                        d.AddParameter("@TaskKey", ln("TaskKey"))
                        d.AddParameter("@Entity", ln("Type"))
                        d.AddParameter("@EntityKey", ln("BilledItem"))

                        'Get the avalara tax code hierarchy
                        taxCodeRow = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If taxCodeRow Is Nothing OrElse u.OverrideNull(taxCodeRow("AvalaraTaxCode")) = "" Then
                            'There is a problem with the tax code.  The invoice will be deleted so it can be started all over.
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", invoiceKey)
                            d.AddParameter("@RemoveActionLogRecord", 1)
                            d.ExecNonQuery("sptInvoiceDelete")
                            appendError("-706")
                            Return setResponse()
                        End If

                        'Policy MU-27
                        ln("Ref1") = u.OverrideBlank(taxCodeRow("Level"), ln("Type"))
                        ln("Ref2") = u.OverrideBlank(taxCodeRow("LevelKey"), ln("BilledItem"))
                        ln("AvalaraTaxCode") = taxCodeRow("AvalaraTaxCode")

                        'Key Value
                        ln("Key") = ln("InvoiceLineKey") & "|" & ln("KeyFld")

                        If u.OverrideBlank(ln("ProjectKey"), 0, "") > 0 Then
                            ln("TaxAddress") = f.GetProjectAddress(ln("ProjectKey"))
                        End If

                        expensesList.Add(ln)

                    Next
                End If

                ' The three groups are stored as arrays in data before the tax call below, which
                ' receives response.
                data("expenses") = expensesList.ToArray
                data("labor") = laborList.ToArray
                data("manualLines") = manualLinesList.ToArray

                ' The tax object is built for the company, the user and the GL company resolved
                ' above, so the from-address and GL company must already be settled.
                avatax = New AvalaraAvaTax(companyKey, userKey, glCompanyKey, False)

                avatxResponse = New AvaTaxResponse(Nothing)

                ' Every data entry set above (invoiceHeader, addresses, invoiceLines and the three
                ' groups) is filled before response is passed to this call.
                avatxResponse = avatax.adjustTransactionDORLEMEX(response)
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey)
                ' The stored tax detail is deleted before the result is checked, so when the call
                ' reports an error the invoice is left with no tax detail and no recalculation.
                d.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                If u.OverrideBlank(avatxResponse.errorMessage) = "" And avatxResponse.hasError = False Then
                    'Loop thru the lines
                    Dim entityType As String
                    Dim entityKey As Integer
                    Dim thisLine As ASObject
                    Dim taxRate As Decimal
                    Dim invoiceKeyKey As Array 'split to get the invoice key
                    Dim invoiceLineKey As Integer
                    Dim invTaxLineKey As String
                    ' The response holds lines, each with tax details; every detail becomes one
                    ' invoice tax row and one line tax row.
                    For Each txline As Object In avatxResponse.resp("lines")
                        For Each tx As Object In txline("details")
                            ' The returned fraction is stored as a percentage: a rate of 0.0625
                            ' becomes 6.25.
                            taxRate = tx("rate") * 100
                            invoiceKeyKey = CType(txline("itemCode").Split("|"), Array)
                            entityType = invoiceKeyKey(0)
                            entityKey = invoiceKeyKey(1)
                            invoiceKeyKey = CType(txline("lineNumber").Split("|"), Array)
                            invoiceLineKey = invoiceKeyKey(0)
                            invTaxLineKey = invoiceKeyKey(1)
                            d.RemoveParameters()
                            d.AddParameter("@CompanyKey", companyKey)
                            d.AddParameter("@AvalaraTaxCode", txline("taxCode"))
                            d.AddParameter("@TaxName", tx("taxName"))
                            d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, taxRate, 24, 12)
                            d.AddParameter("@RegionID", SqlDbType.Int, u.OverrideBlank(tx("taxRegionId"), 0, ""))
                            d.AddParameter("@Region", tx("region"))
                            d.AddParameter("@JurisTypeCode", tx("jurisType"))
                            d.AddParameter("@JurisType", tx("jurisdictionType"))
                            d.AddParameter("@JurisCode", tx("jurisCode"))
                            d.AddParameter("@JurisID", SqlDbType.BigInt, u.OverrideBlank(tx("jurisdictionId"), 0, ""))
                            d.AddParameter("@JurisName", tx("jurisName"))
                            d.AddParameter("@RateRuleID", u.OverrideBlank(tx("rateRuleId")))
                            ' The local sales tax record for this jurisdiction is looked up or
                            ' updated first. A missing row or blank SalesTaxKey deletes the
                            ' invoice and returns "-705".
                            Dim drSalesTax As DataRow = d.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
                            If Not drSalesTax Is Nothing Then
                                If u.OverrideNull(drSalesTax("SalesTaxKey")) = "" Then
                                    'A sales tax key was not found, the ubery table has not been updated.  Push the brakes.
                                    d.RemoveParameters()
                                    d.AddParameter("@InvoiceKey", invoiceKey)
                                    d.AddParameter("@RemoveActionLogRecord", 1)
                                    d.ExecNonQuery("sptInvoiceDelete")
                                    appendError("-705")
                                    Return setResponse()
                                End If
                            Else
                                'A sales tax key was not found, the ubery table has not been updated.  Push the brakes.
                                d.RemoveParameters()
                                d.AddParameter("@InvoiceKey", invoiceKey)
                                d.AddParameter("@RemoveActionLogRecord", 1)
                                d.ExecNonQuery("sptInvoiceDelete")
                                appendError("-705")
                                Return setResponse()
                            End If

                            ' The key read here is stored on both the invoice tax row and the line
                            ' tax row.
                            Dim salestaxKey As Integer = drSalesTax("SalesTaxKey")

                            'Insert the sales tax line
                            d.RemoveParameters()
                            d.AddParameter("@InvoiceKey", invoiceKey)
                            d.AddParameter("@InvoiceLineKey", invoiceLineKey)
                            d.AddParameter("@KeyFld", invTaxLineKey)
                            d.AddParameter("@Entity", entityType)
                            d.AddParameter("@EntityKey", entityKey)
                            'This is not used currently, may change when policy for policy MU-27
                            d.AddParameter("@CodeLevelEntity", u.OverrideBlank(txline("ref1"), entityType))
                            d.AddParameter("@CodeLevelEntityKey", u.OverrideBlank(txline("ref2"), entityKey, ""))
                            d.AddParameter("@AvalaraTaxCode", txline("taxCode"))
                            d.AddParameter("@TaxName", tx("taxName"))
                            d.AddParameter("@TaxableAmount", SqlDbType.Money, 16, tx("taxableAmount"))
                            d.AddParameter("@TaxRate", SqlDbType.Decimal, 16, taxRate, 24, 12)
                            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, tx("tax"))
                            d.AddParameter("@AvalaraTransactionID", avatxResponse.resp("id"))
                            d.AddParameter("@RegionID", SqlDbType.Int, tx("taxRegionId"))
                            d.AddParameter("@Region", tx("region"))
                            d.AddParameter("@JurisTypeCode", tx("jurisType"))
                            d.AddParameter("@JurisType", tx("jurisdictionType"))
                            d.AddParameter("@JurisCode", tx("jurisCode"))
                            d.AddParameter("@JurisID", SqlDbType.BigInt, tx("jurisdictionId"))
                            d.AddParameter("@JurisName", tx("jurisName"))
                            d.AddParameter("@SalesTaxKey", salestaxKey)
                            'use this to update the tax on the detail line.
                            d.AddParameter("@TotalAmount", SqlDbType.Money, 16, txline("lineAmount"))
                            Dim invoiceTx As Integer
                            ' The identity of the new invoice tax row is read back so the line tax
                            ' row below can point to it.
                            d.AddIdentity("@oIdentity")
                            d.ExecNonQuery("sptInvoiceTaxAvalaraInsert")
                            invoiceTx = d.GetIdentity("@oIdentity")
                            thisLine = invoiceLinesHash(invoiceLineKey)
                            thisLine("TotalTaxes") = thisLine("TotalTaxes") + tx("tax")

                            d.RemoveParameters()
                            d.AddParameter("@InvoiceLineKey", invoiceLineKey)
                            d.AddParameter("@SalesTaxKey", salestaxKey)
                            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, tx("tax"))
                            d.AddParameter("@InvoiceTaxAvalaraKey", invoiceTx)
                            d.AddIdentity("@oIdentity")
                            d.ExecNonQuery("sptInvoiceLineTaxInsert")

                        Next
                    Next

                    ' Every hashed line is written, so lines that got no tax detail are set to 0.
                    For Each ln As DictionaryEntry In invoiceLinesHash
                        thisLine = ln.Value
                        Dim lnKey As Integer = ln.Key
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceLineKey", lnKey)
                        d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, thisLine("TotalTaxes"))
                        d.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")

                    Next
                    'Update the tax on the invoice
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    ' The invoice tax comes from the response's totalTax, not from adding up the
                    ' line totals above.
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, avatxResponse.resp("totalTax"))
                    d.ExecNonQuery("sptInvoiceUpdateTaxAvalara")

                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey)
                    ' Amounts are recalculated last, after the line and invoice tax values are in
                    ' place.
                    d.ExecNonQuery("sptInvoiceRecalcAmounts")

                End If

            End If

            Return setResponse()

            ''Possible error codes
            '-1000 -- Campaign Key not found					
            '-1001 -- No available period							
            '-1002 -- Project not assigned to campaign							
            '-1003 -- Period already invoiced    
            '-1004 -- Lines not generated															
            '-1005 -- Non-billable project for client-level campaign					
            '-1006 -- Non-billable project in campaign							
            '-1007 -- Fixed Fee billing but project is T&M or Non billable  	
            '-1008 -- Fixed Fee campaign is not setup to bill monthly or Fixed Fee period is already invoiced				
            '-1009 -- T&M or NB campaign is not setup to bill on T&M or NB line basis						
            '-1010 -- Campaign summary invoice option has been disabled						                            
            '-5001 -- User key was not found
            '-5002 -- Company key was not found
            '-5003 -- Class key invalid
            '-5004 -- Class is not inactive
            '-5005 -- Class is restricted to user
            '-5006 -- Terms invalid
            '-5008 -- Client key not found (useful??)
            '-5009 -- Invoice already exists
            '-5010 -- PO Number cannot be added (useful??)


        End Function

        ''' <summary>
        ''' Runs the flat-fee project rollup for every project linked to the given campaign; a
        ''' campaign with no projects just returns an empty result.
        ''' </summary>
        Public Function ProjectRollup(request As ASObject) As ASObject

            Dim bOK As Boolean = initRequest(request)
            If Not bOK Then Return response

            Dim fn As New Functions

            Dim campaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0, "")

            d.RemoveParameters()
            d.AddParameter("@campaignKey", campaignKey)
            ' Every project whose CampaignKey matches is included, with no status filter; nolock
            ' allows uncommitted rows to be read.
            Dim sql As String = "select ProjectKey from tProject (nolock) where CampaignKey = @campaignKey"
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
            For Each drv In dv
                Dim projectKey As Long = u.OverrideBlank(drv("ProjectKey"), 0, "")
                ' Each project is rolled up separately with the FlatFees transaction type; the
                ' other arguments are the same fixed values for every project.
                fn.ProjectRollup(0, projectKey, ProjectRollupTranType.FlatFees, 0, 0, 0, 0, 1, 0)
            Next

            Return setResponse()

        End Function


    End Class

End Namespace
