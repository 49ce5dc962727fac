' Handles remote requests for mass billing of media and fixed-fee work. loadMedia and
' loadMediaUnbilledAmount create the same two session temp tables, #tMediaMassBilling and
' #tMediaMassBillingDetail, run spMassBillingGetMedia to fill them, and then read them back.
' loadMedia returns ordered detail rows plus a summary per client, while loadMediaUnbilledAmount
' returns one summed unbilled figure as of a date. getClientDefaults returns a client's invoicing
' defaults. markAsBilled and markCampaignAsBilled stage the selected rows in a #massbillff temp
' table before calling the matching fixed-fees stored procedure.
Imports MELVOTRO
Imports AuthorizeNet

Imports GALTEVIO.Framework

Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Billing
    Partial Public Class MassBilling
        Inherits RemoteObjectHandler

        '*****************************************************************************
        'Media
        '*****************************************************************************
        Public Function loadMedia(ByVal request As ASObject) As ASObject

            ' When initRequest fails, the current response is returned as is, and no table is
            ' created and no query is run.
            If Not initRequest(request) Then
                Return response
            End If

            Dim search As ASObject
            Dim sql As String = ""
            Dim order As String = ""
            Dim order2 As String = ""

            Dim GLCompanyKey As Long

            Dim OfficeKey As Long

            Dim IncludeOHClients As Int16

            ' Every filter comes from the search sub-object, not from parms directly. The second
            ' arguments 0, 0 and 1 are the values given alongside GLCompanyKey, OfficeKey and
            ' IncludeOHClients.
            search = parms("search")
            GLCompanyKey = u.OverrideBlank(search("GLCompanyKey"), 0, "")
            OfficeKey = u.OverrideBlank(search("OfficeKey"), 0, "")
            IncludeOHClients = u.OverrideBlank(search("IncludeOHClients"), 1, "")

            ' An OfficeKey of 0 is sent to the procedure as -1, the value loadMediaUnbilledAmount
            ' passes for its unfiltered total. GLCompanyKey gets no such mapping, so a 0 there is
            ' passed through as 0.
            If OfficeKey = 0 Then
                OfficeKey = -1
            End If

            ' Any exception from table creation, the procedure or the selects goes to appendError,
            ' and the method still returns through setResponse. A result added to data before the
            ' failure stays in it.
            Try
                d.RemoveParameters()

                '****************************************************************
                'Media
                '****************************************************************
                d.AutoCloseConnection = False

                ' The # tables exist only in the database session that creates them, and
                ' AutoCloseConnection is switched off just before this. The procedure call and
                ' both later SELECTs rely on these tables still existing. #tMediaMassBilling
                ' supplies the rows of the summary query.
                sql = ""
                sql &= "create table #tMediaMassBilling (ClientKey int,CustomerID varchar(75),ProjectKey int NULL,ProjectName nvarchar(200) NULL,MediaEstimateKey int NULL,EstimateName varchar(200) NULL,UnbilledAmount money NULL,SalesTaxAmount money NULL,DetailOrderDate datetime NULL,DetailOrderEndDate datetime NULL,OrderProgram varchar(150) NULL,Quantity decimal(24,4) NULL,TotalCost money NULL, AccountManager varchar(255) null, MediaWorksheetKey int null, MarketName varchar(200) null, WorksheetID varchar(50) null, WorksheetName varchar(1000) null, CurrencyID varchar(10) null, MediaPlanKey int NULL,PlanID varchar(50) null, PlanName varchar(300) null  ) "
                d.ExecNonQuery(CommandType.Text, sql, True)

                sql = ""
                ' #tMediaMassBillingDetail supplies the mediaDetails rows. Every column the
                ' procedure writes to must exist here. The same definition is repeated in
                ' loadMediaUnbilledAmount, where ProjectName is varchar rather than nvarchar, so a
                ' column change belongs in both places.
                sql &= "create table #tMediaMassBillingDetail (GLCompanyKey int NULL,OfficeKey int NULL,ClientKey int NULL,CustomerID varchar(75) NULL,Entity varchar(20) NULL,EntityKey int NULL,EntityDate datetime NULL,EntityNumber varchar(250) NULL,ProjectKey int NULL,ProjectName nvarchar(200) NULL,MediaEstimateKey int NULL,EstimateName varchar(200) NULL,ClientDivisionKey int NULL,ClientProductKey int NULL,CampaignKey int NULL,MediaMarketKey int NULL,MarketName varchar(200) null,PurchaseOrderNumber varchar(30) NULL,TaskID varchar(65) NULL,DetailOrderDate datetime NULL,DetailOrderEndDate datetime NULL,MediaID varchar(50) NULL,OrderProgram varchar(150) NULL,OrderTime varchar(50) NULL,Quantity decimal (24,4) NULL,UnitCost money NULL,TotalCost money NULL,UnbilledAmount money NULL,SalesTaxAmount money NULL,"
                sql &= "LineNumber int null,"
                sql &= "CompanyMediaKey int null,"
                sql &= "VendorKey int null,"
                sql &= "StationName varchar(255) null,"
                ' TransactionMonth holds text and TransactionMonthNumeric an integer. When the
                ' ORDER BY is built below, the first is replaced by the second, so a grouping by
                ' month sorts numerically and not alphabetically.
                sql &= "TransactionMonth" & vbTab & "VARCHAR(20) NULL,"
                sql &= "TransactionMonthNumeric INT NULL,"
                sql &= "TransactionType      varchar(50) null,"
                sql &= "CompanyName         varchar(255) null,"
                sql &= "AccountManager      varchar(255) null,"
                sql &= "AdjustmentNumber    int null,"
                sql &= "LineAdjustment      varchar(50) null,"
                sql &= "InvoiceLineNumber   int null,"
                sql &= "InvoiceNumber       varchar(250) null,"
                sql &= "InvoiceDetails      varchar(250) null, "
                sql &= "MediaWorksheetKey int null, "
                sql &= "WorksheetID varchar(50) null, "
                sql &= "WorksheetName varchar(1000) null, "
                sql &= "CurrencyID varchar(10) null, "
                sql &= "ParentKey int null, "
                sql &= "MediaPlanKey" & vbTab & "int null,"
                sql &= "PlanID varchar(50) null, "
                sql &= "PlanName varchar(300) null "
                sql &= ")"
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' Each selector (@IO, @BC, @Invoice, @Interactive) is paired with a begin date and
                ' an end date. Flags and keys are given 0 as their second argument, except
                ' @OpenOrdersOnly, which is given 1.
                d.CommandTimeOut = 1200
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@IO", u.OverrideBlank(search("IO"), 0, ""))
                d.AddParameter("@IOBeginDate", u.DBValue(search("IOBeginDate")))
                d.AddParameter("@IOEndDate", u.DBValue(search("IOEndDate")))

                d.AddParameter("@BC", u.OverrideBlank(search("BC"), 0, ""))
                d.AddParameter("@BCBeginDate", u.DBValue(search("BCBeginDate")))
                d.AddParameter("@BCEndDate", u.DBValue(search("BCEndDate")))

                ' The request keys differ from the parameter names here: @Invoice reads
                ' VendorInvoices, @Interactive reads InteractiveOrders, and its dates read
                ' InteractiveBegin and InteractiveEnd.
                d.AddParameter("@Invoice", u.OverrideBlank(search("VendorInvoices"), 0, ""))
                d.AddParameter("@UseInvoicePostingDate", u.OverrideBlank(search("UseInvoicePostingDate"), 0, ""))
                d.AddParameter("@InvoiceBeginDate", u.DBValue(search("InvoiceBeginDate")))
                d.AddParameter("@InvoiceEndDate", u.DBValue(search("InvoiceEndDate")))

                d.AddParameter("@ClientKey", u.DBValue(search("ClientKey"), 0))
                d.AddParameter("@ClientDivisionKey", u.DBValue(search("ClientDivisionKey"), 0))
                d.AddParameter("@ClientProductKey", u.DBValue(search("ClientProductKey"), 0))
                d.AddParameter("@CampaignKey", u.DBValue(search("CampaignKey"), 0))
                d.AddParameter("@MediaMarketKey", u.DBValue(search("MediaMarketKey"), 0))
                d.AddParameter("@PurchaseOrderNumber", u.DBValue(search("PurchaseOrderNumber")))
                d.AddParameter("@TaskID", u.DBValue(search("TaskID")))
                d.AddParameter("@GLCompanyKey", GLCompanyKey)
                d.AddParameter("@OfficeKey", OfficeKey)
                d.AddParameter("@OpenOrdersOnlyOnInvoices", u.OverrideBlank(search("OpenOrdersOnlyOnInvoices"), 0, ""))
                d.AddParameter("@ProjectKey", u.DBValue(search("ProjectKey"), 0))
                d.AddParameter("@MediaEstimateKey", u.DBValue(search("MediaEstimateKey"), 0))
                d.AddParameter("@Interactive", u.OverrideBlank(search("InteractiveOrders"), 0, ""))
                d.AddParameter("@InteractiveBeginDate", u.DBValue(search("InteractiveBegin")))
                d.AddParameter("@InteractiveEndDate", u.DBValue(search("InteractiveEnd")))
                d.AddParameter("@MediaWorksheetKey", u.DBValue(search("MediaWorksheetKey"), 0))
                d.AddParameter("@CompanyMediaKey", u.DBValue(search("CompanyMediaKey"), 0))
                d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(search("OpenOrdersOnly"), 1, ""))
                d.AddParameter("@ParentClientKey", u.DBValue(search("ParentClientKey"), 0))
                d.AddParameter("@IncludeOverheadClients", IncludeOHClients)
                d.AddParameter("@MediaPlanKey", u.DBValue(search("MediaPlanKey"), 0))
                ' The procedure is run only to fill the two temp tables. No result set is read
                ' from this call; the data comes from the SELECTs that follow.
                d.ExecNonQuery("spMassBillingGetMedia")

                ' GroupBy1 and GroupBy2 are concatenated straight into the ORDER BY text, so only
                ' names in this list are kept. Any other value, including a blank one, is dropped.
                Dim validColumns() As String = {"CompanyName", "StationName", "EstimateName", "ProjectName", "TransactionMonth", "TransactionType", "PlanName"}

                order = u.OverrideBlank(search("GroupBy1"))
                order2 = u.OverrideBlank(search("GroupBy2"))
                If Array.IndexOf(validColumns, order) < 0 Then
                    order = ""
                End If
                ' A GroupBy2 of "0", or any name not in the list, leaves no second grouping.
                If order2 = "0" OrElse Array.IndexOf(validColumns, order2) < 0 Then
                    order2 = ""
                End If

                ' The second grouping is appended only when it differs from the first, so picking
                ' the same column twice does not repeat it. Example: StationName and
                ' TransactionMonth give "StationName,TransactionMonth". After the fixed columns
                ' and the replacement below, this becomes
                ' "StationName,TransactionMonthNumeric,PurchaseOrderNumber, LineNumber,
                ' AdjustmentNumber, DetailOrderDate".
                If order2.Length > 0 And order2 <> order Then
                    If order.Length > 0 Then
                        order &= ","
                    End If
                    order &= order2
                End If

                ' The four tie-break columns are always added, so the ORDER BY is never empty.
                ' With no valid grouping it is just PurchaseOrderNumber, LineNumber,
                ' AdjustmentNumber, DetailOrderDate.
                If order.Length > 0 Then
                    order &= ","
                End If

                order &= "PurchaseOrderNumber, LineNumber, AdjustmentNumber, DetailOrderDate"

                order = u.Replace(order, "TransactionMonth", "TransactionMonthNumeric")

                d.RemoveParameters()

                ' The detail rows are read from the temp table filled by the procedure and
                ' returned under mediaDetails.
                dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #tMediaMassBillingDetail ORDER BY " & order)
                data.Add("mediaDetails", dt)

                '***************************************************************
                'summary
                '**************************************************************
                sql = "SELECT c.CompanyName" & vbCrLf
                ' In SQL Server, NULL plus text gives NULL, so a missing CustomerID drops the
                ' whole "ID - " prefix. CustomerID 'C100' with CompanyName 'Name' gives 'C100 -
                ' Name', while a NULL CustomerID gives just 'Name'.
                sql &= ",isnull(mmb.CustomerID + ' - ', '') + isnull(c.CompanyName, '') as CustomerFullName " & vbCrLf
                sql &= ",mmb.* " & vbCrLf
                sql &= "from #tMediaMassBilling mmb " & vbCrLf
                ' The left join keeps summary rows whose ClientKey has no tCompany row. Their
                ' CompanyName is then NULL, and CustomerFullName holds only the ID prefix, or an
                ' empty string.
                sql &= "left outer join tCompany c (nolock) on mmb.ClientKey = c.CompanyKey " & vbCrLf
                sql &= "ORDER BY mmb.CustomerID, mmb.ProjectName, mmb.EstimateName" & vbCrLf

                dt = d.ExecuteDataTable(CommandType.Text, sql)
                data.Add("mediaSummary", dt)

            Catch ex As Exception

                ' The message goes to appendError with "row" as its second argument. Nothing is
                ' rethrown.
                appendError(ex.Message, "row", "", "")

            End Try

            Return setResponse()

        End Function


        Public Function loadMediaUnbilledAmount(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If


            Dim sql As String = ""
            Dim UnbilledAmount As Double = 0

            ' Unlike loadMedia, this reads IncludeOHClients from parms itself, since the request
            ' has no search sub-object here. The value 1 is given alongside it.
            Dim IncludeOHClients As Int16 = u.OverrideBlank(parms("IncludeOHClients"), 1, "")


            Try
                d.RemoveParameters()

                '****************************************************************
                'Media
                '****************************************************************

                d.AutoCloseConnection = False

                ' The same two tables as in loadMedia are created because the procedure is given
                ' no choice of target. Only #tMediaMassBilling is read afterwards.
                sql = ""
                sql &= "create table #tMediaMassBilling (ClientKey int,CustomerID varchar(75),ProjectKey int NULL,ProjectName varchar(200) NULL,MediaEstimateKey int NULL,EstimateName varchar(200) NULL,UnbilledAmount money NULL,SalesTaxAmount money NULL,DetailOrderDate datetime NULL,DetailOrderEndDate datetime NULL,OrderProgram varchar(150) NULL,Quantity decimal(24,4) NULL,TotalCost money NULL, AccountManager varchar(255) null, MediaWorksheetKey int null, MarketName varchar(200) null, WorksheetID varchar(50) null, WorksheetName varchar(1000) null, CurrencyID varchar(10) null, MediaPlanKey int NULL,PlanID varchar(50) null, PlanName varchar(300) null  ) "
                d.ExecNonQuery(CommandType.Text, sql, True)

                sql = ""
                sql &= "create table #tMediaMassBillingDetail (GLCompanyKey int NULL,OfficeKey int NULL,ClientKey int NULL,CustomerID varchar(75) NULL,Entity varchar(20) NULL,EntityKey int NULL,EntityDate datetime NULL,EntityNumber varchar(250) NULL,ProjectKey int NULL,ProjectName varchar(200) NULL,MediaEstimateKey int NULL,EstimateName varchar(200) NULL,ClientDivisionKey int NULL,ClientProductKey int NULL,CampaignKey int NULL,MediaMarketKey int NULL,MarketName varchar(200) null,PurchaseOrderNumber varchar(30) NULL,TaskID varchar(65) NULL,DetailOrderDate datetime NULL,DetailOrderEndDate datetime NULL,MediaID varchar(50) NULL,OrderProgram varchar(150) NULL,OrderTime varchar(50) NULL,Quantity decimal (24,4) NULL,UnitCost money NULL,TotalCost money NULL,UnbilledAmount money NULL,SalesTaxAmount money NULL,"
                sql &= "LineNumber int null,"
                sql &= "CompanyMediaKey int null,"
                sql &= "VendorKey int null,"
                sql &= "StationName varchar(255) null,"
                sql &= "TransactionMonth" & vbTab & "VARCHAR(20) NULL,"
                sql &= "TransactionMonthNumeric INT NULL,"
                sql &= "TransactionType      varchar(50) null,"
                sql &= "CompanyName         varchar(255) null,"
                sql &= "AccountManager      varchar(255) null,"
                sql &= "AdjustmentNumber    int null,"
                sql &= "LineAdjustment      varchar(50) null,"
                sql &= "InvoiceLineNumber   int null,"
                sql &= "InvoiceNumber       varchar(250) null,"
                sql &= "InvoiceDetails      varchar(250) null, "
                sql &= "MediaWorksheetKey int null, "
                sql &= "WorksheetID varchar(50) null,"
                sql &= "WorksheetName varchar(1000) null, "
                sql &= "CurrencyID varchar(10) null, "
                sql &= "ParentKey int null, "
                sql &= "MediaPlanKey" & vbTab & "int null,"
                sql &= "PlanID varchar(50) null, "
                sql &= "PlanName varchar(300) null "
                sql &= ")"
                d.ExecNonQuery(CommandType.Text, sql, True)

                d.CommandTimeOut = 1200
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@IO", 1)
                d.AddParameter("@IOBeginDate", DBNull.Value)
                ' All three end dates use the same AsOfDate value, so orders, the @BC selector and
                ' invoices share one cutoff.
                d.AddParameter("@IOEndDate", u.OverrideBlank(parms("AsOfDate"), Today, ""))

                d.AddParameter("@BC", 1)
                d.AddParameter("@BCBeginDate", DBNull.Value)
                d.AddParameter("@BCEndDate", u.OverrideBlank(parms("AsOfDate"), Today, ""))

                d.AddParameter("@Invoice", 1)
                d.AddParameter("@UseInvoicePostingDate", 0)
                d.AddParameter("@InvoiceBeginDate", DBNull.Value)
                d.AddParameter("@InvoiceEndDate", u.OverrideBlank(parms("AsOfDate"), Today, ""))

                d.AddParameter("@ClientKey", DBNull.Value)
                d.AddParameter("@ClientDivisionKey", DBNull.Value)
                d.AddParameter("@ClientProductKey", DBNull.Value)
                d.AddParameter("@CampaignKey", DBNull.Value)
                d.AddParameter("@MediaMarketKey", DBNull.Value)
                d.AddParameter("@PurchaseOrderNumber", DBNull.Value)
                d.AddParameter("@TaskID", DBNull.Value)
                d.AddParameter("@GLCompanyKey", -1)
                d.AddParameter("@OfficeKey", -1)
                d.AddParameter("@OpenOrdersOnlyOnInvoices", 0)
                d.AddParameter("@ProjectKey", DBNull.Value)
                d.AddParameter("@MediaEstimateKey", DBNull.Value)
                d.AddParameter("@Interactive", 0)
                d.AddParameter("@InteractiveBeginDate", DBNull.Value)
                d.AddParameter("@InteractiveEndDate", DBNull.Value)
                d.AddParameter("@MediaWorksheetKey", DBNull.Value)
                d.AddParameter("@CompanyMediaKey", DBNull.Value)
                d.AddParameter("@OpenOrdersOnly", 1)
                d.AddParameter("@ParentClientKey", DBNull.Value)
                d.AddParameter("@IncludeOverheadClients", IncludeOHClients)
                d.AddParameter("@MediaPlanKey", DBNull.Value)
                d.ExecNonQuery("spMassBillingGetMedia")

                '***************************************************************
                'summary
                '**************************************************************
                sql = "select isnull(sum(UnbilledAmount),0) as UnbilledAmount from #tMediaMassBilling "

                d.RemoveParameters()
                ' isnull around the sum makes an empty table yield 0 rather than NULL, so the
                ' Double gets 0 when nothing is unbilled.
                UnbilledAmount = d.ExecScalar(CommandType.Text, sql)


            Catch ex As Exception

                appendError(ex.Message, "row", "", "")

            End Try

            ' This line is outside the Try, so UnbilledAmount is always added. After a failure
            ' before the scalar query, it keeps its starting value of 0.
            data.Add("UnbilledAmount", UnbilledAmount)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns DefaultARLineFormat and OneInvoicePer for one client. When ClientKey is not
        ''' positive, no tCompany row is read, and -1 and 1 are returned.
        ''' </summary>
        Function getClientDefaults(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim ClientKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
            Dim sql As String = ""
            Dim DefaultARLineFormat As Integer = -1
            Dim OneInvoicePer As Integer = 1

            If ClientKey > 0 Then
                ' ClientKey is a Long, so the text appended to the WHERE clause is a number.
                sql = "SELECT OneInvoicePer, DefaultARLineFormat FROM tCompany (NOLOCK) WHERE CompanyKey = " & ClientKey
                d.RemoveParameters()
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
                If d.Populated Then
                    ' -1 and 1 are the same values returned when no client is given, so a NULL
                    ' column and a missing client look alike to the caller.
                    DefaultARLineFormat = u.OverrideNull(dr("DefaultARLineFormat"), -1)
                    OneInvoicePer = u.OverrideNull(dr("OneInvoicePer"), 1)
                    ' Any stored OneInvoicePer above 2 is reset to 1, so 3 becomes 1 while 2 stays
                    ' 2. Values of 2 or less, including 0 or negatives, pass unchanged.
                    If OneInvoicePer > 2 Then
                        OneInvoicePer = 1
                    End If
                End If

            End If

            data.Add("DefaultARLineFormat", DefaultARLineFormat)
            data.Add("OneInvoicePer", OneInvoicePer)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Stages the selected projects in #massbillff and runs
        ''' spFixedFeesTransactionsMarkAsBilled. It then calls projectRollup with the same
        ''' selection.
        ''' </summary>
        Function markAsBilled(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim criteria As ASObject = parms("criteria")
            Dim selected As System.Array = parms("selected")
            Dim sql As String = ""
            Dim AdvanceBill As Long

            ' AutoCloseConnection stays off from the creation of #massbillff until after the
            ' stored procedure call, so the staged rows and that call fall in the same span. It is
            ' set back on only after the procedure.
            d.AutoCloseConnection = False
            sql = "create table #massbillff(ProjectKey int null, ExpensesNotIncluded int null)"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            ' Rows with a nonzero AdvanceBill are not staged. Every other row inserts its own
            ' ProjectKey, so a project selected twice is inserted twice. ExpensesNotIncluded is
            ' left NULL.
            For Each row As ASObject In selected
                AdvanceBill = u.OverrideBlank(row("AdvanceBill"), 0, "")
                If AdvanceBill = 0 Then
                    sql = "insert #massbillff (ProjectKey)"
                    sql &= " values (@ProjectKey) "
                    d.RemoveParameters()
                    d.AddParameter("@ProjectKey", u.OverrideBlank(row("ProjectKey"), 0, ""))
                    d.ExecNonQuery(CommandType.Text, sql, True)
                End If

            Next

            d.RemoveParameters()
            ' @ProjectKey is sent as NULL and no call is made per project, so the staged table is
            ' the only per-project input here. @ThroughDate comes from EndDate and @BilledDate
            ' from InvoiceDate.
            d.AddParameter("@ProjectKey", DBNull.Value)
            d.AddParameter("@ThroughDate", u.OverrideBlank(criteria("EndDate")))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MassBilling", 1)
            d.AddParameter("@BilledDate", u.DBValue(criteria("InvoiceDate")))
            d.ExecNonQuery("spFixedFeesTransactionsMarkAsBilled")

            d.AutoCloseConnection = True

            ' projectRollup receives every selected row, including the advance-bill rows that were
            ' not staged. It runs after AutoCloseConnection is set back on.
            projectRollup(selected)

            Return setResponse()

        End Function

        Function markCampaignAsBilled(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then
                Return response
            End If

            Dim criteria As ASObject = parms("criteria")
            Dim selected As System.Array = parms("selected")
            Dim sql As String = ""
            Dim AdvanceBill As Long

            d.AutoCloseConnection = False
            sql = "create table #massbillff(CampaignKey int null, ExpensesNotIncluded int null)"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            ' As in markAsBilled, advance-bill rows are skipped, and each remaining row inserts
            ' one CampaignKey, duplicates included.
            For Each row As ASObject In selected
                AdvanceBill = u.OverrideBlank(row("AdvanceBill"), 0, "")
                If AdvanceBill = 0 Then
                    sql = "insert #massbillff (CampaignKey)"
                    sql &= " values (@CampaignKey) "
                    d.RemoveParameters()
                    d.AddParameter("@CampaignKey", u.OverrideBlank(row("CampaignKey"), 0, ""))
                    d.ExecNonQuery(CommandType.Text, sql, True)
                End If
            Next

            ' The campaign procedure takes no @MassBilling or @BilledDate parameter, so only
            ' EndDate is used from criteria.
            d.RemoveParameters()
            d.AddParameter("@ThroughDate", u.OverrideBlank(criteria("EndDate")))
            d.AddParameter("@CompanyKey", companyKey)
            d.ExecNonQuery("spFixedFeesCampaignTransactionsMarkAsBilled")

            d.AutoCloseConnection = True

            Return setResponse()

        End Function


    End Class

End Namespace
