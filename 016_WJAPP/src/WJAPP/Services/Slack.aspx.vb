' Receives Slack requests through the query string and routes them three ways: a "/message"
' command whose fields each pass through u.Decrypt and become a project diary post or reply, a
' tilde-separated "data" packet whose first field selects a slash command or modal action, and
' otherwise a "keys" packet whose Slack bot tokens are stored for a company. Routes that act for a
' person resolve the Slack member ID to a UserKey within the client company, and project routes
' map the Slack channel (or a project number) to a ProjectKey. Each route answers with plain text
' or Slack Block Kit JSON and writes its outcome through SlackConnect.insertSlackLog. The logger
' instance, userKey and companyKey are shared across all routes because the final Catch block logs
' with whatever they hold when a failure happens.
Imports System.Collections.Specialized
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Services

    ''' <summary>
    ''' Page whose work all happens in Page_Load for a single request; apart from the two fields,
    ''' every value lives in local variables of that method.
    ''' </summary>
    Public Class SlackHandler
        Inherits WJAPP.Framework.ServicePage

        Dim parms As NameValueCollection
        ''' <summary>
        ''' Used only to turn ASObject payloads (user settings, the modal response) into JSON text
        ''' for the Slack log, always with the same date format string.
        ''' </summary>
        Private ReadOnly jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer

#Region " Web Form Designer Generated Code "

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private designerPlaceholderDeclaration As System.Object

        ''' <summary>
        ''' Runs on Init, before Page_Load, and only calls the empty InitializeComponent.
        ''' </summary>
        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
            '
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            '
            InitializeComponent()
        End Sub

#End Region

        ''' <summary>
        ''' Branch order matters: command = "/message" is tested first, so a request carrying both
        ''' that command and a data packet takes the /message route; a non-empty data value comes
        ''' next, and anything else is treated as an auth keys packet. Each rejection writes its
        ''' message, logs it and leaves with Exit Sub.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            ' separater ends the plain-text status reply, and br separates the lines echoed back
            ' on the auth route.
            Dim separater As String = vbCrLf
            Dim br As String = "<br /><br />"
            Dim reqNV As New NameValueCollection
            reqNV = System.Web.HttpUtility.ParseQueryString(Request.Url.Query)
            Dim companyKey, userKey As Long
            Dim projectNumber As String = ""
            ' The first log entry is written before any lookup, so it always records UserKey 0
            ' (the Long default) with zeros for company, member and team; the convreply route
            ' later replaces this logger instance.
            Dim slackLog As New GALTEVIO.Framework.SlackConnect("")
            slackLog.insertSlackLog(userKey, 0, "SlackHandler - Incoming Message", 0, 0, "in", "Received Message in SlackHandler", "", 0)
            Try
                ' Only command, data and text choose the route; trigger_id and modal are used only
                ' by the convreply route.
                Dim command As String = u.OverrideBlank(reqNV("command"))

                Dim data As String = u.OverrideBlank(reqNV("data"))
                Dim text As String = u.OverrideBlank(reqNV("text"))
                Dim triggerID As String = u.OverrideBlank(reqNV("trigger_id"))
                Dim modal As String = u.OverrideBlank(reqNV("modal"))
                Dim projectKey As Long = 0
                Dim channel As String
                Dim team As String
                Dim user As String
                Dim context As String
                Dim companyKey_s As String
                Dim clientID As Integer
                Dim subject As String = ""
                Dim notes As String = ""
                Dim message As String = ""
                Dim slackTS As String = ""
                Dim slackThreadTS As String = ""
                Dim slackResp As GALTEVIO.Framework.SlackResponse
                Dim msgparts() As String


                If command = "/message" Then

                    ' On the /message route every field, including the companyKey value that
                    ' becomes clientID, arrives through u.Decrypt(..., True, False); CInt throws
                    ' if that result is not numeric, and the Catch block writes the exception
                    ' message back.
                    team = u.Decrypt(u.OverrideBlank(reqNV("team_id")), True, False)
                    channel = u.Decrypt(u.OverrideBlank(reqNV("channel")), True, False)
                    user = u.Decrypt(u.OverrideBlank(reqNV("user")), True, False)
                    notes = u.Decrypt(u.OverrideBlank(reqNV("text")), True, False)
                    clientID = CInt(u.Decrypt(u.OverrideBlank(reqNV("companyKey")), True, False))
                    slackTS = u.Decrypt(u.OverrideBlank(reqNV("ts")), True, False)
                    slackThreadTS = u.Decrypt(u.OverrideBlank(reqNV("thread_ts")), True, False)
                    'decrypt the userkey, clientid, test
                    'check the text for a tilda (to know if we are going to create a discussion or convo)
                    If notes.IndexOf("~") >= 0 Then
                        msgparts = notes.Split(New Char() {"~"c}, 2)
                        subject = msgparts(0)
                        message = msgparts(1)
                    Else
                        subject = "N/A"
                        message = notes
                    End If

                    'build an aso to create a discussion
                    Dim aSO As New ASObject
                    Dim CF As New GALTEVIO.Framework.CFManager
                    Dim diaryModel As New WJAPP.Modules.Projects.Diary

                    ' The Slack member ID must match a user row inside the client company, or the
                    ' request is refused; single quotes in the ID are doubled so it stays one SQL
                    ' string literal. The same lookup is repeated on every user-bound route.
                    Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "select UserKey from tUser (nolock) where SlackMemberID = '" & Replace(user, "'", "''") & "' and CompanyKey = " & clientID)
                    If IsNothing(dr) Then
                        Response.Write("The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.")
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.", 0)
                        Exit Sub
                    End If
                    userKey = CLng(dr("UserKey"))
                    ' roParams carries clientID and userKey into every model call that follows;
                    ' its parameter list is reused and cleared between calls.
                    Dim roParams As New GALTEVIO.Framework.RemoteObjectRequest(clientID, userKey)
                    'get the projectKey by slackchannel
                    If channel.Length > 0 Then
                        projectKey = f.GetProjectKeyBySlackChannelID(clientID, channel)
                    End If
                    If projectKey = 0 Then
                        Response.Write("The project that was used is not valid.  Please make sure a project corresponding to the channel exists and try again.")
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "The project that was used is not valid.  Please make sure a project corresponding to the channel exists and try again.", projectKey)
                        Exit Sub
                    End If
                    ' The empty-text check runs after the user and project checks, so an empty
                    ' message from an unlinked channel reports the project error first.
                    If u.OverrideBlank(notes).Length = 0 Then
                        Response.Write("Your message did not contain any text.  Please try again.")
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "Your message did not contain any text.  Please try again.", projectKey)
                        Exit Sub
                    End If

                    'if slackthreadts exists, then it is a reply else it is a new post
                    Dim parentActivityKey As Integer = CInt(u.OverrideBlank(f.GetActivityKeyBySlackThreadTS(slackThreadTS)))

                    ' create the data object
                    Dim data_ As New ASObject
                    ' loadNewPost is called with only ProjectKey to get the project's custom-field
                    ' block (data.project.CF) and the data.emails table. The list is then cleared
                    ' before the save, so ProjectKey reaches the save only inside aSO and not as a
                    ' separate parameter.
                    roParams.addParam("ProjectKey", projectKey)
                    data_ = diaryModel.loadNewPost(roParams)
                    Dim emails As Array = CType(u.getArrayFromDataTable(data_("data")("emails")), Array)
                    aSO("CF") = data_("data")("project")("CF")
                    aSO("ProjectKey") = projectKey
                    ' Custom-field validation is switched off and the CF block is passed on
                    ' exactly as loadNewPost returned it.
                    aSO("validateCustomFields") = False
                    aSO("Subject") = subject
                    aSO("Notes") = message
                    ' These fields mark the post as created from Slack and store both Slack
                    ' timestamps and the parent key with it.
                    aSO("CreatedFromSlack") = 1
                    aSO("ParentActivityKey") = parentActivityKey
                    aSO("SlackThreadTS") = slackThreadTS
                    aSO("SlackTS") = slackTS
                    roParams.clearParams()
                    roParams.addParam("data", aSO)
                    ' The same emails array is passed under three parameter names, and both save
                    ' methods receive all three.
                    roParams.addParam("emailTo", emails)
                    roParams.addParam("currentEmails", emails)
                    roParams.addParam("emails", emails)
                    Dim result As ASObject
                    If parentActivityKey > 0 Then
                        result = diaryModel.updateReply(roParams)
                    Else
                        result = diaryModel.update(roParams)
                    End If
                    Dim res As String
                    ' A non-empty errors entry means the save failed, and only its first message
                    ' is reported. It is JSON-string encoded so a quote or line break in it cannot
                    ' end the text value early and break the JSON reply.
                    If Not result("errors") Is Nothing Then
                        res = "{""response_type"":""in_channel"",""text"":""There was an error posting your message: " & System.Web.HttpUtility.JavaScriptStringEncode(CStr(result("errors")(0))) & """}"
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "There was an error posting your message: " & result("errors")(0), projectKey)
                    Else
                        ' response_type "in_channel" makes Slack show the confirmation to the
                        ' whole channel rather than only to the sender.
                        res = "{""response_type"":""in_channel"",""text"":""Your message was successfully posted!!""}"
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "", projectKey)
                    End If

                    Response.ContentType = "application/json"
                    Response.Write(res)
                ElseIf data.Length > 0 Then
                    ' text is only passed through u.Decrypt when it is non-empty, so an absent
                    ' text stays an empty string for the checks below.
                    If text.Length > 0 Then
                        text = u.Decrypt(text, True, False)
                    End If
                    ' The packet is split at every tilde and must hold at least seven fields in
                    ' this order: command, channel, context, Slack member ID, a company key
                    ' string, the client ID and the team. A shorter packet raises an index error
                    ' that the Catch block writes back.
                    Dim dta() As String = u.Decrypt(data, True, False).Split(CChar("~"))
                    Dim command_p As String = dta(0)

                    channel = dta(1)
                    context = dta(2)
                    user = dta(3) 'user
                    companyKey_s = dta(4)
                    ' clientID from the sixth field scopes every lookup on these routes; the Long
                    ' companyKey is never set here, so the Catch block logs failures from these
                    ' routes under company 0.
                    clientID = CInt(dta(5))
                    team = dta(6)

                    ' Only the status and post commands split text into subject and notes at the
                    ' first tilde. Without a tilde the whole text becomes the subject and notes
                    ' stays empty, the reverse of the /message route, where the text becomes the
                    ' message and the subject is "N/A".
                    If command_p = "/getprojectstatus" Or command_p = "/postconversation" Then
                        Dim ptext() As String = text.Split(New Char() {"~"c}, 2)
                        If ptext.Length > 1 Then
                            subject = ptext(0)
                            notes = ptext(1)
                        Else
                            subject = text
                            notes = ""
                        End If

                    End If
                    If command_p = "/getprojectstatus" Then
                        ' projectNumber is taken from text, with context handed to u.OverrideBlank
                        ' as the alternative value.
                        projectNumber = u.OverrideBlank(text, u.OverrideBlank(context, ""))
                        ' lookup the projectKey based on the channel provided
                        If channel.Length > 0 Then
                            projectKey = f.GetProjectKeyBySlackChannelID(clientID, channel)
                        End If
                        'if we get a 0 project key, try a project number lookup
                        If projectKey = 0 Then
                            ' The number lookup runs only when the channel gave no project; this
                            ' route passes 0, 1 as the last two arguments, while /postconversation
                            ' passes 0, 0.
                            projectKey = f.ValidProjectNumber(clientID, projectNumber, 0, 1)
                        End If
                        ' The status is found by loading the project row, turning it into a
                        ' Hashtable and mapping its ProjectStatusKey through GetProjectStatus. The
                        ' reply is plain text ending with vbCrLf rather than JSON, and any
                        ' exception from a project key of 0 ends up in the Catch block.
                        Dim projectStatus As String = f.GetProjectStatus(CLng(CType(u.getASObjectFromDataRow(f.GetProjectRow(projectKey), False), Hashtable)("ProjectStatusKey")), False)
                        Response.Write("Project Status: " & f.GetProjectStatus(CLng(CType(u.getASObjectFromDataRow(f.GetProjectRow(projectKey), False), Hashtable)("ProjectStatusKey")), False) & separater)

                    ElseIf command_p = "/getdailyfeedthisweek" Then
                        'find the projectKey based on the channel name
                        If channel.Length > 0 Then
                            projectKey = f.GetProjectKeyBySlackChannelID(clientID, channel)
                        End If
                        'if we get a 0 project key, try a project lookup based on the projectNumber provided
                        If projectKey = 0 Then
                            ' The fallback here uses only context, not the typed text, as the
                            ' project number.
                            projectKey = f.ValidProjectNumber(clientID, u.OverrideBlank(context, ""), 0, 1)
                        End If
                        'call the daily feed command to get data
                        Dim tdm As New Modules.Project.Today
                        'get the UserKey for the individual using the daily feed
                        'lookup the userKey via the slackMemberID
                        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "select UserKey from tUser (nolock) where SlackMemberID = '" & Replace(user, "'", "''") & "' and CompanyKey = " & clientID)
                        If IsNothing(dr) Then
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetDailyFeedThisWeek", user, team, "", u.Decrypt(data, True, False), "The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.", projectKey)
                            Response.Write("The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.")
                            Exit Sub
                        End If
                        userKey = CLng(dr("UserKey"))
                        'get the proper pmToday Settings for the given user.
                        Dim session As New GALTEVIO.Framework.AppSession
                        ' The user's stored pmToday settings supply ShowTimeEntries, with 0 handed
                        ' to u.OverrideBlank as the alternative when it is blank.
                        Dim settings As ASObject = session.getSettings(userKey, "pmToday")
                        Dim roParams As New GALTEVIO.Framework.RemoteObjectRequest(clientID, userKey)
                        roParams.clearParams()
                        ' The feed request carries no ProjectKey; narrowing to this channel's
                        ' project happens only through the DataView filter below.
                        roParams.addParam("projectOption", 0)
                        roParams.addParam("showTime", u.OverrideBlank(settings("pmToday")("ShowTimeEntries"), 0, ""))
                        roParams.addParam("weekly", 1)
                        Dim data_ As ASObject = tdm.getDailyFeed(roParams)
                        Dim data__ As New ASObject
                        data__ = CType(data_("data"), ASObject)

                        'get the feed dt
                        Dim dt As DataTable = CType(data__("dailyFeed"), DataTable)
                        ' Two separate checks give the same reply: an empty feed overall, and a
                        ' feed with no rows for this project once filtered.
                        If dt.Rows.Count = 0 Then
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetDailyFeedThisWeek", user, team, "", u.Decrypt(data, True, False), "There are no daily feed entries for this project (channel).  Please update your filters and try again.; dt.Rows.Count = 0", projectKey)
                            Response.Write("There are no daily feed entries for this project (channel).  Please update your filters and try again.")
                            Exit Sub
                        End If
                        ' CaseSensitive only affects string comparisons in the filter; the filter
                        ' itself compares the numeric key, e.g. "ProjectKey = 1234", and with
                        ' projectKey 0 it becomes "ProjectKey = 0".
                        dt.CaseSensitive = False
                        Dim dv As DataView = dt.DefaultView
                        dv.RowFilter = "ProjectKey = " & projectKey
                        If dv.Count = 0 Then
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetDailyFeedThisWeek", user, team, "", u.Decrypt(data, True, False), "There are no daily feed entries for this project (channel).  Please update your filters and try again.; dt.Rows.Count = 0", projectKey)
                            Response.Write("There are no daily feed entries for this project (channel).  Please update your filters and try again.")
                            Exit Sub
                        End If

                        Dim blockComp As String = ""
                        Dim blocks As String = ""
                        ' The reply is Block Kit JSON: blockHead opens the blocks array with one
                        ' heading section, and every feed row adds a section plus a divider built
                        ' from blockBody by replacing the bracketed placeholders.
                        Dim blockHead As String = "{""response_type"":""ephemeral"",""blocks"":[{""type"":""section"",""text"":{""type"":""mrkdwn"",""text"":"":mag: Daily Feed results for this week""}},"
                        Dim blockFoot As String = "]}"
                        Dim blockBody As String = "{""type"":""section"",""text"":{""type"":""mrkdwn"",""text"":""*<[PROJECTLINK]|[PROJECTCLIENT]>*\n[FEEDENTRY]\n[FEEDDATETIME]""}},{""type"":""divider""}"

                        ' env is scheme, host and port of the current request, so each link is env
                        ' + application path + "?aid=projects.dashboard.dash&k=" + ProjectKey.
                        Dim env As String = System.Web.HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority)
                        Dim projectLinkBase As String = u.AppVirtualPath() & "?aid=projects.dashboard.dash&k="

                        Dim i As Integer = 0
                        For Each rv As DataRowView In dv
                            'make sure we dont go over 25 tasks.  Otherwise an error will occur on the user's screen
                            If i <= 23 Then
                                blockComp = blockBody
                                ' The label is "project / client" when both names exist, one name
                                ' when only one does, or "N/A" when neither does; the link is left
                                ' empty whenever there is no project name.
                                If u.OverrideBlank(rv("ClientName")) <> "" And
                                u.OverrideBlank(rv("FullProjectName")) <> "" Then
                                    blockComp = blockComp.Replace("[PROJECTCLIENT]", System.Web.HttpUtility.JavaScriptStringEncode(CStr(rv("FullProjectName") & " / " & rv("ClientName")))).Replace("[PROJECTLINK]", env & projectLinkBase & rv("ProjectKey"))
                                ElseIf u.OverrideBlank(rv("ClientName")) <> "" And
                                u.OverrideBlank(rv("FullProjectName")) = "" Then
                                    blockComp = blockComp.Replace("[PROJECTCLIENT]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("ClientName")))).Replace("[PROJECTLINK]", "")
                                ElseIf u.OverrideBlank(rv("ClientName")) = "" And
                                u.OverrideBlank(rv("FullProjectName")) <> "" Then
                                    blockComp = blockComp.Replace("[PROJECTCLIENT]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("FullProjectName")))).Replace("[PROJECTLINK]", env & projectLinkBase & rv("ProjectKey"))
                                Else
                                    blockComp = blockComp.Replace("[PROJECTCLIENT]", "N/A").Replace("[PROJECTLINK]", "")
                                End If
                                ' &, < and > are replaced with entities first because Slack mrkdwn
                                ' treats them as control characters, and the result is then
                                ' JSON-string encoded; a blank subject shows "N/A".
                                blockComp = blockComp.Replace("[FEEDENTRY]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("EntitySubject"), "N/A").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")))
                                ' ActionDate is formatted with -1 as the second argument, and the
                                ' author falls back to "N/A".
                                blockComp = blockComp.Replace("[FEEDDATETIME]", u.FormatDateTime(rv("ActionDate"), -1).ToString & " by " & u.OverrideBlank(rv("ActionBy"), "N/A"))
                                ' Each block ends with a comma; the last one is removed below.
                                blocks &= blockComp & ","
                                i += 1
                            Else
                                Exit For
                            End If
                        Next
                        ' dv.Count was checked to be above 0, so at least one block exists and
                        ' trimming its last character (the final comma) is safe.
                        blocks = blockHead & blocks.Substring(0, blocks.Length - 1) & blockFoot
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetDailyFeedThisWeek:Returned Json", user, team, u.Decrypt(data, True, False), blocks, "", projectKey)
                        Response.ContentType = "application/json"
                        Response.Write(blocks)
                    ElseIf command_p = "/getassignments" Then
                        Dim tm As New Modules.User.Today
                        'get the UserKey for the individual asking for assignments
                        'lookup the userKey via the slackMemberID
                        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "select TOP 1 UserKey from tUser (nolock) where SlackMemberID = '" & Replace(user, "'", "''") & "' and CompanyKey = " & clientID)
                        If IsNothing(dr) Then
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetAssignments", user, team, "", u.Decrypt(data, True, False), "The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.", 0)
                            Response.Write("The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.")
                            Exit Sub
                        End If
                        userKey = CLng(dr("UserKey"))

                        'find the projectKey based on the channel name
                        If channel.Length > 0 Then
                            projectKey = f.GetProjectKeyBySlackChannelID(clientID, channel)
                        End If
                        'if we get a 0 project key, try a project lookup based on the projectNumber provided
                        If projectKey = 0 Then
                            ' As on the daily feed, the fallback uses context as the project
                            ' number, with 0, 1 as the last two arguments.
                            projectKey = f.ValidProjectNumber(clientID, context, 0, 1)
                        End If
                        'get the proper myTasks settings for the given user.
                        Dim session As New GALTEVIO.Framework.AppSession
                        Dim settings As ASObject = session.getSettings(userKey, "myTasks")

                        ' Five myTasks settings are passed through u.OverrideBlank with 0 as the
                        ' alternative before use, and the whole settings object is then logged as
                        ' JSON.
                        settings("myTasks")("PredCompOnly") = u.OverrideBlank(settings("myTasks")("PredCompOnly"), 0, "")
                        settings("myTasks")("OpenDeliverablesOnly") = u.OverrideBlank(settings("myTasks")("OpenDeliverablesOnly"), 0, "")
                        settings("myTasks")("ExcludeCalendarName") = u.OverrideBlank(settings("myTasks")("ExcludeCalendarName"), 0, "")
                        settings("myTasks")("ExcludeCalendarKey") = u.OverrideBlank(settings("myTasks")("ExcludeCalendarKey"), 0, "")
                        settings("myTasks")("SortConversations") = u.OverrideBlank(settings("myTasks")("SortConversations"), 0, "")
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetAssignments:GetMyTasksSettings", user, team, "", jsonSer.SerializeASObject(settings, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), "", projectKey)

                        Dim roParams As New GALTEVIO.Framework.RemoteObjectRequest(clientID, userKey)

                        roParams.clearParams()
                        ' The whole myTasks settings object becomes the task filter, and
                        ' grdMyTasksCols picks the columns.
                        roParams.addParam("Filter", settings("myTasks"))
                        roParams.addParam("columns", settings("myTasks")("grdMyTasksCols"))
                        ' Weekday counts Sunday as 1 by default, so the week starts on the latest
                        ' Sunday: on a Wednesday, Weekday is 4 and AddDays(-4 + 1) goes back 3
                        ' days; the end date is the Saturday 6 days later.
                        Dim wkStartDate As Date = Date.Today.AddDays(0 - Microsoft.VisualBasic.DateAndTime.Weekday(Date.Today) + 1)
                        Dim wkEndDate As Date = wkStartDate.AddDays(6)

                        roParams.addParam("wkStartDate", wkStartDate)
                        roParams.addParam("wkEndDate", wkEndDate)
                        Dim data_ As ASObject = tm.loadTasks(roParams)
                        Dim data__ As New ASObject
                        data__ = CType(data_("data"), ASObject)

                        'get the feed dt
                        Dim dt As DataTable = CType(data__("tasks"), DataTable)
                        ' A missing tasks table and an empty one give the same reply, so the code
                        ' below always has rows to filter.
                        If Not IsNothing(dt) Then
                            If dt.Rows.Count = 0 Then
                                slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetAssignments", user, team, "", u.Decrypt(data, True, False), "There are no assignments for this project (channel).  Please update your filters and try again.; dt.Rows.Count = 0", projectKey)
                                Response.Write("There are no assignments for this project (channel).  Please update your filters and try again.")
                                Exit Sub
                            End If
                        Else
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetAssignments", user, team, "", u.Decrypt(data, True, False), "There are no assignments for this project (channel).  Please update your filters and try again.; dt.Rows.Count = 0", projectKey)
                            Response.Write("There are no assignments for this project (channel).  Please update your filters and try again.")
                            Exit Sub
                        End If

                        dt.CaseSensitive = False
                        Dim dv As DataView = dt.DefaultView
                        ' Sort comes from SortBy and SortByDir, with "PlanComplete" and "ASC"
                        ' handed to u.OverrideBlank as alternatives; the filter then keeps only
                        ' this project's tasks.
                        dv.Sort = u.OverrideBlank(settings("myTasks")("SortBy"), "PlanComplete") & " " & u.OverrideBlank(settings("myTasks")("SortByDir"), "ASC")
                        dv.RowFilter = "ProjectKey = " & projectKey
                        If dv.Count = 0 Then
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetAssignments", user, team, "", u.Decrypt(data, True, False), "There are no assignments for this project (channel).  Please update your filters and try again.; dv.Count = 0", projectKey)
                            Response.Write("There are no assignments for this project (channel).  Please update your filters and try again.")
                            Exit Sub
                        End If

                        Dim blockComp As String = ""
                        Dim blocks As String = ""
                        Dim blockHead As String = "{""response_type"":""ephemeral"",""blocks"":["
                        Dim blockFoot As String = "]}"
                        ' Each task adds a section with the project link and four fields (summary
                        ' task, linked task, service, due date) followed by a divider; there is no
                        ' heading block on this route.
                        Dim blockBody As String = "{""type"":""section"",""text"":{""type"":""mrkdwn"",""text"":""Project/Client:  *<[PROJECTLINK]|[PROJECTCLIENT]>*""}," &
                            """fields"":[" &
                            "{""type"":""mrkdwn"",""text"":""*Summary Task:*\n[SUMMARYTASK]""}," &
                            "{""type"":""mrkdwn"",""text"":""*Task:*\n<[TASKLINK]|[TASK]>""}," &
                            "{""type"":""mrkdwn"",""text"":""*Service:*\n[SERVICE]""}," &
                            "{""type"":""mrkdwn"",""text"":""*Due By:*\n_[DAYS] due on [DUEBY] [OVERDUE]_""}]}," &
                            "{""type"":""divider""}"

                        Dim env As String = System.Web.HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority)
                        Dim taskLinkBase As String = u.AppVirtualPath() & "?aid=projects.production.assignment&k="
                        Dim projectLinkBase As String = u.AppVirtualPath() & "?aid=projects.dashboard.dash&k="

                        Dim i As Integer = 0
                        For Each rv As DataRowView In dv

                            'make sure we dont go over 25 tasks.  Otherwise an error will occur on the user's screen
                            If i <= 24 Then
                                blockComp = blockBody
                                ' The project link is always filled here; the label gains " /
                                ' client" only when a client name exists.
                                If u.OverrideBlank(rv("ClientName")) <> "" Then
                                    blockComp = blockComp.Replace("[PROJECTCLIENT]", System.Web.HttpUtility.JavaScriptStringEncode(CStr(rv("ProjectFullName") & " / " & rv("ClientName")))).Replace("[PROJECTLINK]", env & projectLinkBase & rv("ProjectKey"))
                                Else
                                    blockComp = blockComp.Replace("[PROJECTCLIENT]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("ProjectFullName")))).Replace("[PROJECTLINK]", env & projectLinkBase & rv("ProjectKey"))
                                End If
                                blockComp = blockComp.Replace("[SUMMARYTASK]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("SummaryTaskName"), "N/A").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")))
                                blockComp = blockComp.Replace("[TASK]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("TaskName")).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")))
                                ' The task link is keyed by TaskUserKey, not by a task key.
                                blockComp = blockComp.Replace("[TASKLINK]", env & taskLinkBase & rv("TaskUserKey"))
                                blockComp = blockComp.Replace("[SERVICE]", System.Web.HttpUtility.JavaScriptStringEncode(u.OverrideBlank(rv("ServiceDescription"))))
                                If u.OverrideBlank(rv("PlanComplete")) <> "" Then
                                    blockComp = blockComp.Replace("[DUEBY]", u.FormatDate(rv("PlanComplete"), -1, 0))
                                    ' DAYS is the whole-day difference from today to PlanComplete
                                    ' with a "d" suffix: due three days ahead gives "3d", two days
                                    ' ago gives "-2d".
                                    blockComp = blockComp.Replace("[DAYS]", Microsoft.VisualBasic.DateAndTime.DateDiff(Microsoft.VisualBasic.DateInterval.Day, Date.Today, Convert.ToDateTime(rv("PlanComplete"))).ToString & "d")
                                    ' A task is marked OVERDUE when it is due today or earlier and
                                    ' PercComp (0 when blank) is below 100, e.g. due yesterday at
                                    ' 50% reads "-1d due on ... OVERDUE".
                                    If Microsoft.VisualBasic.DateAndTime.DateDiff(Microsoft.VisualBasic.DateInterval.Day, Date.Today, Convert.ToDateTime(rv("PlanComplete"))) <= 0 And u.OverrideBlank(rv("PercComp"), 0, "") < 100 Then
                                        blockComp = blockComp.Replace("[OVERDUE]", " OVERDUE")
                                    Else
                                        blockComp = blockComp.Replace("[OVERDUE]", "")
                                    End If
                                Else
                                    ' Without a PlanComplete date, both the day count and the due
                                    ' date read "N/A" and no overdue mark is added.
                                    blockComp = blockComp.Replace("[DUEBY]", "N/A")
                                    blockComp = blockComp.Replace("[DAYS]", "N/A")
                                    blockComp = blockComp.Replace("[OVERDUE]", "")
                                End If

                                blocks &= blockComp & ","
                                i += 1
                            Else
                                Exit For
                            End If
                        Next
                        ' dv.Count was checked above 0, so the trim always removes the trailing
                        ' comma of a real block.
                        blocks = blockHead & blocks.Substring(0, blocks.Length - 1) & blockFoot
                        slackLog.insertSlackLog(userKey, clientID, "SlackHandler:GetMessages:Returned Json", user, team, u.Decrypt(data, True, False), blocks, "", projectKey)
                        Response.ContentType = "application/json"
                        Response.Write(blocks)
                    ElseIf command_p = "/postconversation" Then
                        'build an aso to create a discussion
                        Dim aSO As New ASObject
                        Dim CF As New GALTEVIO.Framework.CFManager
                        Dim diaryModel As New WJAPP.Modules.Projects.Diary

                        ' Same user check as on the /message route, but here the subject and notes
                        ' come from the decoded text split at the first tilde.
                        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "select UserKey from tUser (nolock) where SlackMemberID = '" & Replace(user, "'", "''") & "' and CompanyKey = " & clientID)
                        If IsNothing(dr) Then
                            Response.Write("The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.")
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.", 0)
                            Exit Sub
                        End If
                        userKey = CLng(dr("UserKey"))
                        Dim roParams As New GALTEVIO.Framework.RemoteObjectRequest(clientID, userKey)
                        'get the projectKey by slackchannel
                        If channel.Length > 0 Then
                            projectKey = f.GetProjectKeyBySlackChannelID(clientID, channel)
                        End If
                        ' When the channel gives no project, context is tried as a project number,
                        ' with 0, 0 as the last two arguments; only when both fail is the post
                        ' refused.
                        If projectKey = 0 Then
                            projectKey = f.ValidProjectNumber(clientID, context, 0, 0)
                        End If
                        If projectKey = 0 Then
                            Response.Write("The project that was used is not valid.  Please make sure a project corresponding to the channel exists and try again.")
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "The project that was used is not valid.  Please make sure a project corresponding to the channel exists and try again.", projectKey)
                            Exit Sub
                        End If
                        ' text still holds both subject and notes, so this only refuses a
                        ' completely empty text.
                        If u.OverrideBlank(text).Length = 0 Then
                            Response.Write("Your message did not contain any text.  Please try again.")
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "Your message did not contain any text.  Please try again.", projectKey)
                            Exit Sub
                        End If


                        ' create the data object
                        Dim data_ As New ASObject
                        ' The payload is built as on the /message route, but without thread,
                        ' timestamp or parent fields and with only emailTo, so update is always
                        ' called and the post is always top-level.
                        roParams.addParam("ProjectKey", projectKey)
                        data_ = diaryModel.loadNewPost(roParams)
                        Dim emails As Array = CType(u.getArrayFromDataTable(data_("data")("emails")), Array)
                        aSO("CF") = data_("data")("project")("CF")
                        aSO("ProjectKey") = projectKey
                        aSO("validateCustomFields") = False
                        aSO("Subject") = subject
                        aSO("Notes") = notes
                        aSO("CreatedFromSlack") = 1
                        roParams.clearParams()
                        roParams.addParam("data", aSO)
                        roParams.addParam("emailTo", emails)

                        Dim result As ASObject = diaryModel.update(roParams)
                        Dim res As String
                        ' As on the /message route, a non-empty errors entry means failure, and
                        ' only its first message is returned and logged.
                        If Not result("errors") Is Nothing Then
                            res = "{""response_type"":""in_channel"",""text"":""There was an error posting your message: " & result("errors")(0) & """}"
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "There was an error posting your message: " & result("errors")(0), projectKey)
                        Else
                            res = "{""response_type"":""in_channel"",""text"":""Your message was successfully posted!!""}"
                            slackLog.insertSlackLog(userKey, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "", projectKey)
                        End If

                        Response.ContentType = "application/json"
                        Response.Write(res)
                    ElseIf command_p = "convreply" Then
                        'lookup userkey based on slackID & companyKey
                        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "select UserKey from tUser (nolock) where SlackMemberID = '" & Replace(user, "'", "''") & "' and CompanyKey = " & clientID)
                        If IsNothing(dr) Then
                            Response.Write("The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.")
                            slackLog.insertSlackLog(0, clientID, "SlackHandler - Incoming Message", user, team, "in", text, "The Slack Member ID that was used is not valid.  Please update your Slack Member ID and try again.", 0)
                            Exit Sub
                        End If
                        userKey = CLng(dr("UserKey"))

                        ' The user is loaded to get their TimeZoneIndex, with 35 handed to
                        ' u.OverrideBlank as the alternative. The logger is rebuilt for clientID,
                        ' and the rebuilt instance is used for openModal and for all later log
                        ' entries, including one from the Catch block.
                        Dim u_ As New GALTEVIO.Framework.DBSession
                        u_.LoadUser(userKey, False)
                        slackLog = New GALTEVIO.Framework.SlackConnect(clientID, u.OverrideBlank(u_.TimeZoneIndex, 35, ""), "")
                        triggerID = u.Decrypt(triggerID, True, False)
                        modal = u.Decrypt(modal, True, False)
                        ' trigger_id and modal come from the query string through u.Decrypt, not
                        ' from the packet. The SlackResponse is only logged as JSON, and nothing
                        ' is written back to the caller on this route.
                        slackResp = slackLog.openModal(triggerID, modal)
                        slackLog.insertSlackLog(userKey, clientID, "Modals-Response", "", "", "", jsonSer.SerializeASObject(slackResp.resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), "", 0)
                    End If

                Else
                    ' The keys value passes through u.Decrypt and is split on tildes into company
                    ' key, user key, bot token, lifetime in seconds and refresh token; a missing
                    ' field raises an index error and CLng fails on non-numeric keys, both
                    ' reported by the Catch block.
                    Dim auth As String = reqNV("auth")
                    Dim keys As String = u.Decrypt(reqNV("keys"), True, False)
                    Dim botUserOAuthToken, refreshToken, expiresIn As String
                    Dim keysParts() As String = keys.Split(CChar("~"))
                    companyKey = CLng(keysParts(0))
                    userKey = CLng(keysParts(1))
                    botUserOAuthToken = keysParts(2)
                    expiresIn = keysParts(3)
                    refreshToken = keysParts(4)
                    ' Parameters are cleared before the four values for sptPreferenceUpdateSlack
                    ' are added.
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", companyKey, 0, 0)
                    ' Both tokens pass through u.Encrypt before being stored, so the plain values
                    ' stay only in local variables.
                    d.AddParameter("@SlackBotUserOAuthToken", u.Encrypt(botUserOAuthToken, True, False, False), 0, 0)
                    ' The expiry is stored in UTC as now plus the lifetime, e.g. an expiresIn of
                    ' 43200 gives a time twelve hours ahead.
                    d.AddParameter("@SlackBotUserOAuthTokenExpiration", Now.ToUniversalTime.AddSeconds(CDbl(expiresIn)), 0, 0)
                    d.AddParameter("@SlackBotUserRefreshToken", u.Encrypt(refreshToken, True, False, False), 0, 0)
                    d.ExecNonQuery("sptPreferenceUpdateSlack")
                    Response.Write("companyKey:" & companyKey & br)
                    ' Tokens are echoed only as asterisks of the same length, so a 10-character
                    ' token prints as ten asterisks.
                    Response.Write("accessToken:" & New String("*"c, botUserOAuthToken.Length) & br)
                    Response.Write("expiresIn:" & expiresIn & br)
                    Response.Write("refreshToken:" & New String("*"c, refreshToken.Length) & br)
                    ' The log records only the company and user key fields of the packet, never
                    ' the tokens.
                    slackLog.insertSlackLog(userKey, companyKey, "SlackHandler - Auth", "", "", "", keysParts(0) & "~" & keysParts(1), "", 0)
                End If


            Catch ex As Exception
                ' Any exception from any route writes its message to the response and logs the
                ' stack trace with userKey and companyKey as they stood; companyKey is set only on
                ' the auth route and stays 0 on every other route.
                Response.Write(ex.Message)
                slackLog.insertSlackLog(userKey, companyKey, "SlackHandler", "", "", "", "Error", ex.StackTrace, 0)
            End Try

        End Sub

    End Class

End Namespace
