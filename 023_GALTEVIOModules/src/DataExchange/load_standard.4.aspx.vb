' Copies rows from named tables of the shared DataSet gDS into the database, one table per Load
' method. Each method walks its table's rows, passes every column through a u helper with a
' default argument ("" for text columns, 0 for numeric ones), and hands the values to an Insert
' helper or to a stored procedure whose parameters are built on d. Each Load method reports its
' outcome by appending an HTML line to msbStatus. An exception ends that table's loop but is not
' rethrown, so the caller can go on to the next table. UpdateLayoutItems writes a single layout
' row per call and reports failure through AppendError instead of msbStatus.
Imports System.Drawing
Imports System.Text
Imports GALTEVIO.Framework.Kernel.UserCulture
Imports GALTEVIO.Framework.Kernel


Namespace DataExchange

	Partial Public Class load_standard
		Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

#Region "LayoutItems"
		''' <summary>
		''' Writes one layout element, tied to reportKey, through sptLayoutItemsUpdate, with one
		''' parameter per column of item. The caller supplies the loop over elements. item is taken
		''' ByRef but is only read here. A missing column or a failed execution is caught below, so
		''' one bad element does not stop the caller.
		''' </summary>
		Protected Sub UpdateLayoutItems(ByVal reportKey As Long, ByRef item As DataRowView)
			Try
				' Clears parameters left on d by an earlier call, so this call's names are not
				' added a second time next to old values.
				d.RemoveParameters(False)
				d.AddParameter("@LayoutReportKey", reportKey, 0, 0)
				d.AddParameter("@ElementID", u.DBValue(item("ElementID")), 0, 0)
				d.AddParameter("@ParentID", u.DBValue(item("ParentID")), 0, 0)
				d.AddParameter("@ReportTag", u.DBValue(item("ReportTag")), 0, 0)
				d.AddParameter("@Type", u.DBValue(item("Type")), 0, 0)
				d.AddParameter("@Name", u.DBValue(item("Name")), 0, 0)
				d.AddParameter("@BackColor", u.DBValue(item("BackColor")), 0, 0)
				d.AddParameter("@BorderColor", u.DBValue(item("BorderColor")), 0, 0)
				d.AddParameter("@BorderStyle", u.DBValue(item("BorderStyle")), 0, 0)
				' Flag columns go through DBBoolValue, while the other columns go through DBValue.
				d.AddParameter("@BorderLeft", u.DBBoolValue(item("BorderLeft")), 0, 0)
				d.AddParameter("@BorderRight", u.DBBoolValue(item("BorderRight")), 0, 0)
				d.AddParameter("@BorderTop", u.DBBoolValue(item("BorderTop")), 0, 0)
				d.AddParameter("@BorderBottom", u.DBBoolValue(item("BorderBottom")), 0, 0)
				d.AddParameter("@BorderThickness", u.DBValue(item("BorderThickness")), 0, 0)
				d.AddParameter("@Shadow", u.DBBoolValue(item("Shadow")), 0, 0)
				d.AddParameter("@X", u.DBValue(item("X")), 0, 0)
				d.AddParameter("@Y", u.DBValue(item("Y")), 0, 0)
				d.AddParameter("@Height", u.DBValue(item("Height")), 0, 0)
				d.AddParameter("@Width", u.DBValue(item("Width")), 0, 0)
				d.AddParameter("@Text", u.DBValue(item("Text")), 0, 0)
				d.AddParameter("@ForeColor", u.DBValue(item("ForeColor")), 0, 0)
				d.AddParameter("@FontFamily", u.DBValue(item("FontFamily")), 0, 0)
				d.AddParameter("@FontSize", u.DBValue(item("FontSize")), 0, 0)
				d.AddParameter("@FontItalic", u.DBBoolValue(item("FontItalic")), 0, 0)
				d.AddParameter("@FontBold", u.DBBoolValue(item("FontBold")), 0, 0)
				d.AddParameter("@FontUnderline", u.DBBoolValue(item("FontUnderline")), 0, 0)
				d.AddParameter("@TextAlign", u.DBValue(item("TextAlign")), 0, 0)
				d.AddParameter("@LineColor", u.DBValue(item("LineColor")), 0, 0)
				d.AddParameter("@LineStyle", u.DBValue(item("LineStyle")), 0, 0)
				d.AddParameter("@LineWeight", u.DBValue(item("LineWeight")), 0, 0)
				d.AddParameter("@X1", u.DBValue(item("X1")), 0, 0)
				d.AddParameter("@Y1", u.DBValue(item("Y1")), 0, 0)
				d.AddParameter("@X2", u.DBValue(item("X2")), 0, 0)
				d.AddParameter("@Y2", u.DBValue(item("Y2")), 0, 0)
				d.AddParameter("@CornerRadius", u.DBValue(item("CornerRadius")), 0, 0)
				' ShapeType gets OverrideBlank with only the value, unlike DecimalPlaces below,
				' which also passes 0 and "".
				d.AddParameter("@ShapeType", u.OverrideBlank(item("ShapeType")), 0, 0)
				' Only ImageData uses the overload with an explicit SqlDbType.Image, so the binary
				' column gets its own type and no trailing size arguments.
				d.AddParameter("@ImageData", SqlDbType.Image, u.DBValue(item("ImageData")))
				d.AddParameter("@ImageAlignment", u.DBValue(item("ImageAlignment")), 0, 0)
				d.AddParameter("@ImageMode", u.DBValue(item("ImageMode")), 0, 0)
				d.AddParameter("@DataField", u.DBValue(item("DataField")), 0, 0)
				d.AddParameter("@ConfigData", u.DBValue(item("ConfigData")), 0, 0)
				d.AddParameter("@WordWrap", u.DBBoolValue(item("WordWrap")), 0, 0)
				d.AddParameter("@CanGrow", u.DBBoolValue(item("CanGrow")), 0, 0)
				d.AddParameter("@CanShrink", u.DBBoolValue(item("CanShrink")), 0, 0)
				d.AddParameter("@DataType", u.DBValue(item("DataType")), 0, 0)
				d.AddParameter("@DecimalPlaces", u.OverrideBlank(item("DecimalPlaces"), 0, ""), 0, 0)
				d.AddParameter("@ShowCurrencySymbol", u.DBBoolValue(item("ShowCurrencySymbol")), 0, 0)

				d.ExecNonQuery("sptLayoutItemsUpdate")
			Catch ex As Exception
				' Only the message is kept; the stack trace is lost and nothing reaches msbStatus.
				AppendError(ex.Message)
			End Try

		End Sub

#End Region
#Region "Load Billing items"
		''' <summary>
		''' Inserts one work type per row of the "WorkType" table through InsertWorkType. If gDS has
		''' no such table, dt is Nothing, and For Each throws inside the Try. The result is an error
		''' line rather than an unhandled exception.
		''' </summary>
		Protected Sub LoadBillingItems()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("WorkType")
			Try
				For Each dr In dt.Rows
					InsertWorkType(u.OverrideNull(dr("WorkTypeID"), ""), u.OverrideNull(dr("WorkTypeName"), ""), u.OverrideNull(dr("AccountNumber"), ""))
				Next dr
				' Reached only when every row succeeded. If row 3 of 10 throws, rows 1 and 2 stay
				' inserted, rows 4 to 10 are skipped, and only the error line is written.
				msbStatus.Append("<br>Loaded Billing Items")
			Catch ex As Exception
				msbStatus.Append("<br>Billing Items Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
#End Region
#Region "Load Services"
		''' <summary>
		''' Inserts services from the "Service" table in the same all-or-stop way as
		''' LoadBillingItems.
		''' </summary>
		Protected Sub LoadServices()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("Service")
			Try
				For Each dr In dt.Rows
					' HourlyCost and HourlyRate1 to HourlyRate5 default to 0 and carry an extra
					' argument of 2. Code, Name, WorkTypeID, AccountNumber and ClassID default to
					' "". The argument order must match InsertService's parameter order.
					InsertService(u.OverrideNull(dr("Code"), ""), u.OverrideNull(dr("Name"), ""), u.OverrideNull(dr("HourlyCost"), 0, 2), u.OverrideNull(dr("HourlyRate1"), 0, 2), u.OverrideNull(dr("HourlyRate2"), 0, 2), u.OverrideNull(dr("HourlyRate3"), 0, 2), u.OverrideNull(dr("HourlyRate4"), 0, 2), u.OverrideNull(dr("HourlyRate5"), 0, 2), u.OverrideNull(dr("WorkTypeID"), ""), u.OverrideNull(dr("AccountNumber"), ""), u.OverrideNull(dr("ClassID"), ""))
				Next dr
				msbStatus.Append("<br>Loaded Services")
			Catch ex As Exception
				msbStatus.Append("<br>Services Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
#End Region
#Region "Load Graphs"
		''' <summary>
		''' Unlike the other loaders, this one calls spLoadGraphs directly and builds its parameters
		''' inline. Parameters are reset per row, so each execution carries only that row's values.
		''' </summary>
		Protected Sub LoadGraphs()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("Graphs")

			Try
				For Each dr In dt.Rows
					d.RemoveParameters(False)
					d.AddParameter("@ViewKey", u.OverrideBlank(dr("ViewKey"), 0, ""), 0, 0)
					d.AddParameter("@Name", u.DBValue(dr("Name")), 0, 0)
					d.AddParameter("@FieldDefinition", u.DBValue(dr("FieldDefinition")), 0, 0)
					d.AddParameter("@ConditionDefinition", u.DBValue(dr("ConditionDefinition")), 0, 0)
					d.AddParameter("@ReportHeading1", u.DBValue(dr("ReportHeading1")), 0, 0)
					' Heading alignment falls back to 1, while the position, size and count fields
					' fall back to 0.
					d.AddParameter("@ReportHeading1Align", u.OverrideBlank(dr("ReportHeading1Align"), 1, ""), 0, 0)
					d.AddParameter("@ReportID", u.DBValue(dr("ReportID")), 0, 0)
					d.AddParameter("@Description", u.DBValue(dr("Description")), 0, 0)
					d.AddParameter("@XPos", u.OverrideBlank(dr("XPos"), 0, ""), 0, 0)
					d.AddParameter("@YPos", u.OverrideBlank(dr("YPos"), 0, ""), 0, 0)
					d.AddParameter("@Width", u.OverrideBlank(dr("Width"), 0, ""), 0, 0)
					d.AddParameter("@Height", u.OverrideBlank(dr("Height"), 0, ""), 0, 0)
					d.AddParameter("@DisplayType", u.DBValue(dr("DisplayType")), 0, 0)
					d.AddParameter("@TabName", u.DBValue(dr("TabName")), 0, 0)
					d.AddParameter("@XAxisLabel", u.DBValue(dr("XAxisLabel")), 0, 0)
					d.AddParameter("@YAxisLabel", u.DBValue(dr("YAxisLabel")), 0, 0)
					d.AddParameter("@MaxItemCount", u.OverrideBlank(dr("MaxItemCount"), 0, ""), 0, 0)
					' The target bounds use AddParameterDec, with a 0.0 fallback and an extra
					' argument of 2, rather than the plain AddParameter overload.
					d.AddParameterDec("@DataTargetUpper", u.OverrideBlank(dr("DataTargetUpper"), 0.0, "", 2))
					d.AddParameterDec("@DataTargetLower", u.OverrideBlank(dr("DataTargetLower"), 0.0, "", 2))
					' Every graph row is stamped with the page's current company and user keys,
					' not with values from the data file.
					d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
					d.AddParameter("@UserKey", mlUserKey, 0, 0)
					d.ExecNonQuery("spLoadGraphs")
				Next dr
				msbStatus.Append("<br>Loaded Graphs")
			Catch ex As Exception
				msbStatus.Append("<br>Graph Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
#End Region
#Region "- Load Time Options"
		''' <summary>
		''' Each "TimeOptions" row goes to InsertTimeOptions, and every column falls back to 0.
		''' </summary>
		Protected Sub LoadTimeOptions()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("TimeOptions")
			Try
				For Each dr In dt.Rows
					InsertTimeOptions(u.OverrideNull(dr("ShowServicesOnGrid"), 0), u.OverrideNull(dr("ReqProjectOnTime"), 0), u.OverrideNull(dr("ReqServiceOnTime"), 0), u.OverrideNull(dr("TimeSheetPeriod"), 0), u.OverrideNull(dr("StartTimeOn"), 0), u.OverrideNull(dr("AllowOverlap"), 0))
				Next dr
				msbStatus.Append("<br>Loaded Time Options")
			Catch ex As Exception
				msbStatus.Append("<br>Time Options Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
#End Region
#Region "Load Purchase Items"
		''' <summary>
		''' Reads the "Item" table. This method, LoadExpenseReceiptItems and LoadMediaItems pass the
		''' same eleven columns in the same order to InsertItem, so a change to InsertItem's
		''' signature must be made in all three.
		''' </summary>
		Protected Sub LoadPurchaseItems()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("Item")

			Try
				For Each dr In dt.Rows
					' Numeric columns UnitCost, UnitRate and QuantityOnHand fall back to 0 with no
					' extra argument, unlike the service rates.
					InsertItem(u.OverrideNull(dr("ItemID"), ""), u.OverrideNull(dr("ItemType"), ""), u.OverrideNull(dr("ItemName"), ""), u.OverrideNull(dr("UnitCost"), 0), u.OverrideNull(dr("UnitRate"), 0), u.OverrideNull(dr("UnitDescription"), ""), u.OverrideNull(dr("WorkTypeID"), ""), u.OverrideNull(dr("AccountNumber"), ""), u.OverrideNull(dr("QuantityOnHand"), 0), u.OverrideNull(dr("SalesAccountNumber"), ""), u.OverrideNull(dr("ClassID"), ""))
				Next dr
				msbStatus.Append("<br>Loaded Purchase Items")
			Catch ex As Exception
				msbStatus.Append("<br>Purchase Items Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
#End Region
#Region "Load Expense Types"
		''' <summary>
		''' Same row-to-InsertItem mapping as LoadPurchaseItems, but the source table is
		''' "ExpenseReceiptItem". Status text calls these rows expense types.
		''' </summary>
		Protected Sub LoadExpenseReceiptItems()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("ExpenseReceiptItem")

			Try
				For Each dr In dt.Rows
					InsertItem(u.OverrideNull(dr("ItemID"), ""), u.OverrideNull(dr("ItemType"), ""), u.OverrideNull(dr("ItemName"), ""), u.OverrideNull(dr("UnitCost"), 0), u.OverrideNull(dr("UnitRate"), 0), u.OverrideNull(dr("UnitDescription"), ""), u.OverrideNull(dr("WorkTypeID"), ""), u.OverrideNull(dr("AccountNumber"), ""), u.OverrideNull(dr("QuantityOnHand"), 0), u.OverrideNull(dr("SalesAccountNumber"), ""), u.OverrideNull(dr("ClassID"), ""))
				Next dr
				msbStatus.Append("<br>Loaded Expense Types")
			Catch ex As Exception
				msbStatus.Append("<br>Expense Types Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub
#End Region
		''' <summary>
		''' Same mapping again for the "MediaItem" table. The item type, if any, comes from each
		''' row's ItemType column, not from this method.
		''' </summary>
		Protected Sub LoadMediaItems()
			Dim dt As DataTable
			Dim dr As DataRow
			dt = gDS.Tables("MediaItem")

			Try
				For Each dr In dt.Rows
					InsertItem(u.OverrideNull(dr("ItemID"), ""), u.OverrideNull(dr("ItemType"), ""), u.OverrideNull(dr("ItemName"), ""), u.OverrideNull(dr("UnitCost"), 0), u.OverrideNull(dr("UnitRate"), 0), u.OverrideNull(dr("UnitDescription"), ""), u.OverrideNull(dr("WorkTypeID"), ""), u.OverrideNull(dr("AccountNumber"), ""), u.OverrideNull(dr("QuantityOnHand"), 0), u.OverrideNull(dr("SalesAccountNumber"), ""), u.OverrideNull(dr("ClassID"), ""))
				Next dr
				' As in the other loaders, the success line follows the last row, and a failure
				' leaves earlier rows inserted.
				msbStatus.Append("<br>Loaded Media Items")
			Catch ex As Exception
				msbStatus.Append("<br>Media Items Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

#End Region

	End Class

End Namespace
