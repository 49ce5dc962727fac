' Sends the approval-workflow emails for one estimate. It picks recipients, sender, subject and
' page content from three things: the requested status, whether the current user is the estimate's
' internal or external approver, and the approval statuses stored on the estimate. sendEmail first
' loads the estimate row into the class's shared m-prefixed fields. It then builds a subject from
' a greeting and an optional project or campaign suffix, and fills an ASObject payload and a
' custom-field set. Each page is rendered through EmailV2.processEmailPage, and mail goes out only
' when that call returns a value above zero. Payload and custom fields are changed between
' renders, so each render sees whatever was set before it. Once the stored statuses show full
' approval, a final block mails the estimate's notify list and the subscribers of ESTIMATEAPPROVE.
#Region " Imports "
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports nsoftware.IPWorksSSL
#End Region

Namespace WJAPP.Modules.Projects
	Partial Public Class Estimate
		Inherits TransactionEntryBase
		Implements IValidation

		'========================================================================================================
		'==========================================================================================  EMAIL SECTION


		''' <summary>Estimate approval status codes as sendEmail reads them.</summary>
		Public Enum EstimateStatus
			''' <summary>
			''' Only 3 and 4 have members here; sendEmail compares lStatus with plain literals and
			''' also handles 1 (pending) and 2 (submitted for internal approval), which this enum
			''' does not name.
			''' </summary>
			Rejected = 3
			Approved = 4
		End Enum

		''' <summary>
		''' lStatus selects the branch: 2 notifies the internal approver of a submission, and every
		''' other value is handled by who the current user is. aid is only compared with
		''' "internalApprove". Nothing is returned, and a render that yields zero or less simply
		''' skips its send.
		''' </summary>
		Public Sub sendEmail(ByVal lEstimateKey As Long, ByVal lStatus As Short, Optional ByVal aid As String = "")
			Dim sMessageBody As String = ""
			Dim oPayload As New ASObject
			Dim oEmail As EmailV2
			Dim oCustomFields As New ASObject
			Dim bIncludeEstimateComments As Boolean
			Dim iIncludeInternalComments As Integer
			Dim lEnteredBy As Long
			Dim sSenderEmail As String
			Dim sInternalApproverEmail As String
			Dim sExternalApproverEmail As String
			Dim iInternalStatus As Short
			Dim iExternalStatus As Short

			' This flag is combined with iIncludeInternalComments = 1 in three places: whether the
			' external approver sees internal submit comments, and which of the two final renders
			' a notify-list or subscriber recipient receives.
			bIncludeEstimateComments = IIf(MyBase.hasCustomization("includeestimatecomments"), True, False)
			iIncludeInternalComments = u.OverrideBlank(f.GetPreference(companyKey, "includeInternalComments"), 0)
			' Stored in the shared field so other members of the partial class work on the
			' estimate being mailed.
			mlEstimateKey = lEstimateKey
			' Passed to the rendered page unchanged through the payload's requireLogin key.
			Dim requireLogin As Integer = u.OverrideBlank(f.GetPreference(companyKey, "EstimateExternalLoginNotRequired"), 0)


			' Parameters are cleared first because the same object is reused for the later
			' notify-list and subscriber queries, and leftover parameters would be sent with them.
			d.RemoveParameters()
			d.AddParameter("@EstimateKey", lEstimateKey)
			' The row is used below without a Nothing check, so lEstimateKey must name an existing
			' estimate.
			Dim drEstimate As DataRow = d.ExecuteDataRow("sptEstimateGet")

			Dim lProjCompanyKey As Long = u.OverrideNull(drEstimate("CompanyKey"), 0)
			miChangeOrder = u.OverrideNull(drEstimate("ChangeOrder"), 0)
			msEstimateName = u.OverrideNull(drEstimate("EstimateName"), "")
			msEstimateNumber = u.OverrideNull(drEstimate("EstimateNumber"), "")
			msProjectName = u.OverrideNull(drEstimate("ProjectName"), "")
			msProjectNumber = u.OverrideNull(drEstimate("ProjectNumber"), "")
			msClientName = u.OverrideNull(drEstimate("FullClientName"), "")
			msEstDescription = u.OverrideNull(drEstimate("EstDescription"), "")
			mdteDateAdded = u.OverrideNull(drEstimate("DateAdded"), "")
			msInternalComments = u.OverrideNull(drEstimate("InternalComments"), "")
			msExternalComments = u.OverrideNull(drEstimate("ExternalComments"), "")
			msInternalSubmitComments = u.OverrideNull(drEstimate("InternalSubmitComments"), "")
			mlInternalApprover = u.OverrideNull(drEstimate("InternalApprover"), 0)
			msInternalApproverName = u.OverrideNull(drEstimate("InternalApproverName"), "")
			mlExternalApprover = u.OverrideNull(drEstimate("ExternalApprover"), 0)
			msExternalApproverName = u.OverrideNull(drEstimate("ExternalApproverName"), "")
			iInternalStatus = u.OverrideNull(drEstimate("InternalStatus"), 0)
			iExternalStatus = u.OverrideNull(drEstimate("ExternalStatus"), 0)
			lEnteredBy = u.OverrideNull(drEstimate("EnteredBy"), 0)
			' With no entered-by email, the sender falls back to the current user's address, so
			' the later "sSenderEmail <> Me.userEmail" tests then suppress those mails.
			sSenderEmail = u.OverrideNull(drEstimate("EnteredByEmail"), Me.userEmail)
			sInternalApproverEmail = u.OverrideNull(drEstimate("InternalApproverEmail"), "")
			sExternalApproverEmail = u.OverrideNull(drEstimate("ExternalApproverEmail"), "")
			' The working total is EstimateTotal plus TaxableTotal; for example, 1000.00 and 80.00
			' give 1080.00.
			mcTotal = u.OverrideNull(drEstimate("EstimateTotal"), 0, 2) + u.OverrideNull(drEstimate("TaxableTotal"), 0, 2)
			' The submitter can differ from the person who entered the estimate; in that case the
			' rejected and cancelled paths send the submitter a second copy.
			Dim lSubmittedByKey As Long = u.OverrideNull(drEstimate("SubmittedByKey"), 0)
			Dim sSubmittedByEmail As String = u.OverrideNull(drEstimate("SubmittedByEmail"), "")
			mlProjectKey = u.OverrideNull(drEstimate("ProjectKey"), 0)
			mlLeadKey = u.OverrideNull(drEstimate("LeadKey"), 0)
			mlCampaignKey = u.OverrideNull(drEstimate("CampaignKey"), 0)
			msLeadSubject = u.OverrideNull(drEstimate("LeadSubject"), "")
			msCampaignName = u.OverrideNull(drEstimate("CampaignName"), "")
			msCampaignID = u.OverrideNull(drEstimate("CampaignID"), "")
			msClientProjectNumber = u.OverrideNull(drEstimate("ClientProjectNumber"), "")

			Dim lProjOfficeKey As Long
			Dim drProj As DataRow
			' The project's office key is used only to match subscribers whose Value selects
			' office matching; with no project it stays 0, and the match also requires the
			' subscriber's OfficeKey to be above 0, so nobody matches then.
			If mlProjectKey > 0 Then
				drProj = f.GetProjectRow(mlProjectKey)
				lProjOfficeKey = u.OverrideNull(drProj("OfficeKey"), 0)
			Else : lProjOfficeKey = 0
			End If


			' One EmailV2 instance serves every send in the call. Recipients, from, subject and
			' sendIndividual persist between sends, which is why clearRecipients is called before
			' a mail is re-addressed.
			oEmail = New EmailV2(companyKey, userKey)
			With oEmail
				' The suffix is added only for a non-blank number on an estimate that is not a
				' change order. For example, project number P-100 with ChangeOrder 0 appends the
				' localized project text plus P-100; with ChangeOrder 1 nothing is appended.
				If mlProjectKey > 0 Then
					If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
				End If
				'campaign
				If mlCampaignKey > 0 Then
					If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
				End If
			End With
			' These are the payload defaults. Later branches overwrite loginUserKey, heading and
			' action, and set aid, before their own renders.
			oPayload("heading") = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")
			oPayload("loginUserKey") = mlInternalApprover
			oPayload("requireLogin") = requireLogin
			oPayload("changeOrder") = miChangeOrder
			' Approver names go into the custom fields; some branches below re-set them with
			' "(Approved)" or "(Submitted)" appended.
			oCustomFields("internalApproverName") = msInternalApproverName
			oCustomFields("externalApproverName") = msExternalApproverName
			' Notification counts and the API notification always go to the internal approver. The
			' email is skipped when the approver is the current user, so approving one's own
			' submission sends no mail.
			If lStatus = 2 Then 'this is the submit for approval email for internal
				u.notificationCountUpdate(companyKey, userKey, Utilities.NotificationType.Estimate, lEstimateKey, mlInternalApprover, True)
				u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.Estimate, lEstimateKey, mlInternalApprover)
				oCustomFields("internalSubmitComments") = msInternalSubmitComments
				With oEmail
					If sInternalApproverEmail <> Me.userEmail Then 'internal submitted; changeComments
						sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, .localizeSubject("|36849| has been submitted for your approval|"))
						With oEmail
							If mlProjectKey > 0 Then
								If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
							End If
							'campaign
							If mlCampaignKey > 0 Then
								If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
							End If
						End With
						' The link target depends on the approver's rights: holders of
						' prjeditestimate get the edit page, others the client review page.
						Dim oRights As New Rights(mlInternalApprover, companyKey, True)
						Dim bEditor As Boolean = oRights.hasRight("prjeditestimate", True)
						'are they editor
						If Not bEditor Then
							oPayload("aid") = "client.estimates.review"
						Else
							oPayload("aid") = "projects.estimates.edit"
						End If

						oPayload("action") = 1
						Dim lReturnValue As Long

						' The page is rendered first; addressing and sending happen only when the
						' render returns a value above zero.
						lReturnValue = oEmail.processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)
						If lReturnValue > 0 Then
							oEmail.addTo(sInternalApproverEmail)
							oEmail.from = Me.userEmail
							oEmail.subject = sMessageBody
							oEmail.sendMail("approvals")
						End If
					End If
				End With
			Else	'rejection
				' Any status other than 2 lands here. The internal-approver block and the
				' external-approver block below are independent Ifs, so a user who is both
				' approvers runs both.
				If mlInternalApprover = Me.userKey Then
					If lStatus = 1 Then 'pending
						' Pending goes back to the person who entered the estimate, sent from the
						' internal approver's address, and only when that person is not the
						' current user. loginUserKey is switched to that recipient.
						If sSenderEmail.Length > 0 And sSenderEmail <> Me.userEmail Then 'pending; new template
							oCustomFields("comments") = msInternalComments
							sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")
							With oEmail
								If mlProjectKey > 0 Then
									If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
								End If
								'campaign
								If mlCampaignKey > 0 Then
									If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
								End If
								oPayload("loginUserKey") = lEnteredBy
								Dim lReturnValue As Long
								lReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)
								If lReturnValue > 0 Then
									.addTo(sSenderEmail)
									.from = sInternalApproverEmail
									.subject = sMessageBody
									.sendMail("approvals")
								End If
							End With
						End If
					End If
					' Same mail as pending. In addition, when the submitter is not the entered-by
					' user, the recipients are cleared and the submitter gets the same message.
					If lStatus = 3 Then 'rejected
						If sSenderEmail.Length > 0 And sSenderEmail <> Me.userEmail Then 'cancelled; comments
							oCustomFields("comments") = msInternalComments
							sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")
							With oEmail
								If mlProjectKey > 0 Then
									If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
								End If
								'campaign
								If mlCampaignKey > 0 Then
									If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
								End If
								oPayload("loginUserKey") = lEnteredBy
								Dim lReturnValue As Long
								lReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)

								If lReturnValue > 0 Then
									.addTo(sSenderEmail)
									.from = sInternalApproverEmail
									.subject = sMessageBody
									.sendMail("approvals")
									If lEnteredBy <> lSubmittedByKey Then
										.clearRecipients()
										.addTo(sSubmittedByEmail)
										.sendMail("approvals")
									End If
								End If
							End With
						End If
					End If
					' An approval with an external approver produces two renders. The first
					' (action 1, empty heading) goes to the external approver. The second (action
					' 0, greeting heading) goes to ESTIMATEAPPROVE subscribers. Nothing in this
					' path runs if the external approver has no email.
					If lStatus = 4 Then ' approved
						If mlExternalApprover > 0 Then 'external approval needed
							If sExternalApproverEmail.Length > 0 Then
								u.notificationCountUpdate(companyKey, userKey, Utilities.NotificationType.Estimate, lEstimateKey, mlExternalApprover, True)
								u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.Estimate, lEstimateKey, mlExternalApprover)
								' Internal comments are always included. Internal submit comments
								' reach the external approver only when either comment option is
								' on.
								If bIncludeEstimateComments Or iIncludeInternalComments = 1 Then
									oCustomFields("comments") = msInternalComments
									oCustomFields("internalSubmitComments") = msInternalSubmitComments
								Else
									oCustomFields("comments") = msInternalComments
									oCustomFields("internalSubmitComments") = ""
								End If
								oCustomFields("internalApproverName") = msInternalApproverName & " (Approved)"
								oCustomFields("externalApproverName") = msExternalApproverName & " (Submitted)"
								'subject line is different for ce
								With oEmail
									If miChangeOrder = 1 Then
										sMessageBody = .localizeSubject("|36850| Please approve this change order online |")
									Else
										sMessageBody = .localizeSubject("|36851| Please approve this estimate online |")
									End If
									If mlProjectKey > 0 Then
										If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
									End If
									'campaign
									If mlCampaignKey > 0 Then
										If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
									End If
									' In this path aid is set only for "internalApprove";
									' otherwise the payload has no aid key, since only the status
									' 2 branch sets one.
									If aid = "internalApprove" Then
										oPayload("aid") = "client.estimates.review"
									End If

									oPayload("loginUserKey") = mlExternalApprover
									oPayload("action") = 1
									oPayload("heading") = ""
									Dim lReturnValue As Long
									lReturnValue = oEmail.processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)
									If lReturnValue > 0 Then
										oEmail.addTo(sExternalApproverEmail)
										oEmail.from = sInternalApproverEmail
										oEmail.subject = sMessageBody
										oEmail.sendMail()
									End If
								End With

								' The external approver stays among the recipients after that
								' send, but each subscriber loop pass below calls clearRecipients
								' before adding anyone, so that approver is not mailed again.
								With oEmail
									oCustomFields("internalApproverName") = msInternalApproverName & " (Approved)"
									oCustomFields("externalApproverName") = msExternalApproverName & " (Submitted)"
									oCustomFields("comments") = msExternalComments
									Dim lReturnValue As Long
									oPayload("action") = 0
									oPayload("heading") = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")
									lReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)
									If lReturnValue > 0 Then
										' The subscriber subject is built with status 4 and does
										' not reuse the external approver's "please approve"
										' subject.
										sMessageBody = FormatGreeting(4, miChangeOrder, Me.userName, "")
										If mlProjectKey > 0 Then
											If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
										End If
										'campaign
										If mlCampaignKey > 0 Then
											If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
										End If
										.from = Me.userEmail
										.subject = sMessageBody
										.sendIndividual = True
										'get extra stuff people subscribed
										d.RemoveParameters()
										d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "ESTIMATEAPPROVE")
										d.AddParameter("@CompanyKey", SqlDbType.Int, lProjCompanyKey)
										d.AddParameter("@EntityKey", SqlDbType.Int, lEstimateKey)

										' Each subscriber with a valid email is mailed separately.
										' A Value of One always adds them. Two adds them only when
										' AssignedToProject is 1. Three adds them only when their
										' OfficeKey equals the project's office and is above 0.
										' For example, with project office 7, OfficeKey 7 matches,
										' but OfficeKey 0 never does. Other values add nobody, so
										' nothing is sent.
										Dim dvNotifyuser As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")
										If Not IsNothing(dvNotifyuser) Then
											For Each drRowView As Object In dvNotifyuser
												.clearRecipients()
												If u.ValidateEMail(u.OverrideNull(drRowView("Email"))) Then
													Dim lRecipients As Long = u.OverrideNull(drRowView("Value"), 0)
													Select Case lRecipients
														Case CommonEnums.IntegerConstants.One
															.addTo(u.OverrideNull(drRowView("Email")))
														Case CommonEnums.IntegerConstants.Two
															If u.OverrideNull(drRowView("AssignedToProject"), 0) = 1 Then
																.addTo(u.OverrideNull(drRowView("Email")))
															End If
														Case CommonEnums.IntegerConstants.Three
															If u.OverrideNull(drRowView("OfficeKey"), 0) = lProjOfficeKey And u.OverrideNull(drRowView("OfficeKey"), 0) > 0 Then
																.addTo(u.OverrideNull(drRowView("Email")))
															End If
													End Select
													If .recipients.Count > 0 Then
														.sendMail("approvals")
													End If
												End If
											Next
										End If

									End If
								End With

							End If
						Else
							' An internal approval with no external approver is sent like a
							' rejection: to the entered-by user, from the internal approver, plus
							' a submitter copy when the submitter differs.
							If sSenderEmail.Length > 0 And sSenderEmail <> Me.userEmail Then 'cancelled; comments
								sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")
								oCustomFields("comments") = msInternalComments
								With oEmail
									If mlProjectKey > 0 Then
										If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
									End If
									'campaign
									If mlCampaignKey > 0 Then
										If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
									End If

									oPayload("loginUserKey") = lEnteredBy
									Dim lReturnValue As Long
									lReturnValue = oEmail.processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)
									If lReturnValue > 0 Then
										.addTo(sSenderEmail)
										.from = sInternalApproverEmail
										.subject = sMessageBody
										.sendMail("approvals")
										If lEnteredBy <> lSubmittedByKey Then
											.clearRecipients()
											.addTo(sSubmittedByEmail)
											.sendMail("approvals")
										End If
									End If
								End With
							End If
						End If
					End If
				End If
				'now let's check to see if this is cancel approval for the external user and status is external rejectio
				'if so, send to both
				If mlExternalApprover = Me.userKey Then
					If lStatus = 3 Or lStatus = 4 Then
						If sSenderEmail.Length > 0 Or sInternalApproverEmail.Length > 0 Then
							oCustomFields("comments") = msExternalComments
							oCustomFields("internalApproverName") = msInternalApproverName & " (Approved)"
							oCustomFields("externalApproverName") = msExternalApproverName & " (Approved)"
							sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")
							With oEmail
								If mlProjectKey > 0 Then
									If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
								End If
								'campaign
								If mlCampaignKey > 0 Then
									If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
								End If
								' When both addresses are present, loginUserKey ends as the
								' internal approver, because that assignment runs last.
								If sSenderEmail.Length > 0 Then
									.addTo(sSenderEmail)
									oPayload("loginUserKey") = lEnteredBy
								End If

								If sInternalApproverEmail.Length > 0 Then
									.addTo(sInternalApproverEmail)
									oPayload("loginUserKey") = mlInternalApprover
								End If
								Dim lReturnValue As Long
								lReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, False, oCustomFields)
								If lReturnValue > 0 Then
									.from = sExternalApproverEmail
									.subject = sMessageBody
									.sendIndividual = True
									.sendMail("approvals")
									' The submitter copy reuses the same subject and rendered page
									' after clearing the two earlier recipients.
									If lEnteredBy <> lSubmittedByKey Then
										.clearRecipients()
										.addTo(sSubmittedByEmail)
										.sendMail("approvals")
									End If
								End If
							End With
						End If
					End If

				End If
			End If

			' Full approval is decided from the statuses read at the start, not from lStatus
			' alone. For example, with external approver 12 and ExternalStatus 4 the block runs;
			' with ExternalStatus 1 it is skipped even though lStatus is 4. With no external
			' approver, InternalStatus must be 4.
			If lStatus = 4 And ((mlExternalApprover > 0 And iExternalStatus = 4) Or (mlExternalApprover = 0 And iInternalStatus = 4)) Then 'send to everyone involved


				d.RemoveParameters()
				d.AddParameter("@EstimateKey", SqlDbType.Int, lEstimateKey)
				Dim drRow As DataRowView
				' When the notify list has rows, each row and then the subscribers are mailed;
				' with no rows, only subscribers are mailed, from the Else branch.
				Dim dvData As DataView = d.ExecuteDataView("sptEstimateNotifyGetList")
				Dim dvNotifyuser As DataView
				If dvData.Count() > 0 Then
					If mlExternalApprover > 0 And iExternalStatus = 4 Then
						'set this even though the status is currently pending
						oCustomFields("internalApproverName") = msInternalApproverName & " (Approved)"
						oCustomFields("externalApproverName") = msExternalApproverName & " (Approved)"
					End If
					With oEmail
						' Here the suffix is added without the blank-number and change-order
						' tests, and a campaign suffix replaces a project one when both keys are
						' set. With neither key set, sMessageBody keeps whatever an earlier branch
						' left in it.
						If mlProjectKey > 0 Then sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "") & .localizeSubject("|36848| for project |") & msProjectNumber
						'campaign
						If mlCampaignKey > 0 Then sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "") & .localizeSubject("|37494| for campaign |") & msCampaignID
						If lStatus = 4 And mlExternalApprover > 0 And iExternalStatus = 4 Then
							oCustomFields("comments") = msExternalComments
						End If
						If lStatus = 4 And mlExternalApprover = 0 And iInternalStatus = 4 Then
							oCustomFields("comments") = msInternalComments
						End If

						Dim lReturnValue As Long
						Dim lSecondReturnValue As Long

						' Two renders are made. The first uses the custom fields as they stand;
						' the second first sets internalSubmitComments. Recipients then get one or
						' the other by passing that render's return value as sendMail's fourth
						' argument.
						lReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, True, oCustomFields)


						oCustomFields("internalSubmitComments") = msInternalSubmitComments
						lSecondReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, True, oCustomFields)


						' Only the second render's result gates the whole send loop; the first
						' render's value is used unchecked.
						If lSecondReturnValue > 0 Then
							.from = Me.userEmail
							.subject = sMessageBody
							.sendIndividual = True
							For Each drRow In dvData
								.clearRecipients()
								If u.OverrideNull(drRow("Email"), "").Length > 0 Then
									.addTo(u.OverrideNull(drRow("Email"), ""))

									' The fuller page goes only to rows that have a UserID, no
									' OwnerCompanyKey and ClientVendorLogin 0, and only while a
									' comment option is on. For example, a row with a UserID but
									' an OwnerCompanyKey of 5 gets the first page.
									If (bIncludeEstimateComments Or iIncludeInternalComments = 1) And (u.OverrideNull(drRow("UserID"), "").Length > 0 And u.OverrideNull(drRow("OwnerCompanyKey"), "").Length = 0 And u.OverrideBlank(drRow("ClientVendorLogin"), 0, "") = 0) Then
										.sendMail("approvals", , , lSecondReturnValue)
									Else
										.sendMail("approvals", , , lReturnValue)
									End If
								End If
							Next

							d.RemoveParameters()
							d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "ESTIMATEAPPROVE")
							d.AddParameter("@CompanyKey", SqlDbType.Int, lProjCompanyKey)
							d.AddParameter("@EntityKey", SqlDbType.Int, lEstimateKey)
							'get extra stuff people subscribed
							dvNotifyuser = d.ExecuteDataView("sptNotificationIDCompanyList")
							If Not IsNothing(dvNotifyuser) Then
								For Each drRowView As Object In dvNotifyuser
									.clearRecipients()
									If u.ValidateEMail(u.OverrideNull(drRowView("Email"))) Then
										Dim lRecipients As Long = u.OverrideNull(drRowView("Value"), 0)
										Select Case lRecipients
											Case CommonEnums.IntegerConstants.One
												.addTo(u.OverrideNull(drRowView("Email")))
											Case CommonEnums.IntegerConstants.Two
												If u.OverrideNull(drRowView("AssignedToProject"), 0) = 1 Then
													.addTo(u.OverrideNull(drRowView("Email")))
												End If
											Case CommonEnums.IntegerConstants.Three
												If u.OverrideNull(drRowView("OfficeKey"), 0) = lProjOfficeKey And u.OverrideNull(drRowView("OfficeKey"), 0) > 0 Then
													.addTo(u.OverrideNull(drRowView("Email")))
												End If
										End Select
										If .recipients.Count > 0 Then
											' Subscribers have no per-user test: with either
											' comment option on, they all get the page that
											' includes submit comments.
											If (bIncludeEstimateComments Or iIncludeInternalComments = 1) Then
												.sendMail("approvals", , , lSecondReturnValue)
											Else : .sendMail("approvals", , , lReturnValue)
											End If


										End If
									End If
								Next
							End If

						End If
					End With
				Else
					' With no notify-list rows, the same pair of renders is made, but only
					' ESTIMATEAPPROVE subscribers are mailed.
					With oEmail
						If mlExternalApprover > 0 And iExternalStatus = 4 Then
							'set this even though the status is currently pending
							oCustomFields("internalApproverName") = msInternalApproverName & " (Approved)"
							oCustomFields("externalApproverName") = msExternalApproverName & " (Approved)"
						End If
						If lStatus = 4 And mlExternalApprover > 0 And iExternalStatus = 4 Then
							oCustomFields("comments") = msExternalComments
							oCustomFields("comments") = ""
						End If
						If lStatus = 4 And mlExternalApprover = 0 And iInternalStatus = 4 Then
							oCustomFields("comments") = msInternalComments
							oCustomFields("comments") = ""
						End If
						' The subject here does use the blank-number and change-order tests,
						' unlike the notify-list path above.
						sMessageBody = FormatGreeting(lStatus, miChangeOrder, Me.userName, "")

						If mlProjectKey > 0 Then
							If u.OverrideBlank(msProjectNumber, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|36848| for project |") & msProjectNumber
						End If
						'campaign
						If mlCampaignKey > 0 Then
							If u.OverrideBlank(msCampaignID, "") <> "" And miChangeOrder <> 1 Then sMessageBody += .localizeSubject("|37494| for campaign |") & msCampaignID
						End If

						Dim lReturnValue As Long
						Dim lSecondReturnValue As Long

						'extra stuff
						lReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, True, oCustomFields)


						oCustomFields("internalSubmitComments") = msInternalSubmitComments
						lSecondReturnValue = .processEmailPage(EmailV2.EmailType.ESTIMATECOMPLETE, lEstimateKey, oPayload, True, oCustomFields)
						'if just the two people involved in the estimate (save the pending template)

						If lSecondReturnValue > 0 Then
							.from = Me.userEmail
							.subject = sMessageBody
							.sendIndividual = True
							'get extra stuff people subscribed
							d.RemoveParameters()
							d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "ESTIMATEAPPROVE")
							d.AddParameter("@CompanyKey", SqlDbType.Int, lProjCompanyKey)
							d.AddParameter("@EntityKey", SqlDbType.Int, lEstimateKey)
							dvNotifyuser = d.ExecuteDataView("sptNotificationIDCompanyList")
							' This loop is gated on Populated after the query rather than on a
							' Nothing check of the view.
							If d.Populated Then
								For Each drRowView As Object In dvNotifyuser
									.clearRecipients()
									If u.ValidateEMail(u.OverrideNull(drRowView("Email"))) Then
										Dim lRecipients As Long = u.OverrideNull(drRowView("Value"), 0)
										Select Case lRecipients
											Case CommonEnums.IntegerConstants.One
												.addTo(u.OverrideNull(drRowView("Email")))
											Case CommonEnums.IntegerConstants.Two
												If u.OverrideNull(drRowView("AssignedToProject"), 0) = 1 Then
													.addTo(u.OverrideNull(drRowView("Email")))
												End If
											Case CommonEnums.IntegerConstants.Three
												If u.OverrideNull(drRowView("OfficeKey"), 0) = lProjOfficeKey And u.OverrideNull(drRowView("OfficeKey"), 0) > 0 Then
													.addTo(u.OverrideNull(drRowView("Email")))
												End If
										End Select
										If .recipients.Count > 0 Then
											' The same comment-option rule as the notify-list path
											' picks which of the two renders each subscriber
											' receives.
											If (bIncludeEstimateComments Or iIncludeInternalComments = 1) Then
												.sendMail("approvals", , , lSecondReturnValue)
											Else : .sendMail("approvals", , , lReturnValue)
											End If
										End If
									End If
								Next
							End If
						End If
					End With
				End If

			End If

		End Sub



	End Class
End Namespace
