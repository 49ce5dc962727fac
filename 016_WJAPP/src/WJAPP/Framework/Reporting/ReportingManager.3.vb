' Converts report definitions between XML text and ASObject trees, searches them, and runs
' reports. XMLToASObject2Level and XMLChildToASObject read XML into a nodeName/attributes/children
' structure, and ASObjectToXMLString writes such a tree back out recursively. The findNode
' overloads and nodeExists search those children lists. getRetportDetail builds an object with
' columns, conditions, groups and report entries, the shape runListing reads from parms("report").
' runAPIReport loads a report, copies prompt values onto its conditions, marks the call as API and
' passes it to runListing, which works through shared fields and returns response.
Imports System.Text
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters
Imports GALTEVIO.DataManager

Namespace WJAPP.Framework.Reporting
    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Set when the Customizations preference contains "calrario" in any case; runListing only
        ''' ever sets it to True, never back to False.
        ''' </summary>
        Dim customCalraRio As Boolean

        '========================== Export ==========================
        Function XMLToASObject2Level(ByVal val As String) As ASObject
            Dim doc As New System.Xml.XmlDocument
            Dim node As Xml.XmlNode
            ' LoadXml is outside the Try, so malformed XML throws to the caller instead of
            ' producing a partial object.
            doc.LoadXml(val)
            node = doc.DocumentElement
            Dim o As New ASObject
            Try
                o("nodeName") = node.Name

                If Not node.Attributes Is Nothing Then
                    For Each i As System.Xml.XmlAttribute In node.Attributes
                        ' Attributes whose names start with an underscore are left out;
                        ' ASObjectToXMLString skips the same keys when writing.
                        If Not i.Name.StartsWith("_") Then o(i.Name) = i.Value
                    Next
                End If

                Dim children As New ArrayList
                Dim child As Xml.XmlNode = node.FirstChild
                While Not child Is Nothing
                    ' Every child node, text and comment nodes included, becomes one entry;
                    ' XMLChildToASObject keeps no deeper nodes, so the result has only two levels.
                    children.Add(XMLChildToASObject(child))
                    child = child.NextSibling
                End While
                o("children") = children
            Catch ex As Exception
                ' Errors after loading are only printed; the caller gets whatever keys were set
                ' before the failure, possibly without children.
                Debug.Print(ex.Message)
            End Try
            Return o
        End Function

        Private Function XMLChildToASObject(ByVal node As Xml.XmlNode) As ASObject

            Dim o As New ASObject
            Try
                o("nodeName") = node.Name

                If Not node.Attributes Is Nothing Then
                    For Each i As Xml.XmlAttribute In node.Attributes
                        If Not i.Name.StartsWith("_") Then o(i.Name) = i.Value
                    Next

                End If
                ' Only the first child's text is kept: <field>abc</field> gives innerText "abc",
                ' and any further child nodes are dropped.
                If node.HasChildNodes Then
                    'it has only a simgle node. Simply transform it to a variable.
                    o("innerText") = node.FirstChild.InnerText
                End If
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try
            Return o
        End Function

        Function ASObjectToXMLString(ByVal val As ASObject) As String
            Dim sti As New System.Text.StringBuilder
            Dim str As String = ""
            Try
                sti.Append("<" & val("nodeName"))
                For Each i As DictionaryEntry In val
                    ' Keys children, nodeName and any key starting with an underscore are
                    ' structural or hidden and never become attributes.
                    If i.Key <> "children" And i.Key <> "nodeName" And Not i.Key.ToString.StartsWith("_") Then
                        If i.Key = "innerText" Then
                            str = i.Value 'this goes later after the closing tag.
                        Else
                            ' Values are HTML-encoded, so quotes and angle brackets inside a value
                            ' cannot break the generated attribute.
                            sti.Append(" " & i.Key & "=""" & System.Web.HttpUtility.HtmlEncode(i.Value) & """")
                        End If
                    End If
                Next
                sti.Append(">")
                If str.Length > 0 Then
                    ' innerText is written as a description element inside the node, e.g. nodeName
                    ' "field", name "a", innerText "x" yields <field
                    ' name="a"><description>x</description></field>.
                    sti.Append("<description>" + System.Web.HttpUtility.HtmlEncode(str) + "</description>")
                    str = ""
                End If

                If val.ContainsKey("children") And Not val("children") Is Nothing Then
                    For Each i As ASObject In val("children")
                        ' Each child is written by this same method, so any depth of nesting is
                        ' serialised, although XMLToASObject2Level reads only two levels.
                        sti.Append(ASObjectToXMLString(i))
                    Next
                End If
                sti.Append("</" & val("nodeName") & ">")

            Catch ex As Exception
                ' On error the partly built string, possibly without its closing tag, is returned.
                Debug.Print(ex.Message)
            End Try
            Return sti.ToString
        End Function

        ''' <summary>
        ''' Linear search returning the first entry whose field equals val under late-bound VB
        ''' equality; Nothing when no entry matches or the list is empty.
        ''' </summary>
        Function findNode(ByVal list As ArrayList, ByVal val As String, Optional ByVal field As String = "nodeName") As ASObject
            For Each i As ASObject In list
                If i(field) = val Then
                    Return i
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search over an object array; elements are indexed late-bound, so each must support
        ''' indexing by field name.
        ''' </summary>
        Function findNode(ByVal list() As Object, ByVal val As String, Optional ByVal field As String = "nodeName") As ASObject
            For Each i As Object In list
                If i(field) = val Then
                    Return i
                End If
            Next
            Return Nothing
        End Function
        Private Function findNode(ByVal parent As ASObject, ByVal val As String, Optional ByVal field As String = "nodeName") As ASObject
            ' The parent's children entry must hold a list; if it is missing, the For Each fails
            ' on Nothing.
            Dim list As ArrayList = parent("children")
            For Each i As ASObject In list
                If i(field) = val Then
                    Return i
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same matching rule as findNode, but only reports whether any entry matches.
        ''' </summary>
        Private Function nodeExists(ByVal list As ArrayList, ByVal val As String, Optional ByVal field As String = "nodeName") As Boolean
            For Each i As ASObject In list
                If i(field) = val Then
                    Return True
                End If
            Next
            Return False
        End Function

        Function getRetportDetail(ByVal reportID As String, ByVal reportKey As Long) As ASObject
            Dim o As New ASObject
            Dim rpt As New ASObject
            ' Negative keys select a built-in template from searches with the same sections as a
            ' stored report; if no template has that key, the result stays empty.
            If reportKey < 0 Then
                'default to new report default
                For Each i As Object In searches.Item("children")
                    If i("reportKey") = reportKey Then
                        o("columns") = findNode(i("children"), "fields")
                        o("conditions") = findNode(i("children"), "conditions")
                        o("groups") = findNode(i("children"), "groups")
                        rpt("Name") = i("displayName")
                        rpt("ReportKey") = reportKey
                        o("report") = rpt
                        Exit For
                    End If
                Next
            Else
                d.RemoveParameters()
                d.AddParameter("ReportKey", reportKey)
                Dim dr As DataRow
                dr = d.ExecuteDataRow("sptReportGet")
                If d.Populated Then
                    Dim doc As New Xml.XmlDocument
                    ' A null definition column is replaced by an empty root element such as
                    ' <fields />, so each section is parsed from well-formed XML.
                    o("columns") = XMLToASObject(u.OverrideNull(dr.Item("FieldDefinition"), "<fields />"), False)
                    o("conditions") = XMLToASObject(u.OverrideNull(dr.Item("ConditionDefinition"), "<conditions />"), False)
                    o("groups") = XMLToASObject(u.OverrideNull(dr.Item("GroupByDefinition"), "<groups />"), False)
                    'remove from colleciton for the round-trip
                    dr.Table.Columns.Remove("FieldDefinition")
                    ' The XML columns are removed after parsing, so the report object built below
                    ' carries only plain report fields, while the definitions are returned as the
                    ' parsed sections.
                    dr.Table.Columns.Remove("ConditionDefinition")
                    dr.Table.Columns.Remove("GroupByDefinition")


                    o("report") = conv.getASObjectFromDataRow(dr, "")
                End If
            End If
            Return o
        End Function


        Public Function runAPIReport(ByVal request As ASObject, Optional ByVal currentApiObject As Object = Nothing) As ASObject

            ' When initRequest fails, its result is already in response, which is returned as is.
            If Not initRequest(request, True) Then
                Return response
            End If
            'override apiObject
            If currentApiObject IsNot Nothing Then
                ApiObject = currentApiObject
            End If
            Dim getreq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            getreq.addParam("reportKey", parms("reportKey"))
            getreq.addParam("prompts", parms("prompts"))
            ' The stored report is loaded with the caller's reportKey and prompts, and its data
            ' becomes the report parameter of a new listing request.
            Dim resp As ASObject = loadReport(getreq)
            Dim listingReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            listingReq.addParam("report", resp("data"))
            Dim conditions As ASObject = resp.Item("data")("conditions")
            Dim promptArray As ArrayList
            If parms.ContainsKey("prompts") Then
                promptArray = parms.Item("prompts")
                'just iterate through the list of prompts and capture the fieldname
                'see if that fieldname is listed in conditions
                'if so update those values to those recieved in the request paramters.
                For Each p As ASObject In promptArray
                    For Each c As ASObject In conditions.Item("children")
                        ' A prompt updates only the first condition with the same name, ignoring
                        ' case, whose prompt flag is 1; prompts that match no condition change
                        ' nothing.
                        If u.OverrideBlank(p.Item("name")).ToLower = c.Item("name").toLower And u.OverrideBlank(c("prompt"), 0) = 1 Then
                            c("parameter1") = u.OverrideBlank(p.Item("parameter1"))
                            c("parameter2") = u.OverrideBlank(p.Item("parameter2"))
                            Exit For
                        End If
                    Next

                Next
            End If
            ' IsAPI must be set before runListing, so that it adds hideFields and apiFields to
            ' data instead of updating report statistics.
            IsAPI = True
            Return runListing(listingReq)

        End Function
        Public Function runListing(ByVal request As ASObject) As ASObject
            Dim o As New ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            Try
                ' Leaves the connection open across the several database calls that follow.
                d.AutoCloseConnection = False

                s = New GALTEVIO.Framework.AppSession(userKey)

                loadPreferences()

                Dim rptID As String
                exportType = u.OverrideBlank(parms("ExportType"), 0)
                searchText = u.scrubFreeSQLParameter(u.OverrideBlank(parms("searchText")))


                ' A positive ExportType (0 when absent) makes createRpt run before any data is
                ' read.
                If exportType > 0 Then 'if this is an export then createthe report table first
                    createRpt()
                End If
                Dim po As String = LCase(u.OverrideNull(permissions.Pref.Item("Customizations")))
                If InStr(po, "calrario") > 0 Then
                    customCalraRio = True
                End If
                ' parms("report") must have the shape getRetportDetail returns: report,
                ' conditions, columns and groups.
                rptDef = parms.Item("report")("report")
                reportKey = rptDef("ReportKey")
                reportID = u.OverrideBlank(rptDef("ReportID"))
                rptID = rptDef("ViewKey")
                rptConditions = parms.Item("report")("conditions")
                rptFields = parms.Item("report")("columns")
                rptGroups = parms.Item("report")("groups")
                ' Views are keyed by "V" plus the ViewKey, so ViewKey 12 finds node V12; if no
                ' such view exists, rptView is Nothing, the next line raises an error and the
                ' Catch records it.
                rptView = findNode(views("children"), "V" + rptID.ToString)
                rptViewName = rptView("Name")
                hideFields = u.OverrideBlank(rptView("HideFields"))
                rptHideFields = hideFields.Split(",")
                searchFields = u.OverrideBlank(rptView("searchFields"))
                culture = u.OverrideBlank(permissions.user("Culture"), 1033) 'default to english
                timeZoneIndex = u.OverrideBlank(permissions.user("TimeZoneIndex"), 35)
                ' ReportType below 2, or missing and read as 0, takes the listing path; 2 and
                ' above take the dynamic path, whose temporary table is dropped once results are
                ' packaged.
                If u.OverrideBlank(rptDef("ReportType"), 0) < 2 Then
                    If Not errorsExist Then
                        getListingData()
                        packageResults()
                        If IsAPI Then
                            'apply the hidefields from view to data collection
                            data.Add("hideFields", hideFields)
                            data.Add("apiFields", u.OverrideBlank(rptView("ApiFields")))
                        Else
                            updateReportStats(reportKey)
                        End If
                    End If
                Else
                    If Not errorsExist Then
                        getDynamicData()
                        packageResults()
                        dropDynamicTempTable()
                        If IsAPI Then
                            'apply the hidefields from view to data collection
                            data.Add("hideFields", hideFields)
                            data.Add("apiFields", u.OverrideBlank(rptView("ApiFields")))
                        Else
                            updateReportStats(reportKey)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Failures are recorded with message and stack trace in the response rather than
                ' thrown to the caller.
                appendError(ex.Message & ex.StackTrace)
            End Try
            ' setEndTime runs whether or not an error occurred, just before response is returned.
            setEndTime()

            Return response
        End Function

    End Class
End Namespace
