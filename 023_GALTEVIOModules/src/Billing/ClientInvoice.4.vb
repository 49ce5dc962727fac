' Builds the session temp tables that the invoice update works with, running eight CREATE TABLE
' statements in a fixed order through the shared data object d. Each statement is built as a plain
' SQL string and run as a non-query. The first statement that throws is reported through
' appendError and ends the function with False, so the tables after it are never attempted. Most
' tables carry Action and UpdateFlag columns beside their data columns, and several hold both an
' old and a new key.
Namespace Billing
Partial Public Class ClientInvoice
	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation

#Region " Update "

	''' <summary>
	''' Returns False at the first failed creation. Tables created before that failure are not
	''' dropped by this function.
	''' </summary>
	Private Function updateDataCreateTables() As Boolean
		Me.d.RemoveParameters(False)

		Dim sSQL As String
		' #KeyMap stores one OldKey and NewKey pair per row, tagged with an Entity name.
		sSQL = "create table #KeyMap ( "
		sSQL = sSQL & "Entity VARCHAR(50) null"
		sSQL = sSQL & ", OldKey int null"
		sSQL = sSQL & ", NewKey int null)"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			' Any exception from d becomes this fixed message, and the exception itself is not
			' passed on to the caller.
			appendError("The invoice could not be updated, a table creation failed", "row", "", "")
			Return False
		End Try

		' #tInvoiceLine mirrors the invoice line columns: amounts, tax flags and sales tax
		' amounts, ordering fields, and the hierarchy fields LineLevel and ParentLineKey.
		sSQL = "create table #tInvoiceLine ( "
		sSQL = sSQL & "InvoiceLineKey int null  "
		sSQL = sSQL & ", ProjectKey int NULL "
		sSQL = sSQL & ", TaskKey int NULL "
		sSQL = sSQL & ", LineType smallint NULL "
		sSQL = sSQL & ", LineSubject varchar(100) NULL "
		sSQL = sSQL & ", LineDescription text NULL"
		sSQL = sSQL & ", BillFrom smallint NULL "
		sSQL = sSQL & ", PostSalesUsingDetail tinyint NULL"
		sSQL = sSQL & ", Quantity decimal(24, 4)  NULL "
		sSQL = sSQL & ", UnitAmount money  NULL "
		sSQL = sSQL & ", TotalAmount money  NULL "
		sSQL = sSQL & ", SalesAccountKey int NULL "
		sSQL = sSQL & ", ClassKey int NULL "
		sSQL = sSQL & ", DisplayOrder int NULL "
		sSQL = sSQL & ", InvoiceOrder int NULL "
		sSQL = sSQL & ", LineLevel int NULL "
		sSQL = sSQL & ", ParentLineKey int NULL "
		sSQL = sSQL & ", Taxable tinyint NULL "
		sSQL = sSQL & ", Taxable2 tinyint NULL "
		sSQL = sSQL & ", WorkTypeKey int NULL "
		sSQL = sSQL & ", Entity VARCHAR(100) null"
		sSQL = sSQL & ", EntityKey int NULL "
		sSQL = sSQL & ", RetainerKey int NULL "
		sSQL = sSQL & ", EstimateKey int NULL "
		sSQL = sSQL & ", OfficeKey int NULL "
		sSQL = sSQL & ", DepartmentKey int NULL "
		sSQL = sSQL & ", SalesTaxAmount money NULL "
		sSQL = sSQL & ", SalesTax1Amount money NULL "
		sSQL = sSQL & ", SalesTax2Amount money NULL "
		sSQL = sSQL & ", DisplayOption smallint NULL "
		sSQL = sSQL & ", CampaignSegmentKey int NULL "
		sSQL = sSQL & ", TargetGLCompanyKey int NULL "
		' Action and UpdateFlag appear in this table and the next five, but not in #KeyMap or
		' #tax.
		sSQL = sSQL & ", Action varchar(50) null "
		sSQL = sSQL & ", UpdateFlag int null "
		sSQL = sSQL & ", GPAmount money null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #tInvoiceLine table creation failed", "row", "", "")
			Return False
		End Try

		' #transaction keeps both an InvoiceLineKey and a NewInvoiceLineKey on each row. Its
		' TimeKey is a uniqueidentifier, while EntityKey is an int.
		sSQL = "create table #transaction ( "
		sSQL = sSQL & " Entity VARCHAR(100) null "
		sSQL = sSQL & ", EntityKey int NULL "
		sSQL = sSQL & ", TimeKey uniqueidentifier NULL "
		sSQL = sSQL & ", BilledHours decimal(24,4) NULL "
		sSQL = sSQL & ", BilledRate money NULL "
		sSQL = sSQL & ", AmountBilled money NULL "
		sSQL = sSQL & ", BilledService int NULL "
		sSQL = sSQL & ", BilledItem int NULL "
		sSQL = sSQL & ", BillingComments varchar(2000) NULL "
		sSQL = sSQL & ", InvoiceLineKey int null "
		sSQL = sSQL & ", NewInvoiceLineKey int null "
		sSQL = sSQL & ", ProjectKey int null "
		sSQL = sSQL & ", Action varchar(50) null "
		sSQL = sSQL & ", UpdateFlag int null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #transaction table creation failed", "row", "", "")
			Return False
		End Try

		' #tInvoiceLineTax pairs an old and a new line key, with one SalesTaxKey and amount per
		' row.
		sSQL = "create table #tInvoiceLineTax ( "
		sSQL = sSQL & " InvoiceLineKey int NULL "
		sSQL = sSQL & ", NewInvoiceLineKey int NULL "
		sSQL = sSQL & ", SalesTaxKey int NULL "
		sSQL = sSQL & ", SalesTaxAmount money NULL "
		sSQL = sSQL & ", Action varchar(50) null "
		sSQL = sSQL & ", UpdateFlag int null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #tInvoiceLineTax table creation failed", "row", "", "")
			Return False
		End Try

		' Entity here is varchar(25), which is narrower than the varchar(100) Entity in
		' #tInvoiceLine and #transaction and the varchar(50) Entity in #KeyMap.
		sSQL = "create table #tAppl ( "
		sSQL = sSQL & " Entity varchar(25) NULL "
		sSQL = sSQL & " ,ApplKey int NULL "
		sSQL = sSQL & ", EntityKey int NULL "
		sSQL = sSQL & ", Amount money NULL "
		sSQL = sSQL & ", Description varchar(500) NULL "
		sSQL = sSQL & ", Action varchar(50) null "
		sSQL = sSQL & ", UpdateFlag int null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #tCheckAppl table creation failed", "row", "", "")
			Return False
		End Try

		sSQL = "create table #tInvoiceAdvanceBillTax ( "
		sSQL = sSQL & " InvoiceKey int NULL "
		sSQL = sSQL & " , AdvBillInvoiceKey int NULL "
		sSQL = sSQL & ", SalesTaxKey int NULL "
		sSQL = sSQL & ", Amount money NULL "
		sSQL = sSQL & ", Action varchar(50) null "
		sSQL = sSQL & ", UpdateFlag int null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #tInvoiceAdvanceBillTax table creation failed", "row", "", "")
			Return False
		End Try

		' #tSplit holds a PercentageSplit per ClientKey for an InvoiceKey, kept to four decimal
		' places.
		sSQL = "create table #tSplit ( "
		sSQL = sSQL & " InvoiceKey int NULL "
		sSQL = sSQL & ", ClientKey int NULL "
		sSQL = sSQL & ", PercentageSplit decimal(24,4) NULL "
		sSQL = sSQL & ", Action varchar(50) null "
		sSQL = sSQL & ", UpdateFlag int null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #tSplit table creation failed", "row", "", "")
			Return False
		End Try

		' #tax has no Action or UpdateFlag columns. It adds an int Type column beside the line and
		' tax keys.
		sSQL = "create table #tax ("
		sSQL = sSQL & "InvoiceLineKey int null"
		sSQL = sSQL & ",SalesTaxKey int null"
		sSQL = sSQL & ",SalesTaxAmount money null"
		sSQL = sSQL & ",Type int null "
		sSQL = sSQL & ")"
		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			appendError("The invoice could not be updated, #tax table creation failed", "row", "", "")
			Return False
		End Try

		' Reached only when none of the eight statements threw.
		Return True

	End Function

#End Region

End Class
End Namespace
