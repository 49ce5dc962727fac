Imports GALTEVIO.Framework

Imports System.Web

Namespace Common


    ''' <summary>
    ''' Drives one entity's approval steps through stored procedures and mails the people on them.
    ''' The public views and rows hold the state of the last call, so one instance should follow one
    ''' entity at a time.
    ''' </summary>
    Public Class ApprovalProcess

        ''' <summary>
        ''' One data-access object is shared by every call here. Each call clears its parameters
        ''' first so values from the previous procedure are not sent again.
        ''' </summary>
        Private d As New DAL

        Public Users As DataView
        Public AllUsers As DataView
        Public NextUsers As DataView
        Public Steps As DataView

        Public CurrentUser As DataRowView
        Public NextUser As DataRowView
        Public CurrentStep As DataRow
        Public NextStep As DataRow

        Public ApprovalMoveStatus As MoveStatus
        Private mbFromRoot As Boolean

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

        Private msSubject As String
        Private msBody As String
        Private msFromEmail As String
        Private msApprovalMessage As String = ""
        Private msNotifyMessage As String = ""
        Private msProjectDispName As String = ""
        Private msSubjectSuffix As String = ""
        Private msSubjectNotifySuffix As String = ""
        Private msCustomEmailSubject As String = ""

        Private msEntity As String
        Private mlEntityKey As Long
        Private miCurrentAction As Short

        Private msEmailDirectory As String
        Private msEmailPage As String

        Private moS As DBSession

        Private u As New Utilities

        ''' <summary>
        ''' This is passed to GetBodyFromPage when the email body page is fetched.
        ''' </summary>
        Public Property FromRoot As Boolean
            Get
                Return mbFromRoot
            End Get
            Set(value As Boolean)
                mbFromRoot = value
            End Set
        End Property

        Public Property ApprovalMessage As String
            Get
                Return msApprovalMessage
            End Get
            Set(value As String)
                msApprovalMessage = value
            End Set
        End Property

        Public Property NotifyMessage As String
            Get
                Return msNotifyMessage
            End Get
            Set(value As String)
                msNotifyMessage = value
            End Set
        End Property

        Public Property ProjDisplayName As String
            Get
                Return msProjectDispName
            End Get
            Set(value As String)
                msProjectDispName = value
            End Set
        End Property

        Public Property SubjectSuffix As String
            Get
                Return msSubjectSuffix
            End Get
            Set(value As String)
                msSubjectSuffix = value
            End Set
        End Property

        Public Property SubjectNotifySuffix As String
            Get
                Return msSubjectNotifySuffix
            End Get
            Set(value As String)
                msSubjectNotifySuffix = value
            End Set
        End Property

        Public Property CustomEmailSubject As String
            Get
                Return msCustomEmailSubject
            End Get
            Set(value As String)
                msCustomEmailSubject = value
            End Set
        End Property

        Public ReadOnly Property ErrorCount As Long
            Get
                Return u.ErrorCount
            End Get
        End Property

        Public ReadOnly Property Errors As String
            Get
                Return u.ErrorGetHTML(False)
            End Get
        End Property

        Public Sub Delete(Entity As String, EntityKey As String)
            'remove all steps
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            d.ExecNonQuery("sptApprovalStepDeleteAll")
        End Sub

        ''' <summary>
        ''' Only the status is set here. Calling NotifyCurrentUsers afterwards sends the
        ''' cancellation notice.
        ''' </summary>
        Public Sub Cancel(Entity As String, EntityKey As String)
            'cancel all steps
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            d.ExecNonQuery("sptApprovalStepCancelAll")
            ApprovalMoveStatus = MoveStatus.Cancelled 'to fire off the cancellation notification
        End Sub

        ''' <summary>
        ''' Return Nothing converts to False for a Boolean, so an empty result reads as having no
        ''' definition.
        ''' </summary>
        Public Function HasApprovalDef(ByVal Entity As String, ByVal EntityKey As Long) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            Dim v As DataView = d.ExecuteDataView("sptApprovalStepDefGetList")

            If d.Populated() Then
                If v.Count > 0 Then
                    'has approvals def
                    v = Nothing
                    Return True
                Else
                    'no approvals def
                    v = Nothing
                    Return False
                End If
            Else
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the step with ActiveStep = 1 and its users. It returns False when the process has
        ''' steps but none is active.
        ''' </summary>
        Public Function GetCurrentStep(ByVal Entity As String, ByVal EntityKey As Long) As Boolean

            'open steps
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            Steps = d.ExecuteDataView("sptApprovalStepGetActive")

            If d.Populated Then
                'active step
                Steps.RowFilter = "ActiveStep = 1"
                If Steps.Count = 0 Then
                    'no approval step was found, process has a definition, but not key objects are present
                    Return False
                Else
                    'current step is what we're waitin for
                    CurrentStep = Steps(0).Row()

                    'users for the current step
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", CurrentStep.Item("ApprovalStepKey"), 0, 0)
                    Users = d.ExecuteDataView("sptApprovalStepUserGetList")

                    Return True
                End If
            Else
                'shouldn't happen
                Return False
            End If
        End Function

        Public Function ProcessComplete(ByVal Entity As String, ByVal EntityKey As Long) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            d.ExecNonQuery("sptApprovalStepCompleteStatus")
            ' The procedure's return value is read as the completion flag.
            Return u.DBBool(d.ReturnValue)
        End Function

        Public Function SendForApprovalFromDef(ByVal DefEntity As String, ByVal DefEntityKey As Long, ByVal Entity As String, ByVal EntityKey As String, ByVal sessionUserKey As Long) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@DefEntity", DefEntity, 0, 0)
            d.AddParameter("@DefEntityKey", DefEntityKey, 0, 0)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            d.AddParameter("@UserKey", sessionUserKey, 0, 0)
            d.ExecNonQuery("sptApprovalStepCreateFromDef")

            msEntity = Entity
            ' EntityKey is a string converted implicitly into a Long, so a non-numeric key throws
            ' here.
            mlEntityKey = EntityKey

            ' The procedure's return value is the key of the first step it created, and every
            ' later lookup in this method depends on it.
            Dim lApprovalStepKey As Long = d.ReturnValue

            'steps list
            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepKey", lApprovalStepKey, 0, 0)
            Steps = d.ExecuteDataView("sptApprovalStepGetList")

            ' The status is set to Restart before the result is checked, so it is Restart even
            ' when no rows come back.
            ApprovalMoveStatus = MoveStatus.Restart
            If d.Populated Then
                Steps.RowFilter = "ApprovalStepKey = " & CStr(lApprovalStepKey)
                If Steps.Count > 0 Then
                    'setting up the first step is done at the app level in the workflow app
                    CurrentStep = Steps(0).Row()

                    'setting up the initial step is done wortk half in the database, need to setup the users assigned to the action
                    'not done here, done at the entitites process
                    Users = d.ExecuteDataView("sptApprovalStepUserGetList")
                End If

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Rebuilds the steps through sptApprovalStepInit and then loads the first step and its
        ''' users in the same way as SendForApprovalFromDef.
        ''' </summary>
        Public Function ResendForApproval(ByVal Entity As String, ByVal EntityKey As String) As Boolean
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            d.ExecNonQuery("sptApprovalStepInit")

            Dim lApprovalStepKey As Long = d.ReturnValue

            'steps list
            d.RemoveParameters(False)
            d.AddParameter("@ApprovalStepKey", lApprovalStepKey, 0, 0)
            Steps = d.ExecuteDataView("sptApprovalStepGetList")

            ApprovalMoveStatus = MoveStatus.Restart
            If d.Populated Then
                Steps.RowFilter = "ApprovalStepKey = " & CStr(lApprovalStepKey)
                If Steps.Count > 0 Then
                    'setting up the first step is done at the app level in the workflow app
                    CurrentStep = Steps(0).Row()

                    'setting up the initial step is done wortk half in the database, need to setup the users assigned to the action
                    'not done here, done at the entitites process
                    Users = d.ExecuteDataView("sptApprovalStepUserGetList")
                End If

                Return True
            Else
                Return False
            End If
        End Function


        Public Function Approve(ByVal ApprovalStepKey As Long, ByVal UserKey As Long, ByVal Action As ActionType, ByVal Comments As String, ByVal Subject As String, s As DBSession) As MoveStatus
            msSubject = Subject
            ' NotifyUsers reads the company, user and email from moS, so it must be set before any
            ' path that sends mail.
            moS = s

            Try
                'open current step
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", ApprovalStepKey, 0, 0)
                Steps = d.ExecuteDataView("sptApprovalStepGetList")

                'current step is what we're waitin for
                Steps.RowFilter = "ApprovalStepKey = " & CStr(ApprovalStepKey)
                If Steps.Count = 0 Then
                    u.ErrorAdd("The current step was not found in the approval process")
                    ApprovalMoveStatus = MoveStatus.Cancelled
                    Return ApprovalMoveStatus
                End If
                CurrentStep = Steps(0).Row()

                msEntity = CurrentStep.Item("Entity")
                mlEntityKey = CurrentStep.Item("EntityKey")

                ' A rejection only writes the step and sends no mail. The method returns Cancelled.
                If Action = ActionType.Reject Then
                    'mark the step as rejected (declined)
                    'reject should only be marked on the actual step (not setup in multiple step routed processes)
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", ApprovalStepKey, 0, 0)
                    d.AddParameter("@UserKey", UserKey, 0, 0)
                    d.AddParameter("@Comments", Comments, 0, 0)
                    d.AddParameter("@DateCompleted", (Now).ToShortDateString(), 0, 0)
                    d.ExecNonQuery("sptApprovalStepReject")
                    ApprovalMoveStatus = MoveStatus.Cancelled

                Else

                    'if the order is assigned
                    'check to see if there are additional steps in the order then see if current assigned is final user

                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", ApprovalStepKey, 0, 0)
                    d.AddParameter("@UserKey", UserKey, 0, 0)
                    d.AddParameter("@Comments", Comments, 0, 0)
                    d.AddParameter("@DateCompleted", (Now).ToShortDateString(), 0, 0)
                    d.ExecNonQuery("sptApprovalStepUserApprove")

                    'get users for current step and make sure all are done
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", ApprovalStepKey, 0, 0)
                    Users = d.ExecuteDataView("sptApprovalStepUserGetList")

                    'if action <> notify only
                    'if all approve or if a user is assigned on the step, determine if the process is complete or not
                    Dim iAction As Short = CurrentStep.Item("Action")
                    Dim sSubject As String = CurrentStep.Item("Subject")

                    ' Action 3 is the notify-only step kind, as the comments here treat it.
                    ' Approving it just records when it was seen and moves on.
                    If iAction <> 3 Then
                        'there are assigned users on the step AND there is routing on the step
                        If CurrentStep.Item("EnableRouting") = 1 Then
                            'setup the next user as the current user is done with it
                            Users.RowFilter = "AssignedUserKey = " & CStr(UserKey)
                            ' The approving user must be assigned on a routed step. If not, the
                            ' error turns the result into Cancelled below, and nothing further is
                            ' written.
                            If Users.Count = 0 Then
                                u.ErrorAdd("The assigned user was not found on this step")
                            Else
                                CurrentUser = Users(0)

                                ' Users later in the routing order than the one who just approved
                                ' are kept. For example, with users at DisplayOrder 1, 2 and 3, an
                                ' approval by user 2 makes user 3 the next user, while an approval
                                ' by user 3 moves the process to the next step.
                                Users.RowFilter = "DisplayOrder > " & CurrentUser.Item("DisplayOrder")
                                If Users.Count = 0 Then
                                    'no more users, setup next step
                                    SetupNextStep(s)
                                Else
                                    'there is still a user on the step
                                    NextUser = Users(0)

                                    'move the status to the next establishing a user
                                    d.RemoveParameters(False)
                                    d.AddParameter("@ApprovalStepKey", ApprovalStepKey, 0, 0)
                                    d.AddParameter("@UserKey", CurrentUser.Item("AssignedUserKey"), 0, 0)
                                    d.AddParameter("@NextUserKey", NextUser.Item("AssignedUserKey"), 0, 0)
                                    d.AddParameter("@Comments", Comments, 0, 0)

                                    d.AddParameter("@DateActivated", (Now).ToShortDateString, 0, 0)

                                    Dim dDueDate As DateTime = Now
                                    dDueDate = dDueDate.AddDays(CurrentStep.Item("DaysToApprove"))
                                    d.AddParameter("@DueDate", dDueDate.ToShortDateString, 0, 0)

                                    d.ExecNonQuery("sptApprovalStepUserSetNext")

                                    'still on the same step
                                    ApprovalMoveStatus = MoveStatus.SameStep

                                    'send the notification
                                    NotifyUsers(CurrentStep.Item("Action"), s)

                                End If
                            End If

                        Else
                            'currently assigned to a user for completion, need to check if they are all done, once last one is done, then move on
                            If u.OverrideNull(CurrentStep.Item("AllApprove"), 0L) = 1 Then
                                Users.RowFilter = "CompletedUser = 0"
                                ' The step only advances once no user remains with CompletedUser =
                                ' 0. Until then the step stays open and no mail is sent.
                                If Users.Count = 0 Then
                                    'all users are done
                                    'setup next step
                                    SetupNextStep(s)
                                End If
                            Else
                                'only one user has to approve
                                'setup next step
                                SetupNextStep(s)
                            End If
                        End If
                    Else
                        'just a notify, approve for a notify is just a marker for when it was approved, could still be more notifies in the chain
                        'need to see if there are additional steps
                        'setup next step
                        SetupNextStep(s)
                    End If
                End If

                ' Any recorded error, including one from the routing branch, makes the result
                ' Cancelled, even though the database updates above have already run.
                If u.ErrorCount = 0 Then
                    Return ApprovalMoveStatus
                Else
                    ApprovalMoveStatus = MoveStatus.Cancelled
                    Return ApprovalMoveStatus
                End If

            Catch Ex As Exception
                u.ErrorAdd(Ex.Message)
                ApprovalMoveStatus = MoveStatus.Cancelled
                Return ApprovalMoveStatus
            End Try
        End Function

        ''' <summary>
        ''' Closes the current step and activates the next one by DisplayOrder. When the next step
        ''' is notify-only (Action 3), it mails that step's users, makes it current and calls itself
        ''' again. A chain of notify steps is therefore walked until a step that needs action is
        ''' activated or the process runs out of steps.
        ''' </summary>
        Public Sub SetupNextStep(s As DBSession)

            'mark the current step as complete
            Dim lStepKey As Long = CurrentStep.Item("ApprovalStepKey")

            'look for additional steps in the process, just complete the step if routing is not turned on
            u.logDebug("Current Key " & CStr(lStepKey))
            u.logDebug("Steps:")
            For Each rv As DataRowView In Steps
                u.logDebug(rv.Item("Subject") & " \ " & rv.Item("DisplayOrder") & " \ " & rv.Item("ApprovalStepKey"))
            Next

            ' RowFilter applies to the whole underlying table, not to the rows already filtered.
            ' So this replaces the single-row filter set in Approve, and each recursive call
            ' starts again from the new current step's DisplayOrder.
            Steps.RowFilter = "DisplayOrder > " & CurrentStep.Item("DisplayOrder")
            u.logDebug(Steps.RowFilter)

            ' On this branch the last step is marked completed, ApprovalMoveStatus is set to
            ' Complete, and no mail is sent.
            If Steps.Count = 0 Then
                'no more steps are in the process
                'setup current step (already complete) as complete on the process
                u.logDebug("No More Steps - Marking Complete: " & CStr(lStepKey))
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", lStepKey, 0, 0)
                d.ExecNonQuery("sptApprovalStepMarkCompleted")
                ApprovalMoveStatus = MoveStatus.Complete
            Else
                'set the current step as completed (just mark the date completed and other values) and establish the next step
                u.logDebug("Current Step: " & CurrentStep.Item("Subject") & " \ " & CurrentStep.Item("DisplayOrder") & " \ " & CurrentStep.Item("Action") & " \ " & CurrentStep.Item("ApprovalStepKey"))
                ' Only notify-only steps are marked completed here. For other steps,
                ' sptApprovalStepSetupNextStep moves the current step to a completed status
                ' itself.
                If CurrentStep.Item("Action") = 3 Then
                    'if notify only then just mark the current step as completed
                    u.logDebug("Notify Only - Marking Complete: " & CStr(lStepKey))
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", lStepKey, 0, 0)
                    d.ExecNonQuery("sptApprovalStepMarkCompleted")
                End If

                ' The first row in view order after the filter becomes the next step. For example,
                ' with steps at DisplayOrder 1, 2 and 3 and the current step at 1, the filter
                ' "DisplayOrder > 1" leaves steps 2 and 3, and step 2 is taken if that is how the
                ' rows come back.
                NextStep = Steps(0).Row()
                u.logDebug("Next Step: " & NextStep.Item("Subject") & " \ " & NextStep.Item("DisplayOrder") & " \ " & NextStep.Item("Action") & " \ " & NextStep.Item("ApprovalStepKey"))


                'setup the next step
                'moves the current step to a completed status then marks the next step as current
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", lStepKey, 0, 0)
                d.AddParameter("@NextApprovalStepKey", NextStep.Item("ApprovalStepKey"), 0, 0)

                d.AddParameter("@DateActivated", (Now).ToShortDateString, 0, 0)

                ' The due date counts from now. For example, DaysToApprove 5 on the 10th gives the
                ' 15th. It is sent as a short date string, so the time of day is dropped.
                Dim dDueDate As DateTime = Now
                dDueDate = dDueDate.AddDays(NextStep.Item("DaysToApprove"))
                d.AddParameter("@DueDate", dDueDate.ToShortDateString, 0, 0)

                d.ExecNonQuery("sptApprovalStepSetupNextStep")

                'mark as a new step to pull the new users
                ApprovalMoveStatus = MoveStatus.NewStep

                'get the new users at this step
                d.RemoveParameters(False)
                d.AddParameter("@ApprovalStepKey", NextStep.Item("ApprovalStepKey"), 0, 0)
                NextUsers = d.ExecuteDataView("sptApprovalStepUserGetList")

                'send a notification to the approver(s)
                NotifyUsers(NextStep.Item("Action"), s)

                'if the next step is just a notify list, we need to setup another step if there is one
                Select Case CShort(NextStep("Action"))
                    Case 3
                        u.logDebug("Setting Current to Next for Another Notify")

                        'notify (just notify again)
                        'just notify and skip this step, setup the next
                        CurrentStep = NextStep
                        ' Users and CurrentStep must point at the notify step before recursing,
                        ' because SetupNextStep reads CurrentStep for the key and DisplayOrder.
                        Users = NextUsers

                        SetupNextStep(s)

                End Select
            End If
        End Sub

        Public Function NotifyCurrentUsers(ByVal Entity As String, ByVal EntityKey As Long, s As DBSession) As Boolean
            msFromEmail = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail-host.example"))
            msEntity = Entity
            mlEntityKey = EntityKey
            moS = s

            'open the approvals
            'steps list
            d.RemoveParameters(False)
            d.AddParameter("@Entity", Entity, 0, 0)
            d.AddParameter("@EntityKey", EntityKey, 0, 0)
            Steps = d.ExecuteDataView("sptApprovalStepGetActive")

            If d.Populated Then
                'get the current step
                Steps.RowFilter = "ActiveStep = 1"
                If Steps.Count = 0 Then Steps.RowFilter = ""
                CurrentStep = Steps(0).Row
                Steps.RowFilter = ""

                ' Cancel sets the Cancelled status on this object, so calling it first makes this
                ' method gather the users of every active step instead of the current one.
                If ApprovalMoveStatus = MoveStatus.Cancelled Then
                    'a cancellation notice, get all users
                    AllUsers = New DataView

                    For Each row As Object In Steps
                        d.RemoveParameters(False)
                        d.AddParameter("@ApprovalStepKey", row("ApprovalStepKey"), 0, 0)
                        Users = d.ExecuteDataView("sptApprovalStepUserGetList")

                        If d.Populated Then
                            If AllUsers.Table Is Nothing Then
                                ' Users is replaced on each pass, so the first table is copied
                                ' before later tables are merged into it.
                                AllUsers.Table = Users.Table.Copy()
                            Else
                                AllUsers.Table.Merge(Users.Table)
                            End If
                        End If
                    Next

                Else
                    'active users for the current step
                    d.RemoveParameters(False)
                    d.AddParameter("@ApprovalStepKey", CurrentStep.Item("ApprovalStepKey"), 0, 0)
                    Users = d.ExecuteDataView("sptApprovalStepUserGetList")
                End If

                ' This runs with whatever ApprovalMoveStatus the object holds, which decides who
                ' receives the mail.
                NotifyUsers(CurrentStep.Item("Action"), s)
                Return True
            Else
                'no active step found
                Return False
            End If
        End Function

        ''' <summary>
        ''' Any failure while building or sending the mail is dropped here. It never reaches
        ''' ErrorCount or changes ApprovalMoveStatus.
        ''' </summary>
        Private Sub NotifyUsers(ByVal Action As Short, s As DBSession, Optional ByVal vList As DataView = Nothing)
            Try
                Dim smp As New SMTP(moS.CompanyKey, moS.UserKey)
                Dim DRV As DataRowView
                Dim sMessage As String = ""
                Dim bActionMessage As Boolean = True

                'if a list is passed then we are setting extra users to know about the approval process, they will not be able to approve
                If vList Is Nothing Then
                    ' Recipients depend on ApprovalMoveStatus. Cancelled mails everyone gathered
                    ' in AllUsers, SameStep mails only the next routed user, and NewStep and
                    ' Restart mail the whole step for notify-only steps but only users with
                    ' ActiveUser = 1 otherwise.
                    If ApprovalMoveStatus = MoveStatus.Cancelled Then
                        'send one email to all users knowing that the def was cancelled
                        AllUsers.RowFilter = ""
                        bActionMessage = False	'not an action message for a cancel notice

                        For Each DRV In AllUsers
                            smp.AddTo(u.OverrideNull(DRV.Item("Email")), "")
                        Next

                    ElseIf ApprovalMoveStatus = MoveStatus.SameStep Then
                        'send one email for all users in this step, only per user per step with multi-routing, if all then all at once
                        smp.AddTo(u.OverrideNull(NextUser.Item("Email")), "")

                    ElseIf ApprovalMoveStatus = MoveStatus.NewStep Then
                        'send one email for all users in this step
                        sMessage = u.OverrideNull(NextStep.Item("Instructions"))
                        If NextStep.Item("Action") = 3 Then
                            'notify only, send all users in the step
                            bActionMessage = False
                            NextUsers.RowFilter = ""
                            For Each DRV In NextUsers
                                smp.AddTo(u.OverrideNull(DRV.Item("Email")), "")
                            Next
                        Else
                            'send only to active users
                            NextUsers.RowFilter = "ActiveUser = 1"
                            For Each DRV In NextUsers
                                smp.AddTo(u.OverrideNull(DRV.Item("Email")), "")
                            Next
                        End If

                    ElseIf ApprovalMoveStatus = MoveStatus.Restart Then
                        'send one restart message
                        sMessage = u.OverrideNull(CurrentStep.Item("Instructions"))
                        If CurrentStep.Item("Action") = 3 Then
                            'notify only, send all users in the step
                            bActionMessage = False
                            Users.RowFilter = ""
                            For Each DRV In Users
                                smp.AddTo(u.OverrideNull(DRV.Item("Email")), "")
                            Next
                        Else
                            'send only to active users
                            Users.RowFilter = "ActiveUser = 1"
                            For Each DRV In Users
                                smp.AddTo(u.OverrideNull(DRV.Item("Email")), "")
                            Next
                        End If
                    End If
                Else
                    'list was passed, go through it
                    For Each DRV In NextUsers
                        smp.AddTo(u.OverrideNull(DRV.Item("Email")), "")
                    Next
                End If

                'check the type of approval process to determine the link
                'approve vs notify
                Dim sLink As String

                If bActionMessage Then
                    If msApprovalMessage.Length > 0 Then
                        If sMessage.Length > 0 Then
                            ' For example, an approval message "Please review" and step
                            ' instructions "Check budget" give "Please review<BR><BR>Check
                            ' budget".
                            sMessage = msApprovalMessage & "<BR><BR>" & sMessage
                        Else
                            sMessage = msApprovalMessage
                        End If
                    End If

                    ' The action suffix is added first because the entity case below prepends the
                    ' key parameters. For example, this gives
                    ' "CompanyKey=7&UserKey=12&RequestKey=345&Action=1".
                    sLink &= "&Action=1"
                Else
                    If msNotifyMessage.Length > 0 Then
                        If sMessage.Length > 0 Then
                            sMessage = msNotifyMessage & "<BR><BR>" & sMessage
                        Else
                            sMessage = msNotifyMessage
                        End If
                    End If
                End If


                Select Case msEntity
                    Case "ProjectRequest"
                        msEmailDirectory = "requests"
                        msEmailPage = "email_request.aspx"

                        ' Only ProjectRequest sets the email page and directory and builds the
                        ' link keys.
                        sLink = "CompanyKey=" & moS.CompanyKey & "&UserKey=" & moS.UserKey & "&RequestKey=" & mlEntityKey & sLink
                        'message body
                        If bActionMessage Then
                            If msCustomEmailSubject.Length > 0 Then
                                msSubject = msCustomEmailSubject
                            Else
                                msSubject = "A project request (" & msProjectDispName & ") " & msSubjectSuffix
                            End If
                        Else
                            ' Without a notify message, the subject stays whatever msSubject
                            ' already held, such as the Subject passed to Approve.
                            If msNotifyMessage.Length > 0 Then
                                If msCustomEmailSubject.Length > 0 Then
                                    msSubject = msCustomEmailSubject
                                Else
                                    msSubject = "A project request (" & msProjectDispName & ") " & msSubjectNotifySuffix
                                End If
                            End If
                        End If

                    Case Else

                End Select

                'build the message body
                If smp.GetBodyFromPage(moS.CompanyKey, msEmailDirectory, u.BuildLink(msEmailPage, sLink, False), mbFromRoot, True) Then

                    smp.Subject = msSubject
                    ' The page body is expected to contain the [MESSAGE] placeholder for the
                    ' combined message text.
                    smp.ReplaceText("[MESSAGE]", sMessage)
                    ' The sender is the session user's email, or the system address when that is
                    ' blank.
                    smp.From = u.OverrideBlank(moS.UserEmail, s.SystemEmail("system@mail-host.example"))
                    smp.SendMail("", "", 0)
                End If
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
