' Prepares and loads the working data for updating a client invoice, and reads an invoice back by
' key. The table-creation method makes eight SQL Server local temporary tables, one by one. The
' fill method then writes each submitted invoice line into the database through a stored
' procedure. Local "#" tables exist only in the session that created them, so creation must come
' first and on the same session. Both methods report failure by recording an error through
' appendError and returning False rather than throwing.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.API
Imports BravaTia.BusinessObjects
Imports GALTEVIO.Shared
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.ClassAliases

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' Runs eight CREATE TABLE statements in a fixed order, each in its own Try block. The first
	''' failure records an error and returns False, skips the remaining tables, and leaves the
	''' tables already made in the session. A second call on the same session fails at #KeyMap,
	''' because a local temporary table with that name already exists there.
	''' </summary>
	Private Function updateDataCreateTables() As Boolean

		d.RemoveParameters(False)

		Dim sql As String
		' Each row of #KeyMap holds an entity name with an old and a new integer key, and every
		' column allows nulls.
		sql = "create table #KeyMap ( "
		sql &= "Entity VARCHAR(50) null"
		sql &= ", OldKey int null"
		sql &= ", NewKey int null)"
		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, a table creation failed", "row", "", "")
			Return False
		End Try

		' Column names and types line up with the parameters built per line in
		' updateDataFillTables, from InvoiceLineKey through TargetGLCompanyKey. Action and
		' UpdateFlag have no matching parameter there, apart from @Action.
		sql = "create table #tInvoiceLine ( "
		sql &= "InvoiceLineKey int null  "
		sql &= ", ProjectKey int NULL "
		sql &= ", TaskKey int NULL "
		sql &= ", LineType smallint NULL "
		sql &= ", LineSubject nvarchar(100) NULL "
		sql &= ", LineDescription nvarchar(max) NULL"
		sql &= ", BillFrom smallint NULL "
		sql &= ", PostSalesUsingDetail tinyint NULL"
		' Quantity keeps four decimal places, while the money columns use SQL Server's money type,
		' which also stores four.
		sql &= ", Quantity Decimal(24, 4)  NULL "
		sql &= ", UnitAmount money  NULL "
		sql &= ", TotalAmount money  NULL "
		sql &= ", SalesAccountKey int NULL "
		sql &= ", ClassKey int NULL "
		sql &= ", DisplayOrder int NULL "
		sql &= ", InvoiceOrder int NULL "
		sql &= ", LineLevel int NULL "
		sql &= ", ParentLineKey int NULL "
		sql &= ", Taxable tinyint NULL "
		sql &= ", Taxable2 tinyint NULL "
		sql &= ", WorkTypeKey int NULL "
		sql &= ", Entity VARCHAR(100) null"
		sql &= ", EntityKey int NULL "
		sql &= ", RetainerKey int NULL "
		sql &= ", EstimateKey int NULL "
		sql &= ", OfficeKey int NULL "
		sql &= ", DepartmentKey int NULL "
		sql &= ", SalesTaxAmount money NULL "
		sql &= ", SalesTax1Amount money NULL "
		sql &= ", SalesTax2Amount money NULL "
		sql &= ", DisplayOption smallint NULL "
		sql &= ", CampaignSegmentKey int NULL "
        sql &= ", TargetGLCompanyKey int NULL "
        sql &= ", Action varchar(50) null "
        sql &= ", UpdateFlag int null "
		sql &= ", GPAmount money null "
		sql &= ")"
		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #tInvoiceLine table creation failed", "row", "", "")
			Return False
		End Try

		' TimeKey is a uniqueidentifier, unlike the integer keys in the other tables, so GUID
		' values fit here and integers do not.
		sql = "create table #transaction ( "
		sql &= " Entity VARCHAR(100) null "
		sql &= ", EntityKey int NULL "
		sql &= ", TimeKey uniqueidentifier NULL "
		sql &= ", BilledHours Decimal(24,4) NULL "
		sql &= ", BilledRate money NULL "
        sql &= ", AmountBilled money NULL "
        sql &= ", BilledService int NULL "
        sql &= ", BilledItem int NULL "
        sql &= ", BillingComments varchar(2000) NULL "
        sql &= ", InvoiceLineKey int null "
		' The pairs InvoiceLineKey and NewInvoiceLineKey here and in #tInvoiceLineTax give room
		' for an old and a new line key side by side.
		sql &= ", NewInvoiceLineKey int null "
		sql &= ", ProjectKey int null "
		sql &= ", Action varchar(50) null "
		sql &= ", UpdateFlag int null "
		sql &= ")"

		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #transaction table creation failed", "row", "", "")
			Return False
		End Try

		sql = "create table #tInvoiceLineTax ( "
		sql &= " InvoiceLineKey int NULL "
		sql &= ", NewInvoiceLineKey int NULL "
		sql &= ", SalesTaxKey int NULL "
		sql &= ", SalesTaxAmount money NULL "
		sql &= ", Action varchar(50) null "
		sql &= ", UpdateFlag int null "
		sql &= ")"

		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #tInvoiceLineTax table creation failed", "row", "", "")
			Return False
		End Try

		sql = "create table #tAppl ( "
		sql &= " Entity varchar(25) NULL "
		sql &= " ,ApplKey int NULL "
		sql &= ", EntityKey int NULL "
		sql &= ", Amount money NULL "
		sql &= ", Description varchar(500) NULL "
		sql &= ", Action varchar(50) null "
		sql &= ", UpdateFlag int null "
		sql &= ")"

		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #tCheckAppl table creation failed", "row", "", "")
			Return False
		End Try

		sql = "create table #tInvoiceAdvanceBillTax ( "
		sql &= " InvoiceKey int NULL "
		sql &= " , AdvBillInvoiceKey int NULL "
		sql &= ", SalesTaxKey int NULL "
		sql &= ", Amount money NULL "
		sql &= ", Action varchar(50) null "
		sql &= ", UpdateFlag int null "
		sql &= ")"

		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #tInvoiceAdvanceBillTax table creation failed", "row", "", "")
			Return False
		End Try

		sql = "create table #tSplit ( "
		sql &= " InvoiceKey int NULL "
		sql &= ", ClientKey int NULL "
		sql &= ", PercentageSplit Decimal(24,4) NULL "
		sql &= ", Action varchar(50) null "
		sql &= ", UpdateFlag int null "
		sql &= ")"

		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #tSplit table creation failed", "row", "", "")
			Return False
		End Try

		' #tax is the only table here without Action and UpdateFlag columns. Its Type column is a
		' plain integer.
		sql = "create table #tax ("
		sql &= "InvoiceLineKey int null"
		sql &= ",SalesTaxKey int null"
		sql &= ",SalesTaxAmount money null"
		sql &= ",Type int null "
		sql &= ")"

		Try
			d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
		Catch ex As Exception
			appendError("The invoice could Not be updated, #tax table creation failed", "row", "", "")
			Return False
		End Try

		' Reached only when all eight CREATE TABLE statements ran without an exception.
		Return True

	End Function
	''' <summary>
	''' Loops over the submitted lines, building one parameter set per line and calling
	''' sptInvoiceLineTempInsert once for each. An empty array makes no calls and returns True. The
	''' first failing line stops the loop and returns False, and rows for the earlier lines have
	''' already been sent.
	''' </summary>
	Private Function updateDataFillTables(ByVal lines As Array) As Boolean
		Dim sql As String = ""
		' Each element is typed Object and indexed by field name through late binding, so every
		' element must expose a default property that takes a string.
		For Each line In lines
			d.RemoveParameters(False)
			' The key is read from the line's "InvoiceDetailKey" field but is sent as
			' @InvoiceLineKey.
			d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("InvoiceDetailKey"), 0L, ""), 0, 0)
			d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ProjectKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("TaskKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@LineType", SqlDbType.SmallInt, 16, u.OverrideBlank(line("LineType"), 2L, ""), 0, 0)
			d.AddParameter("@LineSubject", u.DBValue(line("LineSubject")), 0, 0)
			d.AddParameter("@LineDescription", u.DBValue(u.OverrideBlank(line("LineDescription"), "")), 0, 0)
			d.AddParameter("@BillFrom", SqlDbType.SmallInt, 16, u.OverrideBlank(line("BillFrom"), 1L, ""), 0, 0)
			d.AddParameter("@PostSalesUsingDetail", SqlDbType.TinyInt, 16, u.OverrideBlank(line("PostSalesUsingDetail"), 0L, ""), 0, 0)
			' Quantity, UnitAmount and TotalAmount are passed with different trailing arguments: 4
			' for the first two and 2 for TotalAmount.
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.OverrideBlank(line("Quantity"), 1.0, "", 4), 0, 0)
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, u.OverrideBlank(line("UnitAmount"), 0.0, "", 4), 0, 0)
			d.AddParameter("@TotalAmount", SqlDbType.Money, 16, u.OverrideBlank(line("TotalAmount"), 0.0, "", 2), 0, 0)
			d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("SalesAccountKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ClassKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@LineLevel", SqlDbType.Int, 16, u.OverrideBlank(line("LineLevel"), 0L, ""), 0, 0)
			d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, u.OverrideBlank(line("DisplayOrder"), 1L, ""), 0, 0)
			d.AddParameter("@InvoiceOrder", SqlDbType.Int, 16, u.OverrideBlank(line("InvoiceOrder"), 1L, ""), 0, 0)
			d.AddParameter("@ParentLineKey", SqlDbType.Int, 16, u.OverrideBlank(line("ParentLineKey"), 0L, ""), 0, 0)
			d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.OverrideBlank(line("Taxable"), 0L, ""), 0, 0)
			d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.OverrideBlank(line("Taxable2"), 0L, ""), 0, 0)
			d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("WorkTypeKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@Entity", SqlDbType.VarChar, 100, u.DBValue(line("Entity")), 0, 0)
			' The field that supplies @EntityKey depends on the line's Entity value. For example,
			' a line with Entity "tService" and ServiceKey 12 sends 12, whatever its EntityKey
			' field holds. "tItem" takes ItemKey instead, and any other value, blank included,
			' takes EntityKey.
			Select Case u.OverrideBlank(line("Entity"), "")
				Case "tItem"
					d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ItemKey"), 0L, ""), 0L), 0, 0)
				Case "tService"
					d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("ServiceKey"), 0L, ""), 0L), 0, 0)
				Case Else
					d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("EntityKey"), 0L, ""), 0L), 0, 0)
			End Select
			d.AddParameter("@RetainerKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("RetainerKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@EstimateKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("EstimateKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("OfficeKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(line("DepartmentKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTaxAmount"), 0.0, "", 2), 0, 0)
			d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTax1Amount"), 0.0, "", 2), 0, 0)
			d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.OverrideBlank(line("SalesTax2Amount"), 0.0, "", 2), 0, 0)
			' These three parameters are wrapped in DBValue only. The other key fields above also
			' pass through OverrideBlank first.
			d.AddParameter("@DisplayOption", SqlDbType.SmallInt, 16, u.DBValue(line("DisplayOption"), 0L), 0, 0)
			d.AddParameter("@CampaignSegmentKey", SqlDbType.Int, 16, u.DBValue(line("CampaignSegmentKey"), 0L), 0, 0)
			d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, u.DBValue(line("TargetGLCompanyKey"), 0L), 0, 0)
			d.AddParameter("@Action", SqlDbType.VarChar, 50, sql, 0, 0)
			Try
				' The procedure is called by name only, so every value it receives comes from the
				' parameters added above for this line.
				d.ExecNonQuery("sptInvoiceLineTempInsert")
			Catch ex As Exception
				appendError("The invoice could Not be updated, Error inserting into #tInvoiceLineTemp", "row", "", "")
				Return False
			End Try
		Next

		Return True

	End Function

	Public Function getData(ByVal invoiceKey As Long) As ASObject
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
		Return d.ExecuteASObject("sptInvoiceGet")
	End Function

End Class
End Namespace
