' Handles company admin requests from the client: saving a security group's calendar folder
' rights, loading the app menu, listing and switching labs, and loading transaction preferences.
' Each public method first calls initRequest and returns the prepared response if it fails. Most
' then check a right, run queries or stored procedures through the shared db object, and put the
' results into data or tables before returning the response. The db parameters are reset before
' each query. Private helpers parse Views.xml into nested ASObjects, cache them in Application
' state, and filter the report views by the company's Customizations string.
Imports System.Web
Imports System.Xml
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin
Partial Public Class Company
    Inherits RemoteObjectHandler

    Public Function updateCalendarRights(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        ' A blank or missing SecurityGroupKey becomes 0, and that 0 is then used as the EntityKey
        ' for every row written below.
        Dim securityGroupKey As Long = u.OverrideBlank(parms("SecurityGroupKey"), 0, "")
        ' Each element is read as a keyed object with EntityKey, CanView, CanAdd and CMFolderKey.
        ' Any of these that is blank is read as 0.
        Dim calendarRights As Array = parms("calendarRights")
        Dim entityKey As Long, canView, canAdd As Integer, cmFolderKey As Long

        Dim sql As String

        Dim calendarObject
        For Each calendarObject In calendarRights
            entityKey = u.OverrideBlank(calendarObject("EntityKey"), 0, "")
            canView = u.OverrideBlank(calendarObject("CanView"), 0, "")
            canAdd = u.OverrideBlank(calendarObject("CanAdd"), 0, "")
            cmFolderKey = u.OverrideBlank(calendarObject("CMFolderKey"), 0, "")
            ' A row is skipped entirely when EntityKey, CanView and CanAdd are all zero.
            ' CMFolderKey is not part of this test.
            If entityKey > 0 Or canView > 0 Or canAdd > 0 Then
                ' When both flags are zero but EntityKey is set, the group's security row for the
                ' folder is deleted rather than stored with zero flags. For example, EntityKey 7,
                ' CanView 0, CanAdd 0 leads to a delete.
                If canView = 0 And canAdd = 0 Then
                    'Delete
                    db.RemoveParameters(False)
                    db.AddParameter("@cmFolderKey", cmFolderKey, 0, 0)
                    db.AddParameter("@securityGroupKey", securityGroupKey, 0, 0)
                    sql = "delete tCMFolderSecurity where CMFolderKey = @cmFolderKey and Entity = 'tSecurityGroup' and EntityKey = @securityGroupKey"
                    db.ExecNonQuery(CommandType.Text, sql, True)
                Else
                    'Update
                    db.RemoveParameters(False)
                    db.AddParameter("@CMFolderKey", cmFolderKey, 0, 0)
                    db.AddParameter("@Entity", "tSecurityGroup", 0, 0)
                    db.AddParameter("@EntityKey", securityGroupKey, 0, 0)
                    ' The Integer flags are passed as Long values to the stored procedure.
                    db.AddParameter("@CanView", CLng(canView), 0, 0)
                    db.AddParameter("@CanAdd", CLng(canAdd), 0, 0)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptCMFolderSecurityUpdate", True)
                End If
            End If
        Next

        'Get Home page data
        db.RemoveParameters(False)
        db.AddParameter("@securityGroupKey", securityGroupKey, 0, 0)
        db.AddParameter("@companyKey", companyKey, 0, 0)
        ' Counts active users in this company whose calendar folder grants this group view or add.
        ' Because of the left join, a folder with no security row has both isnull terms equal to
        ' 0, so it is not counted. A row with CanView 1 and CanAdd 0 sums to 1 and is counted.
        sql = "Select count(u.UserKey) as UserCalendarCount " & vbCrLf
        sql &= " from   tUser u (nolock) " & vbCrLf
        sql &= " inner join tCMFolder f (nolock) on u.UserKey = f.UserKey and f.Entity = 'tCalendar' " & vbCrLf
        sql &= " left outer join tCMFolderSecurity fsec (nolock) on f.CMFolderKey = fsec.CMFolderKey and fsec.Entity = 'tSecurityGroup' " & vbCrLf
        sql &= " and fsec.EntityKey = @securityGroupKey " & vbCrLf
        sql &= " where u.CompanyKey = @companyKey " & vbCrLf
        sql &= " and   u.Active = 1 " & vbCrLf
        sql &= " and   isnull(fsec.CanView, 0) + isnull(fsec.CanAdd, 0) > 0 " & vbCrLf
        Dim userCalendarCount As Integer = db.ExecScalar(CommandType.Text, sql)

        ' The client gets the recount made after all the updates above, not a value taken from the
        ' request.
        data.Add("UserCalendarCount", userCalendarCount)

        Return setResponse()
    End Function

    Public Function loadMenu(request As ASObject) As ASObject
        If initRequest(request, True, True) = False Then Return response

        db.RemoveParameters(False)
        db.AddParameter("@UserKey", userKey, 0, 0)
        ' The menu is requested with AllItems set to 1 and IncludeFolders set to 0 for the current
        ' user.
        db.AddParameter("@AllItems", 1, 0, 0)
        db.AddParameter("@IncludeFolders", 0, 0, 0)
        ' A blank version parameter is sent as 1.
        db.AddParameter("@Version", u.OverrideBlank(parms("version"), 1, ""), 0, 0)
        addTable(db.ExecuteDataTable("sptAppMenuGet"), "menu", "")

        Return setResponse()
    End Function


    Private Function loadViews() As Array
        Dim views As ASObject
        Dim viewList As New ArrayList
        Dim customizations As String = ""

        ' Views.xml is parsed again when nothing is cached yet, or when the ForceViewReload app
        ' setting is non-blank. The write to Application state is done inside Lock and UnLock.
        If IsNothing(HttpContext.Current.Application("views")) Or u.OverrideBlank(u.GetAppSetting("ForceViewReload")).Length > 0 Then
            Dim filepath As String = u.AppPhysicalPath()
            views = XMLToASObject(filepath + "Views.xml", True)
            HttpContext.Current.Application.Lock()
            HttpContext.Current.Application("views") = views
            HttpContext.Current.Application.UnLock()
        Else
            views = HttpContext.Current.Application("views")
        End If

        ' If this query throws, the exception is swallowed and customizations stays empty. Then
        ' only views without a Customization attribute pass the filter below.
        Try
            db.RemoveParameters(False)
            db.AddParameter("@companyKey", companyKey, 0, 0)
            Dim sql As String = "select isnull(Customizations, '') as Customizations from tPreference (nolock) where CompanyKey = @companyKey"
            customizations = db.ExecScalar(CommandType.Text, sql)
        Catch ex As Exception
        End Try

        Dim nodeName, viewDescription, viewType, customization As String
        Dim viewKey As Long
        Dim viewObject As ASObject
        For Each child In views("children")
            nodeName = child("nodeName")
            If nodeName = "standard" Then Continue For

            ' The first character of the node name is dropped and the rest is parsed as the key.
            ' For example, "v12" gives 12.
            viewKey = CLng(nodeName.Substring(1))
            viewDescription = child("Description")
            viewType = child("Type")
            customization = u.OverrideBlank(child("Customization"), "")
            ' Only report views are kept. A view with a Customization value is kept only if that
            ' text occurs anywhere in the company's string. For example, "XYZ" inside "ABC,XYZ"
            ' gives InStr 5, which is greater than 0.
            If viewType = "report" And (customization = "" Or InStr(customizations, customization) > 0) Then
                viewObject = New ASObject
                viewObject("Description") = viewDescription
                viewObject("ViewKey") = viewKey
                viewList.Add(viewObject)
            End If
        Next

        Return viewList.ToArray
    End Function


    ''' <summary>
    ''' val is treated as a file path when stringIsPath is True, and as XML text otherwise. The root
    ''' element is then converted recursively.
    ''' </summary>
    Private Function XMLToASObject(val As String, Optional stringIsPath As Boolean = False) As ASObject
        Dim doc As New Xml.XmlDocument()
        If stringIsPath Then
            doc.Load(val)
        Else
            doc.LoadXml(val)
        End If
        Return XMLToASObject(doc.DocumentElement)
    End Function

    ''' <summary>
    ''' Builds an ASObject holding nodeName and each attribute with its value HTML-decoded. A node
    ''' with text but no inner markup gets innerText. Any other node gets a children list of its
    ''' converted child nodes, so a leaf object has no children key.
    ''' </summary>
    Private Function XMLToASObject(node As XmlNode) As ASObject
        Dim obj As New ASObject
        Dim nodeList As New ArrayList
        Try
            obj("nodeName") = node.Name

            If Not node.Attributes Is Nothing Then
                For Each attr As XmlAttribute In node.Attributes
                    obj(attr.Name) = HttpUtility.HtmlDecode(attr.Value)
                Next
            End If

            If node.InnerText.Length > 0 And node.InnerXml.Length = 0 Then
                obj("innerText") = HttpUtility.HtmlDecode(node.InnerText)
            Else
                If Not node.ChildNodes Is Nothing Then
                    For Each child As XmlNode In node.ChildNodes
                        Dim childObject As ASObject = XMLToASObject(child)
                        nodeList.Add(childObject)
                    Next
                End If
                obj("children") = nodeList
            End If
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try

        Return obj
    End Function


    ''' <summary>
    ''' Packs a table name with an old and a new key into a single map entry.
    ''' </summary>
    Private Function createMapItem(oldKey As String, newKey As String, tableName As String) As ASObject
        Dim map As New ASObject
        map("table") = tableName
        map("NewKey") = newKey
        map("OldKey") = oldKey
        Return map
    End Function

    Public Function loadLabs(request As ASObject) As ASObject
        If (initRequest(request, True, False) = False) Then Return response
        ' Listing labs requires the adminsetup_acctinfo right, while changing them in setLab
        ' requires adminsetup_globaloptions.
        If checkAccess("", 0, "adminsetup_acctinfo", True, False, False, "") = False Then Return setResponseAccessDenied()

        packageSetup(data, "", "", "", "", "")

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        addTable(db.ExecuteDataTable("sptLabGetCompanyList"), "list", "")

        Return setResponse()
    End Function

    Public Function setLab(request As ASObject) As ASObject
        If (initRequest(request, True, False) = False) Then Return response
        If checkAccess("", 0, "adminsetup_globaloptions", True, False, False, "") = False Then Return setResponseAccessDenied()
        ' "labon" and "laboff" call sptLabUpdate with HasLab set to 1 or 0. Any other action
        ' changes nothing and just reloads the list.
        Select Case parms("action")
            Case "labon"
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                db.AddParameter("@LabKey", parms("LabKey"), 0, 0)
                db.AddParameter("@HasLab", 1, 0, 0)
                db.ExecNonQuery("sptLabUpdate")

            Case "laboff"
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                db.AddParameter("@LabKey", parms("LabKey"), 0, 0)
                db.AddParameter("@HasLab", 0, 0, 0)
                db.ExecNonQuery("sptLabUpdate")

        End Select

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        addTable(db.ExecuteDataTable("sptLabGetCompanyList"), "list", "")

        ' This method ends with setEndTime and returns response directly, instead of calling
        ' setResponse.
        setEndTime()

        Return response
    End Function

    Public Function loadTransPrefs(request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then Return response
        If Not hasRight("adminsetup_globaloptionslists", True) Then Return setResponseAccessDenied()

        ' The setup package is added only when the client has not already marked "loaded".
        If Not loaded("loaded") Then
            packageSetup(data, "showAdvancedPrefOptions", "adminsetup_templates", "UseBillingTitles,Customizations,RequireActivityType,AvalaraEnabled", "", "tActivityType")
        End If


        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim dr As DataRow = db.ExecuteDataRow("sptPreferenceGetApp")

        'Get the timezone index from company
        Dim timeZoneIndex As Long = 35 '////Eastern Standard Time
        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim drc As DataRow = db.ExecuteDataRow("sptCompanyGet")
        If Not drc Is Nothing Then
            ' A null TimeZoneIndex on the company row keeps the default of 35.
            timeZoneIndex = u.OverrideNull(drc("TimeZoneIndex"), 35)
        End If

        Dim timeZoneHelper As New GALTEVIO.Framework.TimeZoneUtil
        ' The index is checked again for blank, falling back to 35, before the name is looked up.
        Dim timeZoneName As String = timeZoneHelper.TimeZoneName(u.OverrideBlank(timeZoneIndex, 35, ""))
        data("CompanyTimeZoneName") = timeZoneName


        'Format these as local time strings based on timeZoneIndex obtained above.
        u.RowToLocalTime(dr,
                         "MissingTime,MissingTimeSheet,UnsubmittedTimeSheet,BudgetUpdate,MissingApproval," &
                         "DeliverableStatus,TaskReminder,RescheduleProjects,MyItemsToApprove,ToDoReminder",
                         timeZoneIndex)

        ' The preferences object must exist at this point, because the password decryption and the
        ' WebDAV options below are written into it.
        data("preferences") = getASObjectFromDataRow(dr, False)
        'We have to decrypt the password before passing it back.
        data("preferences")("SMTPPassword") = u.Decrypt(u.OverrideNull(data("preferences")("SMTPPassword")), True, False)

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        addTable(db.ExecuteDataTable("sptEmailOptionGetAll"), "emailOptions", "")

        db.RemoveParameters(False)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        db.AddParameter("@DefaultEnabled", 0, 0, 0)
        addTable(db.ExecuteDataTable("sptPreferenceRTNGet"), "rtn", "")

        ' The WebDAV server options for the company are added under preferences, not as a separate
        ' top-level key.
        Dim dvri As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, 0)
        data("preferences")("webDAVServerOptions") = dvri

        Return response
    End Function

End Class

End Namespace
