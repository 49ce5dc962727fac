' Applies one set of changes from a request's options to every user in a comma-separated key list.
' updateMultiple first refuses the whole request if any non-blank key is not a whole number. It
' then reads change flags from options: most true flags add a column assignment either to a SET
' list for tUser or to one for tUserPreference, or add statements to a service or GL company
' batch. Security group, team and notification changes run as soon as they are reached, and the
' collected statements run at the end in a fixed order. Any exception ends the remaining steps,
' and its message goes to appendError before setResponse builds the reply.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.Mail

Namespace WJAPP.Modules.Admin
    Partial Public Class Employee
        Inherits RemoteObjectHandler
        Implements IValidation

        Public Function updateMultiple(ByVal request As ASObject) As ASObject
            ' If initRequest returns False, the method returns response at once and nothing below
            ' runs.
            If Not initRequest(request, True, False) Then Return response
            packageSetup(data, "", "", "ShowICTSetup")

            Try
                Dim options As ASObject = CType(parms.Item("options"), ASObject)

                ' userKeys is the comma-separated list of target users; the same string is reused
                ' in every IN (...) clause and split for the per-user loops.
                Dim userKeys As String = CType(parms.Item("UserKeys"), String)
                Dim uKey As String

                Dim updateString As String = ""
                Dim boolString As String = ""
                Dim usServices As String = ""
                Dim usGLC As String = ""
                Dim strSql As String = ""

                Dim parsedKey As Long
                ' Every non-blank entry must parse as a Long or the whole request is refused
                ' before anything is written. Blank entries, as in "12,,15", are dropped from the list.
                For Each keyPart As String In Split(userKeys, ",")
                    If Trim(keyPart).Length > 0 AndAlso Not Long.TryParse(Trim(keyPart), parsedKey) Then
                        Throw New ArgumentException("Invalid user key list.")
                    End If
                Next
                ' Blank parts are removed but kept parts are not trimmed, so " 12, ,15" becomes "
                ' 12,15"; the leading space is harmless inside the IN lists and the generated
                ' statements.
                userKeys = String.Join(",", Array.FindAll(Split(userKeys, ","), Function(part) Trim(part).Length > 0))

                ' updateString collects "Column = value" pairs for tUser, each joined by ", " only
                ' when something is already present; for example, turning on changeTimezone and
                ' changeOffice yields "TimeZoneIndex = …, OfficeKey = …". It is applied once at
                ' the end.
                If CType(options.Item("defaultGLCompany"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "GLCompanyKey = " & u.SQLValue(options.Item("DefaultGLCompanyKey"), 0)
                End If

                ' GL company access changes are only collected into usGLC here and executed as one
                ' batch after every other write.
                If CType(options.Item("changeGLCompany"), Boolean) = True Then
                    ' A GLCompanyAccess of 1 grants access to each listed user; any other value
                    ' removes that GL company from all of them in a single DELETE.
                    If options.Item("GLCompanyAccess") = 1 Then

                        Dim tempStringArray() As String = Split(userKeys, ",")
                        Dim glCompanyKey As Long = u.OverrideBlank(options.Item("GLCompanyKey"), 0, "")

                        For Each uKey In tempStringArray
                            ' The IF NOT EXISTS guard stops a second row being added when a user
                            ' already has access or a key appears twice. The INSERT has no column
                            ' list, so it relies on the table's columns being in the order user
                            ' key, then GL company key.
                            usGLC += " IF NOT EXISTS (SELECT 1 FROM tUserGLCompanyAccess WHERE UserKey = " & uKey & " AND GLCompanyKey = " & glCompanyKey.ToString() & ") INSERT INTO tUserGLCompanyAccess VALUES (" & uKey & "," & glCompanyKey.ToString() & ")"
                        Next
                    Else
                        usGLC += " DELETE FROM tUserGLCompanyAccess WHERE UserKey IN (" & userKeys & ") AND GLCompanyKey = " & u.SQLValue(options.Item("GLCompanyKey"), 0)
                    End If
                End If

                If CType(options.Item("changeTimezone"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "TimeZoneIndex = " & u.SQLValue(options.Item("TimeZoneIndex"), 0)
                End If
                If CType(options.Item("changeUserCulture"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "UserCulture = " & u.SQLValue(options.Item("UserCulture"), 0)
                End If

                If CType(options.Item("changeTimeApprover"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "TimeApprover = " & u.SQLValue(options.Item("TimeApproverKey"), 0)
                End If

                If CType(options.Item("changeCalendarApprover"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "CalendarApprover = " & u.SQLValue(options.Item("CalendarApproverKey"), 0)
                End If

                If CType(options.Item("changeBackupApprover"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    ' With addUpdate false the backup approver is cleared to NULL instead of being
                    ' set to BackupApproverKey.
                    If CType(options.Item("addUpdate"), Boolean) = True Then
                        updateString += "BackupApprover = " & u.SQLValue(options.Item("BackupApproverKey"), 0)
                    Else
                        updateString += "BackupApprover = NULL"
                    End If
                End If
                If CType(options.Item("changeExpenseApprover"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "ExpenseApprover = " & u.SQLValue(options.Item("ExpenseApprover"), 0)
                End If
                If CType(options.Item("changeCreditCardApprover"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "CreditCardApprover = " & u.SQLValue(options.Item("CreditCardApprover"), 0)
                End If

                ' boolString collects assignments for tUserPreference rather than tUser, and is
                ' applied in its own UPDATE later.
                If CType(options.Item("changeRequireMinimum"), Boolean) = True Then
                    If boolString.Length > 0 Then boolString += ", "
                    boolString += "RequireMinimumHours = " & u.SQLValue(options.Item("RequireMinimumHoursPerDay"), 0)
                End If

                ' The seven daily hour values are always written together, so days left out of
                ' options are still overwritten.
                If CType(options.Item("changeHours"), Boolean) = True Then
                    If boolString.Length > 0 Then boolString += ", "
                    boolString += "HoursMonday = " & u.SQLValue(options.Item("MondayHours"), 0) & ", "
                    boolString += "HoursTuesday = " & u.SQLValue(options.Item("TuesdayHours"), 0) & ", "
                    boolString += "HoursWednesday = " & u.SQLValue(options.Item("WednesdayHours"), 0) & ", "
                    boolString += "HoursThursday = " & u.SQLValue(options.Item("ThursdayHours"), 0) & ", "
                    boolString += "HoursFriday = " & u.SQLValue(options.Item("FridayHours"), 0) & ", "
                    boolString += "HoursSaturday = " & u.SQLValue(options.Item("SaturdayHours"), 0) & ", "
                    boolString += "HoursSunday = " & u.SQLValue(options.Item("SundayHours"), 0)
                End If

                ' The security group column is set in the tUser update later, but
                ' sptTaskUserUpdateSecurityGroup runs immediately, once per key, so it runs before
                ' tUser itself changes.
                If CType(options.Item("changeSecurityGroup"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "SecurityGroupKey = " & u.SQLValue(options.Item("SecurityGroupKey"), 0)

                    Dim tempStringArray() As String = Split(userKeys, ",")

                    For Each uKey In tempStringArray
                        d.RemoveParameters()
                        d.AddParameter("@UserKey", uKey)
                        d.AddParameter("@SecurityGroupKey", u.SQLValue(options.Item("SecurityGroupKey"), 0))
                        d.ExecNonQuery(CommandType.StoredProcedure, "sptTaskUserUpdateSecurityGroup")
                    Next
                End If

                If CType(options.Item("changeDepartment"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "DepartmentKey = " & u.SQLValue(options.Item("DepartmentKey"), 0)
                End If

                If CType(options.Item("changeOffice"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "OfficeKey = " & u.SQLValue(options.Item("OfficeKey"), 0)
                End If

                ' All three parts of this condition must hold: the change flag, a positive
                ' ServiceKey and a positive ServiceAction. Because And does not short-circuit,
                ' both OverrideBlank calls run even when changeService is false.
                If CType(options.Item("changeService") And u.OverrideBlank(options.Item("ServiceKey"), 0, "") > 0 And u.OverrideBlank(options.Item("ServiceAction"), 0, "") > 0, Boolean) = True Then
                    ' ServiceAction 1 adds the service to each user, guarded against duplicates
                    ' like the GL company inserts; any other positive action deletes it from every
                    ' listed user.
                    If CType(u.SQLValue(options.Item("ServiceAction"), 0), Double) = 1 Then
                        Dim tempStringArray() As String = Split(userKeys, ",")
                        Dim serviceKey As Long = u.OverrideBlank(options.Item("ServiceKey"), 0, "")

                        For Each uKey In tempStringArray
                            usServices += " IF NOT EXISTS (SELECT 1 FROM tUserService WHERE UserKey = " & uKey & " AND ServiceKey = " & serviceKey.ToString() & ") INSERT INTO tUserService VALUES (" & uKey & "," & serviceKey.ToString() & ")"
                        Next
                    Else
                        usServices += " DELETE FROM tUserService WHERE UserKey IN (" & userKeys & ") AND ServiceKey = " & u.SQLValue(options.Item("ServiceKey"), 0)
                    End If
                End If

                If CType(options.Item("changeDefaultService"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "DefaultServiceKey = " & u.SQLValue(options.Item("DefaultServiceKey"), 0)
                End If

                ' The Active flag also drives the activation log pass after the tUser update,
                ' which runs only when this flag is set.
                If CType(options.Item("changeActive"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    ' These flags are converted with CLng rather than SQLValue, so a value that
                    ' CLng cannot convert throws and is reported through the Catch block.
                    updateString += "Active = " & CLng(options.Item("activeStatus"))
                End If

                If CType(options.Item("changeAdministrator"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "Administrator = " & CLng(options.Item("administratorStatus"))
                End If

                If CType(options.Item("changeSubscribeToDiary"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "SubscribeDiary = " & CLng(options.Item("diaryRequired"))
                End If
                If CType(options.Item("changeSubscribeToToDo"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "SubscribeToDo = " & CLng(options.Item("toDoRequired"))
                End If
                If CType(options.Item("changeDefaultReviewer"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "DeliverableReviewer = " & CLng(options.Item("reviewerRequired"))
                End If
                If CType(options.Item("changeDefaultNotifyOfUpdates"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "DeliverableNotify = " & CLng(options.Item("notifyRequired"))
                End If
                If CType(options.Item("changeContractor"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "Contractor = " & CLng(options.Item("contractor"))
                End If
                If CType(options.Item("changeSupervisor"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "Supervisor = " & CLng(options.Item("supervisor"))
                End If

                If CType(options.Item("changeMySupervisor"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "SupervisorKey = " & u.SQLValue(options.Item("SupervisorKey"), 0)
                End If

                If CType(options.Item("changeTimesheetRequired"), Boolean) = True Then
                    If boolString.Length > 0 Then boolString += ", "
                    boolString += "TimesheetRequired = " & CLng(options.Item("timesheetRequired"))
                End If

                If CType(options.Item("changeForcePwdChange"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString &= "ForcePwdChangeOnNextLogin = " & CLng(options.Item("ForcePwdChange"))
                End If
                If CType(options.Item("changeAutoAssign"), Boolean) = True Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "AutoAssign = " & CLng(options.Item("autoAssign"))
                End If

                ' Unlike the per-user security group loop, teams are handled by a single call to
                ' sptTeamUserInsertMultiple that receives the whole user key list.
                If CType(options.Item("changeTeams"), Boolean) = True Then
                    d.RemoveParameters()
                    d.AddParameter("@TeamKeys", options.Item("TeamKey"))
                    d.AddParameter("@UserKeys", userKeys)
                    d.ExecNonQuery(CommandType.StoredProcedure, "sptTeamUserInsertMultiple")
                End If

                ' For each user, the current notification settings are read first so the logged
                ' event can describe what changed.
                If CType(options.Item("changeNotification"), Boolean) = True Then
                    Dim tempStringArray() As String = Split(userKeys, ",")
                    For Each uKey In tempStringArray
                        Dim notes As String = ""
                        Dim users As DataTable
                        Dim value As Integer = 0
                        Dim value2 As Integer = 0
                        Dim value3 As String = ""
                        Dim selected As Integer = 0
                        d.RemoveParameters()
                        d.AddParameter("@UserKey", uKey)
                        users = d.ExecuteDataTable("sptUserNotificationGetList")
                        ' Only the row whose NotificationID matches the request supplies the
                        ' previous Value, Value2 and Value3; selected becomes 1 only if that row's
                        ' UserKey equals this user's key.
                        For r As Integer = 0 To users.Rows.Count - 1
                            If users.Rows(r)("NotificationID") = options.Item("NotificationID") Then
                                value = u.OverrideBlank(users.Rows(r)("Value"), 0, "")
                                value2 = u.OverrideBlank(users.Rows(r)("Value2"), 0, "")
                                value3 = u.OverrideBlank(users.Rows(r)("Value3"), "")
                                If u.OverrideBlank(users.Rows(r)("UserKey"), 0, "") = CLng(uKey) Then selected = 1
                            End If
                        Next

                        d.RemoveParameters()
                        d.AddParameter("@UserKey", uKey)
                        d.AddParameter("@NotificationID", options.Item("NotificationID"))
                        d.AddParameter("@Value", u.DBValue(options.Item("Value")))
                        d.AddParameter("@Value2", u.DBValue(options.Item("Value2")))
                        d.AddParameter("@Value3", u.DBValue(options.Item("Value3")))
                        d.AddParameter("@Selected", u.OverrideNull(options.Item("SendNotification"), 0))
                        d.ExecNonQuery("sptUserNotificationUpdate")
                        ' A negative return value records an error and skips this user's log
                        ' entry, and the loop carries on with the next key.
                        If d.ReturnValue < 0 Then
                            Call appendError("There was an error updating notifications")
                        Else
                            ' For example, if a notification was selected and SendNotification is
                            ' now 0, the note reads "Turned Off Notification: <name>". When the
                            ' selection did not change, the note lists which of the three values
                            ' differ from those read earlier.
                            If selected = 1 And u.OverrideNull(options.Item("SendNotification"), 0) = 0 Then
                                notes = "Turned Off Notification: " & options.Item("NotificationName")

                            ElseIf selected = 0 And u.OverrideBlank(options.Item("SendNotification"), 0, "") = 1 Then
                                notes = "Turned On Notification: " & options.Item("NotificationName")
                            Else
                                notes &= "Updated Notification: " & options.Item("NotificationName") & " - "

                                If u.OverrideBlank(options.Item("Value"), 0, "") <> value Then
                                    notes &= "Updated Value: " & options.Item("ValueText") & "; "
                                End If
                                If u.OverrideBlank(options.Item("Value2"), 0, "") <> value2 Then
                                    notes &= "Updated Value2: " & options.Item("Value2Text") & "; "
                                End If
                                If u.OverrideBlank(options.Item("Value3"), "") <> value3 Then
                                    notes &= "Updated Value3: " & options.Item("Value3Text") & "; "
                                End If
                            End If
                            ' userKey, distinct from the loop variable uKey, is the key the event
                            ' is recorded under as the acting user, while CLng(uKey) identifies
                            ' the employee affected.
                            f.LogEvent(companyKey, userKey, "Admin Employees", CLng(uKey), "Updated a Notification (Update Multiple)", 0, notes, f.GetUserName(uKey))
                        End If
                    Next
                End If

                ' DateUpdated is stamped only when some tUser column changes, so team,
                ' notification, service or preference-only changes leave it alone.
                If updateString.Length > 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET " & updateString & ", DateUpdated = GETUTCDATE() WHERE UserKey IN (" & userKeys & ")")

                    ' changeActive always adds Active to updateString, so this check is reached
                    ' whenever the active flag was requested.
                    If CType(options.Item("changeActive"), Boolean) = True Then
                        Dim uView As DataView = d.ExecuteDataView(CommandType.Text, "SELECT UserKey, UserID, ClientVendorLogin FROM tUser (nolock) WHERE UserKey IN (" & userKeys & ")")
                        For Each uRow As DataRowView In uView
                            ' An activation row is opened only when activating a user who has a
                            ' UserID and whose ClientVendorLogin is 0; every other case, including
                            ' such activations, closes any open row. IF NOT EXISTS prevents two
                            ' open rows for one user.
                            If options.Item("activeStatus") = 1 And u.OverrideBlank(uRow("UserID")).Length > 0 And u.OverrideBlank(uRow("ClientVendorLogin"), 0, "") = 0 Then
                                strSql = "IF NOT EXISTS(SELECT * FROM tActivationLog (nolock) WHERE UserKey = " & uRow("UserKey") & " AND DateDeactivated IS NULL) " &
                                "INSERT INTO tActivationLog (UserKey, DateActivated, ActivatedByKey) " &
                                "VALUES (" & uRow("UserKey") & ", GETDATE()," & userKey.ToString & ")"
                            Else
                                strSql = "UPDATE tActivationLog SET DateDeactivated = GETDATE(), DeactivatedByKey = " & userKey.ToString & " WHERE UserKey = " & uRow("UserKey") & " AND DateDeactivated IS NULL"
                            End If
                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, strSql)
                        Next

                    End If

                End If

                ' Preference changes go to tUserPreference for the same key list, after the tUser
                ' update and activation log.
                If boolString.Length > 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "UPDATE tUserPreference SET " & boolString & " WHERE UserKey IN (" & userKeys & ")")
                End If
                ' usServices and usGLC each hold one batch of concatenated statements, so each
                ' runs as a single command.
                If usServices.Length > 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, usServices)
                End If
                If usGLC.Length > 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, usGLC)
                End If

            Catch ex As Exception
                ' Any exception stops the remaining steps; statements already run earlier in this
                ' method are not revisited here.
                Call appendError(ex.Message)
            End Try

            ' The reply is built the same way on success and failure, with errors carried through
            ' appendError.
            Return setResponse()
        End Function
    End Class
End Namespace
