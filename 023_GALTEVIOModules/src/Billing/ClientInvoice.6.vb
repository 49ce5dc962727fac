' Saves a client's edited addresses and, for advance billing, works out how invoice and sales-tax
' amounts apply between an invoice and its linked advance bills. updateAddresses writes each
' flagged address through insert or update procedures and records the new database keys for new
' addresses in hAddresses. advbillAfterAdd loads the request's invoice taxes, advance-bill links
' and link taxes into session temp tables on one held-open connection. It then runs
' sptInvoiceAdvanceBillTaxAutoApplyMulti on that same connection and returns the new link and tax
' rows in data. Both methods share the data helper d, the utility u and class state such as
' companyKey, parms, data and response, and report failures through appendError instead of
' throwing.
#Region " Imports "

Imports GALTEVIO.Modules.DataImport
Imports GALTEVIO.Modules.Core
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace Billing

	Partial Public Class ClientInvoice
		Inherits TransactionEntryBase
		Implements IValidation


        ''' <summary>
        ''' Field name of the flag on each address item; only items whose flag reads 1 are written
        ''' to the database.
        ''' </summary>
        Private Const ACTION_UPDATED As String = "Updated"

#Region " Functions "

#Region " Billing History "

        ''' <summary>
        ''' A negative AddressKey marks an address that is not yet in the database, so it is
        ''' inserted; any other key is updated in place. After a successful insert, hAddresses maps
        ''' the negative key to the new identity so other code can swap it in.
        ''' </summary>
        Private Sub updateAddresses(ByVal clientKey As Long)
            Dim address As Object
            Dim oldAddressKey As Long = 0
            Dim newAddressKey As Long = 0
            For Each address In addresses
                ' A blank or missing AddressKey becomes 0, and since 0 is not negative that
                ' address takes the update path.
                oldAddressKey = u.OverrideBlank(address("AddressKey"), 0, "")
                If u.OverrideBlank(address(ACTION_UPDATED), 0, "") = 1 Then
                    If oldAddressKey < 0 Then
                        'inserting a NEW address
                        d.RemoveParameters(False)
                        ' d keeps one shared parameter list, so it is cleared before each call.
                        ' CompanyKey and EntityKey both get the client key, and Entity is sent as
                        ' null.
                        d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
                        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, clientKey, 0, 0)
                        d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, clientKey, 0, 0)

                        d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.OverrideBlank(address("AddressName"), ""), 0, 0)
                        d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address1"), "")), 0, 0)
                        d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address2"), "")), 0, 0)
                        d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address3"), "")), 0, 0)
                        d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("City"), "")), 0, 0)
                        d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(address("State"), "")), 0, 0)
                        d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(u.OverrideBlank(address("PostalCode"), "")), 0, 0)
                        d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(address("Country"), "")), 0, 0)
                        ' New addresses are always created active, while updates take Active from
                        ' the item.
                        d.AddParameter("@Active", SqlDbType.Int, 16, 1, 0, 0)
                        ' Output parameter that receives the new address identity, read back below
                        ' with GetIdentity.
                        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                        d.ExecNonQuery("sptAddressInsert")
						' The key mapping is stored only when d reports no errors and the return
						' value is zero or more. A return of -1 adds an error, and other negative
						' values are passed over with no message.
						If d.ErrorCount = 0 Then
                            Select Case d.ReturnValue
                                Case Is < 0
                                    If d.ReturnValue = -1 Then
                                        appendError("The address could not be added", "row", "", "")
                                    End If
                                Case Else
									newAddressKey = d.GetIdentity("@oIdentity")
									' For example, a new address sent as -3 that the database
									' stores as 1542 adds the entry -3 → 1542.
									hAddresses.Add(oldAddressKey, newAddressKey)
                            End Select
                        End If
                    Else
                        'updating an address
                        d.RemoveParameters(False)
                        ' The update path reads no identity and does not check the return value.
                        d.AddParameter("@AddressKey", SqlDbType.Int, 16, oldAddressKey, 0, 0)
                        d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
                        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, clientKey, 0, 0)
                        d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, clientKey, 0, 0)

                        d.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.OverrideBlank(address("AddressName"), ""), 0, 0)
                        d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address1"), "")), 0, 0)
                        d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address2"), "")), 0, 0)
                        d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address3"), "")), 0, 0)
                        d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("City"), "")), 0, 0)
                        d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(address("State"), "")), 0, 0)
                        d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(u.OverrideBlank(address("PostalCode"), "")), 0, 0)
                        d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(address("Country"), "")), 0, 0)
                        d.AddParameter("@Active", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(address("Active"), "")), 0, 0)
                        d.ExecNonQuery("sptAddressUpdate")
                    End If
                End If
            Next
        End Sub

		''' <summary>
		''' Stages the request arrays in temp tables, runs the auto-apply procedure, and adds the
		''' new advance-bill rows and their tax rows to data under "advbills" and "advbilltaxes".
		''' </summary>
		Public Function advbillAfterAdd(ByVal request As ASObject) As ASObject

			' This early return happens before the connection is held open, so there is nothing to
			' restore here.
			If Not initRequest(request, True, False) Then Return response

			invoice = parms("invoice")
			invoicetaxes = parms("invoicetaxes")
			advbills = parms("advbills")
			Dim advbillsnew As Array = parms("advbillsnew")
			advbilltaxes = parms("advbilltaxes")

			invoiceKey = u.OverrideBlank(invoice("InvoiceKey"), 0, "")

			' When AdvanceBill is 1, the current invoice is treated as the advance bill. This
			' swaps which key goes into InvoiceKey and AdvBillInvoiceKey, and which column the
			' readback join uses.
			Dim advanceBill As Integer = u.OverrideBlank(invoice("AdvanceBill"), 0, "")

			Dim invoiceTotalAmount As Double = u.OverrideBlank(invoice("InvoiceTotalAmount"), 0, "", 2)


			' SQL Server temp tables (#name) exist only on the connection that created them.
			' Closing the connection between commands would drop them before the procedure and the
			' readback queries could see them.
			d.AutoCloseConnection = False


			d.RemoveParameters(False)

			Dim tmp As Object
			Dim sql As String

			'create the temp table
			sql = "CREATE TABLE #tInvoiceTax (InvoiceKey int null, SalesTaxKey int null, SalesTaxAmount money null)"
			' If any table cannot be created, the method stops. Each Catch that returns first
			' turns auto-close back on and records the end time.
			Try
				d.ExecNonQuery(CommandType.Text, sql, True)
			Catch ex As Exception
				appendError("The advance billings could not be updated, #tInvoiceTax creation failed", "row", "", "")
				d.AutoCloseConnection = True
				setEndTime()
				Return response
			End Try

			'create the temp table
			sql = "CREATE TABLE #tInvoiceAdvanceBill (InvoiceKey int null, AdvBillInvoiceKey int null "
			' This method never writes InvoiceTotalAmount, TotalNonTaxAmount, OpenSalesTax,
			' AppliedSalesTax or HasErrors. Any values the readback returns for them come from the
			' stored procedure run on the same connection.
			sql += ", Amount money null, InvoiceTotalAmount money null, TotalNonTaxAmount money null, OpenSalesTax money null, AppliedSalesTax money null"
			sql += ", OriginalOpenAmount money null, UnappliedAmount money null, OpenAmount money null "
			sql += ", IsNew int null, HasErrors int null)"
			Try
				d.ExecNonQuery(CommandType.Text, sql, True)
			Catch ex As Exception
				appendError("The advance billings could not be updated, #tInvoiceAdvanceBill creation failed", "row", "", "")
				d.AutoCloseConnection = True
				setEndTime()
				Return response
			End Try
			'create the temp table
			sql = "CREATE TABLE #tInvoiceAdvanceBillTax (InvoiceKey int null, AdvBillInvoiceKey int null, SalesTaxKey int null "
			sql += ", Amount money null, IsNew int null, HasErrors int null)"
			Try
				d.ExecNonQuery(CommandType.Text, sql, True)
			Catch ex As Exception
				appendError("The advance billings could not be updated, #tInvoiceAdvanceBillTax creation failed", "row", "", "")
				d.AutoCloseConnection = True
				setEndTime()
				Return response
			End Try

			' One row for each invoice tax line, all tied to the current invoice key.
			For Each tmp In invoicetaxes
				'insert into the temp table
				sql = "insert #tInvoiceTax (InvoiceKey, SalesTaxKey, SalesTaxAmount)"
				sql += " values ("
				sql += "@InvoiceKey"
				sql += " , @SalesTaxKey"
				sql += " , @SalesTaxAmount"
				sql += " )"
				d.RemoveParameters(False)
				d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("SalesTaxKey"), 0, ""), 0, 0)
				d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(tmp("SalesTaxAmount"), 0, "", 2), 0, 0)
				Try
					d.ExecNonQuery(CommandType.Text, sql, True)
				Catch ex As Exception
					appendError("The advance billings could not be updated, error inserting tax into #tInvoiceTax", "row", "", "")
					d.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			' Links that already exist are marked IsNew 0, so the readback queries, which filter
			' on IsNew 1, do not return them.
			For Each tmp In advbills
				'insert into the temp table
				sql = "insert #tInvoiceAdvanceBill (InvoiceKey, AdvBillInvoiceKey, Amount, IsNew)"
				sql += " values ("
				sql += "@InvoiceKey"
				sql += " , @AdvBillInvoiceKey"
				sql += " , @Amount"
				sql += " , 0 "
				sql += " )"
				d.RemoveParameters(False)

				' For example, with invoiceKey 500 and an item InvoiceKey of 320, advanceBill 1
				' writes InvoiceKey 320 and AdvBillInvoiceKey 500. Any other value writes 500 and
				' 320.
				If advanceBill = 1 Then
					d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("InvoiceKey"), 0, ""), 0, 0)
					d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
				Else
					d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
					d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("InvoiceKey"), 0, ""), 0, 0)
				End If
				d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(tmp("Amount"), 0, "", 2), 0, 0)
				Try
					d.ExecNonQuery(CommandType.Text, sql, True)
				Catch ex As Exception
					appendError("The advance billings could not be updated, error inserting tax into #tInvoiceAdvanceBill", "row", "", "")
					d.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			' New links are marked IsNew 1 and also carry their original open, unapplied and open
			' amounts, which the existing links leave null.
			For Each tmp In advbillsnew
				'insert into the temp table
				sql = "insert #tInvoiceAdvanceBill (InvoiceKey, AdvBillInvoiceKey, Amount, IsNew, OriginalOpenAmount, UnappliedAmount, OpenAmount)"
				sql += " values ("
				sql += "@InvoiceKey"
				sql += " , @AdvBillInvoiceKey"
				sql += " , @Amount"
				sql += " , 1 "
				sql += " , @OriginalOpenAmount"
				sql += " , @UnappliedAmount"
				sql += " , @OpenAmount"
				sql += " )"
				d.RemoveParameters(False)
				If advanceBill = 1 Then
					d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("InvoiceKey"), 0, ""), 0, 0)
					d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
				Else
					d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
					d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("InvoiceKey"), 0, ""), 0, 0)
				End If
				d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(tmp("Amount"), 0, "", 2), 0, 0)
				d.AddParameter("@OriginalOpenAmount", SqlDbType.Money, 16, u.OverrideBlank(tmp("OriginalOpenAmount"), 0, "", 2), 0, 0)
				d.AddParameter("@UnappliedAmount", SqlDbType.Money, 16, u.OverrideBlank(tmp("UnappliedAmount"), 0, "", 2), 0, 0)
				d.AddParameter("@OpenAmount", SqlDbType.Money, 16, u.OverrideBlank(tmp("OpenAmount"), 0, "", 2), 0, 0)
				Try
					d.ExecNonQuery(CommandType.Text, sql, True)
				Catch ex As Exception
					appendError("The advance billings could not be updated, error inserting tax into #tInvoiceAdvanceBill", "row", "", "")
					d.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			For Each tmp In advbilltaxes
				'insert into the temp table
				sql = "insert #tInvoiceAdvanceBillTax (InvoiceKey, AdvBillInvoiceKey, Amount, SalesTaxKey, IsNew)"
				sql += " values ("
				sql += "@InvoiceKey"
				sql += " , @AdvBillInvoiceKey"
				sql += " , @Amount"
				sql += " , @SalesTaxKey"
				sql += " ,0 "
				sql += " )"
				d.RemoveParameters(False)
				' Tax rows take both keys straight from each item, with no swap based on
				' advanceBill, and all are marked IsNew 0.
				d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("InvoiceKey"), 0, ""), 0, 0)
				d.AddParameter("@AdvBillInvoiceKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("AdvBillInvoiceKey"), 0, ""), 0, 0)
				d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(tmp("Amount"), 0, "", 2), 0, 0)
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.OverrideBlank(tmp("SalesTaxKey"), 0, ""), 0, 0)
				Try
					d.ExecNonQuery(CommandType.Text, sql, True)
				Catch ex As Exception
					appendError("The advance billings could not be updated, error inserting tax into #tInvoiceAdvanceBillTax", "row", "", "")
					d.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			' The procedure gets only the invoice key, the advance-bill flag and the total. The
			' staged rows reach it through the temp tables on the shared connection.
			d.RemoveParameters(False)
			d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
			d.AddParameter("@IsAdvanceBill", SqlDbType.SmallInt, 16, advanceBill, 0, 0)
			d.AddParameter("@InvoiceTotalAmount", SqlDbType.Money, 16, invoiceTotalAmount, 0, 0)
			Try
				d.ExecNonQuery("sptInvoiceAdvanceBillTaxAutoApplyMulti")
				' A negative return value or an exception adds an error, but the method still goes
				' on to read back the temp tables.
				If d.ReturnValue < 0 Then
					appendError("Workamajig was unable to calculate the applied amounts. Click on a line then click on the left pencil icon to adjust/increase tax and sales amounts manually", "row", "", "")
				End If
			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try


			' Both branches join to tInvoice on the counterpart invoice: InvoiceKey when this
			' invoice is the advance bill, AdvBillInvoiceKey otherwise. FromAB tells the two cases
			' apart.
			If advanceBill = 1 Then

				sql = "select i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate, i.InvoiceTotalAmount, i.Posted, i.PostingDate, 1 as FromAB  "
				sql += ",iab.OriginalOpenAmount, iab.UnappliedAmount, iab.OpenAmount, iab.Amount, iab.AppliedSalesTax, iab.OpenSalesTax"
				sql += " from #tInvoiceAdvanceBill iab "
				sql += " inner join tInvoice i (nolock) on iab.InvoiceKey = i.InvoiceKey "
				sql += " where iab.IsNew = 1 "
				sql += " and isnull(iab.HasErrors, 0) = 0 "
				sql += " UNION "
				' Rows flagged HasErrors 1 are returned with nothing applied: UnappliedAmount is
				' reset to OriginalOpenAmount, Amount and applied tax are 0, and open tax is the
				' sum of both tax columns. For example, 12 applied and 8 open tax come back as 0
				' and 20.
				sql += "select i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate, i.InvoiceTotalAmount, i.Posted, i.PostingDate, 1 as FromAB  "
				sql += ",iab.OriginalOpenAmount, iab.OriginalOpenAmount, iab.OpenAmount, 0, 0, iab.AppliedSalesTax + iab.OpenSalesTax"
				sql += " from #tInvoiceAdvanceBill iab "
				sql += " inner join tInvoice i (nolock) on iab.InvoiceKey = i.InvoiceKey "
				sql += " where iab.IsNew = 1 "
				' Only HasErrors values of null, 0 or 1 match one half of the UNION. Any other
				' value is left out, and UNION also drops duplicate rows.
				sql += " and isnull(iab.HasErrors, 0) = 1 "

			Else

				sql = "select i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate, i.InvoiceTotalAmount, i.Posted, i.PostingDate, 0 as FromAB  "
				sql += ",iab.OriginalOpenAmount, iab.UnappliedAmount, iab.OpenAmount, iab.Amount, iab.AppliedSalesTax, iab.OpenSalesTax"
				sql += " from #tInvoiceAdvanceBill iab "
				sql += " inner join tInvoice i (nolock) on iab.AdvBillInvoiceKey = i.InvoiceKey "
				sql += " where iab.IsNew = 1"
				sql += " and isnull(iab.HasErrors, 0) = 0 "
				sql += " UNION "
				sql += "select i.InvoiceKey, i.InvoiceNumber, i.InvoiceDate, i.InvoiceTotalAmount, i.Posted, i.PostingDate, 0 as FromAB  "
				sql += ",iab.OriginalOpenAmount, iab.OriginalOpenAmount, iab.OpenAmount, 0, 0, iab.AppliedSalesTax + iab.OpenSalesTax"
				sql += " from #tInvoiceAdvanceBill iab "
				sql += " inner join tInvoice i (nolock) on iab.AdvBillInvoiceKey = i.InvoiceKey "
				sql += " where iab.IsNew = 1"
				sql += " and isnull(iab.HasErrors, 0) = 1 "

			End If

			' get the temp table back in the original data set
			d.RemoveParameters(False)
			Dim dt As DataTable
			' The new link rows replace nothing in data; they are added under "advbills".
			dt = d.ExecuteDataTable(CommandType.Text, sql)
			data.Add("advbills", dt)

			'get the tax rows
			sql = "select * from #tInvoiceAdvanceBillTax where IsNew = 1 and isnull(HasErrors, 0) = 0 "
			d.RemoveParameters(False)
			dt = d.ExecuteDataTable(CommandType.Text, sql)
			data.Add("advbilltaxes", dt)

			' Turns connection auto-close back on now that the temp tables are no longer needed,
			' then records the end time before returning the built response.
			d.AutoCloseConnection = True
			setEndTime()

			Return response
		End Function

#End Region

#End Region

    End Class

End Namespace
