' Bills the projects chosen in a mass-billing request, then bills a second list of projects
' through a separate procedure. For the "selected" list, it either calls one stored procedure per
' project, or it gathers the project keys into an IN list, looks up the distinct clients they
' belong to and calls one procedure per client. For "otherSelected", it fills a #proj temp table
' row by row and then runs spMassBillingBillAdvance on the same held-open connection. Both parts
' share the dba, parms, criteria, companyKey, userKey and factory members. Errors from either part
' are collected through appendError rather than thrown.
Imports WJAPP.Factories
Imports GALTEVIO.Framework
Imports AS3 = com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing

Partial Public Class MassBilling

	Inherits RemoteObjectHandler

	'---------------------------------------------------------------------------------------------------------
	Private Sub billTM(ByVal criteria As AS3.ASObject)
		'---------------------------------------------------------------------------------------------------------

		Dim groupByProject As Long = OverrideBlank(criteria("GroupByProjectTypeProject"), 0)
		' A OneInvoicePer of 0 bills each project on its own. A value of 1 groups by the project's
		' ClientKey. Any other positive value groups by the client's parent company.
		Dim onePer As Long = OverrideBlank(criteria("OneInvoicePer"), 0)
		Dim Rollup As Long = OverrideBlank(criteria("OneLineItemPer"), 0)


		' Rollup is forced to 7 only when invoices are grouped and GroupByProjectTypeProject is 1.
		' For example, onePer=2, groupByProject=1 and OneLineItemPer=3 give Rollup 7. When onePer
		' is 0, the requested rollup is passed through unchanged.
		If onePer > 0 Then
			If groupByProject = 1 Then
				Rollup = 7	'	redefine rollup
			End If
		End If

		Dim sItem As AS3.ASObject

		Try

			' Each element is an ASObject read for ProjectKey and, on the per-project path,
			' UnbilledAmount.
			Dim selected As Array = parms("selected") ' 12.13.2010

			If onePer = 0 Then
				For Each sItem In selected

					' The same dba instance is reused for every call, so parameters must be
					' cleared first or the previous project's values would still be attached.
					dba.RemoveParameters()
					dba.AddParameter("@ProjectKey", sItem("ProjectKey"))
					dba.AddParameter("@Rollup", Rollup)
					dba.AddParameter("@UserKey", userKey)
					dba.AddParameter("@ThruDate", OverrideBlank(criteria("EndDate"), Today))
					dba.AddParameter("@BillingStatusKey", DBValue(criteria("NewProjectBillingStatusKey"), 0))
					' BillPercent is sent as a fraction, so 80 becomes 0.8.
					dba.AddParameter("@PercentOfActual", OverrideBlank(criteria("BillPercent")) / 100)
					dba.AddParameter("@Time", OverrideBlank(criteria("Time"), 0, ""))
					dba.AddParameter("@Expense", OverrideBlank(criteria("Expense"), 0, ""))
					dba.AddParameter("@PO", OverrideBlank(criteria("PO"), 0, ""))
					dba.AddParameter("@POBeginDate", DBNull.Value)
					dba.AddParameter("@POEndDate", OverrideBlank(criteria("EndDate"), Today))
					dba.AddParameter("@IO", OverrideBlank(criteria("IO"), 0, ""))
					dba.AddParameter("@IOBeginDate", DBValue(criteria("IOBeginDate")))
					dba.AddParameter("@IOEndDate", OverrideBlank(criteria("IOEndDate"), Today))
					dba.AddParameter("@BC", OverrideBlank(criteria("BC"), 0, ""))
					dba.AddParameter("@BCBeginDate", DBValue(criteria("BCBeginDate")))
					dba.AddParameter("@BCEndDate", OverrideBlank(criteria("BCEndDate"), Today))
					dba.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Today))
					dba.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Today))
					dba.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0))
					dba.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0, ""))
					dba.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria("OpenOrdersOnly"), 1, ""))
					' The per-project path is the only one that sends the row's own unbilled
					' amount; the per-client call has no such parameter.
					dba.AddParameter("@UnbilledAmount", OverrideBlank(sItem("UnbilledAmount"), 0.0, "", 2))
					dba.AddParameter("@WJAPP", 1)
					dba.AddParameter("@LaborAtNet", OverrideBlank(criteria("LaborAtNet"), 0, ""))
					dba.AddParameter("@AddTopProjectLine", OverrideBlank(criteria("AddTopProjectLine"), 0, ""))
					dba.AddParameter("@PostedOnly", OverrideBlank(criteria("PostedOnly"), 0, ""))

					dba.ExecNonQuery("spMassBillingBill")

					' A negative return value is recorded as an error code and the loop moves on,
					' so one failing project does not stop the rest.
					If dba.ReturnValue < 0 Then
						appendError(dba.ReturnValue)
					Else

						' The status-change event is logged only for projects whose billing call
						' did not return a negative value.
						Dim newBillingStatusKey As Long = OverrideBlank(criteria("NewProjectBillingStatusKey"), 0, "")
						If newBillingStatusKey > 0 Then
							Dim newBillingStatusName As String = factory.GetBillingStatusName(newBillingStatusKey)
							Dim description As String = "Billing Status was changed To " & newBillingStatusName
							Dim tmpProjectKey As Long = sItem("ProjectKey")
							Dim pRow As DataRow = factory.GetProjectRow(tmpProjectKey)
							factory.LogEvent(companyKey, userKey, "Project", tmpProjectKey, "Project Billing Status Changed", tmpProjectKey, description, OverrideBlank(pRow("ProjectNumber"), ""))
						End If
					End If

				Next
			Else

				' 8.21.2011
				Dim procName As String = ""
				' Each key goes through CLng before being appended, so only numeric text enters
				' the SQL built below.
				Dim projectKeys As String = ""

				For Each sItem In selected
					If projectKeys.Length > 0 Then projectKeys = projectKeys & ","
					projectKeys = projectKeys & CLng(sItem("ProjectKey")).ToString
				Next

				If projectKeys.Length > 0 Then

					' The parentheses let the list follow IN directly, and the same string is
					' passed as @ProjectKeys. For example, keys 5 and 9 give "(5,9)".
					projectKeys = "(" & projectKeys & ")"

					If onePer = 1 Then
						procName = "SELECT DISTINCT ISNULL(ClientKey, 0) AS ClientKey "
						procName = procName & " FROM tProject (nolock) "
						procName = procName & " WHERE CompanyKey = " & companyKey.ToString
						procName = procName & " AND ProjectKey IN " & projectKeys
					Else
						' This query maps each project's client to its parent company when
						' ParentCompanyKey is set and nonzero, otherwise to the client itself.
						' Clients that share a parent therefore share one ClientKey.
						procName = "  SELECT DISTINCT"
						procName = procName & " CASE "
						procName = procName & " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey "
						procName = procName & " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey "
						procName = procName & " ELSE  client.ParentCompanyKey "
						procName = procName & " END  AS ClientKey "
						procName = procName & " FROM  tProject p (NOLOCK) "
						' The inner join drops projects whose ClientKey has no matching company
						' row.
						procName = procName & " INNER JOIN tCompany client (NOLOCK) ON p.ClientKey = client.CompanyKey "
						procName = procName & " WHERE p.CompanyKey = " & companyKey.ToString
						procName = procName & " AND ProjectKey IN " & projectKeys
					End If

					dba.RemoveParameters()
					Dim dv As DataView = dba.ExecuteDataView(System.Data.CommandType.Text, procName)
					' ClientKey 0 comes from the ISNULL in the onePer=1 query and is filtered out.
					' If no client remains, -1002 is recorded and the loop below does nothing.
					dv.RowFilter = "ClientKey > 0"
					If dv.Count = 0 Then appendError("-1002")


					For Each rv As DataRowView In dv

						' The timeout is raised because a single call can bill all of a client's
						' selected projects.
						dba.CommandTimeOut = 1200
						dba.RemoveParameters()
						dba.AddParameter("@CompanyKey", companyKey)
						dba.AddParameter("@ClientKey", rv("ClientKey"))
						dba.AddParameter("@ProjectKeys", projectKeys)
						dba.AddParameter("@InvoiceBy", criteria("OneInvoicePer"))
						dba.AddParameter("@Rollup", Rollup)
						dba.AddParameter("@UserKey", userKey)
						dba.AddParameter("@ThruDate", OverrideBlank(criteria("EndDate"), Today))
						dba.AddParameter("@BillingStatusKey", DBValue(criteria("NewProjectBillingStatusKey"), 0))
						dba.AddParameter("@PercentOfActual", OverrideBlank(criteria("BillPercent")) / 100)
						dba.AddParameter("@Time", OverrideBlank(criteria("Time"), 0, ""))
						dba.AddParameter("@Expense", OverrideBlank(criteria("Expense"), 0, ""))
						dba.AddParameter("@PO", OverrideBlank(criteria("PO"), 0, ""))
						dba.AddParameter("@POBeginDate", DBNull.Value)
						dba.AddParameter("@POEndDate", OverrideBlank(criteria("EndDate"), Today))
						dba.AddParameter("@IO", OverrideBlank(criteria("IO"), 0, ""))
						dba.AddParameter("@IOBeginDate", DBValue(criteria("IOBeginDate")))
						dba.AddParameter("@IOEndDate", OverrideBlank(criteria("IOEndDate"), Today))
						dba.AddParameter("@BC", OverrideBlank(criteria("BC"), 0, ""))
						dba.AddParameter("@BCBeginDate", DBValue(criteria("BCBeginDate")))
						dba.AddParameter("@BCEndDate", OverrideBlank(criteria("BCEndDate"), Today))
						dba.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Today))
						dba.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Today))
						dba.AddParameter("@DefaultClassKey", DBValue(criteria("DefaultClassKey"), 0))
						' A negative OfficeKey is sent as 0.
						dba.AddParameter("@DefaultOfficeKey", DBValue(IIf(criteria("OfficeKey") < 0, 0, criteria("OfficeKey")), 0))
						dba.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0, ""))
						dba.AddParameter("@UILayoutKey", DBValue(criteria("LayoutKey"), 0))
						dba.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria("OpenOrdersOnly"), 1, ""))
						dba.AddParameter("@WJAPP", 1)
						dba.AddParameter("@LaborAtNet", OverrideBlank(criteria("LaborAtNet"), 0, ""))
						dba.AddParameter("@PostedOnly", OverrideBlank(criteria("PostedOnly"), 0, ""))

						dba.ExecNonQuery("spMassBillingBillClient")

						' Errors are recorded per client, and the loop continues with the next
						' client.
						If dba.ReturnValue < 0 Then appendError(dba.ReturnValue)

					Next

					' On the grouped path, the status change is logged once for every selected
					' project after all client calls, whatever each client call returned.
					Dim newBillingStatusKey As Long = OverrideBlank(criteria("NewProjectBillingStatusKey"), 0, "")
					If newBillingStatusKey > 0 Then
						Dim newBillingStatusName As String = factory.GetBillingStatusName(newBillingStatusKey)
						Dim description As String = "Billing Status was changed To " & newBillingStatusName
						For Each sItem In selected
							Dim tmpProjectKey As Long = sItem("ProjectKey")
							Dim pRow As DataRow = factory.GetProjectRow(tmpProjectKey)
							factory.LogEvent(companyKey, userKey, "Project", tmpProjectKey, "Project Billing Status Changed", tmpProjectKey, description, OverrideBlank(pRow("ProjectNumber"), ""))
						Next
					End If

				End If

			End If

		Catch ex As Exception
			' An exception skips the remaining selected items, but the second block below still
			' runs.
			appendError(ex.Message)
		End Try

		Try

			Dim otherSelected As Array = parms("otherSelected")

			' The #proj temp table lives only in this connection's session, so the connection is
			' kept open until spMassBillingBillAdvance has read it.
			dba.AutoCloseConnection = False

			Dim sql As String = "create table #proj (ProjectKey int null, BillingScheduleKey int null)"
			dba.RemoveParameters()
			dba.ExecNonQuery(System.Data.CommandType.Text, sql, True)

			For Each oItem As AS3.ASObject In otherSelected
				Dim otherProjectKey As Long = OverrideBlank(oItem("ProjectKey"), 0, "")
				' The absolute value is taken, so a key that arrives negative is stored as
				' positive.
				otherProjectKey = Math.Abs(otherProjectKey)
				' Rows are inserted one statement per project, with the schedule key formatted by
				' SQLKey.
				sql = "insert #proj (ProjectKey, BillingScheduleKey) values (" & otherProjectKey.ToString & ", " & SQLKey(oItem("BillingScheduleKey")) & " )"
				dba.ExecNonQuery(System.Data.CommandType.Text, sql, True)
			Next

			dba.RemoveParameters()
			dba.AddParameter("@CompanyKey", companyKey)
			dba.AddParameter("@UserKey", userKey)
			dba.AddParameter("@InvoiceBy", criteria("OneInvoicePer"))
			dba.AddParameter("@BillingStatusKey", DBValue(criteria("NewProjectBillingStatusKey"), 0))
			dba.AddParameter("@InvoiceDate", OverrideBlank(criteria("InvoiceDate"), Today))
			dba.AddParameter("@PostingDate", OverrideBlank(criteria("PostingDate"), Today))
			dba.AddParameter("@DefaultUIClassKey", DBValue(criteria("DefaultClassKey"), 0))
			dba.AddParameter("@DefaultUIOfficeKey", DBValue(IIf(criteria("OfficeKey") < 0, 0, criteria("OfficeKey")), 0))
			dba.AddParameter("@CreateAsApproved", OverrideBlank(criteria("CreateAsApproved"), 0, ""))

			dba.ExecNonQuery("spMassBillingBillAdvance")

			' Automatic closing is turned back on once the procedure that reads #proj has run.
			dba.AutoCloseConnection = True

			' Status changes for this list are logged with the same absolute project keys that
			' were inserted into #proj.
			Dim newBillingStatusKey As Long = OverrideBlank(criteria("NewProjectBillingStatusKey"), 0, "")
			If newBillingStatusKey > 0 Then
				Dim newBillingStatusName As String = factory.GetBillingStatusName(newBillingStatusKey)
				Dim description As String = "Billing Status was changed To " & newBillingStatusName
				For Each oItem As AS3.ASObject In otherSelected
					Dim tmpProjectKey As Long = OverrideBlank(oItem("ProjectKey"), 0, "")
					tmpProjectKey = Math.Abs(tmpProjectKey)
					Dim pRow As DataRow = factory.GetProjectRow(tmpProjectKey)
					factory.LogEvent(companyKey, userKey, "Project", tmpProjectKey, "Project Billing Status Changed", tmpProjectKey, description, OverrideBlank(pRow("ProjectNumber"), ""))
				Next
			End If

		Catch ex As Exception
			appendError(ex.Message)
			' This restores automatic closing when an exception skipped the line above, so later
			' calls on dba do not inherit an open connection.
			dba.AutoCloseConnection = True
		End Try

		' When errorsExist is set, -1001 is appended after all other codes from both blocks.
		If errorsExist Then appendError("-1001")

	End Sub

End Class
End Namespace
