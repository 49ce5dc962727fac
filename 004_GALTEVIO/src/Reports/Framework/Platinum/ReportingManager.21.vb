' Builds the data a report editor needs. loadReportEdit checks the caller's rights and access to
' the report and counts the schedules that use it. It then finds the report's view node and builds
' a field list, either from the columns of the view's query or from the view's child nodes. It
' appends custom and timeline fields, sorts the list, and attaches graph types, security groups,
' assigned users, an encrypted key and a customization flag. getCustomFields reads the cfDir slots
' and useTimelineFields that loadReportEdit sets just before calling it, and appends to
' customFieldArr. getPlatCustomFields runs the same lookup with a stricter row filter. Every query
' goes through d, whose parameters are cleared before each call.
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework
Imports System.Collections.SortedList
Imports System.Web

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits RemoteObjectHandler

#Region "loadReportEdit"
    ''' <summary>
    ''' Gives back three possible results: the response left by initRequest when it fails, an
    ''' access-denied response, or setResponse once the view is found. When no matching view node
    ''' exists it returns Nothing.
    ''' </summary>
    Public Function loadReportEdit(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject


        If Not initRequest(request, True, False) Then Return response

        Dim report As ASObject = parms.Item("report")

        ' A blank ReportType counts as 1. Type 1 needs admineditlisting, and every other type needs
        ' reportsdesign. Type 2 builds fields from the view nodes, and type 3 adds graph types.
        Dim tt As Integer = u.OverrideBlank(report.Item("ReportType"), 1, "")

        ' Only type 3 reports get the graphTypes list further down.
        Dim bGraph As Boolean = (tt = 3)

        ' A blank ViewKey becomes 0, so the view lookup below searches for the node name "V0".
        Dim viewKey As Long = u.OverrideBlank(report.Item("ViewKey"), 0, "")
        Dim ReportID As String = u.OverrideBlank(report.Item("ReportID"))


        Dim configureReport As Boolean = False
        ' This flag picks where the fields come from: type 2 takes them from the view's child
        ' nodes, and every other type reads the columns of the view's query.
        If tt = 2 Then configureReport = True

        ' And does not short-circuit, so both hasRight checks run for every type. For example, tt
        ' = 1 needs admineditlisting and tt = 3 needs reportsdesign.
        If Not hasRight("admineditlisting", True) And tt = 1 Then Return setResponseAccessDenied()
        If Not hasRight("reportsdesign", True) And tt <> 1 Then Return setResponseAccessDenied()


        If Not checkAccess("tReport", report("ReportKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

        ' Package setup runs when the "loaded" flag is not set, and it runs before preferences
        ' load and before views is read below.
        If Not loaded("loaded") Then packageSetup(data, u.OverrideBlank(parms.Item("session")), "dataexchange", u.OverrideBlank(parms.Item("prefs")), "", "")

        loadPreferences("")

        ' The schedule count is the number of rows the procedure returns, so three rows give 3. A
        ' ReportKey of 0 or less skips the query and stores 0.
        If report.Item("ReportKey") > 0 Then 'Also check schedule for the report here if any reference show warning or else will gets delete when you delete report
            Dim dt As DataTable

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ReportKey", u.OverrideBlank(report.Item("ReportKey"), -1, ""), 0, 0)
            d.AddParameter("@ViewKey", 0L, 0, 0)
            dt = d.ExecuteDataTable("sptCalendarScheduleReportGetCountList")
            ' A missing table and an empty table both give a count of 0.
            If dt Is Nothing Then
                data.Item("scheduleReportCount") = 0
            ElseIf dt.Rows.Count > 0 Then
                data.Item("scheduleReportCount") = dt.Rows.Count
            Else
                data.Item("scheduleReportCount") = 0
            End If

        Else
            data.Item("scheduleReportCount") = 0
        End If


        Dim specialFields As New ASObject
        ' The view node name is "V" followed by the key, so ViewKey 42 looks up "V42".
        rptView = findNode(views("children"), "V" & viewKey.ToString)


        If Not (rptView Is Nothing) Then


            ' The standard children are loaded first and the view's own children second. A view
            ' entry with the same nodeName therefore replaces the standard one.
            Dim o As ASObject = findNode(views("children"), "standard")

            Dim child As ASObject
            For Each child In o.Item("children")
                specialFields.Item(child.Item("nodeName")) = child
            Next

            For Each child In rptView.Item("children")

                specialFields.Item(child.Item("nodeName")) = child

            Next


            Dim ReportName As String, hideFields As String
            ReportName = rptView.Item("Name")
            ' The list is wrapped in commas so IndexOf matches whole names only. For example,
            ' "A,B" becomes ",A,B,", which matches column "A" through ",A," but does not match
            ' column "AB".
            hideFields = "," & u.OverrideBlank(rptView.Item("HideFields")) & ","

            data.Item("type") = rptView.Item("Type")

            Dim fields As New ArrayList

            If Not configureReport Then

                ' The Where 1 = 2 condition returns no rows, so the table carries only the column
                ' schema of the view named by the node.
                Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "Select * from " & ReportName & " (nolock) Where 1 = 2")

                For Each column As DataColumn In dt.Columns

                    If hideFields.IndexOf("," & column.ColumnName & ",") = -1 Then

                        Dim field As New ASObject

                        Dim mayAdd As Boolean = False
                        ' Spaces become underscores to match the nodeName keys, so the column "Due
                        ' Date" is looked up as "Due_Date".
                        Dim name As String = column.ColumnName.Replace(" ", "_")
                        ' The checks run in a fixed order: a right wins first, then a pref, then a
                        ' customization, and an entry with none of these is allowed. A column with
                        ' no entry at all is always added.
                        If Not specialFields.Item(name) Is Nothing Then
                            If u.OverrideBlank(specialFields.Item(name).Item("right"), "").Length > 0 Then
                                If hasRight(specialFields.Item(name).Item("right"), True) Then mayAdd = True
                            Else
                                If u.OverrideBlank(specialFields.Item(name).Item("pref"), "").Length > 0 Then
                                    mayAdd = u.OverrideNull(permissions.Pref.Item(specialFields.Item(name).Item("pref")), 0L) <> 0
                                    If mayAdd Then mayAdd = True
                                Else
                                    If u.OverrideBlank(specialFields.Item(name).Item("custom"), "").Length > 0 Then
                                        mayAdd = u.OverrideNull(hasCustomization(specialFields.Item(name).Item("custom")), 0L) <> 0
                                        If mayAdd Then mayAdd = True
                                    Else
                                        mayAdd = True
                                    End If
                                End If
                            End If
                        Else
                            mayAdd = True
                        End If

                        If mayAdd Then
                            field.Item("name") = column.ColumnName
                            field.Item("label") = column.ColumnName
                            ' Some CLR type names are mapped for the client: DateTime becomes
                            ' Date, Guid becomes String, and Double or Single becomes Decimal.
                            ' Other types keep their name, for example Int32.
                            field.Item("type") = column.DataType.Name
                            Select Case field.Item("type")
                                Case "DateTime"
                                    field.Item("type") = "Date"
                                Case "Guid"
                                    field.Item("type") = "String"
                                Case "Double", "Single"
                                    field.Item("type") = "Decimal"
                            End Select

                            ' A view child marked with columnType "color" overrides the type. Its
                            ' underscores are turned back into spaces for the comparison, so the
                            ' node "Status_Color" matches the column "Status Color".
                            For Each child In rptView.Item("children")
                                If child.Item("nodeName").Replace("_", " ") = field.Item("label") And child.Item("columnType") = "color" Then
                                    field.Item("type") = "color"
                                    Exit For
                                End If
                            Next

                            fields.Add(field)

                        End If

                    End If

                Next


            Else

                ' Here every view child becomes a candidate field. This branch checks right and
                ' pref but has no customization check.
                For Each child In rptView.Item("children")
                    Dim field As New ASObject

                    Dim mayAdd As Boolean = False

                    Dim labelField As String = child.Item("labelField").Replace(" ", "_")
                    If Not (specialFields.Item(labelField) Is Nothing) Then
                        If u.OverrideBlank(specialFields.Item(labelField).Item("right"), "").Length > 0 Then
                            If hasRight(specialFields.Item(labelField).Item("right"), True) Then mayAdd = True
                        Else
                            If u.OverrideBlank(specialFields.Item(labelField).Item("pref"), "").Length > 0 Then
                                mayAdd = u.OverrideNull(permissions.Pref.Item(specialFields.Item(labelField).Item("pref")), 0L) <> 0
                                If mayAdd Then mayAdd = True
                            Else
                                mayAdd = True
                            End If
                        End If
                    Else
                        mayAdd = True
                    End If

                    If mayAdd Then

                        ' The name and label both come from labelField, while nameDynamic keeps
                        ' the child's dataField.
                        field.Item("name") = child.Item("labelField")
                        field.Item("nameDynamic") = child.Item("dataField")
                        field.Item("label") = child.Item("labelField")

                        field.Item("type") = child.Item("columnType")
                        If field.Item("type") = "DateTime" Then field.Item("type") = "Date"

                        fields.Add(field)
                    End If


                Next

            End If

            ' The cfDir slots from 1 to MAX_CF are filled from the view's attributes through
            ' cfAttr. They must be set before getCustomFields runs, because it reads them.
            For i As Integer = 1 To MAX_CF
                cfDir(i).Entity = u.OverrideBlank(rptView.Item(cfAttr("Entity", i)))
                cfDir(i).Label = u.OverrideBlank(rptView.Item(cfAttr("CFLabel", i)))
                cfDir(i).FieldSetEntity = u.OverrideBlank(rptView.Item(cfAttr("CFFieldSetEntity", i)))
            Next

            ' A blank value counts as False. It has to be set before getCustomFields, which
            ' decides from it whether to add timeline segments.
            Me.useTimelineFields = u.OverrideBlank(Me.rptView.Item("TimelineFields"), False, "")
            getCustomFields()

            ' Custom fields skip the permission filtering above. Each one is also stored in
            ' specialFields under its name.
            For Each field As ASObject In customFieldArr
                Dim cf As New ASObject
                cf.Item("name") = field.Item("name")
                cf.Item("type") = field.Item("type")
                cf.Item("label") = field.Item("label")

                fields.Add(cf)

                specialFields.Item(field.Item("name")) = field
            Next

            ' The sort comes after every field has been added, so custom fields are mixed in with
            ' the column fields by fieldNameComparer.
            fields.Sort(New fieldNameComparer)

            data.Item("fields") = fields.ToArray

            ' Graph reports get four chart kinds, in this order: bar, line, pie and key metrics.
            If bGraph Then
                Dim views As New ArrayList
                Dim vrt As ASObject

                vrt = New ASObject
                vrt.Item("k") = GRAPH_TYPE_BAR
                views.Add(vrt)

                vrt = New ASObject
                vrt.Item("k") = GRAPH_TYPE_LINE
                views.Add(vrt)

                vrt = New ASObject
                vrt.Item("k") = GRAPH_TYPE_PIE
                views.Add(vrt)

                vrt = New ASObject
                vrt.Item("k") = GRAPH_TYPE_KEY_METRICS
                views.Add(vrt)

                data.Item("graphTypes") = views.ToArray

            End If

            data.Item("specialFields") = specialFields



            ' The parameters are cleared before each procedure call so the previous call's
            ' parameters do not carry over.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ReportKey", u.OverrideBlank(report.Item("ReportKey"), -1, ""), 0, 0)

            Me.addTable(d.ExecuteDataTable("sptReportGetGroups"), "securityGroups", "")
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@Entity", "tReport", 0, 0)
            d.AddParameter("@EntityKey", u.OverrideBlank(report.Item("ReportKey"), -1, ""), 0, 0)
            data.Add("securityUsers", d.ExecuteDataTable("sptSecurityAccessGetAssigned"))

            ' The client gets the ReportKey in encrypted form.
            data.Item("apiKey") = u.Encrypt(report.Item("ReportKey"), True, True, True)

            data.Item("dateOffsetCustomization") = hasCustomization("dateOffset")

            Return setResponse()

        End If

        ' This line is reached only when no view node matched the ViewKey.
        Return Nothing
    End Function

    ''' <summary>
    ''' For each cfDir slot that has an Entity, this loads the active field definitions and skips
    ''' rows whose DisplayType is 8. If a query returns Nothing, the whole method stops, including
    ''' the timeline step. Any exception is passed to appendError and swallowed, which can leave
    ''' customFieldArr partly filled.
    ''' </summary>
    Private Sub getCustomFields()

        Try
            Dim row As DataRowView
            For i As Integer = 1 To MAX_CF
                If cfDir(i).Entity.Length > 0 Then

                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfDir(i).Entity, 0, 0)
                    d.AddParameter("@AssociatedEntity2", cfDir(i).FieldSetEntity, 0, 0)

                    d.AddParameter("@Active", 1L, 0, 0)

                    Dim dv As DataView = d.ExecuteDataView("spCF_tFieldDefGetListReport")
                    If dv Is Nothing Then
                        Return
                    End If
                    For Each row In dv

                        If row("DisplayType") <> 8 Then
                            customFieldArr.Add(getCustomFieldDef(row, cfDir(i).Label))

                        End If

                    Next
                End If

            Next

            If useTimelineFields Then
                ' Lets see if there are timeline segments to add
                d.RemoveParameters(False)
                ' Each timeline segment becomes a date field named "TL " plus the segment name,
                ' for example "TL Kickoff". The company key is joined straight into the SQL text.
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "SELECT *, 'TL ' + SegmentName AS FieldName FROM tTimelineSegment WHERE CompanyKey = " & companyKey.ToString)
                If dv Is Nothing Then
                    Return
                End If

                For Each row In dv
                    Dim def As New ASObject
                    def.Add("name", row("FieldName"))
                    def.Add("label", row("FieldName"))
                    def.Add("fieldName", row("FieldName"))
                    def.Add("valueList", "")
                    def.Add("entity", "timeline")
                    def.Add("type", "date")
                    def.Add("required", 0)

                    customFieldArr.Add(def)

                Next
            End If

        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try


    End Sub
    ''' <summary>
    ''' Uses the same slot loop as getCustomFields but has no timeline step, and it builds each
    ''' entry with getCustomFieldDefPlat. A Nothing view stops the method, and exceptions are passed
    ''' to appendError.
    ''' </summary>
    Private Sub getPlatCustomFields()


        Try
            Dim row As DataRowView
            For i As Integer = 1 To MAX_CF
                If cfDir(i).Entity.Length > 0 Then

                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfDir(i).Entity, 0, 0)
                    d.AddParameter("@AssociatedEntity2", cfDir(i).FieldSetEntity, 0, 0)

                    d.AddParameter("@Active", 1L, 0, 0)

                    Dim dv As DataView = d.ExecuteDataView("spCF_tFieldDefGetListReport")
                    If dv Is Nothing Then
                        Return
                    End If
                    For Each row In dv

                        If row("DisplayType") <> 8 Then
                            ' Or does not short-circuit, so all three tests are evaluated. A row
                            ' is kept if it has a ValueList, or if its DisplayType is 1 or 5. For
                            ' example, a row with DisplayType 3 and a null ValueList is left out.
                            If Not IsDBNull(row("ValueList")) Or row("DisplayType") = 1 Or row("DisplayType") = 5 Then
                                customFieldArr.Add(getCustomFieldDefPlat(row, cfDir(i).Label))
                            End If
                        End If

                    Next
                End If

            Next

        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try


    End Sub

#End Region


End Class
End Namespace
