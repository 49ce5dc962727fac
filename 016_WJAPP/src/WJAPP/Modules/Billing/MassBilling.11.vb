' Bills a user's selection of media projects or invoices by staging rows in two session temp
' tables and then making one final billing call. When the preference held in lAvalaraEnabled is
' nonzero, billMedia first checks each selected project for a company address and for client
' addresses. It stops at the first gap with an error code. It then makes one staging call per
' selected item, driven either by order-level criteria or by a chosen invoice entity. A closing
' call maps the UI's grouping choices onto numeric codes, and results and errors are reported
' through data and appendError rather than by return or exception.
Imports MELVOTRO.SAML2SSO
Imports WJFramework
Imports WJFramework.StringUtilities
Imports WJSecurity
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Billing
Partial Public Class MassBilling
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Private Methods "

    ''' <summary>
    ''' Selected rows come from parms("selected"), while criteria supplies only filters and options.
    ''' The method returns nothing and catches every exception, so callers learn the outcome only
    ''' through appendError, errorsExist and data.
    ''' </summary>
    Private Sub billMedia(ByVal criteria As ASObject)

        Try
            Dim sSQLText As String = ""
            Dim oSelected As Array = parms("selected")
            Dim lGLCompanyKey As Long = u.OverrideBlank(criteria("GLCompanyKey"), 0, "")
            Dim lOfficeKey As Long = u.OverrideBlank(criteria("OfficeKey"), 0, "")
            Dim nCreditGLCompanyKey As Integer
            Dim oAddress As ASObject
            Dim oProjectAddress As ASObject
            Dim oProjectRow As ASObject

            Dim oOneInvoicePerArray As New ArrayList
            Dim lAvalaraEnabled As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

            ' Address checks run only when the preference is nonzero; a zero or blank preference
            ' goes straight to staging.
            If lAvalaraEnabled <> 0 Then
                For Each oProject As ASObject In oSelected
                    oProjectRow = u.getASObjectFromDataRow(f.GetProjectRow(oProject("ProjectKey")), False)
                    nCreditGLCompanyKey = u.OverrideBlank(oProjectRow("GLCompanyKey"), 0, "")

                    'Check if company address details exist
                    oAddress = f.GetCompanyAddress(nCreditGLCompanyKey, companyKey)

                    ' A missing or empty company address ends the run with -701 for that project.
                    ' Because Exit Sub leaves from inside Try, the closing -1001 check is skipped,
                    ' and no temp table exists yet.
                    If oAddress Is Nothing OrElse oAddress.Count = 0 Then
                        'No company address
                        appendError("-701", "row", u.OverrideBlank(oProject("ProjectKey"), 0, ""), "projects")
                        Exit Sub
                    Else
                        d.RemoveParameters(False)
                        d.AddParameter("@ProjectKey", u.OverrideBlank(oProject("ProjectKey"), 0, ""), 0, 0)
                        Dim oProjectSplitBilling As DataTable = d.ExecuteDataTable("sptProjectSplitBillingGetByProject")
                        'Check if Project Address Exists
                        If d.Populated Then 'If SplitBIll is On
                            ' With split billing rows present, every client listed for the project
                            ' must have an address. The first client without one stops the run
                            ' with -702, so later projects in the selection are never checked.
                            For Each oProjectAddressRow In oProjectSplitBilling.Rows
                                'for each row on split biling 
                                oProjectAddress = f.GetClientAddress(oProjectAddressRow("ClientKey"), 0)
                                If oProjectAddress Is Nothing OrElse oProjectAddress.Count = 0 Then
                                    'No project address
                                    appendError("-702", "row", u.OverrideBlank(oProject("ProjectKey"), 0, ""), "projects")
                                    Exit Sub
                                End If

                            Next
                        Else
                            'split bill is Off
                            oProjectAddress = f.GetClientAddress(oProjectRow("ClientKey"), 0)
                            ' Without split billing, only the project's own ClientKey is checked,
                            ' using the same -702 code.
                            If oProjectAddress Is Nothing OrElse oProjectAddress.Count = 0 Then
                                'No project address
                                appendError("-702", "row", u.OverrideBlank(oProject("ProjectKey"), 0, ""), "projects")
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            End If

            ' An office key of 0 is sent to the staging calls as -1; for example, a blank office
            ' criterion becomes -1 while office 7 stays 7.
            If lOfficeKey = 0 Then lOfficeKey = -1

            d.RemoveParameters(False)
            ' Tables named with # are session-scoped in SQL Server, so the temp tables created
            ' next must remain on the same session for the staging and billing calls below to find
            ' them.
            d.AutoCloseConnection = False

            ' Both tables are created once per run, before any staging call, and dropped at the
            ' end of the Try block.
            sSQLText = "CREATE TABLE #tProcWIPKeys (ClientKey int NULL, ProjectKey int NULL, MediaEstimateKey int NULL, EntityType varchar(20) NULL, EntityKey varchar(50) NULL, Action int NULL, CompanyMediaKey int NULL)"
            d.ExecNonQuery(CommandType.Text, sSQLText, True)

            sSQLText = "CREATE TABLE #tMediaMassBillingDetail (GLCompanyKey int NULL,OfficeKey int NULL,ClientKey int NULL,ProjectKey int NULL,MediaEstimateKey int NULL,Entity varchar(20) NULL,EntityClass varchar(20) NULL,EntityKey int NULL,EntityDate datetime NULL,ClientDivisionKey int NULL,ClientProductKey int NULL,CampaignKey int NULL,MediaMarketKey int NULL,PurchaseOrderNumber varchar(30) NULL,TaskID varchar(30) NULL,ParentCompanyKey int NULL,UnbilledAmount money null,CurrencyID varchar(10) null,CurrencyKey int null)"
            d.ExecNonQuery(CommandType.Text, sSQLText, True)

            ' A SelectionFormat of 1, or a blank one defaulting to 1, stages by order criteria for
            ' each selected project. Any other value treats each selected row as an individual
            ' invoice entity.
            If u.OverrideBlank(criteria("SelectionFormat"), 1, "") = 1 Then 'Invoice Orders
                For Each oProject As ASObject In oSelected
                    d.CommandTimeOut = 1200
                    d.RemoveParameters(False)
                    ' Project, estimate and worksheet keys come from the selected row, while every
                    ' other filter comes from criteria, so the same date ranges and flags apply to
                    ' every project in the loop.
                    d.AddParameter("@ProjectKey", u.DBValue(oProject("ProjectKey"), 0), 0, 0)
                    d.AddParameter("@MediaEstimateKey", u.DBValue(oProject("MediaEstimateKey"), 0), 0, 0)
                    d.AddParameter("@MediaWorksheetKey", u.DBValue(oProject("MediaWorksheetKey"), 0), 0, 0)
                    d.AddParameter("@UserKey", userKey, 0, 0)
                    d.AddParameter("@IO", u.OverrideBlank(criteria("IO"), 0, ""), 0, 0)
                    d.AddParameter("@IOBeginDate", u.DBValue(criteria("IOBeginDate")), 0, 0)
                    d.AddParameter("@IOEndDate", u.DBValue(criteria("IOEndDate")), 0, 0)
                    d.AddParameter("@BC", u.OverrideBlank(criteria("BC"), 0, ""), 0, 0)
                    d.AddParameter("@BCBeginDate", u.DBValue(criteria("BCBeginDate")), 0, 0)
                    d.AddParameter("@BCEndDate", u.DBValue(criteria("BCEndDate")), 0, 0)
                    d.AddParameter("@Invoice", u.OverrideBlank(criteria("VendorInvoices"), 0, ""), 0, 0)
                    d.AddParameter("@UseInvoicePostingDate", u.OverrideBlank(criteria("UseInvoicePostingDate"), 0, ""), 0, 0)
                    d.AddParameter("@InvoiceBeginDate", u.DBValue(criteria("InvoiceBeginDate")), 0, 0)
                    d.AddParameter("@InvoiceEndDate", u.DBValue(criteria("InvoiceEndDate")), 0, 0)
                    d.AddParameter("@ClientKey", u.DBValue(criteria("ClientKey"), 0), 0, 0)
                    d.AddParameter("@ClientDivisionKey", u.DBValue(criteria("ClientDivisionKey"), 0), 0, 0)
                    d.AddParameter("@ClientProductKey", u.DBValue(criteria("ClientProductKey"), 0), 0, 0)
                    d.AddParameter("@CampaignKey", u.DBValue(criteria("CampaignKey"), 0), 0, 0)
                    d.AddParameter("@MediaMarketKey", u.DBValue(criteria("MediaMarketKey"), 0), 0, 0)
                    ' The @PurchaseOrderNumber parameter is filled from the PurchaseOrderKey
                    ' criterion.
                    d.AddParameter("@PurchaseOrderNumber", u.DBValue(criteria("PurchaseOrderKey")), 0, 0)
                    d.AddParameter("@TaskID", u.DBValue(criteria("TaskID")), 0, 0)
                    d.AddParameter("@GLCompanyKey", lGLCompanyKey, 0, 0)
                    d.AddParameter("@OfficeKey", lOfficeKey, 0, 0)
                    d.AddParameter("@OpenOrdersOnlyOnInvoices", u.OverrideBlank(criteria("OpenOrdersOnlyOnInvoices"), 0, ""), 0, 0)
                    d.AddParameter("@Interactive", u.OverrideBlank(criteria("InteractiveOrders"), 0, ""), 0, 0)
                    d.AddParameter("@InteractiveBeginDate", u.DBValue(criteria("InteractiveBegin")), 0, 0)
                    d.AddParameter("@InteractiveEndDate", u.DBValue(criteria("InteractiveEnd")), 0, 0)
                    d.AddParameter("@CompanyMediaKey", u.DBValue(criteria("CompanyMediaKey"), 0), 0, 0)
                    ' OpenOrdersOnly defaults to 1 when blank, unlike the other flags here, which
                    ' default to 0.
                    d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), 1, ""), 0, 0)
                    d.AddParameter("@ParentClientKey", u.DBValue(criteria("ParentClientKey"), 0), 0, 0)
                    d.ExecNonQuery("spMassBillingBillMediaSummary")

                Next
            Else 'Invoice Selected Invoices
                For Each oInvoice As ASObject In oSelected
                    d.CommandTimeOut = 1200
                    d.RemoveParameters(False)
                    d.AddParameter("@UserKey", userKey, 0, 0)
                    ' Entity falls back to "Invoice" when the selected row has none.
                    d.AddParameter("@Entity", u.OverrideBlank(oInvoice("Entity"), "Invoice"), 0, 0)
                    d.AddParameter("@EntityKey", u.OverrideBlank(oInvoice("EntityKey"), 0, ""), 0, 0)
                    d.AddParameter("@OpenOrdersOnlyOnInvoices", u.OverrideBlank(criteria("OpenOrdersOnlyOnInvoices"), 0, ""), 0, 0)
                    d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), 1, ""), 0, 0)
                    d.ExecNonQuery("spMassBillingBillMediaDetail")
                Next
            End If

            d.CommandTimeOut = 1200
            d.RemoveParameters(False)

            d.AddParameter("@UserKey", userKey, 0, 0)

            ' The UI choice is remapped rather than passed through: 0 sends 3, 1 sends 0, 2 sends
            ' 1, and 3 sends 2. Any other value adds no @InvoiceBy parameter at all.
            Select Case u.OverrideBlank(criteria("OneInvoicePer"), 0, "")
                Case 0
                    d.AddParameter("@InvoiceBy", 3, 0, 0)
                Case 1
                    d.AddParameter("@InvoiceBy", 0, 0, 0)
                Case 2
                    d.AddParameter("@InvoiceBy", 1, 0, 0)
                Case 3
                    d.AddParameter("@InvoiceBy", 2, 0, 0)
            End Select

            ' The line-item choice is likewise remapped; for example, 1 sends 5, 4 sends 3, and 7
            ' sends 9. A value outside 0 to 7 adds no @Rollup parameter.
            Select Case u.OverrideBlank(criteria("OneLineItemPer"), 0, "")
                Case 0
                    d.AddParameter("@Rollup", 0, 0, 0)
                Case 1
                    d.AddParameter("@Rollup", 5, 0, 0)
                Case 2
                    d.AddParameter("@Rollup", 4, 0, 0)
                Case 3
                    d.AddParameter("@Rollup", 6, 0, 0)
                Case 4
                    d.AddParameter("@Rollup", 3, 0, 0)
                Case 5
                    d.AddParameter("@Rollup", 8, 0, 0)
                Case 6
                    d.AddParameter("@Rollup", 10, 0, 0)
                Case 7
                    d.AddParameter("@Rollup", 9, 0, 0)
            End Select

            ' @PercentOfActual is fixed at 1.0 for every run.
            d.AddParameter("@PercentOfActual", 1.0, 0, 0)
            ' Invoice and posting dates each default to today when blank.
            d.AddParameter("@InvoiceDate", u.OverrideBlank(criteria("InvoiceDate"), Today, ""), 0, 0)
            d.AddParameter("@PostingDate", u.OverrideBlank(criteria("PostingDate"), Today, ""), 0, 0)
            d.AddParameter("@DefaultClassKey", u.DBValue(criteria("DefaultClassKey"), 0), 0, 0)
            ' The raw OfficeKey criterion is used here, not lOfficeKey. A negative value such as
            ' -1 is sent as 0, while 3 passes through unchanged.
            d.AddParameter("@DefaultOfficeKey", u.DBValue(IIf(criteria("OfficeKey") < 0, 0, criteria("OfficeKey")), 0), 0, 0)
            d.AddParameter("@CreateAsApproved", u.OverrideBlank(criteria("CreateAsApproved"), 0, ""), 0, 0)
            d.AddParameter("@WJAPP", 1, 0, 0)
            d.AddParameter("@ARAccountKey", u.OverrideBlank(criteria("ARAccountKey"), 0, ""), 0, 0)
            ' @InvoiceKeys is an output of up to 8000 characters, and it is read back only when
            ' the preference is nonzero.
            d.AddParameter("@InvoiceKeys", SqlDbType.VarChar, ParameterDirection.Output, 8000)
            d.ExecNonQuery("spMassBillingBillMedia")
            ' A negative return value is passed to appendError as the error code itself, so -5 is
            ' reported as -5. A return of 2 is reported as -1003, and other values add no error.
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue, "row", "", "")
            End If
            If d.ReturnValue = 2 Then
                appendError("-1003", "row", "", "")
            End If
            If lAvalaraEnabled <> 0 Then
                Dim sInvoiceKeys As String = d.GetParameterValue("@InvoiceKeys")
                ' The output is a comma-separated list; for example, "101,102" becomes
                ' {"101","102"} in data("invoiceKeys").
                Dim arKeys() As String = sInvoiceKeys.Split(",")

                data("invoiceKeys") = arKeys
            End If


            'Drop Temp Table
            d.ExecNonQuery(CommandType.Text, "DROP TABLE #tProcWIPKeys", True)
            d.ExecNonQuery(CommandType.Text, "DROP TABLE #tMediaMassBillingDetail", True)


        Catch ex As Exception
            ' The exception message itself is recorded as the error, and execution continues to
            ' the errorsExist check below.
            appendError(ex.Message, "row", "", "")
        End Try


        ' The -1001 code is appended after any error recorded from return codes or exceptions. It
        ' is not appended after a failed address check, because those checks exit before reaching
        ' this line.
        If errorsExist Then appendError("-1001", "row", "", "")

    End Sub

#End Region


End Class
End Namespace
