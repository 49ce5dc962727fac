' Builds the Pyramid Labor worksheet in three stages that all share the running row counter lRow,
' so they must run in this order. Row 0 gets 24 bold headers. Rows from 1 on get one line per row
' returned by spRptPyramidLabor, filtered by the report parameters. After a blank spacer row comes
' a "Parameters Selected" block that echoes each filter, or "All", plus the run date. Rows flagged
' TotalLine = 1 print "Totals" in place of campaign, project and task, and their figures are bold.
' Scheduled runs with more than 5000 rows write no data lines and record an error.
Namespace Reports.StandardReports

	''' <summary>
	''' Pyramid Labor report
	''' </summary>
	''' <remarks>This report represents a Pyramid Labor type report with a Campaign level sort</remarks>
	Public Class CustomPyramidLabor
		Inherits Framework.ExcelBuilderBase
		''' <summary>
		''' Used only in the "Parameters Selected" block, to turn selected keys into display names
		''' through GetCompanyRow, GetCampaignRow, GetProjectRow, GetProjectTypeName and GetUserRow.
		''' </summary>
		Private cache As New GALTEVIO.Framework.Functions
		Private db As GALTEVIO.Framework.DAL = d


#Region "Create the Excel File"
		Protected Overrides Sub buildSheet()
			'
			'Development Notes:  This is the actual code that fills in the excel cells
			'
			reportName = "PyramidLabor"
			Dim oCell As GrapeCity.SpreadBuilder.Cells.DDCell
			Dim lRow As Integer = 0
			Dim lCol As Integer = 0
			Dim sTemp As String = ""
			Dim dTemp As Double = 0
			Dim bTotalLine As Boolean = False
			' Declared with 31 slots (0 to 30), but only 0 to 23 are filled and written; the rest
			' stay Nothing.
			Dim sHeaders(30) As String

			' Row 1 
			sHeaders(0) = "Campaign"
			sHeaders(1) = "Project"
			sHeaders(2) = "Task"
			sHeaders(3) = "Staff"
			sHeaders(4) = "Hourly Rate"
			sHeaders(5) = "Budgeted Hrs."
			sHeaders(6) = "Budgeted $$ Amt."
			sHeaders(7) = "Actual Billable Hrs."
			sHeaders(8) = "Actual Billable $$ Amt."
			sHeaders(9) = "Actual Non-Billable Hrs"
			sHeaders(10) = "Value of Non-Billable Hrs."
			sHeaders(11) = "ProBono Hrs."
			sHeaders(12) = "Value of ProBono Hrs."
			sHeaders(13) = "Hrs. Written Off"
			sHeaders(14) = "Value of Hrs. Written Off"
			sHeaders(15) = "Remaining Hrs. in Budget"
			sHeaders(16) = "Remaining $$ in Budget"
			sHeaders(17) = "Total NB, PB & WO - Hrs."
			sHeaders(18) = "Total NB, PB & WO - $$"
			sHeaders(19) = "Total # Hrs. Worked"
			sHeaders(20) = "Total $$ Value of All Work"
			sHeaders(21) = "Acctg. Adjustments - Hrs."
			sHeaders(22) = "Acctg. Adjustments - $$"
			sHeaders(23) = "Total Invoiced PYR Fees Amt."

			xl.globalFontSize = 10
			'Column Widths
			'set the headers in row 0
			For lCol = 0 To 23
				' Indexes 0 to 23 must match the 24 cells each data row writes below. Adding a
				' column means adding a header here, raising the loop bound and writing the value
				' in the same position.
				oCell = xl.addCell(0, lCol, sHeaders(lCol))
				oCell.FontBold = True
				xl.setColumnWidth(lCol, 200)
			Next

			'Get the criteria
			Dim StartDate As String = parms("StartDate")
			Dim EndDate As String = parms("EndDate")
			' A blank parameter becomes 0. A key of 0 is shown as "All" in the parameter block and
			' is passed to the procedure as is.
			Dim ClientKey As Long = OverrideBlank(parms("ClientKey"), 0, "")
			Dim ProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
			Dim ProjectTypeKey As Long = OverrideBlank(parms("ProjectTypeKey"), 0, "")
			Dim CampaignKey As Long = OverrideBlank(parms("CampaignKey"), 0, "")
			Dim AccountManagherKey As Long = OverrideBlank(parms("AccountManagerKey"), 0, "")
			Dim UserKey As Long = OverrideBlank(parms("UserKey"), 0, "")

			'tidy up the criteria values
			If ClientKey = -1 Then
				' The -1 selection is folded into 0 so the "> 0" checks in the parameter block
				' treat it as no filter. For example, ClientKey -1 becomes 0, which prints
				' "Client: All".
				ClientKey = 0
			End If
			If ProjectKey = -1 Then
				ProjectKey = 0
			End If
			If ProjectTypeKey = -1 Then
				ProjectTypeKey = 0
			End If
			If CampaignKey = -1 Then
				CampaignKey = 0
			End If
			If AccountManagherKey = -1 Then
				AccountManagherKey = 0
			End If
			If UserKey = -1 Then
				UserKey = 0
			End If
			'
			'Development Notes: We now call the method that builds the in-memory table that
			'					represents the excel worksheet to be used.  The result of
			'					that method is a dataview object.
			'
			db.RemoveParameters(False)
			db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey) ' Always required, determines the owner of this report
			' The dates are passed straight from parms, the same strings later echoed as StartDate
			' and EndDate.
			db.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
			db.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
			db.AddParameter("@UserKey", SqlDbType.Int, DBValue(UserKey, 0))
			db.AddParameter("@ProjectTypeKey", SqlDbType.Int, DBValue(ProjectTypeKey, 0))
			db.AddParameter("@ClientKey", SqlDbType.Int, DBValue(ClientKey, 0))
			db.AddParameter("@CampaignKey", SqlDbType.Int, DBValue(CampaignKey, 0))
			db.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(ProjectKey, 0))
			db.AddParameter("@AccountManager", SqlDbType.Int, DBValue(AccountManagherKey, 0))

			' Rows are written in the order the view returns them, with total lines already mixed
			' in. This code neither sorts nor sums anything, so the grouping and totals come
			' entirely from the procedure.
			Dim dvResults As DataView = db.ExecuteDataView("spRptPyramidLabor")

			Dim drv As DataRowView
			Dim dr As DataRow
			Dim sClientID As String
			' Row 0 holds the headers, so data starts at row 1.
			lRow = 1
			If db.Populated Then
				' The 5000-row limit applies only when calendarReportKey is above 0. Interactive
				' runs write any number of rows. On refusal no data is written, lRow stays 1, and
				' the parameter block still follows.
				If (OverrideNull(calendarReportKey, 0) > 0) And dvResults.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
				Else
					' write the data
					For Each drv In dvResults
						' Both branches below write exactly three cells, so every row reaches the
						' Staff column at index 3 and the numeric columns line up with the
						' headers.
						lCol = 0

						'Blank out the total lines starting add in totals row for just the first part
						If OverrideNull(drv("TotalLine"), 0) = 1 Then
							bTotalLine = True
							oCell = xl.addCell(lRow, lCol, "Totals")
							oCell.FontBold = True
							lCol += 1
							xl.addCell(lRow, lCol, "")
							lCol += 1
							xl.addCell(lRow, lCol, "")
							lCol += 1
						Else
							bTotalLine = False
							sTemp = OverrideNull(drv("CampaignName"), "")
							xl.addCell(lRow, lCol, sTemp)
							lCol += 1

							sTemp = OverrideNull(drv("ProjectNumber"), "") & " - " &
									OverrideNull(drv("ProjectName"), "")
							xl.addCell(lRow, lCol, sTemp)
							lCol += 1

							sTemp = OverrideNull(drv("TaskID"), "") & " - " &
									OverrideNull(drv("TaskName"), "")
							xl.addCell(lRow, lCol, sTemp)
							lCol += 1
						End If

						' Staff is written on total rows as well, in column 3.
						sTemp = OverrideNull(drv("UserName"), "")
						xl.addCell(lRow, lCol, sTemp)
						lCol += 1

						' Total rows get an empty cell in the Hourly Rate column (index 4), which
						' keeps the remaining columns aligned.
						If OverrideNull(drv("TotalLine"), 0) = 1 Then
							xl.addCell(lRow, lCol, "")
							lCol += 1
						Else
							' The third OverrideNull argument is 4 for hourly rate and hour
							' columns and 2 for every money column in this row.
							dTemp = OverrideNull(drv("HourlyRate"), 0, 4)
							xl.addCell(lRow, lCol, dTemp, "", True)
							lCol += 1
						End If

						dTemp = OverrideNull(drv("BudgetHours"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						' Only total rows are bold; detail rows explicitly reset FontBold to
						' False.
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("BudgetAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("ActualBillableHoursOnTime"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("ActualBillableAmtOnTime"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("ActualNonBillableHoursOnTime"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("ActualNonBillableAmtOnTime"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("ProBonoHours"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("ProBonoAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("WriteOffHours"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("WriteOffAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("RemainingHours"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("RemainingAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("TotalNonBillableHours"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("TotalNonBillableAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("TotalHoursWorked"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("TotalAmtWorked"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("AccountingAdjustedHours"), 0, 4)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						dTemp = OverrideNull(drv("AccountingAdjustedAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						' Invoiced amount lands at index 23, the last header column.
						dTemp = OverrideNull(drv("InvoicedAmt"), 0, 2)
						oCell = xl.addCell(lRow, lCol, dTemp, "", True)
						oCell.FontBold = bTotalLine
						lCol += 1

						' lRow advances once per result row, so after the loop it points at the
						' first free row.
						lRow += 1

					Next
				End If
			Else
				' With no data, the message takes row 1 and lRow becomes 2 before the spacer row.
				xl.addCell(1, 0, "No data found")
				lRow += 1
			End If
			'Add some space below the report data
			xl.addCell(lRow, 0, "")
			' One blank row separates the data from the parameter block.
			lRow += 1

			'Sub-Header
			oCell = xl.addCell(lRow, 0, "Parameters Selected")
			oCell.FontBold = True
			lRow += 1

			' A date line is written only when the raw parameter string is non-empty.
			If Len(StartDate) > 0 Then
				xl.addCell(lRow, 0, "Start Date")
				xl.addCell(lRow, 1, StartDate)
				lRow += 1
			End If
			If Len(EndDate) > 0 Then
				xl.addCell(lRow, 0, "End Date")
				xl.addCell(lRow, 1, EndDate)
				lRow += 1
			End If

			' A key above 0 whose lookup returns Nothing writes no Client line at all, neither a
			' name nor "All". The same pattern holds for Campaign, Project, Account Manager and
			' Staff.
			If ClientKey > 0 Then
				dr = cache.GetCompanyRow(ClientKey)
				If (dr IsNot Nothing) Then
					xl.addCell(lRow, 0, "Client")
					' sClientID is reused as the display text for every lookup below, not only for
					' the client.
					sClientID = OverrideNull(dr("CustomerID")) & " - " & OverrideNull(dr("CompanyName"))
					xl.addCell(lRow, 1, sClientID)
					lRow += 1
				End If
			Else
				xl.addCell(lRow, 0, "Client")
				xl.addCell(lRow, 1, "All")
				lRow += 1
			End If

			If CampaignKey > 0 Then
				dr = cache.GetCampaignRow(CampaignKey)
				If (dr IsNot Nothing) Then
					xl.addCell(lRow, 0, "Campaign")
					sClientID = OverrideNull(dr("CampaignID")) & " - " & OverrideNull(dr("CampaignName"))
					xl.addCell(lRow, 1, sClientID)
					lRow += 1
				End If
			Else
				xl.addCell(lRow, 0, "Campaign")
				xl.addCell(lRow, 1, "All")
				lRow += 1
			End If

			If ProjectKey > 0 Then
				dr = cache.GetProjectRow(ProjectKey)
				If (dr IsNot Nothing) Then
					xl.addCell(lRow, 0, "Project")
					sClientID = OverrideNull(dr("ProjectNumber")) & " - " & OverrideNull(dr("ProjectName"))
					xl.addCell(lRow, 1, sClientID)
					lRow += 1
				End If
			Else
				xl.addCell(lRow, 0, "Project")
				xl.addCell(lRow, 1, "All")
				lRow += 1
			End If

			' sTemp is cleared so that an empty project type name from the lookup suppresses the
			' line instead of printing leftover text.
			sTemp = ""
			If ProjectTypeKey > 0 Then
				sTemp = cache.GetProjectTypeName(ProjectTypeKey)
				If Len(sTemp) > 0 Then
					xl.addCell(lRow, 0, "Project Type")
					xl.addCell(lRow, 1, sTemp)
					lRow += 1
				End If
			Else
				xl.addCell(lRow, 0, "Project Type")
				xl.addCell(lRow, 1, "All")
				lRow += 1
			End If

			' Account Manager and Staff are both resolved through GetUserRow and shown as
			' "FirstName LastName".
			If AccountManagherKey > 0 Then
				dr = cache.GetUserRow(AccountManagherKey)
				If (dr IsNot Nothing) Then
					xl.addCell(lRow, 0, "Account Manager")
					sClientID = OverrideNull(dr("FirstName")) & " " & OverrideNull(dr("LastName"))
					xl.addCell(lRow, 1, sClientID)
					lRow += 1
				End If
			Else
				xl.addCell(lRow, 0, "Account Manager")
				xl.addCell(lRow, 1, "All")
				lRow += 1
			End If

			If UserKey > 0 Then
				dr = cache.GetUserRow(UserKey)
				If (dr IsNot Nothing) Then
					xl.addCell(lRow, 0, "Staff")
					sClientID = OverrideNull(dr("FirstName")) & " " & OverrideNull(dr("LastName"))
					xl.addCell(lRow, 1, sClientID)
					lRow += 1
				End If
			Else
				xl.addCell(lRow, 0, "Staff")
				xl.addCell(lRow, 1, "All ")
				lRow += 1
			End If

			xl.addCell(lRow, 0, "Date Run")
			' Always the last line of the sheet, stamped with today's date through FormatDate.
			xl.addCell(lRow, 1, FormatDate(today))
			lRow += 1

		End Sub
#End Region

	End Class

End Namespace
