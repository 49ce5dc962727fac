' Saves one employee or contact from a client payload object and returns the saved user key. The
' profile row is written first through sptUserUpdateEmployee. That call's return value is stored
' in the shared data("UserKey"), which every later step reads. After it come, each only when the
' payload asks for it, the login and password update, the custom field key and values, conversion
' between employee and contact, the service list and the in/out status. Last, the stored row read
' before the save is compared with the payload to write one change-log entry. Every command reuses
' the shared d parameter list, so each one clears it first, and problems are reported through
' appendError rather than thrown.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules
Imports WJAPI
Imports Aspose.PDF
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Security
Imports System.Xml.Serialization
Imports ComponentSpace.SAML2
Imports WJRpt

Namespace WJAPP.Modules.Admin
    Partial Public Class Employee
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        'Added UpdateUser for adding employees and contacts

        Private Function updateUser(ByVal user As ASObject) As Long
            ' The service list is read before anything is saved. If the payload has no "services"
            ' entry, this is Nothing and the whole service step further down is skipped.
            Dim services As Array = CType(user("services"), Array)

            Dim cfMngr As New CFManager

            ' Stays Nothing for a new user, so a new user gets neither the password-change event
            ' nor the field change log at the end.
            Dim originalUser As ASObject = Nothing

            ' Starts at -1 so that a value is set even before the profile procedure returns.
            Dim updatedUserKey As Long = -1
            Dim _message As String = ""
            Dim _loggedDescription As String = ""
            ' Collects one sentence per changed field. They are joined into a single log
            ' description at the end.
            Dim loggedString As New ArrayList
            ' The stored row is loaded only when the payload carries a positive key, meaning an
            ' existing user. It must be read before the update below, or it would already hold the
            ' new values.
            If u.OverrideBlank(user("UserKey"), 0, "") > 0 Then
                originalUser = u.getASObjectFromDataRow(f.GetUserRow(user("UserKey")))
            End If
            Dim _currentCompany As Long
            ' A new user (key 0 or blank) falls back to the caller's companyKey when the payload
            ' gives none. An existing user takes CompanyKey from the payload with no fallback, so
            ' a missing value converts to 0.
            If u.OverrideBlank(user("UserKey"), 0, "") = 0 Then
                _currentCompany = u.OverrideBlank(user("CompanyKey"), Me.companyKey, "")
            Else
                _currentCompany = user("CompanyKey")
            End If

            Try
                d.RemoveParameters()
                ' A blank or missing key is sent as 0. The returned key is then the one to use
                ' from here on.
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.OverrideBlank(user("UserKey"), 0, ""))
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, _currentCompany)
                ' Only the three name parts are trimmed. All other text fields are passed as
                ' received.
                d.AddParameter("@FirstName", u.DBValue(Trim(u.OverrideBlank(user("FirstName")))))
                d.AddParameter("@MiddleName", u.DBValue(Trim(u.OverrideBlank(user("MiddleName")))))
                d.AddParameter("@LastName", u.DBValue(Trim(u.OverrideBlank(user("LastName")))))
                d.AddParameter("@Salutation", SqlDbType.VarChar, 10, u.DBValue(user("Salutation")))
                d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(user("Phone1")))
                d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(user("Phone2")))
                d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(user("Cell")))
                d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(user("Fax")))
                d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(user("Pager")))
                d.AddParameter("@Title", u.DBValue(user("Title")))
                d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(user("Email")))
                d.AddParameter("@SystemID", SqlDbType.VarChar, 500, u.DBValue(user("SystemID")))
                d.AddParameter("@ContactMethod", SqlDbType.TinyInt, 16, u.DBValue(user("ContactMethod")))

                d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(user("DepartmentKey"), 0))
                d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(user("OfficeKey"), 0))
                d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(user("TimeZoneIndex")))
                d.AddParameter("@Supervisor", SqlDbType.TinyInt, 16, u.DBValue(user("Supervisor")))

                d.AddParameter("@DefaultServiceKey", SqlDbType.Int, 16, u.DBValue(user("DefaultServiceKey"), 0))
                d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, u.DBValue(user("SecurityGroupKey"), 0))
                d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.DBValue(user("Locked")))

                d.AddParameter("@UserRole", SqlDbType.VarChar, 300, u.DBValue(user("UserRole")))
                d.AddParameter("@Assistant", u.DBValue(user("Assistant")))
                d.AddParameter("@AssistantPhone", SqlDbType.VarChar, 50, u.DBValue(user("AssistantPhone")))
                d.AddParameter("@AssistantEmail", SqlDbType.VarChar, 100, u.DBValue(user("AssistantEmail")))
                d.AddParameter("@Birthday", SqlDbType.DateTime, u.DBValue(user("Birthday")))
                '5/14/25 - Task #20250508183338 - The Contact maintenance needs to be blended with the Employee/User (Contact Details, Administration and Settings)
                d.AddParameter("@SpouseName", u.DBValue(user("SpouseName")))

                d.AddParameter("@Children", u.DBValue(user("Children")))
                '5/14/25 - Task #20250508183338 - The Contact maintenance needs to be blended with the Employee/User (Contact Details, Administration and Settings)
                d.AddParameter("@Anniversary", SqlDbType.DateTime, u.DBValue(user("Anniversary")))
                d.AddParameter("@Hobbies", u.DBValue(user("Hobbies")))
                '5/14/25 - Task #20250508183338 - The Contact maintenance needs to be blended with the Employee/User (Contact Details, Administration and Settings)
                d.AddParameter("@Comments", u.DBValue(user("Comments")))
                d.AddParameter("@HourlyCost", SqlDbType.Money, 16, u.DBValue(user("HourlyCost")))
                d.AddParameter("@MonthlyCost", SqlDbType.Money, 16, u.DBValue(user("MonthlyCost")))
                d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(user("HourlyRate")))
                d.AddParameter("@RateLevel", SqlDbType.Int, 16, u.DBValue(user("RateLevel")))

                d.AddParameter("@TimeApprover", SqlDbType.Int, 16, u.DBValue(user("TimeApprover")))
                d.AddParameter("@ExpenseApprover", SqlDbType.Int, 16, u.DBValue(user("ExpenseApprover")))
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(user("GLCompanyKey")))
                d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(user("VendorKey")))
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(user("ClassKey")))

                d.AddParameter("@AutoAssign", SqlDbType.Int, 16, u.DBValue(user("AutoAssign")))
                d.AddParameter("@NoUnassign", SqlDbType.Int, 16, u.DBValue(user("NoUnassign")))
                d.AddParameter("@POLimit", SqlDbType.Money, 16, u.DBValue(user("POLimit")))
                d.AddParameter("@BCLimit", SqlDbType.Money, 16, u.DBValue(user("BCLimit")))
                d.AddParameter("@IOLimit", SqlDbType.Money, 16, u.DBValue(user("IOLimit")))

                ' These subscription and reviewer flags go through OverrideBlank with 0 as the
                ' default, instead of DBValue like most columns.
                d.AddParameter("@SubscribeDiary", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeDiary"), 0, ""))
                d.AddParameter("@SubscribeToDo", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeToDo"), 0, ""))
                d.AddParameter("@SubscribeFileUpload", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeFileUpload"), 0, ""))
                d.AddParameter("@DeliverableReviewer", SqlDbType.Int, 16, u.OverrideBlank(user("DeliverableReviewer"), 0, ""))
                d.AddParameter("@DeliverableNotify", SqlDbType.Int, 16, u.OverrideBlank(user("DeliverableNotify"), 0, ""))

                d.AddParameter("@Contractor", SqlDbType.TinyInt, 16, u.OverrideBlank(user("Contractor"), 0, ""))
                d.AddParameter("@RequireUserTimeDetails", SqlDbType.TinyInt, 16, u.OverrideBlank(user("RequireUserTimeDetails"), 0, ""))
                d.AddParameter("@BackupApprover", SqlDbType.Int, 16, u.DBValue(user("BackupApprover")))
                d.AddParameter("@CreditCardApprover", SqlDbType.Int, 16, u.DBValue(user("CreditCardApprover")))
                d.AddParameter("@DateHired", SqlDbType.SmallDateTime, u.DBValue(user("DateHired")))
                d.AddParameter("@TitleKey", SqlDbType.Int, 16, u.DBValue(user("TitleKey")))
                d.AddParameter("@SignatureFont", SqlDbType.VarChar, 100, u.DBValue(user("SignatureFont")))

                '27-08-2024 - WJ-263 - The functionality of Microsoft SSO (Single Sign-On) should be optionally turned off for certain individual users
                d.AddParameter("@SSOAutoUpdateOff", SqlDbType.TinyInt, 16, u.DBValue(user("SSOAutoUpdateOff")))
                '30-01-2025 - WJ-441 -  A way to disable the use of SAML2 solely within the WJ application at the user level
                d.AddParameter("@SSOAuthenticationOff", SqlDbType.TinyInt, 16, u.DBValue(user("SSOAuthenticationOff")))

                ' OwnerCompanyKey is added only for a contact, and it is the caller's company, not
                ' _currentCompany. For an employee the parameter is left out, so the stored
                ' procedure deals with its absence.
                If u.OverrideBlank(user("IsContact"), False, "") = True Then
                    d.AddParameter("@OwnerCompanyKey", companyKey)
                End If
                d.AddParameter("@UserCulture", u.DBValue(u.OverrideBlank(user("UserCulture"), 0, ""), 0))
                d.AddParameter("@LanguageID", SqlDbType.VarChar, 10, u.DBValue(user("LanguageID")))
                d.AddParameter("@SupervisorKey", SqlDbType.Int, 16, u.DBValue(user("SupervisorKey")))
                ' Fixed text that is passed on every save to tell the procedure where the update
                ' came from.
                d.AddParameter("@UpdateFrom", SqlDbType.VarChar, 50, "Platinum")
                d.AddParameter("@SlackMemberID", SqlDbType.VarChar, 300, u.DBValue(user("SlackMemberID")))

                d.AddParameter("@VendorCost", SqlDbType.Money, 16, u.DBValue(user("VendorCost")))
                d.AddParameter("@OvertimeCost", SqlDbType.Money, 16, u.DBValue(user("OvertimeCost")))
                d.AddParameter("@OvertimeVendorCost", SqlDbType.Money, 16, u.DBValue(user("OvertimeVendorCost")))

                d.AddParameter("@SalesPerson", SqlDbType.Int, 16, u.OverrideBlank(user("SalesPerson"), 0, ""))

                d.AddParameter("@CalendarApprover", SqlDbType.Int, 16, u.DBValue(user("CalendarApprover")))
                d.AddParameter("@HourlyCost2", SqlDbType.Money, 16, u.DBValue(user("HourlyCost2")))
                ' The caller's own key, from the handler's userKey, not the key of the user being
                ' edited.
                d.AddParameter("@AddedByKey", SqlDbType.Int, 16, u.DBValue(userKey))

                '20160518 Include pesonal assistant subscriptions to tUser maint
                d.AddParameter("@SubscribeDiaryPA", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeDiaryPA"), 0, ""))
                d.AddParameter("@SubscribeToDoPA", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeToDoPA"), 0, ""))
                d.AddParameter("@Theme", SqlDbType.SmallInt, 16, u.DBValue(user("Theme"), 0))
                d.AddParameter("@EnableAPIMCPUse", SqlDbType.Int, 16, u.OverrideBlank(user("EnableAPIMCPUse"), 0, ""))

                ' The procedure's return value is the key of the saved row. A value of 0 or below
                ' means the profile was not saved.
                d.ExecNonQuery("sptUserUpdateEmployee")
                updatedUserKey = d.ReturnValue

                ' On failure, the method returns right away with that value. No login, custom
                ' field, conversion, service or status step runs.
                If updatedUserKey <= 0 Then
                    MyBase.appendError("The Employee record could not be updated")
                    Return updatedUserKey
                Else
                    ' Later steps read this shared entry rather than updatedUserKey. For a new
                    ' user it holds the newly assigned key.
                    data("UserKey") = d.ReturnValue

                    ' The whole login section runs only when the client marks the login as
                    ' modified. Otherwise the user ID, password and rights are left unchanged.
                    If user("LoginModified") Then
                        d.RemoveParameters()
                        ' Uses the key from the payload, not the returned key. The stored password
                        ' read here goes back into the payload, so the login update can resend it
                        ' unchanged when no new password is given.
                        d.AddParameter("@UserKey", u.OverrideBlank(user("UserKey")))

                        Dim stmt As String
                        stmt = "select Password from tUser (nolock) Where UserKey = @UserKey"
                        user("Password") = d.ExecScalar(CommandType.Text, stmt)

                        ' The right level requested for this login. It is matched against the
                        ' limits from the UserLevels setting just below.
                        Dim newLevel As Long = u.OverrideBlank(user("RightLevel"), 0, "")
                        Dim Encryptor As New GALTEVIO.Framework.Encryptor
                        ' The setting is decrypted into entries separated by "|", each in the form
                        ' level:count. For example, with the decrypted text "1:5|2:10" and
                        ' newLevel 2, testMaxLevelCount becomes 10. With no matching entry, or
                        ' empty text, it stays -1. If a level appears twice, the last entry wins.
                        Dim result As String = Encryptor.Decrypt(u.GetAppSetting("UserLevels"), "ENCRYPTION_KEY_PLACEHOLDER", True)
                        Dim testMaxLevelCount As Long = -1  'default to not limited number of users
                        If result.Length > 0 Then
                            Dim aResult As String() = result.Split(CChar("|"))
                            For Each userType As String In aResult
                                Dim aUserType As String() = userType.Split(CChar(":"))
                                If u.OverrideBlank(aUserType(0), 0, "") = newLevel Then
                                    testMaxLevelCount = u.OverrideBlank(aUserType(1), 0, "")
                                End If
                            Next
                        End If

                        ' With a new password, the login is saved only after the format check
                        ' passes. Without one, the else branch saves the other login fields
                        ' together with the stored password read above.
                        If u.OverrideBlank(user("NewPassword")).Trim.Length > 0 Then
                            ' When the format check returns a negative value, only its message is
                            ' appended. The login is not saved, but the profile row written above
                            ' stays saved.
                            If f.ValidatePasswordFormat(u.OverrideBlank(user("NewPassword")).Trim, u.OverrideBlank(user("UserID")).Trim, userKey, _message) < 0 Then
                                MyBase.appendError(_message)
                            Else
                                d.RemoveParameters()
                                d.AddParameter("@UserKey", updatedUserKey)
                                d.AddParameter("@CompanyKey", companyKey)
                                d.AddParameter("@SecurityGroupKey", u.DBValue(user("SecurityGroupKey"), 0))
                                d.AddParameter("@Administrator", u.OverrideBlank(user("Administrator"), 0, ""))
                                ' In this branch the user ID is trimmed. The branch without a new
                                ' password sends it untrimmed.
                                d.AddParameter("@UserID", u.DBValue(user("UserID").ToString.Trim))
                                If u.OverrideBlank(user("NewPassword")).Trim.Length > 0 Then
                                    ' The plain new password is encrypted with u.Encrypt and
                                    ' replaces the stored value loaded earlier, so only the
                                    ' encrypted form is sent.
                                    user("Password") = u.Encrypt(user("NewPassword").ToString.Trim, True)
                                End If
                                d.AddParameter("@Password", u.DBValue(user("Password")))
                                ' Active defaults to 1 and the other login flags default to 0 when
                                ' they are blank.
                                d.AddParameter("@Active", u.OverrideBlank(user("Active"), 1, ""))
                                d.AddParameter("@Locked", u.OverrideBlank(user("Locked"), 0, ""))
                                d.AddParameter("@ForcePwdChangeOnNextLogin", u.OverrideBlank(user("ForcePwdChangeOnNextLogin"), 0, ""))
                                d.AddParameter("@ClientVendorLogin", u.OverrideBlank(user("ClientVendorLogin"), 0, ""))
                                d.AddParameter("@UpdatedByKey", userKey)
                                ' Both the overall login limit and the limit for this level go to
                                ' the procedure, which checks them and reports a breach as -3 or
                                ' -4.
                                d.AddParameter("@MaxUserCount", getMaxUserCount())
                                d.AddParameter("@RightLevel", newLevel)
                                d.AddParameter("@MaxLevelCount", testMaxLevelCount)
                                d.ExecNonQuery("sptUserUpdateLogin")
                                ' A generic message comes first, followed by one specific to each
                                ' known code from -1 to -5. Any other negative code gets only the
                                ' generic message.
                                If d.ReturnValue < 0 Then
                                    MyBase.appendError("The employee was saved, but there was a problem saving the login information.")
                                    Select Case d.ReturnValue
                                        Case -1
                                            MyBase.appendError("The user ID entered has already been used. Select a new User ID and save the contact again.")
                                        Case -2
                                            MyBase.appendError("There must be at least one administrator")
                                        Case -3
                                            MyBase.appendError("You have exceeded the maximum number of full logins")
                                        Case -4
                                            MyBase.appendError("You have exceeded the maximum number of logins at level " & newLevel & " (" & testMaxLevelCount & " allowed)")
                                        Case -5
                                            MyBase.appendError("You have exceeded the maximum number of logins for a test account.")
                                    End Select
                                Else
                                    ' The password change is logged only for an existing user, and
                                    ' only when ConfirmPassword in the payload differs from the
                                    ' stored row's value.
                                    If Not originalUser Is Nothing Then
                                        'WJ-666 - fixed condition
                                        If u.OverrideBlank(originalUser("ConfirmPassword")) <> u.OverrideBlank(user("ConfirmPassword")) Then
                                            f.LogEvent(companyKey, userKey, "Admin Employees", user("UserKey"), "Change", 0, "Password was changed", u.OverrideBlank(user("FirstName"), "") + " " + u.OverrideBlank(user("LastName"), ""))
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Same login update as above, but with the existing password. No
                            ' format check runs and nothing is logged here.
                            d.RemoveParameters()
                            d.AddParameter("@UserKey", updatedUserKey)
                            d.AddParameter("@CompanyKey", companyKey)
                            d.AddParameter("@SecurityGroupKey", u.DBValue(user("SecurityGroupKey"), 0))
                            d.AddParameter("@Administrator", u.OverrideBlank(user("Administrator"), 0, ""))
                            d.AddParameter("@UserID", u.DBValue(user("UserID")))
                            d.AddParameter("@Password", u.DBValue(user("Password")))
                            d.AddParameter("@Active", u.OverrideBlank(user("Active"), 1, ""))
                            d.AddParameter("@Locked", u.OverrideBlank(user("Locked"), 0, ""))
                            d.AddParameter("@ForcePwdChangeOnNextLogin", u.OverrideBlank(user("ForcePwdChangeOnNextLogin"), 0, ""))
                            d.AddParameter("@ClientVendorLogin", u.OverrideBlank(user("ClientVendorLogin"), 0, ""))
                            d.AddParameter("@UpdatedByKey", userKey)
                            d.AddParameter("@MaxUserCount", getMaxUserCount())
                            d.AddParameter("@RightLevel", newLevel)
                            d.AddParameter("@MaxLevelCount", testMaxLevelCount)
                            d.ExecNonQuery("sptUserUpdateLogin")
                            ' The same return codes and messages as the new-password branch.
                            If d.ReturnValue < 0 Then
                                MyBase.appendError("The employee was saved, but there problem saving the login information.")
                                Select Case d.ReturnValue
                                    Case -1
                                        MyBase.appendError("The user ID entered has already been used. Select a new User ID and save the contact again.")
                                    Case -2
                                        MyBase.appendError("There must be at least one administrator")
                                    Case -3
                                        MyBase.appendError("You have exceeded the maximum number of full logins")
                                    Case -4
                                        MyBase.appendError("You have exceeded the maximum number of logins at level " & newLevel & " (" & testMaxLevelCount & " allowed)")
                                    Case -5
                                        MyBase.appendError("You have exceeded the maximum number of logins for a test account.")
                                End Select
                            End If
                        End If
                    End If
                End If
                ' The custom field key is written only when the client sets the flag to exactly 1.
                ' The key is built into the statement text through u.SQLKey.
                If u.OverrideBlank(user("UpdateCustomFieldKey"), 0, "") = 1 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "Update tUser Set CustomFieldKey = " + u.SQLKey(user("CustomFieldKey")) + " Where UserKey = " + u.SQLKey(data("UserKey")), True)
                End If
                ' Custom field values are saved under the "Employees" entity for the saved key,
                ' with the caller recorded as the one making the change.
                If Not user("CF") Is Nothing Then
                    cfMngr.save(user("CF"), "Employees", data("UserKey"), userKey)
                End If
                ' The caller's session is loaded so that its user name can go into the log text.
                ' sptUserConvert called without the ConvertToEmployee parameter turns the employee
                ' into a contact.
                If u.OverrideBlank(user("ConvertToContact"), False, "") Then ' update an employee to contact
                    Dim userDb As New DBSession()
                    userDb.Load("user", userKey)
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", updatedUserKey)
                    d.AddParameter("@UpdatedBy", userKey)
                    d.AddParameter("@CompanyKey", companyKey)
                    d.ExecNonQuery("sptUserConvert")
                    f.LogEvent(userDb, "Convert User", updatedUserKey, "Converted Employee To Contact", 0, u.OverrideBlank(user("FirstName"), "") + " " + u.OverrideBlank(user("LastName"), "") + " was converted to a contact by " + userDb.UserName, f.GetUserName(u.OverrideBlank(updatedUserKey, 0, "")))
                End If
                '22.06.2023 - Even when the checkbox is disabled, updating the settings is still possible - ConvertToEmployee
                If u.OverrideBlank(user("ConvertToEmployee"), False, "") Then 'convert a contact to an employee
                    Dim userDb As New DBSession()
                    userDb.Load("user", userKey)
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", data("UserKey"))
                    d.AddParameter("@UpdatedBy", userKey)
                    d.AddParameter("@CompanyKey", companyKey)
                    ' This parameter is the only thing that switches sptUserConvert to the
                    ' contact-to-employee direction.
                    d.AddParameter("@ConvertToEmployee", 1)
                    d.ExecNonQuery("sptUserConvert")
                    f.LogEvent(userDb, "Convert User", data("UserKey"), "Convert Contact To Employee", 0, u.OverrideBlank(user("FirstName"), "") + " " + u.OverrideBlank(user("LastName"), "") + " was converted  to an employee by " + userDb.UserName, f.GetUserName(u.OverrideBlank(data("UserKey"), 0, "")))
                End If
                ' The service list replaces the user's services in full. All existing rows are
                ' deleted first, then only the selected entries are added back. An empty array
                ' leaves the user with no services.
                If Not services Is Nothing Then
                    Try
                        ' Because the delete runs first, an exception part way through the loop
                        ' leaves only the services inserted so far. The catch below reports it and
                        ' the method goes on.
                        Dim stmt As String = "Delete tUserService where UserKey = " & u.OverrideBlank(data("UserKey"), 0, "")
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, stmt, True)
                        Dim selected As Long
                        For i As Long = 0 To services.Length - 1
                            Dim service As ASObject = CType(services(i), ASObject)
                            ' A null Selected value counts as 0. Only entries above 0 are written.
                            selected = u.OverrideNull(service("Selected"), 0)
                            If selected > 0 Then
                                d.RemoveParameters()
                                d.AddParameter("@UserKey", data("UserKey"))
                                d.AddParameter("@ServiceKey", service("ServiceKey"))
                                d.AddParameter("@Selected", u.OverrideNull(service("Selected"), 0))
                                d.ExecNonQuery("sptUserServiceUpdate")
                                ' A negative return from the procedure adds an error, but the
                                ' remaining services are still processed.
                                If d.ReturnValue < 0 Then
                                    MyBase.appendError("There was an error updating services")
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        MyBase.appendError(ex.Message)
                    End Try
                End If
                ' A non-empty status is passed to Common.updateUserInOutStatus as a request built
                ' for the same company and caller. If data has no key, the request falls back to
                ' the caller's own key.
                If u.OverrideBlank(user("InOutStatus")).Length > 0 Then
                    Dim request As New RemoteObjectRequest(companyKey, userKey)
                    Dim param As New ASObject
                    Dim common As New Modules.Common.Common
                    param.Add("UserKey", u.OverrideBlank(data("UserKey"), userKey, ""))
                    param.Add("InOutStatus", u.OverrideBlank(user("InOutStatus")))
                    param.Add("InOutNotes", u.OverrideBlank(user("InOutNotes")))
                    request.addParam("status", param)
                    common.updateUserInOutStatus(request)
                End If
                'WJ-666 - capture change log
                If Not originalUser Is Nothing Then
                    Dim field As String = ""
                    field = "FirstName"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("First Name was changed from '" + u.OverrideBlank(originalUser(field)) + "' to '" + u.OverrideBlank(user(field)) + "'")
                    End If
                    field = "LastName"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("Last Name was changed from '" + u.OverrideBlank(originalUser(field)) + "' to '" + u.OverrideBlank(user(field)) + "'")
                    End If
                    field = "Email"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("Email was changed from '" + u.OverrideBlank(originalUser(field)) + "' to '" + u.OverrideBlank(user(field)) + "'")
                    End If
                    field = "Administrator"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        ' Check box fields use formatCheckBoxMessage to describe the change and
                        ' name the edited user through f.GetUserName.
                        loggedString.Add("Administrator" + formatCheckBoxMessage(originalUser(field), user(field)) + " for " + f.GetUserName(data("UserKey")))
                    End If
                    field = "UserID"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("User ID was changed from '" + u.OverrideBlank(originalUser(field)) + "' to '" + u.OverrideBlank(user(field)) + "'")
                    End If
                    field = "GroupName"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("Security Group was changed from '" + u.OverrideBlank(originalUser(field)) + "' to '" + u.OverrideBlank(user(field)) + "' for " + f.GetUserName(data("UserKey")))
                    End If
                    field = "Active"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("Active" + formatCheckBoxMessage(originalUser(field), user(field)) + " for " + f.GetUserName(data("UserKey")))
                    End If
                    field = "Locked"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("Locked" + formatCheckBoxMessage(originalUser(field), user(field)) + " for " + f.GetUserName(data("UserKey")))
                    End If
                    field = "GLCompanyName"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("GL Company was changed from '" + u.OverrideBlank(originalUser(field)) + "' to '" + u.OverrideBlank(user(field)) + "' for " + f.GetUserName(data("UserKey")))
                    End If
                    field = "ServiceDescription"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        ' This message names the user with the first and last name from the stored
                        ' row, so a rename in the same save does not show here.
                        loggedString.Add("Default Service for " & originalUser("FirstName") & " " & originalUser("LastName") & " was changed from '" & u.OverrideBlank(originalUser(field)) & "' to '" & u.OverrideBlank(user(field)) & "'")
                    End If
                    field = "SSOAuthenticationOff"
                    Dim IsNull As Boolean = False
                    ' A missing stored value counts the same as an unset payload flag. For
                    ' example, stored Nothing with payload 0 sets IsNull and nothing is logged,
                    ' while payload 1 is logged as a change.
                    IsNull = IsNothing(originalUser(field)) And u.OverrideBlank(user(field), 0, "") = 0
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field)) And IsNull = False) Then
                        loggedString.Add("Do Not use SAML/SSO Authentication" + formatCheckBoxMessage(originalUser(field), user(field)) + " for " + f.GetUserName(data("UserKey")))
                    End If
                    field = "EnableAPIMCPUse"
                    If (u.OverrideBlank(originalUser(field)) <> u.OverrideBlank(user(field))) Then
                        loggedString.Add("Enable use of the API and MCP Server" + formatCheckBoxMessage(originalUser(field), user(field)) + " for " + f.GetUserName(data("UserKey")))
                    End If
                    ' All collected changes go into one log event, joined by ", ". Nothing is
                    ' logged when no watched field changed.
                    If loggedString.Count > 0 Then
                        _loggedDescription = String.Join(", ", loggedString.ToArray()).ToString
                        f.LogEvent(companyKey, userKey, "Admin Employees", user("UserKey"), "Change", 0, _loggedDescription)
                    End If
                End If

                ' For a new user this is the key just created. It is converted to Long on return.
                Return data("UserKey")

            Catch ex As Exception
                ' After an exception the function ends without a Return, so the caller gets 0, the
                ' default for Long, along with the appended message.
                MyBase.appendError(ex.Message)
            End Try
        End Function

    End Class
End Namespace
