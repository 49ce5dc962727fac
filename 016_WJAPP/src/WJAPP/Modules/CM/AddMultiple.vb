' Serves a remote client form that can create a company, a contact, an opportunity and an activity
' in one submission, and supplies the lookups that form needs before and while it is filled in.
' Each public function starts with initRequest, which gates the rest of the work, and returns the
' shared response object. loadModule and updateMultiple check rights before any write. Database
' work goes through the shared db helper, whose parameter list is shared, so most calls clear it
' with RemoveParameters first. In the save path, keys created by earlier sections are carried into
' later sections through local variables, so the order of those sections matters.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.CM
    ''' <summary>
    ''' Members such as parms, data, response, db, dt, companyKey and userKey are not declared in
    ''' this class and are shared by all its functions, so a value one step writes can be read by a
    ''' later step in the same request.
    ''' </summary>
    Public Class AddMultiple
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Called to load module data. Should not return actual data, but sufficient information to load module.
        ''' </summary>
        ''' <param name="request">ASObject containing all request parms. Values can be accessed directly.</param>
        ''' <returns>ASObject response that will be automatically converted to format suitable for Flash.</returns>
        Public Function loadModule(ByVal request As ASObject) As ASObject
            ' Collects the four CF sets loaded at the end of this function and is attached to
            ' Me.data under "contacts".
            Dim contacts As New ASObject
            ' This local shadows the inherited Me.data. Unqualified data in this function always
            ' means this local, which gathers the form defaults and is attached as
            ' Me.data("defaults") further down.
            Dim data As New ASObject
            Dim cv As Long
            Dim dv As DataView
            Dim ps As DataRowView
            Dim bSet As Boolean
            ' When initRequest fails, nothing below runs and the untouched response is returned at
            ' the end.
            If initRequest(request) Then

                ' If hasRight reports False for this list of rights, the access-denied response is
                ' returned before any query runs.
                If hasRight("useContacts,addContacts,addCompanies,addOpp,useActivities") = False Then Return setResponseAccessDenied()
                ' packageSetup fills Me.data with the init block, including prefs. It must run
                ' before the next lines, because they read Me.data("init")("prefs").
                packageSetup(Me.data, "", "addContacts,addCompanies,addOpp,useActivities,moveFoldersContacts,moveFoldersActivities,prjEditTeam,adminCreateProject,adminUserSettings", "UseContactFolders,UseCompanyFolders,UseOppFolders,UseActivityFolders,UseLeadFolders,UseWWP,DefaultActivityTypeKey,DefaultActivityTypeName,EmailsVisibleToClient,RequireGLCompany,RestrictToGLCompany,UseGLCompany,DefaultGLCompanyKey,EmployeePrimaryContact", "opportunitySettings|projectAdd", "")
                Dim glckey As Long = OverrideBlank(Me.data("init")("prefs")("UseGLCompany"), 0, "")
                Dim bGLCorp As Long = OverrideBlank(Me.data("init")("prefs")("RestrictToGLCompany"), 0, "")
                db.RemoveParameters()
                ' Lead stages and statuses are fetched for the tenant company. Only the first row
                ' of each list is sent as the default, and nothing is added when the list is
                ' empty.
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                dt = db.ExecuteDataTable("sptLeadStageGetList")
                If dt.Rows.Count > 0 Then data.Add("LeadStage", getASObjectFromDataRow(dt.Rows(0)))
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                dt = db.ExecuteDataTable("sptLeadStatusGetList")
                If dt.Rows.Count > 0 Then data.Add("LeadStatus", getASObjectFromDataRow(dt.Rows(0)))
                'set default company key
                If parms("options")("data") IsNot Nothing Then
                    cv = OverrideBlank(parms("options")("data")("CompanyKey"), 0, "")
                    If cv > 0 Then
                        data.Add("Company", getASObjectFromDataRow(moduleCore.GetCompanyRow(cv)))
                    End If
                End If

                ' The user's GL company becomes the default. GLCompanyKey is added only for a
                ' positive key, and its ID and name are added only when the row lookup returns a
                ' row.
                Dim lGLCompanyKey As Long = OverrideBlank(moduleCore.GetGLCompanyKey(companyKey, userKey), 0, "")
                If lGLCompanyKey > 0 Then
                    data.Add("GLCompanyKey", lGLCompanyKey)
                    Dim glrow As DataRow = moduleCore.GetGLCompanyRow(lGLCompanyKey)
                    If glrow Is Nothing = False Then
                        data.Add("GLCompanyID", OverrideNull(glrow("GLCompanyID"), ""))
                        data.Add("GLCompanyName", OverrideNull(glrow("GLCompanyName"), ""))
                    End If

                End If
                'set default project status
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ActiveOnly", 1)
                ' Active project statuses are scanned in the order the procedure returns them. The
                ' first status whose IsDefault is above 0 becomes DefaultProjectStatus.
                dv = db.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")
                ps = Nothing
                ' bSet keeps ps from being used when no row is flagged. For example, statuses with
                ' IsDefault 0 and 0 add no DefaultProjectStatus.
                bSet = False
                For Each p In dv
                    If OverrideBlank(p("IsDefault"), 0, "") > 0 Then
                        ps = p
                        bSet = True
                        Exit For
                    End If
                Next
                If bSet Then data.Add("DefaultProjectStatus", getASObjectFromDataRow(ps))

                ' Attached only after every default above has been collected, so the client
                ' receives them together under defaults.
                Me.data.Add("defaults", data)
                'Contacts
                Dim cfM As New GALTEVIO.Framework.CFManager
                Dim fieldSetKey As Long = cfM.getFieldSetKey("Activity", companyKey)
                Dim cf As ASObject = cfM.loadCF(fieldSetKey, 0, True, userKey)
                contacts("CF_Activity") = cf

                fieldSetKey = cfM.getFieldSetKey("Company", companyKey)
                cf = cfM.loadCF(fieldSetKey, 0, True, userKey)
                contacts("CF_Company") = cf

                fieldSetKey = cfM.getFieldSetKey("Contact", companyKey)
                cf = cfM.loadCF(fieldSetKey, 0, True, userKey)
                contacts("CF_Contact") = cf

                fieldSetKey = cfM.getFieldSetKey("Lead", companyKey)
                cf = cfM.loadCF(fieldSetKey, 0, True, userKey)
                contacts("CF_Lead") = cf

                Me.data.Add("contacts", contacts)

                ' Success path. The Return below is only reached when initRequest failed.
                Return setResponse()

            End If
            Return response
        End Function

        ''' <summary>
        ''' Saves up to four records from one form in a fixed order: company, contact, opportunity,
        ''' then activity. Each record is gated by its own Add flag being 1. Each section validates
        ''' its CF set first; on failure it sets response("errors") and skips that record, and a
        ''' later failing section replaces that array. New keys are returned in response as
        ''' companyKey, contactKey, leadKey and activityKey.
        ''' </summary>
        Public Function updateMultiple(ByVal request As ASObject) As ASObject
            ' Key of the company created in this call; it stays 0 when AddCompany is not 1 or its
            ' validation fails.
            Dim clientCompanyKey As Long = 0
            ' Holds the company key that the contact, opportunity and activity are attached to. It
            ' is the new company when one is created, otherwise LinkedCompanyKey from the form.
            Dim contactCompanyAddressKey As Long = 0
            ' Receives the new company's main address key, or later the linked company's
            ' DefaultAddressKey in the contact-address step.
            Dim companyAddressKey As Long = 0
            ' Set by the contact section; later sections fall back to ContactKey from the form
            ' only while this is 0.
            Dim contactKey As Long = 0
            Dim leadKey As Long = 0
            Dim userLeadKey As Long = 0
            ' Set to 1 only when UnawareOpportunity is 1. It is passed to the new contact as
            ' @WWPCurrentLevel.
            Dim WWPLevel As Integer = 0
            If initRequest(request) Then

                ' Only these two rights are checked up front. A linked company is checked
                ' separately with checkAccess in each section that reads it.
                If hasRight("useContacts,addContacts") = False Then Return setResponseAccessDenied()

                ' All form fields come from parms("data"). This local shadows Me.data for the rest
                ' of the function.
                Dim data As ASObject = parms("data")

                Dim userSession As New DBSession
                userSession.Load("user", userKey)

                Dim userRights As New Rights(userKey)
                ' The three preferences are read here only to decide whether the user's own GL
                ' company applies.
                Dim rPrefs As ASObject = userRights.loadPreferences(companyKey, "RestrictToGLCompany,ShowICTSetup,RequireGLCompany") 'defaults are to require Corporate if org has multiple corps

                Dim glCompanyKey As Long
                ' Sets the GL company precedence. If any of the three preferences is set, the
                ' user's GLCompanyKey is taken first, and a positive GLCompanyKey in the form then
                ' overrides it. For example: preferences on, user key 5 and form 9 gives 9; form
                ' blank gives 5; preferences off and form blank gives 0. The result goes to the
                ' opportunity and the activity.
                If DBBool(rPrefs("RestrictToGLCompany")) Or DBBool(rPrefs("ShowICTSetup")) Or DBBool(rPrefs("RequireGLCompany")) Then
                    glCompanyKey = OverrideNull(userRights.user("GLCompanyKey"), 0)
                End If

                Dim cfMgr As New GALTEVIO.Framework.CFManager
                If OverrideNull(data("GLCompanyKey"), 0) > 0 Then glCompanyKey = OverrideNull(data("GLCompanyKey"), 0)

                ' Company section. The company row, its access defaults, logs and CF values are
                ' written only after its CF set validates.
                If data("AddCompany") = 1 Then
                    If cfMgr.validate(data("CF_Company"), OverrideNull(data("skip_cf_validation"), False)) Then
                        db.RemoveParameters()

                        ' @CompanyKey 0 asks sptCompanyUpdate to create a row. The new key is read
                        ' from db.ReturnValue right after the call.
                        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, 0)
                        db.AddParameter("@CompanyName", DBValue(data("CompanyName")))
                        db.AddParameter("@SourceKey", SqlDbType.Int, 16, DBValue(data("SourceKey"), 0))
                        db.AddParameter("@CompanyTypeKey", SqlDbType.Int, 16, DBValue(data("CompanyTypeKey"), 0))
                        db.AddParameter("@PrimaryContact", SqlDbType.Int, 16, DBValue(data("PrimaryContact"), 0))
                        db.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                        db.AddParameter("@Phone", SqlDbType.VarChar, 50, DBValue(data("CompanyPhone")))
                        db.AddParameter("@Fax", SqlDbType.VarChar, 50, DBValue(data("CompanyFax")))
                        db.AddParameter("@WebSite", SqlDbType.VarChar, 100, DBValue(data("WebSite")))
                        db.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
                        db.AddParameter("@CMFolderKey", SqlDbType.Int, 16, DBValue(data("CompanyCMFolderKey"), 0))
                        db.AddParameter("@ContactOwnerKey", SqlDbType.Int, 16, DBValue(data("ContactOwnerKey"), 0))
                        db.AddParameter("@AccountManagerKey", SqlDbType.Int, 16, DBValue(data("AccountManagerKey"), 0))
                        db.AddParameter("@SalesPersonKey", SqlDbType.Int, 16, DBValue(data("SalesPersonKey"), 0))
                        ' The Text parameter's length is the character count of the comments
                        ' string.
                        db.AddParameter("@Comments", SqlDbType.Text, Len(OverrideNull(data("Comments"))), DBValue(data("Comments")))
                        db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                        db.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBNull.Value)
                        db.ExecNonQuery("sptCompanyUpdate")
                        ' The response, event log, history and CF save below use this value as
                        ' returned. Only the later sections test it for > 0.
                        clientCompanyKey = db.ReturnValue

                        db.RemoveParameters()
                        ' Default GL company access rows are inserted for the new company under
                        ' entity tCompany.
                        db.AddParameter("@Entity", "tCompany")
                        db.AddParameter("@EntityKey", clientCompanyKey)
                        db.AddParameter("@UserKey", userKey)
                        db.AddParameter("@CompanyKey", companyKey)
                        db.ExecNonQuery("sptGLCompanyAccessInsertDefaults")

                        response.Add("companyKey", clientCompanyKey)

                        LogEvent(userKey, "Company", clientCompanyKey, "Created", 0, "Company " & data("CompanyName") & " was added", GetUserName(userKey))
                        logAppHistory(companyKey, userKey, "Companies", "cm.companies.edit", clientCompanyKey, data("CompanyName"), "", "i-companies")
                        'save cf
                        cfMgr.save(data("CF_Company"), "Company", clientCompanyKey, userKey)
                    Else
                        response("errors") = cfMgr.errors.ToArray()
                    End If

                    ' An address is inserted only when the company exists and at least one of the
                    ' seven company address fields is non-blank. For example, only CompanyCity
                    ' "Springfield" still creates a Main Address, with the other fields as empty
                    ' strings.
                    If clientCompanyKey > 0 AndAlso (OverrideBlank(data("CompanyAddress1"), "").Length > 0 Or OverrideBlank(data("CompanyAddress2"), "").Length > 0 Or OverrideBlank(data("CompanyAddress3"), "").Length > 0 Or OverrideBlank(data("CompanyCity"), "").Length > 0 Or OverrideBlank(data("CompanyState"), "").Length > 0 Or OverrideBlank(data("CompanyPostalCode"), "").Length > 0 Or OverrideBlank(data("CompanyCountry"), "").Length > 0) Then
                        db.RemoveParameters()
                        db.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, CType(companyKey, Object))
                        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, clientCompanyKey)
                        ' Entity and EntityKey are null because this address belongs to the
                        ' company through @CompanyKey. The contact address below uses Entity tUser
                        ' instead.
                        db.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value)
                        db.AddParameter("@EntityKey", SqlDbType.Int, 16, DBNull.Value)
                        db.AddParameter("@AddressName", SqlDbType.VarChar, 200, "Main Address")
                        db.AddParameter("@Address1", SqlDbType.VarChar, 100, OverrideBlank(data("CompanyAddress1"), ""))
                        db.AddParameter("@Address2", SqlDbType.VarChar, 100, OverrideBlank(data("CompanyAddress2"), ""))
                        db.AddParameter("@Address3", SqlDbType.VarChar, 100, OverrideBlank(data("CompanyAddress3"), ""))
                        db.AddParameter("@City", SqlDbType.VarChar, 100, OverrideBlank(data("CompanyCity"), ""))
                        db.AddParameter("@State", SqlDbType.VarChar, 50, OverrideBlank(data("CompanyState"), ""))
                        db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, OverrideBlank(data("CompanyPostalCode"), ""))
                        db.AddParameter("@Country", SqlDbType.VarChar, 50, OverrideBlank(data("CompanyCountry"), ""))


                        ' Reads the same form key, Active, as the contact address does, with 1 as
                        ' the default.
                        db.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideBlank(data("Active"), 1, ""))
                        ' sptAddressInsert reports the new address key through this output
                        ' parameter.
                        db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                        db.ExecNonQuery("sptAddressInsert")
                        If db.ReturnValue < 0 Then  'appends a generic error even if it comes from the cfManager is fine
                            appendError("-1", "row")
                        Else
                            ' The new key is read from the output parameter, not from the return
                            ' value.
                            companyAddressKey = OverrideNull(db.GetParameterValue("@oIdentity"), 0)
                            'populate the company default address key only if it doesn't have one
                            db.RemoveParameters()
                            ' DefaultAddressKey is set only while it is null or 0, so a company
                            ' that already has a default keeps it.
                            db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET DefaultAddressKey = " & companyAddressKey & " Where ISNULL(DefaultAddressKey, 0) = 0 AND CompanyKey = " & clientCompanyKey, True)
                        End If
                    End If

                End If

                ' Contact section. It runs even when the company section above failed validation;
                ' in that case clientCompanyKey is 0 and the contact falls back to
                ' LinkedCompanyKey.
                If data("AddContact") = 1 Then

                    ' The company just created is preferred. Otherwise LinkedCompanyKey is checked
                    ' with checkAccess, and a denied company ends the whole call with access
                    ' denied, while a company already saved above stays saved.
                    If clientCompanyKey > 0 Then
                        contactCompanyAddressKey = clientCompanyKey
                    Else
                        contactCompanyAddressKey = OverrideBlank(data("LinkedCompanyKey"), 0, "")
                        If contactCompanyAddressKey > 0 And checkAccess("tCompany", contactCompanyAddressKey) = False Then Return setResponseAccessDenied()
                    End If

                    If data("UnawareOpportunity") = 1 Then WWPLevel = 1

                    If cfMgr.validate(data("CF_Contact"), OverrideNull(data("skip_cf_validation"), False)) Then
                        db.RemoveParameters()
                        ' @UserKey 0 asks sptUserUpdateContact to create a contact. Fields this
                        ' form does not collect are passed as DBNull or 0.
                        db.AddParameter("@UserKey", 0)
                        db.AddParameter("@CompanyKey", DBValue(contactCompanyAddressKey, 0))
                        db.AddParameter("@FirstName", DBValue(data("FirstName")))
                        db.AddParameter("@MiddleName", DBValue(data("MiddleName")))
                        db.AddParameter("@LastName", DBValue(data("LastName")))
                        db.AddParameter("@Salutation", DBValue(data("Salutation")))
                        db.AddParameter("@UserCompanyName", DBValue(data("CompanyName")))
                        db.AddParameter("@DepartmentKey", CType(DBNull.Value, Object))
                        db.AddParameter("@Phone1", DBValue(data("ContactPhone")))
                        db.AddParameter("@Phone2", CType(DBNull.Value, Object))
                        db.AddParameter("@Cell", DBValue(data("ContactCell")))
                        db.AddParameter("@Fax", DBValue(data("ContactFax")))
                        db.AddParameter("@Pager", CType(DBNull.Value, Object))
                        db.AddParameter("@Title", DBValue(data("Title")))
                        db.AddParameter("@Email", DBValue(data("Email")))
                        db.AddParameter("@SecurityGroupKey", CType(DBNull.Value, Object))
                        db.AddParameter("@OwnerKey", userKey)
                        db.AddParameter("@CMFolderKey", DBValue(data("ContactCMFolderKey"), 0))
                        db.AddParameter("@SystemID", CType(DBNull.Value, Object))
                        db.AddParameter("@OwnerCompanyKey", companyKey)
                        db.AddParameter("@ContactMethod", CType(DBNull.Value, Object))
                        db.AddParameter("@DoNotCall", OverrideBlank(data("DoNotCall"), 0, ""))
                        db.AddParameter("@DoNotEmail", OverrideBlank(data("DoNoEmail"), 0, ""))
                        db.AddParameter("@DoNotMail", OverrideBlank(data("DoNotMail"), 0, ""))
                        db.AddParameter("@DoNotFax", OverrideBlank(data("DoNotFax"), 0, ""))
                        db.AddParameter("@HourlyRate", 0)
                        db.AddParameter("@HourlyCost", 0)
                        db.AddParameter("@TimeApprover", CType(DBNull.Value, Object))
                        db.AddParameter("@BackupApprover", CType(DBNull.Value, Object))
                        db.AddParameter("@ExpenseApprover", CType(DBNull.Value, Object))
                        db.AddParameter("@CreditCardApprover", CType(DBNull.Value, Object))
                        db.AddParameter("@VendorKey", CType(DBNull.Value, Object))
                        db.AddParameter("@ClassKey", CType(DBNull.Value, Object))
                        db.AddParameter("@OfficeKey", CType(DBNull.Value, Object))
                        db.AddParameter("@RateLevel", CType(DBNull.Value, Object))
                        db.AddParameter("@UpdatedByKey", userKey)
                        db.AddParameter("@TimeZoneIndex", CType(DBNull.Value, Object))
                        db.AddParameter("@DefaultReminderTime", CType(DBNull.Value, Object))
                        db.AddParameter("@DefaultServiceKey", CType(DBNull.Value, Object))
                        db.AddParameter("@GLCompanyKey", CType(DBNull.Value, Object))
                        db.AddParameter("@MonthlyCost", 0)
                        db.AddParameter("@ClientDivisionKey", CType(DBNull.Value, Object))
                        db.AddParameter("@ClientProductKey", CType(DBNull.Value, Object))
                        db.AddParameter("@Department", CType(DBNull.Value, Object))
                        db.AddParameter("@UserRole", CType(DBNull.Value, Object))
                        db.AddParameter("@ReportsToKey", CType(DBNull.Value, Object))
                        db.AddParameter("@Assistant", DBValue(data("Assistant")))
                        db.AddParameter("@AssistantPhone", DBValue(data("AssistantPhone")))
                        db.AddParameter("@AssistantEmail", DBValue(data("AssistantEmail")))
                        db.AddParameter("@Birthday", DBValue(data("Birthday")))
                        db.AddParameter("@SpouseName", DBValue(data("SpouseName")))
                        db.AddParameter("@Children", DBValue(data("Children")))
                        db.AddParameter("@Anniversary", DBValue(data("Anniversary")))
                        db.AddParameter("@Hobbies", DBValue(data("Hobbies")))
                        db.AddParameter("@Comments", DBValue(data("Comments")))
                        ' With UnawareOpportunity 1, DateConverted gets today's short date string
                        ' and WWPLevel is 1. Otherwise DateConverted is null.
                        If data("UnawareOpportunity") = 1 Then
                            db.AddParameter("@DateConverted", SqlDbType.SmallDateTime, Now.ToShortDateString)
                        Else
                            db.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBNull.Value)
                        End If

                        db.AddParameter("@LinkedCompanyAddressKey", CType(DBNull.Value, Object))
                        db.AddParameter("@WWPCurrentLevel", DBValue(WWPLevel))
                        db.AddParameter("@DeliverableReviewer", SqlDbType.Int, 16, 0)
                        db.AddParameter("@DeliverableNotify", SqlDbType.Int, 16, 0)
                        db.AddParameter("@Contractor", SqlDbType.TinyInt, 16, 0)
                        db.AddParameter("@RequireUserTimeDetails", SqlDbType.TinyInt, 16, 0)
                        db.AddParameter("@DateHired", SqlDbType.SmallDateTime, DBNull.Value)
                        db.ExecNonQuery("sptUserUpdateContact")

                        ' Only a return of -1 produces error -2. Any other negative return adds no
                        ' error and leaves contactKey at 0, so the opportunity and activity
                        ' sections then take ContactKey from the form.
                        If db.ReturnValue < 0 Then
                            If db.ReturnValue = -1 Then appendError("-2", "row")
                        Else
                            contactKey = db.ReturnValue

                            response.Add("contactKey", contactKey)

                            db.RemoveParameters()
                            db.AddParameter("@Entity", "tUser")
                            db.AddParameter("@EntityKey", contactKey)
                            db.AddParameter("@UserKey", userKey)
                            db.AddParameter("@CompanyKey", companyKey)
                            ' Default GL company access rows are inserted for the new contact
                            ' under entity tUser.
                            db.ExecNonQuery("sptGLCompanyAccessInsertDefaults")

                            'save cf
                            cfMgr.save(data("CF_Contact"), "Contact", contactKey, userKey)

                            ' The contact becomes the company's primary contact only when the
                            ' company has none. For example, a company created above with
                            ' PrimaryContact 0 from the form gets this contact.
                            If OverrideBlank(contactCompanyAddressKey, 0, "") > 0 Then
                                db.RemoveParameters()
                                db.ExecNonQuery(CommandType.Text, "Update tCompany Set PrimaryContact = " & contactKey & " Where CompanyKey = " & contactCompanyAddressKey & " and ISNULL(PrimaryContact, 0) = 0", True)
                            End If

                            'log event
                            Dim message As String = ""
                            ' The event message names the company only when the contact is
                            ' attached to one.
                            If OverrideBlank(contactCompanyAddressKey, 0, "") > 0 Then
                                message = "Contact " & OverrideBlank(data("FirstName"), "") & " " & OverrideBlank(data("LastName"), "") & " was added to company " & GetCompanyName(contactCompanyAddressKey)
                            Else
                                message = "Contact " & OverrideBlank(data("FirstName"), "") & " " & OverrideBlank(data("LastName"), "") & " was added"
                            End If

                            LogEvent(userKey, "Contact", contactKey, "Created", 0, message, GetUserName(userKey))

                            'App log
                            logAppHistory(companyKey, userKey, "Contacts", "cm.contacts.edit", contactKey, OverrideBlank(data("FirstName"), "") & " " & OverrideBlank(data("LastName"), ""), "", "i-avatar")

                            ' Same rule as the company address, but using the unprefixed address
                            ' fields: any one non-blank field creates a Default Address for the
                            ' contact.
                            If OverrideBlank(data("Address1"), "").Length > 0 Or OverrideBlank(data("Address2"), "").Length > 0 Or OverrideBlank(data("Address3"), "").Length > 0 Or OverrideBlank(data("City"), "").Length > 0 Or OverrideBlank(data("State"), "").Length > 0 Or OverrideBlank(data("PostalCode"), "").Length > 0 Or OverrideBlank(data("Country"), "").Length > 0 Then
                                db.RemoveParameters()
                                db.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                                ' CompanyKey is null and Entity is tUser, so this address belongs
                                ' to the contact rather than to a company.
                                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBNull.Value)
                                db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tUser")
                                db.AddParameter("@EntityKey", SqlDbType.Int, 16, contactKey)
                                db.AddParameter("@AddressName", SqlDbType.VarChar, 200, "Default Address")
                                db.AddParameter("@Address1", SqlDbType.VarChar, 100, OverrideBlank(data("Address1"), ""))
                                db.AddParameter("@Address2", SqlDbType.VarChar, 100, OverrideBlank(data("Address2"), ""))
                                db.AddParameter("@Address3", SqlDbType.VarChar, 100, OverrideBlank(data("Address3"), ""))
                                db.AddParameter("@City", SqlDbType.VarChar, 100, OverrideBlank(data("City"), ""))
                                db.AddParameter("@State", SqlDbType.VarChar, 50, OverrideBlank(data("State"), ""))
                                db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, OverrideBlank(data("PostalCode"), ""))
                                db.AddParameter("@Country", SqlDbType.VarChar, 50, OverrideBlank(data("Country"), ""))
                                db.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideBlank(data("Active"), 1, ""))
                                db.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                                db.ExecNonQuery("sptAddressInsert")
                                If db.ReturnValue < 0 Then  'appends a generic error even if it comes from the cfManager
                                    appendError("-1", "row")
                                Else
                                    Dim lAddressKey As Long = OverrideNull(db.GetParameterValue("@oIdentity"), 0)
                                    ' tUser.AddressKey is updated only when a positive identity
                                    ' comes back.
                                    If lAddressKey > 0 Then
                                        db.RemoveParameters()
                                        db.ExecNonQuery(CommandType.Text, "UPDATE tUser SET AddressKey = " & lAddressKey.ToString() & " WHERE UserKey = " & contactKey.ToString(), True)
                                    End If
                                    ' The test uses LinkedCompanyKey from the form, while the
                                    ' lookup uses contactCompanyAddressKey, which is the new
                                    ' company when one was created in this call.
                                    If OverrideBlank(data("LinkedCompanyKey"), 0, "") > 0 Then
                                        Dim dv As DataView = db.ExecuteDataView(CommandType.Text, "Select DefaultAddressKey from tCompany (nolock) where CompanyKey = " & contactCompanyAddressKey)
                                        ' The first row's DefaultAddressKey is read only when
                                        ' db.ReturnValue is positive after the query. It is
                                        ' written to the contact only when it is above 0.
                                        If db.ReturnValue > 0 Then
                                            companyAddressKey = OverrideNull(dv(0)("DefaultAddressKey"), 0)
                                            db.RemoveParameters()
                                            If companyAddressKey > 0 Then
                                                db.ExecNonQuery(CommandType.Text, "UPDATE tUser SET LinkedCompanAddressKey = " & companyAddressKey.ToString() & " WHERE UserKey = " & contactKey.ToString(), True)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        response("errors") = cfMgr.errors.ToArray()
                    End If
                End If


                ' Opportunity section. It reuses the company and contact resolved above when
                ' present.
                If data("AddOpportunity") = 1 Then


                    If clientCompanyKey > 0 Then
                        contactCompanyAddressKey = clientCompanyKey
                    Else
                        ' For example, LinkedCompanyKey 17 already checked in the contact section
                        ' leaves 17 here, so checkAccess is not repeated. If the contact section
                        ' did not run, the key is read and checked now.
                        If contactCompanyAddressKey = 0 Then 'In order to not run this again, this if needed to avoid verification is this was the same as the contact company;
                            contactCompanyAddressKey = OverrideBlank(data("LinkedCompanyKey"), 0, "")
                            If contactCompanyAddressKey > 0 And checkAccess("tCompany", contactCompanyAddressKey) = False Then Return setResponseAccessDenied()
                        End If
                    End If

                    ' A contact created above is used; otherwise ContactKey from the form, where 0
                    ' means none.
                    If contactKey = 0 Then contactKey = OverrideBlank(data("ContactKey"), 0, "")
                    If cfMgr.validate(data("CF_Lead"), OverrideNull(data("skip_cf_validation"), False)) Then

                        db.RemoveParameters()
                        ' @LeadKey 0 asks sptLeadUpdate to create an opportunity. The new key
                        ' comes back in db.ReturnValue.
                        db.AddParameter("@LeadKey", 0)
                        db.AddParameter("@CompanyKey", companyKey)
                        db.AddParameter("@Subject", DBValue(data("Subject")))
                        db.AddParameter("@ContactCompanyKey", DBValue(contactCompanyAddressKey, 0))
                        db.AddParameter("@ContactKey", contactKey)
                        db.AddParameter("@AccountManagerKey", DBValue(data("AccountManagerKey"), 0))
                        db.AddParameter("@ProjectTypeKey", DBValue(data("ProjectTypeKey"), 0))
                        db.AddParameter("@Competitors", DBValue(data("Competitors")))
                        db.AddParameter("@LeadStatusKey", DBValue(data("LeadStatusKey"), 0))
                        db.AddParameter("@LeadStageKey", DBValue(data("LeadStageKey"), 0))
                        db.AddParameter("@LeadOutcomeKey", DBValue(data("LeadOutcomeKey"), 0))
                        db.AddParameter("@CurrentStatus", DBValue(data("CurrentStatus")))
                        db.AddParameter("@OutcomeComment", DBValue(data("OutcomeComment")))
                        db.AddParameter("@Probability", DBValue(data("Probability")))
                        db.AddParameter("@SaleAmount", SqlDbType.Money, 16, OverrideNull(data("SaleAmount"), 0, 2))
                        db.AddParameter("@Labor", DBValue(data("Labor"), 0))
                        db.AddParameter("@OutsideCostsGross", DBValue(data("OutsideCostsGross"), 0))
                        db.AddParameter("@MediaGross", DBValue(data("MediaGross"), 0))
                        db.AddParameterDec("@OutsideCostsPerc", DBValue(data("OutsideCostsPerc"), 0))
                        db.AddParameterDec("@MediaPerc", DBValue(data("MediaPerc"), 0))
                        ' OverrideNull is given the SaleAmount value as the default for VALLELOR.
                        ' For example, SaleAmount 1500 with no VALLELOR sends 1500 in both
                        ' parameters.
                        db.AddParameter("@VALLELOR", SqlDbType.Money, 16, OverrideNull(data("VALLELOR"), OverrideNull(data("SaleAmount"), 0, 2), 2))
                        db.AddParameter("@SubAmount", SqlDbType.Money, 16, DBValue(data("SubAmount"), 0))
                        db.AddParameter("@Margin", DBValue(data("Margin")))
                        db.AddParameter("@Months", SqlDbType.Int, OverrideBlank(data("Months"), 0, ""))
                        db.AddParameter("@Bid", DBValue(data("Bid")))
                        db.AddParameter("@BidDate", DBValue(data("BidDate")))
                        db.AddParameter("@StartDate", DBValue(data("StartDate")))
                        db.AddParameter("@EstCloseDate", DBValue(data("EstCloseDate")))
                        db.AddParameter("@ActualCloseDate", DBValue(data("ActualCloseDate")))
                        db.AddParameter("@Comments", DBValue(data("Comments")))
                        db.AddParameter("@WWPCurrentLevel", DBValue(data("WWPCurrentLevel")))
                        db.AddParameter("@WWPNeedSupply", DBValue(data("WWPNeedSupply")))
                        db.AddParameter("@WWPNeedSupplyComment", SqlDbType.Text, DBValue(data("WWPNeedSupplyComment")))
                        db.AddParameter("@WWPTimeline", DBValue(data("WWPTimeline")))
                        db.AddParameter("@WWPTimelineComment", SqlDbType.Text, DBValue(data("WWPTimelineComment")))
                        db.AddParameter("@WWPDecisionMakers", DBValue(data("WWPDecisionMakers")))
                        db.AddParameter("@WWPDecisionMakersComment", SqlDbType.Text, DBValue(data("WWPDecisionMakersComment")))
                        db.AddParameter("@WWPBudget", DBValue(data("WWPBudget")))
                        db.AddParameter("@WWPBudgetComment", SqlDbType.Text, DBValue(data("WWPBudgetComment")))
                        db.AddParameter("@UpdatedByKey", userKey)
                        db.AddParameter("@CMFolderKey", DBValue(data("OpportunityCMFolderKey"), 0))
                        db.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBNull.Value)
                        ' Uses the GL company resolved at the top of the function, or 0.
                        db.AddParameter("@GLCompanyKey", DBValue(glCompanyKey, 0))
                        db.AddParameter("@ClientDivisionKey", DBValue(data("ClientDivisionKey")))
                        db.AddParameter("@ClientProductKey", DBValue(data("ClientProductKey")))

                        db.ExecNonQuery("sptLeadUpdate")
                        ' Only a return of -1 produces error -3. Other negative returns add no
                        ' error and leave leadKey at 0 for the activity section.
                        If db.ReturnValue < 0 Then
                            If db.ReturnValue = -1 Then appendError("-3", "row")
                        Else
                            leadKey = db.ReturnValue

                            response.Add("leadKey", leadKey)

                            ' The CF values are saved only once the new lead key exists.
                            cfMgr.save(data("CF_Lead"), "Lead", leadKey, userKey)
                            LogEvent(userKey, "Opportunity", leadKey, "Created", 0, "Opportunity Subject: " & OverrideBlank(data("Subject")) & " was created", GetCompanyName(contactCompanyAddressKey))
                            logAppHistory(companyKey, userKey, "Opportunities", "cm.opportunities.edit", leadKey, OverrideBlank(data("Subject")), "", "i-opportunities")

                            'send notification
                            WJAPP.Framework.CommonObjects.Notifications.notifyNewOpportunity(companyKey, userKey, userEmail, leadKey)

                            ' Adds the contact to the opportunity with the contact's UserRole. The
                            ' role is empty when the user row is not found.
                            If contactKey > 0 Then
                                Dim dr As DataRow = GetUserRow(contactKey)
                                Dim sRole As String = ""
                                If dr IsNot Nothing Then
                                    sRole = OverrideNull(dr("UserRole"))
                                End If
                                db.RemoveParameters()
                                db.AddParameter("@LeadKey", leadKey)
                                db.AddParameter("@UserKey", contactKey)
                                db.AddParameter("@Role", sRole)
                                db.AddParameter("@Action", "update")
                                db.ExecNonQuery("sptLeadUserUpdate")

                            End If

                            ' When advanced features are on, a project or campaign copy is created
                            ' through Opportunity.createProjectOrCampaign. Its input is built
                            ' partly from the form and partly from the lead row just saved, so
                            ' LeadID, ProjectTypeKey, GLCompanyKey and EstCloseDate come from the
                            ' stored opportunity.
                            If OverrideBlank(data("EnableAdvancedFeaturesOPP"), 0, "") = 1 Then
                                'create copy if relevant
                                Dim oppDr As DataRow = moduleCore.GetLeadRow(leadKey)
                                Dim bLinkedSeparate As Boolean = False
                                If OverrideBlank(data("CreateType"), 1, "") = 1 Then
                                    bLinkedSeparate = True
                                End If
                                Dim oModuleProjects As New Opportunity
                                Dim oProjectRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                                Dim oCopyResponse As New ASObject
                                Dim oCopyInfo As New ASObject
                                oCopyInfo("LeadKey") = leadKey
                                oCopyInfo("ProjectKey") = OverrideBlank(data("OPPProjectKey"), 0, "")
                                ' CreateType defaults to 1 when blank; ProjectKey, TeamKey and
                                ' ProjectStatusKey default to 0.
                                oCopyInfo("CreateType") = OverrideBlank(data("CreateType"), 1, "")
                                oCopyInfo("TeamKey") = OverrideBlank(data("TeamKey"), 0, "")
                                oCopyInfo("Subject") = data("Subject")
                                oCopyInfo("LeadID") = oppDr("LeadID")
                                oCopyInfo("ProjectTypeKey") = oppDr("ProjectTypeKey")
                                oCopyInfo("ProjectNumber") = OverrideBlank(data("OppProjectNumber"), "")
                                ' The project number prefix is fixed for every copy made from
                                ' here.
                                oCopyInfo("ProjectNumberPrefix") = "Oppty-"
                                oCopyInfo("GLCompanyKey") = oppDr("GLCompanyKey")
                                oCopyInfo("ContactCompanyKey") = OverrideBlank(oppDr("ContactCompanyKey"), 0, "")
                                oCopyInfo("ContactKey") = OverrideBlank(oppDr("ContactKey"), 0, "")
                                oCopyInfo("AccountManagerKey") = OverrideBlank(oppDr("AccountManagerKey"), 0, "")
                                oCopyInfo("EstCloseDate") = oppDr("EstCloseDate")
                                oCopyInfo("ProjectStatusKey") = OverrideBlank(data("OppProjectStatusKey"), 0, "")
                                ' The planning fields are sent only when PlanningProject is 1.
                                ' CompleteDate is passed as given in the form.
                                If OverrideBlank(data("PlanningProject"), 0, "") = 1 Then
                                    oCopyInfo("CompleteDate") = data("CompleteDate")
                                    oCopyInfo("PlanningProject") = OverrideBlank(data("PlanningProject"), 0, "")
                                    oCopyInfo("PlanningBillOption") = OverrideBlank(data("PlanningBillOption"), 1, "")
                                End If
                                ' The request carries a single parameter, opportunity. Only
                                ' copyData and copyAttData from the response are passed back to
                                ' the client.
                                oProjectRequest.clearParams()
                                oProjectRequest.addParam("opportunity", oCopyInfo)
                                oCopyResponse = oModuleProjects.createProjectOrCampaign(oProjectRequest)
                                response("copyData") = oCopyResponse("copyData")
                                response("copyAttData") = oCopyResponse("copyAttData")
                            End If

                        End If
                    Else
                        response("errors") = cfMgr.errors.ToArray()
                    End If
                End If

                ' Activity section. It links the new activity to every positive key gathered
                ' above.
                If data("AddActivity") = 1 Then


                    If clientCompanyKey > 0 Then
                        contactCompanyAddressKey = clientCompanyKey
                    Else
                        If contactCompanyAddressKey = 0 Then 'In order to not run this again, this if needed to avoid verification is this was the same as the contact company;
                            contactCompanyAddressKey = OverrideBlank(data("LinkedCompanyKey"), 0, "")
                            If contactCompanyAddressKey > 0 And checkAccess("tCompany", contactCompanyAddressKey) = False Then Return setResponseAccessDenied()
                        End If
                    End If

                    ' Each key is taken from the form only when no earlier section produced one.
                    ' userLeadKey has no earlier source, so it always comes from the form here.
                    If contactKey = 0 Then contactKey = OverrideBlank(data("ContactKey"), 0, "")
                    If leadKey = 0 Then leadKey = OverrideBlank(data("LeadKey"), 0, "")
                    If userLeadKey = 0 Then userLeadKey = OverrideBlank(data("UserLeadKey"), 0, "")

                    ' A positive ProjectKey makes this a Diary entry tied to the project, with its
                    ' project number used in the event log. Otherwise it is an Activity.
                    Dim projectKey As Long = OverrideBlank(data("ProjectKey"), 0, "")
                    Dim entity As String = ""
                    Dim projectNumber As String = ""
                    If projectKey > 0 Then
                        entity = "Diary"
                        projectNumber = GetProjectNumber(projectKey)
                    Else
                        entity = "Activity"
                    End If

                    If cfMgr.validate(data("CF_Activity"), OverrideNull(data("skip_cf_validation"), False)) Then

                        db.RemoveParameters()
                        db.AddParameter("@ActivityKey", 0)
                        db.AddParameter("@CompanyKey", companyKey)
                        db.AddParameter("@UserKey", userKey)
                        ' Missing parent and root keys default to 0, and Private defaults to 0.
                        db.AddParameter("@ParentActivityKey", OverrideNull(data("ParentActivityKey"), 0))
                        db.AddParameter("@RootActivityKey", OverrideNull(data("RootActivityKey"), 0))
                        db.AddParameter("@Private", OverrideNull(data("Private"), 0))

                        db.AddParameter("@Type", DBValue(data("Type")))
                        db.AddParameter("@Priority", OverrideNull(data("Priority"), "2-Medium"))

                        db.AddParameter("@Subject", DBValue(data("Subject")))
                        db.AddParameter("@ContactCompanyKey", DBValue(contactCompanyAddressKey, 0))
                        db.AddParameter("@ContactKey", contactKey)
                        ' @UserLeadKey and @ProjectKey are read from the form directly rather than
                        ' from the locals above, and they carry the same values.
                        db.AddParameter("@UserLeadKey", DBValue(data("UserLeadKey"), 0))
                        db.AddParameter("@LeadKey", leadKey)
                        db.AddParameter("@ProjectKey", DBValue(data("ProjectKey"), 0))
                        db.AddParameter("@TaskKey", DBValue(data("TaskKey"), 0))
                        db.AddParameter("@CMFolderKey", DBValue(data("ActivityCMFolderKey"), 0))
                        db.AddParameter("@StandardActivityKey", DBValue(data("StandardActivityKey"), 0))
                        db.AddParameter("@ActivityTypeKey", DBValue(data("ActivityTypeKey"), 0))
                        ' The assigned user defaults to the current user, who is always recorded
                        ' as the originator.
                        db.AddParameter("@AssignedUserKey", OverrideNull(data("AssignedUserKey"), userKey))
                        db.AddParameter("@OriginatorUserKey", userKey)
                        db.AddParameter("@VisibleToClient", OverrideNull(data("VisibleToClient"), 0))
                        ' Outcome defaults to 1. ActivityDate defaults to now and is sent as a
                        ' short date string without its time.
                        db.AddParameter("@Outcome", OverrideNull(data("Outcome"), 1))
                        db.AddParameter("@ActivityDate", FormatDateTime(OverrideBlank(data("ActivityDate"), Date.Now, ""), DateFormat.ShortDate))
                        db.AddParameter("@StartTime", DBValue(data("StartTime")))
                        db.AddParameter("@EndTime", DBValue(data("EndTime")))
                        db.AddParameter("@ReminderMinutes", OverrideNull(data("ReminderMinutes"), 0))
                        db.AddParameter("@Completed", OverrideNull(data("Completed"), 0))
                        db.AddParameter("@DateCompleted", DBValue(data("DateCompleted")))
                        db.AddParameter("@Notes", DBValue(data("Notes")))
                        db.AddParameter("@ActivityEntity", entity)
                        db.AddParameter("@GLCompanyKey", DBValue(glCompanyKey, 0))
                        db.ExecNonQuery("sptActivityUpdate")

                        ' Only a return of -1 produces error -4. Other negative returns skip the
                        ' CF save, links and notifications.
                        If db.ReturnValue < 0 Then
                            If db.ReturnValue = -1 Then appendError("-4", "row")
                        Else

                            Dim activityKey As Long = db.ReturnValue

                            response.Add("activityKey", activityKey)

                            'save cf
                            cfMgr.save(data("CF_Activity"), "Activity", activityKey, userKey)

                            ' A project activity is linked to the project and logged as a
                            ' conversation. Then every active diary subscriber returned for the
                            ' project is added as an email recipient of the activity.
                            If projectKey > 0 Then
                                addActivityLink(activityKey, "tProject", projectKey)
                                LogEvent(userKey, "Activity", activityKey, "Conversation Added", projectKey, "Conversation " & OverrideBlank(data("Subject")) & " was added", OverrideBlank(projectNumber, ""))
                                'Send email notifications
                                Dim dt As DataTable = getSubscriptions(projectKey, False, 0)
                                ' This loop uses the local dt declared just above, not the shared
                                ' dt.
                                For Each dr As DataRow In dt.Rows
                                    db.RemoveParameters()
                                    db.AddParameter("@ActivityKey", activityKey)
                                    db.AddParameter("@UserKey", dr("UserKey"))
                                    db.AddParameter("@UserLeadKey", DBNull.Value)
                                    db.AddParameter("@Action", "insert")
                                    db.ExecNonQuery("sptActivityEmailUpdate")
                                Next
                            Else
                                LogEvent(userKey, "Activity", activityKey, "Activity Added", 0, "Activity: " & OverrideBlank(data("Subject")) & " was added", "")
                            End If

                            'App log
                            logAppHistory(companyKey, userKey, "Activities", "cm.activities.edit", activityKey, OverrideBlank(data("Subject")), "", "i-activities")


                            ' Links are added one per positive key. A contact, lead or company
                            ' created earlier in this call is therefore linked automatically.
                            If contactCompanyAddressKey > 0 Then addActivityLink(activityKey, "tCompany", contactCompanyAddressKey)
                            If contactKey > 0 Then addActivityLink(activityKey, "tUser", contactKey)
                            If leadKey > 0 Then addActivityLink(activityKey, "tLead", leadKey)
                            If userLeadKey > 0 Then addActivityLink(activityKey, "tUserLead", userLeadKey)

                            ' Adds the contact as an email recipient, then sends the "added"
                            ' notification. With no contact, contactKey 0 is passed as the
                            ' recipient.
                            If data("AddToEmail") = 1 Then
                                db.RemoveParameters()
                                db.AddParameter("@ActivityKey", activityKey)
                                db.AddParameter("@UserKey", contactKey)
                                db.AddParameter("@UserLeadKey", DBValue(data("UserLeadKey"), 0))
                                db.AddParameter("@Action", "insert")
                                db.ExecNonQuery("sptActivityEmailUpdate")

                                ' userKey and companyKey are copied onto the helper before
                                ' sendEmailNotification is called.
                                Dim actCore As New WJAPP.Framework.CommonObjects.ActivityCore
                                actCore.userKey = userKey
                                actCore.companyKey = companyKey
                                actCore.sendEmailNotification(activityKey, "added")
                            End If


                        End If
                    Else
                        response("errors") = cfMgr.errors.ToArray()
                    End If

                End If

                ' setEndTime runs only on the success path. The response carries whatever keys and
                ' errors the sections added.
                setEndTime()
                Return response

            End If
            Return response
        End Function

        ''' <summary>
        ''' Looks in this tenant for opportunities with an active status for the given client
        ''' company. It returns one under opportunity only when exactly one matches, so two or more
        ''' matches, or none, return nothing.
        ''' </summary>
        Public Function checkForOpportunity(ByVal request As ASObject) As ASObject
            If initRequest(request) Then
                ' A blank contactCompanyKey becomes 0, which the query then matches against
                ' ContactCompanyKey.
                Dim contactCompanyKey As Long = OverrideBlank(parms("contactCompanyKey"), 0, "")
                Dim s_sql As String = "Select 'Opportunity' as Type, 'tLead' as Entity, l.LeadKey as EntityKey, l.Subject as LinkDescription from tLead l (nolock) inner join tLeadStatus ls (nolock) on l.LeadStatusKey = ls.LeadStatusKey "
                s_sql &= " Where ls.Active = 1 AND l.CompanyKey = " & companyKey
                s_sql &= " AND l.ContactCompanyKey = " & contactCompanyKey
                ' Users without the viewOtherOpp right only see opportunities where they are the
                ' account manager.
                If Not GetUserRight(userKey, "viewOtherOpp") Then
                    s_sql &= " AND AccountManagerKey = " & userKey
                End If
                s_sql &= " Order By Subject"
                Try
                    db.RemoveParameters()
                    dt = db.ExecuteDataTable(CommandType.Text, s_sql)
                    ' A row is returned only when db.Populated is true and the result has exactly
                    ' one row.
                    If db.Populated Then
                        If dt.Rows.Count = 1 Then
                            data.Add("opportunity", getASObjectFromDataRow(dt.Rows(0)))
                        End If
                    End If
                Catch ex As Exception
                    ' Query failures are reported with the company key and added to the response
                    ' instead of being thrown.
                    appendError("Error for Contact Company Key " & contactCompanyKey & ":  " & ex.Message)
                End Try
                Return setResponse()
            End If
            Return response
        End Function


        ''' <summary>
        ''' Returns phone, email and company details for whichever of clientKey, contactKey and
        ''' projectKey are positive. Each block runs in its own Try, so a failure in one is reported
        ''' through appendError and the others still run.
        ''' </summary>
        Public Function getDetailInformation(ByVal request As ASObject) As ASObject
            If initRequest(request) Then

                Dim contactKey As Long = OverrideBlank(parms("contactKey"), 0, "")
                Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0, "")
                Dim clientKey As Long = OverrideBlank(parms("clientKey"), 0, "")

                If clientKey > 0 Then
                    Dim glcr As DataRow
                    Dim cr As DataRow
                    Dim pr As DataRow

                    Try
                        'Get company data
                        cr = moduleCore.GetCompanyRow(clientKey)

                        data.Add("DoNotUse", OverrideBlank(cr("DoNotUse"), 0, ""))
                        ' GL company fields are added only when the company row carries a positive
                        ' GLCompanyKey.
                        If OverrideBlank(cr("GLCompanyKey"), 0, "") > 0 Then
                            glcr = moduleCore.GetGLCompanyRow(cr("GLCompanyKey"))
                            data.Add("GLCompanyKey", OverrideBlank(glcr("GLCompanyKey")))
                            data.Add("GLCompanyName", OverrideBlank(glcr("GLCompanyName")))
                            data.Add("GLCompanyID", OverrideBlank(glcr("GLCompanyID")))
                        End If


                        ' The primary contact's name, key and the company phone are returned only
                        ' when PrimaryContact is positive.
                        If OverrideBlank(cr("PrimaryContact"), 0, "") > 0 Then
                            data.Add("CompanyPrimaryContactName", cr("PrimaryContactName"))
                            data.Add("CompanyPrimaryContactKey", cr("PrimaryContact"))
                            data.Add("CompanyPhone", cr("Phone"))

                            'Get User data
                            pr = moduleCore.GetUserRow(OverrideBlank(cr("PrimaryContact"), 0, ""))
                            If pr IsNot Nothing Then
                                data.Add("ContactPhone", pr("Phone1"))
                                data.Add("ContactEmail", pr("Email"))
                            Else
                                ' When the primary contact's user row is missing, blank phone and
                                ' email are returned and the company's PrimaryContact is cleared
                                ' in the database, so the next call finds no primary contact.
                                data.Add("ContactPhone", "")
                                data.Add("ContactEmail", "")
                                'Unset primary contact if the user was deleted
                                db.RemoveParameters()
                                db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET PrimaryContact = NULL WHERE CompanyKey = " & clientKey, True)
                            End If
                        End If

                    Catch ex As Exception
                        appendError("Error for Client Key " & clientKey & ":  " & ex.Message)
                    End Try
                End If

                If contactKey > 0 Then
                    Dim r As DataRow

                    Try
                        'Get data
                        r = moduleCore.GetUserRow(contactKey)
                        ' Returns the contact's company along with the company phone and the
                        ' contact's own phone and email.
                        data.Add("ContactCompanyKey", r("CompanyKey"))
                        data.Add("ContactCompanyName", r("CompanyName"))
                        data.Add("CompanyPhone", r("Phone"))
                        data.Add("ContactPhone", r("Phone1"))
                        data.Add("ContactEmail", r("Email"))

                    Catch ex As Exception
                        appendError("Error for Contact Key " & contactKey & ":  " & ex.Message)
                    End Try
                End If

                If projectKey > 0 Then
                    Dim r As DataRow
                    Dim pr As DataRow
                    Dim cr As DataRow

                    Try
                        'Get data
                        pr = moduleCore.GetProjectRow(projectKey)
                        ' Company and contact details are added only when the project has a
                        ' positive ClientKey.
                        Dim projectClientKey As Long = OverrideBlank(pr("ClientKey"), 0, "")
                        If projectClientKey > 0 Then
                            data.Add("ProjectCompanyKey", pr("ClientKey"))
                            data.Add("ProjectCompanyName", pr("ClientName"))
                            cr = moduleCore.GetCompanyRow(projectClientKey)
                            data.Add("CompanyPhone", cr("Phone"))

                            'Get User data
                            If OverrideBlank(cr("PrimaryContact"), 0, "") > 0 Then
                                data.Add("CompanyPrimaryContactName", cr("PrimaryContactName"))
                                data.Add("CompanyPrimaryContactKey", cr("PrimaryContact"))
                                r = moduleCore.GetUserRow(OverrideBlank(cr("PrimaryContact"), 0, ""))
                                data.Add("ContactPhone", r("Phone1"))
                                data.Add("ContactEmail", r("Email"))
                            End If
                        End If

                    Catch ex As Exception
                        appendError("Error for Project Key " & projectKey & ":  " & ex.Message)
                    End Try
                End If

                Return setResponse()

            End If
            Return response
        End Function

        ''' <summary>
        ''' Inserts one activity-to-entity link through sptActivityLinkUpdate, then calls
        ''' Activity.updateEntityLatest for that entity. It clears the shared parameter list itself,
        ''' so callers need not do so.
        ''' </summary>
        Private Sub addActivityLink(ByVal activityKey As Long, ByVal entity As String, ByVal entityKey As Long)
            db.RemoveParameters()
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            db.AddParameter("@Action", "insert")
            db.ExecNonQuery("sptActivityLinkUpdate")
            Dim act As New Activity
            act.updateEntityLatest(entity, entityKey)
        End Sub

        Private Function getSubscriptions(ByVal projectKey As Long, ByVal defaultTaskUsers As Boolean, ByVal taskKey As Long) As DataTable
            Dim tasks As New List(Of ASObject)
            db.RemoveParameters()
            db.AddParameter("@ProjectKey", projectKey)
            db.AddParameter("@Type", "diary")
            db.AddParameter("@UserKey", userKey)
            If defaultTaskUsers Then
                db.AddParameter("@TaskKey", taskKey)
            End If
            db.AddParameter("@ActiveOnly", 1)
            Return db.ExecuteDataTable("sptActivityGetSubscribers")
        End Function


    End Class
End Namespace
