' Part of the Setup remote handler: declares enums whose explicit integer values name billing
' methods, schedule directions, labor-rate and markup sources, project status filters and flight
' intervals, and exposes one remote call that adds a single project user to a Slack channel. That
' call reads its parameters after initRequest succeeds, looks up the user's row, calls
' SlackConnect only when the user has a Slack member ID, and then reports either the added user
' name or an error through setResponse.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports SD = System.Data.SqlDbType
Imports SP = System.Data.ParameterDirection
Imports C = MELVOTRO.Constants
Imports WJAPP.Modules.TimeExpense

Namespace WJAPP.Modules.Projects
    Partial Public Class Setup
        Inherits RemoteObjectHandler

#Region "Enums And Public Structures"
        Public Enum BillingMethodName
            TimeAndMaterials = 1
            FixedFee = 2
            Retainer = 3
        End Enum
        Public Enum ScheduleDirection
            FromProjectStart = 1
            FromProjectCompletion = 2
        End Enum

        ''' <summary>
        ''' Values are explicit and skip 7 and 8, so code that stores or compares these integers
        ''' must not assume a contiguous range.
        ''' </summary>
        Public Enum GetLaborRateFrom
            Client = 1
            Project = 2
            ProjectUser = 3
            Service = 4
            ServiceRateSheet = 5
            Task = 6
            BillingTitle = 9
            BillingTitleRateSheet = 10
            ItemRateSheet = 11
        End Enum
        ''' <summary>
        ''' Decimal places an amount is rounded to (OverrideBlank's RoundTo).
        ''' </summary>
        Public Enum numberFormat
            Dollar = 2
        End Enum
        Public Enum MarkupFromName
            Client = 1
            Project = 2
            Item = 3
            ItemRateSheet = 4
            Task = 5
        End Enum

        Public Enum ProjectActiveStatus
            All = 0
            ActiveOnly = 1
            NotClosed = 2
            Time = 3
            Expense = 4
            Template = 5
            TimeAndExpense = 6
        End Enum
        Public Enum FlightIntervalName
            Daily = 1
            Weekly = 2
            Summary = 3
        End Enum
#End Region

#Region "Slack Projects"
        Public Function addProjectUserToSlackChannel(ByVal request As ASObject) As ASObject
            Dim cmd As DAL
            ' A failed initRequest returns the existing response at once, before any parameter is
            ' read.
            If Not initRequest(request, True, False) Then Return response
            Dim ss As SlackConnect = New SlackConnect(companyKey, timeZoneIndex, "")
            Dim s As SlackResponse
            Dim teamName As String = u.OverrideBlank(parms("name"))
            Dim usersAdded As String = ""
            Dim userKey As Integer = u.OverrideBlank(parms("userKey"))
            Dim channelID As String = u.OverrideBlank(parms("channelID"))

            Dim user As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey), False)
            ' A user with a blank SlackMemberID is never sent to Slack, so usersAdded stays empty.
            If u.OverrideBlank(user("SlackMemberID")) <> "" Then
                s = ss.addSlackUsersToTeam(teamName, user("SlackMemberID"), channelID)
                If Not s.hasError Then
                    ' The name is added only when Slack reports no error, so an empty usersAdded
                    ' afterward means no user was added.
                    usersAdded &= user("UserName")
                End If
            End If
            If usersAdded.Length = 0 Then
                ' A blank error code selects the generic message; otherwise Slack's own error
                ' message is reported.
                If s.errorCode = "" Then
                    appendError("Some users were not added.  Possible reasons could be: User does not have a Slack User ID, or User already exists in Slack Channel.", "row", "", "")
                Else
                    appendError(s.errorMessage, "row", "", "")
                End If
            Else
                data.Add("usersAdded", usersAdded)
            End If
            Return setResponse()
        End Function

#End Region
    End Class
End Namespace
