Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Common
''' <summary>
''' Instances hold state between calls: the methods read Steps, CurrentStep, Users and
''' ApprovalMoveStatus left by earlier calls, so one instance should track one record at a time.
''' </summary>
Public Class ApprovalProcess
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Approval Consts "

    Enum ActionType
        Approve = 1
        Reject = 2
    End Enum
    Enum MoveStatus
        SameStep = 1
        NewStep = 2
        Complete = 3
        Cancelled = 4
        Restart = 5
    End Enum

#End Region

#Region " Internal Vars "

    ''' <summary>
    ''' This value decides who NotifyUsers mails and which message and subject it uses.
    ''' </summary>
    Public ApprovalMoveStatus As MoveStatus
    Public Steps As DataView
    Public CurrentStep As DataRow
    Public NextStep As DataRow
    Public Users As DataView
    Public AllUsers As DataView
    Public NextUsers As DataView
    Public CurrentUser As DataRowView
    Public NextUser As DataRowView

#End Region


    Private mbFromRoot As Boolean
    Private msSubject As String
    Private msEntity As String
    Private mlEntityKey As Long
    Private msProjectDispName As String = ""
    Private msSubjectSuffix As String = ""
    Private msSubjectNotifySuffix As String = ""
    Private msFromEmail As String
    Private msApprovalMessage As String = ""
    Private msNotifyMessage As String = ""
    Private msCustomEmailSubject As String = ""
    Private msComments As String = ""
    Private mbForApi As Boolean
    Private moS As DBSession


#Region "properties"

    Public Property NotifyMessage() As String
        Get
            Return msNotifyMessage
        End Get
        Set(ByVal Value As String)
            msNotifyMessage = Value
        End Set
    End Property

    Public Property FromRoot() As Boolean
        Get
            Return mbFromRoot
        End Get
        Set(ByVal Value As Boolean)
            mbFromRoot = Value
        End Set
    End Property

    Public Property ApprovalMessage() As String
        Get
            Return msApprovalMessage
        End Get
        Set(ByVal Value As String)
            msApprovalMessage = Value
        End Set
    End Property

    Public Property ProjDisplayName() As String
        Get
            Return msProjectDispName
        End Get
        Set(ByVal Value As String)
            msProjectDispName = Value
        End Set
    End Property

    Public Property SubjectSuffix() As String
        Get
            Return msSubjectSuffix
        End Get
        Set(ByVal Value As String)
            msSubjectSuffix = Value
        End Set
    End Property

    Public Property SubjectNotifySuffix() As String
        Get
            Return msSubjectNotifySuffix
        End Get
        Set(ByVal Value As String)
            msSubjectNotifySuffix = Value
        End Set
    End Property

    Public Property CustomEmailSubject() As String
        Get
            Return msCustomEmailSubject
        End Get
        Set(ByVal Value As String)
            msCustomEmailSubject = Value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return msComments
        End Get
        Set(ByVal Value As String)
            msComments = Value
        End Set
    End Property

    Public Property ForApi() As Boolean
        Get
            Return mbForApi
        End Get
        Set(ByVal Value As Boolean)
            mbForApi = Value
        End Set
    End Property
#End Region

    '**************************************************************************
    ' PROCEDURE: SendForApprovalFromDef
    ' PURPOSE: This creates the Approval Steps from the Step Definitions and
    '          sends the first step out for approval.
    ' NOTE: This should be called when a new item is created.
    ' PARAMETERS:   DefEntity - Entity that contains the approval definition (e.g. Project)
    '               DefEnetityKey - Key of the Definition Entity (e.g. ProjectKey)
    '               Entity - Entity to send approvals for (e.g. Invoice)
    '               EntityKey - Key of the Entity.
    '               sessionUserKey - User creating the steps
    ' RETURNS: Boolean
    '**************************************************************************
    Public Function SendForApprovalFromDef(ByVal DefEntity As String, _
                                            ByVal DefEntityKey As Long, _
                                            ByVal Entity As String, _
                                            ByVal EntityKey As String, _
                                            ByVal sessionUserKey As Long) As Boolean

        d.RemoveParameters()
        ' Build step clones
        d.AddParameter("@DefEntity", DefEntity)
        d.AddParameter("@DefEntityKey", DefEntityKey)
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        d.AddParameter("@UserKey", sessionUserKey)
        d.ExecNonQuery("sptApprovalStepCreateFromDef")
        msEntity = Entity
        ' EntityKey is a String converted implicitly to Long, so it must hold a number such as
        ' "1042"; anything else throws InvalidCastException.
        mlEntityKey = EntityKey
        ' The return value of sptApprovalStepCreateFromDef is taken as the first step's key and
        ' must be read before the next call.
        Dim lStepKey As Long = d.ReturnValue
        ' Get the first step
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", lStepKey)
        Steps = d.ExecuteDataView("sptApprovalStepGetList")
        ' Restart makes NotifyUsers take recipients and instructions from CurrentStep and Users
        ' rather than NextStep and NextUsers.
        ApprovalMoveStatus = MoveStatus.Restart

        If d.Populated Then
            Steps.RowFilter = "ApprovalStepKey = " & lStepKey

            If Steps.Count > 0 Then
                CurrentStep = Steps(0).Row
                ' No RemoveParameters call precedes this, so the user list relies on the
                ' @ApprovalStepKey added above still being set; adding a reset here would lose it.
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")
            End If

            ' True is returned even when the filter finds no row, in which case CurrentStep and
            ' Users keep their earlier values.
            Return True
        Else
            Return False

        End If

    End Function

    Public Function ResendForApproval(ByVal Entity As String, _
                                            ByVal EntityKey As String) As Boolean
        ' Build step clones
        d.RemoveParameters()
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        d.ExecNonQuery("sptApprovalStepInit")
        Dim lStepKey As Long = d.ReturnValue

        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", lStepKey)
        Steps = d.ExecuteDataView("sptApprovalStepGetList")
        ApprovalMoveStatus = MoveStatus.Restart

        If d.Populated Then
            Steps.RowFilter = "ApprovalStepKey = " & lStepKey

            If Steps.Count > 0 Then
                CurrentStep = Steps(0).Row
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")
            End If

            Return True
        Else
            Return False

        End If
    End Function


    '**************************************************************************
    ' PROCEDURE: Approve
    ' PURPOSE: This updates the approval step according to the action.  
    '          If Complete, then it moves to the next step and fires the 
    '          notifications.
    ' PARAMETERS:   ApprovalStepKey - Step where the action was taken
    '               UserKey - User that took the action.
    '               Action - Action taken (Approve or Reject)
    '               Comments - Comments on the action
    '               s - DB Session
    ' RETURNS: MoveStatus - how the approval moved (Cancelled on error or if not found)
    '**************************************************************************
    Public Function Approve(ByVal ApprovalStepKey As Long, _
                            ByVal UserKey As Long, _
                            ByVal Action As ActionType, _
                            ByVal Comments As String, _
                            ByVal Subject As String, _
                            ByVal s As DBSession, _
                            Optional ByVal r As Rights = Nothing) As MoveStatus

        msSubject = Subject

        Try
            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", ApprovalStepKey)
            Steps = d.ExecuteDataView("sptApprovalStepGetList")
            Steps.RowFilter = "ApprovalStepKey = " & ApprovalStepKey

            If Steps.Count = 0 Then
                u.ErrorAdd("The current step was not found in the approval process")
                ApprovalMoveStatus = MoveStatus.Cancelled
                Return MoveStatus.Cancelled
            Else
                CurrentStep = Steps(0).Row
                ' Entity and key come from the step row so later notices use them, whatever was
                ' set before.
                msEntity = CurrentStep.Item("Entity")
                mlEntityKey = CurrentStep.Item("EntityKey")
            End If

            ' A rejection neither advances the step nor sends notices here.
            If Action = ActionType.Reject Then
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", ApprovalStepKey)
                d.AddParameter("@UserKey", UserKey)
                d.AddParameter("@Comments", Comments)
                ' ToShortDateString drops the time of day and formats by the current culture.
                d.AddParameter("@DateCompleted", Now().ToShortDateString)
                d.ExecNonQuery("sptApprovalStepReject")
                ApprovalMoveStatus = MoveStatus.Cancelled
            Else
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", ApprovalStepKey)
                d.AddParameter("@UserKey", UserKey)
                d.AddParameter("@Comments", Comments)
                d.AddParameter("@DateCompleted", Now().ToShortDateString)
                d.ExecNonQuery("sptApprovalStepUserApprove")

                ' Load the users for the step
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", ApprovalStepKey)
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")


                Dim lAction As Short = CurrentStep.Item("Action")
                Dim sSubject As String = CurrentStep.Item("Subject")
                ' if this is only html or the current step has routing on for the step..
                ' then get the next step.
                If lAction <> 3 Then
                    If u.OverrideBlank(CurrentStep.Item("EnableRouting"), 0) = 1 Then
                        ' With routing, approvers act one at a time in DisplayOrder; this finds
                        ' the row of the user who just approved.
                        Users.RowFilter = "AssignedUserKey = " & UserKey

                        If Users.Count = 0 Then
                            u.ErrorAdd("The assigned user was not found on this step")
                        Else
                            CurrentUser = Users(0)
                            ' Example: the acting user has DisplayOrder 2 and the step has users 1
                            ' to 4, so the filter leaves 3 and 4 and Users(0) is user 3. This
                            ' assumes rows come back ordered by DisplayOrder, since no Sort is
                            ' set.
                            Users.RowFilter = "DisplayOrder > " & CurrentUser("DisplayOrder")

                            If Users.Count = 0 Then
                                SetupNextStep(s, r)
                            Else
                                ' Setup the next step.
                                NextUser = Users(0)

                                d.RemoveParameters()
                                d.AddParameter("@ApprovalStepKey", ApprovalStepKey)
                                d.AddParameter("@UserKey", CurrentUser.Item("AssignedUserKey"))
                                d.AddParameter("@NextUserKey", NextUser.Item("AssignedUserKey"))
                                d.AddParameter("@Comments", Comments)
                                d.AddParameter("@DateActivated", Now().ToUniversalTime)
                                ' Example: DaysToApprove 5 gives a due date five days from today's
                                ' local date, as a short date string; blank counts as 0.
                                d.AddParameter("@DueDate", Now().AddDays(u.OverrideBlank(CurrentStep.Item("DaysToApprove"), 0)).ToShortDateString)
                                d.ExecNonQuery("sptApprovalStepUserSetNext")
                                ' SameStep must be set before NotifyUsers so only NextUser is
                                ' mailed.
                                ApprovalMoveStatus = MoveStatus.SameStep
                                ' Without r the instance's own company key is used.
                                NotifyUsers(CurrentStep.Item("Action"), If(r Is Nothing, Me.companyKey, r.CompanyKey), UserKey)
                            End If
                        End If

                    Else
                        If u.OverrideBlank(CurrentStep.Item("AllApprove"), 0) = 1 Then
                            ' We only move to the next step if everybody has approved
                            Users.RowFilter = "CompletedUser = 0"

                            If Users.Count = 0 Then
                                SetupNextStep(s, r)
                            End If


                        Else

                            SetupNextStep(s, r)

                        End If
                    End If
                Else
                    SetupNextStep(s, r)
                End If
            End If

            ' Return status.
            If u.ErrorCount = 0 Then
                Return ApprovalMoveStatus
            Else
                ApprovalMoveStatus = MoveStatus.Cancelled
                Return ApprovalMoveStatus
            End If


        Catch ex As Exception

            u.ErrorAdd(ex.Message)
            ApprovalMoveStatus = MoveStatus.Cancelled
            Return ApprovalMoveStatus

        End Try

    End Function

    '**************************************************************************
    ' PROCEDURE: Notify Current Users (for informational purposes only)
    ' PURPOSE: This sends a notification to everybody that should be informed
    '          about the record.
    ' PARAMETERS:   Entity - Entity to send approvals for (e.g. Invoice)
    '               EntityKey - Key of the Entity.
    '               s - DB session
    ' RETURNS: Boolean
    '**************************************************************************
    Public Function NotifyCurrentUsers(ByVal Entity As String, _
                                    ByVal EntityKey As Long, _
                                    ByVal s As DBSession, _
                                    Optional ByVal r As Rights = Nothing, _
                                    Optional ByVal requestedBy As String = "") As Boolean
        ' Load the rights by reference
        Dim sSysEmail As String = String.Empty
        Dim sEmail As String = String.Empty

        If Not IsNothing(r) Then
            sSysEmail = u.OverrideNull(r.Pref("SystemEmail"), "system@notify.example")
            sEmail = r.Email
            Me.userKey = r.user.Item("UserKey")
            Me.companyKey = r.CompanyKey
        Else
            sSysEmail = u.OverrideNull(s.SystemEmail("system@notify.example"), "system@notify.example")
            sEmail = s.UserEmail
        End If

        ' The sender is the user's own email unless it is blank, then the system email.
        msFromEmail = u.OverrideBlank(sEmail, sSysEmail)

        'load the all users
        msEntity = Entity
        mlEntityKey = EntityKey
        AllUsers = New DataView

        ' Cancel must be called on this same instance first for this branch and the one below to
        ' run.
        If ApprovalMoveStatus = MoveStatus.Cancelled And Entity = "ProjectRequest" Then
            ' The columns are aliased to Email, DateActivated and UserName because NotifyUsers
            ' reads Email and filters AllUsers on "DateActivated IS Not NULL" in the cancelled
            ' branch.
            Dim strSQL As String = "SELECT NotifyEmail AS Email, DateAdded AS DateActivated, RequestedBy AS UserName FROM tRequest (nolock) "
            ' r.CompanyKey is read here, so r must be supplied when a ProjectRequest is cancelled;
            ' otherwise this throws to the caller.
            strSQL += " WHERE NotifyEmail IS NOT NULL AND RequestKey = " & EntityKey.ToString & " AND CompanyKey = " & r.CompanyKey.ToString
            AllUsers = d.ExecuteDataView(CommandType.Text, strSQL)
            NotifyUsers(-1, Me.companyKey, Me.userKey)
        End If

        ' Get the Current Step
        d.RemoveParameters()
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        Steps = d.ExecuteDataView("sptApprovalStepGetActive")

        If d.Populated Then
            ' The step with ActiveStep = 1 is current, as in GetCurrentStep; the first row only
            ' when none is marked.
            Steps.RowFilter = "ActiveStep = 1"
            If Steps.Count = 0 Then Steps.RowFilter = ""
            CurrentStep = Steps(0).Row
            Steps.RowFilter = ""

            ' If it's cancelled then notify everybody who was involved.
            If ApprovalMoveStatus = MoveStatus.Cancelled Then
                ' This replaces the request list built above, which has already been notified,
                ' with the users of every active step.
                AllUsers = New DataView
                For Each Current In Steps
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", Current("ApprovalStepKey"))
                    Users = d.ExecuteDataView("sptApprovalStepUserGetList")
                    If d.Populated Then
                        If AllUsers.Table Is Nothing Then
                            AllUsers.Table = Users.Table.Copy
                        Else
                            ' DataTable.Merge appends rows when the table has no primary key, so a
                            ' user on several steps can appear more than once and be mailed once
                            ' per row.
                            AllUsers.Table.Merge(Users.Table)
                        End If
                    End If
                Next

            Else
                ' Get the users for the current step.
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", CurrentStep.Item("ApprovalStepKey"))
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")

            End If

            If Not r Is Nothing AndAlso r.hasCustomization("CynoDorPRSubject") Then
                NotifyUsers(CurrentStep.Item("Action"), Me.companyKey, Me.userKey, , requestedBy)
            Else
                NotifyUsers(CurrentStep.Item("Action"), Me.companyKey, Me.userKey)
            End If

            Return True
        Else
            Return False

        End If

    End Function

    '**************************************************************************
    ' PROCEDURE: NotifyUsers
    ' PURPOSE: This sends notifications to the users on the step.
    ' NOTE: Steps, CurrentStep
    ' PARAMETERS: MoveType indicates if we are notifying users on the same step, a new step, or no step
    '             vList is used for indicating which order we want to send emails out (next users would be the prior)
    ' RETURNS: Nothing
    '**************************************************************************
    Private Sub NotifyUsers(ByVal Action As Short, ByVal CompanyKey As Long, ByVal UserKey As Long, Optional ByVal vList As DataView = Nothing, Optional ByVal requestedBy As String = "")
        Try
            Dim Rs As EmailV2

            Rs = New EmailV2(CompanyKey, UserKey)
            ' Rights are loaded for UserKey, so the sender address, client-login check and
            ' customization come from that user, not from the caller's rights.
            Dim r As New Rights(UserKey, True)

            Dim sInstruct As String = ""
            Dim bSendAll As Boolean = True
            Dim sSysEmail As String = String.Empty
            Dim sFeedbackEmail As String = String.Empty

            sSysEmail = u.OverrideNull(r.Pref("SystemEmail"), "system@notify.example")
            sFeedbackEmail = r.Email

            ' CompanyKey is overwritten after it has been passed to EmailV2, so the email uses the
            ' passed key while the in-app notices below use the one derived from the user.
            If r.ClientLogin Then
                CompanyKey = r.user.Item("OwnerCompanyKey")
            Else
                CompanyKey = u.OverrideNull(r.user.Item("CompanyKey"), u.OverrideNull(r.user.Item("OwnerCompanyKey"), 0))
            End If

            Dim Current As DataRowView
            Dim Email As New ASObject

            With Rs

                If vList Is Nothing Then

                    ' If the cancelled then all the users get notified of what happened.
                    If ApprovalMoveStatus = MoveStatus.Cancelled Then

                        ' Add the users to the list.  (filter out the disabled/inactive users)
                        AllUsers.RowFilter = "DateActivated IS Not NULL "
                        ' Cancelled notices use the notify message, no Email action flag and no
                        ' in-app notices.
                        bSendAll = False
                        For Each Current In AllUsers
                            .addTo(u.OverrideNull(Current.Item("Email")))
                        Next


                    ElseIf ApprovalMoveStatus = MoveStatus.SameStep Then
                        .addTo(u.OverrideNull(NextUser.Item("Email")))

                    ElseIf ApprovalMoveStatus = MoveStatus.NewStep Then
                        ' Set the Instructions
                        sInstruct = u.OverrideNull(NextStep.Item("Instructions"))

                        ' Now add the users to the list.
                        If NextStep.Item("Action") = 3 Then
                            ' Action 3 steps mail every listed user; other steps mail only rows
                            ' with ActiveUser = 1.
                            bSendAll = False
                            NextUsers.RowFilter = ""
                            For Each Current In NextUsers
                                .addTo(u.OverrideNull(Current.Item("Email")))
                            Next

                        Else
                            NextUsers.RowFilter = "ActiveUser = 1"
                            For Each Current In NextUsers
                                .addTo(u.OverrideNull(Current.Item("Email")))
                            Next

                        End If

                    ElseIf ApprovalMoveStatus = MoveStatus.Restart Then
                        ' Set the Instructions
                        sInstruct = u.OverrideNull(CurrentStep.Item("Instructions"))

                        ' Now add the users to the list.
                        If CurrentStep.Item("Action") = 3 Then
                            bSendAll = False
                            Users.RowFilter = ""
                            For Each Current In Users
                                .addTo(u.OverrideNull(Current.Item("Email")))
                            Next

                        Else
                            Users.RowFilter = "ActiveUser = 1"
                            For Each Current In Users
                                .addTo(u.OverrideNull(Current.Item("Email")))
                            Next

                        End If

                    End If

                Else
                    For Each Current In NextUsers
                        .addTo(u.OverrideNull(Current.Item("Email")))
                    Next
                End If


            End With

            Dim drv As DataRowView

            ' In-app notices are only raised for ProjectRequest approval requests, not for
            ' cancelled or Action 3 notices.
            If msEntity = "ProjectRequest" AndAlso bSendAll Then
                If ApprovalMoveStatus = MoveStatus.SameStep AndAlso Not NextUser Is Nothing Then
                    u.notificationApprovalAvailable(CompanyKey, UserKey, Utilities.NotificationType.ProjectRequestApprovalAvail, mlEntityKey, u.OverrideBlank(NextUser.Item("AssignedUserKey"), 0))
                Else
                    Dim tempView As DataView = Nothing

                    ' Restart reads the current step's users; NewStep reads the next step's.
                    If ApprovalMoveStatus = MoveStatus.Restart Then
                        tempView = Users
                    Else
                        tempView = NextUsers
                    End If

                    If Not tempView Is Nothing Then
                        For Each drv In tempView
                            u.notificationApprovalAvailable(CompanyKey, UserKey, Utilities.NotificationType.ProjectRequestApprovalAvail, mlEntityKey, u.OverrideBlank(drv.Item("AssignedUserKey"), 0))
                        Next
                    End If
                End If
            End If

            If bSendAll Then

                If msApprovalMessage.Length > 0 Then
                    If sInstruct.Length > 0 Then
                        ' Example: message "Please review" and instructions "Check budget" give
                        ' "Please review<BR><BR>Check budget".
                        sInstruct = msApprovalMessage & "<BR><BR>" & sInstruct
                    Else
                        sInstruct = msApprovalMessage
                    End If
                End If
                Email.Item("action") = 1

            Else
                If msNotifyMessage.Length > 0 Then
                    If sInstruct.Length > 0 Then
                        sInstruct = msNotifyMessage & "<BR><BR>" & sInstruct
                    Else
                        ' Comments here is the class property, not Approve's parameter of the same
                        ' name, and it is only appended when the step has no instructions.
                        sInstruct = msNotifyMessage & "<br> Comments: " & Comments
                    End If
                End If

            End If


            Select Case msEntity

                Case "ProjectRequest"

                    With Rs
                        If bSendAll Then

                            If msApprovalMessage.Length > 0 Then

                                ' A custom subject wins over the built one; without a message this
                                ' block keeps the subject passed to Approve.
                                If msCustomEmailSubject.Length > 0 Then
                                    msSubject = msCustomEmailSubject
                                Else
                                    msSubject = .localizeSubject("|36821|A project request (|", GALTEVIO.Framework.EmailV2.EmailType.EmailRequest) & msProjectDispName & ") " & msSubjectSuffix
                                End If

                            End If

                            'send after the approval or rejection SUBJECT
                        Else

                            If msNotifyMessage.Length > 0 Then

                                If msCustomEmailSubject.Length > 0 Then
                                    msSubject = msCustomEmailSubject
                                Else
                                    msSubject = .localizeSubject("|36821|A project request (|", GALTEVIO.Framework.EmailV2.EmailType.EmailRequest) & msProjectDispName & ") " & msSubjectNotifySuffix
                                End If

                            End If

                        End If

                    End With

                Case Else

            End Select

            Dim sToEmail As String = ""

            'Support a specific UserKey to change Email Subject
            Dim lFenvotraUserKey As Long = 192832 'hardcoded for Fenvotra User in Production

            ' Only with this customization, and only for the user key looked up here, is
            ' requestedBy appended to the subject.
            If r.hasCustomization("CynoDorPRSubject") Then
                lFenvotraUserKey = u.OverrideBlank(d.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser (NOLOCK) WHERE UserID = 'fenvotra'"), 0)
                If UserKey = lFenvotraUserKey Then
                    msSubject += " (" & requestedBy & ")"
                End If
            End If

            ' Mail failures are swallowed here, and the outer Catch swallows everything else, so a
            ' notification error never changes the status returned by Approve.
            Try
                With Rs
                    Email.Item("message") = sInstruct

                    ' Mail is only sent when processEmailPage returns more than 0.
                    If .processEmailPage(EmailV2.EmailType.ApprovalRequest, mlEntityKey, Nothing, False, Email) > 0 Then
                        .subject = msSubject
                        .from = u.OverrideBlank(sFeedbackEmail, sSysEmail)
                        .sendMail("approvals")

                    End If
                End With
            Catch ex As Exception
                'nothing here
            End Try

        Catch ex As Exception

        End Try
    End Sub


    '**************************************************************************
    ' PROCEDURE: SetupNextStep
    ' PURPOSE: This sends notifications to the users on the step.
    ' NOTE: Steps, CurrentStep
    ' PARAMETERS: None
    ' RETURNS: Nothing
    '**************************************************************************
    Public Sub SetupNextStep(ByVal s As DBSession, Optional ByVal r As Rights = Nothing)
        Dim lStepKey As Long

        If Not IsNothing(r) Then
            Me.userKey = r.user.Item("UserKey")
            Me.companyKey = r.CompanyKey
        End If

        lStepKey = CurrentStep.Item("ApprovalStepKey")

        u.logDebug("Current Key " & lStepKey)
        u.logDebug("Steps:")
        Dim Current As DataRowView

        For Each Current In Steps
            u.logDebug(Current.Item("Subject") & " \ " & Current.Item("DisplayOrder") & " \ " & Current.Item("ApprovalStepKey"))
        Next


        ' Steps(0) after this filter is taken as the next step, which assumes the rows are ordered
        ' by DisplayOrder.
        Steps.RowFilter = "DisplayOrder > " & CurrentStep.Item("DisplayOrder")
        u.logDebug(Steps.RowFilter)


        ' With no later step the current one is marked complete and ApprovalMoveStatus is set
        ' to Complete.
        If Steps.Count = 0 Then

            ' No more steps. Then the whole thing is complete.
            u.logDebug("No More Steps - Marking Complete: " & lStepKey)
            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", lStepKey)
            d.ExecNonQuery("sptApprovalStepMarkCompleted")
            ApprovalMoveStatus = MoveStatus.Complete

        Else
            u.logDebug("Current Step: " & CurrentStep.Item("Subject") & " \ " & CurrentStep.Item("DisplayOrder") & " \ " & CurrentStep.Item("Action") & " \ " & CurrentStep.Item("ApprovalStepKey"))
            ' Mark the current step as done
            If CurrentStep.Item("Action") = 3 Then
                u.logDebug("Notify Only - Marking Complete: " & lStepKey)
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", lStepKey)
                d.ExecNonQuery("sptApprovalStepMarkCompleted")
            End If

            ' setup the next step.
            NextStep = Steps(0).Row
            u.logDebug("Next Step: " & NextStep.Item("Subject") & " \ " & NextStep.Item("DisplayOrder") & " \ " & NextStep.Item("Action") & " \ " & NextStep.Item("ApprovalStepKey"))

            ' A custom subject is cleared before notifying an Action 3 step, so that mail gets the
            ' default subject.
            If NextStep.Item("Action") = 3 Then
                If u.OverrideBlank(CustomEmailSubject).Length > 0 Then
                    CustomEmailSubject = ""
                End If
            End If

            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", lStepKey)
            d.AddParameter("@NextApprovalStepKey", NextStep.Item("ApprovalStepKey"))
            d.AddParameter("@DateActivated", Now().ToUniversalTime)
            ' Example: DaysToApprove 3 gives a due date three days after the current UTC time,
            ' time of day included; blank counts as 0.
            d.AddParameter("@DueDate", Now().ToUniversalTime.AddDays(u.OverrideNull(NextStep.Item("DaysToApprove"), 0)).ToString)
            d.ExecNonQuery("sptApprovalStepSetupNextStep")
            ' NewStep must be set before NotifyUsers so it mails NextUsers and uses NextStep's
            ' instructions.
            ApprovalMoveStatus = MoveStatus.NewStep

            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", NextStep.Item("ApprovalStepKey"))
            NextUsers = d.ExecuteDataView("sptApprovalStepUserGetList")
            NotifyUsers(NextStep.Item("Action"), Me.companyKey, Me.userKey)

            ' A step with Action 3 never waits for anyone: it becomes current and this recursion
            ' advances again, so a run of such steps is notified and completed in one call. It
            ' stops at the first other step or, after the last step, marks that step complete.
            Select Case CShort(NextStep.Item("Action"))
                Case 3
                    u.logDebug("Setting Current to Next for Another Notify")
                    CurrentStep = NextStep
                    Users = NextUsers
                    SetupNextStep(s, r)

            End Select
        End If

    End Sub

    '**************************************************************************
    ' PROCEDURE: ProcessComplete
    ' PURPOSE: This returns if process has been marked as complete
    ' PARAMETERS: Entity - Entity to check
    '             EntityKey - Key of Entity
    ' RETURNS: Boolean
    '**************************************************************************
    Public Function ProcessComplete(ByVal Entity As String, ByVal EntityKey As Long) As Boolean
        ' Get the Current Step
        d.RemoveParameters()
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        d.ExecNonQuery("sptApprovalStepCompleteStatus")
        Return u.DBBool(d.ReturnValue)
    End Function
    '**************************************************************************
    ' PROCEDURE: Delete
    ' PURPOSE: This deletes the approvals and test data for a record
    ' PARAMETERS: Entity - Entity to delete from
    '             EntityKey - Key of the Entity to delete.
    ' RETURNS: None
    '**************************************************************************
    Public Sub Delete(ByVal Entity As String, ByVal EntityKey As String)
        d.RemoveParameters()
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        d.ExecNonQuery("sptApprovalStepDeleteAll")

    End Sub

    '**************************************************************************
    ' PROCEDURE: Cancel
    ' PURPOSE: This marks the steps as cancelled (but does not delete)
    ' PARAMETERS: Entity - Entity to delete from
    '             EntityKey - Key of the Entity to delete.
    ' RETURNS: None
    '**************************************************************************
    Public Sub Cancel(ByVal Entity As String, ByVal EntityKey As String)
        d.RemoveParameters()
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        d.ExecNonQuery("sptApprovalStepCancelAll")
        ' Setting Cancelled here makes a later NotifyCurrentUsers on this instance notify everyone
        ' involved.
        ApprovalMoveStatus = MoveStatus.Cancelled

    End Sub


    '**************************************************************************
    ' PROCEDURE: GetCurrentStep
    ' PURPOSE: This loads the current step for the entity
    ' PARAMETERS: Entity - Entity to delete from
    '             EntityKey - Key of the Entity to delete.
    ' RETURNS: None
    '**************************************************************************
    Public Function GetCurrentStep(ByVal Entity As String, ByVal EntityKey As Long) As Boolean
        ' Get the Current Step
        d.RemoveParameters()
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        Steps = d.ExecuteDataView("sptApprovalStepGetActive")

        If d.Populated Then

            ' Only rows with ActiveStep = 1 count as current; False when none is active.
            Steps.RowFilter = "ActiveStep = 1"
            If Steps.Count = 0 Then
                Return False

            Else
                CurrentStep = Steps(0).Row

                ' Get the users for the current step.
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", CurrentStep.Item("ApprovalStepKey"))
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")

                Return True
            End If
        Else
            Return False

        End If

    End Function

End Class
End Namespace
