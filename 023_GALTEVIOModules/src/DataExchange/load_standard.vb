' Loads standard lookup data (markets, project types, tax rates, templates, status codes, terms,
' calendar and lead settings, report groups) from a DataSet into the system, one table per method.
' Each Load method reads one named table from the shared gDS, walks its rows, turns columns into
' arguments for a matching Insert routine through OverrideNull (and GetField for the template
' tables), then appends one HTML line to the shared msbStatus. Errors within one table are caught
' and written to msbStatus as the exception message, so the caller can still run the other loads.
' gDS and msbStatus must be set before any Load method runs. LoadCalendarDefault differs: it runs
' a stored procedure for mlCompanyKey and writes no status.
Imports System.Web
Imports GALTEVIO.Framework
Imports WJRpt

Namespace DataExchange

	Partial Public Class load_standard
		Inherits Page

		Public mlCompanyKey As Long
		''' <summary>
		''' Source DataSet, looked up by exact table name such as "MediaMarket" or "Term". A name
		''' not in the set gives Nothing from the Tables indexer, and the later Rows access inside
		''' the Try then fails, so the problem shows up as that table's error line.
		''' </summary>
		Public gDS As DataSet
		''' <summary>
		''' Shared report of the load; each message starts with "&lt;br&gt;" so entries show on
		''' separate lines in HTML. It must exist before any Load call, because if it is Nothing the
		''' Append in the Catch also throws and the error escapes.
		''' </summary>
		Public msbStatus As System.Text.StringBuilder


		''' <summary>
		''' Market ID and name fall back to "" when null, Rank and POKind to 0.
		''' </summary>
		Protected Sub LoadMediaMarkets()
			Dim dtMediaMarket As DataTable
			Dim drMediaMarket As DataRow

			dtMediaMarket = gDS.Tables("MediaMarket")

			Try

				' An exception on any row ends the loop: rows before it have already gone to
				' InsertMediaMarket, later rows are skipped, and the success line is not written.
				' The other Load methods follow the same pattern.
				For Each drMediaMarket In dtMediaMarket.Rows
					InsertMediaMarket(OverrideNull(drMediaMarket("MarketID"), ""), OverrideNull(drMediaMarket("MarketName"), ""), OverrideNull(drMediaMarket("Rank"), 0), OverrideNull(drMediaMarket("POKind"), 0))
				Next

				msbStatus.Append("<br>Loaded Media Markets")

			Catch ex As Exception
				msbStatus.Append("<br>Media Markets Error: ")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		Protected Sub LoadProjectTypes()
			Dim dtProjectType As DataTable
			Dim drProjectType As DataRow

			dtProjectType = gDS.Tables("ProjectType")

			Try

				For Each drProjectType In dtProjectType.Rows
					' Only Name is read, through the one-argument OverrideNull; the other eight
					' arguments are always empty strings.
					InsertProjectType(OverrideNull(drProjectType("Name")), "", "", "", "", "", "", "", "")
				Next


				msbStatus.Append("<br>Loaded Project Types")

			Catch ex As Exception
				msbStatus.Append("<br>Project Types Error: ")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		Protected Sub LoadWriteOffReasons()
			Dim dtWriteOffReason As DataTable
			Dim drWriteOffReason As DataRow
			dtWriteOffReason = gDS.Tables("WriteOffReason")
			Try
				For Each drWriteOffReason In dtWriteOffReason.Rows
					' Both columns are text and fall back to "".
					InsertWriteOffReason(OverrideNull(drWriteOffReason("ReasonName"), ""), OverrideNull(drWriteOffReason("Description"), ""))
				Next

				msbStatus.Append("<br>Loaded Write Off Reasons")

			Catch ex As Exception
				msbStatus.Append("<br>Write Off Reasons Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

		Protected Sub LoadBillingStatusCodes()
			Dim dtBillingStatusCode As DataTable
			Dim drBillingStatusCode As DataRow
			dtBillingStatusCode = gDS.Tables("BillingStatusCode")
			Try
				For Each drBillingStatusCode In dtBillingStatusCode.Rows
					' The status ID is passed as text (fallback ""), DisplayOrder as a number
					' (fallback 0).
					InsertBillingStatusCode(OverrideNull(drBillingStatusCode("ProjectBillingStatusID"), ""), OverrideNull(drBillingStatusCode("ProjectBillingStatus"), ""), OverrideNull(drBillingStatusCode("DisplayOrder"), 0))
				Next
				msbStatus.Append("<br>Loaded Billing Status Codes")
			Catch ex As Exception
				msbStatus.Append("<br>Billing Status Codes Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

		Protected Sub LoadSalesTaxRates()
			Dim dtSalesTaxRate As DataTable
			Dim drSalesTaxRate As DataRow

			dtSalesTaxRate = gDS.Tables("SalesTaxRate")

			Try
				For Each drSalesTaxRate In dtSalesTaxRate.Rows 
					' Five text columns fall back to "" and TaxRate to 0; the arguments are
					' positional, so their order must match InsertSalesTaxRate.
					InsertSalesTaxRate(OverrideNull(drSalesTaxRate("SalesTaxID"), ""), OverrideNull(drSalesTaxRate("SalesTaxName"), ""), OverrideNull(drSalesTaxRate("Description"), ""), OverrideNull(drSalesTaxRate("PayTo"), ""), OverrideNull(drSalesTaxRate("PayableAccountNumber"), ""), OverrideNull(drSalesTaxRate("TaxRate"), 0))
				Next
				msbStatus.Append("<br>Loaded Sales Tax Rates")

			Catch ex As Exception
				msbStatus.Append("<br> Sales Tax Rates Error: ")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		protected Sub LoadInvoiceTemplates()
			Dim dtTemplate As DataTable
			Dim drTemplate As DataRow

			dtTemplate = gDS.Tables("InvoiceTemplate")

			Try

				For Each drTemplate In dtTemplate.Rows
					' TemplateName is read with the DataRow indexer, so a table without that
					' column throws and ends the load, while every other column goes through
					' GetField. GetField gets True for text columns (labels, QtyDescription,
					' FooterMessage) that use the one-argument OverrideNull, and False for show,
					' hide, group and sort settings whose fallback is 0. There are 43 positional
					' arguments, so a new column must go in at the same place as in
					' InsertInvoiceTemplate's parameter list.
					InsertInvoiceTemplate(OverrideNull(drTemplate("TemplateName")), _
										  OverrideNull(GetField(drTemplate, "ShowAmountsAtSummary", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowDetailLines", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowTime", False), 0), _
										  OverrideNull(GetField(drTemplate, "TimeSummaryLevel", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowComments", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpenses", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowProjectCustFields", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowProjectNumber", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowClientProjectNumber", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowProjectDescription", False), 0), _
										  OverrideNull(GetField(drTemplate, "QtyDescription", True)), _
										  OverrideNull(GetField(drTemplate, "ClientProjectNumberLabel", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined1", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined2", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined3", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined4", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined5", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined6", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined7", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined8", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined9", True)), _
										  OverrideNull(GetField(drTemplate, "LabelUserDefined10", True)), _
										  OverrideNull(GetField(drTemplate, "FooterMessage", True)), _
										  OverrideNull(GetField(drTemplate, "ShowAE", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowClientUserDefined", False), 0), _
										  OverrideNull(GetField(drTemplate, "RepeatHeader", False), 0), _
										  OverrideNull(GetField(drTemplate, "HidePageNumbers", False), 0), _
										  OverrideNull(GetField(drTemplate, "HideZeroReceipts", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowLaborHrs", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowLaborRate", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowTitle", False), 0), _
										  OverrideNull(GetField(drTemplate, "GroupLaborDetailBy", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpDate", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpDescription", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpItemDesc", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpQty", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpRate", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpNet", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpMarkup", False), 0), _
										  OverrideNull(GetField(drTemplate, "ShowExpGross", False), 0), _
										  OverrideNull(GetField(drTemplate, "SortExpBy", False), 0), _
										  OverrideNull(GetField(drTemplate, "GroupExpByItem", False), 0))
				Next
				' Invoice templates are reported as "Invoice Layouts".
				msbStatus.Append("<br>Loaded Invoice Layouts")

			Catch ex As Exception
				msbStatus.Append("<br> Invoice Layouts Error: ")
				msbStatus.Append(ex.Message)

					
			End Try

		End Sub

		protected Sub LoadEstimateTemplates()
			Dim dtTemplate As DataTable
			Dim drTemplate As DataRow

			dtTemplate = gDS.Tables("EstimateTemplate")

			Try

				For Each drTemplate In dtTemplate.Rows
					' Unlike the invoice loader, TemplateName here goes through GetField too.
					' ShowProjectDescription is read with True and no fallback, while in
					' LoadInvoiceTemplates it uses False with fallback 0. FooterText and
					' ContingencyText are the other text columns; the rest fall back to 0.
					InsertEstimateTemplate(OverrideNull(GetField(drTemplate, "TemplateName", True)), _
										   OverrideNull(GetField(drTemplate, "EstDisplayMode", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowQuantity", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowSubTasks", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowZeroAmounts", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowDetail", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowQuantityText", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstBreakoutExpenses", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowRate", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowExpRate", False), 0), _
										   OverrideNull(GetField(drTemplate, "EstShowExpQuantity", False), 0), _
										   OverrideNull(GetField(drTemplate, "ShowProjectDescription", True)), _
										   OverrideNull(GetField(drTemplate, "GroupByBillingItem", False), 0), _
										   OverrideNull(GetField(drTemplate, "ShowAmountOnSummary", False), 0), _
										   OverrideNull(GetField(drTemplate, "FooterText", True)), _
										   OverrideNull(GetField(drTemplate, "ContingencyText", True)))
				Next
				msbStatus.Append("<br>Loaded Estimate Layouts")

			Catch ex As Exception
				msbStatus.Append("<br> Estimate Layouts Error: ")
				msbStatus.Append(ex.Message)


			End Try

		End Sub

		Protected Sub LoadProjectStatus()
			Dim dtStatusCode As DataTable
			Dim drStatusCode As DataRow

			dtStatusCode = gDS.Tables("ProjectStatusCode")


			Try
				For Each drStatusCode In dtStatusCode.Rows
					' DisplayOrder and StatusCategory fall back to the string "0" and the six flag
					' columns to the number 0, so InsertProjectStatusCode gets mixed types for its
					' numeric arguments.
					InsertProjectStatusCode(OverrideNull(drStatusCode("ProjectStatusID"), ""), _
											OverrideNull(drStatusCode("ProjectStatus"), ""), _
											OverrideNull(drStatusCode("DisplayOrder"), "0"), _
											OverrideNull(drStatusCode("StatusCategory"), "0"), _
											OverrideNull(drStatusCode("IsActive"), 0), _
											OverrideNull(drStatusCode("TimeActive"), 0), _
											OverrideNull(drStatusCode("ExpenseActive"), 0), _
											OverrideNull(drStatusCode("IncludeInForecast"), 0), _
											OverrideNull(drStatusCode("Locked"), 0), _
											OverrideNull(drStatusCode("OnHold"), 0))
				Next

				msbStatus.Append("<br>Loaded Project Status")

			Catch ex As Exception
				msbStatus.Append("<br>Loaded Project Status Error:")
				msbStatus.Append(ex.Message)
			End Try


		End Sub

		Protected Sub LoadTerms()
			Dim dtTerm As DataTable
			Dim drTerm As DataRow

			dtTerm = gDS.Tables("Term")

			Try

				For Each drTerm In dtTerm.Rows
					' DueDays is not passed through OverrideNull: CInt turns a value such as "30"
					' into 30, but a DBNull value raises InvalidCastException, which is caught
					' below and ends the Terms load at that row.
					InsertTerm(OverrideNull(drTerm("TermName"), ""), _
										CInt(drTerm("DueDays")))
				Next

				msbStatus.Append("<br>Loaded Terms")

			Catch ex As Exception
				msbStatus.Append("<br>Terms Error:")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		Protected Sub LoadCheckMethods()
			Dim dtCheckMethod As DataTable
			Dim drCheckMethod As DataRow
			dtCheckMethod = gDS.Tables("CheckMethod")

			Try

				For Each drCheckMethod In dtCheckMethod.Rows
					' One text column per row; the status line below calls these Payment Methods.
					InsertCheckMethod(OverrideNull(drCheckMethod("CheckMethod"), ""))
				Next
				msbStatus.Append("<br>Loaded Payment Methods")
			Catch ex As Exception
				msbStatus.Append("<br> Payment Methods Error:")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		Protected Sub LoadCompanyTypes()
			Dim dtCompanyType As DataTable
			Dim drCompanyType As DataRow
			dtCompanyType = gDS.Tables("CompanyType")

			Try

				For Each drCompanyType In dtCompanyType.Rows
					' One text column per row, fallback "".
					InsertCompanyType(OverrideNull(drCompanyType("CompanyTypeName"), ""))
				Next
				msbStatus.Append("<br>Loaded Company Types")
			Catch ex As Exception
				msbStatus.Append("<br>Company Types Error:")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		Protected Sub LoadCalendarTypes()
			Dim dtCalendarType As DataTable
			Dim drCalendarType As DataRow

			dtCalendarType = gDS.Tables("CalendarType")

			Try
				For Each drCalendarType In dtCalendarType.Rows
					' TypeColor is passed as text with fallback "", and DisplayOrder falls back to
					' 0.
					InsertCalendarType(OverrideNull(drCalendarType("TypeName"), ""), OverrideNull(drCalendarType("TypeColor"), ""), OverrideNull(drCalendarType("DisplayOrder"), 0))
				Next
				msbStatus.Append("<br>Loaded Calendar Types")
			Catch ex As Exception
				msbStatus.Append("<br>Calendar Types Error:")
				msbStatus.Append(ex.Message)
			End Try

		End Sub

		''' <summary>
		''' Not a table copy: this runs spLoadStandardCalendar for mlCompanyKey. It has no Try and
		''' no status line, so any database error goes straight to the caller.
		''' </summary>
		Protected Sub LoadCalendarDefault()
			With moDBHelper
				' Clears parameters left on the shared moDBHelper by earlier calls so that only
				' @CompanyKey is sent.
				.RemoveParameters(False)
				.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
				.ExecNonQuery("spLoadStandardCalendar")
			End With
		End Sub

		Protected Sub LoadCalendarResources()
			Dim dtCalendarResource As DataTable
			Dim drCalendarResource As DataRow

			dtCalendarResource = gDS.Tables("CalendarResource")

			Try
				For Each drCalendarResource In dtCalendarResource.Rows
					' Only ResourceName is read; a null becomes "".
					InsertCalendarResource( _
					OverrideNull(drCalendarResource("ResourceName"), ""))
				Next

				msbStatus.Append("<br>Loaded Calendar Resources")


			Catch ex As Exception
				msbStatus.Append("<br>Calendar Resources Error:")
				msbStatus.Append(ex.Message)
			End Try
		End Sub


		Protected Sub LoadLeadOutCome()
			Dim dtLeadOutcome As DataTable
			Dim drLeadOutcome As DataRow
			dtLeadOutcome = gDS.Tables("LeadOutCome")

			Try


				For Each drLeadOutcome In dtLeadOutcome.Rows
					' PositiveOutcome falls back to 0 when null.
					InsertLeadOutcome(OverrideNull(drLeadOutcome("Name"), ""), OverrideNull(drLeadOutcome("PositiveOutcome"), 0))
				Next

				msbStatus.Append("<br>Loaded Lead Outcome")

			Catch ex As Exception
				msbStatus.Append("<br>Lead Outcome Error:")
				msbStatus.Append(ex.Message)
			End Try
		End Sub


		Protected Sub LoadLeadStatus()
			Dim dtLeadStatus As DataTable
			Dim drLeadStatus As DataRow
			dtLeadStatus = gDS.Tables("LeadStatus")

			Try


				For Each drLeadStatus In dtLeadStatus.Rows
					' DisplayOrder and Active fall back to 0.
					InsertLeadStatus(OverrideNull(drLeadStatus("Name"), ""), OverrideNull(drLeadStatus("DisplayOrder"), 0), OverrideNull(drLeadStatus("Active"), 0))
				Next

				msbStatus.Append("<br>Loaded Lead Status")

			Catch ex As Exception
				msbStatus.Append("<br>Lead Status Error:")
				msbStatus.Append(ex.Message)
			End Try
		End Sub


		Protected Sub LoadLeadStage()
			Dim dtLeadStage As DataTable
			Dim drLeadStage As DataRow
			dtLeadStage = gDS.Tables("LeadStage")

			Try


				For Each drLeadStage In dtLeadStage.Rows
					' Name and DisplayOrder only, with fallbacks "" and 0.
					InsertLeadStage(OverrideNull(drLeadStage("Name"), ""), OverrideNull(drLeadStage("DisplayOrder"), 0))
				Next

				msbStatus.Append("<br>Loaded Lead Stage")

			Catch ex As Exception
				msbStatus.Append("<br>Lead Stage Error:")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

		Protected Sub LoadReportGroups()
			Dim dtReportGroup As DataTable
			Dim drReportGroup As DataRow
			dtReportGroup = gDS.Tables("ReportGroup")

			Try


				For Each drReportGroup In dtReportGroup.Rows
					' Report group name and display order, with fallbacks "" and 0, each passed on
					' to InsertReportGroups.
					InsertReportGroups(OverrideNull(drReportGroup("Name"), ""), OverrideNull(drReportGroup("DisplayOrder"), 0))
				Next

				msbStatus.Append("<br>Loaded Report Groups")

			Catch ex As Exception
				msbStatus.Append("<br>Report Groups Error:")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
	End Class
End Namespace
