' Lists the saved and standard report views a user may open, gathers graph definitions for a
' report, and converts between XML definitions and nested ASObject trees. Each request handler
' first calls initRequest and reads its inputs from parms. It then queries a stored procedure
' through the shared d object and returns the result through data or response and setResponse. The
' view handlers find the report's entry by nodeName in searches("children") and merge that
' built-in entry with saved rows. The XML helpers map an element to an ASObject holding nodeName,
' its attributes, and either innerText or children, and ASObjectToXMLString writes such a tree
' back out.
Imports GALTEVIO.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Html
Imports System.Security.Cryptography
Imports System.Text
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports GALTEVIO.Reports.Framework.Platinum.u
Imports GALTEVIO.Reports.Framework.Platinum.ReportingConst
Imports GALTEVIO.Reports.Framework.Platinum.ReportingException
Imports GrapeCity.ActiveReports.Properties
Imports System.Xml
Imports System.Web

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Parameters named val in the XML helpers below shadow this field inside those methods.
    ''' </summary>
    Private val As Object

    ''' <summary> Returns a clause that limits records to the CM folders the user can view </summary>
    ''' <remarks></remarks>
    Public Function buildCMFolderRestrictClause(ByVal reportID As String) As String

        Dim rtnVal As String = ""
        Dim folderList() As Object = {}
        Dim folder As Object
        Dim dt As String = ""
        ' Starts as "0", so the list is never empty and each folder key is appended after ", ";
        ' folders 5 and 9 give "0, 5, 9".
        Dim accessString As String = "0"
        ' An unlisted reportID leaves dt as an empty string, and it is still passed to
        ' initLoadTable.
        Select Case reportID
            Case "CMActivity" : dt = "tCMFolderActivity"
            Case "CMCompany", "CMClient", "CMVendor" : dt = "tCMFolderCompany"
            Case "CMContacts" : dt = "tCMFolderContact"
            Case "CMLeadSearch" : dt = "tCMFolderOpportunity"
            Case "CMUserLead" : dt = "tCMFolderLead"
        End Select
        ' Loads the folder rows for the current user and company as an array whose items are
        ' indexed by column name.
        folderList = getArrayFromDataTable(initLoadTable(dt, userKey, companyKey))

        If folderList.Length > 0 Then

            For Each folder In folderList
                ' Admins get every folder; other users get only folders whose CanView is 1, with a
                ' blank value treated as 0.
                If permissions.Admin Then
                    If accessString.Length = 0 Then
                        accessString = folder("CMFolderKey").ToString
                    Else
                        accessString += ", " & folder("CMFolderKey").ToString
                    End If
                Else
                    If u.OverrideBlank(folder("CanView"), 0L, "") = 1 Then
                        If accessString.Length = 0 Then
                            accessString = folder("CMFolderKey").ToString
                        Else
                            accessString += ", " & folder("CMFolderKey").ToString
                        End If
                    End If
                End If
            Next
            ' The fragment starts with " AND " so the caller can append it to an existing WHERE
            ' clause.
            rtnVal = rtnVal & " AND CMFolderKey in (" & accessString & ")"
        Else
            'no folders have been setup so no access to any records
            rtnVal = rtnVal & " AND CMFolderKey in (0)"
        End If
        Return rtnVal
    End Function
    Public Function getViews(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        ' An admin may act for another user through asUserKey. This replaces userKey for the rest
        ' of the request, including the stored-procedure call and the private-view check. A key of
        ' 0 or blank, or a non-admin caller, keeps the caller's own key.
        If OverrideBlank(parms("asUserKey"), 0L, "") > 0 AndAlso permissions.Admin Then userKey = parms("asUserKey")

        Dim reportID As String = parms("reportID")
        Dim hideStandard As Boolean = OverrideBlank(parms("hideStandard"), False, "")

        'get a list of all of the reports that the user has access to
        Dim viewKey As Long
        Dim views As New ArrayList
        'get correct viewKey for the reportID
        For Each node As Object In searches("children")
            ' viewKey stays 0 when no node matches reportID.
            If node("nodeName") = reportID Then
                viewKey = node("viewKey")
                Exit For
            End If
        Next

        d.RemoveParameters()
        d.AddParameter("@ViewKey", viewKey)
        d.AddParameter("@UserKey", userKey)
        Dim dv As DataView = d.ExecuteDataView("sptReportGetByView")
        ' When nothing is returned, an empty DataView stands in so the filters and loops below
        ' find no rows.
        If Not d.Populated Then dv = New DataView
        ' The built-in entry is added only if no saved report names it as DefaultReportKey. With
        ' reportKey 12, any row whose DefaultReportKey is 12 suppresses the standard entry.
        If Not hideStandard Then
            For Each node As Object In searches("children")
                If node("nodeName") = reportID Then
                    Dim viewObj As New ASObject
                    Dim reportKey As Long = node("reportKey")
                    dv.RowFilter = "DefaultReportKey = " & reportKey
                    If dv.Count = 0 Then
                        viewObj("reportName") = node("displayName")
                        viewObj("reportKey") = reportKey
                        viewObj("reportType") = String.Empty
                        views.Add(viewObj)
                    End If
                End If
            Next
        End If


        dv.RowFilter = ""
        ' Rows of ReportType 3 are never listed here.
        dv.RowFilter = "ReportType <> 3"
        For Each drv As DataRowView In dv
            ' A row is listed when it is not deleted, not private to another user, and HasAccess
            ' is non-zero. If it fails any of these tests, it is still listed when HasUserAccess
            ' is non-zero. Or evaluates every operand, so each column is read for every row.
            If OverrideNull(drv("Deleted"), 0L) = 1 Or (OverrideNull(drv("Private"), 0L) = 1 And OverrideNull(drv("UserKey"), userKey) <> userKey) Or drv("HasAccess") = 0 Then
                If drv("HasUserAccess") = 0 Then
                    Continue For
                Else
                    Dim viewObj As New ASObject
                    viewObj("reportName") = drv("Name")
                    viewObj("reportKey") = drv("ReportKey")
                    viewObj("reportFilter") = drv("ReportFilter")
                    If dv.Table.Columns.Contains("ReportType") Then
                        viewObj("reportType") = drv("ReportType")
                    Else
                        viewObj("reportType") = String.Empty
                    End If
                    views.Add(viewObj)
                End If
            Else
                Dim viewObj As New ASObject
                viewObj("reportName") = drv("Name")
                viewObj("reportKey") = drv("ReportKey")
                viewObj("reportFilter") = drv("ReportFilter")
                If dv.Table.Columns.Contains("ReportType") Then
                    viewObj("reportType") = drv("ReportType")
                Else
                    viewObj("reportType") = String.Empty
                End If
                views.Add(viewObj)
            End If
        Next
        ' Standard entries and saved views are sorted together before being returned under
        ' data("views").
        views.Sort(New viewNameComparer)
        data("views") = views

        Return setResponse()

    End Function

    ''' <summary> Gets dynamic views returns the same as above, but filterd to out reports views that have been setup as dynamic, or user definable</summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getDynamicViews(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim reportID As String = parms("reportID")
        ' When true, the same list is also returned as lookupDisplay for a lookup control.
        Dim sendLookup As Boolean = OverrideBlank(parms("sendLookup"), False, "")

        'get a list of all of the reports that the user has access to
        Dim viewKey As Long
        Dim views As New ArrayList
        'get correct viewKey for the reportID
        For Each node As Object In searches("children")
            If node("nodeName") = reportID Then
                viewKey = node("viewKey")
                Exit For
            End If

        Next

        d.RemoveParameters()
        d.AddParameter("@ReportID", reportID)
        d.AddParameter("@UserKey", userKey)
        ' This query is keyed by reportID rather than by the viewKey found above.
        Dim dv As DataView = d.ExecuteDataView("sptReportGetDynamicList")
        If Not d.Populated Then dv = New DataView
        ' The built-in entry for reportID is offered only when the procedure returns no dynamic
        ' views at all.
        If dv.Count = 0 Then

            For Each node As Object In searches("children")
                If node("nodeName") = reportID Then
                    Dim viewObj As New ASObject
                    Dim reportKey As Long = node("reportKey")
                    dv.RowFilter = "DefaultReportKey = " & reportKey
                    viewObj("reportName") = node("displayName")
                    viewObj("reportKey") = reportKey
                    views.Add(viewObj)
                End If
            Next

        End If
        dv.RowFilter = ""

        For Each drv As DataRowView In dv
            ' Private views owned by another user are skipped; a null owner is treated as the
            ' current user.
            If OverrideNull(drv("Private"), 0L) = 1 And OverrideNull(drv("UserKey"), userKey) <> userKey Then
                Continue For
            Else
                Dim viewObj As New ASObject
                viewObj("reportName") = drv("Name")
                viewObj("reportKey") = drv("ReportKey")
                views.Add(viewObj)
            End If
        Next
        views.Sort(New viewNameComparer)
        data("views") = views
        If sendLookup Then
            ' The lookup uses reportName for display and reportKey for the value, taken from the
            ' already sorted list.
            Dim rtnList As Array = packageLookupList(views.ToArray, "reportName", "reportKey")
            data.Add("lookupDisplay", rtnList)
        End If
        Return setResponse()

    End Function

    ''' <summary> Returns the list of graph definitions for a single reportID </summary>
    ''' <param name="request">Flourine request object</param>
    ''' <returns>flourine collection of graphs for a report</returns>
    ''' <remarks>Pass reportKey or securityGroupKey to limit the graphs returned.</remarks>
    Public Function getGraphs(request As ASObject) As ASObject
        'get the details of the list based on the reportID
        'returns the current list for a user
        If Not initRequest(request) Then Return response

        Dim reportID As String = parms("reportID")
        ' Blank reportKey and securityGroupKey become 0 before going through DBValue to the
        ' procedure.
        Dim reportKey As Long = OverrideBlank(parms("reportKey"), 0L, "")
        Dim secGroupKey As Long = OverrideBlank(parms("securityGroupKey"), 0L, "")

        Dim rtnList As New ArrayList
        Dim isAdmin As Boolean = permissions.Admin
        ' One request object is reused for every graph, and clearParams keeps each loadReport call
        ' to a single reportKey.
        Dim request3 As New RemoteObjectRequest(companyKey, userKey)
        d.RemoveParameters()
        d.AddParameter("@ReportID", reportID)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ReportKey", DBValue(reportKey))
        d.AddParameter("@AsSecurityGroupKey", DBValue(secGroupKey))
        Dim ds As DataSet = d.ExecuteDataset("sptReportGetGraphs")
        ' Expects the procedure to return at least five tables once any are returned: graphs,
        ' fallback graphs, two widget sources, and security groups.
        If ds.Tables.Count > 0 Then
            ' The second table is used only when the first has no rows.
            Dim dt = If(ds.Tables(0).Rows.Count > 0, ds.Tables(0), ds.Tables(1)) 'ignore graphKey=0 record if there is a valid graphKey returned

            For Each dr As DataRow In dt.Rows
                Dim rtnObj As ASObject = getASObjectFromDataRow(dr)
                'send back the details
                If rtnObj("HasAccess") = 1 Then
                    ' Only graphs with HasAccess equal to 1 are returned, each with its report
                    ' definition loaded under def.
                    request3.clearParams()
                    request3.addParam("reportKey", dr("ReportKey"))
                    rtnObj("def") = loadReport(request3)("data")
                    rtnList.Add(rtnObj)
                End If
            Next
            ' The result is written to response directly rather than through data.
            response("data") = New ASObject
            ' Returns an empty ArrayList when the chosen table has no rows. Otherwise it returns
            ' the accessible graphs, which may still be an empty array.
            response("data")("graphs") = If(dt.Rows.Count > 0, rtnList.ToArray, New ArrayList)
            ' Widgets come from the third table, else the fourth, else an empty list.
            response("data")("widgets") = If(ds.Tables(2).Rows.Count > 0, ds.Tables(2), If(ds.Tables(3).Rows.Count > 0, ds.Tables(3), New ArrayList))
            response("data")("securitygroups") = If(ds.Tables(4).Rows.Count > 0, ds.Tables(4), New ArrayList)

        End If
        Return setResponse
    End Function

    ''' <summary>
    ''' With stringIsPath, val is loaded through XmlDocument.Load as a file path or URI; otherwise
    ''' it is parsed as XML text. The root element is then converted recursively.
    ''' </summary>
    Private Function XMLToASObject(val As String, Optional stringIsPath As Boolean = False) As ASObject
        Dim doc As New System.Xml.XmlDocument
        If stringIsPath Then
            doc.Load(val)
        Else
            doc.LoadXml(val)
        End If
        Return XMLToASObject(doc.DocumentElement)
    End Function
    Private Function XMLToASObject(node As System.Xml.XmlNode) As ASObject
        'Translates the List definition xml into an AS object
        Dim rtnObj As New ASObject
        Try
            rtnObj("nodeName") = node.Name
            If Not node.Attributes Is Nothing Then
                For Each attr As System.Xml.XmlAttribute In node.Attributes
                    ' Attribute values are HTML-decoded, which reverses the encoding done in
                    ' ASObjectToXMLString.
                    rtnObj(attr.Name) = HttpUtility.HtmlDecode(attr.Value)
                Next
            End If
            Dim children As New ArrayList
            ' An element whose content is text only gets innerText. Elements with child nodes, and
            ' empty ones, get a children list instead, built by recursion.
            If node.InnerText.Length > 0 And node.InnerXml.Length = 0 Then
                rtnObj("innerText") = HttpUtility.HtmlDecode(node.InnerText)
            Else
                If Not node.ChildNodes Is Nothing Then
                    For Each childNode As System.Xml.XmlNode In node.ChildNodes
                        Dim child As ASObject = XMLToASObject(childNode)
                        children.Add(child)
                    Next
                End If
                rtnObj("children") = children
            End If
        Catch ex As Exception
            ' On any error the message goes to debug output and the partly filled object is
            ' returned.
            Debug.Print(ex.Message)
        End Try
        Return rtnObj
    End Function

    ''' <summary>Returns an ASObject that represents the two first level of XML</summary>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function XMLToASObject2Level(val As String) As ASObject
        ' Converts only the root and its direct children. Unlike XMLToASObject, it does not decode
        ' values, and it returns children as an array.
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml(val)
        Dim xmlNode As System.Xml.XmlNode = doc.DocumentElement
        Dim rtnObj As New ASObject

        Try
            rtnObj("nodeName") = xmlNode.Name
            If Not xmlNode.Attributes Is Nothing Then
                For Each attr As System.Xml.XmlAttribute In xmlNode.Attributes
                    ' Attributes whose names start with an underscore are left out.
                    If Not attr.Name.StartsWith("_") Then
                        rtnObj(attr.Name) = attr.Value
                    End If
                Next
            End If
            Dim children As New ArrayList
            Dim child As System.Xml.XmlNode = xmlNode.FirstChild
            Do While Not child Is Nothing
                ' Each direct sibling becomes one flat ASObject, so deeper levels are not
                ' converted.
                children.Add(XMLChildToASObject(child))  'only want one level
                child = child.NextSibling
            Loop
            rtnObj("children") = children.ToArray
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try

        Return rtnObj

    End Function

    ''' <summary>
    ''' Keeps a node's attributes, minus underscore-prefixed ones, and the text of its first child
    ''' only. Any further descendants are ignored.
    ''' </summary>
    Private Function XMLChildToASObject(node As System.Xml.XmlNode) As ASObject
        'converts the list definition XML into the AS Object format
        Dim rtnObj As New ASObject
        Try
            rtnObj("nodeName") = node.Name
            If Not node.Attributes Is Nothing Then
                For Each attr As System.Xml.XmlAttribute In node.Attributes
                    If Not attr.Name.StartsWith("_") Then
                        rtnObj(attr.Name) = attr.Value
                    End If
                Next
            End If
            If node.HasChildNodes Then
                rtnObj("innerText") = node.FirstChild.InnerText
            End If
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try
        Return rtnObj

    End Function

    ''' <summary> Turns a ASObject into an xml string </summary>
    ''' <param name="val">ASObject to be serialized</param>
    ''' <returns>Xml string that represents the ASObject</returns>
    ''' <remarks></remarks>
    Public Function ASObjectToXMLString(val As ASObject) As String
        'Translates an AS object into the List definition xml
        Dim rtnVal As New System.Text.StringBuilder
        Dim innerText As String = ""
        Try
            ' An object without a nodeName produces an empty string, so it and all its children
            ' are dropped.
            If OverrideBlank(val("nodeName")).Length > 0 Then
                rtnVal.Append("<" & val("nodeName"))
                For Each node As DictionaryEntry In val
                    ' Every other key becomes an HTML-encoded attribute, except children, nodeName
                    ' and underscore-prefixed keys.
                    If node.Key <> "children" And node.Key <> "nodeName" And Not node.Key.ToString.StartsWith("_") Then
                        If node.Key = "innerText" Then
                            innerText = node.Value
                        Else
                            rtnVal.Append(" " & node.Key & "=""" & HttpUtility.HtmlEncode(node.Value) & """")
                        End If
                    End If
                Next
                rtnVal.Append(">")
                If innerText.Length > 0 Then
                    ' innerText is written as a description child element, not as the node's own
                    ' text. {nodeName: "list", name: "A", innerText: "x"} becomes <list
                    ' name="A"><description>x</description></list>.
                    rtnVal.Append("<description>" & HttpUtility.HtmlEncode(innerText) & "</description>")
                    innerText = ""
                End If
                If val.ContainsKey("children") And Not val("children") Is Nothing Then
                    ' Each child must be an ASObject; the children are serialized recursively in
                    ' list order.
                    For Each c As ASObject In val("children")
                        rtnVal.Append(ASObjectToXMLString(c))
                    Next
                End If
                rtnVal.Append("</" & val("nodeName") & ">")
            End If
        Catch ex As Exception
            ' An error leaves whatever was appended so far, so the returned XML may be incomplete.
            Debug.Print(ex.Message)
        End Try
        Return rtnVal.ToString

    End Function

    ''' <summary>find the ASObject that has a field value that matches the provided value</summary>
    ''' <param name="list"></param>
    ''' <param name="val"></param>
    ''' <param name="field">defaults to nodeName</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function findNode(list As ArrayList, val As String, Optional field As String = "nodeName") As ASObject
        ' Returns the first node whose field equals val, or Nothing when none matches.
        For Each node As ASObject In list
            If node(field) = val Then
                Return node
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
