' Serves the report-listing requests that arrive as ASObject messages: listing setup, saving or
' deleting a layout, and running a listing. Each public method first passes initRequest, then
' reads request values from parms and writes results into data or response. saveListing and
' deleteListing call stored procedures and then reload the report, group and security lists for
' the client. runListing stores the report definition, view and custom-field settings in instance
' fields and then calls getSchema, getCustomFields and the listing builders in a fixed order. It
' queries and drops temporary tables only when no error has been recorded, so these fields are
' shared state and the call order matters.
Imports System.Xml
Imports System.Text
Imports System.Web
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Runtime.Remoting
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ServiceModel
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Data.SqlDBUtils
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Rtf

Namespace Reports.Framework
	<ServerOnly()> Partial Public Class Services
		Inherits RemoteObjectHandler
		''' <summary>
		''' Taken from the request in runListing and then extended there, first with the GL company
		''' clause and then with the project-assignment clause.
		''' </summary>
		Public restrictWhereClause As String
		Public rptOptions As Hashtable
		Public userFields() As String
		Public userGroupBy() As String
		Public dbFields As New Hashtable
		Public dynamicConditions As String
		Public culture As Long
		Public glCompanyLogo As String = ""
		Public dfltCFEntity As String
		Private exportType As Integer
		Private sorts As New SortedList(100)
		Private rptDef As XmlDocument
		Private rptFields As XmlNode
		Private rptGroups As XmlNode
		Private rptConditionDef As XmlNode
		Private rptConditions As XmlNode
		Private rptView As XmlDocument
		Private rptViewName As String
		Private rptHideFields() As String
		Private reportID As String
		Private reportKey As Long
		Private reportCount As Long
		Private rptCalcTrans As New Hashtable
		Private rptAllFields As XmlNode
		Private rptAdvancedOptions As Hashtable
		Private sql As StringBuilder
		Private sqlSelect As StringBuilder
		Private sqlFrom As StringBuilder
		Private sqlWhere As StringBuilder
		Private sqlGroupBy As StringBuilder
		Private sqlOrderByGroups As StringBuilder
		Private sqlOrderBy As StringBuilder
		Private rptOH As ObjectHandle
		Private rptExec As DynamicReportBase
		''' <summary>
		''' runListing loads this session with the current user before reading RestrictToGLCompany
		''' and the prjAccessAny right from it.
		''' </summary>
		Private s As New DBSession
		Private condDisplay As New StringBuilder
		Protected rpt As Object
		Private timeZoneIndex As Long
		Private schemaObj As Hashtable = New Hashtable
		Private schemaArr As ArrayList = New ArrayList(100)
		Private customFieldArr As ArrayList = New ArrayList(100)
		Private isDynamicReport As Boolean
		Private arrTLSegment As ArrayList = New ArrayList(100)
		''' <summary>
		''' Each of the three custom-field sets (suffixes 1 to 3) gets its prefix, root table, key
		''' fields, entity and label from view attributes in runListing. Its temporary table is
		''' built only when its useCF flag is set.
		''' </summary>
		Private useCF1 As Boolean = False
		Private cfFields1 As Hashtable = New Hashtable
		Private cfPrefix1 As String
		Private cfRootTable1 As String
		Private cfRootKeyField1 As String
		Private cfKeyField1 As String
		Private cfEntity1 As String
		Private cfLabel1 As String
		Private useCF2 As Boolean = False
		Private cfFields2 As Hashtable = New Hashtable
		Private cfPrefix2 As String
		Private cfRootTable2 As String
		Private cfRootKeyField2 As String
		Private cfKeyField2 As String
		Private cfEntity2 As String
		Private cfLabel2 As String
		Private useCF3 As Boolean = False
		Private cfFields3 As Hashtable = New Hashtable
		Private cfPrefix3 As String
		Private cfRootTable3 As String
		Private cfRootKeyField3 As String
		Private cfKeyField3 As String
		Private cfEntity3 As String
		Private cfLabel3 As String
		Private CF_Entities As Hashtable = New Hashtable
		Private Dynamic_EntityFlds As Hashtable = New Hashtable
		Private useTimelineFields As Boolean = False
		''' <summary>
		''' Set by runListing when the company's Customizations text contains "newcf". This stops
		''' the three legacy custom-field temporary tables from being created.
		''' </summary>
		Private useNewCF As Boolean = False
		Private customDMAUnited As Boolean = False

		Private Const kListings As String = "Listings"
		Private Const kDynamicReports As String = "DynamicReports"
		Private Const kCustomReports As String = "CustomReports"
		Private Const kStandardReports As String = "StandardReports"
		Private reportFont As String = "Arial"
		Private reportTitleFontSize As Short = 12
		Private reportConditionsFontSize As Short = 10
		Private reportTopLabelsFontSize As Short = 8
		Private reportGroupFontSize As Short = 8
		Private reportDetailFontSize As Short = 8
		Private reportSubTotalFontSize As Short = 8
		Private reportGrandTotalFontSize As Short = 8
		Private reportPageFooterFontSize As Short = 8

		Private Const MONTH_TO_DATE_CONDITION As String = " BETWEEN " & _
					" (CONVERT (CHAR(4), DATEPART(yy, @@@GETDATE@@@)) + '-' +" & _
					" CONVERT (CHAR(2), DATEPART(mm, @@@GETDATE@@@)) + '-01')" & _
					" AND @@@GETDATE@@@"
		''' <summary>
		''' Same token scheme as the month-to-date text, but the range starts on January 1 of that
		''' value's year.
		''' </summary>
		Private Const YEAR_TO_DATE_CONDITION As String = " BETWEEN " & _
					" (CONVERT (CHAR(4), DATEPART(yy, @@@GETDATE@@@)) + '-01-01')" & _
					" AND @@@GETDATE@@@"
		''' <summary>
		''' These are instance fields built from Now when the object is created. They use the
		''' current culture's short date format, so they reflect creation time and culture, not
		''' query time.
		''' </summary>
		Private TODAY_CONDITION As String = " = '" & Now.ToShortDateString & "'"
		Private ON_OR_AFTER_TODAY_CONDITION As String = " >= '" & Now.ToShortDateString & "'"
		Private ON_OR_BEFORE_TODAY_CONDITION As String = " < '" & Now.AddDays(1).ToShortDateString & "'"
		Private YESTERDAY_CONDITION As String = " = '" & Now.AddDays(-1).ToShortDateString & "'"

		''' <summary>
		''' The '#' names make these session-local SQL Server temporary tables. They survive only
		''' while the connection stays open, which is why runListing turns off AutoCloseConnection.
		''' </summary>
		Private Const CF_TABLE1 As String = "#cf1"
		Private Const CF_TABLE1IDX As String = "tempcfidx1"
		Private Const CF_TABLE2 As String = "#cf2"
		Private Const CF_TABLE2IDX As String = "tempcfidx2"
		Private Const CF_TABLE3 As String = "#cf3"
		Private Const CF_TABLE3IDX As String = "tempcfidx3"

		''' <summary>
		''' Standard .NET format strings: n0 to n4 give grouped numbers with 0 to 4 decimals, and d
		''' and t give short date and short time.
		''' </summary>
		Private NUMERIC_INTEGER As String = "n0"
		Private NUMERIC_RATE_2 As String = "n2"
		Private NUMERIC_RATE_3 As String = "n3"
		Private NUMERIC_RATE_4 As String = "n4"
		Private DATE_OUTPUT_FORMAT As String = "d"
		Private TIME_OUTPUT_FORMAT As String = "t"
		Private DATETIME_OUTPUT_FORMAT As String = " M/d/yyyy h:mm tt"

		' ---------------------------------------------------------------------
		' init the custom listing
		' ---------------------------------------------------------------------
		Function initListing(ByVal request As ASObject) As ASObject
			' When initRequest fails, the method returns the response untouched and runs no query.
			If initRequest(request, True) Then
				Dim xdoc As XmlDocument = s.LoadEntity(kListings, parms("userKey"))
				data.Add("userConditions", xdoc.OuterXml)

				' Fields whose DisplayType is 8 are shown with dashes around them, so FieldName
				' "Region" appears as "---Region---". Rows are limited to the current company and
				' sorted by the raw FieldName.
				dt = d.ExecuteDataTable(CommandType.Text, "SELECT tFieldDef.*, CASE tFieldDef.DisplayType WHEN 8" & _
					" THEN '---' + tFieldDef.FieldName + '---' ELSE tFieldDef.FieldName END as FieldDisplayName" & _
					" FROM tFieldDef (NOLOCK)" & _
					" WHERE OwnerEntityKey = " + companyKey.ToString() + _
					" ORDER BY FieldName")
				addTable(dt, "customFields")
				Return setResponse()
			End If
			Return response
		End Function

		' ---------------------------------------------------------------------
		' Save custom report
		' -- Listings are personal or shared
		' ---------------------------------------------------------------------
		Function saveListing(ByVal request As ASObject) As ASObject
			Dim reportType As Integer
			Dim deleteDefault As Boolean
			If initRequest(request, True) Then
				' A blank reportType counts as 0. Later, 0 refreshes the custom report and group
				' lists and any other value refreshes the listings.
				reportType = CInt(u.OverrideBlank(parms("reportType"), 0))
				reportKey = parms("reportKey")
				reportID = parms("reportID")
				deleteDefault = u.OverrideBlank(parms("deleteDefault"), False)
				' A reportKey below 1 means the layout has no row yet, so it is inserted.
				' Otherwise the existing row is updated by key.
				If reportKey < 1 Then
					' new listing, insert it
					d.RemoveParameters()
					d.AddParameter("@Name", parms("name"))
					d.AddParameter("@ReportType", reportType)
					d.AddParameter("@FieldDefinition", parms("fields"))
					d.AddParameter("@Private", parms("privateReport"))
					d.AddParameter("@UserKey", parms("userKey"))
					d.AddParameter("@CompanyKey", parms("companyKey"))
					d.AddParameter("@ViewKey", parms("viewKey"))
					d.AddParameter("@ReportHeading1", parms("reportHeading1"))
					d.AddParameter("@ReportHeading1Align", parms("reportHeading1Align"))
					d.AddParameter("@ReportHeading2", parms("reportHeading2"))
					d.AddParameter("@ReportHeading2Align", parms("reportHeading2Align"))
					d.AddParameter("@Orientation", parms("orientation"))
					d.AddParameter("@ReportID", reportID)
					d.AddParameter("@GroupByDefinition", parms("groups"))
					d.AddParameter("@ConditionDefinition", parms("conditions"))
					d.AddParameter("@LockedColumns", parms("lockedColumns"))
					d.AddParameter("@DefaultReportKey", parms("defaultReportKey"))
					d.AddParameter("@AutoExpandGroups", parms("autoExpandGroups"))
					' When deleteDefault is set, the inserted row is flagged @Deleted = 1. The
					' client then gets deleteDefault back instead of a new reportKey.
					If deleteDefault Then
						d.AddParameter("@Deleted", 1)
					Else
						d.AddParameter("@Deleted", DBNull.Value)
					End If
					' A missing reportFilter is stored as a database null rather than passed
					' through as Nothing.
					If parms("reportFilter") Is Nothing Then
						d.AddParameter("@ReportFilter", DBNull.Value)
					Else
						d.AddParameter("@ReportFilter", parms("reportFilter"))
					End If
					d.AddParameter("@GroupBy", parms("groupBy"))
					d.AddParameter("@ShowConditions", parms("showConditions"))
					d.AddParameter("@ReportGroupKey", u.OverrideBlank(parms("reportGroupKey"), 0))
					d.AddIdentity("@oIdentity")
					d.ExecNonQuery("sptReportListingInsert")
					' Only a negative stored-procedure return value stops the method here. When
					' ErrorCount is non-zero, these checks are skipped and processing goes on to
					' the security-group step.
					If d.ErrorCount = 0 Then
						If d.ReturnValue < 0 Then
							If deleteDefault Then
								appendError("The layout could not be deleted")
							Else
								appendError("The layout could not be saved")
							End If
							Return response
						Else
							If deleteDefault Then
								data.Add("deleteDefault", True)
							Else
								' The new identity replaces reportKey, so the security-group
								' insert and the refreshes below use the new row's key.
								reportKey = d.GetIdentity("@oIdentity")
								data.Add("reportKey", reportKey)
								If reportType = 1 Then
									' The last-run record is keyed by reportID plus the filter.
									' For example, reportID "prj" with filter "Open" gives
									' "prjOpen", and the next call uses "prj" alone.
									saveListingLastRun(reportID & u.OverrideBlank(parms("reportFilter"), ""), reportKey)
									' Save copy for default, if none has been saved yet
									saveListingLastRun(reportID, reportKey)
								End If
							End If
						End If
					End If
				Else
					' existing listing, update it
					d.RemoveParameters()
					d.AddParameter("@ReportKey", reportKey)
					d.AddParameter("@Name", parms("name"))
					d.AddParameter("@FieldDefinition", parms("fields"))
					d.AddParameter("@Private", parms("privateReport"))
					d.AddParameter("@UserKey", parms("userKey"))
					d.AddParameter("@ReportHeading1", parms("reportHeading1"))
					d.AddParameter("@ReportHeading1Align", parms("reportHeading1Align"))
					d.AddParameter("@ReportHeading2", parms("reportHeading2"))
					d.AddParameter("@ReportHeading2Align", parms("reportHeading2Align"))
					d.AddParameter("@Orientation", parms("orientation"))
					d.AddParameter("@GroupByDefinition", parms("groups"))
					d.AddParameter("@ConditionDefinition", parms("conditions"))
					d.AddParameter("@LockedColumns", parms("lockedColumns"))
					d.AddParameter("@AutoExpandGroups", parms("autoExpandGroups"))
					If deleteDefault Then
						d.AddParameter("@Deleted", 1)
					Else
						d.AddParameter("@Deleted", DBNull.Value)
					End If
					d.AddParameter("@GroupBy", parms("groupBy"))
					d.AddParameter("@ShowConditions", parms("showConditions"))
					d.AddParameter("@ReportGroupKey", u.OverrideBlank(parms("reportGroupKey"), 0))
					d.ExecNonQuery("sptReportListingUpdate")
					' reportKey is added to the response before the return value is checked, so
					' the client receives it even when the update fails.
					data.Add("reportKey", reportKey)
					If d.ErrorCount = 0 Then
						If d.ReturnValue < 0 Then
							appendError("The layout could not be updated")
							Return response
						End If
					End If
				End If

				' Add report security group records - always update this
				d.RemoveParameters()
				' This runs after both insert and update. On the deleteDefault insert path no
				' identity is read, so the key here is still the one from the request.
				d.AddParameter("@ReportKey", reportKey)
				d.AddParameter("@MyKeys", parms("visibleTo"))
				d.ExecNonQuery("spRptSecurityGroupInsert")

				' Reloads the lists the client shows, chosen by reportType, then the security
				' groups of this report.
				If reportType = 0 Then
					getCustomReports()
					getReportGroups()
				Else
					getListings()
					getReportSecurityGroups()
				End If
				getRptSecurityGroups(reportKey)
				setEndTime()
			End If
			Return response
		End Function

		' ---------------------------------------------------------------------
		' Delete custom report
		' ---------------------------------------------------------------------
		Function deleteListing(ByVal request As ASObject) As ASObject
			If initRequest(request, True) Then
				reportKey = parms("reportKey")
				Dim reportType As Integer = CInt(u.OverrideBlank(parms("reportType"), 0))
				d.RemoveParameters()
				d.AddParameter("@ReportKey", reportKey)
				' As in saveListing, only a negative return value ends the method early, and the
				' lists are refreshed in the same way.
				d.ExecNonQuery("sptReportDelete")
				If d.ErrorCount = 0 Then
					If d.ReturnValue < 0 Then
						appendError("The layout could not be deleted")
						Return response
					End If
				End If
				If reportType = 0 Then
					getCustomReports()
					getReportGroups()
				Else
					getListings()
				End If
				getRptSecurityGroups(reportKey)
				setEndTime()
			End If
			Return response
		End Function

		''' <summary>
		''' Checks the direct element children of the fields and groups definitions, skipping a
		''' definition that is Nothing. It returns the first problem as a message, or an empty
		''' string when none is found.
		''' </summary>
		Private Function savedFormulaError(ByVal fields As XmlNode, ByVal groups As XmlNode) As String
			For Each def As XmlNode In {fields, groups}
				If def Is Nothing Then Continue For
				For Each xNode As XmlNode In def.ChildNodes
					If xNode.NodeType <> XmlNodeType.Element Then Continue For
					Dim xele As XmlElement = CType(xNode, XmlElement)
					Dim fname As String = u.OverrideBlank(u.XMLGetAttrValue(xele, "name"))
					Dim isFormula As String = u.OverrideBlank(u.XMLGetAttrValue(xele, "calculated")).Trim()
					' A blank or "0" calculated attribute means a plain field. Any other value
					' sends the description text to ReportFormulaError, and a non-empty result
					' rejects the field.
					If isFormula.Length > 0 AndAlso isFormula <> "0" Then
						Dim error1 As String = u.ReportFormulaError(u.XMLGetNodeValue(xele, "description"))
						If error1.Length > 0 Then
							Return "The calculated field """ & fname & """ uses """ & error1 & """, which a report formula cannot use."
						End If
					End If
					' This name check applies to every element, calculated or not.
					If fname.Contains("[") OrElse fname.Contains("]") Then
						Return "The field name """ & fname & """ cannot contain [ or ]."
					End If
				Next
			Next
			Return ""
		End Function

		' ---------------------------------------------------------------------
		' Run a listing
		' ---------------------------------------------------------------------
		Function runListing(ByVal request As ASObject) As ASObject
			Dim currRptSecXML As New XmlDocument
			Dim userProjectsXML As String = ""
			Dim userCompaniesXML As String = ""
			Dim userCompaniesGLEntity As String = ""

			If initRequest(request, True) Then
				' Keeps one connection open for the whole run so the '#' temporary tables created
				' below stay visible until they are dropped. The early error return turns
				' auto-close back on.
				d.AutoCloseConnection = False
				s.Load("user", userKey)
				reportKey = parms("reportKey")
				reportID = parms("reportID")
				exportType = parms("exportType")

				' The report object is created before any query only when an export type above 0
				' is requested.
				If exportType > 0 Then
					createRpt()
				End If

				d.RemoveParameters()
				Dim drPref As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & companyKey)
				If Not drPref Is Nothing Then
					' The Customizations text is lowercased and then searched for substrings, so
					' "NewCF" anywhere in it turns on useNewCF.
					Dim cust As String = LCase(u.OverrideNull(drPref("Customizations"), ""))
					'new company financial entity to replace all company tables in reports
					If InStr(cust, "newcf", CompareMethod.Binary) > 0 Then
						useNewCF = True
					End If
					If InStr(cust, "dmaunited", CompareMethod.Binary) > 0 Then
						customDMAUnited = True
					End If
				End If

				restrictWhereClause = parms("restrictWhereClause")
				rptOptions = parms("options")
				Dim currConditions As XmlDocument = parms("currConditions")
				rptConditions = currConditions.DocumentElement()

				rptDef = parms("currentReport")
				rptFields = rptDef.DocumentElement.SelectSingleNode("fields")
				rptGroups = rptDef.DocumentElement.SelectSingleNode("groups")
				rptConditionDef = rptDef.DocumentElement.SelectSingleNode("conditions")
				' A forbidden formula or a bracketed field name stops the run before any schema or
				' SQL work. The message is HTML-encoded because it contains user-entered names.
				Dim err0 As String = savedFormulaError(rptFields, rptGroups)
				If err0.Length > 0 Then
					appendError(HttpUtility.HtmlEncode(err0))
					d.AutoCloseConnection = True
					Return response
				End If

				rptView = parms("currentView")
				rptViewName = u.XMLGetAttrValue(rptView.DocumentElement, "Name")
				Dim hideFlds As String = u.XMLGetAttrValue(rptView.DocumentElement, "HideFields")
				' Split never returns Nothing. An empty HideFields attribute yields an array with
				' one empty string.
				rptHideFields = hideFlds.Split(","c)

				' Blank values fall back to culture 1033 and time zone index 35.
				culture = u.OverrideBlank(parms("culture"), 1033)
				timeZoneIndex = u.OverrideBlank(parms("timeZoneIndex"), 35)
				rptAdvancedOptions = parms("advancedOptions")

				Dim restrictToGLComp As Boolean = s.RestrictToGLCompany
				If (restrictToGLComp) Then
					userCompaniesGLEntity = u.XMLGetAttrValue(rptView.DocumentElement, "AllowNullGLCompany")
					userCompaniesXML = u.XMLGetAttrValue(rptView.DocumentElement, "GLCompanyAccessEntity")
					userCompaniesXML = getRestrictGLCompanyWhereClause(hideFlds, userCompaniesGLEntity, userCompaniesXML)
					' When the session restricts users to GL companies, the clause built from the
					' view's attributes is appended to restrictWhereClause as is.
					restrictWhereClause += userCompaniesXML
				End If

				' The assignment limit applies only when all of these hold: the request carries
				' the flag, the view is project data, the user lacks prjAccessAny, and the flag is
				' true.
				If parms.Contains("customReportAssignedProjectOnly") Then
					'Restrict by assignment if view is project based, project data model and user restricted by assignments.
					If u.OverrideBlank(u.XMLGetAttrValue(rptView.DocumentElement, "ProjectData"), False, "") Then
						If Not s.Right("prjAccessAny") Then
							If u.OverrideBlank(parms("customReportAssignedProjectOnly"), False, "") Then
								' " AND " is added only when a clause already exists, so an empty
								' clause does not start with AND.
								If restrictWhereClause.Length > 0 Then
									restrictWhereClause += " AND "
								End If

								restrictWhereClause += " ProjectKey IN (SELECT ProjectKey FROM tAssignment (nolock) Where UserKey = " & userKey.ToString & ")"
							End If
						End If
					End If
				End If

				' With CFLabel "Prj" the prefix is "CF_Prj_", and with no label it is "CF_". Sets
				' 2 and 3 have no such check, so an empty label there gives "CF__".
				If Len(u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel")) > 0 Then
					cfPrefix1 = "CF_" & u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel") & "_"
				Else
					cfPrefix1 = "CF_"
				End If
				cfRootTable1 = u.XMLGetAttrValue(rptView.DocumentElement, "RootTable")
				' Set 1 reads both key fields from the same CFKeyField attribute. Sets 2 and 3
				' read their root keys from RootTableCFKey2 and RootTableCFKey3.
				cfRootKeyField1 = u.XMLGetAttrValue(rptView.DocumentElement, "CFKeyField")
				cfKeyField1 = u.XMLGetAttrValue(rptView.DocumentElement, "CFKeyField")
				cfEntity1 = u.XMLGetAttrValue(rptView.DocumentElement, "Entity")
				cfLabel1 = u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel")
				cfPrefix2 = "CF_" & u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel2") & "_"
				cfRootTable2 = u.XMLGetAttrValue(rptView.DocumentElement, "RootTable2")
				cfRootKeyField2 = u.XMLGetAttrValue(rptView.DocumentElement, "RootTableCFKey2")
				cfKeyField2 = u.XMLGetAttrValue(rptView.DocumentElement, "CFKeyField2")
				cfEntity2 = u.XMLGetAttrValue(rptView.DocumentElement, "Entity2")
				cfLabel2 = u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel2")
				cfPrefix3 = "CF_" & u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel3") & "_"
				cfRootTable3 = u.XMLGetAttrValue(rptView.DocumentElement, "RootTable3")
				cfRootKeyField3 = u.XMLGetAttrValue(rptView.DocumentElement, "RootTableCFKey3")
				cfKeyField3 = u.XMLGetAttrValue(rptView.DocumentElement, "CFKeyField3")
				cfEntity3 = u.XMLGetAttrValue(rptView.DocumentElement, "Entity3")
				cfLabel3 = u.XMLGetAttrValue(rptView.DocumentElement, "CFLabel3")
				useTimelineFields = u.OverrideBlank(u.XMLGetAttrValue(rptView.DocumentElement, "TimelineFields"), False, "")

				' The schema and custom fields are loaded before the builders run, because the
				' builders follow them.
				getSchema(rptViewName)

				getCustomFields(True)

				' Conditions are saved under the same reportID-plus-filter key that saveListing
				' uses for the last-run record. This is skipped when the conditions root is
				' "customReport".
				If rptConditions.Name <> "customReport" Then
					saveConditions(kListings, reportID & u.OverrideBlank(parms("reportFilter"), ""), reportKey)
				End If

				buildListingSelect()
				' An empty select list records an error but the other clauses are still built. The
				' errorsExist check below then blocks the query.
				If sqlSelect.Length = 0 Then
					appendError("You must select at least one column to display")
				End If
				buildListingWhere()
				buildListingFrom()
				buildListingGroupBy()
				buildListingOrderBy()
				' The legacy custom-field tables are created after the builders, each only when
				' its flag is set, and only when newcf is off.
				If Not useNewCF Then
					If useCF1 Then
						createListingCFTable1()
					End If
					If useCF2 Then
						createListingCFTable2()
					End If
					If useCF3 Then
						createListingCFTable3()
					End If
				End If
				If useTimelineFields Then
					createListingTLTable()
				End If

				' Selecting data, updating the run statistics and dropping the temporary tables
				' all happen only when no error was recorded during setup.
				If Not errorsExist Then
					selectListingData()
					updateReportStats(reportKey)
					dropListingTempTables()
				End If

				setEndTime()
			End If
			Return response
		End Function


	End Class
End Namespace
