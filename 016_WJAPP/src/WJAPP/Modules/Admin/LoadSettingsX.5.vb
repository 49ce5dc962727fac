' Copies settings rows from named source tables into the current company's database. Each loader
' reads rows from `tables` by table name. It fills in defaults for null or blank fields and writes
' each row through a shared insert helper or a `DataHelper` stored-procedure call that carries
' `CompanyKey` and `UserKey`. Each loader catches its own exceptions and appends an HTML status
' line to `msbStatus` instead of rethrowing. `LoadReports` reads `reportGroupKeymap` but does not
' fill it, so that map must already hold the translated group keys before it runs.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework


Namespace WJAPP.Modules.Admin

	Partial Public Class LoadSettingsX
		Inherits RemoteObjectHandler


		Protected Sub LoadServices()
			' LOAD SERVICES
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 

			' If this lookup yields Nothing, the For Each below throws inside the Try, and the
			' failure shows up as a Services Error line.
			aRows = tables("Service")
			' An exception on any row stops the remaining rows, but rows already inserted stay, so
			' a partial load is reported only by the error text.
			Try
				For Each oRow In aRows
					InsertService(Utility.OverrideNull(oRow("Code"), ""), Utility.OverrideNull(oRow("Name"), ""), Utility.OverrideNull(oRow("HourlyCost"), 0.0, 2), Utility.OverrideNull(oRow("HourlyRate1"), 0.0, 2), Utility.OverrideNull(oRow("HourlyRate2"), 0.0, 2), Utility.OverrideNull(oRow("HourlyRate3"), 0.0, 2), Utility.OverrideNull(oRow("HourlyRate4"), 0.0, 2), Utility.OverrideNull(oRow("HourlyRate5"), 0.0, 2), Utility.OverrideNull(oRow("WorkTypeID"), ""), Utility.OverrideNull(oRow("AccountNumber"), ""), Utility.OverrideNull(oRow("ClassID"), ""))
				Next
				' Status lines are HTML fragments with a leading `<br>`, so the accumulated
				' builder can be shown as one block.
				msbStatus.Append("<br>Loaded Services")
			Catch ex as Exception
				msbStatus.Append("<br>Services Error: " & ex.Message)
			end try
		End Sub

		Protected Sub LoadGraphs()
			' LOAD Graphs
			Dim aRows As Array               ' Array of row objects
			Dim oRow As ASObject               ' Row object

			' Each graph row becomes one `spLoadGraphs` call built from freshly reset parameters.
			aRows = tables("Graphs")
			Try
				For Each oRow In aRows
					' Clears the previous row's parameters first, so parameters from one row never
					' leak into the next call.
					DataHelper.RemoveParameters(False)
					' Numeric columns go through `OverrideBlank` with a fallback of 0 (or 1 for
					' alignment), while text columns go through `DBValue`.
					DataHelper.AddParameter("@ViewKey", Utility.OverrideBlank(oRow("ViewKey"), 0, ""), 0, 0)
					DataHelper.AddParameter("@Name", Utility.DBValue(oRow("Name")), 0, 0)
					DataHelper.AddParameter("@FieldDefinition", Utility.DBValue(oRow("FieldDefinition")), 0, 0)
					DataHelper.AddParameter("@ConditionDefinition", Utility.DBValue(oRow("ConditionDefinition")), 0, 0)
					DataHelper.AddParameter("@ReportHeading1", Utility.DBValue(oRow("ReportHeading1")), 0, 0)
					DataHelper.AddParameter("@ReportHeading1Align", Utility.OverrideBlank(oRow("ReportHeading1Align"), 1, ""), 0, 0)
					DataHelper.AddParameter("@ReportID", Utility.DBValue(oRow("ReportID")), 0, 0)
					DataHelper.AddParameter("@Description", Utility.DBValue(oRow("Description")), 0, 0)
					DataHelper.AddParameter("@XPos", Utility.OverrideBlank(oRow("XPos"), 0, ""), 0, 0)
					DataHelper.AddParameter("@YPos", Utility.OverrideBlank(oRow("YPos"), 0, ""), 0, 0)
					DataHelper.AddParameter("@Width", Utility.OverrideBlank(oRow("Width"), 0, ""), 0, 0)
					DataHelper.AddParameter("@Height", Utility.OverrideBlank(oRow("Height"), 0, ""), 0, 0)
					DataHelper.AddParameter("@DisplayType", Utility.DBValue(oRow("DisplayType")), 0, 0)
					DataHelper.AddParameter("@TabName", Utility.DBValue(oRow("TabName")), 0, 0)
					DataHelper.AddParameter("@XAxisLabel", Utility.DBValue(oRow("XAxisLabel")), 0, 0)
					DataHelper.AddParameter("@YAxisLabel", Utility.DBValue(oRow("YAxisLabel")), 0, 0)
					DataHelper.AddParameter("@MaxItemCount", Utility.OverrideBlank(oRow("MaxItemCount"), 0, ""), 0, 0)
					' The data targets use the decimal variant of `AddParameter`, with the same
					' trailing 2 seen on the service rates.
					DataHelper.AddParameterDec("@DataTargetUpper", Utility.OverrideBlank(oRow("DataTargetUpper"), 0.0, "", 2))
					DataHelper.AddParameterDec("@DataTargetLower", Utility.OverrideBlank(oRow("DataTargetLower"), 0.0, "", 2))
					' Company and user come from the handler rather than the row, so every loaded
					' graph is owned by the current company and user.
					DataHelper.AddParameter("@CompanyKey", CompanyKey, 0, 0)
					DataHelper.AddParameter("@UserKey", UserKey, 0, 0)
					DataHelper.ExecNonQuery("spLoadGraphs")
				Next
				msbStatus.Append("<br>Loaded Graphs")
			Catch ex as Exception
				msbStatus.Append("<br>Graph Error: " & ex.Message)
			end try
		End Sub
		
		''' <summary>
		''' Loading happens in two passes: report listings first, then their security groups, which
		''' point at the new report keys.
		''' </summary>
		Protected Sub LoadReports()
			' LOAD Reports
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 
			Dim aSecurityRows As Array               ' Security object 
			Dim reportKeyMap as ASObject

			aRows = tables("Reports")
			aSecurityRows = tables("ReportSecurity")
			' Maps each source `ReportKey` to the identity the database assigns on insert, because
			' the source keys are not reused.
			reportKeyMap = new ASObject
			Try
				For Each oRow In aRows
					DataHelper.RemoveParameters(False)
					DataHelper.AddParameter("@Name", Utility.DBValue(oRow("Name")), 0, 0)
					DataHelper.AddParameter("@ReportType", Utility.OverrideBlank(oRow("ReportType"), 1, ""), 0, 0)
					DataHelper.AddParameter("@FieldDefinition", Utility.DBValue(oRow("FieldDefinition")), 0, 0)
					DataHelper.AddParameter("@Private", Utility.OverrideBlank(oRow("Private"), 0, ""), 0, 0)
					DataHelper.AddParameter("@UserKey", UserKey, 0, 0)
					DataHelper.AddParameter("@CompanyKey", CompanyKey, 0, 0)
					DataHelper.AddParameter("@ViewKey", Utility.OverrideBlank(oRow("ViewKey"), 0, ""), 0, 0)
					DataHelper.AddParameter("@ReportHeading1", Utility.DBValue(oRow("ReportHeading1")), 0, 0)
					DataHelper.AddParameter("@ReportHeading1Align", Utility.OverrideBlank(oRow("ReportHeading1Align"), 1, ""), 0, 0)
					DataHelper.AddParameter("@ReportHeading2", Utility.DBValue(oRow("ReportHeading2")), 0, 0)
					DataHelper.AddParameter("@ReportHeading2Align", Utility.OverrideBlank(oRow("ReportHeading2Align"), 1, ""), 0, 0)
					DataHelper.AddParameter("@Orientation", Utility.OverrideBlank(oRow("Orientation"), 1, ""), 0, 0)
					DataHelper.AddParameter("@ReportID", Utility.DBValue(oRow("ReportID")), 0, 0)
					DataHelper.AddParameter("@GroupByDefinition", Utility.DBValue(oRow("GroupByDefinition")), 0, 0)
					DataHelper.AddParameter("@ConditionDefinition", Utility.DBValue(oRow("ConditionDefinition")), 0, 0)
					DataHelper.AddParameter("@LockedColumns", Utility.OverrideBlank(oRow("LockedColumns"), 0, ""), 0, 0)
					DataHelper.AddParameter("@DefaultReportKey", Utility.DBValue(oRow("DefaultReportKey"), 0), 0, 0)
					DataHelper.AddParameter("@AutoExpandGroups", Utility.OverrideBlank(oRow("AutoExpandGroups"), 0, ""), 0, 0)
					DataHelper.AddParameter("@Deleted", Utility.OverrideBlank(oRow("Deleted"), 0, ""), 0, 0)
					DataHelper.AddParameter("@ReportFilter", Utility.DBValue(oRow("ReportFilter")), 0, 0)
					DataHelper.AddParameter("@GroupBy", Utility.OverrideBlank(oRow("GroupBy"), 0, ""), 0, 0)
					DataHelper.AddParameter("@ShowConditions", Utility.OverrideBlank(oRow("ShowConditions"), 0, ""), 0, 0)
					' The source group key is translated through `reportGroupKeymap`. A null
					' `ReportGroupKey` becomes 0 before the lookup, and a blank lookup result
					' falls back to 0.
					DataHelper.AddParameter("@ReportGroupKey", Utility.OverrideBlank(reportGroupKeymap(Utility.OverrideNull(oRow("ReportGroupKey"), 0)), 0, ""), 0, 0)
					' The identity output parameter must be added before `ExecNonQuery` so it can
					' be read back afterwards.
					DataHelper.AddIdentity("@oIdentity")
					DataHelper.ExecNonQuery("sptReportListingInsert")
					' For example, a source report with `ReportKey` 15 inserted as identity 230
					' stores `reportKeyMap(15) = 230`.
					reportKeyMap(oRow("ReportKey")) = DataHelper.GetIdentity("@oIdentity")
				Next
				' This loop must run after every report is inserted, because it depends on
				' `reportKeyMap` being complete. Security for source report 15 is then written
				' against 230.
				for each oRow in aSecurityRows
					DataHelper.RemoveParameters(False)
					DataHelper.AddParameter("@CompanyKey", CompanyKey, 0, 0)
					' A security row whose report was not mapped gets a blank lookup, so 0 is
					' passed as the report key.
					DataHelper.AddParameter("@ReportKey", Utility.OverrideBlank(reportKeyMap(oRow("ReportKey")), 0, ""), 0, 0)
					DataHelper.AddParameter("@GroupName", Utility.DBValue(oRow("GroupName")), 0, 0)
					' The group is passed by name, not by key, so the stored procedure resolves
					' the target group from `GroupName`.
					DataHelper.ExecNonQuery("spRptSecurityGroupInsertByName")
				next
				msbStatus.Append("<br>Loaded Reports and Views")
			Catch ex as Exception
				' An error in either loop skips the rest of both, so a failure in the report loop
				' means no security rows are loaded.
				msbStatus.Append("<br>Reports Error: " & ex.Message)
			end try
		End Sub

		Protected Sub LoadTimeOptions()

			' LOAD Time Options
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 

			' Time option rows are passed whole to `InsertTimeOptions`, with any null flag or
			' period value becoming 0.
			aRows = tables("TimeOptions")
			Try
				For Each oRow In aRows
					' The argument order must match `InsertTimeOptions`, since all six values are
					' positional.
					InsertTimeOptions(Utility.OverrideNull(oRow("ShowServicesOnGrid"), 0), Utility.OverrideNull(oRow("ReqProjectOnTime"), 0), Utility.OverrideNull(oRow("ReqServiceOnTime"), 0), Utility.OverrideNull(oRow("TimeSheetPeriod"), 0), Utility.OverrideNull(oRow("StartTimeOn"), 0), Utility.OverrideNull(oRow("AllowOverlap"), 0))
				Next
				msbStatus.Append("<br>Loaded Time Options")
			Catch ex as Exception
				msbStatus.Append("<br>Time Options Error: " & ex.Message)
			end try
		End Sub

		Protected Sub LoadPurchaseItems()
			' LOAD PURCHASE ITEMS
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 

			' Item rows pass 11 fields positionally to `InsertItem`. Missing text becomes an empty
			' string and missing quantities or amounts become 0.
			aRows = tables("Item")
			Try
				For Each oRow In aRows
					InsertItem(Utility.OverrideNull(oRow("ItemID"), ""), Utility.OverrideNull(oRow("ItemType"), ""), Utility.OverrideNull(oRow("ItemName"), ""), Utility.OverrideNull(oRow("UnitCost"), 0), Utility.OverrideNull(oRow("UnitRate"), 0), Utility.OverrideNull(oRow("UnitDescription"), ""), Utility.OverrideNull(oRow("WorkTypeID"), ""), Utility.OverrideNull(oRow("AccountNumber"), ""), Utility.OverrideNull(oRow("QuantityOnHand"), 0), Utility.OverrideNull(oRow("SalesAccountNumber"), ""), Utility.OverrideNull(oRow("ClassID"), ""))
				Next
				msbStatus.Append("<br>Loaded Purchase Items")
			Catch ex as Exception
				msbStatus.Append("<br>Purchase Items Error: " & ex.Message)
			end try
		End Sub

		Protected Sub LoadExpenseReceiptItems()
			' LOAD EXPENSE TYPES
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 

			' Uses the same `InsertItem` path and field list as purchase items. Only the source
			' table and the status text differ; the item kind travels in each row's `ItemType`
			' column.
			aRows = tables("ExpenseReceiptItem")
			Try
				For Each oRow In aRows
					InsertItem(Utility.OverrideNull(oRow("ItemID"), ""), Utility.OverrideNull(oRow("ItemType"), ""), Utility.OverrideNull(oRow("ItemName"), ""), Utility.OverrideNull(oRow("UnitCost"), 0), Utility.OverrideNull(oRow("UnitRate"), 0), Utility.OverrideNull(oRow("UnitDescription"), ""), Utility.OverrideNull(oRow("WorkTypeID"), ""), Utility.OverrideNull(oRow("AccountNumber"), ""), Utility.OverrideNull(oRow("QuantityOnHand"), 0), Utility.OverrideNull(oRow("SalesAccountNumber"), ""), Utility.OverrideNull(oRow("ClassID"), ""))
				Next
				' The message says Expense Types even though the source table is
				' `ExpenseReceiptItem`.
				msbStatus.Append("<br>Loaded Expense Types")
			Catch ex as Exception
				msbStatus.Append("<br>Expense Types Error: " & ex.Message)
			end try
		End Sub

		Protected Sub LoadMediaItems()
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 

			' Media items also go through `InsertItem` with the same 11 fields, so changing that
			' method's signature affects all three item loaders.
			aRows = tables("MediaItem")
			Try
				For Each oRow In aRows
					InsertItem(Utility.OverrideNull(oRow("ItemID"), ""), Utility.OverrideNull(oRow("ItemType"), ""), Utility.OverrideNull(oRow("ItemName"), ""), Utility.OverrideNull(oRow("UnitCost"), 0), Utility.OverrideNull(oRow("UnitRate"), 0), Utility.OverrideNull(oRow("UnitDescription"), ""), Utility.OverrideNull(oRow("WorkTypeID"), ""), Utility.OverrideNull(oRow("AccountNumber"), ""), Utility.OverrideNull(oRow("QuantityOnHand"), 0), Utility.OverrideNull(oRow("SalesAccountNumber"), ""), Utility.OverrideNull(oRow("ClassID"), ""))
				Next
				msbStatus.Append("<br>Loaded Media Items")
			Catch ex as Exception
				msbStatus.Append("<br>Media Items Error: " & ex.Message)
			end try
		End Sub

		Protected Sub LoadMediaMarkets()
			' LOAD MEDIA MARKETS
			Dim aRows As Array               ' Array of row objects 
			Dim oRow As ASObject               ' Row object 
			' Unlike the other loaders, the table lookup sits inside the Try, so an exception
			' raised by the lookup itself is also reported as a Media Markets Error.
			Try
				aRows = tables("MediaMarket")
				For Each oRow In aRows
					' Missing `Rank` and `POKind` values become 0, and missing ID or name become
					' empty strings, before `InsertMediaMarket` is called.
					InsertMediaMarket(Utility.OverrideNull(oRow("MarketID"), ""), Utility.OverrideNull(oRow("MarketName"), ""), Utility.OverrideNull(oRow("Rank"), 0), Utility.OverrideNull(oRow("POKind"), 0))
				Next
				msbStatus.Append("<br>Loaded Media Markets")
			Catch ex as Exception
				msbStatus.Append("<br>Media Markets Error: " & ex.Message)
			end try
		End Sub
	End Class
End Namespace
