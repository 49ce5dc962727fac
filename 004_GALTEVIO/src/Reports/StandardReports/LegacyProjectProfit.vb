' Builds a project profitability report from the stored procedure spRptProjectProfitability, with
' up to three nested grouping levels chosen in the request. The run method first rejects a request
' that uses one grouping at two levels, then indents and binds the report's text boxes and group
' sections for each active level. It passes the date, client and company values to the procedure,
' then sorts and filters the returned DataView in memory for activity, office, division, product
' and status. Alongside this it builds a readable conditions text that is printed on the report,
' and it renders only when no errors were recorded.
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
	Public Class LegacyProjectProfit
		Inherits Framework.StandardReportBase

		Public Sub New()

		End Sub
		''' <summary>
		''' Returns the response without rendering when initReport fails, when a grouping repeats
		''' across levels, or when no rows remain after the procedure or the row filter.
		''' </summary>
		Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If Not initReport(request) Then Return response
			reportName = "LegacyProjectProfit"

			rpt = New rptProjectProfit
			Dim sql As String

			Dim sGrouping As String = ""
			Dim sOrderBy As String = ""
			Dim sGroupCondition As String = ""
			Dim sTempCondition As String = ""
			Dim GroupBy1, GroupBy2, GroupBy3 As Integer
			Dim s As DBSession = New DBSession

			s.Load("user", userKey, False)
			GroupBy1 = CInt(u.OverrideBlank(parms("GroupBy1"), 0, ""))
			GroupBy2 = CInt(u.OverrideBlank(parms("GroupBy2"), 0, ""))
			GroupBy3 = CInt(u.OverrideBlank(parms("GroupBy3"), 0, ""))
			' Only positive levels are compared, so two unused levels (0) never clash; for example
			' 2, 0, 2 is rejected by the level 1 and level 3 check.
			If GroupBy1 > 0 And GroupBy2 > 0 Then
				If GroupBy1 = GroupBy2 Then
					u.ErrorAdd("You can not have the same grouping at several levels")
					Return response
				End If
			End If
			If GroupBy1 > 0 And GroupBy3 > 0 Then
				If GroupBy1 = GroupBy3 Then
					u.ErrorAdd("You can not have the same grouping at several levels")
					Return response
				End If
			End If
			If GroupBy2 > 0 And GroupBy3 > 0 Then
				If GroupBy2 = GroupBy3 Then
					u.ErrorAdd("You can not have the same grouping at several levels")
					Return response
				End If
			End If
			sql = "SELECT "
			' Each active level moves txtDetail right by 0.2 and narrows it by the same amount, so
			' its right edge stays fixed; with all three levels Left grows by 0.6.
			If GroupBy1 > 0 Then
				rpt.txtDetail.Left = rpt.txtDetail.Left + 0.2
				rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
			End If
			If GroupBy2 > 0 Then
				rpt.txtDetail.Left = rpt.txtDetail.Left + 0.2
				rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
			End If
			If GroupBy3 > 0 Then
				rpt.txtDetail.Left = rpt.txtDetail.Left + 0.2
				rpt.txtDetail.Width = rpt.txtDetail.Width - 0.2
			End If
			' A header is indented by its depth among the active levels, not by its level number;
			' with levels 1 and 3 set and level 2 empty, txtHeader3 sits at 0.2 rather than 0.4.
			If GroupBy1 > 0 Then
				If GroupBy2 > 0 Then
					rpt.txtHeader2.Left = 0.2
					rpt.txtHeader2.Width = rpt.txtHeader2.Width - 0.2
					If GroupBy3 > 0 Then
						rpt.txtHeader3.Left = 0.4
						rpt.txtHeader3.Width = rpt.txtHeader3.Width - 0.4
					End If
				Else
					rpt.txtHeader3.Left = 0.2
					rpt.txtHeader3.Width = rpt.txtHeader3.Width - 0.2
				End If
			Else
				If GroupBy2 > 0 Then
					If GroupBy3 > 0 Then
						rpt.txtHeader3.Left = 0.2
						rpt.txtHeader3.Width = rpt.txtHeader3.Width - 0.2
					End If
				End If
			End If

			If GroupBy1 + GroupBy2 + GroupBy3 > 0 Then
				sGroupCondition = "Group By "
			End If

			' A level counts only if its field name is non-empty; otherwise its header and footer
			' are hidden. The "Group By " comparison decides whether a comma is needed, so levels
			' 1 and 3 with display names A and C give "Group By A, C".
			If Len(GroupByField(GroupBy1)) > 0 Then
				sGrouping = GroupByField(GroupBy1) & ", "
				If sGroupCondition = "Group By " Then
					sGroupCondition = sGroupCondition & GroupByFieldDisplayName(GroupBy1)
				Else
					sGroupCondition = sGroupCondition & ", " & GroupByFieldDisplayName(GroupBy1)
				End If
				rpt.GroupHeader1.DataField = GroupByField(GroupBy1)
				rpt.txtHeader1.DataField = GroupByField(GroupBy1)
			Else
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
			End If
			If Len(GroupByField(GroupBy2)) > 0 Then
				sGrouping = sGrouping & GroupByField(GroupBy2) & ", "
				If sGroupCondition = "Group By " Then
					sGroupCondition = sGroupCondition & GroupByFieldDisplayName(GroupBy2)
				Else
					sGroupCondition = sGroupCondition & ", " & GroupByFieldDisplayName(GroupBy2)
				End If
				rpt.GroupHeader2.DataField = GroupByField(GroupBy2)
				rpt.txtHeader2.DataField = GroupByField(GroupBy2)
			Else
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
			End If
			If Len(GroupByField(GroupBy3)) > 0 Then
				sGrouping = sGrouping & GroupByField(GroupBy3) & ", "
				If sGroupCondition = "Group By " Then
					sGroupCondition = sGroupCondition & GroupByFieldDisplayName(GroupBy3)
				Else
					sGroupCondition = sGroupCondition & ", " & GroupByFieldDisplayName(GroupBy3)
				End If
				rpt.GroupHeader3.DataField = GroupByField(GroupBy3)
				rpt.txtHeader3.DataField = GroupByField(GroupBy3)
			Else
				rpt.GroupHeader3.Visible = False
				rpt.GroupFooter3.Visible = False
			End If

			' ProjectNumber is always the last sort key, so projects are ordered inside the
			' innermost group, as in "F1, F3, ProjectNumber".
			sGrouping = sGrouping & "ProjectNumber"
			If GroupBy1 + GroupBy2 + GroupBy3 > 0 Then
				sGroupCondition = sGroupCondition & vbCrLf
				sGroupCondition = u.Replace(sGroupCondition, "Client", s.LangS("Client"))
			End If

			' Parameters from any earlier call on the shared data object are cleared before this
			' set is added.
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(parms("StartDate")))
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, u.DBValue(parms("EndDate")))
			d.AddParameter("@OnTransOrBilled", SqlDbType.Int, u.DBValue(parms("OnTransOrBilled")))
			d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey"), 0))
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			dv = d.ExecuteDataView("spRptProjectProfitability")

			If Not d.Populated Then
				appendError("No Data Found", "row", "", "")
				Return response
			End If

			' The view is sorted by the group fields in level order, because a section report
			' starts a new group whenever the group's DataField value changes between consecutive
			' rows.
			dv.Sort = sGrouping

			Dim sExcludeCondition As String = ""
			' A row is kept when any listed amount is nonzero, and the prebilled columns count
			' only when IncludePrebilledCosts is set. The parentheses stop this Or chain from
			' mixing with the AND terms added later.
			If u.OverrideBlank(parms("ExcludeNoActivity"), 0, "") > 0 Then
				sExcludeCondition = " ActualHours <> 0 Or ERNet <> 0 Or ERGross <> 0 Or GJNet <> 0 Or MCNet <> 0 Or MCGross <> 0 "
				sExcludeCondition = sExcludeCondition & " Or VINet <> 0 Or VIGross <> 0 "
				sExcludeCondition = sExcludeCondition & " Or AmountAdvanceBilled <> 0 Or AmountActualBilled <> 0 "
				If u.OverrideBlank(parms("IncludePrebilledCosts"), 0, "") > 0 Then
					sExcludeCondition = sExcludeCondition & " Or VINetPrebill <> 0 Or AmountPreBilled <> 0 "
				End If

				sTempCondition = sTempCondition & " (" & sExcludeCondition & ") "
				sGroupCondition = sGroupCondition & "Exclude Projects without Activity" & vbCrLf
			End If

			' Only the description is added here, because the client filter was already applied
			' through @ClientKey.
			If u.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
				sGroupCondition = sGroupCondition & s.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")) & vbCrLf
			End If

			' Each filter adds " AND " only when a term already exists, so the expression never
			' starts with an operator.
			If u.OverrideBlank(parms("OfficeKey"), 0, "") > 0 Then
				If sTempCondition.Length > 0 Then
					sTempCondition = sTempCondition & " AND "
				End If
				sTempCondition = sTempCondition & "OfficeKey = " & parms("OfficeKey")
				sGroupCondition = sGroupCondition & "Office = " & f.GetOfficeName(parms("OfficeKey")) & vbCrLf
			End If

			If u.OverrideBlank(parms("ClientDivisionKey"), 0, "") > 0 Then
				If sTempCondition.Length > 0 Then
					sTempCondition = sTempCondition & " AND "
				End If
				sTempCondition = sTempCondition & "ClientDivisionKey = " & parms("ClientDivisionKey")
				sGroupCondition = sGroupCondition & "Division = " & f.GetClientDivisionName(parms("ClientDivisionKey")) & vbCrLf
			End If

			If u.OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then
				If sTempCondition.Length > 0 Then
					sTempCondition = sTempCondition & " AND "
				End If
				sTempCondition = sTempCondition & "ClientProductKey = " & parms("ClientProductKey")
				sGroupCondition = sGroupCondition & "Product = " & f.GetClientProductName(parms("ClientProductKey")) & vbCrLf
			End If

			' 0 means a "|"-separated list of chosen status keys, -1 only active, -2 only
			' inactive, and -3 no status filter. A non-numeric value is treated as active only,
			' and other numbers add nothing.
			If IsNumeric(parms("ProjectStatusKey")) Then
				Select Case parms("ProjectStatusKey")
					Case 0
						Dim sProjectSTatusKeys As String = parms("SelectedKeys")
						If sProjectSTatusKeys.Length > 0 Then
							If sTempCondition.Length > 0 Then
								sTempCondition = sTempCondition & " AND "
							End If
							' Looping with a Long variable converts each piece to a number, so a
							' non-numeric piece throws here. For example "3|7" becomes
							' "ProjectStatusKey IN (3,7)".
							Dim sArray() As String = sProjectSTatusKeys.ToString.Split("|"c)
							Dim statusKeyList As New List(Of String)
							For Each sValue As Long In sArray
								statusKeyList.Add(sValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
							Next
							sTempCondition = sTempCondition & "ProjectStatusKey IN (" & String.Join(",", statusKeyList) & ")"
							sGroupCondition = sGroupCondition & "Selected Status Codes: "
							For Each sValue As Long In sArray
								sGroupCondition = sGroupCondition & f.GetStatusName(sValue) & vbCrLf
							Next

						End If
					Case -2
						If sTempCondition.Length > 0 Then
							sTempCondition = sTempCondition & " AND "
						End If
						sTempCondition = sTempCondition & "Active = 0"
						sGroupCondition = sGroupCondition & "Status = All Inactive" & vbCrLf
					Case -1
						If sTempCondition.Length > 0 Then
							sTempCondition = sTempCondition & " AND "
						End If
						sTempCondition = sTempCondition & "Active = 1"
						sGroupCondition = sGroupCondition & "Status = All Active" & vbCrLf
					Case -3
						sGroupCondition = sGroupCondition & "Status = All Projects" & vbCrLf

				End Select
			Else
				If sTempCondition.Length > 0 Then
					sTempCondition = sTempCondition & " AND "
				End If
				sTempCondition = sTempCondition & "Active = 1"
				sGroupCondition = sGroupCondition & "Status = All Active" & vbCrLf
			End If

			' The dates are only described here, because date filtering was done by the procedure
			' parameters.
			If u.ValueExists(parms("StartDate")) Then
				sGroupCondition = sGroupCondition & "Dates later than " & u.FormatDate(parms("StartDate"), culture, 0) & vbCrLf
			End If

			If u.ValueExists(parms("EndDate")) Then
				sGroupCondition = sGroupCondition & "Dates earlier than " & u.FormatDate(parms("EndDate"), culture, 0) & vbCrLf
			End If

			If u.OverrideBlank(parms("OnTransOrBilled"), 0, "") > 0 Then
				sGroupCondition = sGroupCondition & "Based on Transaction Date" & vbCrLf
			Else
				sGroupCondition = sGroupCondition & "Based on Date Billed" & vbCrLf
			End If
			If u.OverrideBlank(parms("ShowBilledDifference"), 0, "") > 0 Then
				sGroupCondition = sGroupCondition & "Show Billed Difference Column" & vbCrLf
			End If
			If u.OverrideBlank(parms("ShowBilledToDate"), 0, "") > 0 Then
				sGroupCondition = sGroupCondition & "Show Billed To Date Column" & vbCrLf
			End If

			sGroupCondition = sGroupCondition & "Labor at " & parms("Labor") & vbCrLf

			' The filter is set only when terms exist, and the row count is checked after
			' filtering, so a filter that removes every row still reports No Data Found.
			If sTempCondition.Length > 0 Then
				dv.RowFilter = sTempCondition
			End If

			If dv.Count = 0 Then
				appendError("No Data Found", "row", "", "")
				Return response
			End If

			' The detail, all three group and the grand total labor fields all bind to the same
			' column, whose name is "Labor" followed by the Labor parameter.
			rpt.dLabor.DataField = "Labor" & parms("Labor")
			rpt.g1Labor.DataField = "Labor" & parms("Labor")
			rpt.g2Labor.DataField = "Labor" & parms("Labor")
			rpt.g3Labor.DataField = "Labor" & parms("Labor")
			rpt.gtLabor.DataField = "Labor" & parms("Labor")
			rpt.miIncludePrebilledCosts = parms("IncludePrebilledCosts")
			rpt.miShowBilledDifference = parms("ShowBilledDifference")
			rpt.miShowBilledToDate = parms("ShowBilledToDate")
			addCondition(sGroupCondition, 100)

			' A Break value of 1 adds a page break after that level's group footer.
			If parms("Break1") = 1 Then
				rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If
			If parms("Break2") = 1 Then
				rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If
			If parms("Break3") = 1 Then
				rpt.GroupFooter3.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If

			rpt.txtCompanyName.Text = s.Session("LoggedCompanyName")

			rpt.conditions = conditions
			rpt.DataSource = dv
			' The report is rendered only when no errors were added, but the end time is set and
			' the response is returned either way.
			If Not errorsExist Then
				runReport()
			End If

			setEndTime()
			Return response
		End Function

	End Class
End Namespace
