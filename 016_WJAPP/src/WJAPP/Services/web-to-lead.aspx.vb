' Takes a posted web form and creates or updates a sales lead under the company of the user named
' by the posted UserID. Page_Load checks that user and its addLeads right, then calls
' validateLead, which turns posted names into keys held in fields. addLead then saves the lead,
' and the lead's custom fields, addresses and marketing lists follow. An optional activity, with a
' notification email, is added last. Any failure stops the request through sendError with a
' negative code, and success writes "1" in API mode or redirects to SuccessReturnURL.
Imports GALTEVIO.Framework
Imports WJAPI
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Services

''' <summary>
''' Page that carries out a single web-to-lead submission per request; every field below is filled
''' during that request and read by later steps of the same Page_Load.
''' </summary>
Public Class web_to_lead
    Inherits WebToLeadPage
    ''' <summary>
    ''' Target of every non-API error redirect; sendError appends the error code to it, so it must
    ''' be set before any sendError call in non-API mode.
    ''' </summary>
    Dim errorReturnURL As String = ""
    Dim successReturnURL As String = ""
    ''' <summary>
    ''' The posted form, assigned first in Page_Load; every helper reads its inputs from here
    ''' instead of taking parameters.
    ''' </summary>
    Private parms As Specialized.NameValueCollection
    ''' <summary>
    ''' Lookup keys from sourceKey through activityReminderMinutes are filled by validateLead and
    ''' validateActivity and consumed by addLead and addActivity; a value left at 0 means the
    ''' matching form field was blank or, for user IDs, not found.
    ''' </summary>
    Private sourceKey As Long
    Private companyTypeKey As Long
    Private oppProjectTypeKey As Long
    Private contactMethod As Int16
    Private ownerKey As Long
    Private leadFolderKey As Long
    Private activityPriority As String = ""
    Private activityFolderKey As Long
    Private activityOriginatorKey As Long
    Private activityTypeKey As Long
    Private activityAssignedUserKey As Long
    Private activityReminderMinutes As Int16
    ''' <summary>
    ''' Read from the posted MatchOnEmail in Page_Load; when on, addLead reuses an existing lead
    ''' with the same email instead of passing key 0.
    ''' </summary>
    Private matchOnEmail As Boolean = True
    ''' <summary>
    ''' Chooses the reply style: plain text codes in the response body when True, browser redirects
    ''' when False.
    ''' </summary>
    Private asAPI As Boolean = False
    ''' <summary>
    ''' Set only for users restricted to a GL company, and sent with both the lead and the activity;
    ''' otherwise it stays 0.
    ''' </summary>
    Private defaultGLCompanyKey As Long

    ''' <summary>
    ''' Runs the whole submission in a fixed order. validateLead must precede addLead because it
    ''' fills the keys addLead sends, and validateActivity must follow validateLead because it falls
    ''' back to ownerKey. Each sendError call ends the response, so the code after a failed check
    ''' never runs and needs no Else branch.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        parms = Request.Form

        ' A useAsAPI value of 1 switches every later result to plain text output.
        If u.OverrideBlank(parms("useAsAPI"), 0, "") = 1 Then asAPI = True

        ' Return URLs are only needed for redirects, so API callers may omit them.
        If Not asAPI Then
            ' The error URL is checked first because sendError itself redirects to it.
            errorReturnURL = u.OverrideBlank(parms("ErrorReturnURL"))
            If errorReturnURL.Length = 0 Then
                ' sendError cannot be used yet, since there is no error URL to redirect to, so a
                ' plain message is written and the request ends.
                Response.Write("No ErrorReturnURL specified")
                Response.End()
            End If

            successReturnURL = u.OverrideBlank(parms("SuccessReturnURL"))
            If successReturnURL.Length = 0 Then sendError(-1) 'Error 1 is for a blank return URL
        End If

        Dim userID As String = u.OverrideBlank(Request.Form("UserID"))
        If userID.Length = 0 Then sendError(-2) 'Error 2 is for a blank UserID

        ' getBool yields 1 only for YES in any letter case, so MatchOnEmail is on only in that
        ' case.
        matchOnEmail = CBool(getBool(u.OverrideBlank(Request.Form("MatchOnEmail"), "YES")))

        ' Validate the userID and then get the UserKey for the user in question
        d.RemoveParameters()
        d.AddParameter("@UserID", userID)
        Dim row As DataRow
        row = d.ExecuteDataRow("sptUserGetByID")
        Dim userKey As Long
        ' An unknown UserID and a row whose UserKey is 0 both give code -3.
        If Not d.Populated Then
            sendError(-3) 'error 3 is for an invalid UserID  
        Else
            userKey = u.OverrideNull(row("UserKey"), 0)
            If userKey = 0 Then
                sendError(-3)
            Else
                ' Load the user associated with the UserID
                s.Load("user", userKey)
            End If
        End If

        ' Now make sure this user has permission to add a lead
        If Not s.Right("addLeads") Then
            sendError(-4) 'Error 4 is for a user with a lack of add rights.
        End If

        ' For users limited to one GL company, that company's key is read from the user's row so
        ' new records are tagged with it.
        If s.UserKey > 0 And s.RestrictToGLCompany Then
            Dim f As New GALTEVIO.Framework.Functions
            Dim userRow As DataRow = f.GetUserRow(s.UserKey)
            If d.Populated Then
                defaultGLCompanyKey = u.OverrideNull(userRow("GLCompanyKey"), 0)
            End If
        End If
        ' Now, validate the lead fields
        Dim errorCode As Int16 = validateLead()
        If errorCode < 0 Then sendError(errorCode)
        ' Now pass all validated parameters to the INSERT/UPDATE stored procedure
        Dim userLeadKey As Long = addLead()
        ' addLead returns -14 when it catches an exception, and any other zero or negative result
        ' is passed on unchanged as the error code.
        If userLeadKey <= 0 Then sendError(CShort(userLeadKey))
        ' Add the addresses
        If Not addAddresses(userLeadKey) Then
            sendError(-15) ' Error 15 is for an uncaught SQL Error while adding addresses
        End If
        ' Add to any marketing groups
        addMarketingLists(userLeadKey)
        ' Add activity
        If getBool(parms("AddActivity")) = 1 Then
            ' First, see if this activity request is legit
            errorCode = validateActivity()
            If errorCode < 0 Then sendError(errorCode)
            ' Any activity key of 0 or less, including the -1 that addActivity returns on an
            ' exception, is reported as -21.
            Dim activityKey As Long = addActivity(userLeadKey)
            If activityKey <= 0 Then
                sendError(-21) ' Uncaught SQL Error while adding activity
            Else
                'Check for email
                Dim emailTo As String = u.OverrideBlank(Request.Form("EmailTo"))
                ' EmailTo is optional; the email is sent only when it is present and valid, and an
                ' invalid address gives -22.
                If emailTo.Length > 0 Then
                    If Not u.ValidateEMail(emailTo) Then
                        sendError(-22) ' Invalid email address for sending the activity
                    Else
                        sendEmailTo(emailTo, activityKey, userLeadKey)
                    End If
                End If

            End If
        End If

        ' Reached only when no sendError call ran, because each one ends the response.
        If asAPI Then
            Response.Write("1")
        Else
            Response.Redirect(successReturnURL)
        End If

    End Sub
    ''' <summary>
    ''' Saves the lead through sptUserLeadUpdate and returns the new or matched UserLeadKey taken
    ''' from the procedure's return value. Posted text fields pass straight through, and lookups
    ''' resolved earlier by validateLead come from the fields. Any exception, including one raised
    ''' inside updateCustomFields, is logged and turned into -14.
    ''' </summary>
    Private Function addLead() As Long
        Try
            Dim leadKey As Long = 0

            ' An existing lead is looked up only when matching is on and an Email was posted; the
            ' search is limited to the current company.
            If matchOnEmail And u.OverrideBlank(parms("Email")).Length > 0 Then
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "Select UserLeadKey from tUserLead (nolock) Where CompanyKey = " & s.CompanyKey & " and Email = " & u.SQLValueSafe(parms("Email"), True))
                ' When several leads share the email, the first row returned is used; with no
                ' match leadKey stays 0.
                If d.Populated Then leadKey = dv(0).Item("UserLeadKey")
            End If

            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", leadKey)
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@FirstName", u.DBValue(parms("FirstName")))
            d.AddParameter("@MiddleName", u.DBValue(parms("MiddleName")))
            d.AddParameter("@LastName", u.DBValue(parms("LastName")))
            Dim salutation As String = u.OverrideBlank(parms("Salutation"))
            ' Only these six exact, case-sensitive strings are stored; for example "mr." or "Mr"
            ' without the period sends DBNull.
            If salutation = "Mr." Or salutation = "Mrs." Or salutation = "Miss" Or salutation = "Ms." Or salutation = "Dr." Or salutation = "Prof." Then
                d.AddParameter("@Salutation", u.DBValue(parms("Salutation")))
            Else
                d.AddParameter("@Salutation", DBNull.Value)
            End If
            d.AddParameter("@Phone1", u.DBValue(parms("Phone1")))
            d.AddParameter("@Phone2", u.DBValue(parms("Phone2")))
            d.AddParameter("@Cell", u.DBValue(parms("Cell")))
            d.AddParameter("@Fax", u.DBValue(parms("Fax")))
            d.AddParameter("@Pager", u.DBValue(parms("Pager")))
            d.AddParameter("@Title", u.DBValue(parms("Title")))
            d.AddParameter("@Email", u.DBValue(parms("Email")))
            d.AddParameter("@CompanyName", u.DBValue(parms("CompanyName")))
            d.AddParameter("@CompanyPhone", u.DBValue(parms("CompanyPhone")))
            d.AddParameter("@CompanyFax", u.DBValue(parms("CompanyFax")))
            d.AddParameter("@CompanyWebsite", u.DBValue(parms("CompanyWebsite")))
            d.AddParameter("@CompanySourceKey", u.DBValue(sourceKey))
            d.AddParameter("@CompanyTypeKey", u.DBValue(companyTypeKey))
            d.AddParameter("@OppSubject", u.DBValue(parms("OppSubject")))
            d.AddParameter("@OppAmount", u.OverrideBlank(parms("OppAmount"), 0.0, "", CShort(2)))
            d.AddParameter("@OppProjectTypeKey", u.DBValue(oppProjectTypeKey))
            d.AddParameter("@OppDescription", u.OverrideBlank(parms("OppDescription")))
            d.AddParameter("@ContactMethod", contactMethod)
            ' Each Do-Not flag becomes 1 only when its posted value is YES in any letter case;
            ' anything else, including a blank, gives 0.
            d.AddParameter("@DoNotCall", getBool(u.OverrideBlank(parms("DoNotCall"))))
            d.AddParameter("@DoNotEmail", getBool(u.OverrideBlank(parms("DoNotEmail"))))
            d.AddParameter("@DoNotMail", getBool(u.OverrideBlank(parms("DoNotMail"))))
            d.AddParameter("@DoNotFax", getBool(u.OverrideBlank(parms("DoNotFax"))))
            d.AddParameter("@Active", getBool(u.OverrideBlank(parms("Active"), "YES")))
            d.AddParameter("@UserCustomFieldKey", DBNull.Value)
            d.AddParameter("@CompanyCustomFieldKey", DBNull.Value)
            d.AddParameter("@UserKey", s.UserKey)
            d.AddParameter("@TimeZoneIndex", s.TimeZoneIndex)
            d.AddParameter("@OwnerKey", u.DBValue(ownerKey))
            d.AddParameter("@CMFolderKey", u.DBValue(leadFolderKey))
            d.AddParameter("@Department", u.DBValue(parms("Department")))
            d.AddParameter("@UserRole", u.DBValue(parms("UserRole")))
            d.AddParameter("@Assistant", u.DBValue(parms("Assistant")))
            d.AddParameter("@AssistantPhone", u.DBValue(parms("AssistantPhone")))
            d.AddParameter("@AssistantEmail", u.DBValue(parms("AssistantEmail")))
            d.AddParameter("@Birthday", System.Data.SqlDbType.DateTime, u.DBDateValue(parms("Birthday"), False))
            d.AddParameter("@SpouseName", u.DBValue(parms("SpouseName")))
            d.AddParameter("@Children", u.DBValue(parms("Children")))
            d.AddParameter("@Anniversary", System.Data.SqlDbType.DateTime, u.DBDateValue(parms("Anniversary"), False))
            d.AddParameter("@Hobbies", u.DBValue(parms("Hobbies")))
            d.AddParameter("@Comments", System.Data.SqlDbType.Text, u.DBValue(parms("Comments")))
            d.AddParameter("@GLCompanyKey", u.DBValue(defaultGLCompanyKey, 0))
            d.ExecNonQuery("sptUserLeadUpdate")
            ' This return value is the lead key used for custom fields, addresses, lists and the
            ' activity.
            Dim userLeadKey As Long = d.ReturnValue

            updateCustomFields(userLeadKey)

            addLead = userLeadKey

        Catch ex As Exception
            LogError(ex.Message)
            addLead = -14 'Error 14 is for SQL error with lead insert/update
        End Try
    End Function
    ''' <summary>
    ''' Saves up to three custom field sets for the lead, one each for Contact, Company and Lead.
    ''' The same object is reused, and each pass first resets the field set key and the form prefix
    ''' before reading. A set is created only when form fields with its prefix carry values. The new
    ''' set's key is then written into the matching column of tUserLead.
    ''' </summary>
    Private Sub updateCustomFields(ByVal key As Long)
        Dim cf As New WebToLeadCustomFields
        cf.Session = s

        ' GetFieldSetKey, Prefix and GetData must run in this order before formHasValues, because
        ' the check depends on the loaded set and the prefix.
        cf.GetFieldSetKey("Contact", s.CompanyKey)  'Contacts
        cf.Prefix = "CF_Contact_"
        cf.GetData()
        If cf.formHasValues Then
            cf.CreateNew()
            cf.ReadFromForm()
            ' The form values go in as validated without further checks before UpdateDatabase
            ' runs.
            cf.Validated = True
            cf.UpdateDatabase()
            Dim userCustomFieldKey As Long = cf.ObjectFieldSetKey
            d.RemoveParameters()
            ' Links the saved Contact set to the lead through UserCustomFieldKey.
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set UserCustomFieldKey = " & userCustomFieldKey & " Where UserLeadKey = " & key, True)
        End If

        cf.GetFieldSetKey("Company", s.CompanyKey)  'Companies
        cf.Prefix = "CF_Company_"
        cf.GetData()
        If cf.formHasValues Then
            cf.CreateNew()
            cf.ReadFromForm()
            cf.Validated = True
            cf.UpdateDatabase()
            Dim companyCustomFieldKey As Long = cf.ObjectFieldSetKey
            d.RemoveParameters()
            ' The Company set is stored in CompanyCustomFieldKey.
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CompanyCustomFieldKey = " & companyCustomFieldKey & " Where UserLeadKey = " & key, True)
        End If

        cf.GetFieldSetKey("Lead", s.CompanyKey)  'Leads/Opportunities
        cf.Prefix = "CF_Opportunity_"
        cf.GetData()
        If cf.formHasValues Then
            cf.CreateNew()
            cf.ReadFromForm()
            cf.Validated = True
            cf.UpdateDatabase()
            Dim oppCustomFieldKey As Long = cf.ObjectFieldSetKey
            d.RemoveParameters()
            ' The Lead set, read from CF_Opportunity_ fields, is stored in OppCustomFieldKey.
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set OppCustomFieldKey = " & oppCustomFieldKey & " Where UserLeadKey = " & key, True)
        End If

    End Sub
    ''' <summary>
    ''' Checks the lead fields and resolves names to keys for the current company, storing them in
    ''' the fields. It returns the first failing negative code. When every check passes it reaches
    ''' End Function without a Return and so yields 0, the default value for Int16. Each check runs
    ''' only when its form field is non-blank.
    ''' </summary>
    Private Function validateLead() As Int16
        ' Here we will check to see that IDs are valid, data types are valid, etc
        If u.OverrideBlank(parms("Email")).Length > 0 Then
            If Not u.ValidateEMail(parms("Email")) Then
                Return -5 'Error 5 is for invalid email addresses
            End If
        End If

        If u.OverrideBlank(parms("AssistantEmail")).Length > 0 Then
            If Not u.ValidateEMail(parms("AssistantEmail"), "") Then
                Return -6 'Error 6 is for an assistant with an invalid email
            End If
        End If

        ' A posted source name must exist for this company, or the result is -7; the found
        ' SourceKey is kept for addLead.
        If u.OverrideBlank(parms("LeadSource")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@SourceName", parms("LeadSource"))
            row = d.ExecuteDataRow("sptSourceGetByName")
            If Not d.Populated Then
                Return -7 'Error 7 indicates an invalid source
            Else
                sourceKey = u.OverrideNull(row("SourceKey"), 0)
            End If
        End If

        If u.OverrideBlank(parms("CompanyType")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@CompanyTypeName", parms("CompanyType"))
            row = d.ExecuteDataRow("sptCompanyTypeGetByName")
            If Not d.Populated Then
                Return -8 'Error 8 indicates an invalid company type
            Else
                companyTypeKey = u.OverrideNull(row("CompanyTypeKey"), 0)
            End If
        End If

        ' OppAmount is checked only for being numeric here; addLead converts it when it builds the
        ' parameter.
        If u.OverrideBlank(parms("OppAmount")).Length > 0 Then
            If Not IsNumeric(parms("OppAmount")) Then
                Return -9 'Error 9 indicates an invalid project amount
            End If
        End If

        If u.OverrideBlank(parms("OppProjectType")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@ProjectTypeName", parms("OppProjectType"))
            row = d.ExecuteDataRow("sptProjectTypeGetByName")
            If Not d.Populated Then
                Return -10 'Error 10 indicates an invalid project type
            Else
                oppProjectTypeKey = u.OverrideNull(row("ProjectTypeKey"), 0)
            End If
        End If

        ' Now convert the contact method
        If u.OverrideBlank(parms("ContactMethod")).Length > 0 Then
            ' The match ignores case, so "Email" gives 3. Any other value leaves contactMethod at
            ' 0 without raising an error.
            Select Case parms("ContactMethod").ToUpper()
                Case "PHONE"
                    contactMethod = 1
                Case "FAX"
                    contactMethod = 2
                Case "EMAIL"
                    contactMethod = 3
                Case "MAIL"
                    contactMethod = 4
            End Select
        End If

        ' Determine who owns the lead
        If u.OverrideBlank(parms("LeadOwnerID")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@UserID", parms("LeadOwnerID"))
            row = d.ExecuteDataRow("sptUserGetByID")
            If d.Populated Then
                ownerKey = u.OverrideNull(row("UserKey"), 0)
            End If
        End If
        ' ownerKey is never 0 after this line, and validateActivity relies on it as a fallback.
        If ownerKey = 0 Then ownerKey = s.UserKey

        ' Determine the folder
        If u.OverrideBlank(parms("LeadFolderName")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            ' The folder is looked up by name for the whole company, with UserKey 0, and limited
            ' to lead folders.
            d.AddParameter("@UserKey", 0)
            d.AddParameter("@Entity", "tUserLead")
            d.AddParameter("@FolderName", parms("LeadFolderName"))
            row = d.ExecuteDataRow("sptCMFolderGetByName")
            If Not d.Populated Then
                Return -11 'Error 11 means we couldn't find the folder.
            End If
            leadFolderKey = u.OverrideNull(row("CMFolderKey"), 0)

            ' Now, check the user's rights to add to this folder
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", leadFolderKey)
            ' Add rights are checked for the lead's owner, not for the submitting user; a missing
            ' rights row and CanAdd 0 both give -16.
            d.AddParameter("@UserKey", ownerKey)
            row = d.ExecuteDataRow("sptCMFolderSecurityGetUserRights")
            If Not d.Populated Then
                Return -16
            End If
            If u.OverrideNull(row("CanAdd"), 0) = 0 Then
                Return -16
            End If
        End If

        ' Now, validate the supporting dates
        If u.OverrideBlank(parms("Birthday")).Length > 0 Then
            If Not u.ValidateDate(parms("Birthday")) Then
                Return -12 'Error 12 is for an invalid birthday
            End If
        End If
        If u.OverrideBlank(parms("Anniversary")).Length > 0 Then
            If Not u.ValidateDate(parms("Anniversary")) Then
                Return -13 'Error 13 is for an invalid anniversary
            End If
        End If


    End Function
    ''' <summary>
    ''' Turns a posted flag into 1 or 0. The comparison ignores case, so "yes" and "YES" give 1,
    ''' while "Y", "true" and blank give 0.
    ''' </summary>
    Private Function getBool(ByVal value As String) As Int16
        value = u.OverrideBlank(value)
        If value.ToUpper = "YES" Then getBool = 1 Else getBool = 0
    End Function
    ''' <summary>
    ''' Saves up to three addresses, Business, Home and Other, from form fields named by slot, for
    ''' example HomeCity or OtherPostalCode. Each slot that hasAddress accepts gets a new address
    ''' record, and the three keys are then written to the lead in a single call. An exception
    ''' returns False, which Page_Load reports as -15.
    ''' </summary>
    Private Function addAddresses(leadKey As Long) As Boolean
        ' Add the three addresses
        Try
            Dim aryAddressNames(2) As String
            aryAddressNames(0) = "Business"
            aryAddressNames(1) = "Home"
            aryAddressNames(2) = "Other"
            ' A slot that is skipped keeps key 0; index 0 maps to @AddressKey, 1 to
            ' @HomeAddressKey and 2 to @OtherAddressKey.
            Dim aryKeys(2) As Long
            For i As Integer = 0 To 2
                ' A Fluorine ASObject serves as a name-keyed bag of address fields that is passed
                ' to insertAddress.
                Dim address As Object = New ASObject
                address("AddressName") = aryAddressNames(i)
                address("Address1") = u.OverrideBlank(parms(aryAddressNames(i) & "Address1"))
                address("Address2") = u.OverrideBlank(parms(aryAddressNames(i) & "Address2"))
                address("Address3") = u.OverrideBlank(parms(aryAddressNames(i) & "Address3"))
                address("City") = u.OverrideBlank(parms(aryAddressNames(i) & "City"))
                address("State") = u.OverrideBlank(parms(aryAddressNames(i) & "State"))
                address("PostalCode") = u.OverrideBlank(parms(aryAddressNames(i) & "PostalCode"))
                address("Country") = u.OverrideBlank(parms(aryAddressNames(i) & "Country"))
                If hasAddress(address) Then
                    aryKeys(i) = insertAddress(s.CompanyKey, 0, "tUserLead", leadKey, address)
                End If
            Next
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", leadKey)
            d.AddParameter("@AddressKey", u.DBValue(aryKeys(0), 0))
            d.AddParameter("@HomeAddressKey", u.DBValue(aryKeys(1), 0))
            d.AddParameter("@OtherAddressKey", u.DBValue(aryKeys(2), 0))
            d.ExecNonQuery("sptUserLeadUpdateAddress")
            addAddresses = True
        Catch ex As Exception
            addAddresses = False
        End Try
    End Function
    ''' <summary>
    ''' Adds the lead to each list named in the semicolon-separated MarketingGroups field, for
    ''' example "News;Events" gives two calls. A blank field adds nothing, and no code is reported
    ''' back to the caller.
    ''' </summary>
    Private Sub addMarketingLists(leadKey As Long)
        Dim stringMarketingGroups As String = u.OverrideBlank(parms("MarketingGroups"))
        If stringMarketingGroups.Length = 0 Then Exit Sub
        Dim aryMarketingGroups As Array = stringMarketingGroups.Split(";"c)
        For i As Integer = 0 To aryMarketingGroups.Length - 1
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", leadKey)
            ' Each name is cut to its first 500 characters; empty entries, such as the one after a
            ' trailing semicolon, are still sent.
            d.AddParameter("@ListName", Left(aryMarketingGroups(i), 500))
            d.ExecNonQuery("sptLeadAddListFromWeb")
        Next
    End Sub
    ''' <summary>
    ''' Creates the activity through sptActivityUpdate using the values prepared by
    ''' validateActivity. It then links the activity to the lead and records it as the lead's last
    ''' or next activity. It returns the new key, or -1 after logging an exception.
    ''' </summary>
    Private Function addActivity(leadKey As Long) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@ActivityKey", 0)
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@UserKey", s.UserKey)
            d.AddParameter("@ParentActivityKey", 0)
            d.AddParameter("@RootActivityKey", 0)
            d.AddParameter("@Private", getBool(u.OverrideBlank(parms("ActivityPrivate"))))
            d.AddParameter("@Type", DBNull.Value)
            d.AddParameter("@Priority", activityPriority)
            d.AddParameter("@Subject", u.DBValue(parms("ActivitySubject")))
            d.AddParameter("@ContactCompanyKey", DBNull.Value)
            d.AddParameter("@ContactKey", DBNull.Value)
            d.AddParameter("@UserLeadKey", leadKey)
            d.AddParameter("@LeadKey", DBNull.Value)
            d.AddParameter("@ProjectKey", DBNull.Value)
            d.AddParameter("@TaskKey", DBNull.Value)
            d.AddParameter("@CMFolderKey", u.DBValue(activityFolderKey))
            d.AddParameter("@StandardActivityKey", DBNull.Value)
            d.AddParameter("@ActivityTypeKey", u.DBValue(activityTypeKey))
            ' Both user keys were filled by validateActivity and fall back to the lead owner when
            ' not supplied.
            d.AddParameter("@AssignedUserKey", activityAssignedUserKey)
            d.AddParameter("@OriginatorUserKey", activityOriginatorKey)
            d.AddParameter("@VisibleToClient", 0)
            d.AddParameter("@Outcome", 1)
            ' The activity date is today's local date, sent as month/day/year text without zero
            ' padding.
            d.AddParameter("@ActivityDate", SqlDbType.SmallDateTime, Today.Month.ToString & "/" & Today.Day.ToString() & "/" & Today.Year)
            d.AddParameter("@StartTime", DBNull.Value)
            d.AddParameter("@EndTime", DBNull.Value)
            d.AddParameter("@ReminderMinutes", activityReminderMinutes)
            d.AddParameter("@Completed", getBool(u.OverrideBlank(parms("ActivityCompleted"))))
            d.AddParameter("@DateCompleted", DBNull.Value)
            d.AddParameter("@Notes", u.DBValue(parms("ActivityNotes")))
            d.AddParameter("@ActivityEntity", "Activity")
            d.AddParameter("@GLCompanyKey", u.DBValue(defaultGLCompanyKey, 0))
            d.ExecNonQuery("sptActivityUpdate")
            Dim key As Long = d.ReturnValue
            d.RemoveParameters()
            d.AddParameter("@ActivityKey", key)
            d.AddParameter("@Entity", "tUserLead")
            d.AddParameter("@EntityKey", leadKey)
            d.AddParameter("@Action", "insert")
            d.ExecNonQuery("sptActivityLinkUpdate")

            d.RemoveParameters()
            ' A completed activity becomes the lead's LastActivityKey, and an open one becomes its
            ' NextActivityKey.
            If getBool(u.OverrideBlank(parms("ActivityCompleted"))) = 1 Then
                d.ExecNonQuery(CommandType.Text, "Update tUserLead Set LastActivityKey = " & key & " Where UserLeadKey = " & leadKey, True)
            Else
                d.ExecNonQuery(CommandType.Text, "Update tUserLead Set NextActivityKey = " & key & " Where UserLeadKey = " & leadKey, True)
            End If


            Return key
        Catch ex As Exception
            LogError(ex.Message)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Builds a single-row recipient table with the posted address and the current user's name,
    ''' login flag and time zone, in the column order that Rows.Add fills. It passes the table to
    ''' sendActivityEmail and then records the sent email against the activity, user and lead.
    ''' </summary>
    Private Sub sendEmailTo(emailTo As String, activityKey As Long, userLeadKey As Long)
        Dim dt As New DataTable
        dt.Columns.Add("Email", GetType(System.String))
        dt.Columns.Add("UserName", GetType(System.String))
        dt.Columns.Add("ClientVendorLogin", GetType(System.Int32))
        dt.Columns.Add("TimeZoneIndex", GetType(System.Int32))
        dt.Rows.Add(emailTo, s.UserName, s.ClientVendorLogin, s.TimeZoneIndex)
        sendActivityEmail(activityKey, "Web to Lead Activity Created", dt)
        d.RemoveParameters()
        d.AddParameter("@ActivityKey", activityKey)
        d.AddParameter("@UserKey", s.UserKey)
        d.AddParameter("@UserLeadKey", userLeadKey)
        d.AddParameter("@Action", "insert")
        d.ExecNonQuery("sptActivityEmailUpdate")
    End Sub
    ''' <summary>
    ''' Prepares the activity fields and returns the first failing code from -17 to -20, or 0 by
    ''' default when every check passes. It needs ownerKey from validateLead for its user fallbacks.
    ''' </summary>
    Private Function validateActivity() As Int16
        If u.OverrideBlank(parms("ActivityPriority")).Length > 0 Then
            ' HIGH, MEDIUM and LOW map to the stored labels in any letter case; any other value,
            ' or a blank, ends up as "2-Medium" on the next check.
            Select Case parms("ActivityPriority").ToUpper
                Case "HIGH"
                    activityPriority = "1-High"
                Case "MEDIUM"
                    activityPriority = "2-Medium"
                Case "LOW"
                    activityPriority = "3-Low"
            End Select

        End If
        If activityPriority.Length = 0 Then activityPriority = "2-Medium"

        If u.OverrideBlank(parms("ActivityOriginatorID")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@UserID", parms("ActivityOriginatorID"))
            row = d.ExecuteDataRow("sptUserGetByID")
            If d.Populated Then
                activityOriginatorKey = u.OverrideNull(row("UserKey"), 0)
            End If
        End If
        ' An unknown or missing originator falls back to the lead owner.
        If activityOriginatorKey = 0 Then activityOriginatorKey = ownerKey


        ' Determine the folder
        If u.OverrideBlank(parms("ActivityFolderName")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@UserKey", 0)
            d.AddParameter("@Entity", "tActivity")
            d.AddParameter("@FolderName", parms("ActivityFolderName"))
            row = d.ExecuteDataRow("sptCMFolderGetByName")
            If Not d.Populated Then
                Return -17 'Activity Error 17 means we couldn't find the folder.
            End If
            activityFolderKey = u.OverrideNull(row("CMFolderKey"), 0)


            ' Now, check the user's rights to add to this folder
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", activityFolderKey)
            ' Folder add rights are checked for the originator; a missing rights row and CanAdd 0
            ' both give -18.
            d.AddParameter("@UserKey", activityOriginatorKey)
            row = d.ExecuteDataRow("sptCMFolderSecurityGetUserRights")
            If Not d.Populated Then
                Return -18
            End If
            If u.OverrideNull(row("CanAdd"), 0) = 0 Then
                Return -18
            End If
        End If

        If u.OverrideBlank(parms("ActivityType")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@TypeName", parms("ActivityType"))
            row = d.ExecuteDataRow("sptActivityTypeGetByName")
            If Not d.Populated Then
                Return -19 'Error 19 indicates an invalid activity type
            Else
                activityTypeKey = u.OverrideNull(row("ActivityTypeKey"), 0)
            End If
        End If

        If u.OverrideBlank(parms("ActivityAssignedToID")).Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@UserID", parms("ActivityAssignedToID"))
            row = d.ExecuteDataRow("sptUserGetByID")
            If d.Populated Then
                activityAssignedUserKey = u.OverrideNull(row("UserKey"), 0)
            End If
        End If
        ' An unknown or missing assignee also falls back to the lead owner.
        If activityAssignedUserKey = 0 Then activityAssignedUserKey = ownerKey

        If u.OverrideBlank(parms("ActivityReminderMinutes")).Length > 0 Then
            If Not IsNumeric(parms("ActivityReminderMinutes")) Then
                Return -20 'Error -20 for invalid activity reminder value
            Else
                ' Only numeric text reaches this line; a value too large for Int16 would fail on
                ' the conversion.
                activityReminderMinutes = u.OverrideBlank(parms("ActivityReminderMinutes"), 0)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reports a failure and ends the request, so callers never continue after it. For code -5, API
    ''' mode writes "-5", and otherwise the browser goes to the error URL with "?ErrorCode=-5"
    ''' appended.
    ''' </summary>
    Private Sub sendError(ByVal code As Int16)
        If asAPI Then
            Response.Write(code.ToString)
        Else
            Response.Redirect(errorReturnURL & "?ErrorCode=" & CStr(code))
        End If
        ' Response.End stops the rest of Page_Load from running after an error.
        Response.End()
    End Sub
End Class
End Namespace
