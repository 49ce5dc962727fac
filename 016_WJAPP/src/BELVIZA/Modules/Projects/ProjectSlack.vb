' Fills a project object with Slack details for the current user: the channel ID, a channel-safe
' name, the user's Slack member ID and whether that member is in the channel. loadInfo first
' requires Slack tokens on the company and a member ID on the user, then checks both with Slack.
' It takes the channel from the project's stored ID, or looks it up by project number and saves
' the ID it finds. On a False result the project is left unchanged.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup

Namespace WJAPP.Modules.Projects
    Friend Class ProjectSlack
        Public Sub New
        End Sub

        Friend Shared Function loadInfo(ByVal project As Fluorine.ASObject, ByVal projectKey As Long, ByVal companyKey As Long, ByVal userKey As Long _
            , ByVal timeZoneIndex As Long _
            , ByVal d As DAL, ByVal f As Functions, ByVal u As Utilities, ByRef warning As String) As Boolean

            warning = ""
            If project Is Nothing Then Return False

            Dim companyRow As DataRow = f.GetCompanyRow(companyKey)
            If companyRow Is Nothing Then Return False

            ' Both the bot OAuth token and the refresh token must be present. Missing tokens or a
            ' missing member ID return False with an empty warning; only the two Slack checks
            ' below set a message.
            If u.OverrideBlank(companyRow("SlackBotUserOAuthToken")) = "" Or u.OverrideBlank(companyRow("SlackBotUserRefreshToken")) = "" Then Return False
            Dim user As Fluorine.ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey), False)
            Dim memberID As String = u.OverrideBlank(user("SlackMemberID"))
            If memberID = "" Then Return False

            Dim slack As New SlackConnect(companyKey, timeZoneIndex, "")
            Dim slackResponse As SlackResponse
            Dim slackUserResponse As SlackResponse
            Dim slackConversationResponse As SlackResponse
            Dim slackChannelName As String = String.Empty
            Dim slackChannelID As String = String.Empty

            slackResponse = slack.slackTestAuthToken(timeZoneIndex)
            If slackResponse.hasError Then warning = "Slack returned an error code: " & slackResponse.resp("error") : Return False

            slackUserResponse = slack.getSlackUserByUserID(memberID)
            If slackUserResponse.hasError Then warning = "We were not able to find your Slack Member ID.  Please verify your Slack Member ID is correct in your profile." : Return False

            ' Used as a 0/1 flag rather than a Boolean; it stays 0 when no channel ID is known or
            ' Slack returns no member list.
            Dim inChannel As Int16 = 0
            Dim members As Array = {}
            slackChannelID = u.OverrideBlank(project("SlackChannelID"), "")
            ' The project number is the default channel name. It is replaced by Slack's name only
            ' when the stored ID resolves to a conversation without error.
            slackChannelName = project("ProjectNumber")

            '-- try to get channel name
            If slackChannelID.Length > 0 Then
                slackConversationResponse = slack.getSlackConversationByChannelID(slackChannelID)
                If Not slackConversationResponse.hasError Then
                    If Not slackConversationResponse.channel Is Nothing Then
                        slackChannelName = slackConversationResponse.channel("name")
                    End If
                End If
            End If

            '-- if we don't have a channel yet - lookup the ID
            If slackChannelID.Length = 0 Then
                ' Only runs when the project has no stored ID. An ID found here is written against
                ' projectKey by the stored procedure.
                slackResponse = slack.getSlackChannelIDFromChannelName(project("ProjectNumber"))
                slackChannelID = u.OverrideBlank(slackResponse.current_id, "")
                '-- if we got an ID store it.
                If slackChannelID.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", projectKey, 0, 0)
                    d.AddParameter("@SlackChannelID", slackChannelID, 0, 0)
                    d.ExecNonQuery("sptProjectUpdateSlackChannelID")
                End If
            End If

            '-- if we have channel ID get members
            If slackChannelID.Length > 0 Then
                slackResponse = slack.getSlackUsersByChannel(project("ProjectNumber"), slackChannelID)     'response may contain members
                ' Each entry is compared with the user's member ID, and the loop stops at the
                ' first match.
                members = CType(slackResponse.resp("members"), Array)

                If Not members Is Nothing Then
                    For i As Int32 = 0 To members.Length - 1
                        If members(i) = memberID Then
                            inChannel = 1
                            Exit For
                        End If
                    Next
                End If
            End If

            ' These four fields are written only on the success path, so callers can rely on all
            ' of them being set when True is returned.
            project("SlackSafeChannelName") = slack.safeSlackChannelName(slackChannelName)
            project("SlackMemberID") = memberID
            project("SlackChannelID") = slackChannelID
            project("SlackUserInChannel") = inChannel

            Return True
        End Function
    End Class
End Namespace
