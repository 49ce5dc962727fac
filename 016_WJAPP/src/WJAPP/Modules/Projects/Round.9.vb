' Saves a review round sent from the client and answers with the round as stored. If the
' deliverable key is negative, the deliverable is inserted first. The round is then either copied
' from the deliverable's previous round (a new round with WorkflowType 1) or saved through
' updateRound, and approval steps come from the deliverable type definitions, from the company's
' internal and client review preferences, or from the submitted step rows. A negative ProjectKey
' switches every history entry to the campaign form. The shared dataAccess parameter list is
' cleared before each stored procedure call, and response("key") carries the round key from the
' save to the step, file and final getDataFromDB steps.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Round
    Inherits GALTEVIO.Framework.TransactionEntryBase

#Region "Data Management"
    ''' <summary>
    ''' Works on the round in parms("rounds"), the step rows in parms("steps") and the files in
    ''' parms("files"). Exceptions inside the Try block are recorded and still end in setResponse.
    ''' An exception while inserting the deliverable happens before the Try and leaves the method.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
        ' When initRequest reports failure, the current response is returned as is, without
        ' setResponse and without any database call.
        If initRequest(request) = False Then Return response
        Dim round As ASObject = parms("rounds")
        Dim extendedHistoryKey As Object = New Object
        Dim extendedHistory As New ASObject
        Dim hasExtendedHistory As Boolean = False

        'Update Target Deliverable
        Dim deliverableKey As Long = OverrideBlank(round("ReviewDeliverableKey"), 0, "")

        ' A negative project key is treated as the campaign case. Every LogEvent call below then
        ' passes 0 as the project key and the negated value as its last argument, so -42 is logged
        ' as 42.
        Dim projectKey As Long = OverrideBlank(round("ProjectKey"), 0, "")
        If projectKey < 0 Then
            hasExtendedHistory = True
        End If
        ' A negative deliverable key means the deliverable is inserted here first, and the round
        ' below is saved against the key the database returns.
        If deliverableKey < 0 Then


            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, deliverableKey)
            dataAccess.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            dataAccess.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(projectKey, 0))
            dataAccess.AddParameter("@OwnerUserKey", SqlDbType.Int, 16, DBValue(round("OwnerUserKey"), 0))
            dataAccess.AddParameter("@DeliverableName", DBValue(round("DeliverableName")))
            dataAccess.AddParameter("@Description", DBValue(round("Description")))
            dataAccess.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, DBValue(round("DueDate")))
            ' A deliverable inserted here always starts unapproved, with no approval date and not
            ' completed, whatever the client sent.
            dataAccess.AddParameter("@Approved", SqlDbType.TinyInt, 16, 0)
            dataAccess.AddParameter("@ApprovedDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
            dataAccess.AddParameter("@Completed", SqlDbType.TinyInt, 16, 0)
            dataAccess.ExecNonQuery("sptReviewDeliverableUpdate")

            ' The procedure's return value becomes the real key. It is written back into round
            ' because updateLabel is later called with round("ReviewDeliverableKey"), and the
            ' local copy is used by every later call in this method.
            round("ReviewDeliverableKey") = dataAccess.ReturnValue
            deliverableKey = round("ReviewDeliverableKey")
            ' The two history entries differ only in project key and wording. The campaign form
            ' logs project key 0, the word campaign and the positive key as the last argument.
            If hasExtendedHistory = True Then
                eventLogger.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Project Deliverable Added", 0, "Deliverable " & round("DeliverableName") & " was added to the campaign", OverrideBlank(round("ProjectNumber"), ""), "", projectKey * -1)
            Else
                eventLogger.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Project Deliverable Added", OverrideBlank(round("ProjectKey"), 0, ""), "Deliverable " & round("DeliverableName") & " was added to the project", OverrideBlank(round("ProjectNumber"), ""))
            End If

            ' deliverableUpdatedRTN runs after the key has been replaced, so it receives the
            ' stored key and not the negative one.
            deliverableUpdatedRTN(round("ReviewDeliverableKey"))
        End If
        Try
            dataAccess.RemoveParameters()
            'Add New Round
            If OverrideBlank(round("ReviewRoundKey"), -1, "") < 0 And OverrideBlank(round("WorkflowType"), 0, "") = 1 Then
                ' A ReviewRoundKey that is negative (blank falls back to -1 here) together with
                ' WorkflowType 1 creates the round by copying. Everything else goes through
                ' updateRound, including new rounds of other workflow types. Example: a blank key
                ' with WorkflowType 1 copies, while a blank key with WorkflowType 0 saves the
                ' round and builds steps from preferences.
                dataAccess.RemoveParameters()
                dataAccess.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, deliverableKey)
                ' IncludeFileFromLastRound is passed as CopyFiles, with 0 as the blank fallback.
                dataAccess.AddParameter("@CopyFiles", OverrideBlank(round("IncludeFileFromLastRound"), 0, ""))
                dataAccess.ExecNonQuery("sptReviewRoundCopy")
                ' The copy's return value is the new round's key. It goes into response("key") so
                ' the file update and the final getDataFromDB work on the new round.
                response("key") = dataAccess.ReturnValue

                dataAccess.RemoveParameters()
                dataAccess.AddParameter("@ReviewRoundKey", dataAccess.ReturnValue)
                ' The new round's row is read back only to put its RoundName into the history
                ' text, using "A new round" when the name is null.
                Dim dr As DataRow = dataAccess.ExecuteDataRow("sptReviewRoundGet")

                If hasExtendedHistory = True Then
                    eventLogger.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Deliverable Round Added", 0, OverrideNull(dr("RoundName"), "A new round") & " was added on Deliverable " & round("DeliverableName"), OverrideBlank(round("ProjectNumber"), ""), "", projectKey * -1)
                Else
                    eventLogger.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Deliverable Round Added", OverrideBlank(round("ProjectKey"), 0, ""), OverrideNull(dr("RoundName"), "A new round") & " was added on Deliverable " & round("DeliverableName"), OverrideBlank(round("ProjectNumber"), ""))
                End If
                deliverableUpdatedRTN(deliverableKey)
                ' Submitted files are copied one by one into an ArrayList, indexes 0 to length -
                ' 1, before updateFile. An empty array gives an empty list.
                If parms("files") IsNot Nothing Then
                    Dim lfiles As New ArrayList
                    For i As Integer = 0 To parms("files").length - 1
                        lfiles.Add(parms("files")(i))
                    Next
                    ' Files are attached to the copied round, using response("key") with 0 as the
                    ' blank fallback.
                    updateFile(lfiles, OverrideBlank(response("key"), 0, ""))
                End If

            Else
                ' updateRound serves both new and existing rounds here. response("key") is read
                ' straight after it, so the saved round's key must be there by then, and all the
                ' step and file work below depends on it.
                updateRound(round)
                Dim roundKey As Long = response("key")
                ' update any approval steps that are set
                dataAccess.RemoveParameters()
                dataAccess.AddParameter("@ReviewDeliverableKey", deliverableKey)
                ' The deliverable row is read to learn whether its type defines approval steps and
                ' which DeliverableTypeKey they come from.
                Dim dr As DataRow = dataAccess.ExecuteDataRow("sptReviewDeliverableGet")

                ' When the deliverable has approval step definitions (a null count counts as 0),
                ' those definitions are used instead of both the preference-based steps and the
                ' submitted step rows. This path logs no history entry and does not call
                ' deliverableUpdatedRTN.
                If OverrideNull(dr("ApprovalStepCount"), 0) > 0 Then
                    ' create new approval steps using the deliverable type defs
                    dataAccess.RemoveParameters()
                    dataAccess.AddParameter("@DefEntity", "DeliverableType")
                    dataAccess.AddParameter("@DefEntityKey", dr("DeliverableTypeKey"))
                    dataAccess.AddParameter("@Entity", "tReviewRound")
                    dataAccess.AddParameter("@EntityKey", roundKey)
                    dataAccess.AddParameter("@UserKey", userKey)
                    dataAccess.AddParameter("@UpdateStatus", 0)
                    ' Steps are created for this round as entity tReviewRound, on behalf of the
                    ' current user, with UpdateStatus 0.
                    dataAccess.ExecNonQuery("sptApprovalStepV2CreateFromDef")

                    ' recalculate step sequence numbers based on new steps
                    dataAccess.RemoveParameters()
                    dataAccess.AddParameter("@ReviewDeliverableKey", deliverableKey)
                    ' The resequencing call gets only the deliverable key, so it covers the whole
                    ' deliverable rather than this round alone.
                    dataAccess.ExecNonQuery("sptReviewRoundUpdateSequence")
                Else
                    ' When an error has already been recorded, no steps, label update or history
                    ' entry are written, but files and getDataFromDB still run.
                    If errorsExist = False Then
                        ' New rounds get their steps from the company review preferences. A round
                        ' key of 0 or more (blank falls back to -1 here) takes its steps from
                        ' parms("steps") instead.
                        If OverrideBlank(round("ReviewRoundKey"), -1, "") < 0 Then
                            ' dfr holds the company's internal and client review defaults. userDr
                            ' supplies the user's time zone, and the class's timeZoneIndex is used
                            ' when that is null.
                            Dim dfr As DataRow = eventLogger.GetPreferenceRow(companyKey)
                            Dim userDr As DataRow = eventLogger.GetUserRow(userKey)
                            ' ReviewStepOptions picks the default steps: 2 adds only an internal
                            ' step, 1 only a client step, and 0 an internal step followed by a
                            ' client step. Any other value adds none. Each step also needs its
                            ' InternalReview or ClientReview flag to be above 0.
                            If round("ReviewStepOptions") = 2 Then
                                If OverrideBlank(round("InternalReview"), 0, "") > 0 Then
                                    Dim ev As New ASObject
                                    ' With routing enabled (preference value 1) the step is stored
                                    ' without a due date. Otherwise a due date is computed up
                                    ' front from the days-to-approve preference.
                                    If OverrideNull(dfr("InternalReviewEnableRouting"), 0) = 1 Then
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Internal Review"

                                        ev("Instructions") = OverrideNull(dfr("InternalReviewInstructions"))

                                        ev("EnableRouting") = OverrideNull(dfr("InternalReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("InternalReviewAllApprove"), 0)
                                        ' Null preferences fall back to 3 days to approve and a
                                        ' reminder interval of 2. The other flags fall back to 0.
                                        ev("DaysToApprove") = OverrideNull(dfr("InternalReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("InternalReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("InternalReviewSendReminder"), 0)
                                        ev("Pause") = OverrideNull(dfr("InternalReviewPause"), 0)
                                        ev("Internal") = 1
                                        ev("ReminderType") = OverrideNull(dfr("InternalReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("InternalReviewReminderInterval"), 2)
                                        ev("DueDate") = DBNull.Value

                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    Else

                                        ' The due date is computed with the days-to-approve value
                                        ' falling back to 0 through OverrideBlank, while the
                                        ' stored DaysToApprove falls back to 3 through
                                        ' OverrideNull.
                                        Dim curapprovaldate As Date = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, companyKey, userKey, "", projectKey, 0, False, CInt(OverrideBlank(dfr("InternalReviewDaysToApprove"), 0, "")), "tReviewRound")

                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Internal Review"

                                        ev("Instructions") = OverrideNull(dfr("InternalReviewInstructions"))

                                        ev("EnableRouting") = OverrideNull(dfr("InternalReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("InternalReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("InternalReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("InternalReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("InternalReviewSendReminder"), 0)
                                        ev("Pause") = OverrideNull(dfr("InternalReviewPause"), 0)
                                        ev("Internal") = 1
                                        ev("ReminderType") = OverrideNull(dfr("InternalReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("InternalReviewReminderInterval"), 2)
                                        ' The computed date is stored as text via Date.ToString,
                                        ' so its format follows the current culture.
                                        ev("DueDate") = curapprovaldate.ToString

                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    End If
                                    ' insertLine is the same routine updateDM uses for inserting
                                    ' submitted step rows; here it is fed a step built from
                                    ' preferences.
                                    insertLine(ev)
                                End If
                            End If
                            ' Client steps differ from internal ones in that Pause and Internal
                            ' are always 0. The ClientReview flag is read with OverrideNull,
                            ' whereas InternalReview uses OverrideBlank.
                            If round("ReviewStepOptions") = 1 Then
                                If OverrideNull(round("ClientReview"), 0) > 0 Then
                                    Dim ev As New ASObject
                                    If OverrideNull(dfr("ClientReviewEnableRouting"), 0) = 1 Then
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Client Review"
                                        ev("Instructions") = OverrideNull(dfr("ClientReviewInstructions"))
                                        ev("EnableRouting") = OverrideNull(dfr("ClientReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("ClientReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("ClientReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("ClientReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("ClientReviewSendReminder"), 0)
                                        ev("Pause") = 0
                                        ev("Internal") = 0
                                        ev("ReminderType") = OverrideNull(dfr("ClientReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("ClientReviewReminderInterval"), 2)
                                        ev("DueDate") = DBNull.Value
                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    Else
                                        ' Same due-date rule as for internal steps, driven by the
                                        ' client days-to-approve preference.
                                        Dim curapprovaldate As Date = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, companyKey, userKey, "", projectKey, 0, False, CInt(OverrideBlank(dfr("ClientReviewDaysToApprove"), 0, "")), "tReviewRound")
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Client Review"
                                        ev("Instructions") = OverrideNull(dfr("ClientReviewInstructions"))
                                        ev("EnableRouting") = OverrideNull(dfr("ClientReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("ClientReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("ClientReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("ClientReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("ClientReviewSendReminder"), 0)
                                        ev("Pause") = 0
                                        ev("Internal") = 0
                                        ev("ReminderType") = OverrideNull(dfr("ClientReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("ClientReviewReminderInterval"), 2)
                                        ev("DueDate") = curapprovaldate.ToString
                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    End If
                                    insertLine(ev)
                                End If
                            End If


                            ' Option 0 builds both steps by the same rules as options 2 and 1. The
                            ' internal step is inserted first, so when both flags are set the
                            ' internal step precedes the client step.
                            If round("ReviewStepOptions") = 0 Then
                                If OverrideBlank(round("InternalReview"), 0, "") > 0 Then
                                    Dim ev As New ASObject
                                    If OverrideNull(dfr("InternalReviewEnableRouting"), 0) = 1 Then
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Internal Review"
                                        ev("Instructions") = OverrideNull(dfr("InternalReviewInstructions"))
                                        ev("EnableRouting") = OverrideNull(dfr("InternalReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("InternalReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("InternalReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("InternalReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("InternalReviewSendReminder"), 0)
                                        ev("Pause") = OverrideNull(dfr("InternalReviewPause"), 0)
                                        ev("Internal") = 1
                                        ev("ReminderType") = OverrideNull(dfr("InternalReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("InternalReviewReminderInterval"), 2)
                                        ev("DueDate") = DBNull.Value
                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    Else
                                        Dim curapprovaldate As Date = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, companyKey, userKey, "", projectKey, 0, False, CInt(OverrideBlank(dfr("InternalReviewDaysToApprove"), 0, "")), "tReviewRound")
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Internal Review"
                                        ev("Instructions") = OverrideNull(dfr("InternalReviewInstructions"))
                                        ev("EnableRouting") = OverrideNull(dfr("InternalReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("InternalReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("InternalReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("InternalReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("InternalReviewSendReminder"), 0)
                                        ev("Pause") = OverrideNull(dfr("InternalReviewPause"), 0)
                                        ev("Internal") = 1
                                        ev("ReminderType") = OverrideNull(dfr("InternalReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("InternalReviewReminderInterval"), 2)
                                        ev("DueDate") = curapprovaldate.ToString
                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    End If
                                    insertLine(ev)
                                End If


                                ' The client step is checked independently of the internal one, so
                                ' option 0 with only ClientReview set creates just the client
                                ' step.
                                If OverrideNull(round("ClientReview"), 0) > 0 Then
                                    Dim ev As New ASObject
                                    If OverrideNull(dfr("ClientReviewEnableRouting"), 0) = 1 Then
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Client Review"
                                        ev("Instructions") = OverrideNull(dfr("ClientReviewInstructions"))
                                        ev("EnableRouting") = OverrideNull(dfr("ClientReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("ClientReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("ClientReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("ClientReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("ClientReviewSendReminder"), 0)
                                        ev("Pause") = 0
                                        ev("Internal") = 0
                                        ev("ReminderType") = OverrideNull(dfr("ClientReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("ClientReviewReminderInterval"), 2)
                                        ev("DueDate") = DBNull.Value
                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    Else
                                        Dim curapprovaldate As Date = GALTEVIO.Framework.Common.ApprovalProcessV2.getReviewStepUserDueDate(0, companyKey, userKey, "", projectKey, 0, False, CInt(OverrideBlank(dfr("ClientReviewDaysToApprove"), 0, "")), "tReviewRound")
                                        ev("ReviewRoundKey") = response("key")
                                        ev("Subject") = "Client Review"
                                        ev("Instructions") = OverrideNull(dfr("ClientReviewInstructions"))
                                        ev("EnableRouting") = OverrideNull(dfr("ClientReviewEnableRouting"), 0)
                                        ev("AllApprove") = OverrideNull(dfr("ClientReviewAllApprove"), 0)
                                        ev("DaysToApprove") = OverrideNull(dfr("ClientReviewDaysToApprove"), 3)
                                        ev("LoginRequired") = OverrideNull(dfr("ClientReviewLoginRequired"), 0)
                                        ev("SendReminder") = OverrideNull(dfr("ClientReviewSendReminder"), 0)
                                        ev("Pause") = 0
                                        ev("Internal") = 0
                                        ev("ReminderType") = OverrideNull(dfr("ClientReviewReminderType"), 0)
                                        ev("ReminderInterval") = OverrideNull(dfr("ClientReviewReminderInterval"), 2)
                                        ev("DueDate") = curapprovaldate.ToString
                                        ev("TimeZoneIndex") = OverrideNull(userDr("TimeZone"), timeZoneIndex)
                                        ev("AlwaysContinueToNext") = 0
                                    End If
                                    insertLine(ev)
                                End If
                            End If

                            ' updateLabel gets the deliverable key from round, which already holds
                            ' the stored key when the deliverable was inserted in this request.
                            updateLabel(round("ReviewDeliverableKey"))

                            dataAccess.RemoveParameters()
                            dataAccess.AddParameter("@ReviewRoundKey", response("key"))
                            ' The saved round is read back for its RoundName, and a null name is
                            ' logged as "A New round".
                            Dim drround As DataRow = dataAccess.ExecuteDataRow("sptReviewRoundGet")

                            ' Same campaign and project split as for the deliverable history
                            ' entry.
                            If hasExtendedHistory = True Then
                                eventLogger.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Deliverable Round Added", 0, OverrideNull(drround("RoundName"), "A New round") & " was added to Deliverable " & round("DeliverableName"), OverrideBlank(round("ProjectNumber"), ""), "", projectKey * -1)
                            Else
                                eventLogger.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Deliverable Round Added", OverrideBlank(round("ProjectKey"), 0, ""), OverrideNull(drround("RoundName"), "A New round") & " was added to Deliverable " & round("DeliverableName"), OverrideBlank(round("ProjectNumber"), ""))
                            End If
                            deliverableUpdatedRTN(deliverableKey)
                        Else
                            ' An existing round takes its steps from the submitted parms("steps")
                            ' rows, which updateDM processes with insertLine, updateLine and
                            ' deleteLine as callbacks.
                            Dim lm As New GALTEVIO.Framework.DataManager(parms("steps"))
                            ' Here the fallback is 0 rather than -1, so a blank key also reaches
                            ' setParentKey. That call is given the column name, 0 and the round
                            ' key from response("key").
                            If OverrideBlank(round("ReviewRoundKey"), 0, "") = 0 Then
                                lm.setParentKey("ReviewRoundKey", 0, response("key"))
                            End If

                            ' The key map returned by updateDM is sent back in response("keyMap").
                            response("keyMap") = updateDM(lm, "steps", "ReviewRoundKey", AddressOf insertLine, AddressOf updateLine, AddressOf deleteLine)
                        End If
                    End If
                End If

                ' Unlike the copy branch, the files array is passed to updateFile as received, not
                ' copied into an ArrayList.
                If parms("files") IsNot Nothing Then updateFile(parms("files"), OverrideBlank(response("key"), 0, ""))
            End If
            ' Both branches end by calling getDataFromDB with response("key").
            getDataFromDB(response("key"))
        Catch ex As Exception
            ' Only the exception message is kept, tagged "row". Database calls made before the
            ' failure are not undone here.
            appendError(ex.Message, "row")
        End Try
        ' setResponse builds the reply in both the success and the error case.
        Return setResponse()

    End Function
#End Region

End Class
End Namespace
