' Turns a JSON POST from Hubspot into a lead for the user who owns it, plus a follow-up activity,
' and writes a numeric status code as the whole response. Page_Load deserializes the body into
' parms, finds the owner's user key from the local part of the owner email, and passes that key to
' s.Load; every later step reads s.CompanyKey and s.UserKey. The steps then run in a fixed order:
' validateLead, addLead, addActivity. validateLead may set companyTypeKey for addLead, and addLead
' sets leadKey for updateCustomFields and addActivity. The response is "1" on success, "-1" for a
' missing owner or a failed validation, "-2" if the lead save throws, and "-3" if the activity
' save throws.
Imports System.Web
Imports com.TheSilentGroup
Imports GALTEVIO.Framework.Converters

Namespace Services
    Public Class web_to_lead_hubspot
        Inherits Framework.Page

        Private jsonSer As New WJsonSerializer()

        'Set default return URLs
        Dim errorReturnURL As String = ""
        Dim successReturnURL As String = ""
        ''' <summary>
        ''' Holds the deserialized body for every method. Values are read by nesting, as
        ''' parms("properties")("field")("value"), and the owner is read as
        ''' parms("associated-owner")("email").
        ''' </summary>
        Private parms As Fluorine.ASObject
        Private sourceKey As Long
        ''' <summary>
        ''' Set only by validateLead when a company_type value is posted. Otherwise it stays 0, and
        ''' addLead sends that 0.
        ''' </summary>
        Private companyTypeKey As Long
        Private oppProjectTypeKey As Long
        ''' <summary>
        ''' Set from the return value of sptUserLeadUpdate in addLead. It is used afterwards by
        ''' updateCustomFields and by the call to addActivity.
        ''' </summary>
        Private leadKey As Long
        Private activityFolderKey As Long
        Private activityTypeKey As Long
        Private activityAssignedUserKey As Long
        Private activityReminderMinutes As Short
        Dim asAPI As Boolean = False


        ''' <summary>
        ''' Each early exit writes "-1" and returns before any lead is touched, so a rejected owner
        ''' never creates data.
        ''' </summary>
        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            LogError("***WEB TO LEAD HUBSPOT***")

            ' Reads the whole request body as UTF-8 before parsing; nothing else in the page reads
            ' Request.InputStream.
            Dim reader As New IO.StreamReader(Request.InputStream, System.Text.Encoding.UTF8)
            parms = jsonSer.DeserializeObject(reader.ReadToEnd())

            LogError("JSON received")
            LogError("Parms count is " & parms.Count.ToString)

            Dim userEmail As String = u.OverrideBlank(parms("associated-owner")("email"), "")               'This is the user associated on Hubspot as the lead owner

            ' A blank owner email, or one with no "@", is rejected. The check is needed because
            ' the next step cuts the string at the "@".
            If userEmail.Length = 0 OrElse InStr(userEmail, "@", CompareMethod.Text) = 0 Then
                LogError("No UserID included on POST")
                Response.Write("-1")
                Return
            End If

            'Get the user key from tUser
            d.RemoveParameters()
            ' InStr is 1-based, so "ab@x" gives 3, and Substring(0, 3 - 1) yields "ab". The user
            ' is looked up by that local part only, never by the domain.
            d.AddParameter("@UserID", userEmail.Substring(0, InStr(userEmail, "@", CompareMethod.Text) - 1))

            Dim userRow As DataRow = d.ExecuteDataRow("sptUserGetByID")

            If Not d.Populated Then
                LogError("Nothing returned from sptUserGetByID")
                Response.Write("-1")
                Return
            Else
                ' A null UserKey becomes 0 and is rejected the same way as a missing row.
                Dim userKey As Long = u.OverrideNull(userRow("UserKey"), 0L)
                If userKey = 0 Then
                    LogError("UserKey from sptUserGetByID is 0")
                    Response.Write("-1")
                    Return
                Else
                    s.Load("user", userKey)
                End If
            End If

            LogError("Getting ready to validate the lead")

            ' The steps are nested, so a failure at one stage skips all later ones, and each stage
            ' has its own status code.
            If validateLead() Then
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
        ''' The email is checked only when one is present, so a lead with no email passes. A
        ''' company_type is required to match a name known for the owner's company.
        ''' </summary>
        Private Function validateLead() As Boolean

            LogError("validateLead 1")

            ' Check for required values
            If u.OverrideBlank(parms("properties")("email")("value")).Length > 0 Then

                LogError("validateLead 2")

                If Not u.ValidateEMail(CStr(parms("properties")("email")("value")), "") Then
                    LogError("No Email address was included")
                    Return False
                End If
            End If

            LogError("validateLead 3")

            ' ContainsKey guards a payload that has no company_type property at all; an empty
            ' value is skipped the same way.
            If parms("properties").ContainsKey("company_type") AndAlso u.OverrideBlank(parms("properties")("company_type")("value")).Length > 0 Then

                LogError("validateLead 4")

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@CompanyTypeName", parms("properties")("company_type")("value"))

                LogError("validateLead 5")

                row = d.ExecuteDataRow("sptCompanyTypeGetByName")

                ' An unknown company type name rejects the whole lead, which Page_Load reports as
                ' "-1".
                If Not d.Populated Then
                    LogError("No matching Company Type found in AZ database")
                    Return False
                End If

                LogError("validateLead 6")

                'Just get the CompanyType for now.  Get the CompanySource later
                companyTypeKey = u.OverrideNull(row("CompanyTypeKey"), 0L)
            End If

            Return True

        End Function
        ''' <summary>
        ''' Any exception in here, including one from updateCustomFields, is caught and turned into
        ''' False. A lead row may already be saved when False comes back.
        ''' </summary>
        Private Function addLead() As Boolean

            Try

                'Determine if a Lead was included on the Post.  If so, grab the UserLeadKey.  Otherwise insert.
                Dim activeUserLeadKey As Long = 0
                ' activeUserLeadKey stays 0 when no email is posted or none matches. The existing
                ' comment treats that 0 as the insert case for sptUserLeadUpdate.
                If u.OverrideBlank(parms("properties")("email")("value")).Length > 0 Then

                    ' The match is scoped to the owner's company, so the same email in another
                    ' company is not reused. If several rows match, the first one is taken.
                    Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "Select UserLeadKey from tUserLead (nolock) Where CompanyKey = " & s.CompanyKey & " and Email = " & u.SQLValueSafe(parms("properties")("email")("value"), True))

                    If d.Populated Then
                        activeUserLeadKey = CLng(dv(0)("UserLeadKey"))
                    End If
                End If

                ' First Name
                LogError("Checking first name")
                Dim firstName As String = ""
                ' The test is on the property object, and then its "value" is read. Each field
                ' absent from the payload stays "" and is not sent as null.
                If u.OverrideBlank(parms("properties")("firstname"), "").Length > 0 Then
                    LogError("Firstname exist")
                    firstName = parms("properties")("firstname")("value").ToString()

                End If

                ' Last Name
                LogError("Checking last name")
                Dim lastName As String = ""
                If u.OverrideBlank(parms("properties")("lastname"), "").Length > 0 Then
                    LogError("Lastname exist")
                    lastName = parms("properties")("lastname")("value").ToString()
                End If

                ' Phone
                LogError("Checking phone")
                Dim phoneNumber As String = ""
                If u.OverrideBlank(parms("properties")("phone"), "").Length > 0 Then
                    LogError("Phone exist")
                    phoneNumber = parms("properties")("phone")("value").ToString()
                End If

                ' Email
                LogError("Checking email")
                Dim userEmail As String = ""
                If u.OverrideBlank(parms("properties")("email"), "").Length > 0 Then
                    LogError("Email exist")
                    userEmail = parms("properties")("email")("value").ToString()
                End If

                ' Comments
                LogError("Checking comments")
                Dim userComments As String = ""
                If u.OverrideBlank(parms("properties")("comments"), "").Length > 0 Then
                    LogError("Comments exist")
                    userComments = parms("properties")("comments")("value").ToString()
                End If

                LogError("Done checking Hubspot fields")

                ' Only the name, phone, email, comments and company type come from the payload.
                ' The other columns are sent as DBNull, the DoNot flags as 0, and Active as 1.
                d.RemoveParameters()
                d.AddParameter("@UserLeadKey", activeUserLeadKey)
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@FirstName", firstName)
                d.AddParameter("@MiddleName", DBNull.Value)
                d.AddParameter("@LastName", lastName)
                d.AddParameter("@Salutation", DBNull.Value)
                d.AddParameter("@Phone1", phoneNumber)
                d.AddParameter("@Phone2", DBNull.Value)
                d.AddParameter("@Cell", DBNull.Value)
                d.AddParameter("@Fax", DBNull.Value)
                d.AddParameter("@Pager", DBNull.Value)
                d.AddParameter("@Title", DBNull.Value)
                d.AddParameter("@Email", userEmail)
                d.AddParameter("@CompanyName", DBNull.Value)
                d.AddParameter("@CompanyPhone", DBNull.Value)
                d.AddParameter("@CompanyFax", DBNull.Value)
                d.AddParameter("@CompanyWebsite", DBNull.Value)
                d.AddParameter("@CompanySourceKey", DBNull.Value)
                ' companyTypeKey is 0 unless validateLead found a matching company type.
                d.AddParameter("@CompanyTypeKey", u.OverrideBlank(companyTypeKey, 0L))
                d.AddParameter("@OppSubject", DBNull.Value)
                d.AddParameter("@OppAmount", DBNull.Value)
                d.AddParameter("@OppProjectTypeKey", DBNull.Value)
                d.AddParameter("@OppDescription", DBNull.Value)
                d.AddParameter("@ContactMethod", DBNull.Value)
                d.AddParameter("@DoNotCall", 0)
                d.AddParameter("@DoNotEmail", 0)
                d.AddParameter("@DoNotMail", 0)
                d.AddParameter("@DoNotFax", 0)
                d.AddParameter("@Active", 1)
                d.AddParameter("@UserCustomFieldKey", DBNull.Value)
                d.AddParameter("@CompanyCustomFieldKey", DBNull.Value)
                d.AddParameter("@UserKey", s.UserKey)
                d.AddParameter("@TimeZoneIndex", s.TimeZoneIndex)
                d.AddParameter("@OwnerKey", DBNull.Value)
                d.AddParameter("@CMFolderKey", DBNull.Value)
                d.AddParameter("@Department", DBNull.Value)
                d.AddParameter("@UserRole", DBNull.Value)
                d.AddParameter("@Assistant", DBNull.Value)
                d.AddParameter("@AssistantPhone", DBNull.Value)
                d.AddParameter("@AssistantEmail", DBNull.Value)
                d.AddParameter("@Birthday", DBNull.Value)
                d.AddParameter("@SpouseName", DBNull.Value)
                d.AddParameter("@Children", DBNull.Value)
                d.AddParameter("@Anniversary", DBNull.Value)
                d.AddParameter("@Hobbies", DBNull.Value)
                ' Comments is typed as SqlDbType.Text, unlike the other string parameters, whose
                ' type is left to AddParameter.
                d.AddParameter("@Comments", SqlDbType.Text, userComments)
                d.AddParameter("@GLCompanyKey", DBNull.Value)
                d.ExecNonQuery("sptUserLeadUpdate")

                ' The return value is taken as the saved lead's key. That is the existing key on
                ' an update and the new one on an insert, and both following steps depend on it.
                leadKey = d.ReturnValue

                ' Runs after the save because it needs leadKey to write the custom field set keys
                ' onto the tUserLead row.
                updateCustomFields(leadKey)

                Return True

            Catch ex As Exception

                LogError("Error in web_to_lead_hubspot.addLead")
                LogError(ex.Message)

                Return False

            End Try

        End Function
        ''' <summary>
        ''' Creates a "1-High" activity with the subject "Demo Requested" for the owner, who is both
        ''' assignee and originator, and then links it to the lead. Any exception returns False,
        ''' which becomes "-3"; the lead itself is kept.
        ''' </summary>
        Private Function addActivity(ByVal leadKey As Long) As Boolean

            Try

                d.RemoveParameters()
                d.AddParameter("@ActivityKey", 0)
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@UserKey", s.UserKey)
                d.AddParameter("@ParentActivityKey", 0)
                d.AddParameter("@RootActivityKey", 0)
                d.AddParameter("@Private", DBNull.Value)
                d.AddParameter("@Type", DBNull.Value)
                d.AddParameter("@Priority", "1-High")
                d.AddParameter("@Subject", u.DBValue("Demo Requested"))
                d.AddParameter("@ContactCompanyKey", DBNull.Value)
                d.AddParameter("@ContactKey", DBNull.Value)
                d.AddParameter("@UserLeadKey", leadKey)
                d.AddParameter("@LeadKey", DBNull.Value)
                d.AddParameter("@ProjectKey", DBNull.Value)
                d.AddParameter("@TaskKey", DBNull.Value)
                d.AddParameter("@CMFolderKey", DBNull.Value)
                d.AddParameter("@StandardActivityKey", DBNull.Value)
                d.AddParameter("@ActivityTypeKey", DBNull.Value)
                d.AddParameter("@AssignedUserKey", s.UserKey)
                d.AddParameter("@OriginatorUserKey", s.UserKey)
                d.AddParameter("@VisibleToClient", 0)
                d.AddParameter("@Outcome", 1)
                ' The date is built as month/day/year with no zero padding and is sent as a
                ' SmallDateTime. It uses Today with no time of day.
                d.AddParameter("@ActivityDate", SqlDbType.SmallDateTime, Today.Month.ToString & "/" & Today.Day.ToString & "/" & Today.Year)
                d.AddParameter("@StartTime", DBNull.Value)
                d.AddParameter("@EndTime", DBNull.Value)
                d.AddParameter("@ReminderMinutes", 0)
                d.AddParameter("@Completed", 0)
                d.AddParameter("@DateCompleted", DBNull.Value)
                d.AddParameter("@Notes", DBNull.Value)
                d.AddParameter("@ActivityEntity", "Activity")
                d.AddParameter("@GLCompanyKey", DBNull.Value)
                d.ExecNonQuery("sptActivityUpdate")

                ' The new activity's key, from the procedure's return value. The link call below
                ' needs it.
                Dim activityKey As Long = d.ReturnValue

                'Link it
                d.RemoveParameters()
                ' Ties the activity to the tUserLead row by entity name and key, using the
                ' LIST_ITEM_INSERT action.
                d.AddParameter("@ActivityKey", activityKey)
                d.AddParameter("@Entity", "tUserLead")
                d.AddParameter("@EntityKey", leadKey)
                d.AddParameter("@Action", LIST_ITEM_INSERT)
                d.ExecNonQuery("sptActivityLinkUpdate")

                Return True

            Catch ex As Exception

                LogError("Error in web_to_lead_hubspot.addActivity")
                LogError(ex.Message)

                Return False

            End Try

        End Function
        ''' <summary>
        ''' Runs three passes over one CustomFields object: Contact, Company and Lead field sets,
        ''' each read with its own prefix. A pass saves and records its field set only when
        ''' formHasValues is True. Each pass resets the field set key and prefix and calls GetData
        ''' again before it checks values, so the order of those calls matters.
        ''' </summary>
        Private Sub updateCustomFields(ByVal key As Long)

            Dim cf As New Framework.Controls.CustomFields
            cf.Session = s
            cf.GetFieldSetKey("Contact", s.CompanyKey)
            cf.Prefix = "CF_Contact_"
            cf.GetData()

            ' When no field with this prefix has a value, nothing is created, and
            ' UserCustomFieldKey keeps whatever sptUserLeadUpdate stored.
            If cf.formHasValues() Then
                cf.CreateNew()
                cf.ReadFromForm()
                cf.Validated = True
                cf.UpdateDatabase()
                Dim fieldSetKey As Long = cf.ObjectFieldSetKey
                d.RemoveParameters()
                ' Stores the key of the field set just saved onto the lead. key is the leadKey
                ' that addLead passes in.
                d.ExecNonQuery(CommandType.Text, "Update tUserLead Set UserCustomFieldKey = " & fieldSetKey & " Where UserLeadKey = " & key, True)
            End If

            cf.GetFieldSetKey("Company", s.CompanyKey)
            cf.Prefix = "CF_Company_"
            cf.GetData()

            If cf.formHasValues() Then
                cf.CreateNew()
                cf.ReadFromForm()
                cf.Validated = True
                cf.UpdateDatabase()
                Dim fieldSetKey As Long = cf.ObjectFieldSetKey
                d.RemoveParameters()
                ' Same pattern as the Contact pass, writing into CompanyCustomFieldKey instead.
                d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CompanyCustomFieldKey = " & fieldSetKey & " Where UserLeadKey = " & key, True)
            End If

            ' The "Lead" field set is read with the "CF_Opportunity_" prefix, and its key goes
            ' into OppCustomFieldKey.
            cf.GetFieldSetKey("Lead", s.CompanyKey)
            cf.Prefix = "CF_Opportunity_"
            cf.GetData()

            If cf.formHasValues() Then
                cf.CreateNew()
                cf.ReadFromForm()
                cf.Validated = True
                cf.UpdateDatabase()
                Dim fieldSetKey As Long = cf.ObjectFieldSetKey
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "Update tUserLead Set OppCustomFieldKey = " & fieldSetKey & " Where UserLeadKey = " & key, True)
            End If

        End Sub

    End Class

End Namespace
