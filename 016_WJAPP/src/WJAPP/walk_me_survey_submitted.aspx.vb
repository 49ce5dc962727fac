' Receives a survey submission posted as a JSON body and turns it into a support issue. The
' poster's email is looked up as a company contact, with fixed fallback keys when no contact
' matches. An issue and a message carrying the same title and body are then inserted, and "from"
' and "to" address entries are attached to the message. Failures are only logged; the caller
' receives no response content either way.
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Mail
Imports System.IO
Imports System.Text
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Web.UI
Imports System.Security.Cryptography

Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP

Partial Class walk_me_survey_submitted
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One DAL instance is shared across all steps, so each stored-procedure call clears the
    ''' parameters left by the previous one before adding its own.
    ''' </summary>
    Protected d As New GALTEVIO.Framework.DAL
    Protected u As New GALTEVIO.Framework.Utilities
    Private jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer

    ''' <summary>
    ''' Keyed by the flat names in the posted JSON, such as "wm.euId" and "ctx.title", which are
    ''' read as literal keys.
    ''' </summary>
    Private parms As ASObject

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            Dim stream As New IO.StreamReader(Request.InputStream, System.Text.Encoding.UTF8)
            ' The whole request body is read as UTF-8 and deserialized in one pass; malformed JSON
            ' throws into the outer Catch and no issue is created.
            parms = jsonSer.DeserializeObject(stream.ReadToEnd)

            logToFile("New Walk Me survey received")

            '   Get email 
            Dim email As String = u.OverrideBlank(parms("wm.euId"), "")

            '   Create support issue
            Dim Title As String = u.OverrideBlank(parms("ctx.title"), "")
            Dim ownerUsername As String = u.OverrideBlank(parms("owName"), "")
            Dim surveyName As String = u.OverrideBlank(parms("oName"), "")
            Dim answerValue As String = u.OverrideBlank(parms("value"), "")

            ' An example of the resulting title: a survey titled "Setup" from owner "ann" gives
            ' "WalkMe Survey Feedback: Setup - ann".
            Dim IssueTitle As String = "WalkMe Survey Feedback: " & Title & " - " & ownerUsername

            d.RemoveParameters()
            d.AddParameter("@Email", email)
            Dim dv As DataView = d.ExecuteDataView("sptCompanyContactGetByEmail")
            Dim CompanyKey As Long
            Dim CompanyContactKey As Long
            Dim CurrentOwnerKey As Long
            Dim contactName As String
            Dim contactEmail As String
            Dim companyName As String
            ' Only the first matching contact row is used when several rows share the email.
            If d.Populated Then
                CompanyKey = u.OverrideNull(dv(0)("CompanyKey"), 0)
                CompanyContactKey = u.OverrideNull(dv(0)("CompanyContactKey"), 0)
                CurrentOwnerKey = u.OverrideNull(dv(0)("PrimarySupportKey"), 0)
                contactName = u.OverrideNull(dv(0)("Name"), "")
                contactEmail = u.OverrideNull(dv(0)("Email"), email)
                companyName = u.OverrideNull(dv(0)("CompanyName"), "")
            Else
                ' When no contact matches, the issue is still filed, using these fixed company,
                ' contact and owner keys.
                CompanyKey = 1484
                CompanyContactKey = 25555
                CurrentOwnerKey = 8
                contactName = "No user found by email address"
                contactEmail = email
                companyName = ""
                logToFile("No contact found for " & email)
            End If

            ' The body is four CRLF-terminated lines: contact name with email, company name,
            ' survey name, then the answer value.
            Dim IssueBody As String = ""
            IssueBody = IssueBody & "User Name: " & contactName & " (" & contactEmail & ")" & vbCrLf
            IssueBody = IssueBody & companyName & vbCrLf
            IssueBody = IssueBody & surveyName & vbCrLf
            IssueBody = IssueBody & answerValue & vbCrLf

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", CompanyKey)
            d.AddParameter("@CustomerContactKey", CompanyContactKey)
            d.AddParameter("@Subject", IssueTitle)
            d.AddParameter("@Description", IssueBody)
            ' The fixed type, stage and priority keys put every survey issue in the same starting
            ' queue; all optional links are sent as DBNull.
            d.AddParameter("@IssueTypeKey", 9) 'Dashboard
            d.AddParameter("@CurrentStageKey", 79)
            d.AddParameter("@CurrentOwnerKey", CurrentOwnerKey) 'support gets this by default
            d.AddParameter("@Priority", 2) 'Normal
            d.AddParameter("@IssueFolderKey", DBNull.Value)
            d.AddParameter("@ReleaseKey", DBNull.Value)
            d.AddParameter("@TargetReleaseKey", DBNull.Value)
            d.AddParameter("@EffortLevelKey", DBNull.Value)
            d.AddParameter("@ReleaseNote", DBNull.Value)
            d.AddParameter("@ParentIssueKey", DBNull.Value)
            d.AddParameter("@FollowupDate", DBNull.Value)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptIssueInsert")
            ' The new issue key comes from the @oIdentity output that AddIdentity registered
            ' before the call.
            Dim IssueKey As Long = d.GetIdentity("@oIdentity")

            logToFile("Issue created " & IssueKey)

            d.RemoveParameters()
            d.AddParameter("@IssueKey", IssueKey)
            d.AddParameter("@Subject", IssueTitle)
            d.AddParameter("@Body", IssueBody)
            d.AddParameter("@FromKey", DBNull.Value)
            d.AddParameter("@FileName", DBNull.Value)
            d.AddIdentity("@oIdentity")
            ' The message reuses the issue's title and body, so the issue text and the first
            ' message stay identical.
            d.ExecNonQuery("sptMessageInsert")
            Dim MessageKey As Long = d.GetIdentity("@oIdentity")
            ' Address entries are added only when the message insert returned a positive key.
            If MessageKey > 0 Then

                d.RemoveParameters()
                d.AddParameter("@MessageKey", MessageKey)
                d.AddParameter("@Entity", "from")
                d.AddParameter("@Email", email)
                d.ExecNonQuery("sptMessageAddressListInsert")

                d.RemoveParameters()
                d.AddParameter("@MessageKey", MessageKey)
                d.AddParameter("@Entity", "to")
                ' The recipient is a fixed support address, and the sender is the email from the
                ' payload even when no contact matched it.
                d.AddParameter("@Email", "support@vendor.example")
                d.ExecNonQuery("sptMessageAddressListInsert")

                logToFile("Address List added for message")

            End If

        Catch ex As Exception
            logToFile(Now.ToString & " Hard error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Logging is switched on only by the presence of services\LogServices.txt under the app path;
    ''' every write error is swallowed so logging can never break the request.
    ''' </summary>
    Private Sub logToFile(ByVal msg As String)
        Try
            Dim tmpWL = u.AppPhysicalPath() & "services\LogServices.txt"
            If (u.FileExists(tmpWL) = True) Then
                ' The writer opens in append mode, so each call adds a timestamped line to
                ' walk_me_survey.wjlog under the application base folder.
                Dim zLW As StreamWriter = New StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\services\walk_me_survey.wjlog", True)
                zLW.WriteLine(Now.ToString() & " WALK ME SURVEY: " & msg)
                zLW.Close()
                zLW = Nothing
            End If
        Catch exD1 As Exception
        End Try
    End Sub

End Class

End Namespace
