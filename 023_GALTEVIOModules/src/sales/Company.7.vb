' Merges duplicate company records and lists a client's projects, invoices and receipts or a
' vendor's quotes, purchase orders and broadcast orders. Each merge queries matching companies
' owned by companyKey and sorts them by [Date Updated]; the first result becomes the target,
' mergeCompany fills the target's DBNull fields from each later result, and sptCompanyMerge then
' runs once per source key before updateCompany saves the target. Errors are written into each
' grid row's "status" through addRowError, and the rows go back to the caller in response. The
' listing methods build a text query scoped to the owner company, with an optional GL company
' restriction, and hand the table to addTable.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web.HttpContext
Imports WebLibrary
Imports System.Math

Imports com.TheSilentGroup.Fluorine
Imports System.Collections.Generic
Namespace sales
Partial Public Class Company
	Inherits RemoteObjectHandler
	Implements IValidation
	''' <summary>
	''' Treats each element of rows as one duplicate group, described by its values for the
	''' fieldList fields. For each group it finds the matching companies, merges them into one and
	''' records the outcome in that row's status, so one request can merge many groups.
	''' </summary>
	Public Function mergeHeaderDupes(ByVal request As ASObject) As ASObject

		'expected data:
		'companyKeys
		'fieldList - conditions
		'folderKeys[][]
		'mergeDirection
		'mergeFields[]
		'rows - dupe companies
		Dim rows As Array
		Dim row As ASObject
		Dim i, j As Integer
		Dim sqlWhere As String = ""
		Dim sqlOrderBy As String = ""
		Dim conditions As Array
		Dim condition As ASObject
		Dim fieldName As String
		Dim sql As String
		Dim folderKeys As Array
		Dim folderKeysClause As String = ""
		Dim folderKeysClauseNull As Boolean = False
		Dim dal As New DAL
		Dim ds As DataSet
		Dim row2 As DataRow
		Dim counter As Integer = 0
		Dim fromCompKey As Long
		Dim mergeFromRow, mergeToCompany As ASObject
		Dim rOb As New RemoteObjectRequest(companyKey, userKey)
		Dim mergeToCompanyResp As ASObject
		Dim fromCompKeys As ArrayList
		Dim dbs As DBSession

		' Nothing is queried when initRequest fails; the response is returned as it stands.
		If Not initRequest(request, True, False) Then Return response

		' The loaded user session supplies RestrictToGLCompany, which is checked later for every
		' group's query.
		dbs = New DBSession
		dbs.Load("user", userKey, False)

		Try
			fromCompKeys = New ArrayList
			rows = parms("rows")
			conditions = parms("fieldList")
			folderKeys = parms("folderKeys")

			' use last row passed in as the company to merge into.
			For j = 0 To rows.Length - 1
				row = rows(j)
				' Per-group state is reset because one query is built per row; without clearing
				' fromCompKeys, source keys from the previous group would be merged again into
				' this group's target.
				sqlWhere = ""
				folderKeysClause = ""
				folderKeysClauseNull = False
				fromCompKeys.Clear()

				sql = "select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey.ToString

				' The folder list is the same for every row but is rebuilt on each pass. A key of
				' 0 also admits companies with no folder, so folderKeys {3,0} gives " and
				' (CMFolderKey in (3,0) or CMFolderKey is null)".
				For i = 0 To folderKeys.Length - 1
					If folderKeysClause.Length > 0 Then folderKeysClause &= ","
					folderKeysClause &= CLng(folderKeys(i))
					If folderKeys(i) = 0 Then folderKeysClauseNull = True
				Next

				' must find in folders if necessary
				If folderKeysClause.Length > 0 Then
					folderKeysClause = " and (CMFolderKey in (" & folderKeysClause & ")"
					If folderKeysClauseNull Then folderKeysClause &= " or CMFolderKey is null"
					folderKeysClause &= ")"
				End If

				' must find based on specified conditions
				For i = 0 To conditions.Length - 1
					condition = conditions(i)
					fieldName = condition("field")

					' Brackets are stripped so that the name can index the row and be wrapped in
					' exactly one pair of brackets in the SQL.
					fieldName = fieldName.Replace("[", "")
					fieldName = fieldName.Replace("]", "")

					' A missing value in the row matches only NULL columns; any other value is
					' compared as a string with single quotes doubled.
					If row(fieldName) Is Nothing Then
						sqlWhere &= " and [" & fieldName & "] is null "
					Else
						' fix single quotes.
						sqlWhere &= " and [" & fieldName & "] = '" & Replace(row(fieldName), "'", "''") & "'"
					End If
				Next

				' which sort order - mergeToRow and mergeFromRow
				' will get the juicy bits
				If parms("mergeDirection") = 1 Then
					' With mergeDirection 1 the least recently updated match becomes the target;
					' any other value makes the most recently updated match the target.
					sqlOrderBy = " order by [Date Updated] asc"
				Else
					sqlOrderBy = " order by [Date Updated] desc"
				End If

				sql &= folderKeysClause
				sql &= sqlWhere
				' execute sql
				If dbs.RestrictToGLCompany Then
					' When the user's session restricts to GL companies, only companies linked to
					' a GL company that the user can access are considered.
					sql &= vbNewLine & " And CompanyKey in ( " & vbNewLine
					sql &= " select distinct company.EntityKey " & vbNewLine
					sql &= " from            tGLCompanyAccess company (nolock) " & vbNewLine
					sql &= " inner join      tUserGLCompanyAccess me (nolock) on company.GLCompanyKey = me.GLCompanyKey " & vbNewLine
					sql &= " where           me.UserKey = " & userKey & vbNewLine
					sql &= " and             company.Entity = 'tCompany' " & vbNewLine
					sql &= " ) " & vbNewLine
				End If

				sql &= sqlOrderBy

				ds = dal.ExecuteDataset(CommandType.Text, sql)

				' the first row will be the mergeToRow, the rest will be compared
				If dal.Populated Then
					' The counter restarts so that the first result of each group's query is taken
					' as the target.
					counter = 0
					For Each row2 In ds.Tables(0).Rows
						If counter = 0 Then
							' set mergeToRow
							fromCompKey = row2("CompanyKey")
							' fromCompKey holds the target's key and is later passed as
							' @NewCompanyKey.
							mergeToCompanyResp = getDataBasic(row2("CompanyKey"))
							mergeToCompany = rOb.getASObjectFromFirstRow(mergeToCompanyResp, "tCompany")
							' Continue For skips the counter increment, so if the target cannot be
							' loaded the next result row is tried as the target instead.
							If mergeToCompany("CompanyKey") Is Nothing Then
								addRowError(row, "The company to merge to could not be found, please refresh your list using the 'Find Duplicates' button")
								Continue For
							End If
						Else
							' set mergeFromRow
							mergeToCompanyResp = getDataBasic(row2("CompanyKey"))
							mergeFromRow = rOb.getASObjectFromFirstRow(mergeToCompanyResp, "tCompany")
							If mergeFromRow("CompanyKey") Is Nothing Then
								addRowError(row, "The company to merge from could not be found, please refresh your list using the 'Find Duplicates' button")
								' A source that cannot be loaded is left out of fromCompKeys, so
								' sptCompanyMerge is never called for it.
								Continue For
							End If
							fromCompKeys.Add(row2("CompanyKey"))
							' Sources are merged in sort order, so for any field still DBNull in
							' the target, the earliest source that has a value supplies it.
							mergeCompany(mergeFromRow, mergeToCompany)
						End If
						counter += 1
					Next
					' check for any errors before updating
					If response.ContainsKey("errors") Then
						' add an error to the current row and remove from response
						Dim errs As ArrayList = response("errors")
						' Errors already in response are copied onto this row's status and the key
						' is removed, so the next group's check starts clean; the stored procedure
						' and the update are both skipped for this group.
						For cnt As Integer = 0 To errs.Count - 1
							addRowError(row, errs(cnt)("message"))
						Next
						response.Remove("errors")
					Else
						' merge child companies
						For cnt As Integer = 0 To fromCompKeys.Count - 1
							' One sptCompanyMerge call runs per source. A return value of 1 counts
							' as success, -110 gets the GL budget message, and any other value
							' stops the remaining sources of this group. The target is still
							' updated below even after such a stop.
							dal.Parameters.Clear()
							dal.AddParameter("@OldCompanyKey", fromCompKeys(cnt), 0, 0)
							dal.AddParameter("@NewCompanyKey", fromCompKey, 0, 0)
							dal.AddParameter("@MergedBy", userKey, 0, 0)
							dal.ExecNonQuery("sptCompanyMerge")
							If dal.ReturnValue <> 1 Then
								If dal.ReturnValue = -110 Then
									addRowError(row, "Can not merge companies with same GL Budget Account Entries")
								Else
									addRowError(row, "There were some errors trying to merge some of the duplicate Companies")
								End If
								Exit For
							End If
						Next

						mergeToCompany("noWebDAV") = True
						updateCompany(mergeToCompany)
						' set the status of this entry to merged
						If OverrideBlank(row("status")).Length = 0 Then
							' Because addRowError writes into status, an empty status means no
							' error was recorded for this group, and only then is it marked
							' "merged".
							row("status") = "merged"
						End If
					End If
				Else
					' An empty result, for example when the rows were merged or deleted since the
					' search, is reported on the row.
					addRowError(row, "No companies were found to merge, please refresh your list using the 'Find Duplicates' button")
				End If
			Next
			' The rows are returned with their statuses changed in place. If an exception escapes,
			' this line is skipped and the remaining groups are not processed.
			response.Add("rows", rows)
		Catch ex1 As Exception
			appendError(ex1.Message, "row", "", "")
		Finally
			dal.Dispose()
		End Try
		setEndTime()
		Return response
	End Function
	''' <summary>
	''' Merges every selected grid row not yet marked "merged" into a single company. The target is
	''' chosen by [Date Updated] as in mergeHeaderDupes. Any error is written onto every row, and
	''' the target is saved only when no error occurred at any step.
	''' </summary>
	Public Function mergeDetailDupes(ByVal request As ASObject) As ASObject

		'expected data:
		'companyTargetKey
		'compareFields
		'mergeFields
		' ORDER of rows is important.
		' lowest row index is the TOP of the datagrid.  When mergeing to the bottom
		' we want to go alphabetically.  Since we want to merge the first record and the
		' one immediately below it, we must loop backwards through the original grid.
		' in order to make this work without requerying or resorting the data, the .net code
		' will ensure that the rows really do get editted in the proper order.

		Dim rows As Array
		Dim row As ASObject
		Dim i As Integer
		Dim sql As String
		Dim mergeFromCompanyKeys As String = ""
		Dim sort As String = ""
		Dim dal As New DAL
		Dim ds As DataSet
		Dim row2 As DataRow
		Dim counter As Integer = 0
		Dim fromCompKey As Long
		Dim mergeFromRow, mergeToCompany As ASObject
		Dim rOb As New RemoteObjectRequest(companyKey, userKey)
		Dim mergeToCompanyResp As ASObject
		Dim fromCompKeys As ArrayList
		Dim oldContactEmails As String = ""
		Dim errOccured As Boolean = False

		If Not initRequest(request, True, False) Then Return response

		Try
			fromCompKeys = New ArrayList
			rows = parms("rows")

			'To get only those rows selected and only get only those rows where the status != merged
			For i = 0 To rows.Length - 1
				row = rows(i)
				' A row counts only when selected is 1 and its status is not already "merged", so
				' pressing merge again does not reuse rows that were merged earlier.
				If OverrideBlank(row("selected"), 0, "") = 1 And OverrideBlank(row("status")) <> "merged" Then
					If mergeFromCompanyKeys.Length > 0 Then
						mergeFromCompanyKeys = (mergeFromCompanyKeys & "," & CLng(row("CompanyKey")).ToString)
					Else
						mergeFromCompanyKeys = CLng(row("CompanyKey")).ToString
					End If
				End If
			Next

			' With nothing selected the clause becomes "in (null)", which matches no rows and
			' leads to the "No Companies were found" branch.
			If mergeFromCompanyKeys.Length = 0 Then mergeFromCompanyKeys = "null"
			' Filtering on OwnerCompanyKey drops any posted key that does not belong to the
			' current owner company.
			sql = "select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey.ToString & " and CompanyKey in (" & mergeFromCompanyKeys & ")"

			If parms("mergeDirection") = 1 Then
				sort = " order by [Date Updated] asc"
			Else
				sort = " order by [Date Updated] desc"
			End If

			sql &= sort
			ds = dal.ExecuteDataset(CommandType.Text, sql)

			' the first row will be the mergeToRow, the rest will be compared
			If dal.Populated Then
				counter = 0
				For Each row2 In ds.Tables(0).Rows
					If counter = 0 Then
						' set mergeToRow
						fromCompKey = row2("CompanyKey")
						mergeToCompanyResp = getDataBasic(row2("CompanyKey"))
						mergeToCompany = rOb.getASObjectFromFirstRow(mergeToCompanyResp, "tCompany")
						' Unlike the header merge, a target that cannot be loaded ends the loop
						' instead of trying the next result.
						If mergeToCompany("CompanyKey") Is Nothing Then
							errOccured = True
							addDetailErrors(rows, "The company to merge to could not be found, please refresh your list using the 'Find Duplicates' button")
							Exit For
						End If
					Else
						' set mergeFromRow
						mergeToCompanyResp = getDataBasic(row2("CompanyKey"))
						mergeFromRow = rOb.getASObjectFromFirstRow(mergeToCompanyResp, "tCompany")
						' A missing source is flagged but the loop continues, and errOccured later
						' blocks the final update.
						If mergeFromRow("CompanyKey") Is Nothing Then
							errOccured = True
							addDetailErrors(rows, "The Company to merge from could not be found, please refresh your list using the 'Find Duplicates' button")
							Continue For
						End If
						fromCompKeys.Add(row2("CompanyKey"))
						' Merge saves gl accounts now, no need to move over
						mergeCompany(mergeFromRow, mergeToCompany)
					End If
					counter += 1
				Next
				' check for any errors before updating
				If response.ContainsKey("errors") Then
					' Add in errors for each of the original company dataset
					Dim errs As ArrayList = response("errors")
					For cnt As Integer = 0 To errs.Count - 1
						addDetailErrors(rows, errs(cnt)("message"))
					Next
					response.Remove("errors")
					errOccured = True
				Else
					' merge child companies
					For cnt As Integer = 0 To fromCompKeys.Count - 1
						dal.Parameters.Clear()
						dal.AddParameter("@OldCompanyKey", fromCompKeys(cnt), 0, 0)
						dal.AddParameter("@NewCompanyKey", fromCompKey, 0, 0)
						dal.AddParameter("@MergedBy", userKey, 0, 0)
						dal.ExecNonQuery("sptCompanyMerge")
						If dal.ReturnValue <> 1 Then
							errOccured = True
							If dal.ReturnValue = -110 Then
								addDetailErrors(rows, "Can not merge companies with same GL Budget Account Entries")
							Else
								addDetailErrors(rows, "There were some errors trying to merge some of the duplicate Companies")
							End If
							Exit For
						End If
					Next
				End If
				' The target is saved and the rows are marked only when every earlier step
				' succeeded.
				If Not errOccured Then
					mergeToCompany("noWebDAV") = True
					updateCompany(mergeToCompany)
					' setStatusAllRows uses the same selection filter as the key list above, so
					' exactly the rows whose keys were queried are marked.
					setStatusAllRows(rows, "merged")
				End If
			Else
				errOccured = True
				addDetailErrors(rows, "No Companies were found to merge, please refresh your list using the 'Find Duplicates' button")
			End If

			response.Add("rows", rows)

		Catch ex1 As Exception
			appendError(ex1.Message, "row", "", "")
		Finally
			dal.Dispose()
		End Try

		setEndTime()
		Return response
	End Function
	' after a successful merge, set the rows that were merged to be = "merged"
	' just in case the user presses the merge button again.
	Private Sub setStatusAllRows(ByRef rows As Array, ByVal status As String)
		Dim i As Integer
		Dim row As ASObject
		For i = 0 To rows.Length - 1
			row = rows(i)
			' The selection test matches the one used to build the merge key list.
			If OverrideBlank(row("selected"), 0, "") = 1 And OverrideBlank(row("status")) <> "merged" Then
				row("status") = status
			End If
		Next
	End Sub
	''' <summary>
	''' Every row gets the message, including rows that were not selected.
	''' </summary>
	Private Sub addDetailErrors(ByRef rows As Array, ByVal err As String)
		Dim i As Integer
		Dim row As ASObject
		For i = 0 To rows.Length - 1
			row = rows(i)
			addRowError(row, err)
		Next
	End Sub
	''' <summary>
	''' Copies each field of fromContact into toContact only where toContact holds DBNull. The three
	''' address keys and CustomFieldKey are never copied. For example, a target Phone of DBNull
	''' takes the source's "555", while a target Phone of "123" keeps its value. A target value of
	''' Nothing is not DBNull, so it is not replaced.
	''' </summary>
	Private Sub mergeCompany(ByRef fromContact As ASObject, ByRef toContact As ASObject)
		Dim de As DictionaryEntry
		For Each de In fromContact
			' exclude certain fields
			Select Case de.Key
				Case "DefaultAddressKey", "BillingAddressKey", "PaymentAddressKey", "CustomFieldKey"
				Case Else
					If IsDBNull(toContact.Item(de.Key)) Then
						toContact.Item(de.Key) = fromContact.Item(de.Key)
					End If
			End Select

		Next
	End Sub
	Private Sub addRowError(ByRef row As ASObject, ByVal err As String)
		' Messages are appended on new lines, so one status can collect several errors. A row
		' already marked "merged" gets the error text after that word.
		If OverrideBlank(row("status")).Length > 0 Then
			row("status") = row("status") + vbNewLine + err
		Else
			row("status") = err
		End If
	End Sub

	''' <summary>
	''' Lists the projects of ClientKey when that client belongs to the owner company. Non-admin
	''' users who lack the prjAccessAny right see only projects they are assigned to.
	''' </summary>
	Public Function getProjects(ByVal request As ASObject) As ASObject

		Dim ClientKey As Long
		Dim IsAdminUser As Boolean
		Dim UserHasFullAccess As Boolean

		If Not initRequest(request, True, False) Then Return response

		ClientKey = OverrideBlank(parms("ClientKey"))

		IsAdminUser = f.UserIsAdmin(userKey)
		UserHasFullAccess = f.GetUserRight(userKey, "prjAccessAny")

		' hasAcess set to True means the assignment filter applies; it is cleared for admins and
		' for users who hold full project access.
		Dim hasAcess As Boolean = True
		Dim sqlstring As String = ""
		Dim objFunctions As New Functions

		' excluded from assingment check if currently logined user is
		' admin , user access = any

		If IsAdminUser Then
			hasAcess = False
		Else
			If UserHasFullAccess Then
				hasAcess = False
			End If
		End If

		sqlstring = "select * from vListing_Project (nolock) "


		' This GL restriction comes from the company preference, not from a user session. Through
		' isnull, projects with no GL company match only when the user has an access row for GL
		' company 0.
		If OverrideBlank(objFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
			sqlstring &= "WHERE ClientKey = " & ClientKey & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
		Else
			sqlstring &= "WHERE ClientKey = " & ClientKey
		End If

		' The client must be a company owned by companyKey, so a ClientKey from another owner
		' returns no rows.
		sqlstring &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"

		If hasAcess Then
			sqlstring &= " AND ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey = " & userKey & ")"
		End If

		sqlstring &= " Order By [Project Number]"

		' This uses the instance-level dal, not a local one.
		dal.RemoveParameters(False)

		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sqlstring)

		' The table is placed in response under "table".
		addTable(dt, "table", "")

		Return response

	End Function

	''' <summary>
	''' Lists the client's invoices with the same ownership and GL filters as getProjects but no
	''' assignment filter, ordered by invoice number.
	''' </summary>
	Public Function getClientInvoices(ByVal request As ASObject) As ASObject

		Dim ClientKey As Long

		If Not initRequest(request, True, False) Then Return response

		ClientKey = OverrideBlank(parms("ClientKey"))

		Dim sqlstring As String = ""
		Dim objFunctions As New Functions

		sqlstring = "select * from vListing_Invoice (nolock) "


		If OverrideBlank(objFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
			sqlstring &= "WHERE ClientKey = " & ClientKey & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
		Else
			sqlstring &= "WHERE ClientKey = " & ClientKey
		End If

		sqlstring &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"
		sqlstring &= " Order By [Invoice Number]"

		dal.RemoveParameters(False)

		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sqlstring)

		addTable(dt, "table", "")

		Return response

	End Function

	''' <summary>
	''' Lists the client's receipts with the same filters as getClientInvoices, ordered by date
	''' received.
	''' </summary>
	Public Function getReceipts(ByVal request As ASObject) As ASObject

		Dim ClientKey As Long

		If Not initRequest(request, True, False) Then Return response

		ClientKey = OverrideBlank(parms("ClientKey"))

		Dim sqlstring As String = ""
		Dim objFunctions As New Functions

		sqlstring = "select * from vListing_Receipts (nolock) "


		If OverrideBlank(objFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
			sqlstring &= "WHERE ClientKey = " & ClientKey & " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
		Else
			sqlstring &= "WHERE ClientKey = " & ClientKey
		End If

		sqlstring &= " AND ClientKey in (select CompanyKey from vListing_Company (nolock) where OwnerCompanyKey = " & companyKey & ")"
		sqlstring &= " Order By [Date Received]"

		dal.RemoveParameters(False)

		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sqlstring)

		addTable(dt, "table", "")

		Return response


	End Function
	''' <summary>
	''' Lists the owner company's quotes that have a reply from VendorKey, with no ordering. The
	''' result goes back through setResponse rather than the raw response.
	''' </summary>
	Public Function getQuotes(ByVal request As ASObject) As ASObject

		Dim VendorKey As Long

		If Not initRequest(request, True, False) Then Return response

		VendorKey = OverrideBlank(parms("VendorKey"))

		Dim sqlstring As String = ""
		Dim objFunctions As New Functions

		sqlstring = "select * from vListing_Quote (nolock) "
		' Quotes are matched on the view's own CompanyKey rather than through the client ownership
		' subquery used by the client listings.
		sqlstring &= "Where CompanyKey = " & companyKey
		sqlstring &= " AND QuoteKey in (Select QuoteKey from tQuoteReply (nolock) "
		sqlstring &= "Where VendorKey = " & VendorKey & ")"

        If OverrideBlank(objFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sqlstring &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
        End If


		dal.RemoveParameters(False)

		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sqlstring)

		addTable(dt, "table", "")

		Return setResponse()


	End Function
	''' <summary>
	''' Get Purchase Orders corresponding to vendor
	''' </summary>
	''' <param name="request"></param>
	''' <returns>Purchase Orders datatable</returns>
	''' <remarks></remarks>
	Public Function getPOs(ByVal request As ASObject) As ASObject

		Dim VendorKey As Long

		If Not initRequest(request, True, False) Then Return response

		VendorKey = OverrideBlank(parms("VendorKey"))

		Dim sqlstring As String = ""
		Dim objFunctions As New Functions

		sqlstring = "select * from vListing_PurchaseOrder (nolock) "
		' Purchase orders are filtered on the owner company's key and the vendor key directly, and
		' the GL restriction is applied only when the company preference is 1.
		sqlstring &= "Where CompanyKey = " & companyKey
		sqlstring &= " AND VendorKey = " & VendorKey
        If OverrideBlank(objFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sqlstring &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
        End If

		dal.RemoveParameters(False)

		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sqlstring)

		addTable(dt, "table", "")

		Return setResponse()


	End Function
	''' <summary>
	''' Get Broadcast Orders corresponding to vendor
	''' </summary>
	''' <param name="request"></param>
	''' <returns>Broadcast Orders datatable</returns>
	''' <remarks></remarks>
	Public Function getBOs(ByVal request As ASObject) As ASObject

		Dim VendorKey As Long

		If Not initRequest(request, True, False) Then Return response

		VendorKey = OverrideBlank(parms("VendorKey"))

		Dim sqlstring As String = ""
		Dim objFunctions As New Functions

		' Broadcast orders use the same owner, vendor and GL filters as getPOs.
		sqlstring = "select * from vListing_BroadcastOrder (nolock) "
		sqlstring &= "Where CompanyKey = " & companyKey
		sqlstring &= " AND VendorKey = " & VendorKey
		If OverrideBlank(objFunctions.GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
			sqlstring &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
		End If

		dal.RemoveParameters(False)

		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sqlstring)

		addTable(dt, "table", "")

		Return setResponse()


	End Function

End Class
End Namespace
