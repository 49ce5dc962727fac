' Handles the API's marketing-list ("groups") endpoints: GET lists groups or members, POST adds
' groups or members in batches, and DELETE removes one user from a list. Each handler reads the
' route from the slash-separated path, filters from the query string, and batch items from
' parms("array"). The work goes either through a WJAPP.Modules.CM.Groups instance with a
' RemoteObjectRequest carrying the caller's company and user keys, or through stored procedures
' run directly on d. Callers name lists by their text name, and sptMarketingListGetByName turns
' that name into a MarketingListKey. Results are not returned; they accumulate in the shared data
' dictionary or via appendSuccess and appendError.
Imports WJAPP.Modules.Projects
Imports System.IO
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class Groups : Inherits APIBase
    Sub New(ByVal path As String)
        MyBase.New()
        Me.path = path
    End Sub
    Public Overrides Sub getHandler()
        ' The request object is reused for every module call in this method, so each call below
        ' clears its parameters first.
        Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim dT As New DataTable
        ' Example: "a/b/c/groups/member/recent" splits into six segments, so index 4 is "member"
        ' and the last segment is "recent", which selects the recently-added-users branch.
        Dim pathAry As Array = u.OverrideBlank(path).Split("/")
        Dim marketingListKey As Long = 0
        Dim gp As New WJAPP.Modules.CM.Groups
        ' Paths with four or fewer segments, or whose fifth segment is not "member", fall through
        ' to the full group list.
        If pathAry.Length > 4 Then
            Dim extendPath As Object = pathAry(4).ToLower
            If extendPath = "member" Then
                Dim lastPath As Object = pathAry(pathAry.Length - 1).ToLower
                If lastPath = "recent" Then
                    r.clearParams()
                    Dim tmp As ASObject = gp.getRecentAddedUsers(r)
                    ' The module answers with a nested ASObject whose "data"/"list" entry holds
                    ' the rows as a DataTable.
                    dT = tmp("data")("list")
                    Dim ari As New ArrayList
                    ' The converted rows are wrapped as the single element of an outer ArrayList,
                    ' the same shape used for "marketingGroups".
                    ari.Add(getArrayListFromDataTable(dT))
                    data.Add("members", ari)
                Else
                    Try
                        ' If groupName is missing or empty, no "members" entry is added and no
                        ' error is recorded either.
                        If request.QueryString.HasKeys Then
                            If request.QueryString("groupName") IsNot Nothing Then
                                If request.QueryString("groupName").Length > 0 Then
                                    d.RemoveParameters()
                                    d.AddParameter("@CompanyKey", companyKey)
                                    d.AddParameter("@ListName", request.QueryString("groupName"))
                                    Dim dR As DataRow = d.ExecuteDataRow("sptMarketingListGetByName")

                                    ' When no list has that name, marketingListKey stays 0 and
                                    ' that 0 is still passed to the groups query below.
                                    If d.Populated Then
                                        marketingListKey = dR("MarketingListKey")
                                    End If
                                    d.RemoveParameters()
                                    d.AddParameter("@CompanyKey", companyKey)
                                    d.AddParameter("@MarketingListKey", u.OverrideBlank(marketingListKey, 0L, ""))
                                    dT = d.ExecuteDataTable("sptMarketingListListGetGroups")
                                    Dim a As New ArrayList
                                    a.Add(getArrayListFromDataTable(dT))
                                    data.Add("members", a)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Any failure in the name lookup or the group query is reported as one
                        ' generic error; data keeps whatever was added before the failure.
                        appendError("Unknown error: " + ex.Message)
                    Finally

                    End Try
                End If
            Else
                'Return all groups
                dT = getListOfGroups(r, gp)
            End If
        Else
            'Return all groups
            dT = getListOfGroups(r, gp)
        End If
    End Sub
    ''' <summary>
    ''' Loads the dashboard through the module, publishes its rows under "marketingGroups" in data,
    ''' and also returns the raw table.
    ''' </summary>
    Private Function getListOfGroups(ByVal ro As GALTEVIO.Framework.RemoteObjectRequest, ByVal g As WJAPP.Modules.CM.Groups) As DataTable

        ro.clearParams()
        Dim tmp As ASObject = g.loadDashboard(ro)
        ' Assigning to the function name sets the return value, which the next lines then read
        ' back as a local.
        getListOfGroups = tmp("data")("list")
        Dim group As New ArrayList
        group.Add(getArrayListFromDataTable(getListOfGroups))
        data.Add("marketingGroups", group)

    End Function
    Private Sub getListOfGroups()


    End Sub
    Public Overrides Sub postHandler()
        log("Inside post handler", context.Request.HttpMethod)

        Dim g As New WJAPP.Modules.CM.Groups
        Dim resp As New ASObject
        Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)


        ' Whole-batch limits: 101 or more items are rejected with -500 and TOO_MANY_REQUESTS, and
        ' an empty array with -501 and BAD_REQUEST; in both cases no item is processed.
        If parms("array").Length > 100 Then
            resp.Clear()
            resp.Add("error", responseErrors(-500, "marketingList"))

            appendError(resp)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            resp.Clear()
            resp.Add("error", responseErrors(-501, "marketingList"))
            appendError(resp)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else

            Dim pathAry As Array = u.OverrideBlank(path).Split("/")
            ' Only the final path segment picks the action, so ".../groups/member" adds members
            ' and any other ending creates lists.
            Dim lastPath As Object = pathAry(pathAry.Length - 1).ToLower
            If lastPath = "member" Then
                addMember(resp, ro, g)
            Else
                'Add group
                addGroup(resp, ro, g)
            End If

        End If

    End Sub
    Public Overrides Sub putHandler()

    End Sub
    Public Overrides Sub deleteHandler()
        ' Deletes are refused unless the AllowAPIDeletes app setting converts to True; a missing
        ' or unparsable value falls back to False.
        Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If allowDeletes = False Then
            responseInvalid()
            Return
        End If
        Dim g As New WJAPP.Modules.CM.Groups, r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim resp As New ASObject
        Try
            ' Each way of missing or leaving empty the marketingList query value records error
            ' code -504 and deletes nothing.
            If request.QueryString.HasKeys Then
                If request.QueryString("marketingList") IsNot Nothing Then
                    If request.QueryString("marketingList").Length > 0 Then

                        Dim addr As New ASObject, addrs As New List(Of ASObject)
                        Dim userKey As Long = 0, dR As DataRow, marketingListKey As Long = 0
                        d.RemoveParameters()
                        d.AddParameter("CompanyKey", companyKey)
                        d.AddParameter("ListName", request.QueryString("marketingList"))
                        dR = d.ExecuteDataRow("sptMarketingListGetByName")
                        If d.Populated Then
                            marketingListKey = dR("MarketingListKey")
                        End If
                        dR = Nothing
                        ' When no user matches the email query value, userKey stays 0 and the
                        ' removal below still runs with EntityKey 0.
                        dR = ag.GetUserRowByEmail(companyKey, request.QueryString("email"))
                        If Not IsNothing(dR) Then
                            userKey = dR("UserKey")
                        End If
                        ' removeSelected takes an array of entity references, so the single user
                        ' is wrapped as one {Entity, EntityKey} item.
                        addr.Add("Entity", "tUser")
                        addr.Add("EntityKey", userKey)
                        addrs.Add(addr)
                        r.clearParams()
                        r.addParam("MarketingListKey", marketingListKey)
                        r.addParam("selected", addrs.ToArray)
                        g.removeSelected(r)
                        ' The success message is added as soon as removeSelected returns without
                        ' throwing; an exception anywhere above goes to the catch instead.
                        resp.Add("message", "Address Deleted.")
                        appendSuccess(resp)
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " + ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Processes each batch item on its own: invalid items get a -502 error and are skipped, while
    ''' valid items are written and echoed back as a success entry.
    ''' </summary>
    Private Sub addMember(ByVal resp As ASObject, ByVal ro As GALTEVIO.Framework.RemoteObjectRequest, ByVal g As WJAPP.Modules.CM.Groups)
        Try
            For Each member In parms("array")
                ' An item needs either groupKey or groupName plus an email; either failure yields
                ' the same -502 error.
                If u.OverrideBlank(member("groupKey")).Length = 0 And u.OverrideBlank(member("groupName")).Length = 0 Then 'Check if group key is available or not
                    resp.Clear()
                    resp.Add("error", responseErrors(-502, "marketingList"))
                    appendError(resp)
                    Continue For
                ElseIf u.OverrideBlank(member("email")).Length = 0 Then
                    resp.Clear()
                    resp.Add("error", responseErrors(-502, "marketingList"))
                    appendError(resp)
                    Continue For
                End If

                Dim r As DataRow, memberUserKey As Long
                ' When both are supplied, groupName wins and overwrites groupKey with the
                ' encrypted key of the named list.
                If u.OverrideBlank(member("groupName")).Length > 0 Then ' If group name is available then look for the group by the name since apps use the names instead of keys
                    d.RemoveParameters()
                    d.AddParameter("CompanyKey", companyKey)
                    d.AddParameter("ListName", member("groupName"))
                    r = d.ExecuteDataRow("sptMarketingListGetByName")
                    ' The key is stored encrypted so every item carries groupKey in one form; it
                    ' is decrypted again for the update below.
                    member("groupKey") = APIBase.Encrypt(r("MarketingListKey"))
                End If

                d.RemoveParameters()
                d.AddParameter("CompanyKey", companyKey)
                d.AddParameter("Email", member("email"))
                r = d.ExecuteDataRow("sptUserGetByEmail")
                ' If no user has the email, memberUserKey keeps its default of 0 and the update
                ' still runs.
                If d.Populated Then
                    memberUserKey = r("UserKey")
                Else
                End If

                d.RemoveParameters()
                d.AddParameter("@MarketingListKey", Decrypt(member("groupKey")))
                d.AddParameter("@Entity", "tUser")
                d.AddParameter("@EntityKey", memberUserKey)
                d.AddParameter("@Selected", 1)
                ' Me.userKey is the caller making the change, not the member being added.
                d.AddParameter("@UserKey", Me.userKey)
                d.ExecNonQuery("sptMarketingListListUpdate")


                Dim respS As New ASObject
                ' The echoed item includes groupKey in encrypted form, including keys filled in
                ' from a groupName.
                respS.Add("data", member)

                appendSuccess(respS)

            Next
        Catch ex As Exception
            ' The Try wraps the whole loop, so one exception ends the batch; items written before
            ' it stay written and have already been reported.
            Dim respE As New ASObject
            respE.Add("error", ex.Message)
            appendError(respE)
        End Try
    End Sub
    ''' <summary>
    ''' Creates one list per batch item via the module's addList and reports each outcome
    ''' separately; unlike addMember there is no Try, so an exception leaves the loop and goes to
    ''' the caller.
    ''' </summary>
    Private Sub addGroup(ByVal resp As ASObject, ByVal ro As GALTEVIO.Framework.RemoteObjectRequest, ByVal g As WJAPP.Modules.CM.Groups)
        For Each member In parms("array")
            ' listName is the only required field; listID is passed on as given, even when absent.
            If u.OverrideBlank(member("listName")).Length = 0 Then 'Check if group key is available or not
                resp.Clear()
                resp.Add("error", responseErrors(-502, "marketingList"))
                appendError(resp)
                Continue For
            End If
            resp.Clear()
            ro.clearParams()
            ro.addParam("ListName", member("listName"))
            ro.addParam("ListID", member("listID"))
            ' resp is rebound to the module's reply, which replaces only this local reference and
            ' not the caller's object.
            resp = g.addList(ro)
            ' A returned MarketingListKey greater than 0 means the list was created; otherwise the
            ' reply's first error message is reported.
            If u.OverrideBlank(resp("data")("MarketingListKey"), 0L) > 0 Then
                Dim respS As New ASObject
                respS.Add("marketingListKey", Encrypt(resp("data")("MarketingListKey")))
                respS.Add("data", member)
                appendSuccess(respS)
            Else
                Dim respE As New ASObject
                respE.Add("error", resp("errors")(0)("message").ToString)
                appendError(respE)
            End If
        Next
    End Sub

End Class
End Namespace
