' Serves marketing lists to a remote client: it creates, reads, copies, deletes and renames lists,
' removes members, adds activities for members, and exports rows to a CSV file. Every function
' starts with initRequest. Functions that act on an existing list first check its MarketingListKey
' with checkAccess against tMarketingList and stop with an error or an access-denied reply if that
' fails. Database work goes through the d helper, which is cleared with RemoveParameters before
' each call. Activities are written by building a new RemoteObjectRequest and passing it to an
' ActivityBase instance.
Imports System.Text
Imports GALTEVIO.Framework
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.CM
Public Class Groups
    Inherits GALTEVIO.Framework.RemoteObjectHandler

  ''' <summary>
  ''' Overrides the base property so this handler reports useMarketingLists as its right.
  ''' </summary>
  Protected Overrides ReadOnly Property actionRightID() As String
    Get
      Return "useMarketingLists"
    End Get
  End Property

  ''' <summary>
  ''' Lists the company's marketing lists under the name list.
  ''' </summary>
  Public Function loadDashboard(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    addTable(d.ExecuteDataTable("sptMarketingListGetList"), "list")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Returns recently added list entries for the company, also under the name list, from a
  ''' different procedure.
  ''' </summary>
  Public Function getRecentAddedUsers(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    addTable(d.ExecuteDataTable("spApiMarketingListListGetRecent"), "list")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Returns one list as three tables in a fixed order: header, users and leads. A blank key
  ''' becomes 0 before checkAccess. A failed check returns a not-found message, not access denied,
  ''' and the pipe-delimited text goes to appendError as is.
  ''' </summary>
  Public Function loadGroup(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then

      appendError("|0|That group could not be found.|")
      Return setResponse()

    End If

    If Not loaded("loaded") Then packageSetup(data, "", "adminUserSettings", "", "marketinggroups", "")

    d.RemoveParameters()

    d.AddParameter("@MarketingListKey", MarketingListKey)

    ' Table positions 0, 1 and 2 must match the result sets of sptMarketingListGet, because
    ' DataSet.Tables throws on an index it does not have.
    Dim ds As DataSet
    ds = d.ExecuteDataset("sptMarketingListGet")

    addTable(ds.Tables(0), "header")
    addTable(ds.Tables(1), "users")
    addTable(ds.Tables(2), "leads")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Creates a list by calling the update procedure with key 0 and null ListID and ColumnDef. The
  ''' procedure's return value is handed back as MarketingListKey.
  ''' </summary>
  Public Function addList(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    d.RemoveParameters()
    d.AddParameter("@MarketingListKey", 0)
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ListName", parms("ListName"))
    d.AddParameter("@ListID", DBNull.Value)
    d.AddParameter("@ColumnDef", DBNull.Value)
    d.ExecNonQuery("sptMarketingListUpdate")
    data.Add("MarketingListKey", d.ReturnValue)

    Return setResponse()

  End Function

  ''' <summary>
  ''' Reads the list rather than changing it. After the access check it returns the first two result
  ''' sets as header and detail.
  ''' </summary>
  Public Function removeRows(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@MarketingListKey", MarketingListKey)

    Dim ds As DataSet
    ds = d.ExecuteDataset("sptMarketingListGet")

    addTable(ds.Tables(0), "header")
    addTable(ds.Tables(1), "detail")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Copies the list through sptMarketingListCopy and returns the procedure's return value as
  ''' newKey.
  ''' </summary>
  Public Function copyList(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@MarketingListKey", MarketingListKey)
    d.ExecNonQuery("sptMarketingListCopy")
    data("newKey") = d.ReturnValue

    Return setResponse()

  End Function

  Public Function deleteList(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@MarketingListKey", MarketingListKey)
    d.ExecNonQuery("sptMarketingListDelete")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Makes one update call per selected entry, with Selected set to 0 and the caller's userKey.
  ''' Each element must be an ASObject carrying Entity and EntityKey. For example, two selected rows
  ''' give two procedure calls, and parameters are cleared before each one.
  ''' </summary>
  Public Function removeSelected(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then Return setResponseAccessDenied()

    Dim selected As Array = parms("selected")
    Dim d1 As ASObject
    Dim count As Int64

    For count = 0 To selected.Length - 1

      d1 = selected(count)

      d.RemoveParameters()
      d.AddParameter("@MarketingListKey", MarketingListKey)
      d.AddParameter("@Entity", d1("Entity"))
      d.AddParameter("@EntityKey", d1("EntityKey"))
      d.AddParameter("@Selected", 0)
      d.AddParameter("@UserKey", userKey)
      d.ExecNonQuery("sptMarketingListListUpdate")

    Next

    Return setResponse()

  End Function

  ''' <summary>
  ''' Saves the name, ID and column definition through the same procedure addList uses, but with the
  ''' existing key. Each request value is wrapped by DBValue, and ColumnDef is typed as
  ''' SqlDbType.Text.
  ''' </summary>
  Public Function saveHeader(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then Return setResponseAccessDenied()

    d.RemoveParameters()

    d.RemoveParameters()
    d.AddParameter("@MarketingListKey", MarketingListKey)
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ListName", DBValue(parms("ListName")))
    d.AddParameter("@ListID", DBValue(parms("ListID")))
    d.AddParameter("@ColumnDef", SqlDbType.Text, DBValue(parms("ColumnDef")))
    d.ExecNonQuery("sptMarketingListUpdate")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Adds an activity linked to list members. When createOption is 0, one activity is created whose
  ''' links carry every selected entry as insertedItems. Any other value creates one activity per
  ''' entry, each linking only that entry.
  ''' </summary>
  Public Function addActivity(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim MarketingListKey As Int64 = OverrideBlank(parms("MarketingListKey"), 0)
    Dim activity As ASObject = parms("activity")
    Dim selected As Array = parms("selected")
    Dim CreateOption As Int64 = OverrideBlank(activity("createOption"), 0)

    If Not checkAccess("tMarketingList", MarketingListKey) Then Return setResponseAccessDenied()

    Dim activityClass As New GALTEVIO.Framework.ActivityBase
    Dim request2 As New RemoteObjectRequest(companyKey, userKey)
    Dim response2 As New ASObject

    If CreateOption = 0 Then

      request2.addParam("activity", parms("activity"))

      response2("insertedItems") = selected
      request2.addParam("links", response2)

      activityClass.update(request2)

    Else

      Dim d1 As ASObject
      Dim dynamicList As ArrayList
      Dim count As Int64

      ' The request's own activity object is edited on each pass. A tUser entry sets ContactKey
      ' and removes UserLeadKey, and any other entity does the reverse, so the previous pass's key
      ' never carries over. For example, tUser 5 followed by another entity with key 9 gives one
      ' activity with ContactKey 5 and one with UserLeadKey 9.
      For count = 0 To selected.Length - 1

        ' A new RemoteObjectRequest is built on each pass, so each update call gets only this
        ' pass's activity and links.
        request2 = New RemoteObjectRequest(companyKey, userKey)

        d1 = selected(count)

        If d1("Entity") = "tUser" Then
          parms("activity").Remove("UserLeadKey")
          parms("activity")("ContactKey") = d1("EntityKey")
        Else
          parms("activity").Remove("ContactKey")
          parms("activity")("UserLeadKey") = d1("EntityKey")
        End If

        ' The entry is wrapped in a one-element array so that insertedItems has the same array
        ' shape as in the createOption 0 branch.
        dynamicList = New ArrayList
        dynamicList.Add(d1)

        response2 = New ASObject
        response2("insertedItems") = dynamicList.ToArray

        request2.addParam("activity", parms("activity"))

        request2.addParam("links", response2)

        activityClass.update(request2)

      Next

    End If

    Return setResponse()

  End Function

  ''' <summary>
  ''' Writes client-supplied rows to a CSV file in a new folder under ~/report_files, named by
  ''' UniqueName, and returns the file's virtual path as fileName. The header row is the quoted
  ''' column names. Each data row reads l(row)(column) through OverrideBlank, doubles any embedded
  ''' quotes and quotes every field, so He said "hi" is written as "He said ""hi""". No database
  ''' call is made.
  ''' </summary>
  Public Function exportList(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim l As Array = parms("list")
    Dim c As Array = parms("columns")
    Dim sb As New StringBuilder
    Dim row As String = ""

    Dim exportPath As String
    Dim exportFolder As String
    Dim exportFileName As String

    Dim count As Int64
    Dim row2 As Int64

    For count = 0 To c.Length - 1
      If row.Length > 0 Then row += ","
      row = row + """" + c(count) + """"
    Next

    sb.AppendLine(row)

    For row2 = 0 To l.Length - 1
      row = ""
      For count = 0 To c.Length - 1
        If row.Length > 0 Then row += ","
        row = row + """" + Replace(OverrideBlank(l(row2)(c(count))), """", """""") + """"
      Next
      sb.AppendLine(row)
    Next

    exportPath = HttpContext.Current.Server.MapPath("~/report_files")
    exportFolder = UniqueName()
    ' The name comes from listName, or ExportList if that is blank, with spaces, slashes, colons
    ' and backslashes removed. For example, Q1 / West: List becomes Q1WestList.csv.
    exportFileName = Replace(Replace(OverrideBlank(parms("listName"), "ExportList") + ".csv", " ", ""), "/", "")
    exportFileName = Replace(exportFileName, ":", "")
    exportFileName = Replace(exportFileName, "\", "")
    ' fileName is set before the write, so it is returned even when folder creation fails and an
    ' error is appended.
    data("fileName") = VirtualPathUtility.ToAbsolute("~/report_files/") + exportFolder + "/" + exportFileName

    ' The file is written only when FolderExists, called with True for the joined folder path,
    ' returns True.
    If FolderExists(EndsWith(exportPath, "\") + exportFolder, True) Then
      WriteToFile(EndsWith(exportPath, "\") + exportFolder + "\" + exportFileName, sb.ToString)
    Else
      appendError("The system was unable to create folder " + EndsWith(exportPath, "\") + exportFolder)
    End If

    ' Returns response directly after setEndTime instead of going through setResponse as the other
    ' functions do.
    setEndTime()

    Return response

  End Function

  ''' <summary>
  ''' Runs initRequest here and again inside addList with the same request, so the result is a new
  ''' list named from ListName.
  ''' </summary>
  Public Function updateEDI(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Return addList(request)

  End Function


End Class
End Namespace
