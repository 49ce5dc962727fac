' Serves a billing layout editor: it loads, saves, deletes and copies a layout with its billing
' lines and its estimate and invoice report designs. getData and copyFrom gather tables into the
' response through addTable and data.Add. updateData rewrites every child row of the layout inside
' one database transaction. Each public request method calls initRequest (deleteData through the
' base deleteData) before reading parms, and each ends with setResponse. The private helpers reuse
' the shared db object, clearing its parameters before each stored procedure call.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework.ReportDesigner

Namespace Admin

	Public Class LayoutBilling
		Inherits ReportDesigner

		Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			' When initRequest fails, the response it prepared is returned as is and no data is
			' loaded.
			If Not initRequest(request) Then Return response

			' A missing or blank LayoutKey becomes 0, so the queries below still run, with key 0.
			Dim LayoutKey As Long = OverrideBlank(parms("LayoutKey"), 0)

			'Estimate Report
			Dim reportData As New com.TheSilentGroup.Fluorine.ASObject
			' The returned DataSet is read by position: table 0 is the layout row, and tables 1 to
			' 3 are report, sections and items.
			Dim ds As DataSet = GetReportDetail(LayoutKey, "estimate")
			' Only the estimate call supplies the "layout" table; the invoice DataSet's table 0 is
			' not used.
			addTable(ds.Tables(0), "layout")
			reportData.Add("report", ds.Tables(1))
			reportData.Add("sections", ds.Tables(2))
			reportData.Add("items", ds.Tables(3))
			data.Add("estimate", reportData)

			'Invoice Report
			reportData = New com.TheSilentGroup.Fluorine.ASObject
			ds = GetReportDetail(LayoutKey, "invoice")
			reportData.Add("report", ds.Tables(1))
			reportData.Add("sections", ds.Tables(2))
			reportData.Add("items", ds.Tables(3))
			data.Add("invoice", reportData)

			' LineFormat defaults to 2 when absent.
			addTable(getEstimateLineOptions(LayoutKey, OverrideBlank(parms("LineFormat"), 2)), "lines")

			Dim f As New GALTEVIO.Framework.Functions
			addTable(f.getFontList(), "fonts")

			Return setResponse()
		End Function

		''' <summary>
		''' Public entry point for refreshing only the "lines" table without reloading the report
		''' designs.
		''' </summary>
		Public Function getEstimateLineOptions(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim LayoutKey As Long = OverrideBlank(parms("LayoutKey"), 0)

			addTable(getEstimateLineOptions(LayoutKey, OverrideBlank(parms("LineFormat"), 2)), "lines")

			Return setResponse()
		End Function

		''' <summary>
		''' Both request methods share this query; it stores its result in the class-level dt field
		''' as well as returning it.
		''' </summary>
		Private Function getEstimateLineOptions(ByVal LayoutKey As Long, ByVal LineFormat As Byte) As DataTable
			db.RemoveParameters()
			db.AddParameter("@LayoutKey", LayoutKey)
			db.AddParameter("@CompanyKey", companyKey)
			dt = db.ExecuteDataTable("sptLayoutBillingGet")
			Return dt
		End Function

		Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim layout As com.TheSilentGroup.Fluorine.ASObject = parms("layout")
			Dim layoutLines As Array = parms("lines")

			Dim estimateReport As com.TheSilentGroup.Fluorine.ASObject = parms("estimateReport")
			Dim estimateBands As Array = parms("estimateBands")
			Dim estimateItems As Array = parms("estimateItems")

			Dim invoiceReport As com.TheSilentGroup.Fluorine.ASObject = parms("invoiceReport")
			' A missing invoiceBands or invoiceItems becomes an empty array, so the For Each loops
			' below just do nothing.
			Dim invoiceBands As Array = IIf(IsNothing(parms("invoiceBands")), New System.Collections.ArrayList().ToArray(), parms("invoiceBands"))
			Dim invoiceItems As Array = IIf(IsNothing(parms("invoiceItems")), New System.Collections.ArrayList().ToArray(), parms("invoiceItems"))

			' -9999 is replaced by the key UpdateLayoutHeader returns before either key is used.
			Dim pLayoutKey As Long = -9999
			Dim pLayoutReportKey As Long = -9999

			' Keeping the connection open lets every stored procedure call below share the one
			' transaction until the Finally block closes it.
			db.AutoCloseConnection = False
			db.BeginTransaction()
			Try

			pLayoutKey = UpdateLayoutHeader(layout)
			' A header key of zero or less skips all child writes, but the commit or rollback
			' check still runs.
			If pLayoutKey > 0 Then

				'Remove all Layout and Report related data for a complete update. No need to save report keys.
				db.RemoveParameters()
				db.AddParameter("@LayoutKey", pLayoutKey)
				db.ExecNonQuery("sptLayoutBillingDelete")

				' UpdateLayoutBilling catches its own exceptions and hands them to appendError, so
				' one bad line does not stop the loop.
				For Each line As com.TheSilentGroup.Fluorine.ASObject In layoutLines
					UpdateLayoutBilling(line, pLayoutKey)
				Next

				'Estimate
				pLayoutReportKey = UpdateLayoutReport(estimateReport, pLayoutKey)
				' The same delete-then-reinsert order is used for sections and items, each scoped
				' to this report key.
				If pLayoutReportKey > 0 Then
					response("estimateReportKey") = pLayoutReportKey

					db.RemoveParameters()
					db.AddParameter("@LayoutReportKey", DBValue(pLayoutReportKey))
					db.ExecNonQuery("sptLayoutSectionDeleteReportSections")
					For Each section As com.TheSilentGroup.Fluorine.ASObject In estimateBands
						UpdateLayoutSection(section, pLayoutReportKey)
					Next

					db.RemoveParameters()
					db.AddParameter("@LayoutReportKey", DBValue(pLayoutReportKey))
					db.ExecNonQuery("sptLayoutItemsDeleteReportItems")

					For Each item As com.TheSilentGroup.Fluorine.ASObject In estimateItems
						UpdateLayoutItems(item, pLayoutReportKey)
					Next
				End If

				'Invoice
				pLayoutReportKey = UpdateLayoutReport(invoiceReport, pLayoutKey)
				If pLayoutReportKey > 0 Then
					response("invoiceReportKey") = pLayoutReportKey

					db.RemoveParameters()
					db.AddParameter("@LayoutReportKey", DBValue(pLayoutReportKey))
					db.ExecNonQuery("sptLayoutSectionDeleteReportSections")
					For Each section As com.TheSilentGroup.Fluorine.ASObject In invoiceBands
						UpdateLayoutSection(section, pLayoutReportKey)
					Next

					db.RemoveParameters()
					db.AddParameter("@LayoutReportKey", DBValue(pLayoutReportKey))
					db.ExecNonQuery("sptLayoutItemsDeleteReportItems")
					For Each item As com.TheSilentGroup.Fluorine.ASObject In invoiceItems
						UpdateLayoutItems(item, pLayoutReportKey)
					Next
				End If

			End If

			' Errors recorded under "errors" roll back the whole save, including the header and
			' the estimate.
			If response.ContainsKey("errors") Then
				db.RollbackTransaction()
			Else
				db.CommitTransaction()
			End If
			Catch
				' Rolls back on any exception, then rethrows it unchanged to the caller.
				db.RollbackTransaction()
				Throw
			Finally
				db.CloseConnection()
			End Try
			' Returns whatever key UpdateLayoutHeader gave, even a non-positive one.
			response("key") = pLayoutKey

			Return setResponse()
		End Function

		Private Sub UpdateLayoutBilling(ByVal line As com.TheSilentGroup.Fluorine.ASObject, ByVal layoutKey As Long)
			Try
				db.RemoveParameters()
				db.AddParameter("@LayoutKey", layoutKey)
				db.AddParameter("@Entity", OverrideBlank(line("Entity")))
				db.AddParameter("@EntityKey", OverrideBlank(line("EntityKey"), 0))
				db.AddParameter("@ParentEntity", OverrideBlank(line("ParentEntity")))
				db.AddParameter("@ParentEntityKey", OverrideBlank(line("ParentEntityKey"), 0))
				db.AddParameter("@DisplayOption", OverrideBlank(line("DisplayOption"), 0))
				db.AddParameter("@DisplayOrder", OverrideBlank(line("DisplayOrder"), 0))
				db.AddParameter("@LayoutOrder", OverrideBlank(line("LayoutOrder"), 0))
				db.AddParameter("@LayoutLevel", OverrideBlank(line("LayoutLevel"), 0))
				db.ExecNonQuery("sptLayoutBillingUpdate")
			Catch ex As Exception
				' Tags the error with the line's Entity and EntityKey, and the key defaults to "0"
				' when absent.
				appendError(ex.Message, OverrideBlank(line("Entity")), CStr(OverrideBlank(line("EntityKey"), 0)))
			End Try
		End Sub

		Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			MyBase.deleteData(request)
			' Billing rows are removed only when the base delete recorded no errors.
			If Not errorsExist Then
				db.RemoveParameters()
				db.AddParameter("@LayoutKey", OverrideBlank(parms("LayoutKey"), 0))
				db.ExecNonQuery("sptLayoutBillingDelete")
			End If
			Return setResponse()
		End Function

		''' <summary>
		''' Only reads from the database. It returns the source layout's header and, as flagged, its
		''' lines and report designs for the client to save as a new layout.
		''' </summary>
		Public Overridable Function copyFrom(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initRequest(request) Then Return response

			Dim copyFromLayoutKey As Long = OverrideBlank(parms("copyLayoutKey"), 0)
			Dim CopyOptions As Boolean = OverrideBlank(parms("copyItemOptions"), False)
			Dim copyFromEstimate As Boolean = OverrideBlank(parms("copyFromEstimate"), False)
			Dim copyFromInvoice As Boolean = OverrideBlank(parms("copyFromInvoice"), False)

			'Layout Header
			db.RemoveParameters()
			db.AddParameter("@LayoutKey", copyFromLayoutKey)
			' The header comes from sptLayoutGet here, not from table 0 of GetReportDetail as in
			' getData.
			dt = db.ExecuteDataTable("sptLayoutGet")
			data.Add("header", dt)

			'Layout Options
			If CopyOptions Then
				db.RemoveParameters()
				db.AddParameter("@LayoutKey", copyFromLayoutKey)
				db.AddParameter("@CompanyKey", companyKey)
				dt = db.ExecuteDataTable("sptLayoutBillingGet")
				data.Add("lines", dt)
			End If

			Dim ds As DataSet
			Dim reportData As com.TheSilentGroup.Fluorine.ASObject

			'Estimate Report
			If copyFromEstimate Then
				ds = GetReportDetail(copyFromLayoutKey, "estimate")
				reportData = New com.TheSilentGroup.Fluorine.ASObject
				reportData.Add("report", ds.Tables(1))
				reportData.Add("sections", ds.Tables(2))
				reportData.Add("items", ds.Tables(3))
				data.Add("estimate", reportData)
			End If

			'Invoice Report
			If copyFromInvoice Then
				ds = GetReportDetail(copyFromLayoutKey, "invoice")
				reportData = New com.TheSilentGroup.Fluorine.ASObject
				reportData.Add("report", ds.Tables(1))
				reportData.Add("sections", ds.Tables(2))
				reportData.Add("items", ds.Tables(3))
				data.Add("invoice", reportData)
			End If

			Return setResponse()
		End Function

	End Class

End Namespace
