' Builds SQL restriction clauses and view lists for reports, and converts XML into nested ASObject
' trees for the client. buildRestrictClause works out a report's view ID and returns a WHERE
' fragment scoped to the current company, narrowed further by the user's rights and folder
' preferences; it calls buildCMFolderRestrictClause for folder filtering. getViews and
' getDynamicViews each resolve a search node in searches("children"), load saved views from a
' stored procedure, merge them with the standard view, and return a sorted list in data("views").
' Both must run initRequest first, because it fills parms, and they finish with setResponse.
Imports com.TheSilentGroup.Fluorine
Imports System.Xml
Imports WJAPP.Framework.RealESignature
Imports System.Data.SqlDbType
Imports Google

Namespace WJAPP.Framework.Reporting

    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler


        ''' <summary>
        ''' Returns a WHERE fragment without the WHERE keyword. The views AdminCompany and
        ''' IssuesList return an empty string, and unknown views return just the company filter.
        ''' </summary>
        Public Function buildRestrictClause(ByVal reportDef As ASObject, ByVal options As ASObject) As String

            Dim r As String = ""

            ' ReportID takes precedence. ViewKey is used only when ReportID is blank, to find the
            ' view ID.
            Dim viewID As String = u.OverrideBlank(reportDef("ReportID"))
            Dim viewKey As String = u.OverrideBlank(reportDef("ViewKey"))

            If viewID.Length = 0 Then

                ' This finds the first search node whose viewKey matches. If none matches, viewID
                ' stays blank and the Case Else default applies.
                For Each item As ASObject In searches("children")
                    If item("viewKey") = viewKey Then
                        viewID = item("nodeName")
                        Exit For
                    End If
                Next

            End If

            Select Case viewID

                Case "AdminCompany"

                Case "AdminInvoices", "AdminInvoices2"

                    r = "OwnerCompanyKey = " & companyKey
                Case "IssuesList"
                Case "CMCompany"

                    Dim taxEntityType As String = ""

                    ' For example, with companyKey 5, userKey 9 and no viewOtherCompanies right,
                    ' the result is "OwnerCompanyKey = 5 AND ContactOwnerKey = 9", followed by the
                    ' folder clause when company folders are on.
                    r = "OwnerCompanyKey = " & companyKey
                    If Not permissions.hasRight("viewOtherCompanies", True) Then
                        r &= " AND ContactOwnerKey = " & userKey.ToString
                    End If
                    If permissions.Pref("UseCompanyFolders") Then
                        r &= buildCMFolderRestrictClause(viewID)
                    End If

                Case "CMClient"

                    r = "BillableClient = 1 AND OwnerCompanyKey = " & companyKey
                    If Not permissions.hasRight("viewOtherCompanies", True) Then
                        r &= " AND ContactOwnerKey = " & userKey.ToString
                    End If
                    If permissions.Pref("UseCompanyFolders") Then
                        r &= buildCMFolderRestrictClause(viewID)
                    End If

                Case "CMVendor"

                    r = "Vendor = 1 AND OwnerCompanyKey = " & companyKey
                    If Not permissions.hasRight("viewOtherCompanies", True) Then
                        r &= " AND ContactOwnerKey = " & userKey.ToString
                    End If
                    If permissions.Pref("UseCompanyFolders") Then
                        r &= buildCMFolderRestrictClause(viewID)
                    End If


                Case "CMContacts"

                    ' Contacts are gated by the viewOtherContacts right and the UseContactFolders
                    ' preference, not by the company equivalents.
                    r = "(OwnerCompanyKey = " & companyKey & ")"
                    If Not permissions.hasRight("viewOtherContacts", True) Then
                        r &= " AND ContactOwnerKey = " & userKey.ToString
                    End If
                    If permissions.Pref("UseContactFolders") Then
                        r &= buildCMFolderRestrictClause(viewID)
                    End If

                    'Contact Search criteria
                    Dim marketingGroupKey As Long = 0
                    ' If MarketingGroupKey is missing or not numeric, TryParse leaves the key at
                    ' 0.
                    Long.TryParse(Convert.ToString(u.OverrideBlank(options("MarketingGroupKey"), 0, "")), marketingGroupKey)

                    ' A filter value of 1 keeps only users on the marketing list, 2 keeps only
                    ' users not on it, and any other value adds nothing.
                    If u.OverrideBlank(options("MarketingGroupFilter"), 0, "") = 1 Then
                        r &= " AND UserKey in (Select EntityKey from tMarketingListList (nolock) Where Entity = 'tUser' and MarketingListKey = " & _
                               marketingGroupKey & " )"
                    End If

                    If u.OverrideBlank(options("MarketingGroupFilter"), 0, "") = 2 Then
                        r &= " AND UserKey not in (Select EntityKey from tMarketingListList (nolock) Where Entity = 'tUser' and MarketingListKey = " & _
                               marketingGroupKey & " )"
                    End If

                Case "CMUserLead"

                    ' Leads use CompanyKey and OwnerKey rather than the OwnerCompanyKey and
                    ' ContactOwnerKey columns used by the other CM views.
                    r = "(CompanyKey = " & companyKey & ")"
                    If Not permissions.hasRight("viewOtherLeads", True) Then
                        r &= " AND OwnerKey = " & userKey.ToString
                    End If
                    If permissions.Pref("UseLeadFolders") Then
                        r &= buildCMFolderRestrictClause(viewID)
                    End If

                Case "ProjectTranList", "ProjectList", "ProjectTrafficList", "ProjectLog", "ProjectMenuTranList"

                    ' The project key comes from the request parms, so initRequest must have run
                    ' before this method is called. A value of 0 or less means all projects of the
                    ' company.
                    Dim projectKey As Long = u.OverrideBlank(parms("report")("projectKey"), 0, "")
                    If projectKey > 0 Then
                        r = "CompanyKey = " & companyKey & " and ProjectKey = " & projectKey
                    Else
                        r = "CompanyKey = " & companyKey
                    End If


                    ' Without prjAccessAny, only projects the user is assigned to through
                    ' tAssignment are visible.
                    If Not permissions.hasRight("prjAccessAny", True) Then
                        r &= " AND ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & ")"
                    End If

                Case "CMEstimateList", "EstimateList"

                    r = "CompanyKey = " & companyKey

                    If Not permissions.hasRight("prjAccessAny", True) Then
                        ' Unlike the project lists, estimates with no project remain visible to
                        ' users without prjAccessAny.
                        r &= " AND (ProjectKey is NULL OR ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & "))"
                    End If

                Case "ProjectBudgetAnalysis"

                    If Not permissions.hasRight("prjAccessAny", True) Then
                        ' The "p." prefix means the clause only works in a query that aliases its
                        ' project table as p.
                        r = "p.CompanyKey = " & companyKey & "  AND p.ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey =  " & userKey & ")"
                    Else
                        r = "p.CompanyKey = " & companyKey
                    End If

                Case "ClientPLMulti", "ProjectPLMulti", "CampaignPLMulti"

                    'Tracking store PL reports by Company
                    r = "t.CompanyKey = " & companyKey

                Case "TrackingForms"

                    Dim formDefKey As Long = 0
                    ' ReportFilter holds the form definition key. A non-numeric value parses to 0,
                    ' which matches FormDefKey 0.
                    Long.TryParse(u.OverrideBlank(reportDef("ReportFilter")), formDefKey)
                    r = "CompanyKey = " & companyKey & " AND FormDefKey = " & formDefKey & " AND AccessUserKey = " & userKey

                Case Else
                    r = "CompanyKey = " & companyKey
            End Select

            Return r

        End Function

        ''' <summary>
        ''' Returns " AND CMFolderKey in (...)", with the leading AND included, so it can be
        ''' appended straight to an existing clause.
        ''' </summary>
        Public Function buildCMFolderRestrictClause(ByVal reportID As String) As String

            Dim r As String = ""

            Dim folders As Array = New Object() {}
            Dim folder As Object

            'Logic: Admins see all folders. All other users seen folders they can view. If they can't view folders
            'a 0 is sent to the Folder In portion of the restirict clause otherwise, send all the valid CMFolderkeys
            ' that the user can see. This ways all kinds of records ex: projects, Estimates and managed price levels 
            'that are in an unpopulated folder  remain visible.
            Dim tableName As String = ""

            ' Because the list starts as "0", the Length = 0 branches below never run. Each key is
            ' appended after ", ", so folders 12 and 15 give "0, 12, 15", and records in folder 0
            ' stay visible.
            Dim folderKey As String = "0"

            ' Company, client and vendor views share tCMFolderCompany. CMActivity and CMLeadSearch
            ' are mapped here even though buildRestrictClause never calls this method for them.
            Select Case reportID
                Case "CMActivity"
                    tableName = "tCMFolderActivity"
                Case "CMCompany"
                    tableName = "tCMFolderCompany"
                Case "CMClient"
                    tableName = "tCMFolderCompany"
                Case "CMVendor"
                    tableName = "tCMFolderCompany"
                Case "CMContacts"
                    tableName = "tCMFolderContact"
                Case "CMLeadSearch"
                    tableName = "tCMFolderOpportunity"
                Case "CMUserLead"
                    tableName = "tCMFolderLead"
                Case Else

            End Select

            ' The folder table is loaded for the current user and company, and each row must
            ' expose CMFolderKey and CanView.
            folders = getArrayFromDataTable(LookupUtils.initLoadTable(tableName, Me.userKey, Me.companyKey, Nothing))

            If folders.Length > 0 Then

                For Each folder In folders
                    ' Admins get every folder returned. Other users get only folders whose CanView
                    ' equals 1.
                    If Me.permissions.Admin Then
                        If folderKey.Length = 0 Then
                            folderKey = folder("CMFolderKey").ToString()
                        Else
                            folderKey &= ", " & folder("CMFolderKey").ToString()
                        End If
                    Else
                        If u.OverrideBlank(folder("CanView"), 0, "") = 1 Then
                            If folderKey.Length = 0 Then
                                folderKey = folder("CMFolderKey").ToString()
                            Else
                                folderKey &= ", " & folder("CMFolderKey").ToString()
                            End If
                        End If
                    End If

                Next

                r &= " AND CMFolderKey in (" & folderKey & ")"

            Else

                ' When no folders come back at all, only records in folder 0 match.
                r &= " AND CMFolderKey in (0)"

            End If

            Return r

        End Function

        ''' <summary>
        ''' Lists the views for one search node: the standard view, which is left out when a saved
        ''' view already replaces it, plus the accessible saved views, sorted by name into
        ''' data("views").
        ''' </summary>
        Public Function getViews(ByVal request As ASObject) As ASObject

            ' If initRequest fails, the response it prepared is returned unchanged.
            If Not initRequest(request, True, False) Then Return Me.response

            Dim reportID As String = parms("reportID")
            Dim filter As String = u.OverrideBlank(parms("filter"))
            Dim hideStandard As Boolean = u.OverrideBlank(parms("hideStandard"), False, "")

            Dim viewKey As Long

            'Find the ViewKey for the Search Node being passed
            For Each nd As Object In searches("children")
                If nd("nodeName") = reportID Then
                    viewKey = nd("viewKey")
                    Exit For
                End If
            Next

            dao.RemoveParameters(False)
            dao.AddParameter("@ViewKey", viewKey, 0, 0)
            dao.AddParameter("@UserKey", userKey, 0, 0)
            Dim t As DataView = dao.ExecuteDataView("sptReportGetByView")
            ' An empty DataView keeps the loops below working when the procedure returns nothing.
            If Not dao.Populated Then t = New DataView

            Dim viewData As ASObject
            'the views array will only hold the views 
            Dim v As New ArrayList
            Dim tempReportKey As Long

            ' Setting hideStandard leaves only saved views in the list.
            If Not hideStandard Then
                'Now add the standard views that have no user defined views.
                For Each dn As Object In searches("children")

                    If dn("nodeName") = reportID Then
                        viewData = New ASObject
                        tempReportKey = dn("reportKey")
                        ' A standard node is added only if no saved row names its reportKey as
                        ' DefaultReportKey, so a saved view replaces the standard one it derives
                        ' from.
                        t.RowFilter = "DefaultReportKey = " & tempReportKey
                        If t.Count = 0 Then
                            viewData("reportName") = dn("displayName")
                            viewData("reportKey") = tempReportKey
                            v.Add(viewData)
                        End If
                    End If
                Next

            End If

            ' The filter must be cleared, or the saved-view loop would see only the rows left by
            ' the last standard-node filter.
            t.RowFilter = ""

            Dim rv As DataRowView

            ' A row is skipped when it is deleted, when it is private and owned by another user,
            ' or when HasAccess is 0.
            For Each rv In t

                'Skip these
                If u.OverrideNull(rv("Deleted"), 0) = 1 Or _
                    (rv("Private") = 1 And rv("UserKey") <> userKey) Or _
                    (rv("HasAccess") = 0) Then Continue For

                'Hash for the view/report
                viewData = New ASObject

                viewData("reportName") = rv("Name")
                viewData("reportKey") = rv("ReportKey")
                ' Only getViews sends reportFilter. The entries built by getDynamicViews have no
                ' such key.
                viewData("reportFilter") = rv("ReportFilter")

                v.Add(viewData)

            Next

            'Sort views alphabetically by name
            v.Sort(New viewNameComparer)

            data("views") = v

            Return setResponse()

        End Function

        ''' <summary>
        ''' Like getViews, but it queries by report ID. It adds the standard report only when the
        ''' procedure returns no rows, and it can also send the list packaged as a lookup.
        ''' </summary>
        Public Function getDynamicViews(ByVal request As ASObject) As ASObject


            If Not initRequest(request, True, False) Then Return Me.response

            Dim reportName As String = parms("reportID")
            Dim sendLookup As Boolean = u.OverrideBlank(parms("sendLookup"), False, "")
            Dim viewKey As Long

            'the views array will only hold the views 
            Dim views As New ArrayList

            ' The viewKey found here is not sent to the procedure, which is keyed by @ReportID
            ' instead.
            For Each dn As Object In searches("children")
                If dn("nodeName") = reportName Then
                    viewKey = dn("viewKey")
                    Exit For
                End If
            Next

            dao.RemoveParameters(False)
            dao.AddParameter("@ReportID", reportName, 0, 0)
            dao.AddParameter("@UserKey", userKey, 0, 0)
            Dim t As DataView = dao.ExecuteDataView("sptReportGetDynamicList")
            If Not dao.Populated Then t = New DataView

            Dim viewData As ASObject
            Dim tempReportKey As Long

            'add the standard report if no dynamic views are not defined.
            If t.Count = 0 Then
                For Each dn As Object In searches("children")

                    If dn("nodeName") = reportName Then
                        viewData = New ASObject
                        tempReportKey = dn("reportKey")
                        t.RowFilter = "DefaultReportKey = " & tempReportKey
                        viewData("reportName") = dn("displayName")
                        viewData("reportKey") = tempReportKey
                        views.Add(viewData)

                    End If
                Next
            End If
            t.RowFilter = ""

            Dim rv As DataRowView

            ' Only private views owned by other users are filtered out. Deleted and HasAccess are
            ' not checked here.
            For Each rv In t

                'Skip these
                If u.OverrideNull(rv("Private") = 1 And rv("UserKey") <> userKey) Then Continue For

                'Hash for the view/report
                viewData = New ASObject

                viewData("reportName") = rv("Name")
                viewData("reportKey") = rv("ReportKey")

                views.Add(viewData)

            Next

            'Sort views alphabetically by name
            views.Sort(New viewNameComparer)

            data("views") = views

            If sendLookup Then
                ' The lookup reuses the sorted views, with reportName as the display and reportKey
                ' as the value.
                Dim lookupDisplay As Array = LookupUtils.packageLookupList(views.ToArray, "reportName", "reportKey", "", "", "", False, False, 0, "All", "")
                data.Add("lookupDisplay", lookupDisplay)
            End If

            Return Me.setResponse()

        End Function

        ''' <summary>
        ''' Parses either a file path or an XML string and converts its root element. Load errors
        ''' are not caught here and reach the caller.
        ''' </summary>
        Private Function XMLToASObject(ByVal val As String, Optional ByVal stringIsPath As Boolean = False) As ASObject

            Dim xDoc As New XmlDocument
            ' With no resolver, external resources referenced by the document are not fetched
            ' while loading.
            xDoc.XmlResolver = Nothing
            If stringIsPath Then
                xDoc.Load(val)
            Else
                xDoc.LoadXml(val)
            End If

            Return XMLToASObject(xDoc.DocumentElement())

        End Function

        ' Recursive function to convert XML to generic object for
        ' serialization back to client
        Private Function XMLToASObject(ByVal node As XmlNode) As ASObject
            ' Every node, whether an element, text or another kind, yields an object with at least
            ' nodeName.
            Dim obj As New ASObject
            Dim temp As ASObject

            Try

                ' The node name is always needed whether or not the node is 
                ' a leaf 
                obj("nodeName") = node.Name

                ' Text nodes have Nothing for Attributes, so this check lets them pass through.
                If node.Attributes IsNot Nothing Then
                    ' Load attributes in node into obj members
                    For Each attr As XmlAttribute In node.Attributes
                        ' Attribute values are already XML-decoded and are then HTML-decoded
                        ' again, so "&amp;lt;" in the source arrives as "<".
                        obj(attr.Name) = System.Web.HttpUtility.HtmlDecode(attr.Value)
                    Next
                End If

                ' Load all descendants of the current node into child ASObjects
                Dim childNodes As New ArrayList

                ' This is an end node if and only if 
                ' 1. It contains inner text AND
                ' 2. It has no inner xml
                If (node.InnerText.Length > 0 And node.InnerXml.Length = 0) Then
                    obj("innerText") = System.Web.HttpUtility.HtmlDecode(node.InnerText)
                Else
                    ' Each child is converted recursively, so the depth of the result matches the
                    ' XML, and an empty element gets an empty children list.
                    If node.ChildNodes IsNot Nothing Then
                        For Each child As XmlNode In node.ChildNodes
                            temp = XMLToASObject(child)
                            childNodes.Add(temp)
                        Next
                    End If

                    obj("children") = childNodes
                End If
            Catch ex As Exception
                ' A failure is only printed, and the partly filled object is still returned. A
                ' failing child therefore appears as a truncated entry in its parent's children.
                Debug.Print(ex.Message)
            End Try

            Return obj

        End Function

    End Class

End Namespace
