' Creates and updates review rounds, which are stored as approval steps. updateTaskForRework
' initializes the request, passes the "round" object from parms to updateRound and returns the
' built response. insertLine inserts one round through the shared data helper d, then attaches
' users to the new key. It uses default users only when no user lists were sent; otherwise it
' inserts the explicit approval and notify lists. Failures are recorded with appendError instead
' of being thrown, so processing continues and errors accumulate in the response.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects

    Partial Public Class Round
        Inherits GALTEVIO.Framework.TransactionEntryBase

#Region "Transactions (Projects \ Reviews)"

        'Save Changes to Task
        Public Function updateTaskForRework(ByVal request As ASObject) As ASObject

            ' When initRequest fails, response is already populated, so it is returned as is
            ' without touching the database.
            If Not initRequest(request, True, False) Then Return response

            ' The client sends the round under the "round" key of the request parameters.
            Dim oRound As ASObject = parms("round")

            updateRound(oRound)

            ' setResponse runs only after updateRound, so any errors appended during the update
            ' are included.
            Return setResponse()

        End Function

        'Insert a Round
        Private Function insertLine(ByVal item As Object) As Int64

            ' Keeps its default of 0 when the function leaves early, so callers see 0 for a failed
            ' insert.
            Dim oReturn As Int64
            ' Either list may be Nothing; whether both are missing decides between default users
            ' and explicit users below.
            Dim oApprovalUsers As Array = item("ApprovalUsers")
            Dim oNotifyUsers As Array = item("NotifyUsers")

            'Create Round
            d.RemoveParameters()
            ' d is reused for every call, so parameters from a previous procedure must be cleared
            ' first.
            d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, 16, u.DBValue(companyKey))
            d.AddParameter("@Entity", System.Data.SqlDbType.VarChar, 50, "tReviewRound")
            ' Links the round to the key already placed in response; a blank key becomes 0.
            d.AddParameter("@EntityKey", System.Data.SqlDbType.Int, 16, u.OverrideBlank(response("key"), 0L, ""))
            d.AddParameter("@Subject", u.OverrideBlank(item("Subject")))
            d.AddParameter("@Action", System.Data.SqlDbType.SmallInt, 16, 0)
            d.AddParameter("@Instructions", u.OverrideBlank(item("Instructions")))
            d.AddParameter("@EnableRouting", System.Data.SqlDbType.TinyInt, 16, u.OverrideBlank(item("EnableRouting"), 0L, ""))
            d.AddParameter("@AllApprove", System.Data.SqlDbType.TinyInt, 16, u.OverrideBlank(item("AllApprove"), 0L, ""))
            d.AddParameter("@DaysToApprove", System.Data.SqlDbType.Int, 16, u.OverrideBlank(item("DaysToApprove"), 0L, ""))
            d.AddParameter("@Internal", System.Data.SqlDbType.Int, 16, u.OverrideBlank(item("Internal"), 0L, ""))
            d.AddParameter("@Pause", System.Data.SqlDbType.TinyInt, 16, u.OverrideBlank(item("Pause"), 0L, ""))
            d.AddParameter("@LoginRequired", System.Data.SqlDbType.TinyInt, 16, u.OverrideBlank(item("LoginRequired"), 0L, ""))
            d.AddParameter("@SendReminder", System.Data.SqlDbType.TinyInt, 16, u.OverrideBlank(item("SendReminder"), 0L, ""))
            ' DueDate goes through DBValue instead of defaulting to 0 like the flags above.
            d.AddParameter("@DueDate", System.Data.SqlDbType.DateTime, u.DBValue(item("DueDate")))
            d.AddParameter("@ReminderType", System.Data.SqlDbType.TinyInt, u.OverrideBlank(item("ReminderType"), 0L, ""))
            d.AddParameter("@ReminderInterval", System.Data.SqlDbType.Int, u.OverrideBlank(item("ReminderInterval"), 0L, ""))
            d.AddParameter("@TimeZoneIndex", System.Data.SqlDbType.Int, u.OverrideBlank(item("TimeZoneIndex"), 0L, ""))
            d.AddParameter("@AlwaysContinueToNext", System.Data.SqlDbType.TinyInt, 16, u.OverrideBlank(item("AlwaysContinueToNext"), 0L, ""))
            ' Receives the identity of the inserted row, read back after execution.
            d.AddParameter("@oIdentity", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Output)

            d.ExecNonQuery("sptApprovalStepInsert")

            ' A negative return value aborts before any users are added; only -1 records error
            ' "-10", and other negative values exit silently.
            If d.ReturnValue < 0 Then

                If d.ReturnValue = -1 Then
                    appendError("-10", "row", "", "")
                End If

                Exit Function

            End If

            'Round created
            oReturn = u.OverrideBlank(d.GetParameterValue("@oIdentity"), 0L, "")

            ' A blank identity becomes 0, so users are attached only when a real key came back.
            If oReturn > 0 Then

                'Add Users on this Round
                If IsNothing(oApprovalUsers) And IsNothing(oNotifyUsers) Then
                    ' Defaults are used only when both lists are Nothing. If one list is present
                    ' but empty, nothing is inserted for either kind of user.
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", System.Data.SqlDbType.Int, 16, oReturn)
                    d.AddParameter("@Internal", System.Data.SqlDbType.TinyInt, u.OverrideBlank(item("Internal"), 0L, ""))
                    d.AddParameter("@EnableRouting", System.Data.SqlDbType.Int, 16, getActiveUserFlag(CInt(u.OverrideBlank(item("EnableRouting")))))
                    ' The default insert is limited to active entries and receives the
                    ' routing-derived flag computed just above.
                    d.AddParameter("@ActiveOnly", 1L)

                    d.ExecNonQuery("sptApprovalStepUserDefaultsInsert")

                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError("-11", "row", "", "")
                        End If
                    End If
                Else
                    If Not IsNothing(oApprovalUsers) Then
                        ' Each approver is inserted separately with ActiveUser 0. A failed row
                        ' records "-4" but does not stop the loop.
                        For Each oUser As ASObject In oApprovalUsers

                            d.RemoveParameters()
                            d.AddParameter("@ApprovalStepKey", System.Data.SqlDbType.Int, 16, oReturn)
                            d.AddParameter("@AssignedUserKey", System.Data.SqlDbType.Int, 16, u.DBValue(oUser.Item("AssignedUserKey")))
                            d.AddParameter("@DisplayOrder", System.Data.SqlDbType.Int, 16, u.DBValue(oUser.Item("DisplayOrder")))
                            d.AddParameter("@ActiveUser", System.Data.SqlDbType.Int, 16, 0)

                            d.ExecNonQuery("sptApprovalStepUserInsert")

                            If d.ReturnValue < 0 Then
                                If d.ReturnValue = -1 Then
                                    appendError("-4", "row", "", "")
                                End If
                            End If

                        Next
                    End If

                    ' Notify users are handled independently of approvers, so either list can be
                    ' present without the other.
                    If Not IsNothing(oNotifyUsers) Then
                        For Each oUser As ASObject In oNotifyUsers

                            d.RemoveParameters()
                            d.AddParameter("@ApprovalStepKey", System.Data.SqlDbType.Int, 16, oReturn)
                            d.AddParameter("@AssignedUserKey", System.Data.SqlDbType.Int, 16, u.DBValue(oUser.Item("AssignedUserKey")))

                            d.ExecNonQuery("sptApprovalStepNotifyInsert")

                            If d.ReturnValue < 0 Then
                                If d.ReturnValue = -1 Then
                                    appendError("-4", "row", "", "")
                                End If
                            End If

                        Next
                    End If

                End If

            End If

            ' Returns the new round key, or 0 when the identity was blank.
            Return oReturn

        End Function

#End Region

    End Class

End Namespace
