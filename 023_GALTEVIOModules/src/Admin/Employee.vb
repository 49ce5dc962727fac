' Loads, saves, bulk-edits, reassigns, deletes and import-validates employee user records, with
' their detail tables, through stored procedures and a few built SQL statements. Each public
' request handler calls initRequest first and returns response at once if it fails; it then reads
' its inputs from parms and usually ends with setResponse. updateData calls updateUser first and
' runs the child updates only when that returns a positive key, which it passes to each one.
' Failures are gathered through appendError rather than thrown, so a save can partly succeed. The
' handlers share the inherited parms, data and response collections, and updateAddresses writes
' address keys back into parms("user").
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Imports System.Web
Imports GALTEVIO.Framework.DAL

Namespace Admin
''' <summary>
''' Implements IValidation through prepImport and validateData. prepImport reshapes an import row
''' into the nested skills, services, preferences and glCompanies structures that updateData reads.
''' </summary>
Public Class Employee
    Inherits StandardEditBase
    Implements IValidation
    ''' <summary>
    ''' Shared Framework.Functions instance. updateUser uses it for the password-format check and
    ''' event logging, and prepImport uses it to turn imported text into keys for titles, offices,
    ''' skills, services and other lookups.
    ''' </summary>
    Private f As New Framework.Functions

    ''' <summary>
    ''' Points the inherited primaryKeyField and idField at the numeric UserKey column and the text
    ''' UserID column.
    ''' </summary>
    Public Sub New()
        primaryKeyField = "UserKey"
        idField = "UserID"
    End Sub

    ''' <summary>
    ''' Sends both key and id to sptUserGet every time, so a caller that passes neither sends 0 and
    ''' "". If an exception occurs, the function result is never assigned and the caller gets
    ''' Nothing, with the message added through appendError.
    ''' </summary>
    Public Overrides Function getDataTable(Optional ByVal key As Int64 = 0, Optional ByVal id As String = "") As DataTable
        Try
            d.RemoveParameters(False)

            d.AddParameter("@UserKey", key)
            d.AddParameter("@UserID", id)

            getDataTable = d.ExecuteDataTable("sptUserGet")
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try
    End Function

    ''' <summary>
    ''' Runs sptUserGetAllDetails and returns its DataSet. Through the ByRef tables argument it also
    ''' returns the names of the leading result tables in order. getUser pairs those names with
    ''' Tables(0), Tables(1) and so on, so the order of the filterKeys.Add calls below must match
    ''' the order of the procedure's result sets. Tables(10) is not named here and goes into data as
    ''' "goals". If an exception occurs, tables keeps the value the caller passed in.
    ''' </summary>
    Public Overrides Function getDataSet(ByVal key As Int64, ByRef tables As Array) As DataSet
        Dim filterKeys As New ArrayList()

        Try
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", key)
            getDataSet = d.ExecuteDataset("sptUserGetAllDetails")

            ' Stays empty when the procedure returns no rows, so the client receives an empty
            ' AuthToken for an unknown key.
            Dim authToken As String = "" 'encrypted token to get contact's gl data without having to log in as that contact

            If d.Populated Then
                ' Encrypts "UserKey|CompanyKey" taken from the first row of the first table. For
                ' example, user 42 in company 7 gives the plain text "42|7" before encryption.
                With getDataSet.Tables(0).Rows(0)
                    authToken = u.Encrypt(.Item("UserKey") & "|" & .Item("CompanyKey"), True)
                End With

            End If

            ' These values go into the inherited data collection rather than the returned DataSet,
            ' so they reach the client beside the named tables and not among them.
            data.Add("ldapserver", u.GetAppSetting("ldapserver"))
            data.Add("AuthToken", authToken)
            data.Add("goals", getDataSet.Tables(10))

            ' Nine names for Tables(0) through Tables(8). "GLCompanies" at index 8 must stay
            ' aligned with the ninth result set of sptUserGetAllDetails.
            filterKeys.Add("user")
            filterKeys.Add("skills")
            filterKeys.Add("specialties")
            filterKeys.Add("notifications")
            filterKeys.Add("preferences")
            filterKeys.Add("services")
            filterKeys.Add("addresses")
            filterKeys.Add("defaultCalendar")
            filterKeys.Add("GLCompanies")

            ' Assigned only after every earlier step succeeds. A failure before this point leaves
            ' tables as Nothing, which is the signal getUser checks.
            tables = filterKeys.ToArray()

            Dim cf As New Framework.CustomFields()
            ' Loads the custom-field values for the "Employees" entity, keyed on the UserKey
            ' column of the first table and scoped to the inherited companyKey.
            cf.getData(data, "Employees", getDataSet.Tables(0), "UserKey", , companyKey)
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try
    End Function

    ''' <summary>
    ''' Returns one user with all detail tables, packed into one object keyed by table name instead
    ''' of a list of tables. The userKey parameter defaults to 0 when blank.
    ''' </summary>
    Public Function getUser(ByVal request As ASObject) As ASObject
        Dim key As Int64
        Dim filterKeys As Array
        Dim filteredData As New ASObject
        Dim vp As Int32
        Dim dsData As DataSet

        If Not initRequest(request) Then Return response

        key = u.OverrideBlank(parms("userKey"), 0)

        dsData = getDataSet(key, filterKeys)
        ' filterKeys stays Nothing only when getDataSet failed before setting it, and by then its
        ' error has already been appended, so setResponse returns that error.
        If filterKeys Is Nothing Then Return setResponse()

        ' Pairs each name with the table at the same index. For example, vp = 0 maps "user" to
        ' Tables(0), and vp = 8 maps "GLCompanies" to Tables(8).
        For vp = 0 To filterKeys.Length - 1
            filteredData.Add(filterKeys(vp), dsData.Tables(vp))
        Next

        ' The data is written straight into response together with setEndTime, instead of through
        ' addTable and setResponse as the other handlers do, so the client receives one keyed
        ' object rather than separate tables.
        response("data") = filteredData
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Returns the font list as a table named "font". It has no other inputs.
    ''' </summary>
    Public Function getLists(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim lists As New Framework.Functions
        addTable(lists.getFontList(), "font")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists projects in the company given by SessionCompanyKey that the user in UserKey is
    ''' assigned to, sorted by ProjectNumber. A non-blank SearchTxt narrows the list to a substring
    ''' match on number or name. For example, "12" matches ProjectNumber "A120" and ProjectName "Q12
    ''' launch".
    ''' </summary>
    Public Function searchProjects(ByVal request As ASObject) As ASObject
        Dim query As String
        Dim qSearch As String

        If Not initRequest(request) Then Return response

        qSearch = u.OverrideBlank(parms("SearchTxt"))

        query = "Select p.ProjectKey, p.ProjectNumber, p.ProjectName from tProject p (nolock) inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey"
        query &= " Where p.CompanyKey = @CompanyKey and a.UserKey = @UserKey"
        ' The LIKE clause and the @SearchTxt parameter at the AddParameter call below use the same
        ' length test, so the parameter exists exactly when the SQL refers to it.
        If qSearch.Length > 0 Then
            query &= " and (ProjectNumber like '%' + @SearchTxt + '%' OR ProjectName like '%' + @SearchTxt + '%')"
        End If
        query &= " Order By ProjectNumber"

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", u.OverrideBlank(parms("SessionCompanyKey"), 0))
        d.AddParameter("@UserKey", u.OverrideBlank(parms("UserKey"), 0))
        If qSearch.Length > 0 Then d.AddParameter("@SearchTxt", qSearch)
        addTable(d.ExecuteDataTable(CommandType.Text, query))

        Return setResponse()
    End Function

    ''' <summary>
    ''' return the default calendar folder of the specified user
    ''' </summary>
    Public Function ensureDefaultCalendarReturn(ByVal request As ASObject) As ASObject
        ' The local userKey here is the target user from parms and hides the inherited userKey
        ' that other methods use as the acting user. The query returns the user's default calendar
        ' folder with IsDefault and IncludeInSync fixed at 1. The LEFT join leaves SyncDirection
        ' null when the folder has no sync folder. The result is empty when the user has no
        ' matching DefaultCMFolderKey.
        Dim userKey As Integer
        Dim q As String

        If Not initRequest(request) Then Return response

        userKey = u.OverrideBlank(parms("UserKey"), 0)
        q = "SELECT f.*, u.DefaultCalendarColor, u.UserID, 1 AS IsDefault, 1 AS IncludeInSync, sf.SyncDirection"
        q &= " FROM tCMFolder f (nolock)"
        q &= " INNER JOIN tUser u (nolock) ON f.CMFolderKey = u.DefaultCMFolderKey"
        q &= " LEFT OUTER JOIN tSyncFolder sf (nolock) on f.SyncFolderKey = sf.SyncFolderKey"
        ' userKey is an Integer, so its ToString gives only digits. vbTab only separates WHERE
        ' from the condition.
        q &= " WHERE" & vbTab & "u.UserKey = " & userKey.ToString

        ' The query takes no parameters. Clearing them stops values from an earlier call going
        ' along with this statement.
        d.RemoveParameters(False)
        addTable(d.ExecuteDataTable(CommandType.Text, q))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves one employee with every section the client sent and returns the saved UserKey, or -1
    ''' when the user row could not be saved. A missing section, or one without updatedItems, leaves
    ''' that part of the record unchanged.
    ''' </summary>
    Public Overrides Function updateData(ByVal dataItem As ASObject) As Int64
        Dim key As Int64 = -1

        Dim user As ASObject = CType(dataItem("user"), ASObject)
        ' IIf evaluates both of its branches, so dataItem("user") must be present even when the
        ' top-level entry exists. These reads sit outside the Try, so a failed cast here reaches
        ' the caller instead of appendError.
        Dim skills As ASObject = CType(IIf(dataItem("skills") Is Nothing, dataItem("user")("skills"), dataItem("skills")), ASObject)
        Dim specialties As ASObject = CType(dataItem("specialties"), ASObject)
        Dim notifications As ASObject = CType(dataItem("notifications"), ASObject)
        Dim preferences As ASObject = CType(IIf(dataItem("preferences") Is Nothing, dataItem("user")("preferences"), dataItem("preferences")), ASObject)
        Dim services As ASObject = CType(IIf(dataItem("services") Is Nothing, dataItem("user")("services"), dataItem("services")), ASObject)
        Dim salesGoals As ASObject = CType(dataItem("salesGoal"), ASObject)
        Dim addresses As ASObject = CType(dataItem("addresses"), ASObject)
        ' glCompanies is cast to a plain Array, not an ASObject with updatedItems like the other
        ' sections, because updateGLCompanies replaces the whole set.
        Dim glCompanies As Array = CType(IIf(dataItem("glCompanies") Is Nothing, dataItem("user")("glCompanies"), dataItem("glCompanies")), Array)
        Dim assignments As ASObject = CType(dataItem("projectAssignments"), ASObject)
        Dim cf As New Framework.CustomFields()

        Try
            ' The user row is saved first because every child table needs the key it returns,
            ' which may be new.
            key = updateUser(user)

            ' A child update that raises an exception jumps to the Catch below and skips the
            ' remaining child updates and the custom fields. Children that already ran keep their
            ' changes.
            If key > 0 Then
                updateSkills(skills, key)
                updateSpecialty(specialties, key)
                updateNotifications(notifications, key)
                updatePreferences(preferences, key)
                updateServices(services, key)
                updateSalesGoals(salesGoals, key)
                updateAddresses(addresses, key)
                updateGLCompanies(glCompanies, key)

                ' update custom fields
                If parms.ContainsKey("cfData") Then
                    ' Runs in the order init, map keys, save, complete. setNewEntityKey maps the
                    ' UserKey the client sent to the key returned by updateUser, and the two
                    ' differ when the save produced a new key.
                    If Not parms("cfData") Is Nothing Then
                        cf.saveDataInit(d, parms("cfData"))
                        cf.setNewEntityKey(CType(user("UserKey"), Int64), key)
                        cf.saveData()
                        cf.saveDataComplete("Employees", "tUser", "UserKey", response, "CustomFieldKey")
                    End If
                End If
            End If
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

        Return key
    End Function

    ''' <summary>
    ''' Writes the core employee fields through sptUserUpdateEmployee and takes its return value as
    ''' the key; a value of 0 or less counts as failure. On success it then saves login details when
    ''' LoginModified is set and email sync settings when SyncSetupModified is set. The
    ''' custom-field-key update and the conversion to a contact come after that check and run
    ''' whatever the outcome.
    ''' </summary>
    Private Function updateUser(ByVal user As ASObject) As Int64
        Dim error_string As String
        Dim key As Int64 = -1
        Dim newPwdStatus As Integer
        Dim fullLevels As Int64

        Try
            d.RemoveParameters(False)
            ' A blank UserKey is sent as 0.
            d.AddParameter("@UserKey", SqlDbType.Int, 16, u.OverrideBlank(user("UserKey"), 0))
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@FirstName", SqlDbType.VarChar, 100, u.DBValue(user("FirstName")))
            d.AddParameter("@MiddleName", SqlDbType.VarChar, 100, u.DBValue(user("MiddleName")))
            d.AddParameter("@LastName", SqlDbType.VarChar, 100, u.DBValue(user("LastName")))
            d.AddParameter("@Salutation", SqlDbType.VarChar, 10, u.DBValue(user("Salutation")))
            d.AddParameter("@Phone1", SqlDbType.VarChar, 50, u.DBValue(user("Phone1")))
            d.AddParameter("@Phone2", SqlDbType.VarChar, 50, u.DBValue(user("Phone2")))
            d.AddParameter("@Cell", SqlDbType.VarChar, 50, u.DBValue(user("Cell")))
            d.AddParameter("@Fax", SqlDbType.VarChar, 50, u.DBValue(user("Fax")))
            d.AddParameter("@Pager", SqlDbType.VarChar, 50, u.DBValue(user("Pager")))
            d.AddParameter("@Title", SqlDbType.VarChar, 200, u.DBValue(user("Title")))
            d.AddParameter("@Email", SqlDbType.VarChar, 100, u.DBValue(user("Email")))
            d.AddParameter("@SystemID", SqlDbType.VarChar, 500, u.DBValue(user("SystemID")))
            d.AddParameter("@ContactMethod", SqlDbType.TinyInt, 16, u.DBValue(user("ContactMethod")))
            ' Foreign keys such as department, office, default service and security group pass a
            ' default of 0 to DBValue, while most other fields pass no default.
            d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(user("DepartmentKey"), 0))
            d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(user("OfficeKey"), 0))
            d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, u.DBValue(user("TimeZoneIndex")))
            d.AddParameter("@Supervisor", SqlDbType.TinyInt, 16, u.DBValue(user("Supervisor")))
            d.AddParameter("@DefaultServiceKey", SqlDbType.Int, 16, u.DBValue(user("DefaultServiceKey"), 0))
            d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, u.DBValue(user("SecurityGroupKey"), 0))
            d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.DBValue(user("Locked")))
            d.AddParameter("@UserRole", SqlDbType.VarChar, 300, u.DBValue(user("UserRole")))
            d.AddParameter("@Assistant", SqlDbType.VarChar, 300, u.DBValue(user("Assistant")))
            d.AddParameter("@AssistantPhone", SqlDbType.VarChar, 50, u.DBValue(user("AssistantPhone")))
            d.AddParameter("@AssistantEmail", SqlDbType.VarChar, 100, u.DBValue(user("AssistantEmail")))
            d.AddParameter("@Birthday", SqlDbType.DateTime, u.DBValue(user("Birthday")))
            d.AddParameter("@SpouseName", SqlDbType.VarChar, 300, u.DBValue(user("SpouseName")))
            d.AddParameter("@Children", SqlDbType.VarChar, 500, u.DBValue(user("Children")))
            d.AddParameter("@Anniversary", SqlDbType.DateTime, u.DBValue(user("Anniversary")))
            d.AddParameter("@Hobbies", SqlDbType.VarChar, 500, u.DBValue(user("Hobbies")))
            d.AddParameter("@Comments", SqlDbType.VarChar, 1000, u.DBValue(user("Comments")))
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
            ' The subscription and deliverable flags use OverrideBlank with 0, so a missing flag
            ' is stored as 0 and not passed through DBValue like the fields above.
            d.AddParameter("@SubscribeDiary", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeDiary"), 0))
            d.AddParameter("@SubscribeToDo", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeToDo"), 0))
            d.AddParameter("@SubscribeFileUpload", SqlDbType.Int, 16, u.OverrideBlank(user("SubscribeFileUpload"), 0))
            d.AddParameter("@DeliverableReviewer", SqlDbType.Int, 16, u.OverrideBlank(user("DeliverableReviewer"), 0))
            d.AddParameter("@DeliverableNotify", SqlDbType.Int, 16, u.OverrideBlank(user("DeliverableNotify"), 0))
            d.AddParameter("@Contractor", SqlDbType.TinyInt, 16, u.OverrideBlank(user("Contractor"), 0))
            d.AddParameter("@RequireUserTimeDetails", SqlDbType.TinyInt, 16, u.OverrideBlank(user("RequireUserTimeDetails"), 0))
            d.AddParameter("@BackupApprover", SqlDbType.Int, 16, u.DBValue(user("BackupApprover")))
            d.AddParameter("@CreditCardApprover", SqlDbType.Int, 16, u.DBValue(user("CreditCardApprover")))
            d.AddParameter("@DateHired", SqlDbType.SmallDateTime, u.DBValue(user("DateHired")))
            d.AddParameter("@TitleKey", SqlDbType.Int, 16, u.DBValue(user("TitleKey")))
            d.AddParameter("@SignatureFont", SqlDbType.VarChar, 100, u.DBValue(user("SignatureFont")))

            d.ExecNonQuery("sptUserUpdateEmployee")
            ' This return value is the saved UserKey. It is also written to data("UserKey"), which
            ' the custom-field-key update further down reads.
            key = d.ReturnValue

            ' The custom-field-key block and the convert block further down sit outside this If
            ' and still run when the save failed.
            If key <= 0 Then
                appendError("The Employee record could not be updated", "row")
            Else
                data("UserKey") = d.ReturnValue

                ' Login details are saved only when the client marked them as changed. prepImport
                ' sets this flag when an import has a UserID or Active column.
                If user("LoginModified") Then

                    ' A blank RightLevel is treated as level 0.
                    fullLevels = u.OverrideBlank(user("RightLevel"), 0)
                    Dim en As New Encryptor
                    ' Decrypts the UserLevels app setting into a list of level:max pairs separated
                    ' by "|". An empty result leaves maxUserLevels at -1.
                    Dim lvls As String = en.Decrypt(u.GetAppSetting("UserLevels"), "USER_LEVELS_KEY_PLACEHOLDER", True)

                    Dim maxUserLevels As Int64 = -1
                    If lvls.Length > 0 Then
                        Dim allLevels() As String = lvls.Split("|")
                        ' Finds the limit for the chosen level. For example, with "0:10|1:5|2:3"
                        ' and fullLevels = 1, maxUserLevels becomes 5. A level with no matching
                        ' pair keeps -1. The loop does not stop early, so when a level appears
                        ' twice the later pair wins.
                        For Each levelInfo As String In allLevels
                            Dim aLevel() As String = levelInfo.Split(":")
                            If u.OverrideBlank(aLevel(0), 0) = fullLevels Then
                                maxUserLevels = u.OverrideBlank(aLevel(1), 0)
                            End If
                        Next
                    End If


                    ' if a new password is eneterd, then make sure its valid.
                    If u.OverrideBlank(user("NewPassword")).Trim().Length > 0 Then


                        ' Checks the trimmed new password against the trimmed UserID and the
                        ' inherited userKey. A negative status puts the validator's message,
                        ' returned through error_string, in place of the login save, so the login
                        ' row is left untouched.
                        newPwdStatus = f.ValidatePasswordFormat(u.OverrideBlank(user("NewPassword")).Trim(), u.OverrideBlank(user("UserID")).Trim(), userKey, error_string)
                        If newPwdStatus < 0 Then
                            appendError(error_string, "row")
                        Else
                            d.RemoveParameters(False)
                            d.AddParameter("@UserKey", key)
                            d.AddParameter("@CompanyKey", companyKey)
                            d.AddParameter("@SecurityGroupKey", u.DBValue(user("SecurityGroupKey"), 0))
                            d.AddParameter("@Administrator", u.OverrideBlank(user("Administrator"), 0))
                            d.AddParameter("@UserID", u.DBValue(user("UserID").ToString.Trim))
                            ' Always true inside this branch. Password is replaced by the
                            ' encrypted form of the trimmed new password before it is sent.
                            If (u.OverrideBlank(user("NewPassword"))).Trim().Length > 0 Then
                                user("Password") = u.Encrypt(user("NewPassword").ToString.Trim, True)
                            End If
                            d.AddParameter("@Password", u.DBValue(user("Password")))
                            d.AddParameter("@Active", u.OverrideBlank(user("Active"), 1))
                            d.AddParameter("@Locked", u.OverrideBlank(user("Locked"), 0))
                            d.AddParameter("@ForcePwdChangeOnNextLogin", u.OverrideBlank(user("ForcePwdChangeOnNextLogin"), 0))
                            ' Employees are always saved with ClientVendorLogin 0. The activation
                            ' log in updateMultiple also uses this column to tell logins apart.
                            d.AddParameter("@ClientVendorLogin", 0)
                            d.AddParameter("@UpdatedByKey", userKey)
                            ' The user-count limit comes from application state, and the per-level
                            ' limit worked out above is sent with it.
                            d.AddParameter("@MaxUserCount", HttpContext.Current.Application("MaxUserCount"))
                            d.AddParameter("@RightLevel", fullLevels)
                            d.AddParameter("@MaxLevelCount", maxUserLevels)

                            d.ExecNonQuery("sptUserUpdateLogin")

                            ' Each known negative code gets its own message after the generic one,
                            ' and other negative codes get only the generic one. For -4 the text
                            ' includes both numbers, for example "at level 1 (5 allowed)".
                            If d.ReturnValue < 0 Then
                                appendError("The contact was saved, but there problem saving the login information.", "row")

                                Dim userStatus As Int64 = d.ReturnValue

                                Select Case userStatus


                                    Case -1
                                        appendError("The user ID entered has already been used. Select a new User ID and save the contact again.", "row")
                                    Case -2
                                        appendError("There must be at least one administrator", "row")
                                    Case -3
                                        appendError("You have exceeded the maximum number of full logins", "row")

                                    Case -4
                                        appendError("You have exceeded the maximum number of logins at level " & fullLevels & " (" & maxUserLevels & " allowed)", "row")

                                    Case -5
                                        appendError("You have exceeded the maximum number of logins for a test account.", "row")

                                End Select
                            End If

                        End If

                    Else
                        ' With no new password, the stored Password value the client sent back is
                        ' passed through unchanged. UserID is not trimmed here, unlike in the
                        ' branch above.
                        d.RemoveParameters(False)
                        d.AddParameter("@UserKey", key)
                        d.AddParameter("@CompanyKey", companyKey)
                        d.AddParameter("@SecurityGroupKey", u.DBValue(user("SecurityGroupKey"), 0))
                        d.AddParameter("@Administrator", u.OverrideBlank(user("Administrator"), 0))
                        d.AddParameter("@UserID", u.DBValue(user("UserID")))
                        d.AddParameter("@Password", u.DBValue(user("Password")))
                        d.AddParameter("@Active", u.OverrideBlank(user("Active"), 1))
                        d.AddParameter("@Locked", u.OverrideBlank(user("Locked"), 0))
                        d.AddParameter("@ForcePwdChangeOnNextLogin", u.OverrideBlank(user("ForcePwdChangeOnNextLogin"), 0))
                        d.AddParameter("@ClientVendorLogin", 0)
                        d.AddParameter("@UpdatedByKey", userKey)
                        d.AddParameter("@MaxUserCount", HttpContext.Current.Application("MaxUserCount"))
                        d.AddParameter("@RightLevel", fullLevels)
                        d.AddParameter("@MaxLevelCount", maxUserLevels)

                        d.ExecNonQuery("sptUserUpdateLogin")

                        If d.ReturnValue < 0 Then
                            appendError("The contact was saved, but there problem saving the login information.", "row")

                            Dim userStatus As Int64 = d.ReturnValue

                            Select Case userStatus


                                Case -1
                                    appendError("The user ID entered has already been used. Select a new User ID and save the contact again.", "row")
                                Case -2
                                    appendError("There must be at least one administrator", "row")
                                Case -3
                                    appendError("You have exceeded the maximum number of full logins", "row")

                                Case -4
                                    appendError("You have exceeded the maximum number of logins at level " & fullLevels & " (" & maxUserLevels & " allowed)", "row")

                                Case -5
                                    appendError("You have exceeded the maximum number of logins for a test account.", "row")

                            End Select
                        End If
                    End If
                End If

                ' Saves mailbox settings only when the client marked them as changed. A non-blank
                ' NewEmailPassword is encrypted into EmailPassword; otherwise the existing
                ' EmailPassword is sent again.
                If user("SyncSetupModified") Then
                    d.RemoveParameters(False)

                    d.AddParameter("@UserKey", key)
                    d.AddParameter("@EmailMailBox", u.DBValue(user("EmailMailBox")))
                    d.AddParameter("@EmailUserID", u.DBValue(user("EmailUserID")))
                    If u.OverrideBlank(user("NewEmailPassword")).Length > 0 Then user("EmailPassword") = u.Encrypt(user("NewEmailPassword"), True)
                    d.AddParameter("@EmailPassword", u.DBValue(user("EmailPassword")))

                    d.ExecNonQuery("sptUserPreferenceEmailUpdate")
                End If
            End If

            ' When the client asks for it, sets CustomFieldKey directly on tUser using the key
            ' stored in data("UserKey") by the successful save above.
            If u.OverrideBlank(user("UpdateCustomFieldKey"), 0) = 1 Then
                d.RemoveParameters(False)
                d.AddParameter("@CustomFieldKey", u.OverrideBlank(user("CustomFieldKey"), 0))
                d.AddParameter("@UserKey", data("UserKey"))
                d.ExecNonQuery(CommandType.Text, "Update tUser Set CustomFieldKey = @CustomFieldKey Where UserKey = @UserKey", True)
            End If

            If u.OverrideBlank(user("ConvertToContact"), False) Then
                'we need to convert this to a contact before we save it
                Dim ds As New DBSession
                ' The session loaded for the acting user supplies the UserName used in the log
                ' text below.
                ds.Load("user", userKey)

                d.RemoveParameters(False)
                d.AddParameter("@UserKey", key)
                d.AddParameter("@UpdatedBy", userKey)
                d.AddParameter("@CompanyKey", companyKey)
                d.ExecNonQuery("sptUserConvert")

                ' Records the conversion after sptUserConvert has run. For example, first name Ann
                ' and last name Lee give "Ann Lee was converted to a contact by" followed by the
                ' acting user's name.
                f.LogEvent(ds, "Convert User", key, "Converted Employee To Contact", 0, u.OverrideBlank(user("FirstName"), "") & " " & u.OverrideBlank(user("LastName"), "") & " was converted to a contact by " & ds.UserName, f.GetUserName(u.OverrideBlank(key, 0)))
            End If
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

        ' Returns -1 when an exception occurs before the first save returns, or the value returned
        ' by sptUserUpdateEmployee otherwise.
        Return key
    End Function

    ''' <summary>
    ''' Sends one sptUserSkillUpdate call per entry in updatedItems; inserted and deleted lists are
    ''' not read. Rating defaults to 5 and selected to 0 when null. There is no Try here, so an
    ''' exception propagates to updateData and stops the child updates that follow.
    ''' </summary>
    Private Sub updateSkills(ByVal items As ASObject, ByVal key As Int64)
        If Not items Is Nothing Then
            If Not items("updatedItems") Is Nothing Then
                Dim updatedItems As Array
                updatedItems = CType(items("updatedItems"), Array)

                For vp As Int64 = 0 To updatedItems.Length - 1
                    Dim item As ASObject = CType(updatedItems(vp), ASObject)
                    d.RemoveParameters(False)

                    d.AddParameter("@UserKey", key)
                    d.AddParameter("@SkillKey", item("SkillKey"))
                    d.AddParameter("@Rating", u.OverrideNull(item("Rating"), 5))
                    d.AddParameter("@Description", u.DBValue(item("Description")))
                    d.AddParameter("@Selected", u.OverrideNull(item("selected"), 0))
                    d.ExecNonQuery("sptUserSkillUpdate")

                    If d.ReturnValue < 0 Then
                        appendError("This skill already exists for this person", "row")
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles three lists in this order: inserted, then updated, then deleted. Each has its own
    ''' Try, so a failure in one list stops the rest of that list but not the lists after it.
    ''' Inserts and updates both call sptUserSalesGoalUpdate with the same parameters.
    ''' </summary>
    Private Sub updateSalesGoals(ByVal items As ASObject, ByVal key As Int64)
        If Not items Is Nothing Then

            Dim item As ASObject

            If Not items("insertedItems") Is Nothing Then
                Dim returnValues As New ArrayList
                Dim insertedItems As Array = CType(items("insertedItems"), Array)

                Try
                    For i As Int64 = 0 To insertedItems.Length - 1
                        item = CType(insertedItems(i), ASObject)
                        ' Maps the client-side GoalKey to the key the procedure returns, so the
                        ' client can swap its temporary keys. When an insert fails, the entry
                        ' still goes into the list with only oldKey.
                        Dim ht As New Hashtable()
                        ht.Add("oldKey", item("GoalKey"))

                        d.RemoveParameters(False)
                        d.AddParameter("@GoalKey", u.DBValue(item("GoalKey")))
                        d.AddParameter("@EntityKey", key)
                        d.AddParameter("@Entity", "tUser")
                        d.AddParameter("@Year", item("Year"))
                        ' Blank month and total amounts are sent as 0.0.
                        d.AddParameter("@Total", u.OverrideBlank(item("Total"), 0.0, , 2))
                        d.AddParameter("@Month1", u.OverrideBlank(item("Month1"), 0.0, , 2))
                        d.AddParameter("@Month2", u.OverrideBlank(item("Month2"), 0.0, , 2))
                        d.AddParameter("@Month3", u.OverrideBlank(item("Month3"), 0.0, , 2))
                        d.AddParameter("@Month4", u.OverrideBlank(item("Month4"), 0.0, , 2))
                        d.AddParameter("@Month5", u.OverrideBlank(item("Month5"), 0.0, , 2))
                        d.AddParameter("@Month6", u.OverrideBlank(item("Month6"), 0.0, , 2))
                        d.AddParameter("@Month7", u.OverrideBlank(item("Month7"), 0.0, , 2))
                        d.AddParameter("@Month8", u.OverrideBlank(item("Month8"), 0.0, , 2))
                        d.AddParameter("@Month9", u.OverrideBlank(item("Month9"), 0.0, , 2))
                        d.AddParameter("@Month10", u.OverrideBlank(item("Month10"), 0.0, , 2))
                        d.AddParameter("@Month11", u.OverrideBlank(item("Month11"), 0.0, , 2))
                        d.AddParameter("@Month12", u.OverrideBlank(item("Month12"), 0.0, , 2))

                        d.ExecNonQuery("sptUserSalesGoalUpdate")
                        If d.ReturnValue < 0 Then
                            appendError("There was an error Creating Sales Goals", "row")
                        Else
                            ht.Add("newKey", d.ReturnValue)
                        End If
                        returnValues.Add(ht)
                    Next
                    ' newGoalKeys is added only when the whole insert loop finishes. An exception
                    ' partway through leaves it out.
                    data.Add("newGoalKeys", returnValues)
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If

            If Not items("updatedItems") Is Nothing Then
                Dim updatedItems As Array = CType(items("updatedItems"), Array)
                Try
                    For i As Int64 = 0 To updatedItems.Length - 1
                        item = CType(updatedItems(i), ASObject)
                        d.RemoveParameters(False)

                        d.AddParameter("@GoalKey", u.DBValue(item("GoalKey")))
                        d.AddParameter("@EntityKey", key)
                        d.AddParameter("@Entity", "tUser")
                        d.AddParameter("@Year", item("Year"))
                        d.AddParameter("@Total", u.OverrideBlank(item("Total"), 0.0, , 2))
                        d.AddParameter("@Month1", u.OverrideBlank(item("Month1"), 0.0, , 2))
                        d.AddParameter("@Month2", u.OverrideBlank(item("Month2"), 0.0, , 2))
                        d.AddParameter("@Month3", u.OverrideBlank(item("Month3"), 0.0, , 2))
                        d.AddParameter("@Month4", u.OverrideBlank(item("Month4"), 0.0, , 2))
                        d.AddParameter("@Month5", u.OverrideBlank(item("Month5"), 0.0, , 2))
                        d.AddParameter("@Month6", u.OverrideBlank(item("Month6"), 0.0, , 2))
                        d.AddParameter("@Month7", u.OverrideBlank(item("Month7"), 0.0, , 2))
                        d.AddParameter("@Month8", u.OverrideBlank(item("Month8"), 0.0, , 2))
                        d.AddParameter("@Month9", u.OverrideBlank(item("Month9"), 0.0, , 2))
                        d.AddParameter("@Month10", u.OverrideBlank(item("Month10"), 0.0, , 2))
                        d.AddParameter("@Month11", u.OverrideBlank(item("Month11"), 0.0, , 2))
                        d.AddParameter("@Month12", u.OverrideBlank(item("Month12"), 0.0, , 2))

                        d.ExecNonQuery("sptUserSalesGoalUpdate")
                        If d.ReturnValue < 0 Then appendError("There was an error updating Sales Goals", "row")
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If

            If Not items("deletedItems") Is Nothing Then
                Dim deletedItems As Array = CType(items("deletedItems"), Array)

                Try
                    For i As Int64 = 0 To deletedItems.Length - 1
                        item = CType(deletedItems(i), ASObject)
                        ' Only goals with a positive GoalKey are deleted. Entries that were never
                        ' saved have nothing to delete.
                        If item("GoalKey") > 0 Then
                            d.RemoveParameters(False)
                            d.AddParameter("@GoalKey", u.DBValue(item("GoalKey")))
                            d.ExecNonQuery("sptUserSalesGoalDelete")
                            If d.ReturnValue < 0 Then
                                appendError("There was an error Deleting Sales Goals", "row")
                            End If
                        End If
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as updateSkills for specialties, except that the loop sits inside a Try, so a
    ''' failure ends this list without stopping updateData's later child updates.
    ''' </summary>
    Private Sub updateSpecialty(ByVal items As ASObject, ByVal key As Int64)
        If Not items Is Nothing Then
            If Not items("updatedItems") Is Nothing Then
                Dim updatedItems As Array
                updatedItems = CType(items("updatedItems"), Array)

                Try
                    For vp As Int64 = 0 To updatedItems.Length - 1
                        Dim item As ASObject = CType(updatedItems(vp), ASObject)
                        d.RemoveParameters(False)

                        d.AddParameter("@UserKey", key)
                        d.AddParameter("@SkillSpecialtyKey", u.DBValue(item("SkillSpecialtyKey")))
                        d.AddParameter("@Rating", u.OverrideNull(item("Rating"), 5))
                        d.AddParameter("@Description", u.DBValue(item("Description")))
                        d.AddParameter("@Selected", u.OverrideNull(item("selected"), 0))
                        d.ExecNonQuery("sptUserSkillSpecialtyUpdate")

                        If d.ReturnValue < 0 Then
                            appendError("This specialty already exists for this person", "row")
                        End If
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves each changed notification setting with up to three values and a selected flag. Only
    ''' updatedItems is read.
    ''' </summary>
    Private Sub updateNotifications(ByVal items As ASObject, ByVal key As Int64)
        If Not items Is Nothing Then
            If Not items("updatedItems") Is Nothing Then
                Dim updatedItems As Array
                updatedItems = CType(items("updatedItems"), Array)

                Try
                    For vp As Int64 = 0 To updatedItems.Length - 1
                        Dim item As ASObject = CType(updatedItems(vp), ASObject)
                        d.RemoveParameters(False)

                        d.AddParameter("@UserKey", key)
                        d.AddParameter("@NotificationID", item("NotificationID"))
                        d.AddParameter("@Value", u.DBValue(item("Value")))
                        d.AddParameter("@Value2", u.DBValue(item("Value2")))
                        d.AddParameter("@Value3", u.DBValue(item("Value3")))
                        d.AddParameter("@Selected", u.OverrideNull(item("selected"), 0))
                        d.ExecNonQuery("sptUserNotificationUpdate")

                        If d.ReturnValue < 0 Then
                            appendError("There was an error updating notifications", "row")
                        End If
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Preferences arrive as one object rather than a list, so there is a single call. The daily
    ''' hour fields go through AddParameterDec, while the flags go through AddParameter.
    ''' </summary>
    Private Sub updatePreferences(ByVal item As ASObject, ByVal key As Int64)
        If Not item Is Nothing Then
            Try
                d.RemoveParameters(False)

                d.AddParameter("@UserKey", key)
                d.AddParameter("@TimesheetRequired", u.DBValue(item("TimesheetRequired")))
                d.AddParameterDec("@HoursMonday", u.DBValue(item("HoursMonday")))
                d.AddParameterDec("@HoursTuesday", u.DBValue(item("HoursTuesday")))
                d.AddParameterDec("@HoursWednesday", u.DBValue(item("HoursWednesday")))
                d.AddParameterDec("@HoursThursday", u.DBValue(item("HoursThursday")))
                d.AddParameterDec("@HoursFriday", u.DBValue(item("HoursFriday")))
                d.AddParameterDec("@HoursSaturday", u.DBValue(item("HoursSaturday")))
                d.AddParameterDec("@HoursSunday", u.DBValue(item("HoursSunday")))
                d.AddParameter("@RequireMinimumHours", u.DBValue(item("RequireMinimumHours")))
                d.ExecNonQuery("sptUserPreferenceUpdate")
                If d.ReturnValue < 0 Then
                    appendError("There was an error updating Preferences", "row")
                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves which services the user is linked to, one call per entry in updatedItems, with
    ''' selected defaulting to 0.
    ''' </summary>
    Private Sub updateServices(ByVal items As ASObject, ByVal key As Int64)
        If Not items Is Nothing Then
            If Not items("updatedItems") Is Nothing Then
                Dim updatedItems As Array
                updatedItems = CType(items("updatedItems"), Array)

                Try
                    For vp As Int64 = 0 To updatedItems.Length - 1
                        Dim item As ASObject = CType(updatedItems(vp), ASObject)
                        d.RemoveParameters(False)

                        d.AddParameter("@UserKey", key)
                        d.AddParameter("@ServiceKey", item("ServiceKey"))
                        d.AddParameter("@Selected", u.OverrideNull(item("selected"), 0))
                        d.ExecNonQuery("sptUserServiceUpdate")

                        If d.ReturnValue < 0 Then
                            appendError("There was an error updating services", "row")
                        End If
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' This deals with only assigning the user to the eligible gl companies
    ''' Note that companies available to be assigned to user are controlled
    ''' through company, see updateCompany method 
    ''' </summary>
    Private Sub updateGLCompanies(ByVal items As Array, ByVal key As Int64)
        ' Nothing leaves GL company access unchanged, but an empty array still runs the delete and
        ' removes all access. The delete sits outside the Try, so a failure there reaches
        ' updateData.
        If Not items Is Nothing Then

            'Remove all current relationships
            d.RemoveParameters(False)

            d.AddParameter("@UserKey", key)
            d.ExecNonQuery("sptUserGLCompanyAccessDelete")


            Try
                'Insert Selected GLCompanies
                For vp As Int64 = 0 To items.Length - 1
                    ' Only entries whose Selected equals 1 are inserted again. That field name is
                    ' capitalised, matching what prepImport builds for GL companies.
                    Dim item As ASObject = CType(items(vp), ASObject)

                    If item("Selected") = 1 Then
                        d.RemoveParameters(False)

                        d.AddParameter("@UserKey", key)
                        d.AddParameter("@GLCompanyKey", item("GLCompanyKey"))

                        d.ExecNonQuery("sptUserGLCompanyAccessInsert")
                    End If
                Next

            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the user's address rows and then points the business, home and other address keys on
    ''' tUser at the results. newAddressKeys is always added to data, even when no address updates
    ''' were sent.
    ''' </summary>
    Private Sub updateAddresses(ByVal addressUpdates As ASObject, ByVal key As Int64)
        Dim ab As New sales.Address(companyKey, 0, "tUser", key)

        If Not addressUpdates Is Nothing Then
            ab.save(addressUpdates("insertedItems"), addressUpdates("updatedItems"), addressUpdates("deletedItems"))
        End If
        data.Add("newAddressKeys", ab.getNewKeysHash())

        'if updateBusiness set to true, update tUser.AddressKey for this contact. else, dont touch the value
        If parms("updateBusiness") Then
            ' For each address slot whose update flag is set: a key of 0 or less is inserted only
            ' if the address has content; a positive key with content is updated; a positive key
            ' with no content is deleted and the slot set to 0. For example, businessAddress with
            ' AddressKey 15 and every field cleared deletes row 15 and stores 0.
            If parms("businessAddress")("AddressKey") <= 0 Then
                If ab.hasAddress(parms("businessAddress")) Then
                    parms("user")("AddressKey") = ab.insertAddress(parms("businessAddress"))
                End If
            Else
                If ab.hasAddress(parms("businessAddress")) Then
                    ab.updateAddress(parms("businessAddress"))
                    parms("user")("AddressKey") = parms("businessAddress")("AddressKey")
                Else
                    ab.deleteAddress(CType(parms("businessAddress")("AddressKey"), Int64))
                    parms("user")("AddressKey") = 0
                End If
            End If
        End If

        'if updateHome set to true, update tUser.HomeAddressKey for this contact. else, dont touch the value
        If CType(parms("updateHome"), Boolean) Then
            ' The home slot follows the same rules as the business slot. Its flag is converted
            ' with CType before the test, while the business and other flags are tested as they
            ' stand.
            If parms("homeAddress")("AddressKey") <= 0 Then
                If ab.hasAddress(parms("homeAddress")) Then
                    parms("user")("HomeAddressKey") = ab.insertAddress(parms("homeAddress"))
                End If
            Else
                If ab.hasAddress(parms("homeAddress")) Then
                    ab.updateAddress(parms("homeAddress"))
                    parms("user")("HomeAddressKey") = parms("homeAddress")("AddressKey")
                Else
                    ab.deleteAddress(CType(parms("homeAddress")("AddressKey"), Int64))
                    parms("user")("HomeAddressKey") = 0
                End If
            End If
        End If

        'if updateOther set to true, update tUser.OtherAddressKey for this contact. else, dont touch the value
        If parms("updateOther") Then
            ' The other-address slot follows the same insert, update and delete rules as the
            ' business slot.
            If parms("otherAddress")("AddressKey") <= 0 Then
                If ab.hasAddress(parms("otherAddress")) Then
                    parms("user")("OtherAddressKey") = ab.insertAddress(parms("otherAddress"))
                End If
            Else
                If ab.hasAddress(parms("otherAddress")) Then
                    ab.updateAddress(parms("otherAddress"))
                    parms("user")("OtherAddressKey") = parms("otherAddress")("AddressKey")
                Else
                    ab.deleteAddress(CType(parms("otherAddress")("AddressKey"), Int64))
                    parms("user")("OtherAddressKey") = 0
                End If
            End If
        End If

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", key)
        ' All three keys are written in one call whether or not their flags were set. A slot left
        ' alone sends whatever parms("user") already held, or 0 when blank.
        d.AddParameter("@AddressKey", u.DBValue(parms("user")("AddressKey"), 0))
        d.AddParameter("@HomeAddressKey", u.DBValue(parms("user")("HomeAddressKey"), 0))
        d.AddParameter("@OtherAddressKey", u.DBValue(parms("user")("OtherAddressKey"), 0))
        d.ExecNonQuery("sptUserUpdateContactAddress")

        ' Returns the final three keys so the client can refresh its copy without reloading.
        data.Add("AddressKey", parms("user")("AddressKey"))
        data.Add("HomeAddressKey", parms("user")("HomeAddressKey"))
        data.Add("OtherAddressKey", parms("user")("OtherAddressKey"))
    End Sub

    Private Sub updateTemplate(ByVal items As ASObject, ByVal key As Int64)
        If Not items Is Nothing Then
            If Not items("updatedItems") Is Nothing Then
                Dim updatedItems As Array

                updatedItems = CType(items("updatedItems"), Array)

                Try
                    For vp As Int64 = 0 To updatedItems.Length - 1
                        Dim item As ASObject = CType(updatedItems(vp), ASObject)

                        If d.ReturnValue < 0 Then
                            appendError("", "row")
                        End If
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps only the comma-separated parts that parse as a whole Long and joins them again. For
    ''' example, "12, 7,abc,,3" becomes "12,7,3", and a Nothing or empty input becomes "". This
    ''' filtered list is the only user input placed directly into the IN clauses and per-user
    ''' statements of updateMultiple and updateRates.
    ''' </summary>
    Private Function safeKeyList(ByVal keys As Object) As String
        Dim safeKeys As New List(Of String)
        For Each k As String In Split(CStr(keys), ",")
            Dim n As Long
            If Long.TryParse(k.Trim(), n) Then safeKeys.Add(n.ToString())
        Next
        Return String.Join(",", safeKeys)
    End Function

    ''' <summary>
    ''' Adds every collected entry to each statement. The tUser, preference, service and GL-access
    ''' statements therefore all receive the full set of parameters, including ones a given
    ''' statement does not use.
    ''' </summary>
    Private Sub addQueryParameters(ByVal values As Hashtable)
        For Each entry As DictionaryEntry In values
            d.AddParameter(CStr(entry.Key), entry.Value)
        Next
    End Sub

    ''' <summary>
    ''' Applies the same chosen changes to many users at once. Each option flag that is set adds SQL
    ''' text and a parameter to one of four statements: the tUser SET list, the tUserPreference SET
    ''' list, the tUserService script and the tUserGLCompanyAccess script. All four share
    ''' queryParms. They run in that order after everything has been built, except the
    ''' security-group procedure, which runs for each user while the statements are still being
    ''' built.
    ''' </summary>
    Public Function updateMultiple(ByVal request As ASObject) As ASObject
        Dim options As ASObject
        Dim query As String
        Dim userKeys As String
        Dim keyItem As String
        Dim updateQuery As String
        Dim updateHours As String = ""
        Dim updateMaxLimits As String = ""
        Dim updateUserService As String = ""
        Dim updateUserGLCompanyAccess As String = ""
        Dim updateActivationDateQuery As String = ""
        Dim users As DataView
        Dim queryParms As New Hashtable()

        If Not initRequest(request) Then Return response

        Try
            options = CType(parms("options"), ASObject)

            ' Every IN clause and every per-user Split below uses this filtered list, so each
            ' keyItem is a plain integer string.
            userKeys = safeKeyList(options("UserKeys"))
            ' Read before any change so the activation-log step can look at each user's UserID and
            ' ClientVendorLogin.
            query = "SELECT UserKey, UserID, ClientVendorLogin FROM tUser (nolock) WHERE UserKey IN (" & userKeys & ")"
            users = d.ExecuteDataView(CommandType.Text, query)

            'UserKeys
            updateQuery = ""

            'UPDATE tUser
            If options("updateGLCompany") Then
                ' With ShowICTSetup at 0 only tUser.GLCompanyKey changes. Otherwise,
                ' GLCompanyAccess = 1 also adds an access row per user when one is missing, and
                ' any other value only removes that GL company's access rows without changing
                ' tUser.GLCompanyKey.
                queryParms("@GLCompanyKey") = u.OverrideBlank(options("GLCompanyKey"), 0)
                If u.OverrideBlank(options("ShowICTSetup"), 0) = 0 Then '1 GL Company
                    If updateQuery.Length > 0 Then updateQuery &= ", "
                    updateQuery &= "GLCompanyKey = @GLCompanyKey"
                Else 'Multiple GL Companies with access settings and Template settings
                    If options("GLCompanyAccess") = 1 Then
                        'Add to tblUserGLCompanyAccess with added GL Company Key and tblUser.GLCompanyKey
                        If updateQuery.Length > 0 Then updateQuery &= ", "
                        ' Builds one guarded insert per user. For example, keys "5,9" produce two
                        ' IF NOT EXISTS … INSERT statements that share @GLCompanyKey.
                        updateQuery &= "GLCompanyKey = @GLCompanyKey"

                        Dim arr As String() = Split(userKeys, ",")
                        For Each keyItem In arr
                            updateUserGLCompanyAccess &= " IF NOT EXISTS (SELECT 1 FROM tUserGLCompanyAccess WHERE UserKey = " & keyItem & " AND GLCompanyKey = @GLCompanyKey) INSERT INTO tUserGLCompanyAccess VALUES (" & keyItem & ", @GLCompanyKey)"
                        Next
                    Else
                        'Remove from tblUserGLCompanyAccess
                        updateUserGLCompanyAccess &= " DELETE FROM tUserGLCompanyAccess WHERE UserKey IN (" & userKeys & ") AND GLCompanyKey = @GLCompanyKey"
                    End If
                End If
            End If

            ' Every tUser option follows this pattern: add a comma only when something is already
            ' listed, then add "Column = @Param". For example, timezone and office together give
            ' "TimeZoneIndex = @TimeZoneIndex, OfficeKey = @OfficeKey".
            If options("updateTimezone") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "TimeZoneIndex = @TimeZoneIndex"
                queryParms("@TimeZoneIndex") = u.OverrideBlank(options("TimeZoneIndex"), 0)
            End If

            If options("updateTimeApprover") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "TimeApprover = @TimeApprover"
                queryParms("@TimeApprover") = u.OverrideBlank(options("TimeApproverKey"), 0)
            End If

            If options("updateBackupApprover") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "BackupApprover = @BackupApprover"
                queryParms("@BackupApprover") = u.OverrideBlank(options("BackupApproverKey"), 0)
            End If

            If options("updateExpenseApprover") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "ExpenseApprover = @ExpenseApprover"
                queryParms("@ExpenseApprover") = u.OverrideBlank(options("ExpenseApprover"), 0)
            End If

            If options("updateCreditCardApprover") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "CreditCardApprover = @CreditCardApprover"
                queryParms("@CreditCardApprover") = u.OverrideBlank(options("CreditCardApprover"), 0)
            End If

            ' Minimum hours, the daily hours and TimesheetRequired go into updateHours, which
            ' updates tUserPreference and not tUser.
            If options("updateMinimumHours") Then
                If updateHours.Length > 0 Then updateHours = updateHours & ", "
                updateHours = updateHours & "RequireMinimumHours = @RequireMinimumHours"
                queryParms("@RequireMinimumHours") = u.OverrideBlank(options("RequireMinimumHours"), 0)
            End If

            If options("updateHours") Then
                If updateHours.Length > 0 Then updateHours = updateHours & ", "
                updateHours = updateHours & "HoursMonday = @HoursMonday, "
                updateHours = updateHours & "HoursTuesday = @HoursTuesday, "
                updateHours = updateHours & "HoursWednesday = @HoursWednesday, "
                updateHours = updateHours & "HoursThursday = @HoursThursday, "
                updateHours = updateHours & "HoursFriday = @HoursFriday, "
                updateHours = updateHours & "HoursSaturday = @HoursSaturday, "
                updateHours = updateHours & "HoursSunday = @HoursSunday"
                queryParms("@HoursMonday") = u.OverrideBlank(options("MondayHours"), 0)
                queryParms("@HoursTuesday") = u.OverrideBlank(options("TuesdayHours"), 0)
                queryParms("@HoursWednesday") = u.OverrideBlank(options("WednesdayHours"), 0)
                queryParms("@HoursThursday") = u.OverrideBlank(options("ThursdayHours"), 0)
                queryParms("@HoursFriday") = u.OverrideBlank(options("FridayHours"), 0)
                queryParms("@HoursSaturday") = u.OverrideBlank(options("SaturdayHours"), 0)
                queryParms("@HoursSunday") = u.OverrideBlank(options("SundayHours"), 0)
            End If

            ' As well as adding the column to the tUser update, runs
            ' sptTaskUserUpdateSecurityGroup once for each user right away, before the tUser
            ' update runs.
            If options("updateSecurityGroup") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "SecurityGroupKey = @SecurityGroupKey"
                queryParms("@SecurityGroupKey") = u.OverrideBlank(options("SecurityGroupKey"), 0)
                'Update each user's Security Group
                Dim arr As String() = Split(userKeys, ",")
                For Each keyItem In arr
                    d.RemoveParameters(False)
                    d.AddParameter("@UserKey", keyItem)
                    d.AddParameter("@SecurityGroupKey", u.SQLValue(options("SecurityGroupKey"), 0))
                    d.ExecNonQuery(CommandType.StoredProcedure, "sptTaskUserUpdateSecurityGroup", True)
                Next
            End If

            If options("updateDepartment") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "DepartmentKey = @DepartmentKey"
                queryParms("@DepartmentKey") = u.OverrideBlank(options("DepartmentKey"), 0)
            End If

            If options("updateOffice") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "OfficeKey = @OfficeKey"
                queryParms("@OfficeKey") = u.OverrideBlank(options("OfficeKey"), 0)
            End If

            'tblUserService

            If options("updateService") And u.OverrideBlank(options("ServiceKey"), 0) > 0 And u.OverrideBlank(options("ServiceAction"), 0) > 0 Then
                ' Runs only when updateService is set and both ServiceKey and ServiceAction are
                ' positive. Action 1 adds the service to each user that lacks it; any other
                ' positive action removes it from all the listed users.
                queryParms("@ServiceKey") = u.OverrideBlank(options("ServiceKey"), 0)
                If u.SQLValue(options("ServiceAction"), 0) = 1 Then
                    Dim arr As String() = Split(userKeys, ",")
                    For Each keyItem In arr
                        updateUserService &= " IF NOT EXISTS (SELECT 1 FROM tUserService WHERE UserKey = " & keyItem & " AND ServiceKey = @ServiceKey) INSERT INTO tUserService VALUES (" & keyItem & ", @ServiceKey)"
                    Next
                Else
                    updateUserService &= " DELETE FROM tUserService WHERE UserKey IN (" & userKeys & ") AND ServiceKey = @ServiceKey"
                End If
            End If

            If options("updateDefaultService") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "DefaultServiceKey = @DefaultServiceKey"
                queryParms("@DefaultServiceKey") = u.OverrideBlank(options("DefaultServiceKey"), 0)
            End If

            ' The tUser update always carries Active when this flag is set, so the activation-log
            ' step inside the update block below is always reached.
            If options("updateActive") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery += "Active = @Active"
                queryParms("@Active") = u.OverrideBlank(options("activeStatus"), 0)
            End If

            If options("updateAdministrator") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery += "Administrator = @Administrator"
                queryParms("@Administrator") = u.OverrideBlank(options("administratorStatus"), 0)
            End If

            If options("updateDiaryRequired") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery += "SubscribeDiary = @SubscribeDiary"
                queryParms("@SubscribeDiary") = u.OverrideBlank(options("diaryRequired"), 0)
            End If

            If options("updateToDoRequired") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery += "SubscribeToDo = @SubscribeToDo"
                queryParms("@SubscribeToDo") = u.OverrideBlank(options("toDoRequired"), 0)
            End If

            If options("updateReviewerRequired") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery += "DeliverableReviewer = @DeliverableReviewer"
                queryParms("@DeliverableReviewer") = u.OverrideBlank(options("reviewerRequired"), 0)
            End If

            If options("updateNotifyRequired") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery += "DeliverableNotify = @DeliverableNotify"
                queryParms("@DeliverableNotify") = u.OverrideBlank(options("notifyRequired"), 0)
            End If

            If options("updateTimesheetRequired") Then
                If updateHours.Length > 0 Then updateHours = updateHours & ", "
                updateHours += "TimesheetRequired = @TimesheetRequired"
                queryParms("@TimesheetRequired") = u.OverrideBlank(options("timesheetRequired"), 0)
            End If

            If options("updateForcePwdChange") Then
                If updateQuery.Length > 0 Then updateQuery = updateQuery & ", "
                updateQuery = updateQuery & "ForcePwdChangeOnNextLogin = @ForcePwdChangeOnNextLogin"
                queryParms("@ForcePwdChangeOnNextLogin") = u.OverrideBlank(options("ForcePwdChange"), 0)
            End If


            ' Runs only when at least one tUser column was chosen. Preference, service and
            ' GL-access changes are applied separately after this.
            If updateQuery.Length > 0 Then
                d.RemoveParameters(False)
                addQueryParameters(queryParms)
                d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET " & updateQuery & " WHERE UserKey IN (" & userKeys & ")", True)

                'update tActivationLog for each UserKey
                If options("updateActive") Then
                    ' Goes through the snapshot read before the update. A user is logged as
                    ' activated only when activeStatus is 1, they have a UserID and
                    ' ClientVendorLogin is 0. In every other case, including activeStatus 1 with a
                    ' blank UserID, any open activation entry is closed.
                    For Each user As DataRowView In users
                        'If being activated then insert if not already in there
                        If options("activeStatus") = 1 And u.OverrideBlank(user("UserID")).Length > 0 And u.OverrideBlank(user("ClientVendorLogin"), 0) = 0 Then
                            ' Adds an activation row only when the user has no open one
                            ' (DateDeactivated still null), so activating twice does not open two
                            ' entries. The acting user's userKey is recorded as ActivatedByKey.
                            updateActivationDateQuery = "IF NOT EXISTS(SELECT * FROM tActivationLog (nolock) WHERE UserKey = " & user("UserKey") & " AND DateDeactivated IS NULL) " &
                                                        "INSERT INTO tActivationLog (UserKey, DateActivated, ActivatedByKey) " &
                                                        "VALUES (" & user("UserKey") & ", GETDATE()," & userKey.ToString & ")"
                        Else
                            'If being deactivated, close the open activation entry.
                            updateActivationDateQuery = "UPDATE tActivationLog SET DateDeactivated = GETDATE(), DeactivatedByKey = " & userKey.ToString & " WHERE UserKey = " & user("UserKey") & " AND DateDeactivated IS NULL"
                        End If

                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, updateActivationDateQuery, True)
                    Next
                End If


            End If


            'tblUserPreference
            If updateHours.Length > 0 Then
                ' Uses the same filtered IN list as the tUser update.
                d.RemoveParameters(False)
                addQueryParameters(queryParms)
                d.ExecNonQuery(CommandType.Text, "UPDATE tUserPreference SET " & updateHours & " WHERE UserKey IN (" & userKeys & ")", True)
            End If

            'tblUserService
            If updateUserService.Length > 0 Then
                ' The service and GL-access scripts are batches of statements that take their
                ' shared key from queryParms.
                d.RemoveParameters(False)
                addQueryParameters(queryParms)
                d.ExecNonQuery(CommandType.Text, updateUserService, True)
            End If

            If updateUserGLCompanyAccess.Length > 0 Then
                d.RemoveParameters(False)
                addQueryParameters(queryParms)
                d.ExecNonQuery(CommandType.Text, updateUserGLCompanyAccess, True)
            End If

        Catch ex As Exception
            ' An exception skips every step after it. Steps that already ran are not undone here.
            appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sets HourlyRate on the user's assignments for the listed projects. Val reads the leading
    ''' number of Rate, so "12.5abc" gives 12.5 and non-numeric text gives 0. The invariant culture
    ''' writes a '.' decimal point into the SQL whatever the server culture is.
    ''' </summary>
    Public Function updateRates(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim updateStr As String = "UPDATE tAssignment SET HourlyRate = " & Val(parms("Rate")).ToString(System.Globalization.CultureInfo.InvariantCulture) & " WHERE ProjectKey IN (" & safeKeyList(parms("Keys")) & ") " & " and UserKey = @UserKey"
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", u.OverrideBlank(parms("UserKey"), 0))
        d.ExecNonQuery(CommandType.Text, updateStr, True)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Reassigns the chosen kinds of items from employeeKey to updateToUserKey in one
    ''' sptUserReassignItems call. Each flag is true when its parameter is non-zero and false when
    ''' blank or 0. ResetOrderLimits is always sent as 0.
    ''' </summary>
    Public Function reassignUserItems(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim employeeKey As Int64 = u.OverrideBlank(parms("employeeKey"), 0)
        Dim updateToUserKey As Int64 = u.OverrideBlank(parms("updateToUserKey"), 0)
        Dim updateTimeApprover As Boolean = u.OverrideBlank(parms("updateTimeApprover"), 0) <> 0
        Dim updateBackupApprover As Boolean = u.OverrideBlank(parms("updateBackupApprover"), 0) <> 0
        Dim updateExpenseApprover As Boolean = u.OverrideBlank(parms("updateExpenseApprover"), 0) <> 0
        Dim updateCreditCardApprover As Boolean = u.OverrideBlank(parms("updateCreditCardApprover"), 0) <> 0
        Dim updatePrivateReports As Boolean = u.OverrideBlank(parms("updatePrivateReports"), 0) <> 0
        Dim updatePublicMeetings As Boolean = u.OverrideBlank(parms("updatePublicMeetings"), 0) <> 0
        Dim updatePersonalCalendar As Boolean = u.OverrideBlank(parms("updatePersonalCalendar"), 0) <> 0
        Dim updateApprovals As Boolean = u.OverrideBlank(parms("updateApprovals"), 0) <> 0
        Dim updateAssignments As Boolean = u.OverrideBlank(parms("updateAssignments"), 0) <> 0
        Dim updateTemplates As Boolean = u.OverrideBlank(parms("updateTemplates"), 0) <> 0
        Dim updateForms As Boolean = u.OverrideBlank(parms("updateForms"), 0) <> 0
        Dim updateProjectRequestDefinitions As Boolean = u.OverrideBlank(parms("updateProjectRequestDefinitions"), 0) <> 0
        Dim updateProjectManagement As Boolean = u.OverrideBlank(parms("updateProjectManagement"), 0) <> 0
        Dim updateContactManagement As Boolean = u.OverrideBlank(parms("updateContactManagement"), 0) <> 0

        Try
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", employeeKey)
            d.AddParameter("@UpdateToUserKey", updateToUserKey)
            d.AddParameter("@UpdateTimeApprover", updateTimeApprover)
            d.AddParameter("@UpdateBackupApprover", updateBackupApprover)
            d.AddParameter("@UpdateExpenseApprover", updateExpenseApprover)
            d.AddParameter("@UpdateCreditCardApprover", updateCreditCardApprover)
            d.AddParameter("@UpdatePrivateReports", updatePrivateReports)
            d.AddParameter("@UpdatePublicMeetings", updatePublicMeetings)
            d.AddParameter("@UpdatePersonalCalendar", updatePersonalCalendar)
            d.AddParameter("@UpdateApprovals", updateApprovals)
            d.AddParameter("@ResetOrderLimits", 0)
            d.AddParameter("@UpdateAssignments", updateAssignments)
            d.AddParameter("@UpdateTemplates", updateTemplates)
            d.AddParameter("@UpdateForms", updateForms)
            d.AddParameter("@UpdateProjectRequestDefinitions", updateProjectRequestDefinitions)
            d.AddParameter("@UpdateProjectManagement", updateProjectManagement)
            d.AddParameter("@UpdateContactManagement", updateContactManagement)


            d.ExecNonQuery("sptUserReassignItems")

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return setResponse()
    End Function
#Region " Delete "
    ''' <summary>
    ''' Returns False and appends the message when the call throws. Otherwise a negative return
    ''' value means the procedure refused the delete.
    ''' </summary>
    Public Overrides Function deleteData(ByVal key As Int64) As Boolean


        Try
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, key)
            d.ExecNonQuery("sptUserDelete")
        Catch ex As Exception
            appendError(ex.Message, "row")

            Return False
        End Try

        If d.ReturnValue < 0 Then
            ' Each listed code explains what still links to the person. A negative code without a
            ' case here, such as -3, adds no specific message.
            Select Case d.ReturnValue

                Case -1
                    appendError("This person can not be deleted because they are the only remaining administrator", "row")
                Case -2
                    appendError("This person can not be deleted because they are on an approval list for project files", "row")
                Case -4
                    appendError("This person can not be deleted because they have added attachments", "row")
                Case -5
                    appendError("This person can not be deleted because they have calendar events that they have created", "row")
                Case -6
                    appendError("This person can not be deleted because they are listed as an attendee on meeting(s)", "row")
                Case -7
                    appendError("This person can not be deleted because they are listed as the approver on a change order", "row")
                Case -8
                    appendError("This person can not be deleted because they have contact activities tied to them", "row")
                Case -9
                    appendError("This person can not be deleted because they have existing expense reports", "row")
                Case -10
                    appendError("This person can not be deleted because they have files checked out of the digital asset system", "row")
                Case -11
                    appendError("This person can not be deleted because they have added revisions to files", "row")
                Case -12
                    appendError("This person can not be deleted because they have added forms to the system", "row")
                Case -13
                    appendError("This person can not be deleted because they have attached files to a tracking form", "row")
                Case -14
                    appendError("This person can not be deleted because they are listed as the approver on an invoice", "row")
                Case -15
                    appendError("This person can not be deleted because they are either the contact or the account manager on a lead", "row")
                Case -16
                    appendError("This person can not be deleted because they have added links to the system", "row")
                Case -17
                    appendError("This person can not be deleted because they have added questions or replies to the system", "row")
                Case -18
                    appendError("This person can not be deleted because they have been sent questions to answer", "row")
                Case -19
                    appendError("This person can not be deleted because they are listed as the approver on purchase orders", "row")
                Case -20
                    appendError("This person can not be deleted because they have created custom reports", "row")
                Case -21
                    appendError("This person can not be deleted because they have existing timesheets", "row")
                Case -22
                    appendError("This person can not be deleted because they are listed as the approver on a vendor invoice.", "row")
                Case -23
                    appendError("This person can not be deleted because they are listed as the primary contact on an estimate.", "row")
                Case -24
                    appendError("This person can not be deleted because they are listed as the internal approver on an estimate.", "row")
                Case -25
                    appendError("This person can not be deleted because they are assigned to a task on an active project. Please use the reasign function to change their assignments to another person.", "row")
                Case -26
                    appendError("This person can not be deleted because they are listed as the default approver on a project request form.", "row")
                Case -27
                    appendError("This person can not be deleted because they are listed as an active approver on an active approval step.", "row")

            End Select

            ' The general note is added after a specific message, or when errors already existed,
            ' and only when errorsExist is true. The method returns False either way.
            If errorsExist Then appendError("To remove an employee from the system they must be set to inactive and have no related or pending transactions.", "row")
            Return False
        Else
            Return True
        End If
    End Function
#End Region

    ''' <summary>
    ''' Prepares one import row so updateData can save it. It checks text lengths, turns lookup text
    ''' into keys, copies the preference fields into row("preferences") and builds the skills,
    ''' services and GL company structures in the shapes the update methods read. Returns True when
    ''' the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim key As Int64 = -1
        Dim itemAry As ArrayList
        With validation

            'fields we are going to fill in that dont need to be on the screen
            If Not .row.ContainsKey("preferences") Then
                ' Created first so the preference fields copied below have somewhere to go even
                ' when the import has no preference columns.
                .row.Add("preferences", New ASObject)
            End If


            .validLength("FirstName", 100)
            .validLength("MiddleName", 100)
            .validLength("LastName", 100)
            .validLength("Salutation", 10)
            .validLength("Title", 200)
            ' Each setEntityKey stores the key that the matching lookup finds within the import's
            ' company.
            .setEntityKey("TitleKey", f.validTitle(.companyKey, .getFieldValue("TitleKey")))
            .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
            .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))
            .validBoolean("Supervisor", False)
            .validDate("DateHired")
            .validTimeZone("TimeZoneIndex")
            .validLength("SystemID", 50)
            .validLength("DefaultCalendarColor", 50)
            .validLength("Phone1", 50)
            .validLength("Phone2", 50)
            .validLength("Cell", 50)
            .validLength("Fax", 50)
            .validLength("Email", 100)
            .validLength("PAddress1", 100)
            .validLength("PAddress2", 100)
            .validLength("PAddress3", 100)
            .validLength("PCity", 100)
            .validLength("PState", 50)
            .validLength("PPostalCode", 20)
            .validLength("PCountry", 50)
            .validLength("HAddress1", 100)
            .validLength("HAddress2", 100)
            .validLength("HAddress3", 100)
            .validLength("HCity", 100)
            .validLength("HState", 50)
            .validLength("HPostalCode", 20)
            .validLength("HCountry", 50)
            .validLength("OAddress1", 100)
            .validLength("OAddress2", 100)
            .validLength("OAddress3", 100)
            .validLength("OCity", 100)
            .validLength("OState", 50)
            .validLength("OPostalCode", 20)
            .validLength("OCountry", 50)
            .setEntityKey("TimeApprover", f.validUserID(.companyKey, .getFieldValue("TimeApprover")))
            .setEntityKey("ExpenseApprover", f.validUserID(.companyKey, .getFieldValue("ExpenseApprover")))
            .setEntityKey("CreditCardApprover", f.validUserID(.companyKey, .getFieldValue("CreditCardApprover")))
            .setEntityKey("BackupApprover", f.validUserID(.companyKey, .getFieldValue("BackupApprover")))
            ' A preference value is copied into the nested object only when its check passes, so
            ' an invalid value is never sent to updatePreferences.
            If .validBoolean("TimesheetRequired", False) Then .row("preferences")("TimesheetRequired") = .getFieldValue("TimesheetRequired")
            If .validBoolean("RequireUserTimeDetails", False) Then .row("preferences")("RequireUserTimeDetails") = .getFieldValue("RequireUserTimeDetails")
            If .validBoolean("RequireMinimumHours", False) Then .row("preferences")("RequireMinimumHours") = .getFieldValue("RequireMinimumHours")
            If .validNumber("HoursMonday") Then .row("preferences")("HoursMonday") = .getFieldValue("HoursMonday")
            If .validNumber("HoursTuesday") Then .row("preferences")("HoursTuesday") = .getFieldValue("HoursTuesday")
            If .validNumber("HoursWednesday") Then .row("preferences")("HoursWednesday") = .getFieldValue("HoursWednesday")
            If .validNumber("HoursThursday") Then .row("preferences")("HoursThursday") = .getFieldValue("HoursThursday")
            If .validNumber("HoursFriday") Then .row("preferences")("HoursFriday") = .getFieldValue("HoursFriday")
            If .validNumber("HoursSaturday") Then .row("preferences")("HoursSaturday") = .getFieldValue("HoursSaturday")
            If .validNumber("HoursSunday") Then .row("preferences")("HoursSunday") = .getFieldValue("HoursSunday")
            .validLength("UserID", 100)
            'keep track of if the login information has been modifed
            If .columnExists("UserID") Or .columnExists("Active") Then .setFieldValue("LoginModified", True)
            ' The LoginModified flag set on the line above is what makes updateUser save the login
            ' details.
            .validBoolean("Active", True)
            .validBoolean("Locked", False)
            .setEntityKey("SecurityGroupKey", f.validSecurityGroup(.companyKey, .getFieldValue("SecurityGroupKey")))
            .setEntityKey("GLCompanyKey", f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey")))
            .setEntityKey("VendorKey", f.ValidVendor(.companyKey, .getFieldValue("VendorKey")))

            ' Splits on ';'. For example, "Design;Copy" looks up two skills. A key above 0 adds an
            ' item marked selected; 0 adds a row error naming the value; a negative key is skipped
            ' without an error. The result follows the updatedItems shape that updateSkills reads.
            If .columnExists("Skills") Then
                Dim ot As New ASObject
                itemAry = New ArrayList
                Dim aValues() As String = .getFieldValue("Skills").Split(";")
                Dim item As ASObject
                For Each uv As String In aValues
                    item = New ASObject

                    key = f.validSkill(.companyKey, uv)
                    If key > 0 Then
                        item("SkillKey") = key
                        item("selected") = 1
                        itemAry.Add(item)
                    ElseIf key = 0 Then
                        .addRowError("The value '" & uv & "' in field Skills is not a valid Skill")
                    End If
                Next
                ot.Add("updatedItems", itemAry.ToArray())
                .setFieldValue("skills", ot)
            End If

            ' key is reused below: it holds the default service when the services list is built.
            key = f.validService(.companyKey, .getFieldValue("DefaultServiceKey"))
            .setEntityKey("DefaultServiceKey", key)
            'handle services
            If .columnExists("Services") Then
                Dim ot As New ASObject
                itemAry = New ArrayList
                Dim item As ASObject

                ' The default service goes first in the list. If the Services column names the
                ' same service, the list holds it twice.
                If key > 0 Then
                    item = New ASObject
                    item("ServiceKey") = key
                    item("selected") = 1
                    itemAry.Add(item)
                End If

                Dim aValues() As String = .getFieldValue("Services").Split(";")

                For Each uv As String In aValues
                    item = New ASObject

                    key = f.validService(.companyKey, uv)
                    If key > 0 Then
                        item("ServiceKey") = key
                        item("selected") = 1
                        itemAry.Add(item)
                    ElseIf key = 0 Then
                        .addRowError("The value '" & uv & "' in field Services is not a valid Service")
                    End If
                Next
                ot.Add("updatedItems", itemAry.ToArray())
                .setFieldValue("services", ot)
            Else
                ' With no Services column, a valid default service becomes the only selected
                ' service. With neither, the services section is left out and updateServices does
                ' nothing.
                If key > 0 Then 'if no Services column, we just want to use the default service key as the only selected service.
                    Dim ot As New ASObject
                    itemAry = New ArrayList
                    Dim item As ASObject

                    If key > 0 Then
                        item = New ASObject
                        item("ServiceKey") = key
                        item("selected") = 1
                        itemAry.Add(item)
                        ot.Add("updatedItems", itemAry.ToArray())
                        .setFieldValue("services", ot)

                    End If
                End If
            End If


            ' Builds a plain array rather than an updatedItems object, with "Selected"
            ' capitalised. These match updateData's Array cast and the check in updateGLCompanies.
            If .columnExists("GLCompanies") Then
                itemAry = New ArrayList
                Dim item As ASObject
                Dim aValues() As String = .getFieldValue("GLCompanies").Split(";")

                For Each uv As String In aValues
                    item = New ASObject

                    key = f.ValidGLCompany(.companyKey, uv)
                    If key > 0 Then
                        item("GLCompanyKey") = key
                        item("Selected") = 1
                        itemAry.Add(item)
                    ElseIf key = 0 Then
                        .addRowError("The value '" & uv & "' in field GL Companies is not a valid GL Company")
                    End If
                Next
                .setFieldValue("glCompanies", itemAry.ToArray())
            End If

            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Requires first and last names. When a RightLevel column is present, only 0, 1 or 2 are
    ''' allowed and a blank value counts as 0; for example, 3 adds a row error.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("FirstName")
            .required("LastName")
            If .columnExists("RightLevel") Then
                Dim v As Int64 = .getFieldValue("RightLevel", 0)
                If v < 0 Or v > 2 Then
                    .addRowError("The value '" & v & "' in field 'Usage Level' is not a valid level")
                End If
            End If
            Return Not .rowErrorsExist
        End With
    End Function

End Class
End Namespace
