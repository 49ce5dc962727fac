' Sends a notification email when a project's settings change, and defines the vPaymentResponse
' type that unpacks a card or token reply. notifyUsersOfChanges reads the subscriber rows for the
' project from a stored procedure. It adds each valid address whose role value matches the project
' row. It then passes the changed values to processEmailPage and sends only if that call reports a
' count above zero. vPaymentResponse either keeps an error message or decrypts each non-blank card
' field from the reply.
Option Strict Off
Option Explicit On

Imports System.Linq
Imports System
Imports System.Collections
Imports System.Data
Imports System.Net.Mail
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.HttpRequest
Imports System.Web.Mail
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports log4net

Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Runtime.CompilerServices
Imports Twilio
Imports Twilio.Types
Imports DDay.iCal

Imports System.Security.Cryptography.X509Certificates
Imports ITHit.WebDAV.Client
Imports ITHit.WebDAV.Client.Exceptions
Imports EWSoftware.PDI.Data

Imports nsoftware.InPayWeb
Imports PreMailer.Net
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json


Partial Public Class Functions


    Public Sub notifyUsersOfChanges(ByVal companyKey As Long,
                                    ByVal userKey As Long,
                                    ByVal userEmail As String,
                                    ByVal projectKey As Long,
                                    ByVal notifyChangedVals As ArrayList)

        Dim email As New EmailV2(companyKey, userKey)
        Dim projectName As String
        Dim projectRow As DataRow = GetProjectRow(projectKey)
        Dim subject As String = ""

        ' The project label is the number and name joined by " - ", so "P100" and "Roof" give
        ' "P100 - Roof".
        projectName = u.OverrideBlank(projectRow("ProjectNumber")) + " - " + u.OverrideBlank(projectRow("ProjectName"))
        d.RemoveParameters(False)
        'Get UserKey, Value and Email from NotificationIDUser table
        d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATEPROJECTSETTING", 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
        ' Each returned row is read for its Email, Value and UserKey columns in the loop below.
        Dim dv As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")

        Dim customFields As New ASObject
        ' The changed values travel to processEmailPage under the key "notifyChangedVals".
        customFields("notifyChangedVals") = notifyChangedVals

        'Send notification to who turn on settings
        Dim cfm As New ASObject()
        With email
            ' The subject is two localized fragments with the project label placed between them.
            subject = .localizeSubject("|40636| Project Settings for |", EmailV2.EmailType.UpdateProjectSettings) + projectName + .localizeSubject("|40637| have been changed|", EmailV2.EmailType.UpdateProjectSettings)
            For Each projectRowView As DataRowView In dv
                ' A row with an invalid email is skipped whatever its Value is.
                If u.ValidateEMail(u.OverrideNull(projectRowView("Email")), "") Then
                    ' A null Value becomes 0, which matches no case, so that row adds no
                    ' recipient.
                    Select Case u.OverrideNull(projectRowView("Value"), 0L)
                        ' Value 1 is added without a further check, while values 2 and 3 need the
                        ' row's UserKey to equal the project's manager or account manager key.
                        Case 1 'Project Request Creator
                            .addTo(u.OverrideNull(projectRowView("Email")), "")
                        Case 2 'Project Manager
                            If u.OverrideNull(projectRowView("UserKey"), 0L) = u.OverrideBlank(projectRow("ProjectManager"), 0L, "") Then
                                .addTo(u.OverrideNull(projectRowView("Email")), "")
                            End If
                        Case 3 'Account Manager
                            If u.OverrideNull(projectRowView("UserKey"), 0L) = u.OverrideBlank(projectRow("AccountManager"), 0L, "") Then
                                .addTo(u.OverrideNull(projectRowView("Email")), "")
                            End If
                    End Select
                End If
            Next
            ' Recipients must already be added when the page is processed, and its returned count
            ' decides whether anything is sent.
            Dim parseCount As Long = .processEmailPage(EmailV2.EmailType.UpdateProjectSettings, projectKey, Nothing, False, customFields)

            ' When the count is zero, no mail goes out and the subject and sender are never set.
            If parseCount > 0 Then
                .subject = subject
                .from = userEmail
                .sendMail("", "", 0L, "", 0L, True, True)
            End If
        End With
    End Sub

    Public Enum redirectEntity As Integer
        Generic = 0
        Activity = 1
        Expense = 2
        Estimate = 3
        Task = 4
        Meeting = 5
        Time = 6
        PurchaseOrder = 7
        ProjectRequest = 8
    End Enum

    Public Enum vPaymentMethod As Integer
        PreAuth = 0
        VCard_GetAuthToken = 1
        VCard_CreateCard = 2
        ''' <summary>
        ''' These names are aliases: VirtualCard and VCard share value 2, and vPayment shares value
        ''' 0 with PreAuth, so they compare equal.
        ''' </summary>
        VirtualCard = VCard_CreateCard
        vPayment = PreAuth
        VCard = VCard_CreateCard
    End Enum

End Class

''' <summary>
''' Holds the result of a card or token request built from an ASObject reply, with either decrypted
''' card fields or an error message.
''' </summary>
Public Class vPaymentResponse
    Public accountNumber As String
    Public expMonth As Integer
    Public expYear As Integer
    Public CCV As String
    Public preAuthExpDate As Date
    Public authToken As String
    Public id As String

    Public errorMessage As String = ""
    ''' <summary>
    ''' errorMessage starts as "", so hasError is False unless a message was stored.
    ''' </summary>
    Public ReadOnly Property hasError As Boolean
        Get
            Return errorMessage.Length > 0
        End Get
    End Property


    Public Sub New(ByVal resp As ASObject)
        Dim utils As New Utilities()

        ' When the reply flags an error, only errorMessage is filled and every card field keeps
        ' its default.
        If utils.OverrideBlank(resp("hasError"), False, "") Then
            errorMessage = utils.OverrideBlank(resp("errorMessage"))
        Else
            ' Each encrypted field is decrypted only when non-blank, so a blank one stays Nothing.
            If utils.OverrideBlank(resp("accountNumber")).Length > 0 Then accountNumber = utils.Decrypt(resp("accountNumber"), True, True)
            If utils.OverrideBlank(resp("CCV")).Length > 0 Then CCV = utils.Decrypt(resp("CCV"), True, True)
            If utils.OverrideBlank(resp("id")).Length > 0 Then  'for prodVcard this is the id assigned to the card
                id = utils.Decrypt(resp("id"), True, True) 'thought about trapping for token vs id, but its just a string
            End If
            Try
                If utils.OverrideBlank(resp("preAuthExpDate")).Length > 0 Then
                    ' Characters 0–3 are read as the year, 4–5 as the month and 6–7 as the day. A
                    ' string shorter than 8 leaves the default Date, and any bad part is swallowed
                    ' by the Catch with the same result.
                    Dim ds As String = resp("preAuthExpDate")    'yyyymmdd
                    If ds.Length >= 8 Then
                        preAuthExpDate = New DateTime(CInt(ds.Substring(0, 4)), CInt(ds.Substring(4, 2)), CInt(ds.Substring(6, 2)))
                    End If
                End If
            Catch ex As Exception
                'do nothing
            End Try
            ' A missing expiry year or month becomes 0.
            expYear = utils.OverrideBlank(resp("expYear"), 0L, "")
            expMonth = utils.OverrideBlank(resp("expMonth"), 0L, "")

            If utils.OverrideBlank(resp("authToken")).Length > 0 Then authToken = utils.Decrypt(resp("authToken"), True, True)
        End If
    End Sub

    Public Sub New(ByVal errorMessage As String)
        Me.errorMessage = errorMessage
    End Sub
End Class
