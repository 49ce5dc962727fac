Imports GALTEVIO.Framework.Utilities

Namespace Common
	''' <summary>
	''' One instance carries the state of one pass through an approval process: every public field
	''' is overwritten by the next call, so an instance should not be shared between unrelated
	''' entities running at the same time.
	''' </summary>
	Public Class ApprovalProcessV2

		''' <summary>
		''' The numeric values matter: Approve compares against these names, and the rejection
		''' procedure is always called with action 2, the same value Approve later looks for in each
		''' user's Action column to detect an earlier rejection. Approval is an alias of Approve
		''' with the same value 1, so either name reaches the approve branch.
		''' </summary>
		Public Enum ActionType
			Approve = 1
			Reject = 2
			Skip = 3
			Approval = Approve
		End Enum

		''' <summary>
		''' Outcome of a move, stored in ApprovalMoveStatus. Aliases share the value of the name
		''' they point to, for example Ok_Waiting and SameStep are both 1, so code comparing against
		''' either name cannot tell them apart. Within this class only SameStep, NewStep, Complete,
		''' Cancelled, Reject and SameStep_Paused are ever assigned; a new instance starts at 0,
		''' which is NOTSET.
		''' </summary>
		Public Enum MoveStatus
			SameStep = 1
			NewStep = 2
			Complete = 3
			Cancelled = 4
			Restart = 5
			Reject = 6
			SameStep_Paused = 7
			' Names WJAPP's review rounds, requests and change orders compare against.
			Rejected = Reject
			Cancel = Cancelled
			Completed = Complete
			FullyComplete = Complete
			' Further statuses WJAPP's requests, review rounds, change orders and approval queue compare against.
			' NewStepPending and NextStep are the request handlers' names for NewStep ("send" to the new step's approvers).
			SentForAprovalNotComplete = 8
			NewStepPending = NewStep
			NewStepNextSibling = 10
			NextStepAll = 11
			NextStep = NewStep
			SkipNextStep = 13
			NoNextStep = 14
			NonApprover = 15
			NewStepNotifyOnly = 16
			SkipStep = 17
			Open = 18
			Moved = 19
			AlreadyApproved = 20
			NoAction = 21
			Changed = 22
			passThrough = 23
			goFwdToLastStepNoApp = 24
			Settings = 25
			' Names WJAPP's approval queue (Modules.Common) compares Approve's result against: NOTSET is an unset status (0).
			NOTSET = 0
			Ok_Complete = Complete
			Ok_Waiting = SameStep
			New_Step = NewStep
			Ok_Rejected = Reject
			Ok_Ready = 26
			New_Step_StatusChanged = 27
		End Enum

		''' <summary>
		''' Returned as an Int32 by NotifyApprovers; NoApprovers means the mail went out but the
		''' step held in NextStep has no user rows.
		''' </summary>
		Public Enum NotifyStatus
			NoErrors = 0
			NoApprovers = 1
		End Enum

		''' <summary>
		''' Message-type keys passed as messageType to the mail methods. SendMail and
		''' NotifyNotifyUsers pick an email page from them (invite, comment, send, sendNotify and,
		''' for project requests, approve get their own branches; any other key falls to the default
		''' page) and copy the key into the link's MessageType parameter.
		''' </summary>
		Public Const MESSAGETYPE_CANCEL As String = "cancel"
		Public Const MESSAGETYPE_APPROVE As String = "approve"
		Public Const MESSAGETYPE_REJECT As String = "reject"
		Public Const MESSAGETYPE_COMPLETE As String = "complete"
		Public Const MESSAGETYPE_NEW_STEP As String = "newStep"
    Public Const MESSAGETYPE_SEND As String = "send"
    Public Const MESSAGETYPE_SEND_NOTIFY As String = "sendNotify"
    Public Const MESSAGETYPE_INVITE As String = "invite"
		Public Const MESSAGETYPE_COMMENT As String = "comment"
		Public Const MESSAGETYPE_CONFIRMATION As String = "confirmation"
		Public Const MESSAGETYPE_Start_Rejection As String = "startRejection"
		Public Const MESSAGETYPE_End_Rejection As String = "endRejection"
		Public Const MESSAGETYPE_Start_Notification As String = "startNotification"
		Public Const MESSAGETYPE_End_Notification As String = "endNotification"
		Public Const MESSAGETYPE_Start_Individual_Notification As String = "startIndividualNotification"
		Public Const MESSAGETYPE_End_Individual_Notification As String = "endIndividualNotification"
		Public Const MESSAGETYPE_Start_Setting_Rection As String = "startSettingRejection"
		Public Const MESSAGETYPE_End_Setting_Rection As String = "endSettingRejection"

		Protected d As New DAL
        ''' <summary>
        ''' Collects errors and debug output. ErrorCount and Errors read from it, and Approve
        ''' returns Cancelled whenever its count is above zero; nothing in this class clears it, so
        ''' errors recorded by an earlier call on the same instance also make a later Approve report
        ''' Cancelled.
        ''' </summary>
        Protected u As New Utilities
		''' <summary>
		''' User rows of the current step from sptApprovalStepUserGetList. Methods set RowFilter on
		''' this view repeatedly and leave the last filter in place, so a caller reading Users after
		''' Approve or setEntityPosition sees only the rows of that final filter.
		''' </summary>
		Public Users As DataView
		''' <summary>
		''' Notify-only users of the current step. NotifyNotifyUsers iterates this view, so it must
		''' first be loaded by GetCurrentStep, LoadNotifyUsers or one of the auto-advance branches.
		''' </summary>
		Public NotifyList As DataView
    ''' <summary>
    ''' Set by NotifyApprovers to the map it mailed from: assigned user key to a comma-separated
    ''' list of entity keys.
    ''' </summary>
    Public NotifierSendList As Hashtable
		Public NextUsers As DataView
        ''' <summary>
        ''' Step rows loaded either as the active steps (GetCurrentStep) or as the whole process
        ''' list (Approve). SetupNextStep finds the next step by filtering this view on
        ''' DisplayOrder, so it only sees steps that the last loading query returned.
        ''' </summary>
        Public Steps As DataView
        ''' <summary>
        ''' CurrentUser and NextUser are the user rows involved in the last routed hand-off;
        ''' CurrentStep is the step being acted on and NextStep is the step SetupNextStep activated
        ''' last.
        ''' </summary>
        Public CurrentUser As DataRowView
        Public NextUser As DataRowView
        Public CurrentStep As DataRow
        Public NextStep As DataRow
        ''' <summary>
        ''' Comma-separated user names, rebuilt by NotifyApprovers for review rounds and added to
        ''' each round email link as the userNames parameter.
        ''' </summary>
        Public EmailToNames As String = ""
		''' <summary>
		''' Result of the last move. Several paths in Approve return it without assigning it, so it
		''' then still holds whatever an earlier call left.
		''' </summary>
		Public ApprovalMoveStatus As MoveStatus

		Private mbFromRoot As Boolean
		Private msSubject As String
		Private msBody As String
		Private msFromEmail As String
		Private msApprovalMessage As String = ""
		Private msNotifyMessage As String = ""
		''' <summary>
		''' Entity name and key of the step being processed, taken from the step row.
		''' NotifyNotifyUsers prefers msEntity over its own Entity argument when choosing the email
		''' branch.
		''' </summary>
		Protected msEntity As String
		Protected mlEntityKey As Long
		Private miCurrentAction As Int16
		Private msEmailDirectory As String
		Private msEmailPage As String
		Private moS As DBSession
		Private msRoundKeys As String
		''' <summary>
		''' Key of the step loaded by GetCurrentStep, used in procedure calls and copied into every
		''' email link. It is set to -1 when the active-step query returns nothing.
		''' </summary>
		Protected mlApprovalStepKey As Long
		''' <summary>
		''' Mirrors the step's AlwaysContinueToNext flag: when True, a rejection does not halt the
		''' process; the step is closed and the flow moves to the next step. SetupNextStep
		''' overwrites it with the next step's flag.
		''' </summary>
		Private miCurrentStepContinue As Boolean


		Property FromRoot() As Boolean
			Get
				Return mbFromRoot
			End Get
			Set(ByVal Value As Boolean)
				mbFromRoot = Value
			End Set
		End Property

		Property ApprovalMessage() As String
			Get
				Return msApprovalMessage
			End Get
			Set(ByVal Value As String)
				msApprovalMessage = Value
			End Set
		End Property

		Property NotifyMessage() As String
			Get
				Return msNotifyMessage
			End Get
			Set(ByVal Value As String)
				msNotifyMessage = Value
			End Set
		End Property

		''' <summary>
		''' Number of errors held by the shared Utilities instance; Errors renders the same list as
		''' HTML.
		''' </summary>
		ReadOnly Property ErrorCount() As Long
			Get
				Return u.ErrorCount
			End Get
		End Property

		ReadOnly Property Errors() As String
			Get
                Return u.ErrorGetHTML(False)
			End Get
        End Property

		''' <summary>
		''' Removes every approval step of the entity through sptApprovalStepDeleteAll; no result is
		''' read and exceptions propagate to the caller.
		''' </summary>
		Sub Delete(ByVal Entity As String, ByVal EntityKey As String)
			d.RemoveParameters()
			d.AddParameter("@Entity", Entity)
			d.AddParameter("@EntityKey", EntityKey)
			d.ExecNonQuery("sptApprovalStepDeleteAll")
        End Sub

		''' <summary>
		''' Cancels all steps of the entity; any exception from the procedure is swallowed and
		''' reported only as False.
		''' </summary>
		Function Cancel(ByVal Entity As String, ByVal EntityKey As Long) As Boolean
			Try
				d.RemoveParameters()
				d.AddParameter("@Entity", Entity)
				d.AddParameter("@EntityKey", EntityKey)
				d.ExecNonQuery("sptApprovalStepCancelAll")
				Return True
			Catch ex As Exception
                Return False
            End Try
        End Function

		''' <summary>
		''' Besides returning the key, this loads Steps, CurrentStep, Users and NotifyList as a side
		''' effect. It returns -1 when the query returns nothing, but when rows exist and none is
		''' active, the key is left at its previous value (0 on a new instance).
		''' </summary>
		Function GetApprovalStepKey(ByVal EntityKey As Long, Optional ByVal Entity As String = "tReviewRound") As Long

			GetCurrentStep(EntityKey, Entity)
			Return mlApprovalStepKey

		End Function

		''' <summary>
		''' Returns the cached key without a query, so it reflects only the last GetCurrentStep,
		''' Approve or NotifyListOfApprovers on this instance.
		''' </summary>
		Function GetCurrentApprovalStepKey() As Long
			Return mlApprovalStepKey

		End Function

		''' <summary>
		''' Loads the active step of the entity and its users. Returns True only when a row with
		''' ActiveStep = 1 exists; in that case CurrentStep, the step key, the continue flag, Users
		''' and NotifyList are all refreshed from it.
		''' </summary>
		Function GetCurrentStep(ByVal EntityKey As Long, Optional ByVal Entity As String = "tReviewRound") As Boolean

			d.RemoveParameters()
			d.AddParameter("@Entity", Entity)
			d.AddParameter("@EntityKey", EntityKey)
            Steps = d.ExecuteDataView("sptApprovalStepGetActive")

            If d.Populated Then
                ' The filter stays on Steps after this method; SetupNextStep later replaces it
                ' with a DisplayOrder filter over the same rows.
                Steps.RowFilter = "ActiveStep = 1"
                If Steps.Count = 0 Then
                    Return False
                End If
                CurrentStep = Steps(0).Row
                mlApprovalStepKey = CurrentStep("ApprovalStepKey")
                ' A blank AlwaysContinueToNext is read as 0, so a step without the flag stops on
                ' rejection.
                If u.OverrideBlank(CurrentStep("AlwaysContinueToNext"), 0, "") = 1 Then
                    miCurrentStepContinue = True
                Else
                    miCurrentStepContinue = False
                End If
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                ' Users and NotifyList come from two procedures run on the same @ApprovalStepKey
                ' parameter, which is not cleared between them.
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")
                NotifyList = d.ExecuteDataView("sptApprovalStepNotifyUserGetList")
                Return True
            Else
                mlApprovalStepKey = -1
                Return False
            End If
        End Function

		''' <summary>
		''' Asks sptApprovalStepCompleteStatus whether the entity's process is complete and converts
		''' its return value with DBBool.
		''' </summary>
		Function ProcessComplete(ByVal Entity As String, ByVal EntityKey As Long) As Boolean

			d.RemoveParameters()
			d.AddParameter("@Entity", Entity)
			d.AddParameter("@EntityKey", EntityKey)
			d.ExecNonQuery("sptApprovalStepCompleteStatus")

			Return u.DBBool(d.ReturnValue)

		End Function


        ''' <summary>
        ''' Creates the steps from a definition and prepares the first one. The procedure's return
        ''' value is the new step key; zero or less means nothing was created and the method returns
        ''' False. A first step without approvers is auto-approved for project requests; otherwise
        ''' due dates and reminders are set for the waiting users.
        ''' </summary>
        Function SendForApprovalFromDef(ByVal DefEntity As String _
                               , ByVal DefEntityKey As Long _
                               , ByVal Entity As String _
                               , ByVal EntityKey As String _
                               , ByVal sessionUserKey As Long) As Boolean


            ' Rights is used only for CompanyKey, which feeds the due-date calculation.
            Dim r As New Rights(sessionUserKey, True)
            Dim sys As New DBSession

            ' The session loaded for the acting user becomes the sender context for any
            ' notification mailed below.
            sys.Load("user", sessionUserKey)

            d.RemoveParameters()
            d.AddParameter("@DefEntity", DefEntity)
            d.AddParameter("@DefEntityKey", DefEntityKey)
            d.AddParameter("@Entity", Entity)
            d.AddParameter("@EntityKey", EntityKey)
            d.AddParameter("@UserKey", sessionUserKey)

            d.ExecNonQuery("sptApprovalStepV2CreateFromDef")

            msEntity = Entity
            mlEntityKey = EntityKey

            ' ReturnValue is read right after ExecNonQuery, before any other call on d replaces
            ' it.
            Dim approvalStepKey As Long = d.ReturnValue

            If approvalStepKey > 0 Then
                Dim f As New Functions
                Dim approvalStep As DataRow
                Dim dsQuery As String = ""
                Dim sendForApproveDeliverableWithoutBudget As Boolean = False

                approvalStep = f.GetRoundStepDetail(approvalStepKey, msEntity)

				' ApprovalUserCount = 0 means the first step has nobody to approve it, so it is
				' treated as approved immediately instead of waiting.
				If approvalStep("ApprovalUserCount") = 0 Then
					sendForApproveDeliverableWithoutBudget = True
				End If

				If sendForApproveDeliverableWithoutBudget Then
					If Entity = "ProjectRequest" Then
                        ' Reloads the active step and its lists so that NotifyList and the Steps
                        ' view used by SetupNextStep belong to this request.
                        GetCurrentStep(approvalStep("EntityKey"), Entity)
                        CurrentStep = Me.Steps(0).Row
                        msEntity = CurrentStep("Entity")
                        mlEntityKey = CurrentStep("EntityKey")

                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                        NotifyList = d.ExecuteDataView("sptApprovalStepNotifyUserGetList")

                        Dim Row As DataRow = f.GetProjectRequestRow(approvalStep("EntityKey"))
                        Dim useProjectRequestNotifySubject As Boolean = False
                        Dim projectRequestNotifySubject As String = ""

                        If u.OverrideBlank(Row("ApproveEmailSubject"), "").Length > 0 Then
                            ' The request's own subject template wins over the built-in text; the
                            ' token @@REQUESTNUMBER@@ is replaced with the RequestID, so "Request
                            ' @@REQUESTNUMBER@@ ready" with RequestID 1042 becomes "Request 1042
                            ' ready".
                            projectRequestNotifySubject = u.OverrideBlank(Row("ApproveEmailSubject"), "").Replace("@@REQUESTNUMBER@@", approvalStep("RequestID"))
                            useProjectRequestNotifySubject = True
                        End If
                        Dim approvalComment As String = ""
                        If useProjectRequestNotifySubject Then
                            approvalComment = projectRequestNotifySubject
                        Else
                            approvalComment = "Project request step " & approvalStep("Subject") & " for request " & approvalStep("RequestID") & " has been (AutoApproved)"
                        End If
                        ' A blank NotifyUsersWhenSentForReview counts as 1, so watchers are mailed
                        ' unless the request sets it to 0.
                        If u.OverrideBlank(Row("NotifyUsersWhenSentForReview"), 1, "") = 1 Then
                            ' The text goes in as the subject argument, with an empty message body
                            ' and move status 1.
                            NotifyNotifyUsers("ProjectRequest", approvalStep("EntityKey"), MESSAGETYPE_SEND_NOTIFY, sys, "", approvalComment, False, 1)
                        End If

                        ' Advances past the empty step; SetupNextStep returns False when there is
                        ' no further step or the step is paused, and that makes this method return
                        ' False.
                        Dim moveToNext As Boolean = SetupNextStep(UserKey:=sessionUserKey)
                        If Not moveToNext Then
                            Return False
                        End If
					End If
                    ' Entities other than ProjectRequest with an approver-less first step return
                    ' True without further action.
                    Return True
                Else
                    ' Only when routing is off does the step itself get a due date; with routing
                    ' on, users are activated one at a time and each hand-off sets its own date.
                    If approvalStep("EnableRouting") = 0 Then

                        ' set the step due date if it has none
                        Dim dueDate As DateTime

                        ' With entityKey 0 and a step key, the date is computed from the step
                        ' details; addAday False starts counting today and ends at 5:00 PM in the
                        ' step's time zone, converted to UTC.
                        dueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(r.CompanyKey, 0, ""), sessionUserKey, "", 0, approvalStepKey, addAday:=False, entity:=msEntity)

                        dsQuery = ""
                        If u.OverrideBlank(dueDate).Length > 0 Then
                            ' ISNULL keeps any due date already on the row, so this only fills a
                            ' missing one.
                            dsQuery = "UPDATE tApprovalStep SET DueDate = ISNULL(DueDate, '" & dueDate.ToString & "') WHERE ApprovalStepKey = " & approvalStepKey.ToString
                        End If

                        If dsQuery.Length > 0 Then
                            d.RemoveParameters()

                            d.ExecNonQuery(Data.CommandType.Text, dsQuery)
                        End If
                    End If
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", approvalStepKey)

                    Dim userData As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
                    userData.RowFilter = "ActiveUser=1"

                    ' Every active user on the step receives the same computed date, again only
                    ' where none is set.
                    For Each drv As DataRowView In userData
                        Dim dueDate As DateTime

                        dueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(r.CompanyKey, 0, ""), sessionUserKey, "", 0, approvalStepKey, addAday:=False, entity:=msEntity)
                        dsQuery = ""

                        If u.OverrideBlank(dueDate).Length > 0 Then
                            dsQuery = "UPDATE tApprovalStepUser SET DueDate = ISNULL(DueDate, '" & dueDate.ToString & "') WHERE ApprovalStepUserKey = " & drv("ApprovalStepUserKey").ToString
                        End If

                        If dsQuery.Length > 0 Then
                            d.RemoveParameters()

                            d.ExecNonQuery(Data.CommandType.Text, dsQuery)
                        End If
                    Next

                    ' Create reminders for review.
                    ApprovalProcessV2.SetReminder(0, EntityKey)

                    Return True
                End If
            Else
				Return False
            End If

        End Function

		''' <summary>
		''' Initialises a process already attached to the entity. When the step has no active users
		''' and the entity is a project request or review round, the step is auto-approved: watchers
		''' are mailed, SetupNextStep runs, and the method returns False. Otherwise each active user
		''' gets a due date and reminders are created if the step asks for them.
		''' </summary>
		Function initProcess(ByVal Entity As String _
                             , ByVal EntityKey As String _
                             , ByVal sessionUserKey As Long) As Boolean

            Dim sys As New DBSession

            sys.Load("user", sessionUserKey)

            d.RemoveParameters()
			d.AddParameter("@Entity", Entity)
			d.AddParameter("@EntityKey", EntityKey)
			' The initialisation procedure must run before sptApprovalStepGetKey, which then reads
			' the step it prepared.
			d.ExecNonQuery("sptApprovalStepPlatInit")

			d.RemoveParameters()
			d.AddParameter("@Entity", Entity)
			d.AddParameter("@EntityKey", EntityKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptApprovalStepGetKey")

			d.RemoveParameters()
            If Not IsNothing(dr) Then
				' A missing step row or a blank key both lead to key 0, which normally yields an
				' empty user list and sends control into the auto-advance branch.
				d.AddParameter("@ApprovalStepKey", u.OverrideBlank(dr("ApprovalStepKey"), 0, ""))
            Else
				d.AddParameter("@ApprovalStepKey", 0)
            End If


			Dim userData As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
			userData.RowFilter = "ActiveUser=1"
            Dim showAlert As Boolean = False

            If userData.Count = 0 Then
                ' Change orders with no active users fall through both branches and return True
                ' without any action.
                If Entity = "ProjectRequest" Or Entity = "tReviewRound" Then
                    GetCurrentStep(EntityKey, Entity)
                    ' Guards against an empty view before Steps(0) is read below.
                    If Me.Steps.Count > 0 Then
                        CurrentStep = Me.Steps(0).Row
                        msEntity = CurrentStep("Entity")
                        mlEntityKey = CurrentStep("EntityKey")

                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                        NotifyList = d.ExecuteDataView("sptApprovalStepNotifyUserGetList")

                        Dim stepNotifyMessage As String = ""

                        If Entity = "ProjectRequest" Then
                            showAlert = True

                            d.RemoveParameters()
                            d.AddParameter("@RequestKey", EntityKey)

                            ' The request row supplies the subject template, RequestID and the
                            ' watcher preference used below.
                            Dim Row As DataRow = d.ExecuteDataRow("sptRequestGet")
                            Dim useProjectRequestNotifySubject As Boolean = False
                            Dim projectRequestNotifySubject As String = ""

                            If u.OverrideBlank(Row("ApproveEmailSubject"), "").Length > 0 Then
                                projectRequestNotifySubject = u.OverrideBlank(Row("ApproveEmailSubject"), "").Replace("@@REQUESTNUMBER@@", Row("RequestID"))
                                useProjectRequestNotifySubject = True
                            End If

                            If useProjectRequestNotifySubject Then
                                stepNotifyMessage = projectRequestNotifySubject
                            Else
                                stepNotifyMessage = "Project request step " & CurrentStep("Subject") & " for request " & Row("RequestID") & " has been (AutoApproved)"
                            End If
                            ' As above, a blank NotifyUsersWhenSentForReview counts as 1.
                            If u.OverrideBlank(Row("NotifyUsersWhenSentForReview"), 1, "") = 1 Then
                                NotifyNotifyUsers(Entity, CurrentStep("EntityKey"), MESSAGETYPE_SEND_NOTIFY, sys, "", stepNotifyMessage, False, 1)
                            End If
                        ElseIf Entity = "tReviewRound" Then
                            showAlert = True

                            d.RemoveParameters()
                            d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                            d.AddParameter("@Entity", Entity)

                            Dim Row As DataRow = d.ExecuteDataRow("sptApprovalStepGetDelAllDetails")

                            ' Review rounds mail their watchers unconditionally; there is no
                            ' per-round preference check as there is for requests.
                            stepNotifyMessage = "Deliverable step " & CurrentStep("Subject") & " for deliverable " & Row("EntityFullName") & " has been (AutoApproved)"
                            NotifyNotifyUsers(Entity, CurrentStep("EntityKey"), MESSAGETYPE_SEND_NOTIFY, sys, "", stepNotifyMessage, False, 1)
                        End If

                        ' The Boolean is ignored; the resulting state is left in
                        ' ApprovalMoveStatus.
                        Dim moveToNext As Boolean = SetupNextStep(UserKey:=sessionUserKey)

                    End If

                End If

            Else
                ' set default, unstarted users to startable
                For Each drv As DataRowView In userData
                    Dim dueDate As DateTime

                    ' Here the due date is derived from the entity key, so the step is looked up
                    ' by entity; the company key comes from the step row read earlier, which this
                    ' branch assumes exists.
                    dueDate = ApprovalProcessV2.getReviewStepUserDueDate(EntityKey, u.OverrideBlank(dr("CompanyKey"), 0, ""), sessionUserKey, "", 0, 0, addAday:=False, entity:=Entity)
                    Dim dsQuery As String = ""

                    If u.OverrideBlank(dueDate).Length > 0 Then
                        dsQuery = "UPDATE tApprovalStepUser SET DueDate = ISNULL(DueDate, '" & dueDate.ToString & "') WHERE ApprovalStepUserKey = " & drv("ApprovalStepUserKey")
                    End If

                    If dsQuery.Length > 0 Then
                        d.RemoveParameters()

                        d.ExecNonQuery(Data.CommandType.Text, dsQuery)
                    End If
                Next

                ' look to create reminders
                If u.OverrideBlank(dr("SendReminder"), 0, "") = 1 Then
                    ApprovalProcessV2.SetReminder(0, EntityKey)
                End If
            End If

            ' False here is not a failure: it tells the caller that the first step was
            ' auto-approved and an alert is due.
            If showAlert Then
                Return False 'for deliverable and project request 
            Else
                Return True
            End If


		End Function

		' *** Approval Action Functions ***************************************************

        Function Approve(ByVal RoundKey As Long, ByVal Action As ActionType, ByVal Comments As String, ByVal Subject As String, ByVal sessionUserKey As Long, Optional ByVal UserKey As Long = 0, Optional ByVal FullName As String = "", Optional WithChanges As Int16 = 0, Optional entity As String = "tReviewRound") As MoveStatus

            ' Loads the entity's active step; without one, nothing is recorded and SameStep is
            ' returned. Otherwise the user's action is written, the step's users are reloaded, and
            ' routing, AllApprove and AlwaysContinueToNext decide whether the step waits, hands
            ' off to the next user, closes as rejected, or advances through SetupNextStep.
            If Not GetCurrentStep(RoundKey, entity) Then
                Return MoveStatus.SameStep
            End If
            
            Dim LastApprover As Boolean = False

			msSubject = Subject
            msRoundKeys = RoundKey

            Dim f As New Functions

            Try

                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                ' Replaces the active-only view with every step in the process, so SetupNextStep
                ' can later find steps beyond the current one; the filter narrows it to the
                ' current step until then.
                Steps = d.ExecuteDataView("sptApprovalStepGetList")
                Steps.RowFilter = "ApprovalStepKey = " & mlApprovalStepKey

                ' The active step vanished between the two queries, so the move is reported as
                ' Cancelled with an error.
                If Steps.Count = 0 Then
                    u.ErrorAdd("The current step was not found in the approval process")
                    ApprovalMoveStatus = MoveStatus.Cancelled
                    Return MoveStatus.Cancelled
                End If

                Dim roundStepDetail As DataRow

                roundStepDetail = f.GetRoundStepDetail(mlApprovalStepKey, entity)

                ' Re-reads AlwaysContinueToNext from the step detail, replacing the value
                ' GetCurrentStep set.
                If u.OverrideNull(roundStepDetail("AlwaysContinueToNext"), 0) = 1 Then
                    miCurrentStepContinue = True
                Else
                    miCurrentStepContinue = False
                End If

                Dim preferenceSendIndividualApprovedEmails As Int16

                ' Project requests take the preference from the step detail, everything else from
                ' the company preference; a blank value counts as 1 in both cases.
                If entity = "ProjectRequest" Then
                    preferenceSendIndividualApprovedEmails = u.OverrideBlank(roundStepDetail("SendIndividualApprovedEmails"), 1, "")
                Else
                    preferenceSendIndividualApprovedEmails = u.OverrideBlank(f.GetPreference(u.OverrideBlank(roundStepDetail("CompanyKey"), 0, ""), "SendIndividualApprovedEmails"), 1, "")
                End If

                CurrentStep = Steps(0).Row
                msEntity = CurrentStep("Entity")
                mlEntityKey = CurrentStep("EntityKey")

				' A fresh unfiltered user list; later filters apply to this view only.
				Users = GetUsers()

				' Rejection: the procedure records action 2 for UserKey on this step, then the
				' step's routing and flags decide what follows.
				If Action = ActionType.Reject Then
					d.RemoveParameters()
					d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
					d.AddParameter("@UserKey", UserKey)
					d.AddParameter("@Comments", Comments)
					d.AddParameter("@DateCompleted", Now.ToUniversalTime)
					d.AddParameter("@Action", 2)
					d.ExecNonQuery("sptApprovalStepReject")

					Users = GetUsers()

                    ' With routing on, a rejection still moves along the routed order when the
                    ' step requires everyone or always continues.
                    If u.OverrideBlank(CurrentStep("EnableRouting"), 0, "") = 1 And Users.Count > 0 Then

                        Users = GetUsers()

                        Dim StepAction As Int16 = CurrentStep("Action")
                        Dim StepSubject As String = CurrentStep("Subject")

                        ' Example: users with DisplayOrder 1, 2 and 3; user 2 rejects, the filter
                        ' "DisplayOrder > 2" leaves user 3, who becomes NextUser and is activated
                        ' while the step stays current. If user 3 rejects, nobody is left, so the
                        ' step either continues to the next step or closes as rejected.
                        If u.OverrideBlank(CurrentStep("AllApprove"), 0, "") = 1 Or miCurrentStepContinue Then

                            Users.RowFilter = "AssignedUserKey = " & UserKey
                            If Users.Count = 0 Then
                                u.ErrorAdd("The assigned user was not found on this step")
                            Else
                                CurrentUser = Users(0)
                                Users.RowFilter = "DisplayOrder > " & CurrentUser("DisplayOrder")
                                If Users.Count = 0 Then
                                    If miCurrentStepContinue Then
                                        ' SetupNextStep sets ApprovalMoveStatus itself; control
                                        ' falls to the error check at the end of the method.
                                        SetupNextStep(UserKey:=sessionUserKey)
                                    Else
                                        d.RemoveParameters()
                                        d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                                        ' Closes the current step as rejected; without
                                        ' AlwaysContinueToNext the process stops here.
                                        d.ExecNonQuery("sptApprovalStepRejectUpdate")

                                        ApprovalMoveStatus = MoveStatus.Reject
                                        Return ApprovalMoveStatus
                                    End If
                                Else
                                    NextUser = Users(0)

                                    Dim newDueDate As New DateTime

                                    If entity = "tReviewRound" Then
                                        ' addAday True starts counting tomorrow; for review rounds
                                        ' the project key supplies the work-day calendar.
                                        newDueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(roundStepDetail("CompanyKey"), 0, ""), UserKey, "", u.OverrideBlank(roundStepDetail("ProjectKey"), 0, ""), mlApprovalStepKey, addAday:=True, entity:=entity)
                                    Else
                                        newDueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(roundStepDetail("CompanyKey"), 0, ""), UserKey, "", 0, mlApprovalStepKey, addAday:=True, entity:=entity)
                                    End If

                                    d.RemoveParameters()
                                    d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                                    d.AddParameter("@UserKey", CurrentUser("AssignedUserKey"))
                                    d.AddParameter("@NextUserKey", NextUser("AssignedUserKey"))
                                    d.AddParameter("@Comments", Comments)
                                    d.AddParameter("@DateActivated", Now.ToUniversalTime)
                                    d.AddParameter("@DueDate", newDueDate.ToString)
                                    ' Marks the current user as done and activates the next one
                                    ' with the computed due date in one procedure.
                                    d.ExecNonQuery("sptApprovalStepUserSetNext")

                                    ' With a step key given, SetReminder looks the step up by key
                                    ' and does not use its entity argument.
                                    ApprovalProcessV2.SetReminder(mlApprovalStepKey, 0, "tReviewRound")

                                    ApprovalMoveStatus = MoveStatus.SameStep
                                    Return ApprovalMoveStatus
                                End If
                            End If
                        Else
                            ' Routing on without AllApprove or continue: one rejection ends the
                            ' step, unless the continue flag moves the flow on.
                            If miCurrentStepContinue Then
                                SetupNextStep(UserKey:=sessionUserKey)
                            Else
                                d.RemoveParameters()
                                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                                d.ExecNonQuery("sptApprovalStepRejectUpdate")

                                ApprovalMoveStatus = MoveStatus.Reject
                                Return ApprovalMoveStatus
                            End If

                        End If
                    Else
                        ' Routing off: with AllApprove, AllApprove waits for every user before
                        ' deciding; otherwise a single result decides.
                        If u.OverrideBlank(CurrentStep("AllApprove"), 0, "") = 1 Then
                            AllApprove(Users, sessionUserKey)
                        Else
                            If miCurrentStepContinue Then
                                ' The step advances after a rejection only when the reloaded list
                                ' has at least one row with CompletedUser = 1; otherwise nothing
                                ' changes.
                                Users.RowFilter = "CompletedUser = 1"
                                If Users.Count > 0 Then
                                    SetupNextStep(UserKey:=sessionUserKey)
                                End If
                            Else
                                d.RemoveParameters()
                                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                                d.ExecNonQuery("sptApprovalStepRejectUpdate")

                                ' Unlike the routed branches, this does not return; the status is
                                ' returned by the error check at the end.
                                ApprovalMoveStatus = MoveStatus.Reject
                            End If
                        End If

                    End If

                Else
                    ' Skip is refused when it would leave the step with nobody. Example: two
                    ' uncompleted users and none completed passes; one uncompleted user and none
                    ' completed is rejected with an error and Cancelled; one uncompleted user plus
                    ' one completed passes.
                    If Action = ActionType.Skip Then
                        Dim hasCompletedUsers As Boolean = False

                        Users.RowFilter = "CompletedUser = 1"
                        If Users.Count > 0 Then
                            hasCompletedUsers = True
                        End If
                        Users.RowFilter = "CompletedUser = 0"
                        If Users.Count > 1 Then
                            ProcessSkipUser(UserKey)
                        Else
                            If hasCompletedUsers Then
                                ProcessSkipUser(UserKey)
                            Else
                                u.ErrorAdd("There has to be at least one approver on a step.")
                                ApprovalMoveStatus = MoveStatus.Cancelled
                                Return ApprovalMoveStatus
                            End If
                        End If
                    Else
                        ' Records an approval by UserKey, with WithChanges passed through to the
                        ' procedure.
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                        d.AddParameter("@UserKey", UserKey)
                        d.AddParameter("@Comments", Comments)
                        d.AddParameter("@DateCompleted", Now.ToUniversalTime)
                        d.AddParameter("@WithChanges", WithChanges)
                        d.ExecNonQuery("sptApprovalStepUserApprove")
                    End If

                    ' Reloads users so the completion state written above is visible to the checks
                    ' below.
                    Users = GetUsers()

                    Dim StepAction As Int16 = CurrentStep("Action")
                    Dim StepSubject As String = CurrentStep("Subject")

                    LastApprover = False

                    Dim sys As New DBSession

                    ' The approver's own session is used as the sender context for the approval
                    ' emails below.
                    sys.Load("user", UserKey)

                    Dim approvalComment As String = ""

                    If u.OverrideBlank(CurrentStep("EnableRouting"), 0, "") = 1 Then

                        Users.RowFilter = "AssignedUserKey = " & UserKey
                        If Users.Count = 0 Then
                            u.ErrorAdd("The assigned user was not found on this step")
                        Else
                            CurrentUser = Users(0)
                            Users.RowFilter = "DisplayOrder > " & CurrentUser("DisplayOrder")
                            ' No routed user after this one: the approver was the last in the
                            ' step.
                            If Users.Count = 0 Then

                                LastApprover = True

                                ' Scans the whole step for an earlier rejection (Action = 2); any
                                ' one makes the step close as rejected even though the last user
                                ' approved.
                                Dim tempUsers As DataView = GetUsers()
                                Dim foundRejection As Boolean = False

                                For Each drv As DataRowView In tempUsers
                                    If drv("Action") = 2 Then
                                        foundRejection = True
                                    End If
                                Next

                                If Not foundRejection Then
                                    If LastApprover And msEntity = "tReviewRound" And preferenceSendIndividualApprovedEmails = 1 Then
                                        ' Example subject with a null RoundName: "APPROVED: Round
                                        ' on Brochure for project P-12 - Launch".
                                        approvalComment = "APPROVED: " & u.OverrideNull(roundStepDetail("RoundName"), "Round") & " on " & u.OverrideBlank(roundStepDetail("EntityFullName"), "") & " for project " & u.OverrideBlank(roundStepDetail("ProjectNumber"), "") & " - " & u.OverrideBlank(roundStepDetail("ProjectName"), "")
                                        NotifyNotifyUsers(msEntity, roundStepDetail("EntityKey"), MESSAGETYPE_APPROVE, sys, "", approvalComment, False, 1)
                                    ElseIf LastApprover And msEntity = "ProjectRequest" And preferenceSendIndividualApprovedEmails = 1 Then
                                        approvalComment = "APPROVED STEP: " & u.OverrideBlank(roundStepDetail("Subject"), "") & " on request " & u.OverrideNull(roundStepDetail("RequestID"), "Request")
                                        NotifyNotifyUsers(msEntity, roundStepDetail("EntityKey"), MESSAGETYPE_APPROVE, sys, "", approvalComment, False, 1)
                                    End If

                                    SetupNextStep(UserKey:=sessionUserKey)
                                Else
                                    ' The step is marked rejected first; only AlwaysContinueToNext
                                    ' lets the flow proceed to the next step.
                                    d.RemoveParameters()
                                    d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                                    d.ExecNonQuery("sptApprovalStepRejectUpdate")
                                    If miCurrentStepContinue Then
                                        SetupNextStep(UserKey:=sessionUserKey)
                                    Else
                                        ApprovalMoveStatus = MoveStatus.Reject
                                    End If
                                End If
                            Else
                                ' Not the last user: the next row by DisplayOrder takes over and
                                ' the step stays current.
                                NextUser = Users(0)

                                Dim newDueDatess As New DateTime

                                If entity = "tReviewRound" Then
                                    newDueDatess = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(roundStepDetail("CompanyKey"), 0, ""), sessionUserKey, "", u.OverrideBlank(roundStepDetail("ProjectKey"), 0, ""), mlApprovalStepKey, addAday:=True, entity:=entity)
                                Else
                                    newDueDatess = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(roundStepDetail("CompanyKey"), 0, ""), sessionUserKey, "", 0, mlApprovalStepKey, addAday:=True, entity:=entity)
                                End If

                                d.RemoveParameters()
                                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                                d.AddParameter("@UserKey", CurrentUser("AssignedUserKey"))
                                d.AddParameter("@NextUserKey", NextUser("AssignedUserKey"))
                                d.AddParameter("@Comments", Comments)
                                d.AddParameter("@DateActivated", Now.ToUniversalTime)
                                d.AddParameter("@DueDate", newDueDatess.ToString)
                                d.ExecNonQuery("sptApprovalStepUserSetNext")

                                ApprovalProcessV2.SetReminder(mlApprovalStepKey, 0, "tReviewRound")

                                ApprovalMoveStatus = MoveStatus.SameStep
                                Return ApprovalMoveStatus
                            End If
                        End If
                    Else
                        ' Routing off: with AllApprove everyone must act; otherwise the first
                        ' completed user is enough to advance.
                        If u.OverrideBlank(CurrentStep("AllApprove"), 0, "") = 1 Then
                            AllApprove(Users, sessionUserKey)
                        Else
                            ' When nobody has completed yet, the step stays as it is and
                            ' ApprovalMoveStatus is returned unchanged.
                            Users.RowFilter = "CompletedUser = 1"
                            If Users.Count > 0 Then
                                If msEntity = "tReviewRound" And preferenceSendIndividualApprovedEmails = 1 Then
                                    approvalComment = "APPROVED: " & u.OverrideNull(roundStepDetail("RoundName"), "Round") & " on " & u.OverrideBlank(roundStepDetail("EntityFullName"), "") & " for project " & u.OverrideBlank(roundStepDetail("ProjectNumber"), "") & " - " & u.OverrideBlank(roundStepDetail("ProjectName"), "")
                                    NotifyNotifyUsers(msEntity, roundStepDetail("EntityKey"), MESSAGETYPE_APPROVE, sys, "", approvalComment, False, 1)
                                ElseIf msEntity = "ProjectRequest" And preferenceSendIndividualApprovedEmails = 1 Then
                                    approvalComment = "APPROVED STEP: " & u.OverrideBlank(roundStepDetail("Subject"), "") & " on request " & u.OverrideNull(roundStepDetail("RequestID"), "Request")
                                    NotifyNotifyUsers(msEntity, roundStepDetail("EntityKey"), MESSAGETYPE_APPROVE, sys, "", approvalComment, False, 1)
                                End If

                                SetupNextStep(UserKey:=sessionUserKey)
                            End If
                        End If

					End If

				End If
                ' Any error recorded, here or by an earlier call on this instance, turns the
                ' result into Cancelled.
                If u.ErrorCount = 0 Then
                    Return ApprovalMoveStatus
                Else
                    ApprovalMoveStatus = MoveStatus.Cancelled
                    Return ApprovalMoveStatus
                End If
            Catch ex As Exception
                ' Exceptions are reported as errors with Cancelled rather than thrown to the
                ' caller.
                u.ErrorAdd(ex.Message)
                ApprovalMoveStatus = MoveStatus.Cancelled
                Return ApprovalMoveStatus
            End Try
        End Function

		''' <summary>
		''' Returns a new, unfiltered view of the current step's users for mlApprovalStepKey, so
		''' filters set on a previous Users view do not carry over.
		''' </summary>
		Private Function GetUsers() As DataView
			d.RemoveParameters()
			d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
			Return d.ExecuteDataView("sptApprovalStepUserGetList")
        End Function

        ''' <summary>
        ''' Decides an all-must-act step. While any user has CompletedUser = 0, nothing happens and
        ''' the status is unchanged. Once everyone has acted, any rejection closes the step as
        ''' rejected and either advances (continue flag) or stops; with no rejections, the
        ''' individual approval email is sent when the preference is 1 and SetupNextStep advances.
        ''' </summary>
        Private Sub AllApprove(ByVal Users As DataView,
                               ByVal UserKey As Long,
                               Optional ByVal sendApprovalEmail As Int16 = 1,
                               Optional lastApproverSubject As String = "")
            Dim sys As New DBSession

            sys.Load("user", UserKey)

            Dim f As New Functions
            Dim roundStepDetail As DataRow
            Dim preferenceSendIndividualApprovedEmails As Int16

            ' Uses the entity stored in msEntity, so Approve must have set it from the current
            ' step beforehand.
            roundStepDetail = f.GetRoundStepDetail(mlApprovalStepKey, msEntity)
            If msEntity = "ProjectRequest" Then
                preferenceSendIndividualApprovedEmails = u.OverrideBlank(roundStepDetail("SendIndividualApprovedEmails"), 1, "")
            Else
                preferenceSendIndividualApprovedEmails = u.OverrideBlank(f.GetPreference(u.OverrideBlank(roundStepDetail("CompanyKey"), 0, ""), "SendIndividualApprovedEmails"), 1, "")
            End If

            ' The filter is applied to the caller's view object, so it stays on Approve's Users
            ' after this call.
            Users.RowFilter = "CompletedUser = 0"
            If Users.Count = 0 Then
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                Dim rejectedUsers As DataView = d.ExecuteDataView("sptApprovalStepUserGetRejected")

                If rejectedUsers.Table.Rows.Count > 0 Then
                    If miCurrentStepContinue Then
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                        ' The step is closed as rejected before moving on, so the rejection
                        ' remains recorded even when the flow continues.
                        d.ExecNonQuery("sptApprovalStepRejectUpdate")

                        SetupNextStep(UserKey)
                    Else
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
                        d.ExecNonQuery("sptApprovalStepRejectUpdate")

                        ApprovalMoveStatus = MoveStatus.Reject
                    End If
                Else
                    If msEntity = "tReviewRound" And preferenceSendIndividualApprovedEmails = 1 Then
                        lastApproverSubject = "APPROVED: " & u.OverrideNull(roundStepDetail("RoundName"), "Round") & " on " & u.OverrideBlank(roundStepDetail("EntityFullName"), "") & " for project " & u.OverrideBlank(roundStepDetail("ProjectNumber"), "") & " - " & u.OverrideBlank(roundStepDetail("ProjectName"), "")
                        NotifyNotifyUsers(msEntity, roundStepDetail("EntityKey"), MESSAGETYPE_APPROVE, sys, "", lastApproverSubject, False, 1)
                    ElseIf msEntity = "ProjectRequest" And preferenceSendIndividualApprovedEmails = 1 Then
                        lastApproverSubject = "APPROVED STEP: " & u.OverrideBlank(roundStepDetail("Subject"), "") & " on request " & u.OverrideNull(roundStepDetail("RequestID"), "Request")
                        NotifyNotifyUsers(msEntity, roundStepDetail("EntityKey"), MESSAGETYPE_APPROVE, sys, "", lastApproverSubject, False, 1)
                    End If

                    SetupNextStep(UserKey)
                End If
            End If

        End Sub

		''' <summary>
		''' Marks the user as skipped on the current step; the completion date is sent as a local
		''' short date string, unlike the UTC timestamps used elsewhere.
		''' </summary>
		Private Sub ProcessSkipUser(ByVal UserKey As Long)
			d.RemoveParameters()
			d.AddParameter("@ApprovalStepKey", mlApprovalStepKey)
			d.AddParameter("@UserKey", UserKey)
			d.AddParameter("@DateCompleted", Now.ToShortDateString)
			d.ExecNonQuery("sptApprovalStepUserSkip")
        End Sub

        ''' <summary>
        ''' Activates the step after CurrentStep within Steps. Returns False when there is none,
        ''' with the process marked rejected or complete, or when the current step pauses; returns
        ''' True once a next step was set up, even if the recursion for approver-less steps then
        ''' finished the whole process. ApprovalMoveStatus always carries the final state.
        ''' </summary>
        Function SetupNextStep(ByVal UserKey As Long) As Boolean
            Dim f As New Functions

            Dim CurrentApprovalStepKey As Long = CurrentStep("ApprovalStepKey")
            u.logDebug("Current Key " & CurrentApprovalStepKey)

            u.logDebug("Steps:")
            For Each r As DataRowView In Steps
                u.logDebug(r("Subject") & " \ " & r("DisplayOrder") & " \ " & r("ApprovalStepKey"))
            Next

            ' No Sort is set, so the next step is the first matching row in the order the
            ' procedure returned. Example: steps at 10, 20 and 30 with the current at 20 leave
            ' only the step at 30.
            Steps.RowFilter = "DisplayOrder > " & CurrentStep("DisplayOrder")
            u.logDebug(Steps.RowFilter)
            If Steps.Count = 0 Then

                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", CurrentApprovalStepKey)

                Dim rejectedUsers As DataView = d.ExecuteDataView("sptApprovalStepUserGetRejected")

                ' With no step left, any rejected user on the current step turns the end of the
                ' process into a rejection instead of a completion.
                If rejectedUsers.Table.Rows.Count > 0 Then
                    u.logDebug("No More Steps - Marking Rejected: " & CurrentApprovalStepKey)
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", CurrentApprovalStepKey)
                    d.ExecNonQuery("sptApprovalStepRejectUpdate")
                    ApprovalMoveStatus = MoveStatus.Reject
                Else
                    u.logDebug("No More Steps - Marking Complete: " & CurrentApprovalStepKey)
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", CurrentApprovalStepKey)
                    ' @LastStep 1 tells the procedure this completion ends the whole process.
                    d.AddParameter("@LastStep", 1)
                    d.ExecNonQuery("sptApprovalStepMarkCompleted")
                    ApprovalMoveStatus = MoveStatus.Complete
                End If

                Return False
            End If

            u.logDebug("Current Step: " & CurrentStep("Subject") & " \ " & CurrentStep("DisplayOrder") & " \ " & CurrentStep("Action") & " \ " & CurrentStep("ApprovalStepKey"))

            NextStep = Steps(0).Row

            ' A blank entity on the next step is treated as a review round.
            Dim NextStepEntity As String = u.OverrideBlank(NextStep("Entity"), "tReviewRound")

            u.logDebug("Next Step: " & NextStep("Subject") & " \ " & NextStep("DisplayOrder") & " \ " & NextStep("Action") & " \ " & NextStep("ApprovalStepKey"))

            Dim newDueDate As New DateTime
            Dim NextStepDetail As DataRow = f.GetRoundStepDetail(NextStep("ApprovalStepKey"), NextStepEntity)

            ' From here on the continue flag describes the next step, not the one just finished.
            If u.OverrideBlank(NextStepDetail("AlwaysContinueToNext"), 0, "") = 1 Then
                miCurrentStepContinue = True
            Else
                miCurrentStepContinue = False
            End If

            ' Review rounds pass the project key so the due date follows the project's working
            ' days; other entities use only the default calendar and company blockouts.
            If NextStep("EnableRouting") = 1 Then
                If Not NextStepEntity = "tReviewRound" Then
                    newDueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(NextStepDetail("CompanyKey"), 0, ""), UserKey, "", 0, NextStep("ApprovalStepKey"), addAday:=True, entity:=NextStepEntity)
                Else
                    newDueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(NextStepDetail("CompanyKey"), 0, ""), UserKey, "", u.OverrideBlank(NextStepDetail("ProjectKey"), 0, ""), NextStep("ApprovalStepKey"), addAday:=True, entity:=NextStepEntity)
                End If
            Else
                If Not NextStepEntity = "tReviewRound" Then
                    newDueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(NextStepDetail("CompanyKey"), 0, ""), UserKey, "", 0, NextStep("ApprovalStepKey"), addAday:=True, entity:=NextStepEntity)
                Else
                    newDueDate = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(NextStepDetail("CompanyKey"), 0, ""), UserKey, "", u.OverrideBlank(NextStepDetail("ProjectKey"), 0, ""), NextStep("ApprovalStepKey"), addAday:=True, entity:=NextStepEntity)
                End If
            End If
            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", CurrentApprovalStepKey)
            d.AddParameter("@NextApprovalStepKey", NextStep("ApprovalStepKey"))
            d.AddParameter("@DateActivated", Now.ToUniversalTime)
            d.AddParameter("@DueDate", newDueDate.ToString)
            ' The next step is set up in the database before the pause check, so a paused current
            ' step still has its successor prepared.
            d.ExecNonQuery("sptApprovalStepSetupNextStep")

            ' Proceed normally when the current step does not pause, or when it pauses and is
            ' already marked paused.
            If u.OverrideNull(CurrentStep("Pause"), 0) = 0 _
            Or (u.OverrideNull(CurrentStep("Pause"), 0) = 1 And u.OverrideNull(CurrentStep("Paused"), 0) = 1) Then
                If NextStepEntity = "ProjectRequest" Or NextStepEntity = "tReviewRound" Then
                    Dim stepNotifyMessage As String = ""
                    Dim autoApprove As Boolean = False
                    Dim roundStepDetail2 As DataRow = f.GetRoundStepDetail(NextStep("ApprovalStepKey"), NextStepEntity)

                    ' A next step without approvers is auto-approved: its watchers are mailed and
                    ' SetupNextStep recurses. The recursion ends at a step with approvers, at the
                    ' end of the process or at a pause.
                    If roundStepDetail2("ApprovalUserCount") = 0 Then
                        autoApprove = True
                    End If

                    If autoApprove Then
                        Dim sys As New DBSession

                        sys.Load("user", UserKey)

                        ' GetCurrentStep now loads the step just activated, so the recursive call
                        ' filters the active-step list from that step's DisplayOrder.
                        GetCurrentStep(roundStepDetail2("EntityKey"), NextStepEntity)
                        CurrentStep = Me.Steps(0).Row
                        msEntity = CurrentStep("Entity")
                        mlEntityKey = CurrentStep("EntityKey")

                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                        NotifyList = d.ExecuteDataView("sptApprovalStepNotifyUserGetList")

                        Dim notifyMessage2 As String = ""

                        If NextStepEntity = "ProjectRequest" Then
                            ' The text is built from the step detail and passed as the mail
                            ' subject with move status 1.
                            notifyMessage2 = "Project request step " & NextStepDetail("Subject") & " for request " & NextStepDetail("RequestID") & " has been (AutoApproved)"
                        ElseIf NextStepEntity = "tReviewRound" Then
                            notifyMessage2 = "Deliverable step " & NextStepDetail("Subject") & " for deliverable " & NextStepDetail("EntityFullName") & " has been (AutoApproved)"
                        End If
                        NotifyNotifyUsers(NextStepEntity, NextStepDetail("EntityKey"), MESSAGETYPE_SEND_NOTIFY, sys, "", notifyMessage2, False, 1)
                        Dim moveToNext As Boolean = SetupNextStep(UserKey:=UserKey)
                    Else
                        ApprovalMoveStatus = MoveStatus.NewStep
                    End If
                Else
                    ApprovalMoveStatus = MoveStatus.NewStep
                End If
                Return True
            Else
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", CurrentApprovalStepKey)
                ' The step is re-read after the setup procedure, so the Completed, Pause and
                ' Paused values reflect what that procedure wrote.
                CurrentStep = d.ExecuteDataRow("sptApprovalStepGet")

                If u.OverrideNull(CurrentStep("Completed"), 0) = 1 And u.OverrideNull(CurrentStep("Pause"), 0) = 1 And u.OverrideNull(CurrentStep("Paused"), 0) = 1 Then
                    ApprovalMoveStatus = MoveStatus.SameStep_Paused
                Else
                    ApprovalMoveStatus = MoveStatus.SameStep
                End If
                Return False
            End If
        End Function

		''' <summary>
		''' Re-evaluates the active step of each comma-separated key and moves it forward when its
		''' users have already acted. Any exception, including an empty or non-numeric key, makes
		''' the whole call return False, possibly after earlier keys were already moved.
		''' </summary>
		Function setEntityPosition(ByVal keys As String, ByVal UserKey As Long, Optional ByVal currentEntity As String = "tReviewRound") As Boolean


            Dim currentKey As Long
            Dim emailKeys As String = ""
            Dim commentToRemove As String = ""
            Dim deliverablekeysarray() As String = keys.Split(",")
            Dim f As New Functions
            Dim setting As DataRow

            Dim s As New DBSession

            s.Load("user", UserKey)

            Try

                ' Sender address: the user's email, or the system address when the user has none.
                msFromEmail = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                msEntity = currentEntity

                If deliverablekeysarray.Length > 0 Then
                    For i As Int32 = 0 To deliverablekeysarray.Length - 1
                        ' An empty keys string splits into one empty element, whose conversion to
                        ' Long throws, so the call returns False.
                        currentKey = deliverablekeysarray(i)


                        d.RemoveParameters()
                        d.AddParameter("@Entity", msEntity)
                        d.AddParameter("@EntityKey", currentKey)
                        Steps = d.ExecuteDataView("sptApprovalStepGetActive")
                        If d.Populated Then
                            CurrentStep = Steps(0).Row

                            d.RemoveParameters()
                            d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                            Users = d.ExecuteDataView("sptApprovalStepUserGetList")


                            Dim StepAction As Int16 = CurrentStep("Action")
                            Dim StepSubject As String = CurrentStep("Subject")

                            If u.OverrideBlank(CurrentStep("EnableRouting"), 0, "") = 1 Then

                                ' With routing on, the step advances when the count of completed
                                ' users equals the total, for example 3 of 3.
                                Dim defUserCount As Integer = Users.Count

                                Users.RowFilter = "CompletedUser = 1"

                                If defUserCount = Users.Count Then

                                    SetupNextStep(UserKey)

                                Else

                                    If Users.Count > 0 Then
                                        ' The filter is cleared so CurrentUser is the first row of
                                        ' the full list, and the next user is the first row after
                                        ' its DisplayOrder.
                                        Users.RowFilter = ""
                                        CurrentUser = Users(0)
                                        Users.RowFilter = "DisplayOrder > " & CurrentUser("DisplayOrder")
                                    End If

                                    If Users.Count = 0 Then
                                        SetupNextStep(UserKey)
                                    Else
                                        NextUser = Users(0)

                                        ' get preferences
                                        setting = f.GetRoundStepDetail(CurrentStep("ApprovalStepKey"), "tReviewRound")
                                        ' Review-round settings are assumed here: the detail row
                                        ' and due date are read with entity tReviewRound,
                                        ' including the project calendar.
                                        Dim newDueDate As DateTime = ApprovalProcessV2.getReviewStepUserDueDate(0, u.OverrideBlank(setting("CompanyKey"), 0, ""), UserKey, "", u.OverrideBlank(setting("ProjectKey"), 0, ""), CurrentStep("ApprovalStepKey"), addAday:=True, entity:="tReviewRound")

                                        d.RemoveParameters()
                                        d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                                        d.AddParameter("@UserKey", CurrentUser("AssignedUserKey"))
                                        d.AddParameter("@NextUserKey", NextUser("AssignedUserKey"))
                                        d.AddParameter("@Comments", commentToRemove)
                                        d.AddParameter("@DateActivated", Now.ToUniversalTime)

                                        d.AddParameter("@DueDate", newDueDate.ToString)

                                        d.ExecNonQuery("sptApprovalStepUserSetNext")

                                        ' The hand-off is reported as NewStep, and Users is left
                                        ' filtered to the current user's DisplayOrder.
                                        ApprovalMoveStatus = MoveStatus.NewStep
                                        Users.RowFilter = "DisplayOrder = " & CurrentUser("DisplayOrder")

                                    End If

                                End If
                            Else
                                ' Routing off: an all-must-act step advances only when no
                                ' uncompleted users remain; any other step advances directly.
                                If u.OverrideBlank(CurrentStep("AllApprove"), 0, "") = 1 Then
                                    Users.RowFilter = "CompletedUser = 0"

                                    If Users.Count = 0 Then
                                        SetupNextStep(UserKey)
                                    End If
                                Else
                                    SetupNextStep(UserKey)
                                    Users.RowFilter = ""
                                End If


                            End If


                        End If

                    Next

                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Mails the active approvers of the current step for each comma-separated entity key.
        ''' Review rounds collect every key per user so one email covers all of that user's rounds;
        ''' other entities keep only the first key, and project requests also add the user's backup
        ''' approver. Exceptions are rethrown with their stack trace in the message.
        ''' </summary>
        Public Function NotifyApprovers(ByVal entity As String _
                                        , ByVal entityKeys As String _
                                        , ByVal messageType As String _
                                        , ByVal s As DBSession _
                                        , Optional ByVal message As String = "" _
                                        , Optional ByVal subject As String = "" _
                                        , Optional ByVal fromRoot As Boolean = False _
                                        , Optional ByVal sendToUserKey As Long = 0 _
                                        , Optional ByVal reviewCommentKey As Long = 0 _
                                        , Optional ByVal sendToAll As Boolean = False) As Int32

            Try
                Dim userList As New Hashtable
                Dim ek() As String = entityKeys.Split(",")
                Dim f As New Functions

                EmailToNames = ""

                For Each k As String In ek

                    ' A blank key becomes 0; keys with no active step are skipped silently.
                    If GetCurrentStep(u.OverrideBlank(k, 0, ""), entity) Then
                        ' With sendToAll the fresh user list stays unfiltered, so inactive users
                        ' are mailed as well; otherwise only active users, or just sendToUserKey
                        ' when it is non-zero.
                        If sendToAll = False Then
                            If u.OverrideBlank(sendToUserKey, 0, "") = 0 Then
                                Users.RowFilter = "ActiveUser = 1"
                            Else
                                Users.RowFilter = "AssignedUserKey = " & sendToUserKey
                            End If
                        End If

                        For Each dr As DataRowView In Users
                            If entity = "tReviewRound" Then
                                ' Example: user 7 on rounds 101 and 102 ends with the value
                                ' "101,102", which SendMail puts in that user's RoundKeys link
                                ' parameter.
                                If userList.ContainsKey(dr("AssignedUserKey")) Then
                                    userList(dr("AssignedUserKey")) &= "," & CurrentStep("EntityKey")
                                Else
                                    userList(dr("AssignedUserKey")) = CurrentStep("EntityKey")
                                End If
                            Else
                                If Not userList.ContainsKey(dr("AssignedUserKey")) Then
                                    userList(dr("AssignedUserKey")) = CurrentStep("EntityKey")
                                    If entity = "ProjectRequest" Then
                                        Dim requestApprovalUserRow As DataRow = f.GetUserRow(dr("AssignedUserKey"))
                                        ' A BackupApprover above 0 gets the same email unless
                                        ' already in the list.
                                        If u.OverrideNull(requestApprovalUserRow("BackupApprover"), 0) > 0 Then
                                            If Not userList.ContainsKey(requestApprovalUserRow("BackupApprover")) Then
                                                userList(requestApprovalUserRow("BackupApprover")) = CurrentStep("EntityKey")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

                Me.NotifierSendList = userList

                If entity = "tReviewRound" Then
                    EmailToNames = getUserNames(userList)
                End If

                SendMail(userList, entity, entityKeys, messageType, s, message, subject, fromRoot, reviewCommentKey)

                ' NextStep is only set by an earlier SetupNextStep on this instance; on a fresh
                ' instance the check is skipped and NoErrors is returned.
                If NextStep IsNot Nothing Then
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", NextStep("ApprovalStepKey"))
                    Dim userData As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
                    If userData.Count = 0 Then
                        Return NotifyStatus.NoApprovers
                    End If
                End If
                Return NotifyStatus.NoErrors

            Catch ex As Exception
                Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
            End Try

        End Function

        ''' <summary>
        ''' Mails a given set of step users. Each element is accessed late-bound and must expose
        ''' AssignedUserKey, ApprovalStepUserKey, ApprovalStepKey and DateActivated plus an Add
        ''' method; a missing ApprovalStepUserKey is looked up and added, and users without
        ''' DateActivated are activated before the mail goes out. All exceptions are swallowed.
        ''' </summary>
        Public Sub NotifyListOfApprovers(ByVal assignedUserKeys As Array _
                                         , ByVal entity As String _
                                         , ByVal entityKey As String _
                                         , ByVal messageType As String _
                                         , ByVal s As DBSession _
                                         , Optional ByVal message As String = "" _
                                         , Optional ByVal subject As String = "" _
                                         , Optional ByVal fromRoot As Boolean = False _
                                         , Optional ByVal approvalStepKey As Long = 0)

            Try

                Dim userList As New Hashtable
                Dim setupNewSteps As Boolean = False

                ' The caller's step key is adopted only when this instance has none, so it appears
                ' in the email links.
                If u.OverrideBlank(mlApprovalStepKey) = 0 And approvalStepKey > 0 Then
                    mlApprovalStepKey = approvalStepKey
                End If



                For Each result As Object In assignedUserKeys
                    If userList.ContainsKey(result("AssignedUserKey")) Then
                        userList(result("AssignedUserKey")) &= "," & entityKey
                    Else
                        userList(result("AssignedUserKey")) = entityKey
                    End If

                    If u.OverrideBlank(result("ApprovalStepUserKey"), 0, "") = 0 Then
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", result("ApprovalStepKey"))
                        d.AddParameter("@UserKey", result("AssignedUserKey"))
                        ' IgnoreActiveState 1 lets the lookup find the user row even when it is
                        ' not active yet.
                        d.AddParameter("@IgnoreActiveState", 1)

                        Dim stepUser As DataRow = d.ExecuteDataRow("sptApprovalStepUserGet")

                        If d.Populated Then
                            result.Add("ApprovalStepUserKey", stepUser("ApprovalStepUserKey"))
                        End If
                    End If

                    If u.OverrideBlank(result("DateActivated")) = "" Then
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepUserKey", result("ApprovalStepUserKey"))
                        d.AddParameter("@ApprovalStepKey", result("ApprovalStepKey"))
                        d.ExecNonQuery("sptApprovalStepUserUpdateActive")
                    End If

                Next

                SendMail(userList, entity, entityKey, messageType, s, message, subject, fromRoot)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Sends one email per entry in userList (user key to entity keys). Company preferences are
        ''' loaded once, on the first user, to decide whether the system address must be the sender.
        ''' Only active users with an email are mailed; the body is fetched from a page under the
        ''' emails folder with a per-entity query string and [MESSAGE] is replaced with the message.
        ''' Overridable so subclasses can change delivery.
        ''' </summary>
        Protected Overridable Sub SendMail(ByVal userList As Hashtable _
                                           , ByVal entity As String _
                                           , ByVal entityKeys As String _
                                           , ByVal messageType As String _
                                           , ByVal s As DBSession _
                                           , Optional ByVal message As String = "" _
                                           , Optional ByVal subject As String = "" _
                                           , Optional ByVal fromRoot As Boolean = False _
                                           , Optional ByVal reviewCommentKey As Long = 0)

            Try


				Dim sm As SMTP
                Dim EmailData As String = ""

                Dim Users As DataRow
                Dim Round As DataRow = Nothing
                Dim User As Object
                Dim SystemEmail As String = ""

                For Each User In userList
                    Dim f As New Functions

                    Users = f.GetUserRow(User.Key)

                    If Round Is Nothing Then
                        Round = f.GetPreferenceRow(s.CompanyKey)

                        If u.OverrideBlank(Round("ForceSystemAsFrom"), 0, "") = 1 Then
                            SystemEmail = u.OverrideBlank(Round("SystemEmail"))
                        End If
                    End If

                    If u.OverrideNull(Users("Email")).Length > 0 And u.OverrideNull(Users("Active")) = 1 Then

                        sm = New SMTP(s)


                        Dim Link = ""
                        Dim fullPageLink As String = ""

                        ' Links carry an expiry time five days from now, in server local time,
                        ' formatted as a string.
                        Dim expireDate As Date = Date.Now

                        expireDate = expireDate.AddDays(5)

                        Dim expiresTime As String = expireDate.ToString()
                        Dim roundLink As String = ""
                        Select Case entity
                            Case "tReviewRound"

                                Dim tempRound As DataRow = f.GetRound(entityKeys)
                                msEmailDirectory = "emails"

                                roundLink = "approvals"
                                Select Case messageType
                                    Case MESSAGETYPE_INVITE
                                        msEmailPage = "review_invite_others.aspx"

                                    Case MESSAGETYPE_COMMENT
                                        If u.OverrideBlank(tempRound("Platinum"), False) Then
                                            msEmailPage = "review_each_comment_plat.aspx"
                                        Else
                                            msEmailPage = "review_each_comment.aspx"
                                        End If

                                    Case MESSAGETYPE_SEND
                                        msEmailPage = "review_initial_invite.aspx"

                                    Case Else
                                        If u.OverrideBlank(tempRound("Platinum"), False) Then
                                            msEmailPage = "review_approve_plat.aspx"
                                        Else
                                            msEmailPage = "review_approve.aspx"
                                        End If
                                End Select
                                'parameters in the URL
                                Link = "CompanyKey=" & s.CompanyKey & _
                                "&UserKey=" & _
                                User.Key & _
                                "&RoundKeys=" & _
                                User.Value & _
                                "&MessageType=" & _
                                messageType & _
                                "&ApprovalStepKey=" & _
                                mlApprovalStepKey & _
                                "&ExpiresTime=" & _
                                expiresTime & _
                                "&ReviewCommentKey=" & _
                                reviewCommentKey & _
                                "&userNames=" & _
                                EmailToNames

                                msSubject = u.OverrideBlank(subject, "Deliverable Review")

                            Case "tChange"
                                msEmailDirectory = "emails"

                                ' Change order links carry Action 1 for a send and 0 for any other
                                ' type; only a send sets the approvals link.
                                Dim Action As Integer = 0
                                Select Case messageType
                                    Case MESSAGETYPE_SEND
                                        Action = 1
                                        msEmailPage = "email_change.aspx"
                                        roundLink = "approvals"
                                    Case Else
                                        msEmailPage = "email_change.aspx"
                                End Select

                                'parameters in the URL
                                Link = "CompanyKey=" & s.CompanyKey & _
                                "&UserKey=" & _
                                User.Key & _
                                "&ChangKeys=" & _
                                entityKeys & _
                                "&Action=" & _
                                Action & _
                                "&ApprovalStepKey=" & _
                                mlApprovalStepKey & _
                                "&ExpiresTime=" & _
                                expiresTime


                                msSubject = u.OverrideBlank(subject, "Change Request Review")

                            Case "ProjectRequest"
                                msEmailDirectory = "emails"


                                Select Case messageType
                                    Case MESSAGETYPE_SEND
                                        msEmailPage = "email_request.aspx"
                                        Link = "CompanyKey=" & s.CompanyKey & _
                                        "&UserKey=" & _
                                        User.Key & _
                                        "&RequestKey=" & _
                                        entityKeys & _
                                        "&Action=" & _
                                        1

                                    Case Else
                                        Link = "CompanyKey=" & s.CompanyKey & _
                                        "&UserKey=" & _
                                        User.Key & _
                                        "&RequestKey=" & _
                                        entityKeys & _
                                        "&Action=" & _
                                        0
                                        msEmailPage = "email_request.aspx"
                                End Select


                                msSubject = u.OverrideBlank(subject, "Project Request Review")
                        End Select

                        fullPageLink = u.BuildLink(u.AppUrl & "/emails/" & msEmailPage, Link)

                        ' When the body cannot be fetched, nothing is sent to this user and no
                        ' error is raised.
                        If sm.GetBodyFromURL(fullPageLink) Then
                            EmailData = u.OverrideBlank(message)
                            sm.Subject = msSubject
                            sm.ReplaceText("[MESSAGE]", EmailData)

                            If entity = "tReviewRound" Then
                                ' Review rounds take the sender from the owners of the user's
                                ' rounds, with the forced system address or the session's system
                                ' address as fallback.
                                sm.From = getFromAddress(User.value, s.UserEmail, u.OverrideBlank(SystemEmail, s.SystemEmail("system@mailer.example")))
                            Else
                                If SystemEmail.Length > 0 Then
                                    sm.From = u.OverrideBlank(SystemEmail, s.SystemEmail("system@mailer.example"))
                                Else
                                    sm.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                                End If
                            End If
                            sm.AddTo(Users("Email"), "")
                            sm.SendMail(roundLink)
                        End If
                        sm = Nothing
                    End If
                Next
            Catch ex As Exception
                Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Chooses the sender for round emails from the deliverable owners of the given keys ("|"
        ''' separators become commas). Several owner rows give the user's email, exactly one gives
        ''' that owner's email (or systemEmail when blank), and no rows keep systemEmail. Example:
        ''' keys "101|102" with owners on both rows return userEmail.
        ''' </summary>
        Protected Function getFromAddress(ByVal roundKeys As String, ByVal userEmail As String, Optional ByVal systemEmail As String = "") As String
            Dim result As String = systemEmail

            d.RemoveParameters()
            d.AddParameter("@keys", roundKeys.Replace("|", ","))

            Dim ownerResults As DataView = d.ExecuteDataView("sptReviewDeliverableGetOwner")

            If d.Populated Then
                If ownerResults.Table.Rows.Count > 1 Then
                    result = userEmail
                ElseIf ownerResults.Table.Rows.Count = 1 Then
                    result = u.OverrideBlank(ownerResults.Table.Rows(0).Item("OwnerEmail"), systemEmail)
                End If
            End If

            Return result

        End Function

        ''' <summary>
        ''' Like GetCurrentStep but without the ActiveStep filter or the user list: it takes the
        ''' first returned step and loads only its notify users.
        ''' </summary>
        Function LoadNotifyUsers(ByVal EntityKey As Long, Optional ByVal Entity As String = "tReviewRound") As Boolean

            d.RemoveParameters()
            d.AddParameter("@Entity", Entity)
            d.AddParameter("@EntityKey", EntityKey)
            Steps = d.ExecuteDataView("sptApprovalStepGetActive")
            If d.Populated Then
                CurrentStep = Steps(0).Row
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", CurrentStep("ApprovalStepKey"))
                NotifyList = d.ExecuteDataView("sptApprovalStepNotifyUserGetList")
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Mails each active notify-only user with an email in NotifyList, which must already be
        ''' loaded. The email branch follows msEntity when set, otherwise Entity, while the sender
        ''' choice follows Entity. All exceptions are swallowed, so a failed notification never
        ''' interrupts the approval move that called it.
        ''' </summary>
        Public Overridable Sub NotifyNotifyUsers(ByVal Entity As String _
                          , ByVal EntityKey As Long _
                          , ByVal messageType As String _
                          , ByVal s As DBSession _
                          , Optional ByVal message As String = "" _
                          , Optional ByVal subject As String = "" _
                          , Optional ByVal fromRoot As Boolean = False _
                          , Optional ByVal moveStatus As Integer = 0 _
                          , Optional ByVal page As Integer = 0 _
                          , Optional ByVal parentCommentKey As Integer = 0 _
                          , Optional ByVal isReplyComment As Boolean = False _
                          , Optional ByVal replyCommentKey As Long = 0)

            Try
                Dim sm As SMTP
                Dim Link As String = ""
                Dim EmailFullPage As String = ""
                Dim EmailData As String = ""

                Dim Round As DataRow = Nothing
                Dim PageClause As String = ""
                Dim SystemEmail As String = ""


                Dim f As New Functions

                ' The company preference row is read once per call; ForceSystemAsFrom 1 makes the
                ' stored SystemEmail the sender for non-round entities.
                Round = f.GetPreferenceRow(s.CompanyKey)

                If u.OverrideBlank(Round("ForceSystemAsFrom"), 0, "") = 1 Then
                    SystemEmail = u.OverrideBlank(Round("SystemEmail"))
                End If

                For Each drv As DataRowView In NotifyList

                    If u.OverrideNull(drv("Email")).Length > 0 And u.OverrideNull(drv("Active")) = 1 Then

                        Dim expireDate As Date = Date.Now

                        expireDate = expireDate.AddDays(5)

                        Dim expiresTime As String = expireDate.ToString()
                        Dim roundLink As String = ""

                        Select Case u.OverrideBlank(msEntity, Entity)
                            Case "tReviewRound"


                                Dim tempRound As DataRow = f.GetRound(EntityKey)
                                msEmailDirectory = "emails"

                                roundLink = "approvals"

                                Select Case messageType
                                    Case MESSAGETYPE_INVITE
                                        msEmailPage = "review_invite_others.aspx"

                                    Case MESSAGETYPE_COMMENT
                                        If u.OverrideBlank(tempRound("Platinum"), False) Then
                                            msEmailPage = "review_each_comment_plat.aspx"
                                        Else
                                            msEmailPage = "review_each_comment.aspx"
                                        End If

                                    Case MESSAGETYPE_SEND
                                        msEmailPage = "review_initial_invite.aspx"


                                    Case MESSAGETYPE_SEND_NOTIFY
                                        msEmailPage = "review_initial_invite_notify.aspx"
                                    Case Else
                                        If u.OverrideBlank(tempRound("Platinum"), False) Then
                                            msEmailPage = "review_approve_plat.aspx"
                                        Else
                                            msEmailPage = "review_approve.aspx"
                                        End If


                                End Select

                                ' Page is added to the round link only when above 0.
                                If page > 0 Then
                                    PageClause = "&Page=" & page
                                End If

                                'parameters in the URL
                                Link = "NotifyUserKey=" & u.OverrideBlank(drv("AssignedUserKey"), 0, "") & "&CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&RoundKeys=" & EntityKey & "&UpdateNotifyUsers=1&MessageType=" & messageType & "&ApprovalStepKey=" & mlApprovalStepKey & "&MoveStatus=" & moveStatus & PageClause & "&ParentCommentKey=" & parentCommentKey & "&ExpiresTime=" & expiresTime

                                msSubject = u.OverrideBlank(subject, "Deliverable Update")

                            Case "tChange"
                                Dim Action As Integer
                                Select Case messageType
                                    Case MESSAGETYPE_SEND
                                        Action = 1
                                    Case Else
                                        ' Change order notifications use Action 1 for a send and 2
                                        ' for everything else.
                                        Action = 2
                                End Select
                                msEmailPage = "change_request.aspx"
                                'parameters in the URL
                                Link = "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&ChangKeys=" & EntityKey & "&Action=" & Action & "&ApprovalStepKey=" & mlApprovalStepKey & "&ExpiresTime=" & expiresTime

                                msSubject = u.OverrideBlank(subject, "Change Request Review")

                            Case "ProjectRequest"
                                Select Case messageType
                                    Case MESSAGETYPE_SEND
                                        Link = "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&RequestKey=" & EntityKey & "&Action=1"
                                        msEmailPage = "email_request.aspx"

                                    Case MESSAGETYPE_APPROVE
                                        ' Project request approvals link with Action 4; sends use
                                        ' 1 and other types 0.
                                        Link = "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&RequestKey=" & EntityKey & "&Action=4"
                                        msEmailPage = "email_request.aspx"

                                    Case Else
                                        Link = "CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&RequestKey=" & EntityKey & "&Action=0"
                                        msEmailPage = "email_request.aspx"
                                End Select


                                msSubject = u.OverrideBlank(subject, "Project Request Review")
                        End Select
                        sm = New SMTP(s)
                        EmailFullPage = u.BuildLink(u.AppUrl & "/emails/" & msEmailPage, Link)

                        If s.CompanyKey = 92023 Then
                            u.writeToLog("From SendMail()) emailFullPage: " & u.OverrideBlank(EmailFullPage), "Issue408855.wjlog")
                        End If

                        If sm.GetBodyFromURL(EmailFullPage) Then
                            EmailData = u.OverrideBlank(message)
                            sm.Subject = msSubject
                            sm.ReplaceText("[MESSAGE]", EmailData)

                            ' Comment emails come from the commenting user when that user has an
                            ' email, otherwise from the round owners as for other round emails.
                            If messageType = MESSAGETYPE_COMMENT Then
                                If s.UserEmail.Length > 0 Then
                                    sm.From = s.UserEmail
                                Else
                                    sm.From = getFromAddress(EntityKey, s.UserEmail, u.OverrideBlank(SystemEmail, s.SystemEmail("system@mailer.example")))
                                End If
                            Else
                                If Entity = "tReviewRound" Then
                                    sm.From = getFromAddress(EntityKey, s.UserEmail, u.OverrideBlank(SystemEmail, s.SystemEmail("system@mailer.example")))
                                Else
                                    If SystemEmail.Length > 0 Then
                                        sm.From = u.OverrideBlank(SystemEmail, s.SystemEmail("system@mailer.example"))
                                    Else
                                        sm.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                                    End If
                                End If

                            End If
                            sm.AddTo(drv("Email"), "")

                            sm.SendMail(roundLink)

                        End If

                    End If


                Next

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Writes StartReminder for the step's users from a due date and the step's reminder
        ''' settings. The step is found by key when one is given, otherwise by entity and entity
        ''' key. Users are selected with "ActiveUser=1 OR ActiveUser=" plus activeUser, so the
        ''' default 1 keeps only active users and 0 also includes inactive ones. It always returns
        ''' False.
        ''' </summary>
        Public Shared Function SetReminder(Optional ByVal approvalStepKey As Long = 0, Optional ByVal entityKey As Long = 0, Optional ByVal entity As String = "tReviewRound", Optional ByVal activeUser As Long = 1) As Boolean

            ' updates approval and round information to set user reminder information

            Dim d As New DAL
            Dim u As New Utilities
            Dim approvalStep As DataRow
            Dim Users As DataView
            Dim user As DataRowView
            Dim setReminderDate As Date
            Dim queryString As String

            If approvalStepKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", approvalStepKey)
                approvalStep = d.ExecuteDataRow("sptApprovalStepGet")
            Else
                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                approvalStep = d.ExecuteDataRow("sptApprovalStepGetKey")
            End If


            ' Populated refers to the step query; without a step nothing is written.
            If d.Populated Then

                ' get users and see if the round is visible
                d.RemoveParameters()
                d.AddParameter("@ApprovalStepKey", approvalStep("ApprovalStepKey"))
                Users = d.ExecuteDataView("sptApprovalStepUserGetList")

                Users.RowFilter = "ActiveUser=1 OR ActiveUser=" & activeUser

                For Each user In Users

                    ' The step's due date takes precedence over the user's; users with neither are
                    ' skipped.
                    If u.OverrideBlank(approvalStep("DueDate")).Length > 0 Or u.OverrideBlank(user("DueDate")).Length > 0 Then

                        Dim dDate As DateTime

                        If u.OverrideBlank(approvalStep("DueDate")).Length > 0 Then
                            dDate = approvalStep("DueDate")
                        Else
                            dDate = user("DueDate")
                        End If

                        ' A blank ReminderType counts as -1, meaning no reminder is written.
                        If u.OverrideBlank(approvalStep("ReminderType"), -1, "") >= 0 Then


                            Select Case u.OverrideBlank(approvalStep("ReminderType"), -1, "")
                                Case 0
                                    ' Type 0 subtracts days, type 1 hours, and an interval below 1
                                    ' counts as 1. Example: due on the 10th at 17:00 with type 0
                                    ' and interval 2 gives the 8th at 17:00; with interval 0 it
                                    ' gives the 9th.
                                    setReminderDate = dDate.AddDays((-1 * IIf(u.OverrideBlank(approvalStep("ReminderInterval"), 0, "") < 1, 1, u.OverrideBlank(approvalStep("ReminderInterval"), 0, ""))))
                                Case 1
                                    setReminderDate = dDate.AddHours((-1 * IIf(u.OverrideBlank(approvalStep("ReminderInterval"), 0, "") < 1, 1, u.OverrideBlank(approvalStep("ReminderInterval"), 0, ""))))
                            End Select

                            queryString = "UPDATE tApprovalStepUser SET StartReminder = '" & setReminderDate.ToString & "' WHERE ApprovalStepUserKey = " & user("ApprovalStepUserKey")

                            d.RemoveParameters()
                            d.ExecNonQuery(Data.CommandType.Text, queryString)
                        End If

                    End If

                Next
            End If

            Return False

        End Function

        ''' <summary>
        ''' Computes a due date from a step's DaysToApprove or an existing date, moving forward over
        ''' days the project does not work and company-wide blockout days. Inputs come from the step
        ''' found by entity key, else by step key, else only the user's time zone;
        ''' prefDefaultApproveDays above 0 overrides the step's day count.
        ''' </summary>
        Public Shared Function getReviewStepUserDueDate(ByVal entityKey As Long _
                                                        , ByVal companyKey As Long _
                                                        , ByVal userKey As Long _
                                                        , Optional ByVal currentDueDate As String = "" _
                                                        , Optional ByVal currentProjectKey As Long = 0 _
                                                        , Optional ByVal currentApprovalStepKey As Long = 0 _
                                                        , Optional ByVal addAday As Boolean = False _
                                                        , Optional ByVal prefDefaultApproveDays As Integer = -1 _
                                                        , Optional ByVal entity As String = "tReviewRound") As DateTime

            Dim d As New DAL
            Dim u As New Utilities
            Dim f As New Functions

            Dim approvalStep As DataRow
            Dim approvalProject As DataRow = Nothing
            Dim workingProjectKey As Long = 0

            ' Default calendar is Monday to Friday; a project found below replaces all seven
            ' flags.
            Dim workMonday As Integer = 1
            Dim workTuesday As Integer = 1
            Dim workWednesday As Integer = 1
            Dim workThursday As Integer = 1
            Dim workFriday As Integer = 1
            Dim workSaturday As Integer = 0
            Dim workSunday As Integer = 0

            Dim dueDate As DateTime
            Dim workingDate As DateTime

            Dim hasProject As Boolean = False
            Dim currentUserDays As Integer = 0
            Dim daysToApprove As Integer = 0
            Dim stopLoop As Boolean = False
            Dim isWorkDay As Boolean = False
            Dim holidayCheck As Boolean = True
            Dim currentDayOfWeek As Integer
            Dim currentUserDueDate As String = ""
            Dim currentDueDateSet As Boolean = False
            Dim currentCount As Integer = 0
            Dim addHours As Boolean = False

            ' try to get the due date for the next user
            Dim globalBlockout As New GALTEVIO.Framework.CommonFunctions.ListManager
            globalBlockout.companyKey = companyKey
            globalBlockout.userKey = userKey
            ' Only blockout rows whose UserKey is blank are applied in the loops below;
            ' user-specific rows are ignored.
            Dim generalBlackout As GALTEVIO.Framework.CommonFunctions.BlockoutDays = globalBlockout.getBlockOutOnScheduleAll(True, True, Nothing, Nothing, Nothing, True, "ApprovalProcessV2/getReviewStepUserDueDate")
            Dim blackoutDays As DataTable = generalBlackout.blockoutCache
            ' 35 is the fallback time zone index used when the step or user row has none.
            Dim tzIndex As Integer = 35

            If entityKey > 0 Then

                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                approvalStep = d.ExecuteDataRow("sptApprovalStepGetKey")

                ' *** NOTE - current entityKey may be a round or a change or a request

                If entity = "tReviewRound" Then
                    workingProjectKey = u.OverrideBlank(approvalStep("ProjectKey"), 0, "")
                ElseIf entity = "tChange" Then
                    If approvalStep("ChangeEntity") = "Project" Then
                        workingProjectKey = u.OverrideBlank(approvalStep("ChangeEntityKey"), 0, "")
                    Else
                        workingProjectKey = 0
                    End If
                Else
                    workingProjectKey = 0
                End If

                ' DaysToApprove is the number of working days to count; blank counts as 0.
                currentCount = u.OverrideBlank(approvalStep("DaysToApprove"), 0, "")

                If IsDate(u.OverrideNull(approvalStep("DueDate"))) Then
                    currentUserDueDate = approvalStep("DueDate")
                End If

                tzIndex = u.OverrideBlank(approvalStep("TimeZoneIndex"), 35, "")

            Else

                If currentApprovalStepKey > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", currentApprovalStepKey)
                    d.AddParameter("@Entity", entity)
                    approvalStep = d.ExecuteDataRow("sptApprovalStepGetDelAllDetails")

                    ' *** NOTE - current entityKey may be a round or a change or a request

                    If entity = "tReviewRound" Then
                        workingProjectKey = u.OverrideBlank(approvalStep("ProjectKey"), 0, "")
                    ElseIf entity = "tChange" Then
                        If approvalStep("ChangeEntity") = "Project" Then
                            workingProjectKey = u.OverrideBlank(approvalStep("ChangeEntityKey"), 0, "")
                        Else
                            workingProjectKey = 0
                        End If
                    Else
                        workingProjectKey = 0
                    End If

                    currentCount = u.OverrideBlank(approvalStep("DaysToApprove"), 0, "")

                    If IsDate(u.OverrideNull(approvalStep("DueDate"))) Then
                        currentUserDueDate = approvalStep("DueDate")
                    End If

                    tzIndex = u.OverrideBlank(approvalStep("TimeZoneIndex"), 35, "")
                Else
                    Dim user As DataRow = f.GetUserRow(userKey)
                    tzIndex = u.OverrideBlank(user("TimeZoneIndex"), 35, "")
                End If

            End If

            If prefDefaultApproveDays > 0 Then
                currentCount = prefDefaultApproveDays
            End If

            ' if an entity key was passed or current approval step, get the project row if available
            If workingProjectKey > 0 Then
                hasProject = True
                approvalProject = f.GetProjectRow(workingProjectKey)
            ElseIf currentProjectKey > 0 Then
                hasProject = True
                approvalProject = f.GetProjectRow(currentProjectKey)
            End If

            ' run through projects that may have been passed in different sources

            If hasProject Then
                ' A blank flag on the project counts as 0, so that day is treated as non-working.
                workMonday = u.OverrideBlank(approvalProject("WorkMon"), 0, "")
                workTuesday = u.OverrideBlank(approvalProject("WorkTue"), 0, "")
                workWednesday = u.OverrideBlank(approvalProject("WorkWed"), 0, "")
                workThursday = u.OverrideBlank(approvalProject("WorkThur"), 0, "")
                workFriday = u.OverrideBlank(approvalProject("WorkFri"), 0, "")
                workSaturday = u.OverrideBlank(approvalProject("WorkSat"), 0, "")
                workSunday = u.OverrideBlank(approvalProject("WorkSun"), 0, "")
            End If

            ' Start date precedence: an explicit currentDueDate, then the step's existing DueDate,
            ' then today or tomorrow in UTC.
            If currentDueDate.Length > 0 Then
                ' if a due date is provided, use that as the working date
                workingDate = CDate(currentDueDate)
                currentDueDateSet = True
            Else
                If currentUserDueDate.Length > 0 Then
                    ' if the current user already has a due date, use that
                    workingDate = CDate(currentUserDueDate)
                    currentDueDateSet = True
                Else
                    ' otherwise look for a new date (usually taking the current date and adding one unless it's a starting date
                    If addAday Then
                        ' addAday starts counting tomorrow; only the start-today case later moves
                        ' the result to 5:00 PM in the step's time zone, converted to UTC.
                        workingDate = Now.AddDays(1).ToUniversalTime
                    Else
                        workingDate = Now.AddDays(0).ToUniversalTime
                        addHours = True
                    End If

                    ' A day count of 0 takes the start date as the due date, but it is still moved
                    ' to the next working day by the first loop.
                    If u.OverrideBlank(currentCount, 0, "") = 0 Then
                        ' if already completed (approve days = 0), look to set the due date to the start date
                        currentDueDateSet = True
                    End If
                End If
            End If

            If currentDueDateSet Then
                ' if the due date is set before the loop, run through the holiday loop 1 day at a time and loop through until a free day is found
                dueDate = CDate(workingDate.ToShortDateString)
                ' DayOfWeek runs from Sunday = 0 to Saturday = 6, matching the cases below.
                ' Example: a Saturday start on the default calendar moves to Sunday, then to
                ' Monday, and stops.
                currentDayOfWeek = workingDate.DayOfWeek

                ' basically just run until you find a working, non-blocked out date.
                Do While stopLoop = False

                    Select Case currentDayOfWeek
                        Case 1
                            If workMonday = 1 Then isWorkDay = True
                        Case 2
                            If workTuesday = 1 Then isWorkDay = True
                        Case 3
                            If workWednesday = 1 Then isWorkDay = True
                        Case 4
                            If workThursday = 1 Then isWorkDay = True
                        Case 5
                            If workFriday = 1 Then isWorkDay = True
                        Case 6
                            If workSaturday = 1 Then isWorkDay = True
                        Case 0
                            If workSunday = 1 Then isWorkDay = True
                    End Select


                    If isWorkDay And generalBlackout.cacheExists Then
                        For Each row In blackoutDays.Rows
                            ' Blockout start and end are cut to dates, so the check is inclusive
                            ' of both whole days.
                            Dim eStart As DateTime = CDate(row("EventStart").ToShortDateString)
                            Dim eEnd As DateTime = CDate(row("EventEnd").ToShortDateString)
                            Dim uKey = u.OverrideBlank(row("UserKey"), -1, "")

                            If uKey = -1 Then
                                If dueDate >= eStart Then
                                    If dueDate <= eEnd Then
                                        holidayCheck = False
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If

                    If isWorkDay And holidayCheck Then
                        stopLoop = True
                        If addHours Then
                            workingDate = u.ToUTCTime(CDate(workingDate.ToShortDateString & " 5:00PM"), tzIndex)
                        End If
                    Else
                        workingDate = workingDate.AddDays(1)
                        dueDate = CDate(workingDate.ToShortDateString)
                        currentDayOfWeek = workingDate.DayOfWeek
                        isWorkDay = False
                        holidayCheck = True
                    End If

                Loop

            Else
                ' if the due date is not set before the loop, run until that number of working days is reached
                dueDate = CDate(workingDate.ToShortDateString)
                currentDayOfWeek = workingDate.DayOfWeek

                ' Counts working days including the start day. Example: starting Monday with
                ' DaysToApprove 3 and no blockouts, Monday is 1, Tuesday 2 and Wednesday 3, so the
                ' result is Wednesday at 5:00 PM local time in UTC; with addAday the count starts
                ' Tuesday and ends Thursday at the current time.
                Do While currentCount <> daysToApprove

                    Select Case currentDayOfWeek
                        Case 1
                            If workMonday = 1 Then isWorkDay = True
                        Case 2
                            If workTuesday = 1 Then isWorkDay = True
                        Case 3
                            If workWednesday = 1 Then isWorkDay = True
                        Case 4
                            If workThursday = 1 Then isWorkDay = True
                        Case 5
                            If workFriday = 1 Then isWorkDay = True
                        Case 6
                            If workSaturday = 1 Then isWorkDay = True
                        Case 0
                            If workSunday = 1 Then isWorkDay = True
                    End Select


                    If isWorkDay And generalBlackout.cacheExists Then
                        For Each row In blackoutDays.Rows
                            Dim eStart As DateTime = CDate(row("EventStart").ToShortDateString)
                            Dim eEnd As DateTime = CDate(row("EventEnd").ToShortDateString)
                            Dim uKey = u.OverrideBlank(row("UserKey"), -1, "")

                            If uKey = -1 Then
                                If dueDate >= eStart Then
                                    If dueDate <= eEnd Then
                                        holidayCheck = False
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If

                    If isWorkDay And holidayCheck Then
                        daysToApprove += 1
                        ' The date advances only while the count is short, so the last counted day
                        ' is the due day.
                        If daysToApprove < currentCount Then

                            workingDate = workingDate.AddDays(1)
                            dueDate = CDate(workingDate.ToShortDateString)
                            currentDayOfWeek = workingDate.DayOfWeek

                            isWorkDay = False
                            holidayCheck = True
                        Else
                            If addHours Then
                                workingDate = u.ToUTCTime(CDate(workingDate.ToShortDateString & " 5:00PM"), tzIndex)
                            End If
                        End If
                    Else
                        workingDate = workingDate.AddDays(1)
                        dueDate = CDate(workingDate.ToShortDateString)
                        currentDayOfWeek = workingDate.DayOfWeek
                        isWorkDay = False
                        holidayCheck = True
                    End If

                Loop
            End If

            ' Returns workingDate, not dueDate, so the time component (current time or 5:00 PM
            ' converted to UTC) is kept.
            Return workingDate

        End Function

        ''' <summary>
        ''' Joins the UserName of every key in the table with commas, in Hashtable enumeration
        ''' order, which is not the insertion order. A null table gives an empty string.
        ''' </summary>
        Private Shared Function getUserNames(ByRef htEmailTo As Hashtable) As String
            Dim result As String = ""
            Dim u As New Utilities
            Dim f As New Functions

            If htEmailTo Is Nothing Then Return result

            Dim users As DataRow

            For Each user In htEmailTo
                users = f.GetUserRow(user.Key)

                If result.Length > 0 Then
                    result &= ","
                End If

                result &= u.OverrideNull(users("UserName"), "")
            Next

            Return result
        End Function

    End Class
End Namespace
