' Copies standard setup data from the in-memory DataSet gDS into the database for one company, one
' table at a time. Each Load method walks the rows of a named table, replaces null columns with
' defaults through OverrideNull, and passes each row to a matching Insert or Update method. That
' method fills the parameters of a shared data object (d or acsSystemList) and runs one stored
' procedure. Layout reports are copied as a tree: the report row is written first, and its
' stored-procedure return value becomes the key under which its sections and items are written.
' Progress and errors are appended to msbStatus as HTML fragments, and layout failures also set
' mbLayoutError.
Imports GALTEVIO.Framework
Imports WJFramework

Namespace DataExchange
Partial Class load_standard
	Inherits GALTEVIO.Framework.Page 

	''' <summary>
	''' One Try wraps the whole loop, so the first row that throws ends it: rows before it have
	''' already been executed, the rest of the table is skipped, and only the error message is
	''' appended.
	''' </summary>
	Protected Sub LoadMediaRevisionReasons()
		With gDS.Tables("MediaRevisionReason")
			Try
				For Each oRow As DataRow In .Rows
					InsertMediaRevisionReason(OverrideNull(oRow("ReasonID"), ""),
																		OverrideNull(oRow("Description"), ""))
				Next
				msbStatus.Append("<br>Loaded Media Rev Reasons")
			Catch ex As Exception
				msbStatus.Append("<br>Media Rev Reasons Error: " & ex.Message)
			End Try
		End With
	End Sub

	''' <summary>
	''' The company comes from s.CompanyKey, not mlCompanyKey, so these rows follow the
	''' session's company.
	''' </summary>
	Protected Sub InsertMediaRevisionReason(msReasonID As String, msDescription As String)
		' d is shared by every Insert method here, so parameters left over from the previous call
		' are cleared before this call adds its own.
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
		d.AddParameter("@ReasonID", SqlDbType.VarChar, 50, DBValue(msReasonID))
		d.AddParameter("@Description", SqlDbType.VarChar, 200, DBValue(msDescription))
		' Every reason loaded this way is stored as active (1).
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptMediaRevisionReasonInsert")
	End Sub

	''' <summary>
	''' Two separate Try blocks mean an error in the WidgetCompany table does not stop the
	''' WidgetSecurity rows from loading, and each table reports its own status line.
	''' </summary>
	Protected Sub LoadWidgetCompany()
		With gDS.Tables("WidgetCompany")
			Try
				For Each oRow As DataRow In .Rows
					' A null WidgetKey becomes 0 and null Settings an empty string before the
					' call.
					InsertWidgetCompany(OverrideNull(oRow("WidgetKey"), 0),
															OverrideNull(oRow("Settings"), ""))
				Next
				msbStatus.Append("<br>Loaded Default Widget Company")
			Catch ex As Exception
				msbStatus.Append("<br>Default Widget Company Error: " & ex.Message)
			End Try
		End With

		With gDS.Tables("WidgetSecurity")
			Try
				For Each oRow As DataRow In .Rows
					' Null CanView or CanEdit flags become 0, so a missing permission is written
					' as not granted rather than as null.
					InsertWidgetSecurity(OverrideNull(oRow("WidgetKey"), 0),
															 OverrideNull(oRow("GroupName"), ""),
															 OverrideNull(oRow("CanView"), 0),
															 OverrideNull(oRow("CanEdit"), 0))
				Next
				msbStatus.Append("<br>Loaded Default Widget Settings")
			Catch ex As Exception
				msbStatus.Append("<br>Default Widget Settings Error: " & ex.Message)
			End Try
		End With
	End Sub

	Protected Sub InsertWidgetCompany(mlWidgetKey As String, msSettings As String)
		d.RemoveParameters(False)
		d.AddParameter("@WidgetKey", SqlDbType.Int, 16, mlWidgetKey)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
		' The Text parameter's size is the settings string's own length, e.g. a 40-character
		' settings string is sent with size 40, and an empty one with size 0.
		d.AddParameter("@Settings", SqlDbType.Text, Len(msSettings), DBValue(msSettings))
		d.ExecNonQuery("sptWidgetCompanyUpdate")
	End Sub

	''' <summary>
	''' Writes one group's view and edit flags for a widget under mlCompanyKey; the group name and
	''' flags are passed as given, without going through DBValue.
	''' </summary>
	Protected Sub InsertWidgetSecurity(mlWidgetKey As String, msGroupName As String, miCanView As Integer, miCanEdit As Integer)
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, mlCompanyKey)
		d.AddParameter("@WidgetKey", SqlDbType.Int, 16, mlWidgetKey)
		d.AddParameter("@GroupName", SqlDbType.VarChar, 100, msGroupName)
		d.AddParameter("@CanView", SqlDbType.Int, 16, miCanView)
		d.AddParameter("@CanEdit", SqlDbType.Int, 16, miCanEdit)
		d.ExecNonQuery("spLoadStandardWidgetSecurity")
	End Sub

	''' <summary>
	''' Unlike the media and widget loaders, a failure here also sets mbLayoutError, so the error is
	''' recorded beyond the status text.
	''' </summary>
	Public Sub LoadLayouts()
		With gDS.Tables("Layout")
			Try
				For Each oRow As DataRow In .Rows
					InsertLayout(OverrideNull(oRow("LayoutName"), ""),
											 OverrideNull(oRow("Entity"), ""),
											 OverrideNull(oRow("TaskDetailOption"), 0))
				Next
				msbStatus.Append("<br>Loaded Layout")
			Catch ex As Exception
				mbLayoutError = True
				msbStatus.Append("<br>Default Layout Error: " & ex.Message)
			End Try


		End With
	End Sub

	Protected Sub InsertLayout(msLayoutName As String, msEntity As String, miTaskDetailOption As Integer)
		d.RemoveParameters(False)
		' Most parameters here are added without an explicit type; only LayoutName is typed
		' VarChar, with a size equal to its length, e.g. "Standard" gives size 8.
		d.AddParameter("@CompanyKey", mlCompanyKey)
		d.AddParameter("@LayoutName", SqlDbType.VarChar, Len(msLayoutName), msLayoutName)
		d.AddParameter("@Entity", msEntity)
		' Layouts are always inserted as active.
		d.AddParameter("@Active", 1)
		d.AddParameter("@TaskDetailOption", miTaskDetailOption)
		d.ExecNonQuery("spLoadLayout")
	End Sub

	''' <summary>
	''' Each string ID is sent as VarChar sized to its own length, while entities and the display,
	''' order and level integers are added without an explicit type.
	''' </summary>
	Protected Sub InsertLayoutBilling(msLayoutName As String, msWorkTypeID As String, msItemID As String, msServiceCode As String,
																		msParentWorkTypeID As String, msEntity As String, msParentEntity As String, miDisplayOption As Integer,
																		miDisplayOrder As Integer, miLayoutOrder As Integer, miLayoutLevel As Integer)
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", mlCompanyKey)
		d.AddParameter("@LayoutName", SqlDbType.VarChar, Len(msLayoutName), msLayoutName)
		d.AddParameter("@WorkTypeID", SqlDbType.VarChar, Len(msWorkTypeID), msWorkTypeID)
		d.AddParameter("@ItemID", SqlDbType.VarChar, Len(msItemID), msItemID)
		d.AddParameter("@ServiceCode", SqlDbType.VarChar, Len(msServiceCode), msServiceCode)
		d.AddParameter("@ParentWorkTypeID", SqlDbType.VarChar, Len(msParentWorkTypeID), msParentWorkTypeID)
		d.AddParameter("@Entity", msEntity)
		d.AddParameter("@ParentEntity", msParentEntity)
		d.AddParameter("@DisplayOption", miDisplayOption)
		d.AddParameter("@DisplayOrder", miDisplayOrder)
		d.AddParameter("@LayoutOrder", miLayoutOrder)
		d.AddParameter("@LayoutLevel", miLayoutLevel)
		d.ExecNonQuery("spLoadLayoutBilling")
	End Sub

	Public Sub LoadLayoutReports()
		Dim ldLayoutReportKey As Long
		Dim llNewLayoutReportKey As Long

		With gDS.Tables("LayoutReport")
			Try
				For Each oRow As DataRow In .Rows
					' The source row's key is kept only to find this report's sections and items
					' in the other tables.
					ldLayoutReportKey = OverrideNull(oRow("LayoutReportKey"))
					llNewLayoutReportKey = UpdateLayoutReport(oRow)
					' A return of 0 means the report was not written (a null row, or an error
					' caught inside UpdateLayoutReport), so its sections and items are skipped.
					' Example: source key 5 returning 12 copies the sections and items tagged 5
					' under key 12.
					If llNewLayoutReportKey > 0 Then
						LoadLayoutSections(ldLayoutReportKey, llNewLayoutReportKey)
						'# Layout Items
						LoadLayoutItems(ldLayoutReportKey, llNewLayoutReportKey)
					End If
				Next
				msbStatus.Append("<br>Loaded Layout Report")

			Catch ex As Exception
				mbLayoutError = True
				msbStatus.Append("<br>Default Layout Report Error: " & ex.Message)
			End Try
		End With

	End Sub

	Function UpdateLayoutReport(ByVal report As DataRow) As Long
		Dim iReturn As Long

		Try
			If Not report Is Nothing Then
				With report
					acsSystemList.removeParameters(False)
					acsSystemList.addParameter("@CompanyKey", mlCompanyKey)
					acsSystemList.addParameter("@LayoutName", OverrideNull(.Item("LayoutName"), ""))
					acsSystemList.addParameter("@Entity", OverrideNull(.Item("Entity"), ""))
					acsSystemList.addParameter("@PaperType", OverrideNull(.Item("PaperType"), ""))
					acsSystemList.addParameter("@PaperWidth", OverrideNull(.Item("PaperWidth"), 0))
					acsSystemList.addParameter("@PaperHeight", OverrideNull(.Item("PaperHeight"), 0))
					acsSystemList.addParameter("@PaperOrientation",
																		 OverrideNull(.Item("PaperOrientation"), ""))
					acsSystemList.addParameter("@MarginTop", OverrideNull(.Item("MarginTop"), 0))
					acsSystemList.addParameter("@MarginBottom",
																		 OverrideNull(.Item("MarginBottom"), 0))
					acsSystemList.addParameter("@MarginLeft", OverrideNull(.Item("MarginLeft"), 0))
					acsSystemList.addParameter("@MarginRight", OverrideNull(.Item("MarginRight"), 0))
					' The watermark goes in as an Image-typed parameter, while the other report
					' fields are added untyped with OverrideNull defaults.
					acsSystemList.addParameter("@Watermark", SqlDbType.Image, dbValue(.Item("Watermark")))
					acsSystemList.addParameter("@WatermarkSizeMode",
																		 OverrideNull(.Item("WatermarkSizeMode"), ""))
					acsSystemList.addParameter("@WatermarkAlignment",
																		 OverrideNull(.Item("WatermarkAlignment"), ""))
					acsSystemList.execNonQuery("spLoadLayoutReport")
					' The new key is the procedure's return value. iReturn starts at 0 and stays 0
					' when report is Nothing or any step throws, because errors go to AppendError
					' instead of propagating to the caller.
					iReturn = acsSystemList.ReturnValue
				End With
			End If
		Catch ex As Exception
			AppendError(ex.Message)
		End Try
		Return iReturn
	End Function

	Protected Sub LoadLayoutSections(lOldLayoutReportKey As Long, lNewLayoutReportKey As Long)

		With gDS.Tables("LayoutSection")
			Dim moView As DataView = .DefaultView
			' The filter is set on the table's shared DefaultView, so it stays on the view after
			' this method and is replaced by the next call.
			moView.RowFilter = "LayoutReportKey = " & lOldLayoutReportKey

			Try
				For Each oSection As DataRowView In moView

					lOldLayoutReportKey = OverrideNull(oSection("LayoutReportKey"))
					' UpdateLayoutSection catches its own errors and reports them through
					' AppendError, so one bad section does not stop the loop; the Catch below only
					' sees errors raised outside that call.
					UpdateLayoutSection(lNewLayoutReportKey, oSection)
				Next

			Catch ex As Exception
				msbStatus.Append("<br>Default Layout Report Section Error: " & ex.Message)
			End Try

		End With

	End Sub

	''' <summary>
	''' Writes one section under the report key passed in, not the key stored in the row. Colours,
	''' border style, thickness and geometry go through dbValue, while borders and flags default to
	''' 0 through OverrideNull.
	''' </summary>
	Protected Sub UpdateLayoutSection(reportKey As Long, section As DataRowView)
		Try
			With section
				acsSystemList.removeParameters(False)
				acsSystemList.addParameter("@LayoutReportKey", reportKey)
				acsSystemList.addParameter("@ElementID", OverrideNull(.Item("ElementID"), 0))
				acsSystemList.addParameter("@ParentID", OverrideNull(.Item("ParentID"), 0))
				acsSystemList.addParameter("@ReportTag", OverrideNull(.Item("ReportTag"), ""))
				acsSystemList.addParameter("@Type", OverrideNull(.Item("Type"), ""))
				acsSystemList.addParameter("@Name", OverrideNull(.Item("Name"), ""))
				acsSystemList.addParameter("@BackColor", dbValue(.Item("BackColor"), 0))
				acsSystemList.addParameter("@BorderColor", dbValue(.Item("BorderColor"), 0))
				acsSystemList.addParameter("@BorderStyle", dbValue(.Item("BorderStyle")))
				acsSystemList.addParameter("@BorderLeft", OverrideNull(.Item("BorderLeft"), 0))
				acsSystemList.addParameter("@BorderRight", OverrideNull(.Item("BorderRight"), 0))
				acsSystemList.addParameter("@BorderTop", OverrideNull(.Item("BorderTop"), 0))
				acsSystemList.addParameter("@BorderBottom", OverrideNull(.Item("BorderBottom"), 0))
				acsSystemList.addParameter("@BorderThickness",
																	 dbValue(.Item("BorderThickness"), 0))
				acsSystemList.addParameter("@Shadow", OverrideNull(.Item("Shadow"), 0))

				acsSystemList.addParameter("@X", dbValue(.Item("X"), 0))
				acsSystemList.addParameter("@Y", dbValue(.Item("Y"), 0))
				acsSystemList.addParameter("@Height", dbValue(.Item("Height"), 0))
				acsSystemList.addParameter("@Width", dbValue(.Item("Width"), 0))

				acsSystemList.addParameter("@CanGrow", OverrideNull(.Item("CanGrow"), 0))
				acsSystemList.addParameter("@CanShrink", OverrideNull(.Item("CanShrink"), 0))
				acsSystemList.addParameter("@PrintAtBottom", OverrideNull(.Item("PrintAtBottom"), 0))
				acsSystemList.execNonQuery("sptLayoutSectionUpdate")
			End With
		Catch ex As Exception
			AppendError(ex.Message)
		End Try
	End Sub

	Protected Sub LoadLayoutItems(lOldLayoutReportKey As Long, lNewLayoutReportKey As Long)

		With gDS.Tables("LayoutItems")
			Dim moView As DataView = .DefaultView
			' As with sections, only items tagged with the source report key are visited, through
			' the table's shared DefaultView.
			moView.RowFilter = "LayoutReportKey = " & lOldLayoutReportKey

			Try
				For Each oItem As DataRowView In moView

					lOldLayoutReportKey = OverrideNull(oItem("LayoutReportKey"))
					' Each matching item is written under the new report key returned by
					' UpdateLayoutReport.
					UpdateLayoutItems(lNewLayoutReportKey, oItem)
				Next

			Catch ex As Exception
				msbStatus.Append("<br>Default Layout Report Item Error: " & ex.Message)
			End Try

		End With

	End Sub

End Class
End Namespace
