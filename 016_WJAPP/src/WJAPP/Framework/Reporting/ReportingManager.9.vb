' Builds the field list, special-field map, security groups and API key that a report editor needs
' for one report. loadReportEdit checks rights by report type and then looks up the report's view
' node. It gathers fields from either the view's table columns or the view's child nodes, then
' adds custom fields. Before calling getCustomFields it sets the class fields cfEntity1-3,
' cfLabel1-3 and useTimelineFields, because getCustomFields reads them and appends to the shared
' customFieldArr. getPlatCustomFields and getCustomFieldDefPlat read the same definitions but
' build a different object shape with labelField, values and children.
Imports GALTEVIO.Common.Data

Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.Reporting
    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Reads the "report" object from the request and writes its results into data before
        ''' returning setResponse. ReportType 1 is a listing built from table columns, and
        ''' ReportType 2 is custom SQL built from the view's child nodes.
        ''' </summary>
        Public Function loadReportEdit(ByVal request As ASObject) As ASObject
            'Get Report Records
            If Not initRequest(request, True, False) Then Return response
            Dim reportInfo As ASObject = parms.Item("report")
            ' The view is found by the node name "V" plus this key, so a ViewKey of 12 looks for
            ' node "V12".
            Dim viewKey As Long = u.OverrideBlank(reportInfo.Item("ViewKey"), 0L, "")
            Dim reportKey As String = u.OverrideBlank(reportInfo.Item("ReportID"))

            Dim isCustomSQL As Boolean = False
            If u.OverrideBlank(reportInfo.Item("ReportType"), 0L, "") = 2L Then isCustomSQL = True
            ' Each report type has its own right: type 1 needs admineditlisting and type 2 needs
            ' reportsdesign. These role checks run before the per-record access check on tReport.
            If Not hasRight("admineditlisting", True) And u.OverrideBlank(reportInfo.Item("ReportType"), 1L, "") = 1L Then
                Return setResponseAccessDenied()
            End If
            If Not hasRight("reportsdesign", True) And u.OverrideBlank(reportInfo.Item("ReportType"), 1L, "") = 2L Then
                Return setResponseAccessDenied()
            End If

            If Not checkAccess("tReport", CLng(reportInfo("ReportKey")), "", True, False, False) Then
                Return setResponseAccessDenied()
            End If

            ' Maps a name to a full field definition. Custom fields are stored here first and view
            ' child nodes after them, so a child whose nodeName equals a custom field name
            ' replaces that entry.
            Dim specFields As New ASObject

            'Get listing definition data
            rptView = findNode(views("children"), "V" & viewKey.ToString)
            ' When no view node matches, the response is returned without fields, specialFields,
            ' security groups or apiKey.
            If Not rptView Is Nothing Then
                Dim tableName As String = rptView("Name")
                Dim hideFields As String = "," & u.OverrideBlank(rptView("HideFields")) & ","

                data.Item("type") = rptView("Type")

                'Populate reportFields array
                Dim fieldArr As New ArrayList

                ' Listing reports take their fields from the view table's real columns. Custom SQL
                ' reports take them from the view's child nodes.
                If isCustomSQL = False Then
                    'Add columns from table
                    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "Select * from " & tableName & " (nolock) Where 1 = 2")
                    ' The condition 1 = 2 is never true, so the query returns the table's columns
                    ' with no rows, and only the schema is read.
                    For Each col As DataColumn In dt.Columns
                        If hideFields.IndexOf("," & col.ColumnName & ",") = -1 Then
                            Dim field As New ASObject
                            field("name") = col.ColumnName
                            field("label") = col.ColumnName
                            field("type") = col.DataType.Name
                            If field("type") = "DateTime" Then field("type") = "Date"
                            fieldArr.Add(field)
                        End If
                    Next
                Else
                    'Add columns from views children
                    For Each vChild As ASObject In rptView("children")
                        ' For custom SQL, the display name doubles as name and label, and the
                        ' underlying data field is kept separately in nameDynamic.
                        Dim field As New ASObject
                        field("name") = vChild("labelField")
                        field("nameDynamic") = vChild("dataField")
                        field("label") = vChild("labelField")
                        field("type") = vChild("columnType")

                        If field("type") = "DateTime" Then field("type") = "Date"
                        fieldArr.Add(field)
                    Next
                End If

                'get CF entities and labels form the view def
                cfEntity1 = u.OverrideBlank(rptView("Entity"))
                cfLabel1 = u.OverrideBlank(rptView("CFLabel"))
                cfEntity2 = u.OverrideBlank(rptView("Entity2"))
                cfLabel2 = u.OverrideBlank(rptView("CFLabel2"))
                cfEntity3 = u.OverrideBlank(rptView("Entity3"))
                cfLabel3 = u.OverrideBlank(rptView("CFLabel3"))

                useTimelineFields = u.OverrideBlank(rptView("TimelineFields"), False, "")

                ' Appends the custom-field definitions for up to three entities, plus timeline
                ' segments, to customFieldArr.
                getCustomFields()

                'Custom Fields
                For Each fld As ASObject In customFieldArr
                    ' Only name, type and label go into the field list, while the full definition,
                    ' including valueList and required, is kept in specFields under the same name.
                    Dim field As New ASObject
                    field("name") = fld("name")
                    field("type") = fld("type")
                    field("label") = fld("label")
                    fieldArr.Add(field)
                    specFields(fld("name")) = fld
                Next

                ' Sorting happens after the custom fields are appended, so they are ordered
                ' together with the table or view fields rather than placed at the end.
                fieldArr.Sort(New fieldNameComparer)
                data("fields") = fieldArr.ToArray

                ' View child nodes are keyed by nodeName. Because they come after the custom
                ' fields, they win on a name clash.
                For Each f As ASObject In rptView("children")
                    specFields(f("nodeName")) = f
                Next

                data("specialFields") = specFields

                ' Earlier parameters are cleared so sptReportGetGroups receives only the company
                ' and report keys. If ReportKey is blank, -1 is passed as the fallback.
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@ReportKey", u.OverrideBlank(reportInfo.Item("ReportKey"), -1L, ""), 0, 0)
                addTable(d.ExecuteDataTable("sptReportGetGroups"), "securityGroups", "")

                ' The client receives the ReportKey only in encrypted form under apiKey.
                data.Item("apiKey") = API.APIBase.Encrypt(CStr(reportInfo.Item("ReportKey")))

                ' Both the found and not-found paths end in setResponse. They differ only in what
                ' was written into data.
                Return setResponse()
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs the same field-definition query once for each non-empty entity slot, passing that
        ''' slot's label so fields from different entities get distinct names. If a query returns
        ''' Nothing, the whole method exits, so later slots and timeline fields are not added. If
        ''' any exception occurs, its message is recorded with appendError, and the entries already
        ''' appended stay in customFieldArr.
        ''' </summary>
        Private Sub getCustomFields()
            Try
                'Get the selected custom field entities
                If cfEntity1.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity1, 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    Dim theList As DataView = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        ' Definitions with DisplayType 8 are never offered as report fields.
                        If row.Item("DisplayType") <> 8 Then customFieldArr.Add(getCustomFieldDef(row, cfLabel1))
                    Next
                End If

                If cfEntity2.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity2, 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    Dim theList As DataView = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        If row.Item("DisplayType") <> 8 Then customFieldArr.Add(getCustomFieldDef(row, cfLabel2))
                    Next
                End If

                If cfEntity3.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity3, 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    Dim theList As DataView = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        If row.Item("DisplayType") <> 8 Then customFieldArr.Add(getCustomFieldDef(row, cfLabel3))
                    Next
                End If


                If useTimelineFields Then

                    d.RemoveParameters(False)
                    ' Each timeline segment becomes an html field named "TL " plus its segment
                    ' name, for example "TL Design". The company key is placed directly in the
                    ' query text.
                    Dim theList As DataView = d.ExecuteDataView(CommandType.Text, "SELECT *, 'TL ' + SegmentName AS FieldName FROM tTimelineSegment WHERE CompanyKey = " & companyKey.ToString)
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        Dim field As New ASObject
                        field.Add("name", row("FieldName"))
                        field.Add("label", row("FieldName"))
                        field.Add("fieldName", row("FieldName"))
                        field.Add("valueList", "")
                        field.Add("entity", "timeline")
                        field.Add("type", "html")
                        field.Add("required", 0)
                        customFieldArr.Add(field)
                    Next

                End If
            Catch ex As Exception
                ' The error is recorded rather than rethrown, so loadReportEdit still returns
                ' whatever fields were collected before the failure.
                appendError(ex.Message, "row", "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same three entity slots and the same skip rules as getCustomFields, but keeps
        ''' only definitions that have a non-null ValueList. It builds them with
        ''' getCustomFieldDefPlat and adds no timeline fields.
        ''' </summary>
        Private Sub getPlatCustomFields()
            Try
                'Get the selected custom field entities
                If cfEntity1.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity1, 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    Dim theList As DataView = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        If row.Item("DisplayType") <> 8 Then
                            If Not IsDBNull(row.Item("ValueList")) Then customFieldArr.Add(getCustomFieldDefPlat(row, cfLabel1))
                        End If
                    Next
                End If

                If cfEntity2.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity2, 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    Dim theList As DataView = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        If row.Item("DisplayType") <> 8 Then
                            If Not IsDBNull(row.Item("ValueList")) Then customFieldArr.Add(getCustomFieldDefPlat(row, cfLabel2))
                        End If
                    Next
                End If

                If cfEntity3.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity3, 0, 0)
                    d.AddParameter("@Active", 1, 0, 0)
                    Dim theList As DataView = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If theList Is Nothing Then Exit Sub

                    For Each row As DataRowView In theList
                        If row.Item("DisplayType") <> 8 Then
                            If Not IsDBNull(row.Item("ValueList")) Then customFieldArr.Add(getCustomFieldDefPlat(row, cfLabel3))
                        End If
                    Next
                End If

            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Builds the name as "CF_", then the label and "_" if a label is given, then FieldName.
        ''' With label "Contact" and FieldName "Region", the name is "CF_Contact_Region" and the
        ''' label is "Caption (Contact)". Without a label, the name is "CF_Region".
        ''' </summary>
        Private Function getCustomFieldDef(ByVal fieldDefRow As DataRowView, Optional ByVal cfLabel As String = "") As ASObject
            Dim field As New ASObject
            field.Add("name", "CF_" & IIf(cfLabel.Length > 0, cfLabel & "_", "") & fieldDefRow("FieldName"))
            field.Add("label", fieldDefRow("Caption") & IIf(cfLabel.Length > 0, " (" & cfLabel & ")", ""))
            field.Add("fieldName", fieldDefRow("FieldName"))
            field.Add("valueList", fieldDefRow("ValueList"))
            field.Add("entity", fieldDefRow("AssociatedEntity"))
            ' DisplayType 10 is the only type that sets multiCheckBox to 1. It is still mapped to
            ' "string" below.
            If fieldDefRow("DisplayType") = 10 Then
                field.Add("multiCheckBox", 1)
            Else
                field.Add("multiCheckBox", 0)
            End If
            ' DisplayType 1 and 2 map to numeric, 3 to date, and 4-7, 9 and 10 to string. Any
            ' other value, such as 8, gets no "type" key at all.
            Select Case fieldDefRow.Item("DisplayType")
                Case 1, 2
                    field.Add("type", "numeric")
                Case 3
                    field.Add("type", "date")
                Case 4, 5, 6, 7, 9, 10
                    field.Add("type", "string")
            End Select
            field.add("required", fieldDefRow("Required"))
            Return field
        End Function
        ''' <summary>
        ''' Uses the same naming rule as getCustomFieldDef but a different shape: the caption goes
        ''' to labelField, the value list goes to values, and children starts as an empty list.
        ''' </summary>
        Private Function getCustomFieldDefPlat(ByVal fieldDefRow As DataRowView, Optional ByVal cfLabel As String = "") As ASObject
            Dim field As New ASObject
            Dim children As New ArrayList
            field.Add("name", "CF_" & IIf(cfLabel.Length > 0, cfLabel & "_", "") & fieldDefRow("FieldName"))
            field.Add("labelField", fieldDefRow("Caption") & IIf(cfLabel.Length > 0, " (" & cfLabel & ")", ""))
            field.Add("fieldName", fieldDefRow("FieldName"))
            field.Add("values", fieldDefRow("ValueList"))
            field.Add("entity", fieldDefRow("AssociatedEntity"))
            field.Add("children", children)

            Return field
        End Function
    End Class
End Namespace
