' Serves remote requests that list, add, change and remove the prepayments and credits applied to
' one invoice. Each public function calls initRequest, returns at once if it fails, runs one or
' more stored procedures or queries with freshly cleared parameters, adds result tables, values or
' per-row errors, and ends with setResponse. The two load functions also return the invoice's open
' amount, which they compute from the tInvoice row. The credit functions first read CreditInvoice
' from sptInvoiceGetAppliedAmounts. That value is passed as @Side, and in insertCredits it decides
' which invoice is the credit side of each application.
Imports GALTEVIO.Framework
Imports System.Data.SqlDbType
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing

    Partial Public Class ClientInvoice
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region "Payments"

        ''' <summary>
        ''' Only callers with the billingeditinvoice right get data. The prepayment rows go out as
        ''' the "prepayments" table, and the invoice's remaining balance goes out as OpenAmount.
        ''' </summary>
        Public Function loadPrepayments(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not hasRight("billingeditinvoice") Then Return setResponseAccessDenied()

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            ' Only this call passes @Restrict to sptInvoiceGetPrepayments. The procedure is called
            ' with the same invoice key that the balance query below uses.
            d.AddParameter("@Restrict", 1)
            Dim result As DataTable = d.ExecuteDataTable("sptInvoiceGetPrepayments")
            addTable(result, "prepayments")

            ' Parameters are removed again so the ad hoc query gets only @InvoiceKey and none of
            ' the prepayment procedure's parameters.
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            Dim invRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tInvoice (nolock) where InvoiceKey = @InvoiceKey")
            Dim invoiceBalance As Double
            If d.Populated Then
                ' Each amount column is read with a default of 0 and subtracted from the total.
                ' For example, a total of 1000, write-off of 50, discount of 20, retainer of 100
                ' and 300 received gives 1000-50-20-100-300 = 530.
                invoiceBalance = u.OverrideNull(invRow("InvoiceTotalAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("WriteoffAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("DiscountAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("RetainerAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("AmountReceived"), 0, 2)
            End If
            ' When no invoice row is found, invoiceBalance keeps its Double default and OpenAmount
            ' is sent as 0.
            data.Add("OpenAmount", invoiceBalance)

            Return setResponse()
        End Function

        Public Function updatePrepayment(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The row to change comes in as the "prepayment" object, and the invoice key comes
            ' from the top-level parameters.
            Dim a As ASObject = parms("prepayment")
            Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"))
            Dim checkApplKey As Long = u.OverrideBlank(a("CheckApplKey"))
            ' A blank amount is read as 0. That value is still sent to the update; only the insert
            ' loops skip zero amounts.
            Dim amount As Double = u.OverrideBlank(a("Amount"), 0, , 2)
            Dim description As String = u.OverrideBlank(a("Description"), "")

            d.RemoveParameters()
            d.AddParameter("@CheckApplKey", Int, 16, checkApplKey)
            d.AddParameter("@InvoiceKey", Int, 16, invoiceKey)
            ' Sales account, office, department and class are all sent as database nulls. Only the
            ' key, description and amount carry caller values.
            d.AddParameter("@SalesAccountKey", Int, 16, DBNull.Value)
            d.AddParameter("@OfficeKey", Int, 16, DBNull.Value)
            d.AddParameter("@DepartmentKey", Int, 16, DBNull.Value)
            d.AddParameter("@ClassKey", Int, 16, DBNull.Value)
            d.AddParameter("@Description", u.DBValue(description))
            d.AddParameter("@Amount", Money, 16, amount)
            d.ExecNonQuery("sptCheckApplUpdate")

            ' A zero or positive return value adds no error. Negative codes -1 through -7 are
            ' passed through as the same text, and any other negative code, for example -9, is
            ' reported as "-10". Each error names the CheckApplKey of the row it belongs to.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case = -7 : appendError("-7", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case = -6 : appendError("-6", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case = -5 : appendError("-5", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case = -4 : appendError("-4", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case = -3 : appendError("-3", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case = -2 : appendError("-2", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case = -1 : appendError("-1", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                    Case Else : appendError("-10", "row", u.OverrideBlank(a("CheckApplKey")), "invoicePrepayments")
                End Select
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Only the CheckApplKey parameter is used. Return codes -1 and -2 add an error under
        ''' "invoicePrepaymentsDelete"; any other negative value adds none.
        ''' </summary>
        Public Function deletePrepayment(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim checkApplKey As Long = u.OverrideBlank(parms("CheckApplKey"))

            d.RemoveParameters()
            d.AddParameter("@CheckApplKey", Int, 16, checkApplKey)
            d.ExecNonQuery("sptCheckApplDelete")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case = -2 : appendError("-2", "row", checkApplKey, "invoicePrepaymentsDelete")
                    Case = -1 : appendError("-1", "row", checkApplKey, "invoicePrepaymentsDelete")
                End Select
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Each element of unappliedPrepayments is inserted as its own application of a check to
        ''' the invoice. A failing row appends an error and the loop goes on to the next row, so
        ''' earlier inserts in the same request stay in place.
        ''' </summary>
        Public Function insertPrepayments(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim unappliedPrepayments As Array = parms("unappliedPrepayments")
            Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"))
            Dim i As Integer = 0, checkKey As Long, description As String, amount As Double
            For Each ap As ASObject In unappliedPrepayments
                checkKey = u.OverrideBlank(ap("CheckKey"))
                description = u.OverrideBlank(ap("Description"), "")
                amount = u.OverrideBlank(ap("Amount"), 0, , 2)
                ' Rows whose amount is 0, or blank and so read as 0, are skipped without calling
                ' the procedure.
                If amount = 0 Then Continue For

                ' Parameters are rebuilt on every pass, so no value from the previous row's insert
                ' carries into the next.
                d.RemoveParameters()
                ' The company key comes from class state rather than from the request, unlike the
                ' check and invoice keys.
                d.AddParameter("@CompanyKey", Int, 16, companyKey)
                d.AddParameter("@CheckKey", Int, 16, checkKey)
                d.AddParameter("@InvoiceKey", Int, 16, invoiceKey)
                d.AddParameter("@SalesAccountKey", Int, 16, DBNull.Value)
                d.AddParameter("@OfficeKey", Int, 16, DBNull.Value)
                d.AddParameter("@DepartmentKey", Int, DBNull.Value)
                d.AddParameter("@ClassKey", Int, 16, DBNull.Value)
                d.AddParameter("@Description", description)
                d.AddParameter("@Amount", Money, 16, amount)
                ' Every insert from this method is flagged with @Prepay 1 and @NoOverApplyCheck 0.
                d.AddParameter("@Prepay", 1)
                d.AddParameter("@NoOverApplyCheck", 0)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptCheckApplInsert")

                ' This uses the same mapping as updatePrepayment, but the error identifies the row
                ' by its CheckKey because no application key exists yet.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case = -7 : appendError("-7", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case = -6 : appendError("-6", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case = -5 : appendError("-5", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case = -4 : appendError("-4", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case = -3 : appendError("-3", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case = -2 : appendError("-2", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case = -1 : appendError("-1", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                        Case Else : appendError("-10", "row", u.OverrideBlank(ap("CheckKey")), "invoicePrepayments")
                    End Select
                End If
            Next
            Return setResponse()
        End Function

        ''' <summary>
        ''' The client and currency come from the nested "invoice" object, so that object must be
        ''' present in the request. The invoice key comes from the top-level parameters, and the GL
        ''' company is always sent as 0.
        ''' </summary>
        Public Function getUnappliedPrepayments(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim invoice As ASObject = parms("invoice")
            Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"))
            Dim clientKey As Long = u.OverrideBlank(invoice("ClientKey"))
            Dim glCompanyKey As Long = 0
            Dim currencyID As String = u.OverrideBlank(invoice("CurrencyID"), "")

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", Int, 16, invoiceKey)
            d.AddParameter("@ClientKey", Int, 16, clientKey)
            d.AddParameter("@GLCompanyKey", Int, 16, glCompanyKey)
            d.AddParameter("@CurrencyID", currencyID)
            Dim result As DataTable = d.ExecuteDataTable("sptInvoiceGetPrepaymentsForClient")
            addTable(result, "unappliedPrepayments")
            Return setResponse()
        End Function

#End Region

#Region "Credits"

        ''' <summary>
        ''' Needs the billingeditinvoice right. When the request does not say it is already loaded,
        ''' packageSetup fills data with the settings named in loadedList before the credit list is
        ''' built.
        ''' </summary>
        Public Function loadCredits(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If Not hasRight("billingeditinvoice") Then Return setResponseAccessDenied()

            Dim error_msg As String = ""
            Dim mode As String = ""
            Dim loadedList As String = "UseClass,UseGLCompany"
            If Not loaded("loaded") Then
                packageSetup(data, error_msg, mode, loadedList)
            End If

            '' CreditInvoice.InvoiceKey
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            ' CreditInvoice from this row becomes @Side below. If no row comes back, credit stays
            ' 0.
            Dim rowData As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGetAppliedAmounts")
            Dim credit As Long
            If d.Populated Then credit = u.OverrideNull(rowData("CreditInvoice"))

            d.RemoveParameters()
            ' Client, GL company and currency are sent as nulls with @Restrict 1.
            ' getUnappliedCredits calls the same procedure with real values and @Restrict 0.
            d.AddParameter("@ClientKey", DBNull.Value)
            d.AddParameter("@GLCompanyKey", DBNull.Value)
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            d.AddParameter("@Side", credit)
            d.AddParameter("@Restrict", 1)
            d.AddParameter("@CurrencyID", DBNull.Value)
            Dim result As DataTable = d.ExecuteDataTable("sptInvoiceCreditGetApplyListForClient")
            addTable(result, "credits")

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            Dim invRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tInvoice (nolock) where InvoiceKey = @InvoiceKey")
            ' If the invoice row is missing, OpenAmount is 0 and InvoiceCurrency is left
            ' unassigned.
            Dim invoiceBalance As Double, invoiceCurrency As String
            If d.Populated Then
                ' This is the same balance formula as loadPrepayments; for example,
                ' 1000-50-20-100-300 = 530.
                invoiceBalance = u.OverrideNull(invRow("InvoiceTotalAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("WriteoffAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("DiscountAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("RetainerAmount"), 0, 2) - _
                                 u.OverrideNull(invRow("AmountReceived"), 0, 2)
                invoiceCurrency = u.OverrideBlank(invRow("CurrencyID"), "")
            End If
            data.Add("OpenAmount", invoiceBalance)
            data.Add("InvoiceCurrency", invoiceCurrency)

            Return setResponse()
        End Function

        Public Function updateCredit(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The credit application is identified only by InvoiceCreditKey. The description and
            ' amount are the only values changed.
            Dim c As ASObject = parms("credit")
            Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"))
            Dim creditKey As Long = u.OverrideBlank(c("InvoiceCreditKey"))
            Dim amount As Double = u.OverrideBlank(c("Amount"), 0, , 2)
            Dim description As String = u.OverrideBlank(c("Description"), "")

            d.RemoveParameters()
            d.AddParameter("@InvoiceCreditKey", Int, 16, creditKey)
            d.AddParameter("@Description", VarChar, 500, u.DBValue(description))
            d.AddParameter("@Amount", Money, 16, amount)
            d.ExecNonQuery("sptInvoiceCreditUpdate")

            ' Only -1 and -2 become errors under "invoiceCredits"; other negative codes add no
            ' error.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case = -2 : appendError("-2", "row", u.OverrideBlank(c("InvoiceCreditKey")), "invoiceCredits")
                    Case = -1 : appendError("-1", "row", u.OverrideBlank(c("InvoiceCreditKey")), "invoiceCredits")
                End Select
            End If
            Return setResponse()
        End Function

        Public Function deleteCredit(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"))
            Dim creditKey As Long = u.OverrideBlank(parms("InvoiceCreditKey"))

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", DBNull.Value)
            d.AddParameter("@InvoiceCreditKey", Int, 16, creditKey)
            d.ExecNonQuery("sptInvoiceCreditDelete")

            Return setResponse()
        End Function

        ''' <summary>
        ''' CreditInvoice for the current invoice is read once before the loop and then decides the
        ''' direction of every insert.
        ''' </summary>
        Public Function insertCredits(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim unappliedCredits As Array = parms("unappliedCredits")
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            Dim rowData As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGetAppliedAmounts")
            Dim credit As Long
            If d.Populated Then credit = u.OverrideNull(rowData("CreditInvoice"))
            ' Inside the loop, invoiceKey holds the selected row's invoice, not the current one.
            ' The current invoice is read from parms("InvoiceKey") each time it is needed.
            Dim i As Integer = 0, invoiceKey As Long, description As String, amount As Double
            For Each ap As ASObject In unappliedCredits
                invoiceKey = u.OverrideBlank(ap("InvoiceKey"))
                description = u.OverrideBlank(ap("Description"), "")
                amount = u.OverrideBlank(ap("Amount"), 0, , 2)
                If amount = 0 Then Continue For

                d.RemoveParameters()
                '' switch
                If credit = 0 Then
                    d.AddParameter("@InvoiceKey", Int, 16, u.OverrideBlank(parms("InvoiceKey")))
                    d.AddParameter("@CreditInvoiceKey", Int, 16, invoiceKey)
                Else
                    d.AddParameter("@InvoiceKey", Int, 16, invoiceKey)
                    d.AddParameter("@CreditInvoiceKey", Int, 16, u.OverrideBlank(parms("InvoiceKey")))
                End If

                d.AddParameter("@Description", VarChar, 500, description)
                d.AddParameter("@Amount", Money, 16, amount)
                d.ExecNonQuery("sptInvoiceCreditInsert")

                ' The error is tagged with the row's InvoiceKey. The loop keeps going, so other
                ' rows are still inserted.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case = -2 : appendError("-2", "row", u.OverrideBlank(ap("InvoiceKey")), "invoiceCredits")
                        Case = -1 : appendError("-1", "row", u.OverrideBlank(ap("InvoiceKey")), "invoiceCredits")
                    End Select
                End If
            Next
            Return setResponse()
        End Function

        ''' <summary>
        ''' Unlike getUnappliedPrepayments, this passes the invoice's own GLCompanyKey. It also
        ''' first looks up CreditInvoice so the procedure lists candidates from the correct side.
        ''' </summary>
        Public Function getUnappliedCredits(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim invoice As ASObject = parms("invoice")
            Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"))
            Dim clientKey As Long = u.OverrideBlank(invoice("ClientKey"))
            Dim glCompanyKey As Long = u.OverrideBlank(invoice("GLCompanyKey"))
            Dim currencyID As String = u.OverrideBlank(invoice("CurrencyID"), "")

            '' CreditInvoice.InvoiceKey
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms("InvoiceKey")))
            Dim rowData As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGetAppliedAmounts")
            Dim credit As Long
            If d.Populated Then credit = u.OverrideNull(rowData("CreditInvoice"))

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", Int, 16, invoiceKey)
            d.AddParameter("@ClientKey", Int, 16, clientKey)
            d.AddParameter("@GLCompanyKey", Int, 16, glCompanyKey)
            d.AddParameter("@CurrencyID", currencyID)
            ' @Restrict 0 here versus 1 in loadCredits is the only flag that separates this list,
            ' returned as "unappliedCredits", from the "credits" list.
            d.AddParameter("@Side", credit)
            d.AddParameter("@Restrict", 0)
            Dim result As DataTable = d.ExecuteDataTable("sptInvoiceCreditGetApplyListForClient")
            addTable(result, "unappliedCredits")
            Return setResponse()
        End Function

#End Region

    End Class

End Namespace
