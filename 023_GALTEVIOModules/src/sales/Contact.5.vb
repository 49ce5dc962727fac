' Creates any mix of a client company, a contact, their addresses, an opportunity and an activity
' in one remote call, choosing the steps from flag fields of the crmInfo object in the request
' parameters. The steps run in a fixed order so that keys produced earlier (company, contact,
' address, lead) become parameters and links of later steps, and each new key is added to the
' response. The shared dba object is cleared with RemoveParameters before every stored procedure
' or text command because its parameter list and ReturnValue are reused from step to step. A
' return value of -1 appends an error to the response but does not stop later steps, which then
' see a key of 0 for that record.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Math
Imports GALTEVIO.Modules.sales.ActivityDB
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace sales
Partial Public Class Contact
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Methods (5)"

    ''' <summary>
    ''' Returns the response object that initRequest prepares, holding companyKey, contactKey,
    ''' leadKey and activityKey entries only for the records actually created, plus any errors
    ''' appended along the way; address keys are stored in the database but are not returned.
    ''' </summary>
    Public Function updateMultiAdd(ByVal request As ASObject) As ASObject

        ' Purpose : This function adds a company, contact, address, opportunity and activity in one request

        ' Dim all variable

        Dim contactCompanyKey As Long = 0
        ' Keys start at 0 and stay 0 when their step is skipped or fails, and later steps test
        ' them with "> 0" to decide whether to insert, link or update.
        Dim ContactKey As Long = 0
        Dim leadKey As Long = 0
        Dim addressKey As Long
        Dim companyAddressKey As Long
        ' Becomes 1 only for an unaware opportunity and is sent with the new contact as its
        ' current level.
        Dim WWPLevel As Integer = 0
        Dim sret As String
        Dim crmInfo As ASObject
        Dim row As DataRow
        ' Left at 0 unless the user is restricted to a GL company, so the opportunity and activity
        ' are then saved with a GL company of 0.
        Dim GLCompanyKey As Long
        ' Address fields are read once and shared by both the company address and the contact
        ' address inserts, so the two records carry the same values.
        Dim aName, aAddress1, aAddress2, aAddress3, aCity, aState, aPostalCode, aCountry As String
        Dim addressActive As Integer

        ' When initRequest fails, the response is returned immediately and nothing is written to
        ' the database.
        If Not initRequest(request) Then Return response

        crmInfo = CType(parms("crmInfo"), ASObject)
        Dim oFunc As New Framework.Functions
        Dim dbTemp As New Framework.DBSession
        ' The logged-in user's settings decide the GL company restriction below, and the same
        ' session is handed to LogEvent for the company and contact audit entries.
        dbTemp.Load("user", Me.userKey) 'limit multi-adds based on logged in user's info

        'Get GL Company to be used
        If (crmInfo("AddActivity") = 1 Or crmInfo("AddOpportunity") = 1) And dbTemp.RestrictToGLCompany Then
            ' Only read when an activity or opportunity is requested and the user is restricted to
            ' a GL company; the user's GLCompanyKey then flows into both of those records.
            row = oFunc.GetUserRow(userKey)
            If dba.Populated Then
                GLCompanyKey = OverrideNull(row("GLCompanyKey"), 0)
            End If
        End If

        ' A blank LinkedCompanyKey falls back to 0, which means no existing company was chosen and
        ' a new one may be created; a nonzero value skips company creation and the new contact,
        ' address, opportunity and activity attach to that existing company.
        contactCompanyKey = OverrideBlank(crmInfo("LinkedCompanyKey"), 0)

        'Create Company
        If contactCompanyKey = 0 Then
            ' A new company is inserted only when no company was linked and AddCompany is 1; for
            ' example LinkedCompanyKey blank and AddCompany 1 inserts it, while LinkedCompanyKey
            ' 42 keeps 42 whatever AddCompany says.
            If crmInfo("AddCompany") = 1 Then
                dba.RemoveParameters()
                ' Passing 0 as the company key and then reading ReturnValue is how the new
                ' company's key is obtained from sptCompanyUpdate.
                dba.AddParameter("@CompanyKey", SqlDbType.Int, 16, 0)
                dba.AddParameter("@CompanyName", SqlDbType.VarChar, 200, DBValue(crmInfo("CompanyName")))
                dba.AddParameter("@SourceKey", SqlDbType.Int, 16, DBValue(crmInfo("SourceKey"), 0))
                dba.AddParameter("@CompanyTypeKey", SqlDbType.Int, 16, DBValue(crmInfo("CompanyTypeKey"), 0))
                dba.AddParameter("@PrimaryContact", SqlDbType.Int, 16, DBValue(crmInfo("PrimaryContact"), 0))
                ' Owner company is the caller's own company, while ContactOwnerKey and UserKey are
                ' the logged-in user.
                dba.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                dba.AddParameter("@Phone", SqlDbType.VarChar, 50, DBValue(crmInfo("CompanyPhone")))
                dba.AddParameter("@Fax", SqlDbType.VarChar, 50, DBValue(crmInfo("CompanyFax")))
                dba.AddParameter("@WebSite", SqlDbType.VarChar, 100, DBNull.Value)
                dba.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
                dba.AddParameter("@CMFolderKey", SqlDbType.Int, 16, DBValue(crmInfo("CompanyCMFolderKey"), 0))
                dba.AddParameter("@ContactOwnerKey", SqlDbType.Int, 16, userKey)
                dba.AddParameter("@AccountManagerKey", SqlDbType.Int, 16, DBValue(crmInfo("AccountManagerKey"), 0))
                dba.AddParameter("@SalesPersonKey", SqlDbType.Int, 16, DBValue(crmInfo("SalesPersonKey"), 0))
                ' The declared size is the length of the comments text after null handling, so it
                ' grows with whatever the client sends.
                dba.AddParameter("@Comments", SqlDbType.Text, Len(OverrideNull(crmInfo("Comments"))), DBValue(crmInfo("Comments")))
                dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                dba.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBNull.Value)
                dba.ExecNonQuery("sptCompanyUpdate")

                ' The returned key replaces the 0 in contactCompanyKey, so the contact, addresses,
                ' opportunity and activity below all point at the new company.
                contactCompanyKey = dba.ReturnValue
                response.Add("companyKey", contactCompanyKey)

                'Log the creation of the new company
                oFunc.LogEvent(dbTemp, "Company", contactCompanyKey, "Created", 0, "Company " & crmInfo("CompanyName") & " was added", oFunc.GetUserName(userKey))
            End If
        End If

        'Add Contact
        If crmInfo("AddContact") = 1 Then
            ' An unaware opportunity marks the contact at WWP level 1 and also stamps its
            ' DateConverted with today's date below.
            If crmInfo("UnawareOpportunity") = 1 Then
                WWPLevel = 1
            End If

            dba.RemoveParameters()
            ' A user key of 0 asks sptUserUpdateContact for a new contact; its key comes back as
            ' ReturnValue.
            dba.AddParameter("@UserKey", 0)
            ' Either the linked company, the newly created company or 0 when neither exists, so a
            ' contact can be added without a company.
            dba.AddParameter("@CompanyKey", contactCompanyKey)
            dba.AddParameter("@FirstName", DBValue(crmInfo("FirstName")))
            dba.AddParameter("@MiddleName", DBNull.Value)
            dba.AddParameter("@LastName", DBValue(crmInfo("LastName")))
            dba.AddParameter("@Salutation", DBNull.Value)
            dba.AddParameter("@UserCompanyName", DBNull.Value)
            dba.AddParameter("@DepartmentKey", DBNull.Value)
            dba.AddParameter("@Phone1", DBValue(crmInfo("ContactPhone")))
            dba.AddParameter("@Phone2", DBNull.Value)
            dba.AddParameter("@Cell", DBValue(crmInfo("ContactCell")))
            dba.AddParameter("@Fax", DBNull.Value)
            dba.AddParameter("@Pager", DBNull.Value)
            dba.AddParameter("@Title", DBValue(crmInfo("Title")))
            dba.AddParameter("@Email", DBValue(crmInfo("Email")))
            dba.AddParameter("@SecurityGroupKey", DBNull.Value)
            dba.AddParameter("@OwnerKey", userKey)
            dba.AddParameter("@CMFolderKey", DBValue(crmInfo("ContactCMFolderKey"), 0))
            dba.AddParameter("@SystemID", DBNull.Value)
            dba.AddParameter("@OwnerCompanyKey", companyKey)
            dba.AddParameter("@ContactMethod", DBNull.Value)
            dba.AddParameter("@DoNotCall", 0)
            dba.AddParameter("@DoNotEmail", 0)
            dba.AddParameter("@DoNotMail", 0)
            dba.AddParameter("@DoNotFax", 0)
            dba.AddParameter("@HourlyRate", 0)
            dba.AddParameter("@HourlyCost", 0)
            dba.AddParameter("@TimeApprover", DBNull.Value)
            dba.AddParameter("@BackupApprover", DBNull.Value)
            dba.AddParameter("@ExpenseApprover", DBNull.Value)
            dba.AddParameter("@CreditCardApprover", DBNull.Value)
            dba.AddParameter("@VendorKey", DBNull.Value)
            dba.AddParameter("@ClassKey", DBNull.Value)
            dba.AddParameter("@OfficeKey", DBNull.Value)
            dba.AddParameter("@RateLevel", DBNull.Value)
            dba.AddParameter("@UpdatedByKey", userKey)
            dba.AddParameter("@TimeZoneIndex", DBNull.Value)
            dba.AddParameter("@DefaultReminderTime", DBNull.Value)
            dba.AddParameter("@DefaultServiceKey", DBNull.Value)
            dba.AddParameter("@GLCompanyKey", DBNull.Value)
            dba.AddParameter("@MonthlyCost", 0)
            dba.AddParameter("@ClientDivisionKey", DBNull.Value)
            dba.AddParameter("@ClientProductKey", DBNull.Value)
            dba.AddParameter("@Department", DBNull.Value)
            dba.AddParameter("@UserRole", DBNull.Value)
            dba.AddParameter("@ReportsToKey", DBNull.Value)
            dba.AddParameter("@Assistant", DBNull.Value)
            dba.AddParameter("@AssistantPhone", DBNull.Value)
            dba.AddParameter("@AssistantEmail", DBNull.Value)
            dba.AddParameter("@Birthday", DBNull.Value)
            dba.AddParameter("@SpouseName", DBNull.Value)
            dba.AddParameter("@Children", DBNull.Value)
            dba.AddParameter("@Anniversary", DBNull.Value)
            dba.AddParameter("@Hobbies", DBNull.Value)
            dba.AddParameter("@Comments", DBNull.Value)
            If crmInfo("UnawareOpportunity") = 1 Then
                ' Today's date is passed as a short date string for the SmallDateTime parameter;
                ' otherwise DateConverted is null.
                dba.AddParameter("@DateConverted", SqlDbType.SmallDateTime, Now.ToShortDateString())
            Else
                dba.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBNull.Value)
            End If
            dba.AddParameter("@LinkedCompanyAddressKey", DBNull.Value)
            dba.AddParameter("@WWPCurrentLevel", DBValue(WWPLevel, 0))

            '10.516 timecard processing
            dba.AddParameter("@DeliverableReviewer", SqlDbType.Int, 16, 0)
            dba.AddParameter("@DeliverableNotify", SqlDbType.Int, 16, 0)

            '10.544 timecard processing
            dba.AddParameter("@Contractor", SqlDbType.TinyInt, 16, 0)
            dba.AddParameter("@RequireUserTimeDetails", SqlDbType.TinyInt, 16, 0)

            dba.AddParameter("@DateHired", SqlDbType.SmallDateTime, DBNull.Value)

            dba.AddParameter("@TitleKey", 0)

            'CustomFields
            dba.AddParameter("@InvoiceEmails", DBNull.Value)

            ' Most contact fields are sent as null or 0 because the multi-add form only supplies
            ' names, phones, title, email and folder.
            dba.ExecNonQuery("sptUserUpdateContact")

            ' Only -1 produces an error message; any other negative value is passed over silently,
            ' and in both cases ContactKey stays 0 so the contact address, lead user and contact
            ' activity link are skipped.
            If dba.ReturnValue < 0 Then
                If dba.ReturnValue = -1 Then
                    Me.appendError("This contact could not be added", "row")
                End If
            Else
                ContactKey = dba.ReturnValue
                response.Add("contactKey", ContactKey)

                'Update primary contact reference in company record if blank
                If OverrideBlank(crmInfo("LinkedCompanyKey"), 0) = 0 Then
                    dba.RemoveParameters()
                    dba.ExecNonQuery(CommandType.Text, "Update tCompany Set PrimaryContact = " & ContactKey & " Where CompanyKey = " & contactCompanyKey & " and ISNULL(PrimaryContact, 0) = 0")
                End If

                'Log the creation of the company contact
                Dim eventText As String = ""
                ' With a company the log reads, for example, "Contact Ann Lee was added to
                ' company" followed by the company name; without one it ends at "was added".
                If OverrideBlank(contactCompanyKey, 0) > 0 Then
                    eventText = "Contact " & OverrideBlank(crmInfo("FirstName"), "") & " " & OverrideBlank(crmInfo("LastName"), "") & " was added to company " & oFunc.GetCompanyName(contactCompanyKey)
                Else
                    eventText = "Contact " & OverrideBlank(crmInfo("FirstName"), "") & " " & OverrideBlank(crmInfo("LastName"), "") & " was added"
                End If
                oFunc.LogEvent(dbTemp, "Contact", ContactKey, "Created", 0, eventText, oFunc.GetUserName(userKey))
            End If
        End If

        'Add Address
        If crmInfo("AddAddress") = 1 And (contactCompanyKey > 0 Or ContactKey > 0) Then
            ' Runs only when AddAddress is 1 and at least one of the company or contact exists; a
            ' blank address name becomes "Default Address" and other blank fields become empty
            ' strings.
            aName = OverrideBlank(crmInfo("AddressName"), "Default Address")
            aAddress1 = OverrideBlank(crmInfo("Address1"), "")
            aAddress2 = OverrideBlank(crmInfo("Address2"), "")
            aAddress3 = OverrideBlank(crmInfo("Address3"), "")
            aCity = OverrideBlank(crmInfo("City"), "")
            aState = OverrideBlank(crmInfo("State"), "")
            aPostalCode = OverrideBlank(crmInfo("PostalCode"), "")
            aCountry = OverrideBlank(crmInfo("Country"), "")
            ' A missing Active flag defaults to 1, so new addresses are active unless the client
            ' says otherwise.
            addressActive = OverrideBlank(crmInfo("Active"), 1)

            'Create Company Address
            If contactCompanyKey > 0 Then
                ' The company address is inserted with a null Entity and the company key, while
                ' the contact address below uses Entity "tUser" and the contact key instead.
                dba.RemoveParameters()
                dba.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                dba.AddParameter("@CompanyKey", SqlDbType.Int, 16, contactCompanyKey)
                dba.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value)
                dba.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(addressKey))
                dba.AddParameter("@AddressName", SqlDbType.VarChar, 200, DBValue(aName))
                dba.AddParameter("@Address1", SqlDbType.VarChar, 100, DBValue(aAddress1))
                dba.AddParameter("@Address2", SqlDbType.VarChar, 100, DBValue(aAddress2))
                dba.AddParameter("@Address3", SqlDbType.VarChar, 100, DBValue(aAddress3))
                dba.AddParameter("@City", SqlDbType.VarChar, 100, DBValue(aCity))
                dba.AddParameter("@State", SqlDbType.VarChar, 50, DBValue(aState))
                dba.AddParameter("@PostalCode", SqlDbType.VarChar, 20, DBValue(aPostalCode))
                dba.AddParameter("@Country", SqlDbType.VarChar, 50, DBValue(aCountry))
                dba.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(addressActive))
                ' sptAddressInsert reports the new address key through this output parameter
                ' rather than through ReturnValue.
                dba.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                dba.ExecNonQuery("sptAddressInsert")

                ' ErrorCount is checked first, and both a failed call and a -1 return produce the
                ' same message; companyAddressKey then stays 0.
                If dba.ErrorCount = 0 Then
                    If dba.ReturnValue < 0 Then
                        If dba.ReturnValue = -1 Then
                            Me.appendError("The address could not be added", "row")
                        End If
                    Else
                        ' A null output value yields 0, and that value is later written to the
                        ' contact's LinkedCompanyAddressKey.
                        companyAddressKey = OverrideNull(dba.GetParameterValue("@oIdentity"), 0)

                        'If this company has no default address, make this new address the default
                        dba.RemoveParameters()
                        ' The WHERE clause only fills an empty default, so a company that already
                        ' has a default address keeps it.
                        dba.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET DefaultAddressKey = " & companyAddressKey & " Where ISNULL(DefaultAddressKey, 0) = 0 AND CompanyKey = " & contactCompanyKey)
                    End If
                Else
                    Me.appendError("The address could not be added", "row")
                End If
            End If

            'Create Contact Address
            If ContactKey > 0 Then
                dba.RemoveParameters()
                dba.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                dba.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBNull.Value)
                ' Entity "tUser" with EntityKey set to the contact ties this address to the
                ' contact record instead of a company.
                dba.AddParameter("@Entity", SqlDbType.VarChar, 50, "tUser")
                dba.AddParameter("@EntityKey", SqlDbType.Int, 16, ContactKey)
                dba.AddParameter("@AddressName", SqlDbType.VarChar, 200, DBValue(aName))
                dba.AddParameter("@Address1", SqlDbType.VarChar, 100, DBValue(aAddress1))
                dba.AddParameter("@Address2", SqlDbType.VarChar, 100, DBValue(aAddress2))
                dba.AddParameter("@Address3", SqlDbType.VarChar, 100, DBValue(aAddress3))
                dba.AddParameter("@City", SqlDbType.VarChar, 100, DBValue(aCity))
                dba.AddParameter("@State", SqlDbType.VarChar, 50, DBValue(aState))
                dba.AddParameter("@PostalCode", SqlDbType.VarChar, 20, DBValue(aPostalCode))
                dba.AddParameter("@Country", SqlDbType.VarChar, 50, DBValue(aCountry))
                dba.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(addressActive))
                dba.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
                dba.ExecNonQuery("sptAddressInsert")

                If dba.ErrorCount = 0 Then
                    If dba.ReturnValue < 0 Then
                        If dba.ReturnValue = -1 Then
                            Me.appendError("The address could not be added", "row")
                        End If
                    Else
                        Dim contactAddressKey As Long = OverrideNull(dba.GetParameterValue("@oIdentity"), 0)

                        ' Both keys are written in one update: for example company address 310 and
                        ' contact address 311 store LinkedCompanyAddressKey 310 and AddressKey 311
                        ' on the contact; when no company address was made,
                        ' LinkedCompanyAddressKey is set to 0.
                        If contactAddressKey > 0 Then
                            dba.RemoveParameters()
                            dba.ExecNonQuery(CommandType.Text, "UPDATE tUser SET LinkedCompanyAddressKey = " & companyAddressKey.ToString & ", AddressKey = " & contactAddressKey.ToString & " WHERE UserKey = " & ContactKey.ToString)
                        End If
                    End If
                Else
                    Me.appendError("The address could not be added", "row")
                End If
            End If

        End If

        'Add Opportunity
        If crmInfo("AddOpportunity") = 1 Then
            ' The opportunity is created even when no company or contact was made, in which case
            ' both contact keys are sent as 0.
            dba.RemoveParameters()
            dba.AddParameter("@LeadKey", 0)
            ' Here CompanyKey is the caller's own company, and ContactCompanyKey holds the client
            ' company.
            dba.AddParameter("@CompanyKey", companyKey)
            dba.AddParameter("@Subject", DBValue(crmInfo("LeadName")))
            dba.AddParameter("@ContactCompanyKey", contactCompanyKey)
            dba.AddParameter("@ContactKey", ContactKey)
            dba.AddParameter("@AccountManagerKey", DBValue(crmInfo("AccountManagerKey"), 0))
            dba.AddParameter("@ProjectTypeKey", DBValue(crmInfo("ProjectTypeKey"), 0))
            dba.AddParameter("@Competitors", DBValue(crmInfo("Competitors")))
            dba.AddParameter("@LeadStatusKey", DBValue(crmInfo("LeadStatusKey"), 0))
            dba.AddParameter("@LeadStageKey", DBValue(crmInfo("LeadStageKey"), 0))
            dba.AddParameter("@LeadOutcomeKey", DBValue(crmInfo("LeadOutcomeKey"), 0))
            dba.AddParameter("@CurrentStatus", DBValue(crmInfo("CurrentStatus")))
            dba.AddParameter("@OutcomeComment", SqlDbType.Text, DBValue(crmInfo("OutcomeComment")))
            dba.AddParameter("@Probability", DBValue(crmInfo("Probability")))
            dba.AddParameter("@SaleAmount", SqlDbType.Money, 16, OverrideNull(crmInfo("SaleAmount"), 0, 2))
            dba.AddParameter("@OutsideCostsGross", 0)
            dba.AddParameter("@MediaGross", 0)
            dba.AddParameterDec("@OutsideCostsPerc", 0)
            dba.AddParameterDec("@MediaPerc", 0)
            ' VALLELOR receives the same SaleAmount value, while outside costs, media and both
            ' percentages are all sent as 0.
            dba.AddParameter("@VALLELOR", SqlDbType.Money, 16, OverrideNull(crmInfo("SaleAmount"), 0, 2))
            dba.AddParameter("@SubAmount", SqlDbType.Money, 16, 0)      '11.018 enh
            dba.AddParameter("@Margin", DBValue(crmInfo("Margin")))
            dba.AddParameter("@Bid", DBValue(crmInfo("Bid")))
            dba.AddParameter("@BidDate", DBValue(crmInfo("BidDate")))
            dba.AddParameter("@StartDate", DBValue(crmInfo("StartDate")))
            dba.AddParameter("@EstCloseDate", DBValue(crmInfo("EstCloseDate")))
            dba.AddParameter("@ActualCloseDate", DBValue(crmInfo("ActualCloseDate")))
            dba.AddParameter("@Comments", SqlDbType.Text, DBValue(crmInfo("Comments")))
            dba.AddParameter("@WWPCurrentLevel", DBValue(crmInfo("WWPCurrentLevel")))
            dba.AddParameter("@WWPNeedSupply", DBValue(crmInfo("WWPNeedSupply")))
            dba.AddParameter("@WWPNeedSupplyComment", SqlDbType.Text, DBValue(crmInfo("WWPNeedSupplyComment")))
            dba.AddParameter("@WWPTimeline", DBValue(crmInfo("WWPTimeline")))
            dba.AddParameter("@WWPTimelineComment", SqlDbType.Text, DBValue(crmInfo("WWPTimelineComment")))
            dba.AddParameter("@WWPDecisionMakers", DBValue(crmInfo("WWPDecisionMakers")))
            dba.AddParameter("@WWPDecisionMakersComment", SqlDbType.Text, DBValue(crmInfo("WWPDecisionMakersComment")))
            dba.AddParameter("@WWPBudget", DBValue(crmInfo("WWPBudget")))
            dba.AddParameter("@WWPBudgetComment", SqlDbType.Text, DBValue(crmInfo("WWPBudgetComment")))
            dba.AddParameter("@UpdatedByKey", userKey)
            dba.AddParameter("@CMFolderKey", DBValue(crmInfo("OpportunityCMFolderKey"), 0))
            dba.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBNull.Value)
            ' Carries the user's GL company when the restriction applies, otherwise 0.
            dba.AddParameter("@GLCompanyKey", DBValue(GLCompanyKey, 0))
            dba.ExecNonQuery("sptLeadUpdate")

            ' As with the contact, only -1 adds an error; on any negative value leadKey stays 0
            ' and the activity gets no lead link.
            If dba.ReturnValue < 0 Then
                If dba.ReturnValue = -1 Then
                    Me.appendError("This opportunity could not be added", "row")
                End If
            Else
                ' The new lead key is returned to the client and also passed to the activity below
                ' as its LeadKey.
                leadKey = dba.ReturnValue
                response.Add("leadKey", leadKey)

                'TT#1742 - log opportunity creation to the audit trail table
                oFunc.LogEvent(userKey, "Opportunity", leadKey, "Created", 0, "Opportunity Subject: " & OverrideBlank(crmInfo("LeadName")) & " was created", oFunc.GetCompanyName(contactCompanyKey))

                'Add who is working on the opportunity (tLeadUser record)
                If ContactKey > 0 Then
                    ' The contact's stored UserRole becomes the role on the lead user record; when
                    ' no row is found the role is an empty string.
                    Dim userRow As DataRow = oFunc.GetUserRow(ContactKey)
                    Dim userRole As String = ""
                    If Not userRow Is Nothing Then userRole = OverrideNull(userRow("UserRole"))
                    dba.RemoveParameters()
                    dba.AddParameter("@LeadKey", leadKey)
                    dba.AddParameter("@UserKey", ContactKey)
                    dba.AddParameter("@Role", userRole)
                    ' The "update" action with the new lead key and the contact adds the contact
                    ' to the people working on the opportunity.
                    dba.AddParameter("@Action", "update")
                    dba.ExecNonQuery("sptLeadUserUpdate")
                End If
            End If
        End If

        'Add Activity
        If crmInfo("AddActivity") = 1 Then
            ' An activity key of 0 asks sptActivityUpdate for a new activity, assigned to and
            ' originated by the logged-in user.
            dba.RemoveParameters()
            dba.AddParameter("@ActivityKey", 0)
            dba.AddParameter("@CompanyKey", companyKey)
            dba.AddParameter("@UserKey", userKey)
            dba.AddParameter("@ParentActivityKey", OverrideNull(crmInfo("ParentActivityKey"), 0))
            dba.AddParameter("@RootActivityKey", OverrideNull(crmInfo("RootActivityKey"), 0))
            dba.AddParameter("@Private", OverrideNull(crmInfo("Private"), 0))
            dba.AddParameter("@Type", DBValue(crmInfo("Type")))
            dba.AddParameter("@Priority", DBValue(crmInfo("Priority")))
            dba.AddParameter("@Subject", DBValue(crmInfo("Subject")))
            dba.AddParameter("@ContactCompanyKey", contactCompanyKey)
            dba.AddParameter("@ContactKey", ContactKey)
            ' UserLeadKey comes straight from the request and is also reused for the email queue
            ' entry below.
            dba.AddParameter("@UserLeadKey", DBValue(crmInfo("UserLeadKey"), 0))
            dba.AddParameter("@LeadKey", leadKey)
            dba.AddParameter("@ProjectKey", DBValue(crmInfo("ProjectKey"), 0))
            dba.AddParameter("@TaskKey", DBValue(crmInfo("TaskKey"), 0))
            dba.AddParameter("@CMFolderKey", DBValue(crmInfo("ActivityCMFolderKey"), 0))
            dba.AddParameter("@StandardActivityKey", DBValue(crmInfo("StandardActivityKey"), 0))
            dba.AddParameter("@ActivityTypeKey", DBValue(crmInfo("ActivityTypeKey"), 0))
            dba.AddParameter("@AssignedUserKey", userKey)
            dba.AddParameter("@OriginatorUserKey", userKey)
            dba.AddParameter("@VisibleToClient", DBValue(crmInfo("VisibleToClient"), 0))
            ' A missing outcome defaults to 1, while missing reminder minutes and completed flags
            ' default to 0.
            dba.AddParameter("@Outcome", OverrideNull(crmInfo("Outcome"), 1))
            dba.AddParameter("@ActivityDate", DBValue(crmInfo("ActivityDate")))
            dba.AddParameter("@StartTime", DBValue(crmInfo("StartTime")))
            dba.AddParameter("@EndTime", DBValue(crmInfo("EndTime")))
            dba.AddParameter("@ReminderMinutes", OverrideNull(crmInfo("ReminderMinutes"), 0))
            dba.AddParameter("@Completed", OverrideNull(crmInfo("Completed"), 0))
            dba.AddParameter("@DateCompleted", DBValue(crmInfo("DateCompleted")))
            dba.AddParameter("@Notes", DBValue(crmInfo("Notes")))
            dba.AddParameter("@ActivityEntity", "Activity")
            dba.AddParameter("@GLCompanyKey", DBValue(GLCompanyKey, 0))
            dba.ExecNonQuery("sptActivityUpdate")

            ' Only -1 adds an error; on any negative value no links, email queue entry or
            ' notification are created.
            If dba.ReturnValue < 0 Then
                If dba.ReturnValue = -1 Then
                    Me.appendError("This activity could not be added", "row")
                End If
            Else
                ' The activity key is returned and then used to link the activity to each record
                ' created or linked in this call.
                Dim activityKey As Long = dba.ReturnValue
                response.Add("activityKey", activityKey)
                oFunc.LogEvent(userKey, "Activity", activityKey, "Activity Added", 0, "Activity: " & OverrideBlank(crmInfo("Subject")) & " was added")

                'Add company activity link reference
                If contactCompanyKey > 0 Then
                    ' Each link is added only for a positive key, so an activity with a company
                    ' and contact but no opportunity gets two links, and one with all three gets
                    ' three.
                    addActivityLink(activityKey, "tCompany", contactCompanyKey)
                End If

                'Add contact activity link reference
                If ContactKey > 0 Then
                    addActivityLink(activityKey, "tUser", ContactKey)
                End If

                'Add lead reference
                If leadKey > 0 Then
                    addActivityLink(activityKey, "tLead", leadKey)
                End If

                'Add Activity to Email sync queue
                If crmInfo("AddToEmail") = 1 Then
                    ' Queues the activity for email sync using the contact as the user, so with no
                    ' contact the queue entry carries a user key of 0.
                    dba.RemoveParameters()
                    dba.AddParameter("@ActivityKey", activityKey)
                    dba.AddParameter("@UserKey", ContactKey)
                    dba.AddParameter("@UserLeadKey", DBValue(crmInfo("UserLeadKey"), 0))
                    dba.AddParameter("@Action", "insert")
                    dba.ExecNonQuery("sptActivityEmailUpdate")

                    '------------------------------------------------------------------------------------
                    'send email notification
                    '------------------------------------------------------------------------------------
                    Dim oActivity As New Activity
                    ' An empty table reference is passed to the internal notification method
                    ' together with the new activity and the logged-in user.
                    Dim tempdt As DataTable = Nothing
                    oActivity.sendEmailNotificationInternal(activityKey, userKey, tempdt)
                    '------------------------------------------------------------------------------------
                End If
            End If
        End If

        ' Called on every path that reaches the end, including when earlier steps appended errors,
        ' before the response is returned.
        setEndTime()
        Return response

    End Function

#End Region

End Class
End Namespace
