Imports GALTEVIO.Modules
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Email
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common


Namespace Global.GALTEVIO.Framework.EmailMarketing

    Public Class EmmaJSON
        Inherits EmailMarketingBase

        ''' <summary>
        ''' Every endpoint is built as HOST_URL/{SystemID}/..., so SystemID must be set before any
        ''' call.
        ''' </summary>
        Dim HOST_URL As String = "https://api.e2ma.net"
        Dim HOST_SSL As Boolean = True
        Dim HOST_PORT As Integer = 443

        'Emma has an hourly rate limit of 500 requests which we should not exceed.
        'Based on help desk email response we have a problem with requests that take longer that 16.8 seconds. so limit 214 requests per hour.
        Dim emmaRequestCounter As Integer = 0

        Dim responseBB As ASObject 'this object holds the bounce backs responses for reuse in other steps
        Dim responseOO As ASObject 'this object holds the opt out responses for reuse in other steps

        ''' <summary>
        ''' mailingSetup is loaded here once. Every public method checks it again before use,
        ''' because it may still be Nothing.
        ''' </summary>
        Public Sub New(ByVal dataAccess As DAL, ByVal compKey As Long, ByVal uKey As Long, ByVal app As String)
            d = dataAccess
            companyKey = compKey
            userKey = uKey
            application = app
            If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
        End Sub

#Region "News - Responses (click, bounces, opens, optouts)"


        ''' <summary>
        ''' This is the brain of the application. The logic that is necessary for dealing with emma is outlined below.
        ''' </summary>
        ''' <param name="data">A datarow containing the information necessary for processing</param>
        Public Overrides Sub processCampaigns(ByVal data As Object)
            Dim sysID As String
            Dim c As New WJsonSerializer
            Dim resp As String = ""
            Dim a As New ASObject
            Dim returnAllRecords As Boolean = False

            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")
                'Here we set the information in GALTEVIO for bounce backs, optouts and clicks to align with the info present in emma.
                'to keep things cohesive all the information is gathered via JSON calls and dealt with accordingly.

                'BOUNCE BACKS
                'the bounce backs data and optouts have aspects in common and are retrieved together
                'IMPORTANT: these are gathered for a campaign at a time.
                '1) An activity for the mailing will be created
                If OverrideBlank(mailingSetup("AddActivityForBB"), 0, "") = 1 Then
                    Try
                        'there is a need to check the mailingDate
                        If data("MailingDate") <> DateTime.MinValue Then
                            activityKey = addActivity("Bounce Backs / OptOuts For " + data("MailingName"), CDate(data("MailingDate")))
                            'Proceed with the rest of the steps
                            processBBOO(sysID, data("MailingID"), "")
                        End If
                    Catch ex As Exception
                        ' The step name is put in front of the message, and the original text
                        ' stays inside it.
                        Throw New Exception("AddActivityForBB: " & ex.Message)
                    End Try
                End If

                '2) For every bounced back individual remove from lists
                If OverrideBlank(mailingSetup("BBRemoveFromLists"), 0, "") = 1 Then
                    Try
                        processBBOO(sysID, data("MailingID"), "remove")
                    Catch ex As Exception
                        Throw New Exception("BBRemoveFromLists: " & ex.Message)
                    End Try
                End If

                '3) For every bounced back individual delete from database
                If OverrideBlank(mailingSetup("BBDelete"), 0, "") = 1 Then
                    Try
                        processBBOO(sysID, data("MailingID"), "delete")
                    Catch ex As Exception
                        Throw New Exception("BBDelete: " & ex.Message)
                    End Try
                End If

                '4) For every bounced back individual deactivate in the database
                If OverrideBlank(mailingSetup("BBDeactivate"), 0, "") = 1 Then
                    Try
                        processBBOO(sysID, data("MailingID"), "deactivate")
                    Catch ex As Exception
                        Throw New Exception("BBDeactivate: " & ex.Message)
                    End Try
                End If

                'CLICKS
                'the click data needs to be gathered per campaign.
                '1) An activity for the mailing will be created
                If OverrideBlank(mailingSetup("AddActivityForClick"), 0, "") = 1 Then
                    If underTheshold() Then
                        resp = HTTPService.Send(HOST_URL & "/" & sysID & "/response/" & data("MailingID") & "/clicks", "",
                                        HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False,
                                        mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                        emmaRequestCounter += 1
                    End If
                    If resp.Length > 0 Then a = c.DeserializeObject(resp)
                    If a("array").length > 0 Then
                        'We are now dealing instead with individuals at a time.
                        '2) An activity entry for each individual should be created
                        If data("MailingDate") <> DateTime.MinValue Then
                            ' When a separate activity per click is configured, no shared activity
                            ' is created here. returnAllRecords and the campaign row are passed on
                            ' instead, and activityKey keeps its earlier value.
                            If OverrideBlank(mailingSetup("AddActivityForEachClick"), 0, "") = 0 Then
                                activityKey = addActivity("Click For " & data("MailingName"), CDate(data("MailingDate")))
                            Else
                                returnAllRecords = True
                            End If
                            processResponse(a("array"), RESPONSE_TYPE_CLICK, "", activityKey, returnAllRecords, data)
                        End If
                    End If
                End If


                'OPENS
                'the opens data needs to be gathered per campaign.
                '1) An activity for the mailing will be created
                If OverrideBlank(mailingSetup("AddActivityForOpens"), 0, "") = 1 Then
                    If underTheshold() Then
                        resp = HTTPService.Send(HOST_URL & "/" & sysID & "/response/" & data("MailingID") & "/opens", "",
                                        HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False,
                                        mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                        emmaRequestCounter += 1
                    End If
                    If resp.Length > 0 Then a = c.DeserializeObject(resp)
                    If a("array").length > 0 Then
                        'We are now dealing instead with individuals at a time.
                        '2) An activity entry for each individual should be created
                        If data("MailingDate") <> DateTime.MinValue Then
                            ' Opens always share one activity per campaign, unlike clicks.
                            activityKey = addActivity("Opened Email For " & data("MailingName"), CDate(data("MailingDate")))
                            processResponse(a("array"), RESPONSE_TYPE_OPEN, "", activityKey, False, Nothing)
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Only the message is kept. The exception type and stack are replaced, but callers
                ' that match on message text still work.
                Throw New Exception(ex.Message)
            End Try

        End Sub


        ''' <summary>
        ''' This process Opt Outs amd Bounce Backs
        ''' Since these two share some commonality they will be done together
        ''' </summary>
        ''' <param name="accountID">CustomerID in Emma</param>
        ''' <param name="mailingID">MailingID of the current mailing being processed</param>
        ''' <param name="action">Action to take based on the configuration</param>
        Private Sub processBBOO(ByVal accountID As Long, ByVal mailingID As String, ByVal action As String)
            'Bounce Backs
            If responseBB Is Nothing Then responseBB = New ASObject
            If responseOO Is Nothing Then responseOO = New ASObject
            ' The responses are cached on the instance. Only the first call on this instance
            ' fetches them, and later calls for the other configured actions (remove, delete,
            ' deactivate) reuse the same arrays. If a fetch returns Nothing, the check on the line
            ' above creates an empty object again, so the next call fetches again.
            If responseBB.Count = 0 Then
                responseBB = getBB(accountID, mailingID)
            End If
            If Not responseBB Is Nothing Then
                If responseBB("array").length > 0 Then
                    processResponse(responseBB("array"), RESPONSE_TYPE_BB, action, activityKey, False, Nothing)
                End If
            End If

            'opt outs
            If responseOO.Count = 0 Then
                responseOO = getOO(accountID, mailingID)
            End If
            If Not responseOO Is Nothing Then
                If responseOO("array").length > 0 Then
                    processResponse(responseOO("array"), RESPONSE_TYPE_OO, action, activityKey, False, Nothing)
                End If
            End If
        End Sub


        ''' <summary>
        ''' This function get the bounce backs per a campaign
        ''' The first step is to get the bounce backs per this campaign
        ''' The second step is to create an activity for the campaign if one is needed
        ''' </summary>
        ''' <param name="mailingID">MailingID of the particular campaign being processed</param>
        Private Function getBB(ByVal accountID As Long, ByVal mailingID As String) As ASObject
            Dim resp As String = ""
            Dim c As New WJsonSerializer

            If underTheshold() Then
                resp = HTTPService.Send(HOST_URL & "/" & accountID & "/response/" & mailingID & "/deliveries?result=bounced", "",
                                    HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False,
                                    mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                emmaRequestCounter += 1
                If resp.Length > 0 Then
                    Return c.DeserializeObject(resp)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' This function get the opt outs per a campaign
        ''' </summary>
        ''' <param name="mailingID">MailingID of the particular campaign being processed</param>
        Private Function getOO(ByVal accountID As Long, ByVal mailingID As String) As ASObject
            Dim resp As String = ""
            Dim c As New WJsonSerializer

            If underTheshold() Then
                resp = HTTPService.Send(HOST_URL & "/" & accountID & "/response/" & mailingID & "/optouts", "",
                                    HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False,
                                    mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                emmaRequestCounter += 1
                If resp.Length > 0 Then
                    Return c.DeserializeObject(resp)
                End If
            End If
            Return Nothing
        End Function

#End Region



#Region "Campaigns"
        Public Overrides Function getCampaigns(ByVal data As Object) As ASObject
            Dim sysID As String
            Dim c As WJsonSerializer
            Dim resp As String
            Dim answer, result, campaign As ASObject

            Try
                result = New ASObject

                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")

                If sysID.Length > 0 Then
                    c = New WJsonSerializer
                    resp = HTTPService.Send(HOST_URL & "/" & sysID & "/mailings", "", HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                    If resp.Length > 0 Then
                        answer = c.DeserializeObject(resp)

                        For Each mailing As Object In answer("array")
                            ' Mailings whose mailing_status is "x" are left out of the result.
                            If OverrideBlank(mailing("mailing_status")) <> "x" Then
                                campaign = New ASObject
                                campaign.Add("MailingName", mailing("name"))
                                campaign.Add("MailingID", mailing("mailing_id"))
                                ' A campaign without a start or finish time gets Nothing as its
                                ' date. In processCampaigns, VB compares Nothing equal to
                                ' DateTime.MinValue, so no activity or response processing is done
                                ' for it.
                                If mailing("started_or_finished") Is Nothing Then
                                    campaign.Add("MailingDate", Nothing)
                                Else
                                    ' The service returns a form like "@D:yyyy-MM-ddTHH:mm:ss".
                                    ' Stripping "@D:" and turning "T" into a space gives
                                    ' "yyyy-MM-dd HH:mm:ss", which CDate parses as local time
                                    ' before it is converted to UTC.
                                    campaign.Add("MailingDate", CDate(mailing("started_or_finished").Replace("@D:", "").Replace("T", " ")).ToUniversalTime())
                                End If
                                ' The result is keyed by mailing_id. Add throws if the same id
                                ' appears twice.
                                result.Add(mailing("mailing_id"), campaign)
                                campaign = Nothing
                            End If
                        Next
                        Return result
                    End If
                    ' Nothing means an empty response, or that no SystemID is configured. Callers
                    ' must allow for Nothing as well as an empty result.
                    Return Nothing
                End If
                Return Nothing
            Catch ex As Exception

                Throw New Exception(ex.Message)
            End Try

        End Function
#End Region

#Region "Groups"
        Public Overrides Sub createGroup(ByVal data As Object)
            Dim a, membMap, resp As ASObject
            Dim c As WJsonSerializer
            Dim sysID, markKey As String
            Dim groups(0) As ASObject
            Dim exists As Boolean = False
            Dim extMarketingKey As String
            Try
                a = New ASObject
                membMap = New ASObject
                resp = New ASObject
                c = New WJsonSerializer

                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()

                'only add the list if it has not been added before
                If OverrideBlank(data("ExternalMarketingKey"), 0, "") = 0 Then
                    sysID = mailingSetup("SystemID")
                    If underTheshold() Then
                        'We are not looking for group IDs or anything specific. We want a full list of the groups.
                        markKey = HTTPService.Send(HOST_URL & "/" & sysID & "/groups", "", HTTPService.HTTPMethod.HTTP_GET, "application/json; charset=utf8",
                                                   "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                        emmaRequestCounter += 1
                    End If

                    resp = c.DeserializeObject(markKey)
                    For i As Integer = 0 To resp("array").length - 1
                        ' Names are compared case-insensitively, so an existing Emma group is
                        ' adopted instead of a second one being created. If several groups match,
                        ' the last one in the array wins.
                        If resp("array")(i)("group_name").ToString.ToUpper = data("ListName").ToString.ToUpper Then
                            exists = True
                            extMarketingKey = resp("array")(i)("member_group_id")
                        End If
                    Next

                    If Not exists Then
                        'the group is new so add it
                        membMap.Add("group_name", data("ListName"))
                        ' The API takes an array of groups, so the name goes in a one-element
                        ' array. The new id is read from the first entry of the response.
                        groups.SetValue(membMap, 0)
                        a.Add("groups", groups)
                        Try

                            If underTheshold() Then
                                markKey = HTTPService.Send(HOST_URL & "/" & sysID & "/groups", c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded",
                                                                       "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                                emmaRequestCounter += 1
                            End If

                            resp = c.DeserializeObject(markKey)
                            extMarketingKey = resp("array")(0)("member_group_id")
                        Catch ex As Exception
                            'Is is possible that the group is actually there and they just lost their firms array
                            'or it could be that someone manually created the group in emma to tinker with the data
                            'to deal with this possibility special handling is in place.
                            If ex.Message.Contains("The group id given is already mapped to an emma group. delete it to continue") Then
                                updateGroups(data)
                            Else
                                Throw New Exception(ex.Message)
                            End If
                        End Try
                    End If

                    'we now need to add the info to the DB to note that the information has been added
                    d.RemoveParameters(False)
                    d.AddParameter("MarketingListKey", data("MarketingListKey"), 0, 0)
                    d.AddParameter("ExternalMarketingKey", extMarketingKey, 0, 0)
                    d.ExecNonQuery("sptMarketingListUpdateExternalKey")
                    'AND will need to add it to the current run
                    data("ExternalMarketingKey") = extMarketingKey
                Else
                    'the folder needs to be updated as it could have changed.
                    updateGroups(data)
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Public Overrides Sub updateGroups(ByVal data As Object)
            Try
                Dim sysID, membKey As String
                Dim resp As String
                Dim c As New WJsonSerializer
                Dim groups(0) As ASObject
                Dim membMap, a As New ASObject

                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")
                membKey = data("ExternalMarketingKey")

                membMap.Add("group_name", data("ListName"))
                groups.SetValue(membMap, 0)
                a.Add("groups", groups)

                If underTheshold() Then
                    ' The PUT sends the current ListName for an existing group, so renames in the
                    ' CRM reach Emma.
                    resp = HTTPService.Send(HOST_URL & "/" & sysID & "/groups/" & membKey, c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/x-www-form-urlencoded",
                                                   "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                    emmaRequestCounter += 1
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Public Overrides Sub addMembersToGroup(ByVal data As Object)
            Dim a As New ASObject
            Dim sysID As String
            Try
                Dim resp As String
                Dim c As New WJsonSerializer

                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")
                'transform the individuals in the mkt list into member ids by querying the member information for them.
                a.Add("member_ids", generateMemberListPagination(CInt(data("MarketingListKey")), 0, 40000))
                ' When the list has no members, the PUT is skipped entirely.
                If a("member_ids").Count > 0 Then
                    If underTheshold() Then
                        resp = HTTPService.Send(HOST_URL & "/" & sysID & "/groups/" & data("ExternalMarketingKey") & "/members",
                                          c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/x-www-form-urlencoded",
                                                                         "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                        emmaRequestCounter += 1
                    End If
                End If

                ' Removal always runs after the add, even when no members were added, so the group
                ' gets both additions and removals in one pass.
                removeMembersFromGroup(data)

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Public Overrides Sub removeMembersFromGroup(ByVal data As Object)
            Dim a As New ASObject
            Dim sysID, resp As String
            Dim members As Object
            Dim c As New WJsonSerializer
            Try

                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")
                members = generateDeleteList(CInt(data("MarketingListKey")))
                If members.Count > 0 Then
                    a.Add("member_ids", members)
                    If underTheshold() Then
                        resp = HTTPService.Send(HOST_URL & "/" & sysID & "/groups/" & data("ExternalMarketingKey") & "/members/remove",
                                          c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/x-www-form-urlencoded",
                                                                         "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                        emmaRequestCounter += 1
                    End If
                End If

            Catch ex As Exception
                'passing to double check
                'in the event that an action causes a crash with the retry (i.e. list.remove(x): x not in list &string)
                'bite-by-bite deletion will be attempted.
                If ex.Message.Contains("list.remove(x): x not in list") And ex.Message.Contains("500") Then
                    For x As Integer = 0 To members.Count - 1
                        Dim membList As New ArrayList
                        membList.Add(members(x))
                        a.Clear()
                        a.Add("member_ids", membList.ToArray)
                        Try
                            If underTheshold() Then
                                resp = HTTPService.Send(HOST_URL & "/" & sysID & "/groups/" & data("ExternalMarketingKey") & "/members/remove",
                                                c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/x-www-form-urlencoded",
                                                                               "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                                emmaRequestCounter += 1
                            End If
                        Catch ex1 As Exception
                            If Not ex1.Message.Contains("list.remove(x): x not in list") Then
                                Throw New Exception(ex1.Message)
                            End If
                        End Try
                    Next
                ElseIf Not ex.Message.Contains("list.remove(x): x not in list") Then
                    Throw New Exception(ex.Message)
                End If
            End Try
        End Sub
#End Region


#Region "Members"

        Public Overrides Sub addMember(ByVal data As Object)
            Dim sysID, resp As String
            Dim a As New ASObject
            Dim b As New ASObject
            Dim c As New WJsonSerializer

            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")
                b.Add("fields", getMemberInfo(data, Nothing))
                b.Add("email", data("DEFAULT_Email"))
                If underTheshold() Then
                    resp = HTTPService.Send(HOST_URL & "/" & sysID & "/members/add", c.SerializeASObject(b, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_POST,
                                 "application/x-www-form-urlencoded", "", False, mailingSetup("UserID"), mailingSetup("Password"), True, True, True, True)
                    emmaRequestCounter += 1
                End If

                a = c.DeserializeObject(resp)
                'added True there are cases of blk actions being validated that do not actually put memberid
                'It was also noted that sometimes, the return value doesn't contain anything so this checks if member > 0 to get the right info.
                If a("added") Or (a("status") = "a" And a("member_id") > 0) Then
                    ' IGNORE_ALWAYS_MemberID carries a one-letter prefix that picks the table: "U"
                    ' for tUser, "L" for tUserLead. For example, "U123" gives key 123. Replace
                    ' removes every occurrence of the letter, so the rest must be digits or the
                    ' conversion to Long throws.
                    If data("IGNORE_ALWAYS_MemberID").ToString.Substring(0, 1) = "U" Then
                        Dim userKey As Long = data("IGNORE_ALWAYS_MemberID").ToString.Replace("U", "")
                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET ExternalMarketingKey = " & CLng(a("member_id")) & " WHERE UserKey = " & userKey & " AND OwnerCompanyKey = " & companyKey, True)
                    ElseIf data("IGNORE_ALWAYS_MemberID").ToString.Substring(0, 1) = "L" Then
                        Dim leadKey As Long = data("IGNORE_ALWAYS_MemberID").ToString.Replace("L", "")
                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET ExternalMarketingKey = " & CLng(a("member_id")) & " WHERE UserLeadKey = " & leadKey & " AND CompanyKey = " & companyKey, True)
                    End If
                ElseIf (a("status") = "e" Or a("status") = "o") And a("member_id") > 0 Then
                    If a("member_id") <> OverrideNull(data("IGNORE_ExternalMarketingKey"), 0) Then
                        If data("IGNORE_ALWAYS_MemberID").ToString.Substring(0, 1) = "U" Then
                            Dim userKey As Long = data("IGNORE_ALWAYS_MemberID").ToString.Replace("U", "")
                            d.RemoveParameters(False)
                            d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET ExternalMarketingKey = " & CLng(a("member_id")) & " WHERE UserKey = " & userKey & " AND OwnerCompanyKey = " & companyKey, True)
                        ElseIf data("IGNORE_ALWAYS_MemberID").ToString.Substring(0, 1) = "L" Then
                            Dim leadKey As Long = data("IGNORE_ALWAYS_MemberID").ToString.Replace("L", "")
                            d.RemoveParameters(False)
                            d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET ExternalMarketingKey = " & CLng(a("member_id")) & " WHERE UserLeadKey = " & leadKey & " AND CompanyKey = " & companyKey, True)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        Public Overrides Sub updateMember(ByVal data As Object)
            Dim a As New ASObject
            Dim sysID, resp As String
            Dim c As New WJsonSerializer
            Dim fields As ASObject
            Try
                If data.length > 0 Then
                    If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                    sysID = mailingSetup("SystemID")

                    ' The whole batch, including the field lookup, runs only when underTheshold
                    ' passes. Otherwise no row in data is sent.
                    If underTheshold() Then
                        ' The field list is fetched once per instance and then reused from
                        ' fieldsJSON for every later batch.
                        If OverrideBlank(fieldsJSON, "").Length = 0 Then
                            fieldsJSON = HTTPService.Send(HOST_URL & "/" & sysID & "/fields", "",
                                                          HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False,
                                                           mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                            emmaRequestCounter += 1
                        End If

                        'the items we are going to import
                        'the MailerService name maps to the emma field shortcut name
                        'we can display to the user the emma display names instead... should map to something.
                        fields = c.DeserializeObject(fieldsJSON)

                        For i As Integer = 0 To fields("array").length - 1
                            ' fieldMap is keyed by the lowercased display name. When two fields
                            ' share a display name, the first one wins.
                            If fieldMap.ContainsKey(fields("array")(i)("display_name").ToLower) = False Then
                                fieldMap.Add(fields("array")(i)("display_name").ToLower, fields("array")(i)("shortcut_name"))
                            End If
                        Next

                        For i As Integer = 0 To data.length - 1
                            ' Rows with no external key, or a key of 0, have never been pushed and
                            ' go through addMember. Rows with a key are updated in place with PUT.
                            If OverrideBlank(data(i)("IGNORE_ExternalMarketingKey"), 0, "") > 0 Then
                                a.Clear()
                                a.Add("fields", getMemberInfo(data(i), Nothing))
                                a.Add("email", RTrim(data(i)("DEFAULT_Email")))
                                Dim existingMember As String = ""
                                If underTheshold() Then
                                    Try
                                        resp = sendToEmma(HOST_URL & "/" & sysID & "/members/" & data(i)("IGNORE_ExternalMarketingKey").ToString,
                                                           c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/x-www-form-urlencoded",
                                                                                   mailingSetup("UserID"), mailingSetup("Password"), 0, True)
                                        emmaRequestCounter += 1

                                        updateDBMemberMessage(data(i)("IGNORE_ALWAYS_MemberID"), "")
                                    Catch ex As Exception
                                        ' Errors are told apart only by the text of the message.
                                        ' The catch-and-rethrow blocks in this class keep the
                                        ' original message, so these checks still match.
                                        If ex.Message.Contains("(404) Not Found") Then
                                            'this means that the member was actually deleted from emma
                                            'delete the external marketing key and deal with the member
                                            'ALTERNATIVELY an addmember could be processed. This would be applied on the next process.
                                            Try
                                                ' A 404 means the member id no longer exists in
                                                ' Emma, so the row is added again as a new member. A
                                                ' failure here is recorded on the row and the loop
                                                ' carries on with the next row.
                                                addMember(data(i))
                                            Catch ex1 As Exception
                                                updateDBMemberMessage(data(i)("IGNORE_ALWAYS_MemberID"), ex1.Message)
                                            End Try
                                        ElseIf ex.Message.Contains("Email is invalid") Then
                                            'check if the emsil is invalid since it has been changed in emma.
                                            updateDBMemberMessage(data(i)("IGNORE_ALWAYS_MemberID"), ex.Message)
                                        ElseIf ex.Message.Contains("Email already exists") Then
                                            'the email exists in another member id that doesn't match the one on the DB
                                            existingMember = ex.Message.Replace("{""error"": ""Email already exists. Member ID ", "").Replace("""}", "")
                                            If data(i)("IGNORE_ALWAYS_MemberID").ToString.Substring(0, 1) = "U" Then
                                                Dim userKey As Long = data(i)("IGNORE_ALWAYS_MemberID").ToString.Replace("U", "")
                                                d.RemoveParameters(False)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET ExternalMarketingKey = " & CLng(existingMember) & " WHERE UserKey = " & userKey & " AND OwnerCompanyKey = " & companyKey, True)
                                            ElseIf data(i)("IGNORE_ALWAYS_MemberID").ToString.Substring(0, 1) = "L" Then
                                                Dim leadKey As Long = data(i)("IGNORE_ALWAYS_MemberID").ToString.Replace("L", "")
                                                d.RemoveParameters(False)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET ExternalMarketingKey = " & CLng(existingMember) & " WHERE UserLeadKey = " & leadKey & " AND CompanyKey = " & companyKey, True)
                                            End If
                                        Else

                                            ' Any other error stops the loop, and the rows after
                                            ' this one are not sent.
                                            Throw New Exception(ex.Message)
                                        End If
                                    End Try
                                End If

                            Else
                                'the only difference between an add and update is the IGNORE_ExternalMarketingKey
                                'therefore we can just call add member
                                addMember(data(i))
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Sends one request and retries it after a rate-limit error. attempts counts retries made
        ''' so far. With attempts starting at 0, the request is sent at most three times (attempts
        ''' 0, 1 and 2) before the rate-limit error is rethrown. Any other error is rethrown at
        ''' once.
        ''' </summary>
        Private Function sendToEmma(url As String, data As Object, method As HTTPService.HTTPMethod, type As String, uid As String, pwd As String, Optional attempts As Integer = 0, Optional encodedContentLength As Boolean = False) As Object
            'Let's try a timeout or any other condition.
            Try
                Return HTTPService.Send(url, data, method, type, "", False, uid, pwd, encodedContentLength, True, True, True)
            Catch ex As Exception
                If attempts < 2 And ex.Message.Contains("Rate Limit Exceeded") Then
                    'this is the best methodology for the reduction of rate limit. A limit of 214 calls per hour is observed.
                    'NOTE: later research led to the discovery that the 214 calls "sleep" actually is in effect for 16.8 or more seconds per a request.
                    'NOW: and til further research emma allows 500 in "every 2 hours" so now we are going to sleep for 20 seconds every time we hit our 500 calls.
                    '      well, we are going to do it every time that we want to starrt a run with the 500 calls.
                    System.Threading.Thread.Sleep(20000)
                    ' startTime and the request counter are reset together, so after the pause the
                    ' count starts again from zero.
                    startTime = Now()
                    emmaRequestCounter = 0
                    sendToEmma(url, data, method, type, uid, pwd, attempts + 1, False)
                Else
                    Throw New Exception(ex.Message)
                End If
            End Try
            Return Nothing
        End Function


        Public Overrides Sub deleteMember(ByVal data As Object)
            Dim a As New ASObject
            Dim sysID, resp As String
            Dim c As New WJsonSerializer
            Dim keysArr As New ArrayList
            Try

                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                If data.length > 0 Then

                    Dim member As New ASObject
                    For i As Integer = 0 To data.length - 1
                        ' Only rows already linked to an Emma member (key > 0) are collected. If
                        ' none are linked, no request is sent.
                        If OverrideBlank(data(i)("ExternalMarketingKey"), 0, "") > 0 Then
                            keysArr.Add(data(i)("ExternalMarketingKey").ToString)
                        End If
                    Next

                    If keysArr.Count > 0 Then
                        ' All ids go in a single PUT request.
                        a.Add("member_ids", keysArr)
                        sysID = mailingSetup("SystemID")
                        If underTheshold() Then
                            resp = HTTPService.Send(HOST_URL & "/" & sysID & "/members/delete", c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_PUT, "application/x-www-form-urlencoded",
                                        "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                            emmaRequestCounter += 1
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
#End Region

        Public Overrides Sub addFields()
            Dim a As Object
            Dim sysID, resp As String
            Dim ds As DataSet
            Dim fieldName As String
            Dim c As New WJsonSerializer

            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                sysID = mailingSetup("SystemID")

                'this retrieves the Field definitions from the EmailMarketing library and creates the campaign
                'there is no need to turn around and do this for emma... the campaign already exists
                'Here we need to run through the available fields in the fields table and push them to Emma.
                d.RemoveParameters(False)
                ' "1 = 2" returns no rows but still returns the view's column schema. Each column
                ' becomes a candidate custom field.
                ds = d.ExecuteDataset(CommandType.Text, "SELECT * FROM vMailingMembers_EMMA WHERE 1 = 2")
                If ds.Tables(0).Columns.Count > 0 Then
                    For i As Integer = 0 To ds.Tables(0).Columns.Count - 1
                        fieldName = ds.Tables(0).Columns(i).ColumnName
                        ' Columns starting with IGNORE_ or DEFAULT_ are never pushed as custom
                        ' fields.
                        If Not fieldName.StartsWith("IGNORE_") And Not fieldName.StartsWith("DEFAULT_") Then
                            ' columnOrder starts from the number of fields already in Emma. It is
                            ' read only while it is 0.
                            If columnOrder = 0 Then
                                resp = HTTPService.Send(HOST_URL & "/" & sysID & "/fields", "",
                                                                HTTPService.HTTPMethod.HTTP_GET, "application/x-www-form-urlencoded", "", False,
                                                                mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                                columnOrder = c.DeserializeObject(resp)("array").Length
                            End If
                            ' The column name becomes the field name with underscores turned into
                            ' spaces and lowercased. For example, "Home_Phone" becomes "home
                            ' phone".
                            a = getFieldInfo(fieldName.Replace("_", " ").ToLower, fieldName.Replace("_", " ").ToLower)

                            'in emma fields are put directly into the schema
                            If underTheshold() Then

                                Try
                                    'dont return anything. We are not parsing it, Will check for errors though.
                                    resp = HTTPService.Send(HOST_URL & "/" & sysID & "/fields", c.SerializeASObject(a, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded",
                                                                       "", False, mailingSetup("UserID"), mailingSetup("Password"), False, True, True, True)
                                    emmaRequestCounter += 1
                                Catch ex As Exception
                                    ' An existing field name is the only error tolerated.
                                    ' columnOrder is stepped back by one. Any other error stops
                                    ' the loop and keeps the inner exception.
                                    If ex.Message.Contains("name already exists") Then
                                        'This situation exists to simply order the fields. This is only necessary to get emma and our db in alignment
                                        columnOrder -= 1
                                    Else
                                        Throw New Exception(ex.Message, ex)
                                    End If
                                End Try
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

    End Class

End Namespace
