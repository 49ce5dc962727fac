' Helpers for the report API: each one resets the shared db parameters before calling its stored
' procedure, and most use the instance's companyKey. Comma-separated office or department IDs
' become pipe-delimited key strings without duplicates. Child amounts roll up into their parent
' rows. Company, office, class or department lists become Label/Key pick lists that end with a
' key-0 "none" entry. Budget names and report keys are looked up, saved report sections are copied
' up, and a Rights object is built once and reused.
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO

Namespace WJAPP.API
	Partial Public Class Reports
		Inherits APIBase

		''' <summary>
		''' OfficeKeys is appended to, not replaced, so keys already in it are kept and never
		''' repeated. An ID is skipped when the key returned by validator.ValidOffice is not
		''' positive, unless the ID reads "is blank" in any case. For example, "A,B,A" resolving to
		''' 5, 7, 5 gives "5|7". On the first pass "".Split gives {""}, so the first key is added
		''' with no leading pipe.
		''' </summary>
		Private Sub SetOfficeKeys(OfficeIDs As String, ByRef OfficeKeys As String)
			Dim officeIDList() As String, officeID As String, officeKey As Long
			officeIDList = OfficeIDs.Split(",")
			For Each officeID In officeIDList
				officeKey = validator.ValidOffice(companyKey, officeID, -1)
				If (officeKey <= 0 And officeID.ToLower <> "is blank") Then
					Continue For
				End If
				If Array.IndexOf(OfficeKeys.Split("|"), officeKey.ToString) < 0 Then
					If OfficeKeys.Length > 0 Then OfficeKeys += "|"
					OfficeKeys += officeKey.ToString
				End If
			Next
		End Sub

		''' <summary>
		''' Works the same way as SetOfficeKeys, but uses validator.ValidDepartment and builds
		''' department keys.
		''' </summary>
		Private Sub SetDepartmentKeys(DepartmentIDs As String, ByRef DepartmentKeys As String)
			Dim departmentIDList() As String, departmentID As String, departmentKey As Long
			departmentIDList = DepartmentIDs.Split(",")
			For Each departmentID In departmentIDList
				departmentKey = validator.ValidDepartment(companyKey, departmentID, -1)
				If (departmentKey <= 0 And departmentID.ToLower <> "is blank") Then
					Continue For
				End If
				If Array.IndexOf(DepartmentKeys.Split("|"), departmentKey.ToString) < 0 Then
					If DepartmentKeys.Length > 0 Then DepartmentKeys += "|"
					DepartmentKeys += departmentKey.ToString
				End If
			Next
		End Sub

		''' <summary>
		''' Rolls amounts up one level. A row with parent key 0 adds its own amount under its own
		''' key, and any other row adds its amount under its parent's key. Totals are collected
		''' before anything is written, so every sum uses the original amounts. For example, a
		''' parent of 10 with children of 3 and 4 becomes 17, and each child keeps its own amount
		''' unless it is itself some row's parent.
		''' </summary>
		Private Sub TotalParent(ByRef Results As DataTable, Optional KeyField As String = "GLAccountKey", Optional ParentKeyField As String = "ParentAccountKey", Optional AmountField As String = "Amount")
			Dim row As DataRow, dictAccounts As New Hashtable()
			For Each row In Results.Rows
				If row.Item(ParentKeyField) = 0 Then
					If Not dictAccounts.ContainsKey(row.Item(KeyField)) Then
						dictAccounts(row.Item(KeyField)) = 0
					End If
					dictAccounts(row.Item(KeyField)) += row.Item(AmountField)
				Else
					If Not dictAccounts.ContainsKey(row.Item(ParentKeyField)) Then dictAccounts(row.Item(ParentKeyField)) = 0
					dictAccounts(row.Item(ParentKeyField)) += row.Item(AmountField)
				End If
			Next
			For Each row In Results.Rows
				If dictAccounts.ContainsKey(row.Item(KeyField)) Then
					row.Item(AmountField) = dictAccounts(row.Item(KeyField))
				End If
			Next
		End Sub

		''' <summary>
		''' An unknown Entity returns an empty array without touching the database.
		''' </summary>
		Private Function GetEntityList(Entity As String) As Array
			Dim rv As New ArrayList
			Dim dt As DataTable
			Dim o As ASObject
			Dim spName As String, lblFld As String, keyFld As String
			Select Case Entity
				Case "Company"
					spName = "sptGLCompanyGetActiveList"
					lblFld = "GLCompanyName"
					keyFld = "GLCompanyKey"
				Case "Office"
					spName = "sptOfficeGetList"
					lblFld = "OfficeName"
					keyFld = "OfficeKey"
				Case "Class"
					spName = "sptClassGetList"
					lblFld = "ClassName"
					keyFld = "ClassKey"
				Case "Department"
					spName = "sptDepartmentGetList"
					lblFld = "DepartmentName"
					keyFld = "DepartmentKey"
				Case Else
					Return New Object() {}
			End Select
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			dt = db.ExecuteDataTable(spName)
			For Each row As DataRow In dt.Rows
				o = New ASObject
				o.Add("Label", row.Item(lblFld))
				o.Add("Key", row.Item(keyFld))
				rv.Add(o)
			Next
			' A closing entry with Key 0 lets the caller choose none. For "Office" its label is
			' "No Office Specified".
			o = New ASObject
			o.Add("Label", "No " & Entity & " Specified")
			o.Add("Key", 0)
			rv.Add(o)
			Return rv.ToArray
		End Function

		Private Function GetBudgetName(GLBudgetKey As Long) As String
			Dim rv As String = "", row As DataRow
			db.RemoveParameters()
			db.AddParameter("@GLBudgetKey", GLBudgetKey)
			' Returns an empty string when sptGLBudgetGet returns no row.
			row = db.ExecuteDataRow("sptGLBudgetGet")
			If db.Populated Then
				rv = CStr(row.Item("BudgetName"))
			End If
			Return rv
		End Function

		Private Function getReportKeyByName(name As String) As Long
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			db.AddParameter("ReportName", name)

			Dim reportRow As DataRow = db.ExecuteDataRow("sptReportGetByName")

			' When no report matches, the function ends without a Return and so yields 0.
			If db.Populated Then
				Return CLng(reportRow("ReportKey"))
			End If

		End Function

		''' <summary>
		''' For {3, 8} the result is "3,8", and an empty list gives an empty string.
		''' </summary>
		Private Function getCommaSeparatedList(ByRef listOfLongs As List(Of Long)) As String
			Dim result As String = String.Empty

			For Each lng As Long In listOfLongs
				If result.Length > 0 Then
					result &= ","
				End If
				result &= lng.ToString
			Next

			Return result
		End Function

		''' <summary>
		''' Copies the report, conditions, columns and groups sections from myRpt's "data" object to
		''' the top level of myRpt. It then returns that data object.
		''' </summary>
		Private Function loadReport(ByRef myRpt As ASObject) As ASObject
			Dim data As ASObject = myRpt.Item("data")
			myRpt.Item("report") = data.Item("report")
			myRpt.Item("conditions") = data.Item("conditions")
			myRpt.Item("columns") = data.Item("columns")
			myRpt.Item("groups") = data.Item("groups")

			Return data
		End Function

		Private ReadOnly Property rights() As GALTEVIO.Framework.Rights
			Get
				' Built on first use from userKey and companyKey, with that company's preferences
				' loaded. Every later call on this instance reuses the same object.
				If IsNothing(_rights) Then
					_rights = New GALTEVIO.Framework.Rights(userKey, companyKey, True)
					_rights.loadPreferences(companyKey)
				End If
				Return _rights
			End Get
		End Property
	End Class
End Namespace
