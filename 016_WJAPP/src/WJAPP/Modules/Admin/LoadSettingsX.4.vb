' Copies layout report definitions and billing work types from the incoming `tables` collection
' into the database through stored procedures on the shared `d` data object. For each layout
' report row, a new report is saved first. The database's return value becomes the new key, and
' the sections and items that carried the row's old key are then saved under that new key.
' Progress and per-loop failures go into `msbStatus`, while per-row database failures go through
' `appendError`. Every save clears `d`'s parameters before adding its own, because one data object
' serves all calls in sequence.
#Region "Imports"

Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Text
Imports System.Web

#End Region

Namespace WJAPP.Modules.Admin

	Partial Public Class LoadSettingsX
		Inherits RemoteObjectHandler

#Region "Variables"

#End Region

#Region "Layout Reports"

		''' <summary>
		''' Maps each report's old key to a new one, so its child rows can be moved over. An
		''' exception that escapes here ends the loop for all remaining reports and is written to
		''' `msbStatus` as a single error.
		''' </summary>
		Public Sub LoadLayoutReports()
			Dim oRow As ASObject
			Dim oReports As Array = tables("LayoutReport")
			Dim lReportKey As Long, lNewReportKey As Long
			Try
				For Each oRow In oReports
					' The old key is read before saving, because child rows in the other tables
					' still refer to this value.
					lReportKey = u.OverrideNull(oRow("LayoutReportKey"))

					lNewReportKey = UpdateLayoutReport(oRow)
					' A result of zero comes back when the save threw or the row was Nothing,
					' because `Nothing` for a `Long` is 0. Children are then skipped instead of
					' being attached to key 0.
					If lNewReportKey > 0 Then
						LoadLayoutSections(lReportKey, lNewReportKey)
						LoadLayoutItems(lReportKey, lNewReportKey)
					End If
				Next
				msbStatus.Append("<br>Loaded Layout Report")
			Catch ex As Exception
				msbStatus.Append("<br>Default Layout Report Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Saves one report header for `companyKey` and returns the key that `spLoadLayoutReport`
		''' gives back through `d.ReturnValue`. On a Nothing row or any exception, the result is 0.
		''' </summary>
		Public Function UpdateLayoutReport(report As ASObject) As Long
			Try
				If report IsNot Nothing Then
					Dim sImageBase64 As String = u.OverrideBlank(report("Watermark"), "")
					' Only the text after the last comma is decoded, which drops any prefix before
					' the payload. For "abc,XYZ" the comma is at index 3, so Substring(4) gives
					' "XYZ". With no comma, LastIndexOf returns -1 and Substring(0) keeps the
					' whole string.
					Dim abImageData() As Byte = Convert.FromBase64String(u.OverrideBlank(sImageBase64.Substring(sImageBase64.LastIndexOf(",") + 1), ""))
					' `d` is shared by every save in this class. Clearing it first stops
					' parameters from the previous call from leaking into this procedure.
					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					d.AddParameter("@LayoutName", u.OverrideNull(report("LayoutName"), ""), 0, 0)
					d.AddParameter("@Entity", u.OverrideNull(report("Entity"), ""), 0, 0)
					d.AddParameter("@PaperType", u.OverrideNull(report("PaperType"), ""), 0, 0)
					d.AddParameter("@PaperWidth", u.OverrideNull(report("PaperWidth"), 0L), 0, 0)
					d.AddParameter("@PaperHeight", u.OverrideNull(report("PaperHeight"), 0L), 0, 0)
					d.AddParameter("@PaperOrientation", u.OverrideNull(report("PaperOrientation"), ""), 0, 0)
					d.AddParameter("@MarginTop", u.OverrideNull(report("MarginTop"), 0L), 0, 0)
					d.AddParameter("@MarginBottom", u.OverrideNull(report("MarginBottom"), 0L), 0, 0)
					d.AddParameter("@MarginLeft", u.OverrideNull(report("MarginLeft"), 0L), 0, 0)
					d.AddParameter("@MarginRight", u.OverrideNull(report("MarginRight"), 0L), 0, 0)
					' The decoded bytes are passed with an explicit `SqlDbType.Image` type, unlike
					' the scalar fields.
					d.AddParameter("@Watermark", SqlDbType.Image, abImageData)
					d.AddParameter("@WatermarkSizeMode", u.OverrideNull(report("WatermarkSizeMode"), ""), 0, 0)
					d.AddParameter("@WatermarkAlignment", u.OverrideNull(report("WatermarkAlignment"), ""), 0, 0)
					d.ExecNonQuery("spLoadLayoutReport")

					' The return value must be read right after `ExecNonQuery`, before any other
					' call reuses `d`.
					Return d.ReturnValue
				End If
			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' Scans the whole `LayoutSection` table for each report, so the cost grows with reports
		''' times sections. Only rows whose key equals the old report key are saved, and they are
		''' re-parented to the new key.
		''' </summary>
		Protected Sub LoadLayoutSections(lOldLayoutReportKey As Long, lNewLayoutReportKey As Long)
			Dim oSections As Array = tables("LayoutSection")
			Dim oSection As ASObject
			Try
				For Each oSection In oSections
					If oSection("LayoutReportKey") = lOldLayoutReportKey Then
						lOldLayoutReportKey = u.OverrideNull(oSection("LayoutReportKey"))
						' `UpdateLayoutSection` catches its own errors, so one bad section is
						' logged through `appendError` and the loop goes on to the next.
						UpdateLayoutSection(lNewLayoutReportKey, oSection)
					End If
				Next
			Catch ex As Exception
				msbStatus.Append("<br>Default Layout Report Section Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Writes one section under `reportKey` through `sptLayoutSectionUpdate`. Missing numeric
		''' fields fall back to 0 and missing text fields fall back to an empty string.
		''' </summary>
		Protected Sub UpdateLayoutSection(reportKey As Long, section As ASObject)
			Try
				d.RemoveParameters(False)
				d.AddParameter("@LayoutReportKey", reportKey, 0, 0)
				d.AddParameter("@ElementID", u.OverrideNull(section("ElementID"), 0L), 0, 0)
				d.AddParameter("@ParentID", u.OverrideNull(section("ParentID"), 0L), 0, 0)
				d.AddParameter("@ReportTag", u.OverrideNull(section("ReportTag"), ""), 0, 0)
				d.AddParameter("@Type", u.OverrideNull(section("Type"), ""), 0, 0)
				d.AddParameter("@Name", u.OverrideNull(section("Name"), ""), 0, 0)
				d.AddParameter("@BackColor", u.DBValue(section("BackColor"), 0L), 0, 0)
				d.AddParameter("@BorderColor", u.DBValue(section("BorderColor"), 0L), 0, 0)
				d.AddParameter("@BorderStyle", u.DBValue(section("BorderStyle")), 0, 0)
				d.AddParameter("@BorderLeft", u.OverrideNull(section("BorderLeft"), 0L), 0, 0)
				d.AddParameter("@BorderRight", u.OverrideNull(section("BorderRight"), 0L), 0, 0)
				d.AddParameter("@BorderTop", u.OverrideNull(section("BorderTop"), 0L), 0, 0)
				d.AddParameter("@BorderBottom", u.OverrideNull(section("BorderBottom"), 0L), 0, 0)
				d.AddParameter("@BorderThickness", u.DBValue(section("BorderThickness"), 0L), 0, 0)
				d.AddParameter("@Shadow", u.OverrideNull(section("Shadow"), 0L), 0, 0)
				d.AddParameter("@X", u.DBValue(section("X"), 0L), 0, 0)
				d.AddParameter("@Y", u.DBValue(section("Y"), 0L), 0, 0)
				d.AddParameter("@Height", u.DBValue(section("Height"), 0L), 0, 0)
				d.AddParameter("@Width", u.DBValue(section("Width"), 0L), 0, 0)
				d.AddParameter("@CanGrow", u.OverrideNull(section("CanGrow"), 0L), 0, 0)
				d.AddParameter("@CanShrink", u.OverrideNull(section("CanShrink"), 0L), 0, 0)
				d.AddParameter("@PrintAtBottom", u.OverrideNull(section("PrintAtBottom"), 0L), 0, 0)
				d.ExecNonQuery("sptLayoutSectionUpdate")
			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try
		End Sub

		''' <summary>
		''' Works like `LoadLayoutSections`, but over the `LayoutItems` table. Matching rows are
		''' saved through `UpdateLayoutItems` with the new report key.
		''' </summary>
		Protected Sub LoadLayoutItems(lOldLayoutReportKey As Long, lNewLayoutReportKey As Long)
			Dim oItems As Array = tables("LayoutItems")
			Dim oItem As ASObject
			Try
				For Each oItem In oItems
					If oItem("LayoutReportKey") = lOldLayoutReportKey Then
						lOldLayoutReportKey = u.OverrideNull(oItem("LayoutReportKey"))
						UpdateLayoutItems(lNewLayoutReportKey, oItem)
					End If
				Next
			Catch ex As Exception
				msbStatus.Append("<br>Default Layout Report Item Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Writes one item under `reportKey` through `sptLayoutItemsUpdate`. Flag fields go through
		''' `DBBoolValue`, and most other fields go through `DBValue`.
		''' </summary>
		Protected Sub UpdateLayoutItems(reportKey As Long, ByRef item As ASObject)
			Dim sImageBase64 As String = u.OverrideBlank(item("ImageData"), "")
			' This decode runs before the `Try`. A bad payload therefore throws into
			' `LoadLayoutItems`, which stops the remaining items for this report and reports the
			' error to `msbStatus` rather than `appendError`. The comma stripping works as in
			' `UpdateLayoutReport`.
			Dim abImageData() As Byte = Convert.FromBase64String(u.OverrideBlank(sImageBase64.Substring(sImageBase64.LastIndexOf(",") + 1), ""))
			Try
				' Parameters left over from the previous item or section must be cleared before
				' this item's values are added.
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
				d.AddParameter("@ShapeType", u.OverrideBlank(item("ShapeType")), 0, 0)
				d.AddParameter("@ImageData", SqlDbType.Image, abImageData)
				d.AddParameter("@ImageAlignment", u.DBValue(item("ImageAlignment")), 0, 0)
				d.AddParameter("@ImageMode", u.DBValue(item("ImageMode")), 0, 0)
				d.AddParameter("@DataField", u.DBValue(item("DataField")), 0, 0)
				d.AddParameter("@ConfigData", u.DBValue(item("ConfigData")), 0, 0)
				d.AddParameter("@WordWrap", u.DBBoolValue(item("WordWrap")), 0, 0)
				d.AddParameter("@CanGrow", u.DBBoolValue(item("CanGrow")), 0, 0)
				d.AddParameter("@CanShrink", u.DBBoolValue(item("CanShrink")), 0, 0)
				d.AddParameter("@DataType", u.DBValue(item("DataType")), 0, 0)
				' `DecimalPlaces` and `SuppressZeroRow` are read with a three-argument
				' `OverrideBlank` with 0 as the second argument, unlike the fields around them.
				d.AddParameter("@DecimalPlaces", u.OverrideBlank(item("DecimalPlaces"), 0L, ""), 0, 0)
				d.AddParameter("@ShowCurrencySymbol", u.DBBoolValue(item("ShowCurrencySymbol")), 0, 0)
				d.AddParameter("@SuppressZeroRow", u.OverrideBlank(item("SuppressZeroRow"), 0L, ""), 0, 0)
				d.ExecNonQuery("sptLayoutItemsUpdate")
			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try
		End Sub

#End Region

		''' <summary>
		''' Saves each `WorkType` row through `InsertWorkType`, with null ID, name and account
		''' number replaced by an empty string. An exception ends the loop for all remaining rows.
		''' </summary>
		Protected Sub LoadBillingItems()
			Dim oRow As ASObject
			Dim oRows As Array = tables("WorkType")
			Try
				For Each oRow In oRows
					InsertWorkType(u.OverrideNull(oRow("WorkTypeID"), ""), u.OverrideNull(oRow("WorkTypeName"), ""), u.OverrideNull(oRow("AccountNumber"), ""))
				Next
				' The success line is added only when every row was handled without an exception
				' reaching this method.
				msbStatus.Append("<br>Loaded Billing Items")
			Catch ex As Exception
				msbStatus.Append("<br>Billing Items Error: ")
				msbStatus.Append(ex.Message)
			End Try
		End Sub

	End Class

End Namespace
