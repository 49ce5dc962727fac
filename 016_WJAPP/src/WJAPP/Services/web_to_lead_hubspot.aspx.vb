' Takes a JSON POST describing a contact, finds the posting user from the owner email, then saves
' a lead with its custom fields and records a follow-up activity linked to that lead. Page_Load
' runs validateLead, addLead and addActivity in that order and writes a status code to the
' response: 1 on success, -1 for a missing or unknown user or a failed validation, -2 when saving
' the lead fails, -3 when the activity fails. All steps share the parsed parms object, the session
' s (loaded with the user before any lead work), and the base class's single data-access object d.
' Because d is shared, each step clears its parameter list first. WebToLeadPage supplies that
' shared state plus file logging and address helpers.
Imports System.Web
Imports System.Web.UI
Imports System.IO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Services

Public Class web_to_lead_hubspot
    Inherits WebToLeadPage

    ''' <summary>
    ''' Used once, in Page_Load, to turn the request body into the parms object.
    ''' </summary>
    Dim json As New WJsonSerializer

#Region " Class Variables "

	Private errorReturnURL As String = ""
	Private successReturnURL As String = ""

	''' <summary>
	''' Parsed request body. Field values sit under properties, then the field name, then value. It
	''' is set in Page_Load before any other method reads it.
	''' </summary>
	Private parms As ASObject

	Private sourceKey As Long
	Private companyTypeKey As Long
	Private oppProjectTypeKey As Long
	Private leadKey As Long
	Private activityFolderKey As Long
	Private activityTypeKey As Long
	Private activityAssignedUserKey As Long
	Private activityReminderMinutes As Short
	Private asAPI As Boolean = False

#End Region

	''' <summary>
	''' Entry point for each POST. Every exit path writes exactly one status code, so callers can
	''' rely on the response body alone.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        LogError("***WEB TO LEAD HUBSPOT***")

        ' Reads the whole raw body as UTF-8 rather than using form fields, because the payload is
        ' JSON.
        Dim requestStream As New StreamReader(Request.InputStream, System.Text.Encoding.UTF8)

        parms = json.DeserializeObject(requestStream.ReadToEnd())

        LogError("JSON received")
        LogError("Parms count is " & parms.Count.ToString)

        Dim UserID As String = u.OverrideBlank(parms("associated-owner")("email"), "")

		' InStr is 1-based and returns 0 when there is no "@", so an empty or @-less owner email
		' stops here before any database call.
		If InStr(UserID, "@", CompareMethod.Text) = 0 Then
			LogError("No UserID included on POST")
			Response.Write("-1")
			Exit Sub
		End If

		d.RemoveParameters(False)
		' Only the part before "@" is used as the user ID. For example, if "@" is the 7th
		' character, InStr gives 7, and Substring(0, 6) keeps the six characters before it.
		d.AddParameter("@UserID", UserID.Substring(0, InStr(UserID, "@", CompareMethod.Text) - 1), 0, 0)
        Dim row As DataRow = d.ExecuteDataRow("sptUserGetByID")
		If Not d.Populated Then
			LogError("Nothing returned from sptUserGetByID")
			Response.Write("-1")
			Exit Sub
		Else
			Dim userKey As Long = u.OverrideNull(row("UserKey"), 0)
			If userKey = 0 Then
				LogError("UserKey from sptUserGetByID is 0")
				Response.Write("-1")
				Exit Sub
			Else
				' Loading the session must come before validation and saving, because those read
				' s.CompanyKey, s.UserKey and s.TimeZoneIndex.
				s.Load("user", userKey, False)
			End If
		End If
        LogError("Getting ready to validate the lead")
		If validateLead() = True Then
			LogError("Lead validated")
			If addLead() Then
                If addActivity(leadKey) Then
                    Response.Write("1")
                Else
                    Response.Write("-3")
                End If
            Else
                Response.Write("-2")
            End If
		Else
			LogError("Lead NOT validated")
			Response.Write("-1")
		End If

	End Sub

	''' <summary>
	''' Returns False only in two cases: a non-blank email fails validation, or a non-blank
	''' company_type has no match for the session's company. A lead with no email, or with no
	''' company type, passes.
	''' </summary>
	Private Function validateLead() As Boolean

		LogError("validateLead 1")

		'Verify that a valid email address was passed with the form

		If u.OverrideBlank(parms("properties")("email")("value")).Length > 0 Then
			LogError("validateLead 2")
			If Not u.ValidateEMail(parms("properties")("email")("value"), "") Then
				LogError("No Email address was included")
				Return False
			End If
        End If

		LogError("validateLead 3")
		' ContainsKey guards the lookup, so company_type is optional in the payload.
		If parms("properties").ContainsKey("company_type") AndAlso u.OverrideBlank(parms("properties")("company_type")("value")).Length > 0 Then
			LogError("validateLead 4")
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@CompanyTypeName", parms("properties")("company_type")("value"), 0, 0)
			LogError("validateLead 5")
			row = d.ExecuteDataRow("sptCompanyTypeGetByName")
			If Not d.Populated Then
				LogError("No matching Company Type found in AZ database")
				Return False
			Else
				LogError("validateLead 6")
				' Stores the matched key for addLead. When company_type is absent, companyTypeKey
				' keeps its default of 0.
				companyTypeKey = u.OverrideNull(row("CompanyTypeKey"), 0)
			End If
		End If

		Return True

	End Function

    ''' <summary>
    ''' Saves the lead through sptUserLeadUpdate and stores the procedure's return value in leadKey
    ''' for Page_Load. Any exception, including one from updateCustomFields, is logged and turns
    ''' into False, so Page_Load writes -2.
    ''' </summary>
    Private Function addLead() As Boolean
        Try

            ' Stays 0 unless an existing lead with the same email is found for this company. In
            ' that case the existing key is passed, so the same lead is reused.
            Dim userLeadKey As Long = 0

            Dim firstName As String
            Dim lastName As String
            Dim phone As String
            Dim email As String
            Dim comments As String

            If u.OverrideBlank(parms("properties")("email")("value")).Length > 0 Then

                Dim dvLead As DataView = d.ExecuteDataView(CommandType.Text, "Select UserLeadKey from tUserLead (nolock) Where CompanyKey = " & s.CompanyKey & " and Email = " & u.SQLValueSafe(parms("properties")("email")("value"), True))

                If d.Populated Then
                    ' When several leads share the email, only the first row returned is used.
                    userLeadKey = dvLead(0)("UserLeadKey")
				End If

            End If

            'Check other fields on hubspot form

            LogError("Checking first name")

            ' Each optional field defaults to an empty string. The presence test is made on the
            ' property object, and the text is then read from its value member.
            Dim firstNameExist As String = ""
            If u.OverrideBlank(parms("properties")("firstname"), "").Length > 0 Then
                LogError("Firstname exist")
                firstNameExist = parms("properties")("firstname")("value").ToString
            End If
            firstName = firstNameExist

            LogError("Checking last name")

            Dim LastNameExist As String = ""
            If u.OverrideBlank(parms("properties")("lastname"), "").Length > 0 Then
                LogError("Lastname exist")
                LastNameExist = parms("properties")("lastname")("value").ToString
            End If
            lastName = LastNameExist

            LogError("Checking phone")

            Dim PhoneExist As String = ""
            If u.OverrideBlank(parms("properties")("phone"), "").Length > 0 Then
                LogError("Phone exist")
                PhoneExist = parms("properties")("phone")("value").ToString
            End If
            phone = PhoneExist

            LogError("Checking email")

            Dim EmailExist As String = ""
            If u.OverrideBlank(parms("properties")("email"), "").Length > 0 Then
                LogError("Email exist")
                EmailExist = parms("properties")("email")("value").ToString
            End If
            email = EmailExist

            LogError("Checking comments")

            Dim CommentsExist As String = ""
            If u.OverrideBlank(parms("properties")("comments"), "").Length > 0 Then
                LogError("Comments exist")
                CommentsExist = parms("properties")("comments")("value").ToString
            End If
            comments = CommentsExist

            LogError("Done checking Hubspot fields")

            d.RemoveParameters(False)
            d.AddParameter("@UserLeadKey", userLeadKey, 0, 0)
            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            d.AddParameter("@FirstName", firstName, 0, 0)
            d.AddParameter("@MiddleName", DBNull.Value, 0, 0)
            d.AddParameter("@LastName", lastName, 0, 0)
            d.AddParameter("@Salutation", DBNull.Value, 0, 0)
            d.AddParameter("@Phone1", phone, 0, 0)
            d.AddParameter("@Phone2", DBNull.Value, 0, 0)
            d.AddParameter("@Cell", DBNull.Value, 0, 0)
            d.AddParameter("@Fax", DBNull.Value, 0, 0)
            d.AddParameter("@Pager", DBNull.Value, 0, 0)
            d.AddParameter("@Title", DBNull.Value, 0, 0)
            d.AddParameter("@Email", email, 0, 0)
            d.AddParameter("@CompanyName", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyPhone", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyFax", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyWebsite", DBNull.Value, 0, 0)
            d.AddParameter("@CompanySourceKey", DBNull.Value, 0, 0)
            ' Carries the company type matched in validateLead, or 0 when none was given.
            d.AddParameter("@CompanyTypeKey", u.OverrideBlank(companyTypeKey, 0, ""), 0, 0)
            d.AddParameter("@OppSubject", DBNull.Value, 0, 0)
            d.AddParameter("@OppAmount", DBNull.Value, 0, 0)
            d.AddParameter("@OppProjectTypeKey", DBNull.Value, 0, 0)
            d.AddParameter("@OppDescription", DBNull.Value, 0, 0)
            d.AddParameter("@ContactMethod", DBNull.Value, 0, 0)
            d.AddParameter("@DoNotCall", 0, 0, 0)
            d.AddParameter("@DoNotEmail", 0, 0, 0)
            d.AddParameter("@DoNotMail", 0, 0, 0)
            d.AddParameter("@DoNotFax", 0, 0, 0)
            d.AddParameter("@Active", 1, 0, 0)
            d.AddParameter("@UserCustomFieldKey", DBNull.Value, 0, 0)
            d.AddParameter("@CompanyCustomFieldKey", DBNull.Value, 0, 0)
            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            d.AddParameter("@TimeZoneIndex", s.TimeZoneIndex, 0, 0)
            d.AddParameter("@OwnerKey", DBNull.Value, 0, 0)
            d.AddParameter("@CMFolderKey", DBNull.Value, 0, 0)
            d.AddParameter("@Department", DBNull.Value, 0, 0)
            d.AddParameter("@UserRole", DBNull.Value, 0, 0)
            d.AddParameter("@Assistant", DBNull.Value, 0, 0)
            d.AddParameter("@AssistantPhone", DBNull.Value, 0, 0)
            d.AddParameter("@AssistantEmail", DBNull.Value, 0, 0)
            d.AddParameter("@Birthday", DBNull.Value, 0, 0)
            d.AddParameter("@SpouseName", DBNull.Value, 0, 0)
            d.AddParameter("@Children", DBNull.Value, 0, 0)
            d.AddParameter("@Anniversary", DBNull.Value, 0, 0)
            d.AddParameter("@Hobbies", DBNull.Value, 0, 0)
            ' Comments is passed with an explicit Text type, unlike the other parameters, which
            ' use the 0, 0 form.
            d.AddParameter("@Comments", SqlDbType.Text, comments)
            d.AddParameter("@GLCompanyKey", DBNull.Value, 0, 0)

            d.ExecNonQuery("sptUserLeadUpdate")

            ' The field, not a local, is set so that Page_Load can hand the key to addActivity.
            leadKey = d.ReturnValue

            ' Runs after the lead row is saved. If it throws, the lead stays saved but the method
            ' still reports failure.
            updateCustomFields(leadKey)

            Return True

        Catch ex As Exception
            LogError("Error in web_to_lead_hubspot.addLead")
            LogError(ex.Message)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Creates a new activity (key 0) with a fixed subject and high priority. It is dated today and
    ''' both assigned to and originated by the session user. A second call then links it to the
    ''' lead. The leadKey parameter shadows the field of the same name.
    ''' </summary>
    Private Function addActivity(ByVal leadKey As Long) As Boolean

        Try

            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", 0, 0, 0)
            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            d.AddParameter("@ParentActivityKey", 0, 0, 0)
            d.AddParameter("@RootActivityKey", 0, 0, 0)
            d.AddParameter("@Private", DBNull.Value, 0, 0)
            d.AddParameter("@Type", DBNull.Value, 0, 0)
            d.AddParameter("@Priority", "1-High", 0, 0)
            d.AddParameter("@Subject", u.DBValue("Demo Requested"), 0, 0)
            d.AddParameter("@ContactCompanyKey", DBNull.Value, 0, 0)
            d.AddParameter("@ContactKey", DBNull.Value, 0, 0)
            d.AddParameter("@UserLeadKey", leadKey, 0, 0)
            d.AddParameter("@LeadKey", DBNull.Value, 0, 0)
            d.AddParameter("@ProjectKey", DBNull.Value, 0, 0)
            d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
            d.AddParameter("@CMFolderKey", DBNull.Value, 0, 0)
            d.AddParameter("@StandardActivityKey", DBNull.Value, 0, 0)
            d.AddParameter("@ActivityTypeKey", DBNull.Value, 0, 0)
            d.AddParameter("@AssignedUserKey", s.UserKey, 0, 0)
            d.AddParameter("@OriginatorUserKey", s.UserKey, 0, 0)
            d.AddParameter("@VisibleToClient", 0, 0, 0)
            d.AddParameter("@Outcome", 1, 0, 0)
            ' Passes only the date, with no time, as a month/day/year string converted to
            ' SmallDateTime.
            d.AddParameter("@ActivityDate", SqlDbType.SmallDateTime, Today.Month.ToString & "/" & Today.Day.ToString & "/" & Year(Today))
            d.AddParameter("@StartTime", DBNull.Value, 0, 0)
            d.AddParameter("@EndTime", DBNull.Value, 0, 0)
            d.AddParameter("@ReminderMinutes", 0, 0, 0)
            d.AddParameter("@Completed", 0, 0, 0)
            d.AddParameter("@DateCompleted", DBNull.Value, 0, 0)
            d.AddParameter("@Notes", DBNull.Value, 0, 0)
            d.AddParameter("@ActivityEntity", "Activity", 0, 0)
            d.AddParameter("@GLCompanyKey", DBNull.Value, 0, 0)

            d.ExecNonQuery("sptActivityUpdate")

            ' The new activity's key comes from the procedure's return value and is needed for the
            ' link below.
            Dim activityKey As Long = d.ReturnValue

            ' Clears the insert's parameters so the link call sends only its own four.
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            d.AddParameter("@Entity", "tUserLead", 0, 0)
            d.AddParameter("@EntityKey", leadKey, 0, 0)
            d.AddParameter("@Action", "insert", 0, 0)
            d.ExecNonQuery("sptActivityLinkUpdate")

            Return True

        Catch ex As Exception
            LogError("Error in web_to_lead_hubspot.addActivity")
            LogError(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Makes three passes with one WebToLeadCustomFields object, for the Contact, Company and Lead
    ''' field sets. Each pass selects the set, sets the prefix, and loads with GetData. Only when
    ''' formHasValues is true does it create, read, mark validated and save, then write the
    ''' resulting key onto the lead row.
    ''' </summary>
    Private Sub updateCustomFields(ByVal key As Long)

        Dim fields As New WebToLeadCustomFields

        ' Shares the loaded session so the custom fields are saved under the same company and
        ' user.
        fields.Session = s

        'User Custom Fields

        fields.GetFieldSetKey("Contact", s.CompanyKey)
        ' The prefix is set before GetData so that the following calls work with the CF_Contact_
        ' fields.
        fields.Prefix = "CF_Contact_"
        fields.GetData()

        If fields.formHasValues Then
            fields.CreateNew()
            fields.ReadFromForm()
            fields.Validated = True
            fields.UpdateDatabase()

            ' The key of the field set just saved is written to the lead's UserCustomFieldKey
            ' column.
            Dim userCustomFieldKey As Long = fields.ObjectFieldSetKey

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set UserCustomFieldKey = " & userCustomFieldKey & " Where UserLeadKey = " & key, True)

        End If

        'Company Custom Fields

        fields.GetFieldSetKey("Company", s.CompanyKey)
        fields.Prefix = "CF_Company_"
        fields.GetData()

        If fields.formHasValues Then

            fields.CreateNew()
            fields.ReadFromForm()
            fields.Validated = True
            fields.UpdateDatabase()

            ' Same pattern as the contact pass, but the key goes to CompanyCustomFieldKey.
            Dim companyCustomFieldKey As Long = fields.ObjectFieldSetKey

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CompanyCustomFieldKey = " & companyCustomFieldKey & " Where UserLeadKey = " & key, True)

        End If

        'Lead Custom Fields

        fields.GetFieldSetKey("Lead", s.CompanyKey)
        ' The Lead field set uses the CF_Opportunity_ prefix, and its key is stored in
        ' OppCustomFieldKey.
        fields.Prefix = "CF_Opportunity_"
        fields.GetData()

        If fields.formHasValues Then

            fields.CreateNew()
            fields.ReadFromForm()
            fields.Validated = True
            fields.UpdateDatabase()

            Dim opportunityCustomFieldKey As Long = fields.ObjectFieldSetKey

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tUserLead Set OppCustomFieldKey = " & opportunityCustomFieldKey & " Where UserLeadKey = " & key, True)

        End If

    End Sub


End Class

''' <summary>
''' Base page for the web-to-lead handlers. It holds one data-access object, utility helper, session
''' and row that subclasses share across their methods, so every database step must reset d's
''' parameters before adding its own.
''' </summary>
Public Class WebToLeadPage
    Inherits Page

    Protected d As New GALTEVIO.Framework.DAL
    Protected u As New GALTEVIO.Framework.Utilities
    Protected s As New GALTEVIO.Framework.DBSession
    ''' <summary>
    ''' Scratch row used by subclasses; validateLead assigns it from sptCompanyTypeGetByName.
    ''' </summary>
    Protected row As DataRow

    ''' <summary>
    ''' Appends a timestamped line to Errors.wjlog. It is used for progress tracing as well as
    ''' errors.
    ''' </summary>
    Protected Sub LogError(ByVal msg As String)
        Dim sw As StreamWriter

        Try
            ' Tries the parent folder first. If creating the writer there throws, it falls back to
            ' the current folder.
            sw = New StreamWriter(u.EndsWith(Server.MapPath("../"), "\") & "Errors.wjlog", True)
        Catch ex As Exception
            sw = New StreamWriter(u.EndsWith(Server.MapPath("./"), "\") & "Errors.wjlog", True)
        End Try

        Try
            'default error file to write to
            sw.WriteLine(Now.ToString & " " & msg)
            ' Closing after each line flushes and releases the file, so the next call can open it
            ' again for appending.
            sw.Close()
        Finally
            sw = Nothing
        End Try
	End Sub

	''' <summary>
	''' Joins the seven address parts and returns True when any one of them is non-blank. The local
	''' s hides the session field inside this function.
	''' </summary>
	Protected Function hasAddress(ByVal address As Object) As Boolean
		Dim s As String = u.OverrideBlank(address("Address1")) & _
			u.OverrideBlank(address("Address2")) & _
			u.OverrideBlank(address("Address3")) & _
			u.OverrideBlank(address("City")) & _
			u.OverrideBlank(address("State")) & _
			u.OverrideBlank(address("PostalCode")) & _
			u.OverrideBlank(address("Country"))

		Return s.Length > 0

	End Function

    ''' <summary>
    ''' Inserts an address through its own DAL instance, so the shared d and its parameter list are
    ''' left untouched. AddressName defaults to "Address" and Active defaults to 1.
    ''' </summary>
    Protected Function insertAddress(ByVal ownerCompanyKey As Long, ByVal companyKey As Long, ByVal entity As String, ByVal entityKey As Long, ByVal address As Object) As Long
        Dim addressDal As New DAL
        Dim addressName As String = u.OverrideBlank(address("AddressName"), "Address")
        addressDal.RemoveParameters(False)
        addressDal.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, u.DBValue(ownerCompanyKey), 0, 0)
        addressDal.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey, 0), 0, 0)
        addressDal.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(entity), 0, 0)
        addressDal.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(entityKey, 0), 0, 0)
        addressDal.AddParameter("@AddressName", SqlDbType.VarChar, 200, addressName, 0, 0)
        addressDal.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address1"), "")), 0, 0)
        addressDal.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address2"), "")), 0, 0)
        addressDal.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("Address3"), "")), 0, 0)
        addressDal.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(address("City"), "")), 0, 0)
        addressDal.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(address("State"), "")), 0, 0)
        addressDal.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(u.OverrideBlank(address("PostalCode"), "")), 0, 0)
        addressDal.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(address("Country"), "")), 0, 0)
        addressDal.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(address("Active"), 1, "")), 0, 0)
        ' Output parameter that receives the new address key after the insert.
        addressDal.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
		addressDal.ExecNonQuery("sptAddressInsert")
        ' Returns the new key only when there are no errors and a non-negative return value.
        ' Otherwise it returns 0, which callers can treat as failure.
        If addressDal.ErrorCount = 0 AndAlso addressDal.ReturnValue >= 0 Then
            Return u.OverrideNull(addressDal.GetParameterValue("@oIdentity"), 0)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Sends an activity notification using the session's company, user and time zone, with the
    ''' recipients given in dtEmailTo.
    ''' </summary>
    Protected Sub sendActivityEmail(ByVal activityKey As Long, ByVal subject As String, ByVal dtEmailTo As DataTable)
        BusinessObjects.Notifications.sendEmailNotification(s.CompanyKey, s.UserKey, s.TimeZoneIndex, "Activity", activityKey, "Activity", subject, dtEmailTo, False, "", Nothing)
	End Sub

End Class

End Namespace
