' Saves a contact sent from the client as an ASObject and returns its user key by running a chain
' of database commands through the shared DB object. The first stored procedure writes the contact
' fields, and its return value becomes data("UserKey"). That key drives every later step: logging
' an Added event for new contacts, setting the company's primary contact, saving login details,
' email sync settings and the custom field key, and optionally converting the contact to an
' employee. All of those steps are skipped when the first procedure returns a negative code, and
' each one is guarded by its own condition on the contact. Problems are reported through
' appendError rather than thrown, so a failed login update does not stop the steps after it.
Imports System.Web.HttpContext
Imports GALTEVIO.Framework

Namespace sales

    Partial Public Class Contact
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' The contact is a keyed bag of client values; fields that are missing or blank are mapped
        ''' to defaults or database nulls by OverrideBlank, OverrideNull and DBValue before they
        ''' reach the procedure.
        ''' </summary>
        Function updateContact(ByVal contact As ASObject) As Long

            With DB
                ' DB is shared by every command in this method, so the parameter list is cleared
                ' before each new set is added; leftover parameters would otherwise be sent with
                ' the next call.
                .RemoveParameters(False)
                ' A blank or missing UserKey becomes 0, which the code below treats as a new
                ' contact (the Added event is logged only then), while a positive key names the
                ' existing tUser row.
                .AddParameter("@UserKey", OverrideBlank(contact("UserKey"), 0, ""), ParameterDirection.Input)
                .AddParameter("@CompanyKey", DBValue(contact("CompanyKey"), 0), ParameterDirection.Input)
                .AddParameter("@FirstName", DBValue(contact("FirstName")), ParameterDirection.Input)
                .AddParameter("@MiddleName", DBValue(contact("MiddleName")), ParameterDirection.Input)
                .AddParameter("@LastName", DBValue(contact("LastName")), ParameterDirection.Input)
                .AddParameter("@Salutation", DBValue(contact("Salutation")), ParameterDirection.Input)
                .AddParameter("@UserCompanyName", DBValue(contact("UserCompanyName")), ParameterDirection.Input)
                .AddParameter("@DepartmentKey", DBValue(contact("DepartmentKey"), 0), ParameterDirection.Input)
                .AddParameter("@Phone1", DBValue(contact("Phone1")), ParameterDirection.Input)
                .AddParameter("@Phone2", DBValue(contact("Phone2")), ParameterDirection.Input)
                .AddParameter("@Cell", DBValue(contact("Cell")), ParameterDirection.Input)
                .AddParameter("@Fax", DBValue(contact("Fax")), ParameterDirection.Input)
                .AddParameter("@Pager", DBValue(contact("Pager")), ParameterDirection.Input)
                .AddParameter("@Title", DBValue(contact("Title")), ParameterDirection.Input)
                .AddParameter("@Email", DBValue(contact("Email")), ParameterDirection.Input)
                .AddParameter("@SecurityGroupKey", DBValue(contact("SecurityGroupKey"), 0), ParameterDirection.Input)
                .AddParameter("@OwnerKey", DBValue(contact("OwnerKey"), 0), ParameterDirection.Input)
                .AddParameter("@CMFolderKey", DBValue(contact("CMFolderKey"), 0))
                .AddParameter("@SystemID", DBValue(contact("SystemID")))
                ' The owner company and the updating user come from this handler's companyKey and
                ' userKey fields, not from the client object, so the client cannot set them.
                .AddParameter("@OwnerCompanyKey", companyKey, ParameterDirection.Input)
                .AddParameter("@ContactMethod", DBValue(contact("ContactMethod"), 0))
                .AddParameter("@DoNotCall", OverrideNull(contact("DoNotCall"), 0))
                .AddParameter("@DoNotEmail", OverrideNull(contact("DoNotEmail"), 0))
                .AddParameter("@DoNotMail", OverrideNull(contact("DoNotMail"), 0))
                .AddParameter("@DoNotFax", OverrideNull(contact("DoNotFax"), 0))
                .AddParameter("@HourlyRate", OverrideNull(contact("HourlyRate"), 0.0, 2))
                .AddParameter("@HourlyCost", OverrideNull(contact("HourlyCost"), 0.0, 2))
                .AddParameter("@TimeApprover", DBValue(contact("TimeApprover"), 0))
                .AddParameter("@BackupApprover", DBValue(contact("BackupApprover"), 0))
                .AddParameter("@ExpenseApprover", DBValue(contact("ExpenseApprover"), 0))
                .AddParameter("@CreditCardApprover", DBValue(contact("CreditCardApprover"), 0))
                .AddParameter("@VendorKey", DBValue(contact("VendorKey"), 0))
                .AddParameter("@ClassKey", DBValue(contact("ClassKey"), 0))
                .AddParameter("@OfficeKey", DBValue(contact("OfficeKey"), 0))
                .AddParameter("@RateLevel", OverrideNull(contact("RateLevel"), 1))
                .AddParameter("@UpdatedByKey", userKey)
                .AddParameter("@TimeZoneIndex", DBValue(contact("TimeZoneIndex"), 0))
                .AddParameter("@DefaultReminderTime", OverrideNull(contact("DefaultReminderTime"), 0))
                .AddParameter("@DefaultServiceKey", DBValue(contact("DefaultServiceKey"), 0))
                .AddParameter("@GLCompanyKey", DBValue(contact("GLCompanyKey"), 0))
                .AddParameter("@MonthlyCost", OverrideNull(contact("MonthlyCost"), 0.0, 2))
                .AddParameter("@ClientDivisionKey", DBValue(contact("ClientDivisionKey"), 0))
                .AddParameter("@ClientProductKey", DBValue(contact("ClientProductKey"), 0))
                .AddParameter("@Department", DBValue(contact("Department")))
                .AddParameter("@UserRole", DBValue(contact("UserRole")))
                .AddParameter("@ReportsToKey", DBValue(contact("ReportsToKey"), 0))
                .AddParameter("@Assistant", DBValue(contact("Assistant")))
                .AddParameter("@AssistantPhone", DBValue(contact("AssistantPhone")))
                .AddParameter("@AssistantEmail", DBValue(contact("AssistantEmail")))
                .AddParameter("@Birthday", DBValue(contact("Birthday")))
                .AddParameter("@SpouseName", DBValue(contact("SpouseName")))
                .AddParameter("@Children", DBValue(contact("Children")))
                .AddParameter("@Anniversary", DBValue(contact("Anniversary")))
                .AddParameter("@Hobbies", DBValue(contact("Hobbies")))
                .AddParameter("@Comments", DBValue(contact("Comments")))
                .AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBValue(contact("DateConverted")))
                .AddParameter("@LinkedCompanyAddressKey", DBValue(contact("LinkedCompanyAddressKey")))
                ' WWPCurrentLevel is always sent as a database null, whatever the contact holds.
                .AddParameter("@WWPCurrentLevel", DBNull.Value)
                .AddParameter("@DeliverableReviewer", SqlDbType.Int, 16, OverrideBlank(contact("DeliverableReviewer"), 0, ""))
                .AddParameter("@DeliverableNotify", SqlDbType.Int, 16, OverrideBlank(contact("DeliverableNotify"), 0, ""))
                .AddParameter("@Contractor", SqlDbType.TinyInt, 16, OverrideBlank(contact("Contractor"), 0, ""))
                .AddParameter("@RequireUserTimeDetails", SqlDbType.TinyInt, 16, OverrideBlank(contact("RequireUserTimeDetails"), 0, ""))
                .AddParameter("@DateHired", SqlDbType.SmallDateTime, DBValue(contact("DateHired")))
                .AddParameter("@TitleKey", OverrideBlank(contact("TitleKey"), 0, ""))
                .AddParameter("@InvoiceEmails", OverrideBlank(contact("InvoiceEmails")))
                .AddParameter("@SignatureFont", DBValue(contact("SignatureFont")))
                ' The procedure's return value is either a negative error code or the saved
                ' contact's user key, and the branch below reads it that way.
                .ExecNonQuery("sptUserUpdateContact")

                ' Only -1 gets a message; any other negative code skips all follow-up steps
                ' silently and leaves data("UserKey") as it was.
                If .ReturnValue < 0 Then
                    If .ReturnValue = -1 Then
                        '-1 = tUser does not exist with matching key
                        appendError("This Contact record could not be updated", "row", "", "")
                    End If
                Else
                    ' From here on data("UserKey") holds the real key, including a newly created
                    ' one, so later commands use it rather than contact("UserKey"), which is still
                    ' 0 for a new contact.
                    data("UserKey") = .ReturnValue

                    Dim isPrimaryContact As Boolean = False
                    Dim oFunctions As New Functions

                    Dim oDB As New DBSession()
                    ' The session is loaded for the acting user (userKey) and is passed to every
                    ' LogEvent call below; ConvertToEmployee also reads its UserName.
                    oDB.Load("user", userKey, False)

                    ' A new contact is logged once as Added; for example, FirstName "Ann",
                    ' LastName "Lee" and no company give "Contact Ann Lee was added."
                    If OverrideBlank(contact("UserKey"), 0, "") = 0 Then
                        Dim oContactEventText As String = ""
                        If OverrideBlank(contact("CompanyKey"), 0, "") > 0 Then
                            oContactEventText = "Contact " & OverrideBlank(contact("FirstName"), "") & " " & OverrideBlank(contact("LastName"), "") & " was added to company " & oFunctions.GetCompanyName(contact("CompanyKey")) & "."
                        Else
                            oContactEventText = "Contact " & OverrideBlank(contact("FirstName"), "") & " " & OverrideBlank(contact("LastName"), "") & " was added."
                        End If
                        oFunctions.LogEvent(oDB, "Contact", data("UserKey"), "Added", 0, oContactEventText, "", "", 0)
                    End If

                    'Set Primary Contact
                    If OverrideBlank(contact("CompanyKey"), 0, "") > 0 Then
                        ' A company with no primary contact yet (blank or 0) gets this contact as
                        ' its primary contact automatically, even when the client did not ask for
                        ' it.
                        Dim oCompanyRow As DataRow = oFunctions.GetCompanyRow(contact("CompanyKey"))
                        If OverrideBlank(oCompanyRow("PrimaryContact"), 0, "") = 0 Then isPrimaryContact = True
                    End If

                    ' Uses Or rather than OrElse, so both sides are always evaluated; either an
                    ' explicit PrimaryContact of 1 or the automatic case above triggers the
                    ' update.
                    If OverrideBlank(contact("PrimaryContact"), 0, "") = 1 Or isPrimaryContact Then
                        With DB
                            .RemoveParameters(False)
                            ' The new key from data is used so that a contact created in this same
                            ' call can become the primary contact.
                            .AddParameter("@PrimaryContact", OverrideBlank(data("UserKey"), 0, ""), ParameterDirection.Input)
                            .AddParameter("@CompanyKey", OverrideBlank(contact("CompanyKey"), 0, ""), ParameterDirection.Input)
                            .ExecNonQuery(CommandType.Text, "UPDATE tCompany SET PrimaryContact = @PrimaryContact WHERE CompanyKey = @CompanyKey", True)
                        End With
                    End If

                    ' Login fields are saved only when the client marks them as changed; otherwise
                    ' the password, active, lock and login-type values are left untouched.
                    If contact("LoginModified") Then
                        Dim contactRightLevel As Long = OverrideBlank(contact("RightLevel"), 0, "")
                        Dim oEncryptor As New GALTEVIO.Framework.Encryptor
                        ' The decrypted setting is a list of level limits separated by "|", each
                        ' entry written as "level:count".
                        Dim userLevels As String = oEncryptor.Decrypt(GetAppSetting("UserLevels"), "<USER_LEVELS_KEY>", True)
                        ' The user row is read before sptUserUpdateContactLogin runs, so its
                        ' ClientVendorLogin and Locked values are the ones in force before this
                        ' save's login change, and the event logs below compare against them.
                        Dim oUserRow As DataRow = oFunctions.GetUserRow(data("UserKey"))
                        ' -1 stays as the MaxLevelCount sent to the procedure when the setting is
                        ' empty or has no entry for this right level.
                        Dim oMaxLevelCount As Long = -1
                        If userLevels.Length > 0 Then
                            Dim oLevels() As String = userLevels.Split("|")
                            For Each level As String In oLevels
                                Dim vals() As String = level.Split(":")
                                ' Each entry is checked, so a later entry for the same level
                                ' overrides an earlier one; for right level 2 and the setting
                                ' "1:5|2:10", oMaxLevelCount becomes 10.
                                If OverrideBlank(vals(0), 0, "") = contactRightLevel Then
                                    oMaxLevelCount = OverrideBlank(vals(1), 0, "")
                                End If
                            Next
                        End If

                        With DB
                            .RemoveParameters(False)
                            .AddParameter("@UserKey", data("UserKey"), ParameterDirection.Input)
                            .AddParameter("@UserID", DBValue(contact("UserID")), ParameterDirection.Input)
                            ' Only a non-empty NewPassword is encrypted into Password; otherwise
                            ' the Password value already on the contact is passed through
                            ' unchanged.
                            If OverrideNull(contact("NewPassword")).Length > 0 Then
                                contact("Password") = Encrypt(contact("NewPassword"), True, False, False)
                            End If
                            .AddParameter("@Password", DBValue(contact("Password")), ParameterDirection.Input)
                            .AddParameter("@Active", OverrideNull(contact("Active"), 1), ParameterDirection.Input)
                            .AddParameter("@ClientVendorLogin", OverrideNull(contact("ClientVendorLogin"), 0), ParameterDirection.Input)
                            .AddParameter("@UpdatedByKey", userKey, ParameterDirection.Input)
                            .AddParameter("@Locked", OverrideNull(contact("Locked"), 0), ParameterDirection.Input)
                            .AddParameter("@ForcePwdChangeOnNextLogin", OverrideBlank(contact("ForcePwdChangeOnNextLogin"), 0, ""), ParameterDirection.Input)
                            ' The overall login limit comes from application state and is checked
                            ' inside the procedure, which reports an overrun as -2.
                            .AddParameter("@MaxUserCount", System.Web.HttpContext.Current.Application("MaxUserCount"))
                            .AddParameter("@RightLevel", contactRightLevel, ParameterDirection.Input)
                            .AddParameter("@MaxLevelCount", oMaxLevelCount, ParameterDirection.Input)
                            .ExecNonQuery("sptUserUpdateContactLogin")

                            ' On any of these codes the contact row itself is already saved, which
                            ' is why the -1 message says so.
                            If .ReturnValue < 0 Then
                                Select Case .ReturnValue
                                    Case -1
                                        '-1 = tUser with matching UserID already exists
                                        appendError("The contact was saved, but the user ID entered has already been used", "row", "", "")
                                        appendError("Select a new User ID and save the contact again", "row", "", "")
                                    Case -2
                                        appendError("You have exceeded the maximum number of full logins", "row", "", "")
                                        ' ResetClientVendorLogin is set on data so the caller
                                        ' learns that the requested login type was refused.
                                        data("ResetClientVendorLogin") = 1
                                    Case -3
                                        appendError("You have exceeded the maximum number of logins at level " & contactRightLevel & " (" & oMaxLevelCount & " allowed)", "row", "", "")
                                        data("ResetClientVendorLogin") = 1
                                End Select
                            Else
                                ' The login-type checks and the unlock check each compare the old
                                ' row value with the new client value, so an event is logged only
                                ' on an actual change in that direction; an unchanged value or the
                                ' opposite change logs nothing.
                                If OverrideBlank(oUserRow("ClientVendorLogin"), 0, "") = 0 And OverrideBlank(contact("ClientVendorLogin"), 0, "") = 1 Then
                                    'Changed to client login
                                    oFunctions.LogEvent(oDB, "Contact", data("UserKey"), "Client Login", 0, OverrideBlank(contact("FirstName"), "") & " " & OverrideBlank(contact("LastName"), "") & " was changed to a client login.", "", "", 0)
                                End If

                                If OverrideBlank(oUserRow("ClientVendorLogin"), 0, "") = 1 And OverrideBlank(contact("ClientVendorLogin"), 0, "") = 0 Then
                                    'Changed to full user login
                                    oFunctions.LogEvent(oDB, "Contact", data("UserKey"), "Full User Login", 0, OverrideBlank(contact("FirstName"), "") & " " & OverrideBlank(contact("LastName"), "") & " was changed to a full user login.", "", "", 0)
                                End If

                                If OverrideBlank(oUserRow("Locked"), 0, "") = 1 And OverrideBlank(contact("Locked"), 0, "") = 0 Then
                                    'Unlocked
                                    oFunctions.LogEvent(oDB, "Contact", data("UserKey"), "Unlocked", 0, OverrideBlank(contact("FirstName"), "") & " " & OverrideBlank(contact("LastName"), "") & " login was unlocked.", "", "", 0)
                                End If
                            End If
                        End With
                    End If

                    ' Email sync settings follow the same pattern as the login password: a
                    ' non-empty NewEmailPassword is encrypted into EmailPassword before it is
                    ' sent.
                    If contact("SyncSetupModified") Then
                        With DB
                            .RemoveParameters(False)
                            .AddParameter("@UserKey", data("UserKey"), ParameterDirection.Input)
                            .AddParameter("@EmailMailBox", DBValue(contact("EmailMailBox")), ParameterDirection.Input)
                            .AddParameter("@EmailUserID", DBValue(contact("EmailUserID")), ParameterDirection.Input)
                            If OverrideNull(contact("NewEmailPassword")).Length > 0 Then
                                contact("EmailPassword") = Encrypt(contact("NewEmailPassword"), True, False, False)
                            End If
                            .AddParameter("@EmailPassword", DBValue(contact("EmailPassword")), ParameterDirection.Input)
                            .ExecNonQuery("sptUserPreferenceEmailUpdate")
                        End With
                    End If

                    ' CustomFieldKey is written only when UpdateCustomFieldKey is exactly 1; a
                    ' blank CustomFieldKey is stored as 0.
                    If OverrideBlank(contact("UpdateCustomFieldKey"), 0, "") = 1 Then
                        With DB
                            .RemoveParameters(False)
                            .AddParameter("@CustomFieldKey", OverrideBlank(contact("CustomFieldKey"), 0, ""), ParameterDirection.Input)
                            .AddParameter("@UserKey", data("UserKey"), ParameterDirection.Input)
                            .ExecNonQuery(CommandType.Text, "Update tUser Set CustomFieldKey = @CustomFieldKey Where UserKey = @UserKey", True)
                        End With
                    End If

                    'Convert Contact to Employee
                    If OverrideBlank(contact("ConvertToEmployee"), False, "") Then
                        ' The conversion runs for the saved key under the handler's own company
                        ' and user, with ConvertToEmployee fixed at 1.
                        With DB
                            .RemoveParameters(False)
                            .AddParameter("@UserKey", data("UserKey"), ParameterDirection.Input)
                            .AddParameter("@UpdatedBy", userKey, ParameterDirection.Input)
                            .AddParameter("@CompanyKey", companyKey, ParameterDirection.Input)
                            .AddParameter("@ConvertToEmployee", 1, ParameterDirection.Input)

                            .ExecNonQuery("sptUserConvert")

                            ' The event text names the acting user from the loaded session, and
                            ' the converted user's name is looked up from the saved key and passed
                            ' as a separate argument.
                            oFunctions.LogEvent(oDB, "Convert User", data("UserKey"), "Convert Contact To Employee", 0, OverrideBlank(contact("FirstName"), "") & " " & OverrideBlank(contact("LastName"), "") & " was converted  to an employee by " & oDB.UserName, oFunctions.GetUserName(OverrideBlank(data("UserKey"), 0, "")), "", 0)

                        End With
                    End If
                End If
            End With

            ' Returns the saved key; when the first procedure failed, this is whatever
            ' data("UserKey") held before the call.
            Return data("UserKey")

        End Function
    End Class

End Namespace
