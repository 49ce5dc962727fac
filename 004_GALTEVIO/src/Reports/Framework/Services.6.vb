' Handles the dynamic-report requests of a remoting service: loading a user's saved report
' conditions, saving and deleting report definitions, and running a report. Running a report
' rewrites the formulas in the request's field and group XML, then hands control to a report class
' created by name, and finally fills calculated and custom columns. Each public entry first calls
' initRequest and returns the shared response early if that fails. Results and errors go into the
' shared response and data collections, and setEndTime is called on the normal path. Class-level
' state such as parms, d, reportKey, rptFields, rptAllFields, rptCalcTrans and CF_Entities carries
' values from runDynamicReport into its helpers, so those helpers expect runDynamicReport to have
' filled that state first.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.HttpUtility
Imports System.Runtime.Remoting
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Reports.Framework
    Partial Public Class Services
        Inherits RemoteObjectHandler

#Region "Class Level Properties"
#End Region
#Region "Constants"
#End Region
#Region "Helper functions"

        '
        ' Helper function to create custom field definitions
        '
        Private Function getCustomFieldDef(fieldDefRow As DataRowView,
          Optional cfLabel As String = "",
          Optional addToViewFields As Boolean = False) As Hashtable
            ' Builds one custom-field definition from a definition row. The label is folded into
            ' both name and caption: with cfLabel "Contact" and FieldName "Region" the name is
            ' "CF_Contact_Region" and the label is "<Caption> (Contact)". With an empty cfLabel
            ' they are "CF_Region" and the bare caption.
            Dim CF_FieldDefs As New Hashtable
            CF_FieldDefs.Add("name", "CF_" & IIf(cfLabel.Length > 0, cfLabel & "_", "") & fieldDefRow("FieldName"))
            CF_FieldDefs.Add("label", fieldDefRow("Caption") & IIf(cfLabel.Length > 0, " (" & cfLabel & ")", ""))
            CF_FieldDefs.Add("fieldName", fieldDefRow("FieldName"))
            CF_FieldDefs.Add("valueList", fieldDefRow("ValueList"))
            CF_FieldDefs.Add("entity", fieldDefRow("AssociatedEntity"))

            'CustomFields Enhancement 
            If (fieldDefRow("DisplayType") = 10) Then
                ' Only DisplayType 10 sets the multiCheckBox flag to 1; every other display type
                ' stores 0.
                CF_FieldDefs.Add("multiCheckBox", 1) '1 = true
            Else
                CF_FieldDefs.Add("multiCheckBox", 0) '0 = false
            End If
            ' DisplayType values outside 1-7, 9 and 10 (8, for example) match no case, so no
            ' "type" entry is added and CF_FieldDefs("type") reads as Nothing afterwards.
            Select Case fieldDefRow("DisplayType")
                Case 1, 2
                    CF_FieldDefs.Add("type", "numeric")
                Case 3
                    CF_FieldDefs.Add("type", "date")
                Case 4, 5, 6, 7, 9, 10
                    CF_FieldDefs.Add("type", "string")
            End Select
            ' This must come after the type is chosen, because the generated name is registered in
            ' schemaObj together with that type.
            If addToViewFields Then
                schemaObj.Add(CF_FieldDefs("name"), CF_FieldDefs("type"))
            End If
            CF_FieldDefs.Add("required", fieldDefRow("Required"))
            Return CF_FieldDefs
        End Function

#End Region
#Region "Subroutines called by action"

        ''' <summary>
        ''' Drops the temp tables used by a listing run, following the same flags that decided
        ''' whether they were used. A failed #tl drop is ignored and the cf tables are still tried.
        ''' A failed drop of any cf table ends the sub, so later cf tables are not attempted. When
        ''' useNewCF is set, none of the cf tables are touched.
        ''' </summary>
        Private Sub dropListingTempTables()
            If useTimelineFields Then
                Try
                    d.ExecNonQuery(CommandType.Text, "drop table #tl", True)
                Catch ex2 As Exception
                End Try
            End If
            If Not useNewCF Then
                If useCF1 Then
                    Try
                        d.ExecNonQuery(CommandType.Text, "drop table #cf1", True)
                    Catch ex2 As Exception
                        Exit Sub
                    End Try
                End If
                If useCF2 Then
                    Try
                        d.ExecNonQuery(CommandType.Text, "drop table #cf2", True)
                    Catch ex2 As Exception
                        Exit Sub
                    End Try
                End If
                If useCF3 Then
                    Try
                        d.ExecNonQuery(CommandType.Text, "drop table #cf3", True)
                    Catch ex2 As Exception
                        Exit Sub
                    End Try
                End If
            End If
        End Sub

#Region "Report Execution"

#Region "Add Field Helper"

#End Region

        ''' <summary>
        ''' Loads the user's stored dynamic-report entity, keyed by the request's userKey, and
        ''' returns its whole XML as a string under "userConditions".
        ''' </summary>
        Public Function initDynamicReport(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim xmlFieldDefs As XmlDocument = s.LoadEntity(kDynamicReports, parms("userKey"))
            data.Add("userConditions", xmlFieldDefs.OuterXml)
            Me.setEndTime()
            Return response
        End Function

#End Region
#Region "Misc Running stuff"

        ''' <summary>
        ''' Records reportKey as the LastRun attribute of the child element named reportID in the
        ''' user's listings entity, then saves the entity back. reportID is used as an XPath in
        ''' SelectSingleNode, so it must be a valid element name. When the element is missing it is
        ''' created first, and the default reportKey writes "0".
        ''' </summary>
        Private Sub saveListingLastRun(reportID As String, Optional reportKey As Long = 0)
            Dim xmlListing As XmlDocument = s.LoadEntity(kListings, userKey)
            Dim xmlListingNode As XmlNode = xmlListing.DocumentElement.SelectSingleNode(reportID)
            If IsNothing(xmlListingNode) Then
                xmlListingNode = u.XMLAppendChild(xmlListing, xmlListing.DocumentElement, reportID, "", False)
            End If
            u.XMLSetAttrValue(xmlListing, xmlListingNode, "LastRun", reportKey.ToString)
            s.SaveEntity(kListings, userKey, xmlListing)
        End Sub
#End Region
#Region "Save and Delete Dynamic Report"
        ''' <summary>
        ''' Saves a report definition. A negative reportKey means a new report, which is inserted
        ''' and given its identity key; any other key updates the existing row. Either way, the
        ''' visibleTo security keys are then written and the report's security groups are returned.
        ''' A new report also refreshes the report list.
        ''' </summary>
        Public Function saveDynamicReport(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim newRpt As Boolean = False
            reportKey = parms("reportKey")
            reportID = parms("reportID")
            'new report
            If reportKey < 0 Then
                newRpt = True
                ' d is shared across calls, so its parameter list is cleared before each stored
                ' procedure gets its own parameters.
                d.RemoveParameters(False)
                d.AddParameter("@Name", parms("name"), 0, 0)
                d.AddParameter("@ReportType", parms("reportType"), 0, 0)
                d.AddParameter("@FieldDefinition", parms("fields"), 0, 0)
                d.AddParameter("@Private", parms("privateReport"), 0, 0)
                d.AddParameter("@UserKey", parms("userKey"), 0, 0)
                d.AddParameter("@CompanyKey", parms("companyKey"), 0, 0)
                d.AddParameter("@ReportHeading1", parms("reportHeading1"), 0, 0)
                d.AddParameter("@ReportHeading1Align", parms("reportHeading1Align"), 0, 0)
                d.AddParameter("@ReportHeading2", parms("reportHeading2"), 0, 0)
                d.AddParameter("@ReportHeading2Align", parms("reportHeading2Align"), 0, 0)
                d.AddParameter("@Orientation", parms("orientation"), 0, 0)
                d.AddParameter("@GroupBy", parms("groupBy"), 0, 0)
                d.AddParameter("@ShowConditions", parms("showConditions"), 0, 0)
                d.AddParameter("@ReportID", reportID, 0, 0)
                d.AddParameter("@GroupByDefinition", parms("groups"), 0, 0)
                d.AddParameter("@LockedColumns", parms("lockedColumns"), 0, 0)
                d.AddParameter("@DefaultReportKey", DBNull.Value, 0, 0)
                d.AddParameter("@AutoExpandGroups", parms("autoExpandGroups"), 0, 0)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptReportDynamicInsert")
                ' In the insert branch a database error (ErrorCount > 0) returns at once, and a
                ' negative return value adds a user-facing error before returning.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        Me.appendError("Report definition could not be saved", "row", "", "")
                        Return response
                    End If
                    ' The identity replaces the negative placeholder key. For example, -1 comes in
                    ' and the new identity is returned, so both data("reportKey") and the
                    ' security-group insert use the real key.
                    reportKey = d.GetIdentity("@oIdentity")
                Else
                    Return response
                End If
            Else
                d.RemoveParameters(False)
                d.AddParameter("@ReportKey", reportKey, 0, 0)
                d.AddParameter("@Name", parms("name"), 0, 0)
                d.AddParameter("@FieldDefinition", parms("fields"), 0, 0)
                d.AddParameter("@Private", parms("privateReport"), 0, 0)
                d.AddParameter("@UserKey", parms("userKey"), 0, 0)
                d.AddParameter("@ReportHeading1", parms("reportHeading1"), 0, 0)
                d.AddParameter("@ReportHeading1Align", parms("reportHeading1Align"), 0, 0)
                d.AddParameter("@ReportHeading2", parms("reportHeading2"), 0, 0)
                d.AddParameter("@ReportHeading2Align", parms("reportHeading2Align"), 0, 0)
                d.AddParameter("@Orientation", parms("orientation"), 0, 0)
                d.AddParameter("@GroupBy", parms("groupBy"), 0, 0)
                d.AddParameter("@ShowConditions", parms("showConditions"), 0, 0)
                d.AddParameter("@GroupByDefinition", parms("groups"), 0, 0)
                d.AddParameter("@LockedColumns", parms("lockedColumns"), 0, 0)
                d.AddParameter("@AutoExpandGroups", parms("autoExpandGroups"), 0, 0)
                d.ExecNonQuery("sptReportDynamicUpdate")
                ' Unlike the insert branch, a nonzero ErrorCount here does not return; execution
                ' carries on to the security-group step.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        Me.appendError("Report definition could not be updated", "row", "", "")
                        Return response
                    End If
                End If
            End If
            data.Add("reportKey", reportKey)
            d.RemoveParameters(False)
            d.AddParameter("@ReportKey", reportKey, 0, 0)
            d.AddParameter("@MyKeys", parms("visibleTo"), 0, 0)
            ' The result of the security-group insert is not checked; the response is built the
            ' same way whatever it returns.
            d.ExecNonQuery("spRptSecurityGroupInsert")
            If newRpt Then
                Me.getDynamicReports()
            End If
            Me.getRptSecurityGroups(reportKey)
            Me.setEndTime()
            Return response
        End Function
        ''' <summary>
        ''' Deletes a report by key, then refreshes the report list and the security groups for that
        ''' key, so the client gets the updated state in one response.
        ''' </summary>
        Public Function deleteDynamicReport(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            reportKey = parms("reportKey")
            reportID = parms("reportID")
            d.RemoveParameters(False)

            d.AddParameter("@ReportKey", reportKey, 0, 0)
            d.ExecNonQuery("sptReportDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Me.appendError("The report could not be deleted", "row", "", "")
                    Return response
                End If
            End If
            Me.getDynamicReports()
            Me.getRptSecurityGroups(reportKey)
            Me.setEndTime()
            Return response
        End Function
#End Region
#Region "Run Dynamic Report"

        ''' <summary>
        ''' Runs a dynamic report in a fixed order. It validates saved formulas, applies defaults,
        ''' saves conditions, rewrites calculated-field formulas, runs the report class, then
        ''' computes calculated and custom columns before selecting data and dropping the temp
        ''' table. A caller may pass rptOH to supply the report object instead of having it created
        ''' by name.
        ''' </summary>
        Public Function runDynamicReport(request As ASObject, Optional rptOH As ObjectHandle = Nothing) As ASObject
            If Not initRequest(request, True, False) Then Return response
            isDynamicReport = True
            reportKey = parms("reportKey")
            reportID = parms("reportID")
            exportType = parms("exportType")
            If exportType > 0 Then createRpt()
            restrictWhereClause = parms("restrictWhereClause")
            rptOptions = parms("options")
            Dim xmlReport As XmlDocument = parms("currConditions")
            rptConditions = xmlReport.DocumentElement
            xmlReport = parms("currentReport")
            rptFields = xmlReport.SelectSingleNode("report/fields")
            rptGroups = xmlReport.SelectSingleNode("report/groups")
            ' Formulas are checked before anything is saved. A non-empty message is HTML-encoded
            ' into the error list and the run stops.
            Dim formulaError As String = savedFormulaError(rptFields, rptGroups)
            If formulaError.Length > 0 Then
                Me.appendError(HtmlEncode(formulaError), "row", "", "")
                Return response
            End If
            xmlReport = parms("defaultFields")
            rptAllFields = xmlReport.SelectSingleNode("defaultFields/fields")
            ' When the request leaves culture or timeZoneIndex blank, fixed default values are
            ' used.
            culture = u.OverrideBlank(parms("culture"), 1033L, "")
            timeZoneIndex = u.OverrideBlank(parms("timeZoneIndex"), 35L, "")
            rptAdvancedOptions = parms("advancedOptions")
            ' Conditions are saved before the saveConditionsOnly check, so they are stored whether
            ' or not the report actually runs.
            saveConditions(kDynamicReports, reportID, reportKey)
            If u.OverrideBlank(parms("saveConditionsOnly"), False, "") Then Return setResponse()

            Dim nd As XmlNode
            ' Only the first field named CF_CustomFields is used (Exit For). Its three
            ' entity/label attribute pairs are stored as "entity|label" strings, for example
            ' "Orders|Main" for cfEntity1 "Orders" and cfLabel1 "Main".
            For Each nd In rptAllFields.SelectNodes("field")
                If u.XMLGetAttrValue(nd, "name") = "CF_CustomFields" Then
                    Dynamic_EntityFlds.Add("cfEntity1", u.XMLGetAttrValue(nd, "cfEntity1") & "|" & u.XMLGetAttrValue(nd, "cfLabel1"))
                    Dynamic_EntityFlds.Add("cfEntity2", u.XMLGetAttrValue(nd, "cfEntity2") & "|" & u.XMLGetAttrValue(nd, "cfLabel2"))
                    Dynamic_EntityFlds.Add("cfEntity3", u.XMLGetAttrValue(nd, "cfEntity3") & "|" & u.XMLGetAttrValue(nd, "cfLabel3"))
                    Exit For
                End If
            Next

            ' The current report document is re-read so formula edits are made on it, and
            ' rptFields is then selected again from that edited document.
            xmlReport = parms("currentReport")
            Dim fld As XmlNode
            Dim formula As String
            ' Custom fields are marked 0 in CF_Entities. Calculated fields have their
            ' column-heading references rewritten to field names, and rptCalcTrans keeps the map
            ' from heading to name for the later formula rename.
            For Each fld In rptFields.SelectNodes("field")
                If Microsoft.VisualBasic.Left(u.XMLGetAttrValue(fld, "name"), 3) = "CF_" Then
                    CF_Entities.Add(u.XMLGetAttrValue(fld, "name"), 0)
                ElseIf u.XMLGetAttrValue(fld, "calculated") = "1" Then
                    formula = replaceCalcFields(u.XMLGetNodeValue(fld, "description", Nothing))
                    u.XMLSetNodeValue(xmlReport, fld, "description", formula, False)
                    rptCalcTrans.Add(u.XMLGetAttrValue(fld, "columnHeading"), u.XMLGetAttrValue(fld, "name"))
                End If
            Next
            rptFields = xmlReport.SelectSingleNode("report/fields")

            ' A custom field used as a group is marked 1, overwriting a 0 set by the field loop.
            ' Calculated groups assign through the indexer, so a heading already mapped by a field
            ' is replaced rather than added twice.
            For Each fld In rptGroups.SelectNodes("group")
                If Microsoft.VisualBasic.Left(u.XMLGetAttrValue(fld, "name"), 3) = "CF_" Then
                    If CF_Entities.ContainsKey(u.XMLGetAttrValue(fld, "name")) Then
                        CF_Entities(u.XMLGetAttrValue(fld, "name")) = 1
                    Else
                        CF_Entities.Add(u.XMLGetAttrValue(fld, "name"), 1)
                    End If
                ElseIf u.XMLGetAttrValue(fld, "calculated") = "1" Then
                    formula = replaceCalcFields(u.XMLGetNodeValue(fld, "description", Nothing))
                    u.XMLSetNodeValue(xmlReport, fld, "description", formula, False)
                    rptCalcTrans(u.XMLGetAttrValue(fld, "columnHeading")) = u.XMLGetAttrValue(fld, "name")
                End If
            Next
            rptGroups = xmlReport.SelectSingleNode("report/groups")

            ' Activator.CreateInstance takes an assembly name and a type name and returns an
            ' ObjectHandle. With reportID "Sales" the type is
            ' "GALTEVIO.Reports.DynamicReports.Sales" in the WJRpt assembly, and Unwrap yields the
            ' instance.
            If rptOH Is Nothing Then rptOH = Activator.CreateInstance("WJRpt", "GALTEVIO.Reports.DynamicReports." & reportID)
            rptExec = rptOH.Unwrap()
            With rptExec
                .run(Me, d)
            End With
            ' Calculated columns are updated in #tRpt only after the report class has run, fields
            ' before groups, and all before selectDynamicData and dropDynamicTempTable.
            condDisplay.Append(dynamicConditions)
            updateDynamicCalculatedFields(rptFields, "field")
            updateDynamicCalculatedFields(rptGroups, "group")
            updateDynamicCustomFields()
            selectDynamicData()
            dropDynamicTempTable()
            Me.setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Replaces each bracketed column heading in a formula with that column's field name from
        ''' rptAllFields. Splitting on "[" gives pieces whose text before "]" is a candidate
        ''' heading. For example, "[Total Cost]*2", where a field has columnHeading "Total Cost" and
        ''' name "TotCost", becomes "[TotCost]*2". Headings with no match stay unchanged, and
        ''' Replace changes every occurrence of a matched heading.
        ''' </summary>
        Private Function replaceCalcFields(formula As String) As String

            Dim args() As String = formula.Split("[")
            Dim strName As String
            Dim strNameTrim As String
            Dim pos As Integer
            Dim i As Integer
            For i = 0 To args.Length - 1
                strName = args(i)
                If strName.Length > 0 Then
                    pos = InStr(strName, "]")
                    If pos > 0 Then
                        strNameTrim = Microsoft.VisualBasic.Left(strName, pos - 1)
                        Dim nd As XmlNode
                        For Each nd In rptAllFields.SelectNodes("field")
                            If u.XMLGetAttrValue(nd, "columnHeading") = strNameTrim Then
                                formula = formula.Replace("[" & strNameTrim & "]", "[" & u.XMLGetAttrValue(nd, "name") & "]")
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next
            replaceCalcFields = formula
        End Function
#End Region
#Region "Custom Reports"

#End Region
#End Region
#Region "helper Functions"
        ''' <summary>
        ''' Increments the report's run count, treating NULL as 0, and stamps DateLastRun with the
        ''' server time. Any exception is only printed to debug output, so a failure here does not
        ''' affect the response.
        ''' </summary>
        Private Sub updateReportStats(Reportkey As Long)
            Dim sql As New StringBuilder
            Try
                sql.Append("UPDATE tReport SET RunCnt = ISNULL(RunCnt, 0) + 1, DateLastRun = GETDATE() WHERE ReportKey = '" & Reportkey & "'")
                d.ExecNonQuery(CommandType.Text, sql.ToString, True)
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Fills each calculated column of #tRpt with one UPDATE per node. It first renames
        ''' headings to field names through rptCalcTrans, then rejects formulas for which
        ''' ReportFormulaError returns a term. Any failure becomes a "calcWarnings" entry, with line
        ''' breaks flattened to spaces, and the remaining nodes are still processed.
        ''' </summary>
        Private Sub updateDynamicCalculatedFields(dynamicFields As XmlNode, nodeName As String)
            ' The warnings list is created only once per response, so the field pass and the group
            ' pass add to the same list.
            If Not response.ContainsKey("calcWarnings") Then response.Item("calcWarnings") = New ArrayList
            d.RemoveParameters(False)
            Dim nd As XmlNode
            Dim sql As String
            For Each nd In dynamicFields.SelectNodes(nodeName)
                If u.OverrideBlank(u.XMLGetAttrValue(nd, "calculated"), "0") = "1" Then
                    Try
                        'isolate the total formula from the filter formula, they're processed separately (after the orginal totals were calculated)
                        Dim formula As String = u.ReportFormulaRename(u.OverrideBlank(u.XMLGetNodeValue(nd, "description", Nothing)), rptCalcTrans)
                        Dim formulaError As String = u.ReportFormulaError(formula)
                        If formulaError.Length > 0 Then Throw New Exception("The formula uses """ & formulaError & """, which a report formula cannot use.")
                        ' The "#" to "'" swap is applied to the name-and-formula part before the
                        ' "update #tRpt set [" prefix is attached, so the table name is left
                        ' intact. For example, name "Stage" with formula "#Open#" becomes "update
                        ' #tRpt set [Stage] = 'Open'".
                        sql = u.OverrideBlank(u.XMLGetAttrValue(nd, "name")) & "] = " & formula
                        sql = "update #tRpt set [" & sql.Replace("#", "'")
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Catch ex As Exception
                        response("calcWarnings").Add("There was an error calculating '" & u.XMLGetAttrValue(nd, "displayHeading") & "'. " & ex.Message.Replace(Environment.NewLine, " "))
                    End Try
                End If
            Next
        End Sub
#End Region
    End Class
End Namespace
