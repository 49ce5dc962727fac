' Builds and runs the SQL behind report listings and answers the report screens' remote calls.
' Temp tables are built first: #cf3 holds one row per root-table key for the company, with values
' for a third entity's custom fields, and #tl holds one row per project, with the latest planned
' completion date for each timeline segment. selectListingData then runs the assembled select, and
' either exports the rows or returns them as a table. Other entry points return paged slices of a
' DataTable kept in session, the criteria-panel lists from spInitLoad, view schemas and custom
' field definitions. All of them share the db object and the data/response objects, and each
' public entry point must pass initRequest before it reads parms.
Imports System.Text
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Security.Cryptography
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Excel
Imports GrapeCity.ActiveReports.Export.Word
Imports GrapeCity.ActiveReports.Export.Html


Namespace Reports.Framework
	Partial Public Class Services
		Inherits RemoteObjectHandler
		''' <summary>
		''' Data access object shared by the methods below. Most of them clear leftover parameters
		''' with RemoveParameters(False) before a command, and they check its ErrorCount,
		''' ReturnValue or Populated after it.
		''' </summary>
		Private db As GALTEVIO.Framework.DAL = d

#Region " Private Variables "

#End Region

#Region " Create About Listing Data Tables "

		''' <summary>
		''' Creates and fills the local temp table #cf3, which exists only on the database
		''' connection that created it. Each cfFields3 entry (column name to type) adds two columns:
		''' a value column and a sort column named by doubling the name. For example, an entry X of
		''' type date gives [X] datetime and [X_X] datetime.
		''' </summary>
		Private Sub createListingCFTable3()
			'Create temp table
			Dim tempCol As String
			Dim fieldName As String
			Dim fieldType As String
			'Create a table one column at a time
			Dim sqlCreate As String = "create table #cf3 (CustomFieldKey int null"
			Dim sqlIndex As String
			Dim sqlInsert As String
			Dim sqlUpdate As String
			' When cfFields3 is empty, nothing runs and #cf3 is never created.
			If (cfFields3.Count > 0) Then
				Dim en As System.Collections.IEnumerator = cfFields3.GetEnumerator()
				While (en.MoveNext())
					tempCol = en.Current.Key
					fieldType = en.Current.Value
					' A type other than string, numeric/number or date adds no columns for that
					' entry.
					Select Case fieldType
						Case "string"
							'Need a set of string fields and numeric fields
							sqlCreate = sqlCreate & ", [" & tempCol & "] varchar(8000) null" 'String Value
							sqlCreate = sqlCreate & ", [" & tempCol & "_" & tempCol & "] varchar(8000) null" 'Sort Value
						Case "numeric", "number"
							sqlCreate = sqlCreate & ", [" & tempCol & "] decimal(24,4) null" 'String Value
							sqlCreate = sqlCreate & ", [" & tempCol & "_" & tempCol & "] decimal(24,4) null" 'Sort Value
						Case "date"
							'Need a set of date fields
							sqlCreate = sqlCreate & ", [" & tempCol & "] datetime null" 'String Value
							sqlCreate = sqlCreate & ", [" & tempCol & "_" & tempCol & "] datetime null" 'Sort Value
					End Select
				End While
				' Closes the column list that was opened with CustomFieldKey.
				sqlCreate = sqlCreate & ")"
				sqlIndex = "create index tempcfidx3 on #cf3(CustomFieldKey)"

				'Insert the Primary Key of the root table.  Some root tables have the
				'keyfield matching the table name (tBill) and others have the key field
				'defined as just "Key" (tTimer)
				Select Case cfRootTable3
					' The root table decides the company filter. tCompany and tUser use
					' OwnerCompanyKey. tStaff reads its keys from tUser. Purchase order details
					' reach the company through their header. Every other table uses its own
					' CompanyKey. Requiring key > 0 leaves out zero and negative keys.
					Case "tCompany", "tUser"
						sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
								 & "Select " & cfRootKeyField3 _
								 & " from " & cfRootTable3 & " (nolock) Where " & cfRootKeyField3 & " > 0 and OwnerCompanyKey = " & companyKey
					Case "tStaff"
						sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
								 & "Select " & cfRootKeyField3 _
								 & " from tUser (nolock) Where " & cfRootKeyField3 & " > 0 and CompanyKey = " & companyKey
					Case "tPurchaseOrderDetail"
						sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
								 & "Select pod." & cfRootKeyField3 _
								 & " from tPurchaseOrderDetail pod (nolock) inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey" _
								 & " Where pod." & cfRootKeyField3 & " > 0 and po.CompanyKey = " & companyKey
					Case Else
						sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
								 & "Select " & cfRootKeyField3 _
								 & " from " & cfRootTable3 & " (nolock) Where " & cfRootKeyField3 & " > 0 and CompanyKey = " & companyKey
				End Select

				'Create the temp table.
				db.RemoveParameters(False)
				' Failures are logged and swallowed, so the index and insert are still attempted
				' after a failed create.
				Try
					db.ExecNonQuery(System.Data.CommandType.Text, sqlCreate, True)
				Catch ex As Exception
					appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
					appendError(HttpUtility.HtmlEncode("Temp Table:" & sqlCreate), "row", "", "")
				End Try
				If True Then
					'Create the temp table index.
					Try
						db.ExecNonQuery(System.Data.CommandType.Text, sqlIndex, True)
					Catch ex As Exception
						appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
						appendError(HttpUtility.HtmlEncode("Temp Table Index:" & sqlIndex), "row", "", "")
					End Try
				End If

				'Load the primary key into the temp table.
				If True Then
					Try
						db.ExecNonQuery(System.Data.CommandType.Text, sqlInsert, True)
					Catch ex As Exception
						appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
						appendError(HttpUtility.HtmlEncode("Main Insert:" & sqlInsert), "row", "", "")
					End Try
				End If
				' The per-field updates run only when db reports no errors after the three setup
				' commands.
				If db.ErrorCount > 0 Then
				Else
					'Update each custom field
					en = cfFields3.GetEnumerator()
					While (en.MoveNext())
						tempCol = en.Current.Key
						fieldType = en.Current.Value
						' Mid is 1-based, so this drops the first 3 + cfLabel3.Length characters
						' of the column name. For example, with a label of length 2, the name
						' ABCDEFGHIJ is read from position 7 and gives GHIJ.
						fieldName = Mid(tempCol, 4 + cfLabel3.Length + 1)
						' Copies FieldValue into the value column and FieldValue2 into the sort
						' column for rows of this entity and company whose key matches. Keys with
						' no match keep nulls.
						sqlUpdate = "update #cf3 set [" & tempCol & "] = FieldValue, [" & tempCol & "_" & tempCol & "] = FieldValue2" _
								 & " From vCFValues Where vCFValues.FieldName = '" & SQLEscape(fieldName) & "' and EntityKey = " & companyKey _
								 & " and Entity = '" & SQLEscape(cfEntity3) & "' and #cf3.CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
						'Note: The "and" clause was added to the update statement due to an sql data type error, yet we should not be returning
						'an blank literal values in the first place. Therefore the cause of the error is somewhere else. So I added in the
						'blank check to avoid the error.
						Try
							' A failed update only adds a warning, and the loop moves on to the
							' next field unless ErrorCount has become non-zero.
							db.ExecNonQuery(System.Data.CommandType.Text, sqlUpdate, True)
						Catch ex As Exception
							'Keep going
							appendWarning(HttpUtility.HtmlEncode(ex.Message))
						End Try
						If db.ErrorCount > 0 Then Exit Sub
					End While
				End If
			End If
		End Sub

		''' <summary>
		''' Builds #tl, with one datetime column per entry of arrTLSegment. Each column holds the
		''' MAX PlanComplete of a project's tasks in that segment. Segment names are matched in
		''' their 'TL ' + SegmentName form. For example, segment Design becomes column [TL Design].
		''' </summary>
		Private Sub createListingTLTable()
			Dim timelineFieldsSQL As String = "SELECT 'TL ' + SegmentName AS SegmentName FROM tTimelineSegment (NOLOCK)" _
										   & " WHERE CompanyKey = " & companyKey.ToString
			' Derived rows: one per segment and project for this company, carrying the latest
			' planned completion date among that group's tasks.
			Dim timelineProjectsSQL As String = "SELECT t.TimelineSegmentKey, p.ProjectKey, 'TL ' + tl.SegmentName AS SegmentName, MAX(t.PlanComplete) AS TLComplete" _
											 & " FROM tTask t (nolock)" _
											 & " INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey" _
											 & " INNER JOIN tTimelineSegment tl (nolock) ON t.TimelineSegmentKey = tl.TimelineSegmentKey" _
											 & " WHERE p.CompanyKey = " & companyKey.ToString _
											 & " GROUP BY t.TimelineSegmentKey, tl.SegmentName, p.ProjectKey"


			Dim timelineCreate As String = ""
			' GROUP BY ProjectKey inserts each project once, even when it has tasks in several
			' segments.
			Dim timelineInsert As String = "INSERT INTO #tl (TLProjectKey)" _
											& " SELECT bt.ProjectKey" _
											& " FROM (" & timelineProjectsSQL & ") bt" _
											& " GROUP BY bt.ProjectKey"
			Dim timelineUpdate As String = ""

			'Need to build a variable dynamic select statement that either includes all of the custom fields or only the specific fields selected by the user.
			'Add the necessary header columns first

			timelineCreate = "CREATE TABLE #tl (TLProjectKey int NULL"

			Dim j As Integer
			Dim sTLSegment As String
			For j = 0 To arrTLSegment.Count - 1
				sTLSegment = CStr(arrTLSegment.Item(j))
				timelineCreate &= ", [" & sTLSegment & "] datetime NULL"
				' Each segment appends its own UPDATE to one batch, and each UPDATE re-runs the
				' derived query. A project with no tasks in a segment keeps null in that column.
				timelineUpdate &= "UPDATE #tl SET [" & sTLSegment & "] = bl.TLComplete" _
						   & " FROM (" & timelineProjectsSQL & ") bl" _
						   & " INNER JOIN #tl ttl ON bl.ProjectKey = ttl.TLProjectKey" _
						   & " WHERE bl.SegmentName = '" & SQLEscape(sTLSegment) & "' "
			Next

			timelineCreate &= ")"

			' All three commands share one Try, so a failed create skips the insert and the
			' updates, and only the error message is logged.
			Try
				db.ExecNonQuery(System.Data.CommandType.Text, timelineCreate, True)
				db.ExecNonQuery(System.Data.CommandType.Text, timelineInsert, True)
				' With no segments selected, the update batch is empty and is skipped.
				If timelineUpdate.Length > 0 Then
					db.ExecNonQuery(System.Data.CommandType.Text, timelineUpdate, True)
				End If
			Catch ex As Exception
				appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
			End Try
		End Sub

#End Region

#Region " Select Report Data "

		''' <summary>
		''' Concatenates the select, from, where, group by and order by builders in that order. It
		''' then validates the result, runs it, and either exports the rows or places the DataTable
		''' in data.
		''' </summary>
		Private Sub selectListingData()
			Dim sql As String = sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString
			' The query is limited to one processor unless the UseDOP setting is "true" in any
			' letter case. A blank setting counts as false.
			If OverrideBlank(GetAppSetting("UseDOP"), "false").ToLower <> "true" Then
				sql &= " option (maxdop 1)"
			End If
			If validateParenthesis(sql) = False Then
				appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. " & vbCrLf & vbCrLf & sql & "'"), "row", "", "")
				Exit Sub
			End If

			' The final query is stored in the response before it runs, so the query is still
			' reported when it fails.
			response.Add("rptMgrSQL", sql) 'Service level override to allow for debug reporting to store the executed query

			db.RemoveParameters(False)
			Try
				dt = db.ExecuteDataTable(System.Data.CommandType.Text, sql)
			Catch ex As Exception
				appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. Error = '" & ex.Message & vbCrLf & vbCrLf & "' Request = '" & sql & "'"), "row", "", "")
				Exit Sub
			End Try
			' A negative ReturnValue counts as a failed query, even when no exception was thrown.
			If db.ReturnValue < 0 Then
				appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. " & vbCrLf & vbCrLf & sql & "'"), "row", "", "")
				Exit Sub
			End If

			' When nothing came back, reportCount is not set and no table is added.
			If db.Populated Then
				reportCount = dt.Rows.Count
				If exportType > 0 Then
					export()
				Else
					data.Add("table", dt)
				End If
			End If

		End Sub

		''' <summary>
		''' Checks that the parentheses outside quoted text balance. Each apostrophe flips the quote
		''' state, so an escaped '' flips it twice and leaves it unchanged. A closing parenthesis
		''' before its opening one fails at once. For example, a(b')'c) returns True, because the )
		''' inside the quotes is ignored.
		''' </summary>
		Private Function validateParenthesis(ByVal sql As String) As Boolean
			Dim parenthesisCount As Integer
			Dim curChar As String
			Dim inQuote As Boolean = False

			sql = OverrideBlank(sql)
			If sql.Length = 0 Then
				Return True
			End If

			For i As Integer = 0 To sql.Length - 1
				curChar = sql.Substring(i, 1)
				If curChar = "'" Then
					inQuote = Not inQuote
				ElseIf inQuote Then
				ElseIf curChar = "(" Then
					parenthesisCount += 1
				ElseIf curChar = ")" Then
					parenthesisCount -= 1
				End If
				If parenthesisCount < 0 Then
					Return False
				End If
			Next
			Return parenthesisCount = 0
		End Function

		''' <summary>
		''' Returns one page of rows from a DataTable stored in session under tableID. Each row is
		''' copied into an ASObject keyed by column name.
		''' </summary>
		Public Function getTablePage(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then
				getTablePage = response

			Else
				Dim tableID As String = OverrideBlank(parms("tableID"))
				Dim pageIndex As Long = OverrideBlank(parms("pageIndex"), 0L, "")
				Dim pageCount As Long = OverrideBlank(parms("pageCount"), 0L, "")
				Dim pageSize As Long = OverrideBlank(GetAppSetting("PagingSize"), 100L, "")

				data("pageIndex") = pageIndex
				data("pageCount") = pageCount
				data("tableID") = tableID

				If tableID.Length = 0 Then Return response
				' A pageIndex of 0 is rejected, and the start row is pageIndex * pageSize. With
				' pageSize 100, index 1 covers rows 100 to 199.
				If pageIndex = 0 Then Return response
				If pageSize = 0 Then Return response
				If pageCount < pageIndex Then Return response

				Dim compTable As DataTable = HttpContext.Current.Session(tableID)
				If compTable Is Nothing Then Return response

				Dim pageStart As Long = pageIndex * pageSize
				' A page that starts past the last row also removes the table from session.
				If pageStart >= compTable.Rows.Count Then
					HttpContext.Current.Session(tableID) = Nothing
					Return response
				End If

				Dim pageEnd As Long = pageStart + pageSize - 1
				If pageEnd >= compTable.Rows.Count Then pageEnd = compTable.Rows.Count - 1
				' pageSize becomes the last array index, not the row count. For example, with 250
				' rows, index 2 and size 100, the start is 200 and the end is clamped to 249, so
				' pageSize is 49. The array 0..49 then holds 50 rows.
				pageSize = pageEnd - pageStart

				'Return the requested page from the session data.
				data("pageSize") = pageSize
				Dim pageData(pageSize) As ASObject
				Dim iRow As Long = 0
				Dim iSource As Long
				For iSource = pageStart To pageEnd
					Dim newRow As New ASObject
					Dim col As Integer
					For col = 0 To compTable.Columns.Count - 1
						newRow(compTable.Columns(col).ColumnName) = compTable.Rows(iSource).Item(col)
					Next
					pageData(iRow) = newRow
					iRow += 1
				Next

				data("tablePage") = pageData

				' Delivering the last page frees the session copy of the table.
				If pageIndex = pageCount Then
					HttpContext.Current.Session(tableID) = Nothing
				End If

				setEndTime()
				Return response
			End If    'initRequest

		End Function

		''' <summary>
		''' Removes the session entry named by tableID, so a later getTablePage for that ID returns
		''' no page.
		''' </summary>
		Public Function deleteSessionData(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then
				deleteSessionData = response

			Else
				Dim tableID As String = OverrideBlank(parms("tableID"))
				HttpContext.Current.Session(tableID) = Nothing

				Return response    'Blank response in this case.
			End If    'initRequest

		End Function

#End Region

#Region " Get Report Criteria Panel Data "


		Private Sub getReportSecurityGroups()
			db.RemoveParameters(False)

			db.AddParameter("@List", "tRptSecurityGroup", 0, 0)
			db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
			If True Then
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
			End If
			If True Then
				db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
			End If
			Dim dt As DataTable = db.ExecuteDataTable("spInitLoad")

			If db.Populated Then
				data.Add("tRptSecurityGroupListing", dt)
			Else
				data.Add("tRptSecurityGroupListing", New DataTable)
			End If
		End Sub

		Private Sub getListings()
			db.RemoveParameters(False)

			db.AddParameter("@List", "listings", 0, 0)
			db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
			If True Then
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
			End If
			If True Then
				db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
			End If
			Dim dt As DataTable = db.ExecuteDataTable("spInitLoad")

			If db.Populated Then
				data.Add("listings", dt)
			Else
				data.Add("listings", New DataTable)
			End If
		End Sub

		Private Sub getCustomReports()
			db.RemoveParameters(False)

			db.AddParameter("@List", "tReport", 0, 0)
			db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
			If True Then
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
			End If
			If True Then
				db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
			End If
			Dim dt As DataTable = db.ExecuteDataTable("spInitLoad")

			If db.Populated Then
				data.Add("tReport", dt)
			Else
				data.Add("tReport", New DataTable)
			End If
		End Sub

		Private Sub getReportGroups()
			db.RemoveParameters(False)

			db.AddParameter("@List", "tReportGroup", 0, 0)
			db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
			If True Then
				' Unlike the other three loaders, this one types @CompanyKey as an int and passes
				' @UserKey untyped.
				db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
			End If
			If True Then
				db.AddParameter("@UserKey", userKey, 0, 0)
			End If
			Dim dt As DataTable = db.ExecuteDataTable("spInitLoad")

			If db.Populated Then
				data.Add("tReportGroup", dt)
			Else
				data.Add("tReportGroup", New DataTable)
			End If

		End Sub

#End Region

#Region " GetCustomFields - Schema Info "

		''' <summary>
		''' Returns the schema of the named view, if one is given, together with the custom field
		''' definitions for up to three entities. addToViewFields is always False here.
		''' </summary>
		Public Function getListingFields(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				getListingFields = response
			Else

				If parms("view") IsNot Nothing Then
					getSchema(parms("view"))
				End If

				cfEntity1 = OverrideBlank(parms("entity1"))
				cfLabel1 = OverrideBlank(parms("cfLabel1"))
				cfEntity2 = OverrideBlank(parms("entity2"))
				cfLabel2 = OverrideBlank(parms("cfLabel2"))
				cfEntity3 = OverrideBlank(parms("entity3"))
				cfLabel3 = OverrideBlank(parms("cfLabel3"))

				useTimelineFields = OverrideBlank(parms("useTimelineFields"), False, "")

				getCustomFields(False)

				setEndTime()
				Return response
			End If    'initRequest
		End Function

		''' <summary>
		''' Lists a view's columns without reading any rows. The view name is limited to letters,
		''' digits, underscores, dots and brackets before it is placed into SQL. The query uses
		''' where 1 = 2, so the DataSet carries only the schema.
		''' </summary>
		Private Sub getSchema(ByVal viewName As String)
			Dim ds As DataSet
			Dim xmlDoc As New System.Xml.XmlDocument
			Dim xmlElement As System.Xml.XmlNode
			Dim fieldHash As Hashtable
			Dim field As String
			Dim type As String

			db.RemoveParameters(False)
			If viewName Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(viewName, "^[A-Za-z0-9_\.\[\]]+$") Then
				appendError("The data view could not be found.", "row", "", "")
				Exit Sub
			End If
			Try
				ds = db.ExecuteDataset(CommandType.Text, "select * from " & viewName & " where 1 = 2")
			Catch ex As Exception
				appendError(HttpUtility.HtmlEncode("The data view could not be found.  Error = '" & ex.Message & "'"), "row", "", "")
				Exit Sub
			End Try
			If db.ReturnValue < 0 Then
				appendError("The data view could not be found.", "row", "", "")
				Exit Sub
			End If
			' Removing the xs: prefix lets the FirstChild chain walk down to the column elements
			' of the first table by position.
			xmlDoc.LoadXml(Replace(ds.GetXmlSchema, "xs:", ""))

			'Need to decode the columns.
			For Each xmlElement In xmlDoc.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
				' Column names are turned back from XML-encoded form: _x0020_ becomes a space and
				' _x002F_ becomes a slash.
				field = Replace(XMLGetAttrValue(xmlElement, "name"), "_x0020_", " ")
				field = Replace(field, "_x002F_", "/")
				type = XMLGetAttrValue(xmlElement, "type")
				' A field already in schemaObj is skipped, so the name-to-type map and the ordered
				' array list each column once.
				If Not schemaObj.Contains(field) Then
					schemaObj.Add(field, type)
					fieldHash = New Hashtable
					fieldHash.Add("name", field)
					fieldHash.Add("type", type)
					schemaArr.Add(fieldHash)
				End If
			Next
			data.Add("schemaObject", schemaObj)
			data.Add("schemaArray", schemaArr)
		End Sub

		''' <summary>
		''' Same as getListingFields without the schema step. It also passes addToViewFields from
		''' the request, which defaults to False.
		''' </summary>
		Public Function getCustomFields(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				getCustomFields = response

			Else
				cfEntity1 = OverrideBlank(parms("entity1"))
				cfLabel1 = OverrideBlank(parms("cfLabel1"))
				cfEntity2 = OverrideBlank(parms("entity2"))
				cfLabel2 = OverrideBlank(parms("cfLabel2"))
				cfEntity3 = OverrideBlank(parms("entity3"))
				cfLabel3 = OverrideBlank(parms("cfLabel3"))

				useTimelineFields = OverrideBlank(parms("useTimelineFields"), False, "")

				getCustomFields(OverrideBlank(parms("addToViewFields"), False, ""))

				setEndTime()
				Return response
			End If    'initRequest
		End Function

		''' <summary>
		''' Collects active field definitions for cfEntity1, and for cfEntity2 and cfEntity3 when
		''' they are not blank. Each group is labelled with its cfLabel. Timeline segments are added
		''' when requested, and the whole list goes into data as customFields.
		''' </summary>
		Private Sub getCustomFields(Optional ByVal addToViewFields As Boolean = False)
			Try
				Dim row As DataRowView
				Dim dv As DataView

				db.RemoveParameters(False)
				db.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
				db.AddParameter("@AssociatedEntity", cfEntity1, 0, 0)
				db.AddParameter("@Active", 1L, 0, 0)
				dv = db.ExecuteDataView("spCF_tFieldDefGetList")
				' If any lookup returns Nothing, the method exits before customFields is added to
				' data.
				If dv Is Nothing Then Exit Sub

				For Each row In dv
					' Definitions with DisplayType 8 are left out.
					If row("DisplayType") <> 8 Then
						customFieldArr.Add(getCustomFieldDef(row, cfLabel1, addToViewFields))
					End If
				Next

				If cfEntity2.Length > 0 Then
					db.RemoveParameters(False)
					db.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
					db.AddParameter("@AssociatedEntity", cfEntity2, 0, 0)
					db.AddParameter("@Active", 1L, 0, 0)
					dv = db.ExecuteDataView("spCF_tFieldDefGetList")
					If dv Is Nothing Then Exit Sub

					For Each row In dv
						If row("DisplayType") <> 8 Then
							customFieldArr.Add(getCustomFieldDef(row, cfLabel2, addToViewFields))
						End If
					Next
				End If

				If cfEntity3.Length > 0 Then
					db.RemoveParameters(False)
					db.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
					db.AddParameter("@AssociatedEntity", cfEntity3, 0, 0)
					db.AddParameter("@Active", 1L, 0, 0)
					dv = db.ExecuteDataView("spCF_tFieldDefGetList")
					If dv Is Nothing Then Exit Sub

					For Each row In dv
						If row("DisplayType") <> 8 Then
							customFieldArr.Add(getCustomFieldDef(row, cfLabel3, addToViewFields))
						End If
					Next
				End If

				' Each timeline segment becomes a date field whose name, label and fieldName are
				' all 'TL ' + SegmentName. These match the column names createListingTLTable
				' builds.
				If useTimelineFields Then	'Only call this if the timeline listing is actually selected
					db.RemoveParameters(False)
					dv = db.ExecuteDataView(CommandType.Text, "SELECT *, 'TL ' + SegmentName AS FieldName FROM tTimelineSegment (nolock) WHERE CompanyKey = " & companyKey.ToString)
					If dv Is Nothing Then Exit Sub
					For Each row In dv
						Dim field As New Hashtable
						field.Add("name", row("FieldName"))
						field.Add("label", row("FieldName"))
						field.Add("fieldName", row("FieldName"))
						field.Add("valueList", "")
						field.Add("entity", "timeline")
						field.Add("type", "date")
						field.Add("required", 0)
						customFieldArr.Add(field)
					Next
				End If

				data.Add("customFields", customFieldArr)

			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try
		End Sub

#End Region

	End Class
	'End GALTEVIO.Reports.Framework
End Namespace
