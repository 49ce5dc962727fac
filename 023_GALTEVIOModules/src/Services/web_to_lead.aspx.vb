' Turns a posted web form into a sales lead, optionally with a follow-up activity and a
' notification email. Page_Load authenticates the poster by the UserID field and checks the
' addLeads right, then runs validateLead, addLead, addAddresses and addMarketingLists, and, when
' AddActivity is YES, validateActivity, addActivity and sendEmailTo. The validate methods resolve
' form names into keys held in class fields that the add methods read later, so each validate call
' must run before its add call. Failures go through sendError, which reports a negative code as
' plain text or as a redirect and ends the response.
Imports System.Collections.Specialized
Imports GALTEVIO.Modules.sales

Namespace Services
Partial Class web_to_lead
 Inherits Framework.Page
' File:       web_to_lead.aspx.vb

#Region " Code "

#Region " Class Level Declarations "

 ''' <summary>
 ''' Caller-supplied redirect targets, used only when the request is not in API mode.
 ''' </summary>
 Private errorReturnURL As String = ""
 Private successReturnURL As String = ""
 ''' <summary>
 ''' All form input is read from this collection, so only posted body fields count; query-string
 ''' values are ignored.
 ''' </summary>
 Private parms As NameValueCollection
 ''' <summary>
 ''' These keys start at 0 and are filled by validateLead and validateActivity from names in the
 ''' form; a key that stays 0 means the field was blank or not resolved.
 ''' </summary>
 Private sourceKey As Int64
 Private companyTypeKey As Int64
 Private oppProjectTypeKey As Int64
 Private contactMethod As Int16
 Private ownerKey As Int64
 Private leadFolderKey As Int64
 ''' <summary>
 ''' Starts empty so validateActivity can detect that no recognised priority was given and fall back
 ''' to "2-Medium".
 ''' </summary>
 Private activityPriority As String = ""
 Private activityFolderKey As Int64
 Private activityOriginatorKey As Int64
 Private activityTypeKey As Int64
 Private activityAssignedUserKey As Int64
 Private activityReminderMinutes As Int16
 ''' <summary>
 ''' Overwritten on every request from the MatchOnEmail field, which defaults to YES when blank.
 ''' </summary>
 Private matchOnEmail As Boolean = True
 ''' <summary>
 ''' Switches output from redirects to plain-text codes: "1" on success or a negative code on
 ''' failure.
 ''' </summary>
 Private asAPI As Boolean = False
 ''' <summary>
 ''' Stays 0 unless the posting user is restricted to a GL company; it is then stamped on both the
 ''' lead and the activity.
 ''' </summary>
 Private defaultGLCompanyKey As Int64

#End Region

 Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

 ' Entry point for the service

  Dim leadKey As Int64
  Dim result As Int16
  Dim activityKey As Int64

  ' Fields are read through parms here, but UserID, MatchOnEmail and EmailTo are read from
  ' Request.Form directly; both refer to the same collection.
  parms = Request.Form

  ' A useAsAPI value of 1 selects API mode; any other or missing value keeps redirect mode.
  If u.OverrideBlank(parms("useAsAPI"), 0, "") = 1 Then
   asAPI = True
  End If

  If Not asAPI Then

   ' Get the return URLs

   errorReturnURL = u.OverrideBlank(parms("ErrorReturnURL"))

   ' Without an error URL there is nowhere to redirect, so a plain message is written and the
   ' request ends here.
   If errorReturnURL.Length = 0 Then
    Response.Write("No ErrorReturnURL specified")
    Response.End()
   End If

   successReturnURL = u.OverrideBlank(parms("SuccessReturnURL"))

   If successReturnURL.Length = 0 Then
    ' sendError ends the response, so every call to it stops all later steps in Page_Load.
    sendError(-1)
   End If

  End If

  ' Validate the user

  Dim userID As String = u.OverrideBlank(Request.Form("UserID"))
  If userID.Length = 0 Then
   sendError(-2)
  End If

  ' Only a case-insensitive YES turns matching on, because getBool treats any other text as 0.
  matchOnEmail = getBool(u.OverrideBlank(Request.Form("MatchOnEmail"), "YES"))

  d.RemoveParameters()
  d.AddParameter("@UserID", userID)
  Dim row As DataRow = d.ExecuteDataRow("sptUserGetByID")

  ' A missing row and a row whose UserKey is 0 both mean the same thing, so both return -3.
  If Not d.Populated Then
   sendError(-3)
  Else
   Dim userKey As Int64 = u.OverrideNull(row("UserKey"), 0)
   If userKey = 0 Then
    sendError(-3)
   Else
    ' Loads the session for this user; s.CompanyKey, s.UserKey and the rights checked below all
    ' depend on it.
    s.Load("user", userKey)
   End If
  End If

  If Not s.Right("addLeads") Then
   sendError(-4)
  End If

  ' The GL company is looked up only for restricted users.
  If s.UserKey > 0 And s.RestrictToGLCompany Then
            Dim f As New Framework.Functions
            Dim drCurrent As DataRow = f.GetUserRow(s.UserKey)
            If d.Populated Then
    defaultGLCompanyKey = u.OverrideNull(drCurrent("GLCompanyKey"), 0)
   End If
  End If

  ' Validation must run before addLead because it sets sourceKey, companyTypeKey,
  ' oppProjectTypeKey, contactMethod, ownerKey and leadFolderKey, which addLead sends to the
  ' database.
  result = validateLead()

  If result < 0 Then
   sendError(result)
  End If

  leadKey = addLead()

  ' addLead returns -14 on an exception, and that value is passed through unchanged as the error
  ' code.
  If leadKey <= 0 Then
   sendError(leadKey)
  End If

  ' Address insertion needs the lead key returned by addLead, so it must follow that step.
  If Not addAddresses(leadKey) Then
   sendError(-15)
  End If

  addMarketingLists(leadKey)

  ' getBool returns 1 only for YES, so values such as "true" or "1" do not add an activity.
  If getBool(parms("AddActivity")) = 1 Then

   ' validateActivity depends on ownerKey already set by validateLead, because it falls back to it
   ' for the originator and the assigned user.
   result = validateActivity()
   If result < 0 Then
    sendError(result)
   End If

   activityKey = addActivity(leadKey)

   If activityKey <= 0 Then
    sendError(-21)
   Else

    Dim emailTo As String = u.OverrideBlank(Request.Form("EmailTo"))
    ' A blank EmailTo skips the notification, while a malformed one fails with -22 after the lead
    ' and activity are already saved.
    If emailTo.Length > 0 Then
     If Not u.ValidateEMail(emailTo) Then
      sendError(-22)
     Else
      sendEmailTo(emailTo, activityKey, leadKey)
     End If
    End If

   End If

  End If

  If asAPI Then

   Response.Write("1")

  Else

   Response.Redirect(successReturnURL)

  End If

 End Sub

 ''' <summary>
 ''' Returns the key of the lead that was saved, or -14 if anything inside the block throws,
 ''' including the custom-field step.
 ''' </summary>
 Private Function addLead() As Int64

  Try

   Dim leadKey As Int64 = 0

   ' When matching is on and an email is given, the lead already stored for this company with the
   ' same email is looked up, and its key is passed instead of 0. If several rows match, the first
   ' row's key is used.
   If matchOnEmail And u.OverrideBlank(parms("Email")).Length > 0 Then
    Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "Select UserLeadKey from tUserLead (nolock) " +
    "Where CompanyKey = " & s.CompanyKey & " and Email = " & u.SQLValueSafe(parms("Email"), True))
    If d.Populated Then
     leadKey = dv(0)("UserLeadKey")
    End If
   End If

   d.RemoveParameters()

   d.AddParameter("@UserLeadKey", leadKey)
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@FirstName", u.DBValue(parms("FirstName")))
   d.AddParameter("@MiddleName", u.DBValue(parms("MiddleName")))
   d.AddParameter("@LastName", u.DBValue(parms("LastName")))

   Dim salutation As String = u.OverrideBlank(parms("Salutation"))

   ' Only these exact, case-sensitive spellings are stored; for example "Mr" or "mr." is sent as
   ' null.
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
   d.AddParameter("@CompanySourceKey", u.DBValue(sourceKey, 0))
   d.AddParameter("@CompanyTypeKey", u.DBValue(companyTypeKey, 0))
   d.AddParameter("@OppSubject", u.DBValue(parms("OppSubject")))
   ' OppAmount has already been checked with IsNumeric in validateLead.
   d.AddParameter("@OppAmount", u.OverrideBlank(parms("OppAmount"), 0.0, "", 2))
   d.AddParameter("@OppProjectTypeKey", u.DBValue(oppProjectTypeKey, 0))
   d.AddParameter("@OppDescription", u.OverrideBlank(parms("OppDescription")))
   d.AddParameter("@ContactMethod", contactMethod)
   ' Each flag becomes 1 only for YES; Active is the only one that defaults to YES when blank.
   d.AddParameter("@DoNotCall", getBool(u.OverrideBlank(parms("DoNotCall"))))
   d.AddParameter("@DoNotEmail", getBool(u.OverrideBlank(parms("DoNotEmail"))))
   d.AddParameter("@DoNotMail", getBool(u.OverrideBlank(parms("DoNotMail"))))
   d.AddParameter("@DoNotFax", getBool(u.OverrideBlank(parms("DoNotFax"))))
   d.AddParameter("@Active", getBool(u.OverrideBlank(parms("Active"), "YES")))
   d.AddParameter("@UserCustomFieldKey", DBNull.Value)
   d.AddParameter("@CompanyCustomFieldKey", DBNull.Value)
   d.AddParameter("@UserKey", s.UserKey)
   d.AddParameter("@TimeZoneIndex", s.TimeZoneIndex)
   d.AddParameter("@OwnerKey", u.DBValue(ownerKey, 0))
   d.AddParameter("@CMFolderKey", u.DBValue(leadFolderKey, 0))
   d.AddParameter("@Department", u.DBValue(parms("Department")))
   d.AddParameter("@UserRole", u.DBValue(parms("UserRole")))
   d.AddParameter("@Assistant", u.DBValue(parms("Assistant")))
   d.AddParameter("@AssistantPhone", u.DBValue(parms("AssistantPhone")))
   d.AddParameter("@AssistantEmail", u.DBValue(parms("AssistantEmail")))
   d.AddParameter("@Birthday", SqlDbType.DateTime, u.DBDateValue(parms("Birthday"), False))
   d.AddParameter("@SpouseName", u.DBValue(parms("SpouseName")))
   d.AddParameter("@Children", u.DBValue(parms("Children")))
   d.AddParameter("@Anniversary", SqlDbType.DateTime, u.DBDateValue(parms("Anniversary"), False))
   d.AddParameter("@Hobbies", u.DBValue(parms("Hobbies")))
   d.AddParameter("@Comments", SqlDbType.Text, u.DBValue(parms("Comments")))
   d.AddParameter("@GLCompanyKey", u.DBValue(defaultGLCompanyKey, 0))
   d.ExecNonQuery("sptUserLeadUpdate")
   ' The procedure's return value becomes the lead key used by every later step.
   leadKey = d.ReturnValue

   updateCustomFields(leadKey)

   addLead = leadKey

  Catch ex As Exception
   LogError(ex.Message)
   addLead = -14
  End Try

 End Function

 ''' <summary>
 ''' The one CustomFields control is reused for three field sets: Contact, Company and Lead. Each
 ''' set reads form fields under its own prefix. A set is saved only when the form holds values for
 ''' it, and the new object field set key is then written to the matching column of the lead row.
 ''' </summary>
 Private Sub updateCustomFields(key As Int64)

  ' Update the entity's custom fields, if any

  Dim cf As New Framework.Controls.CustomFields
  cf.Session = s

  cf.GetFieldSetKey("Contact", s.CompanyKey)
  cf.Prefix = "CF_Contact_"
  cf.GetData()

  If cf.formHasValues Then
   cf.CreateNew()
   cf.ReadFromForm()
   cf.Validated = True
   cf.UpdateDatabase()
   Dim objectFieldSetKey As Int64 = cf.ObjectFieldSetKey
   d.RemoveParameters()
   d.ExecNonQuery(CommandType.Text, "Update tUserLead Set UserCustomFieldKey = " + objectFieldSetKey.ToString + " Where UserLeadKey = " + key.ToString, True)
  End If

  cf.GetFieldSetKey("Company", s.CompanyKey)
  cf.Prefix = "CF_Company_"
  cf.GetData()

  If cf.formHasValues Then
   cf.CreateNew()
   cf.ReadFromForm()
   cf.Validated = True
   cf.UpdateDatabase()
   Dim objectFieldSetKey As Int64 = cf.ObjectFieldSetKey
   d.RemoveParameters()
   d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CompanyCustomFieldKey = " + objectFieldSetKey.ToString + " Where UserLeadKey = " + key.ToString, True)
  End If

  cf.GetFieldSetKey("Lead", s.CompanyKey)
  ' The "Lead" field set is read from fields with the CF_Opportunity_ prefix, and its key is
  ' stored in OppCustomFieldKey.
  cf.Prefix = "CF_Opportunity_"
  cf.GetData()

  If cf.formHasValues Then
   cf.CreateNew()
   cf.ReadFromForm()
   cf.Validated = True
   cf.UpdateDatabase()
   Dim objectFieldSetKey As Int64 = cf.ObjectFieldSetKey
   d.RemoveParameters()
   d.ExecNonQuery(CommandType.Text, "Update tUserLead Set OppCustomFieldKey = " + objectFieldSetKey.ToString + " Where UserLeadKey = " + key.ToString, True)
  End If

 End Sub

 ''' <summary>
 ''' Returns 0 when all supplied fields pass, or the first failing code from -5 to -13 or -16. Blank
 ''' fields are skipped rather than rejected.
 ''' </summary>
 Private Function validateLead() As Int16

  If u.OverrideBlank(parms("Email")).Length > 0 Then
   If Not u.ValidateEMail(parms("Email")) Then
    Return -5
   End If
  End If

  If u.OverrideBlank(parms("AssistantEmail")).Length > 0 Then
   If Not u.ValidateEMail(parms("AssistantEmail")) Then
    Return -6
   End If
  End If

  If u.OverrideBlank(parms("LeadSource")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@SourceName", parms("LeadSource"))
   row = d.ExecuteDataRow("sptSourceGetByName")

   If Not d.Populated Then
    Return -7
   End If

   sourceKey = u.OverrideNull(row("SourceKey"), 0)

  End If

  If u.OverrideBlank(parms("CompanyType")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@CompanyTypeName", parms("CompanyType"))
   row = d.ExecuteDataRow("sptCompanyTypeGetByName")

   If Not d.Populated Then
    Return -8
   End If

   companyTypeKey = u.OverrideNull(row("CompanyTypeKey"), 0)

  End If

  If u.OverrideBlank(parms("OppAmount")).Length > 0 Then
   If Not IsNumeric(parms("OppAmount")) Then
    Return -9
   End If
  End If

  If u.OverrideBlank(parms("OppProjectType")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@ProjectTypeName", parms("OppProjectType"))
   row = d.ExecuteDataRow("sptProjectTypeGetByName")

   If Not d.Populated Then
    Return -10
   End If

   oppProjectTypeKey = u.OverrideNull(row("ProjectTypeKey"), 0)

  End If

  ' The match ignores case, so "email" maps to 3. An unrecognised value leaves contactMethod at 0
  ' without raising an error.
  If u.OverrideBlank(parms("ContactMethod")).Length > 0 Then
   Dim value As String = parms("ContactMethod").ToUpper
   Select Case value
    Case "PHONE" : contactMethod = 1
    Case "FAX" : contactMethod = 2
    Case "EMAIL" : contactMethod = 3
    Case "MAIL" : contactMethod = 4
   End Select
  End If

  ' An owner ID that is not found is not an error; the owner then falls back to the posting user
  ' below.
  If u.OverrideBlank(parms("LeadOwnerID")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@UserID", parms("LeadOwnerID"))
   row = d.ExecuteDataRow("sptUserGetByID")

   If d.Populated Then
    ownerKey = u.OverrideNull(row("UserKey"), 0)
   End If

  End If

  If ownerKey = 0 Then
   ownerKey = s.UserKey
  End If

  ' Folder rights are checked against the resolved owner, not against the posting user, so this
  ' check must come after ownerKey is set.
  If u.OverrideBlank(parms("LeadFolderName")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@UserKey", 0)
   d.AddParameter("@Entity", "tUserLead")
   d.AddParameter("@FolderName", parms("LeadFolderName"))
   row = d.ExecuteDataRow("sptCMFolderGetByName")

   If Not d.Populated Then
    Return -11
   End If

   leadFolderKey = u.OverrideNull(row("CMFolderKey"), 0)

   d.RemoveParameters()
   d.AddParameter("@CMFolderKey", leadFolderKey)
   d.AddParameter("@UserKey", ownerKey)
   row = d.ExecuteDataRow("sptCMFolderSecurityGetUserRights")

   If Not d.Populated Then
    Return -16
   Else
    If u.OverrideNull(row("CanAdd"), 0) = 0 Then
     Return -16
    End If
   End If

  End If

  If u.OverrideBlank(parms("Birthday")).Length > 0 Then
   If Not u.ValidateDate(parms("Birthday")) Then
    Return -12
   End If
  End If

  If u.OverrideBlank(parms("Anniversary")).Length > 0 Then
   If Not u.ValidateDate(parms("Anniversary")) Then
    Return -13
   End If
  End If

  Return 0

 End Function

 ''' <summary>
 ''' Maps text to 1 or 0; for example "yes" gives 1, while "Y", "true" or blank give 0.
 ''' </summary>
 Private Function getBool(value As String) As Int16
  value = u.OverrideBlank(value)
  If value.ToUpper = "YES" Then
   getBool = 1
  Else
   getBool = 0
  End If
 End Function

 ''' <summary>
 ''' Inserts up to three addresses and links them to the lead. Returns False when any exception
 ''' occurs, which Page_Load reports as -15.
 ''' </summary>
 Private Function addAddresses(leadKey As Int64) As Boolean

  Try

   Dim addressObj As New Address(s.CompanyKey, 0, "tUserLead", leadKey)
   ' The type names also serve as form-field prefixes; for example the Home city is read from
   ' HomeCity.
   Dim addressTypes As String() = New String(2) {"Business", "Home", "Other"}
   ' Entries stay 0 for any type with no address data, so only the addresses that were supplied
   ' get a key.
   Dim addressKeys As Int64() = New Int64(2) {}
   For index As Int32 = 0 To 2
            Dim address As Object = New com.TheSilentGroup.Fluorine.ASObject

            address("AddressName") = addressTypes(index)
    address("Address1") = u.OverrideBlank(parms(addressTypes(index) & "Address1"))
    address("Address2") = u.OverrideBlank(parms(addressTypes(index) & "Address2"))
    address("Address3") = u.OverrideBlank(parms(addressTypes(index) & "Address3"))
    address("City") = u.OverrideBlank(parms(addressTypes(index) & "City"))
    address("State") = u.OverrideBlank(parms(addressTypes(index) & "State"))
    address("PostalCode") = u.OverrideBlank(parms(addressTypes(index) & "PostalCode"))
    address("Country") = u.OverrideBlank(parms(addressTypes(index) & "Country"))
    If addressObj.hasAddress(address) Then
     addressKeys(index) = addressObj.insertAddress(address)
    End If
   Next

   d.RemoveParameters()
   d.AddParameter("@UserLeadKey", leadKey)
   ' Index 0, Business, is stored as the lead's main AddressKey.
   d.AddParameter("@AddressKey", u.DBValue(addressKeys(0), 0))
   d.AddParameter("@HomeAddressKey", u.DBValue(addressKeys(1), 0))
   d.AddParameter("@OtherAddressKey", u.DBValue(addressKeys(2), 0))
   d.ExecNonQuery("sptUserLeadUpdateAddress")

   addAddresses = True

  Catch ex As Exception
   addAddresses = False
  End Try

 End Function

 ''' <summary>
 ''' MarketingGroups is a semicolon-separated list; for example "Newsletter;Events" makes two calls.
 ''' Empty segments, such as one after a trailing ";", are still sent, and each name is cut to 500
 ''' characters.
 ''' </summary>
 Private Sub addMarketingLists(leadKey As Int64)

  Dim marketingGroups As String = u.OverrideBlank(parms("MarketingGroups"))
  If marketingGroups.Length = 0 Then
   Exit Sub
  End If

  Dim groups As Array = marketingGroups.Split(";")

  For index As Int32 = 0 To groups.Length - 1
   d.RemoveParameters()
   d.AddParameter("@UserLeadKey", leadKey)
   d.AddParameter("@ListName", Left(groups(index), 500))
   d.ExecNonQuery("sptLeadAddListFromWeb")
  Next

 End Sub

 ''' <summary>
 ''' Creates the activity, links it to the lead and records it as the lead's last or next activity.
 ''' Returns -1 on any exception, which Page_Load reports as -21.
 ''' </summary>
 Private Function addActivity(leadKey As Int64) As Int64

  Try

   d.RemoveParameters()
   d.AddParameter("@ActivityKey", 0)
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@UserKey", s.UserKey)
   d.AddParameter("@ParentActivityKey", 0)
   d.AddParameter("@RootActivityKey", 0)
   d.AddParameter("@Private", getBool(u.OverrideBlank(parms("ActivityPrivate"))))
   d.AddParameter("@Type", DBNull.Value)
   d.AddParameter("@Priority", activityPriority)     ' Set by validate method.
   d.AddParameter("@Subject", u.DBValue(parms("ActivitySubject")))
   d.AddParameter("@ContactCompanyKey", DBNull.Value)
   d.AddParameter("@ContactKey", DBNull.Value)
   d.AddParameter("@UserLeadKey", leadKey)
   d.AddParameter("@LeadKey", DBNull.Value)
   d.AddParameter("@ProjectKey", DBNull.Value)
   d.AddParameter("@TaskKey", DBNull.Value)
   d.AddParameter("@CMFolderKey", u.DBValue(activityFolderKey, 0))
   d.AddParameter("@StandardActivityKey", DBNull.Value)
   d.AddParameter("@ActivityTypeKey", u.DBValue(activityTypeKey, 0))
   ' The assigned user and the originator were set by validateActivity and default to the lead
   ' owner.
   d.AddParameter("@AssignedUserKey", activityAssignedUserKey)
   d.AddParameter("@OriginatorUserKey", activityOriginatorKey)
   d.AddParameter("@VisibleToClient", 0)
   d.AddParameter("@Outcome", 1)
   ' Today's date is sent as unpadded month/day/year text with a SmallDateTime type.
   d.AddParameter("@ActivityDate", SqlDbType.SmallDateTime, Today.Month.ToString & "/" & Today.Day.ToString & "/" & Today.Year)
   d.AddParameter("@StartTime", DBNull.Value)
   d.AddParameter("@EndTime", DBNull.Value)
   d.AddParameter("@ReminderMinutes", activityReminderMinutes)
   d.AddParameter("@Completed", getBool(u.OverrideBlank(parms("ActivityCompleted"))))
   d.AddParameter("@DateCompleted", DBNull.Value)
   d.AddParameter("@Notes", u.DBValue(parms("ActivityNotes")))
   d.AddParameter("@ActivityEntity", "Activity")
   d.AddParameter("@GLCompanyKey", u.DBValue(defaultGLCompanyKey, 0))
   d.ExecNonQuery("sptActivityUpdate")
   Dim activityKey As Int64 = d.ReturnValue

   d.RemoveParameters()
   d.AddParameter("@ActivityKey", activityKey)
   d.AddParameter("@Entity", "tUserLead")
   d.AddParameter("@EntityKey", leadKey)
   d.AddParameter("@Action", LIST_ITEM_INSERT)
   d.ExecNonQuery("sptActivityLinkUpdate")

   d.RemoveParameters()
   ' A completed activity becomes the lead's LastActivityKey; otherwise it becomes its
   ' NextActivityKey.
   If getBool(u.OverrideBlank(parms("ActivityCompleted"))) = 1 Then
    d.ExecNonQuery(CommandType.Text, "Update tUserLead Set LastActivityKey = " + activityKey.ToString + " Where UserLeadKey = " + leadKey.ToString, True)
   Else
    d.ExecNonQuery(CommandType.Text, "Update tUserLead Set NextActivityKey = " + activityKey.ToString + " Where UserLeadKey = " + leadKey.ToString, True)
   End If

   addActivity = activityKey

  Catch ex As Exception
   LogError(ex.Message)
   addActivity = -1
  End Try

 End Function

 ''' <summary>
 ''' Builds a one-row recipient table with the columns that sendEmailNotification reads. The row
 ''' holds the EmailTo address together with the posting user's name, login flag and time zone. The
 ''' email is then recorded against the activity and the lead.
 ''' </summary>
 Private Sub sendEmailTo(emailTo As String, activityKey As Int64, userLeadKey As Int64)

  Dim activity As New Activity
  Dim emailTable As New DataTable
  emailTable.Columns.Add("Email", GetType(String))
  emailTable.Columns.Add("UserName", GetType(String))
  emailTable.Columns.Add("ClientVendorLogin", GetType(Integer))
  emailTable.Columns.Add("TimeZoneIndex", GetType(Integer))
  emailTable.Rows.Add(emailTo, s.UserName, s.ClientVendorLogin, s.TimeZoneIndex)
  activity.sendEmailNotification(activityKey, "Activity", "Web to Lead Activity Created", emailTable, s.UserKey)
  d.RemoveParameters()
  d.AddParameter("@ActivityKey", activityKey)
  d.AddParameter("@UserKey", s.UserKey)
  d.AddParameter("@UserLeadKey", userLeadKey)
  d.AddParameter("@Action", LIST_ITEM_INSERT)
  d.ExecNonQuery("sptActivityEmailUpdate")

 End Sub

 ''' <summary>
 ''' Resolves the activity's priority, people, folder, type and reminder into class fields for
 ''' addActivity. Returns 0, or the first failing code from -17 to -20.
 ''' </summary>
 Private Function validateActivity() As Int16

  If u.OverrideBlank(parms("ActivityPriority")).Length > 0 Then
   Dim value As String = parms("ActivityPriority").ToUpper
   Select Case value
    Case "HIGH" : activityPriority = "1-High"
    Case "MEDIUM" : activityPriority = "2-Medium"
    Case "LOW" : activityPriority = "3-Low"
   End Select
  End If

  ' A blank or unrecognised priority, such as "urgent", defaults to "2-Medium".
  If activityPriority.Length = 0 Then
   activityPriority = "2-Medium"
  End If

  If u.OverrideBlank(parms("ActivityOriginatorID")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@UserID", parms("ActivityOriginatorID"))
   row = d.ExecuteDataRow("sptUserGetByID")

   If d.Populated Then
    activityOriginatorKey = u.OverrideNull(row("UserKey"), 0)
   End If

  End If

  ' Without a resolved originator the lead owner is used, and the folder rights below are checked
  ' for that user.
  If activityOriginatorKey = 0 Then
   activityOriginatorKey = ownerKey
  End If

  If u.OverrideBlank(parms("ActivityFolderName")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@UserKey", 0)
   d.AddParameter("@Entity", "tActivity")
   d.AddParameter("@FolderName", parms("ActivityFolderName"))
   row = d.ExecuteDataRow("sptCMFolderGetByName")

   If Not d.Populated Then
    Return -17
   End If

   activityFolderKey = u.OverrideNull(row("CMFolderKey"), 0)

   d.RemoveParameters()
   d.AddParameter("@CMFolderKey", activityFolderKey)
   d.AddParameter("@UserKey", activityOriginatorKey)
   row = d.ExecuteDataRow("sptCMFolderSecurityGetUserRights")

   If Not d.Populated Then
    Return -18
   Else
    If u.OverrideNull(row("CanAdd"), 0) = 0 Then
     Return -18
    End If
   End If

  End If

  If u.OverrideBlank(parms("ActivityType")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@CompanyKey", s.CompanyKey)
   d.AddParameter("@TypeName", parms("ActivityType"))
   row = d.ExecuteDataRow("sptActivityTypeGetByName")

   If Not d.Populated Then
    Return -19
   End If

   activityTypeKey = u.OverrideNull(row("ActivityTypeKey"), 0)

  End If

  If u.OverrideBlank(parms("ActivityAssignedToID")).Length > 0 Then

   d.RemoveParameters()
   d.AddParameter("@UserID", parms("ActivityAssignedToID"))
   row = d.ExecuteDataRow("sptUserGetByID")

   If d.Populated Then
    activityAssignedUserKey = u.OverrideNull(row("UserKey"), 0)
   End If

  End If

  If activityAssignedUserKey = 0 Then
   activityAssignedUserKey = ownerKey
  End If

  ' The value must pass IsNumeric before it is stored in the Int16 field.
  If u.OverrideBlank(parms("ActivityReminderMinutes")).Length > 0 Then
   If Not IsNumeric(parms("ActivityReminderMinutes")) Then
    Return -20
   Else
    activityReminderMinutes = u.OverrideBlank(parms("ActivityReminderMinutes"), 0, "")
   End If
  End If

  Return 0

 End Function

 ''' <summary>
 ''' In API mode the code is written as text, for example "-7". Otherwise the caller is redirected
 ''' to the error URL with ?ErrorCode=-7 appended.
 ''' </summary>
 Private Sub sendError(ByVal code As Int16)

  If asAPI Then
   Response.Write(code.ToString)
  Else
   Response.Redirect(errorReturnURL + "?ErrorCode=" & CInt(code))
  End If

  ' Ending the response stops the rest of the page from running.
  Response.End()

 End Sub

#End Region

End Class
End Namespace
