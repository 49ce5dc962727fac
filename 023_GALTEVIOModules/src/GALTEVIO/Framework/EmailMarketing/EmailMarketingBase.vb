' Provides the shared base for email-marketing vendor integrations. Subclasses supply the
' vendor-specific campaign, group, member and field operations, while this class loads the
' company's mailing setup and reads the members and deletions to sync from the database. It shapes
' that data into key/value arrays or ASObjects for the vendor and applies vendor responses back to
' local lead and user records. Responses (bouncebacks, opt-outs, clicks, opens) enter through
' processResponse, which picks a handler by type; each handler resolves the vendor member id and
' email to a local Entity/EntityKey row through sptMailingListFindUser, then links an activity or
' changes that record. Every database call starts with d.RemoveParameters before adding its own
' parameters. Fields such as userList, deleteList, mailingSetupDT and fieldMap are state read by
' later calls, so the loaders must run before the properties and getMemberInfo that read them.
Imports GALTEVIO.Modules
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Namespace Global.GALTEVIO.Framework.EmailMarketing

    ''' <summary>
    ''' Each vendor gets a concrete subclass that overrides the MustOverride members; everything
    ''' else here is shared and works against companyKey and userKey.
    ''' </summary>
    Public MustInherit Class EmailMarketingBase
        Inherits RemoteObjectHandler
        Implements IEmailMarketingBase

        ''' <summary>
        ''' processResponse matches its type argument against these strings with an exact,
        ''' case-sensitive Select Case, so any other value runs no handler and returns quietly; note
        ''' the open type is spelled "opens".
        ''' </summary>
        Public Const RESPONSE_TYPE_BB As String = "bounceback"
        Public Const RESPONSE_TYPE_OO As String = "optout"
        Public Const RESPONSE_TYPE_CLICK As String = "click"
        Public Const RESPONSE_TYPE_OPEN As String = "opens"
        Public Const EMAIL_CALLER_UI As String = "UI"
        Public Const EMAIL_CALLER_TM As String = "EmailMarketing - TM"

        ''' <summary>
        ''' The explicit values keep each vendor's number fixed even if the members are reordered.
        ''' </summary>
        Public Enum marketingVendor
            myEmma = 1
            emmaJSON = 2
            mailChimp = 3
            constantContact = 4
        End Enum

        'setup fields
        Protected mailingSetup As Object
        ''' <summary>
        ''' Set only by getMailingSetup when the procedure returns rows, and returned as is by
        ''' getMailingInfo; it stays Nothing until then.
        ''' </summary>
        Protected mailingSetupDT As DataTable
        ''' <summary>
        ''' userList is filled by initUserList and deleteList by initDeleteList; getUserList and
        ''' getDeleteList read Tables(0) from them, so the matching init must run first.
        ''' </summary>
        Protected userList, deleteList As DataSet
        Protected application As String
        Protected activityKey As Long
        ''' <summary>
        ''' Keys are lowercase local field names in the form getMemberInfo produces (for example
        ''' "postal code"), and values are the vendor field names; getMemberInfo drops any field
        ''' with no entry here.
        ''' </summary>
        Protected fieldMap As Hashtable = New Hashtable()
        ''' <summary>
        ''' getFieldInfo increments this before using it, so the first field built gets column_order
        ''' 1 and the order of calls fixes the vendor column order.
        ''' </summary>
        Protected columnOrder As Long = 0
        Protected fieldsJSON As String

        ''' <summary>
        ''' Start of the current request window used by underTheshold; if never set it holds
        ''' Date.MinValue.
        ''' </summary>
        Dim _startTime As Date
        ''' <summary>
        ''' Not incremented anywhere in this class; callers raise it through emmaRequestCounter and
        ''' underTheshold resets it to 0 after a pause.
        ''' </summary>
        Dim _emmaRequestCounter As Integer = 0

        Public MustOverride Function getCampaigns(data As Object) As ASObject Implements IEmailMarketingBase.getCampaigns
        Public MustOverride Sub processCampaigns(data As Object) Implements IEmailMarketingBase.processCampaigns

        Public MustOverride Sub createGroup(data As Object) Implements IEmailMarketingBase.createGroup
        Public MustOverride Sub updateGroups(data As Object) Implements IEmailMarketingBase.updateGroups

        'for adding members from web
        Public MustOverride Sub addMembersToGroup(data As Object) Implements IEmailMarketingBase.addMembersToGroup
        Public MustOverride Sub removeMembersFromGroup(data As Object) Implements IEmailMarketingBase.removeMembersFromGroup

        Public MustOverride Sub addMember(data As Object) Implements IEmailMarketingBase.addMember
        Public MustOverride Sub updateMember(data As Object) Implements IEmailMarketingBase.updateMember
        Public MustOverride Sub deleteMember(data As Object) Implements IEmailMarketingBase.deleteMember

        Public MustOverride Sub addFields() Implements IEmailMarketingBase.addFields

        ''' <summary>
        ''' Uses the CompanyKey in data rather than the companyKey field, and only runs the update
        ''' when that value parses as a Long, so "42" gives "... WHERE CompanyKey = 42" while "abc"
        ''' updates nothing and raises no error.
        ''' </summary>
        Public Sub updateInitialized(data As Object) Implements IEmailMarketingBase.updateInitialized
            Dim companyKeyValue As Long
            d.RemoveParameters()
            If Long.TryParse(data("CompanyKey").ToString, companyKeyValue) Then
                d.ExecNonQuery(CommandType.Text, "UPDATE tMailingSetup SET Initialized = 1 WHERE CompanyKey = " & companyKeyValue.ToString, True)
            End If
        End Sub

        ''' <summary>
        ''' Runs sptMailingSetupGet for companyKey. When d.Populated is true it caches the whole
        ''' first table in mailingSetupDT and returns its first row. Otherwise it returns Nothing
        ''' and leaves mailingSetupDT as it was, so callers must check for Nothing.
        ''' </summary>
        Protected Function getMailingSetup() As DataRow Implements IEmailMarketingBase.getMailingSetup
            Dim obj As DataSet

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)

            obj = d.ExecuteDataset("sptMailingSetupGet")

            If d.Populated Then
                mailingSetupDT = obj.Tables(0)
                Return obj.Tables(0).Rows(0)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Declares no return type, so it returns Object that holds an ArrayList. It asks
        ''' sptMarketingListListGetGroupsPagination for the rows between rowStart and rowEnd and
        ''' keeps only those whose ExternalMarketingKey, passed through u.OverrideBlank with 0, is
        ''' above zero; the raw column value, not the overridden one, goes into the list.
        ''' </summary>
        Protected Function generateMemberListPagination(marketingListKey As Integer, rowStart As Integer, rowEnd As Integer)
            Dim groupIdList As New ArrayList
            Dim obj As DataTable

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MarketingListKey", marketingListKey)
            d.AddParameter("@RowStart", rowStart)
            d.AddParameter("@RowEnd", rowEnd)

            obj = d.ExecuteDataTable("sptMarketingListListGetGroupsPagination")

            For n As Integer = 0 To obj.Rows.Count - 1
                If u.OverrideBlank(obj.Rows(n)("ExternalMarketingKey"), 0, "") > 0 Then
                    groupIdList.Add(obj.Rows(n)("ExternalMarketingKey"))
                End If
            Next
            Return groupIdList
        End Function

        ''' <summary>
        ''' Same filter as generateMemberListPagination, applied to the rows from
        ''' sptMarketingListListGetDeletes for the list, returning the ExternalMarketingKey values
        ''' as an ArrayList.
        ''' </summary>
        Protected Function generateDeleteList(marketingListKey As Integer)
            Dim obj As DataTable
            Dim i As Integer = 0

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MarketingListKey", marketingListKey)

            obj = d.ExecuteDataTable("sptMarketingListListGetDeletes")

            Dim groupList As New ArrayList
            For n As Integer = 0 To obj.Rows.Count - 1
                If u.OverrideBlank(obj.Rows(n)("ExternalMarketingKey"), 0, "") > 0 Then
                    groupList.Add(obj.Rows(n)("ExternalMarketingKey"))
                End If
            Next
            Return groupList
        End Function

        ''' <summary>
        ''' Builds a single mailing_id pair for the vendor; through buildKeyValue the result is a
        ''' two-slot KeyValue array whose last slot is Nothing.
        ''' </summary>
        Protected Function buildCampaigns(mailingId As String) As Object
            Dim campFields(0, 1) As String

            campFields(0, 0) = "mailing_id"
            campFields(0, 1) = mailingId

            Return Me.buildKeyValue(campFields)
        End Function

        ''' <summary>
        ''' Reads UserID, Password and SystemID from the login object and pairs them with the keys
        ''' login, password and emma_account_id, in that order.
        ''' </summary>
        Protected Function getLoginInfo(login As Object) As Object
            Dim loginFields(2, 1) As String

            loginFields(0, 0) = "login"
            loginFields(0, 1) = login("UserID")

            loginFields(1, 0) = "password"
            loginFields(1, 1) = login("Password")

            loginFields(2, 0) = "emma_account_id"
            loginFields(2, 1) = login("SystemID")

            Return Me.buildKeyValue(loginFields)
        End Function

        ''' <summary>
        ''' Keys must be column objects with ColumnName, such as a table's columns. The array gets
        ''' Keys.Count + 1 slots and i only advances for columns that are not IGNORE_ ones, so each
        ''' skipped column leaves one more Nothing slot at the end. Names lose "DEFAULT_" and are
        ''' lowercased, so DEFAULT_FirstName becomes "firstname", and null values become "" through
        ''' u.OverrideNull.
        ''' </summary>
        Protected Function getMemberInfoDR(data As Object, Keys As Object) As Object
            Dim member(Keys.Count) As GALTEVIO.myEmma.KeyValue
            Dim i As Integer = 0

            For Each key In Keys
                If Not key.ColumnName.StartsWith("IGNORE_") Then

                    Dim editedMember As New GALTEVIO.myEmma.KeyValue

                    editedMember.key = key.ColumnName.Replace("DEFAULT_", "").ToLower
                    editedMember.value = u.OverrideNull(data(key.ColumnName), "")

                    member.SetValue(editedMember, i)
                    i = i + 1

                End If

            Next

            Return member
        End Function

        ''' <summary>
        ''' Loads members of vMailingMembers_EMMA for companyKey whose Last_Modified is after
        ''' lastModified and whose DEFAULT_Email is not empty; the 1901 default takes every such
        ''' member. lastModified is implicitly converted to Date, shifted by TimeZone.ToLocalTime
        ''' (which treats an unspecified time as UTC) and turned back into text for the query, so
        ''' the text format follows the current culture.
        ''' </summary>
        Protected Sub initUserList(Optional lastModified As String = "01/01/1901") Implements IEmailMarketingBase.initUserList
            d.RemoveParameters()
            userList = d.ExecuteDataset(CommandType.Text, "SELECT * FROM vMailingMembers_EMMA WHERE IGNORE_ALWAYS_CompanyKey = " & companyKey & " AND Last_Modified > '" & TimeZone.CurrentTimeZone.ToLocalTime(lastModified) & "' AND ISNULL(DEFAULT_Email,'') <> '' ")
        End Sub

        Protected Sub initDeleteList(Optional lastModified As String = "01/01/1901") Implements IEmailMarketingBase.initDeleteList
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LastSync", u.DBDateValue(CDate(lastModified)))
            deleteList = d.ExecuteDataset("sptMarketingListListDeleteLogGet")
        End Sub


        'This function gets all the member details that will be updated or inserted to the web service from the column names that are proper to the web service.
        Protected Function getMemberInfo(data As Object, Optional Keys As Object = Nothing) As Object
            ' Builds the vendor-ready member: each DictionaryEntry in data is filtered, renamed to
            ' the local field form, then translated through fieldMap, and the mapped vendor name,
            ' lowercased, becomes the output key with the original value.
            Dim editedMember As ASObject = New ASObject

            If data.Count > 0 Then
                For Each member As DictionaryEntry In data
                    If Not member.Key.ToString.StartsWith("IGNORE_") Then

                        ' Email, Last_Modified and mx_internal_uid never go out as custom fields;
                        ' the comparisons are exact, so a differently cased key is not excluded
                        ' here.
                        If member.Key <> "DEFAULT_Email" And member.Key <> "Last_Modified" And member.Key <> "mx_internal_uid" Then
                            Dim key As String = member.Key.ToString.Replace("DEFAULT_", "").Replace("_", " ")
                            ' Worked example: DEFAULT_Zip_Code becomes "Zip Code", then "postal
                            ' code", and is looked up as fieldMap("postal code"). The Company
                            ' replacement matches anywhere in the name, so Company_Phone would
                            ' become "company name Phone".
                            key = key.Replace("Company", "company name").Replace("Zip Code", "postal code").Replace("Province", "state/province") 'to account for GALTEVIO/emma differences
                            ' The Middle Name check is case-sensitive and runs after the renames,
                            ' so only a key that ends up exactly as "Middle Name" is dropped.
                            If key <> "Middle Name" Then
                                If fieldMap.Contains(key.ToLower) Then
                                    editedMember.Add(fieldMap(key.ToLower).ToString.ToLower, member.Value)
                                End If

                            End If
                        End If

                    End If
                Next
            End If
            Return editedMember
        End Function

        ''' <summary>
        ''' Builds one vendor field definition: spaces in the short title become underscores
        ''' ("postal code" gives "postal_code"), every field is typed "text", and each call advances
        ''' the shared columnOrder, so calling order sets the column order.
        ''' </summary>
        Protected Function getFieldInfo(shortFieldTitle As String, formDisplayText As String) As Object
            Dim editedMember As ASObject = New ASObject
            columnOrder += 1

            'Key name to return
            editedMember.Add("shortcut_name", shortFieldTitle.Replace(" ", "_"))
            'form display text
            editedMember.Add("display_name", formDisplayText)
            'field type name
            editedMember.Add("field_type", "text")

            editedMember.Add("column_order", columnOrder)

            Return editedMember
        End Function

        'builds the fields and campaigns in the key/value format
        Protected Function buildKeyValue(values As Array) As Object
            ' values must be a two-dimensional array with the key in column 0 and the value in
            ' column 1. The result has GetLength(0) + 1 slots with the last left Nothing; for
            ' example, the three login pairs give four slots.
            Dim fieldsList(values.GetLength(0)) As GALTEVIO.myEmma.KeyValue

            For n As Integer = 0 To values.GetLength(0) - 1
                Dim field As New GALTEVIO.myEmma.KeyValue

                field.key = values(n, 0)
                field.value = values(n, 1)

                fieldsList.SetValue(field, n)
            Next

            Return fieldsList
        End Function

        ''' <summary>
        ''' Every path returns True; the Else branch first pauses. And binds tighter than Or, so the
        ''' test reads (under a minute and at most 100 requests) Or (a minute or more and no
        ''' requests). For example, 30 seconds into a window with the counter at 101, or 70 seconds
        ''' in with the counter at 5, the thread sleeps 95 seconds, then starts a new window with
        ''' the counter at 0.
        ''' </summary>
        Public Function underTheshold() As Boolean

            If DateDiff(DateInterval.Minute, _startTime, Now) < 1 And _emmaRequestCounter <= 100 _
             Or (DateDiff(DateInterval.Minute, _startTime, Now) >= 1 And _emmaRequestCounter = 0) Then
                Return True
            Else
                Threading.Thread.Sleep(95000)
                _startTime = Now
                _emmaRequestCounter = 0
                Return True
            End If

        End Function

        ''' <summary>
        ''' userList is Nothing until initUserList runs, so reading this first raises a
        ''' NullReferenceException.
        ''' </summary>
        Public ReadOnly Property getUserList As DataTable Implements IEmailMarketingBase.getUserList
            Get
                Return userList.Tables(0)
            End Get
        End Property

        ''' <summary>
        ''' deleteList is Nothing until initDeleteList runs, so reading this first raises a
        ''' NullReferenceException.
        ''' </summary>
        Public ReadOnly Property getDeleteList As DataTable Implements IEmailMarketingBase.getDeleteList
            Get
                Return deleteList.Tables(0)
            End Get
        End Property

        ''' <summary>
        ''' Nothing until getMailingSetup has found at least one row.
        ''' </summary>
        Public ReadOnly Property getMailingInfo As DataTable Implements IEmailMarketingBase.getMailingInfo
            Get
                Return mailingSetupDT
            End Get
        End Property

        ''' <summary>
        ''' Reads the in-memory mailingSetup; updateInitialized writes only to the database, so this
        ''' value does not change until mailingSetup is loaded again.
        ''' </summary>
        Public ReadOnly Property isInitialized As Boolean Implements IEmailMarketingBase.isInitialized
            Get
                Return u.DBBool(mailingSetup("Initialized"))
            End Get
        End Property

        Public ReadOnly Property lastSync As Date Implements IEmailMarketingBase.lastSync
            Get
                ' A null LastSync falls back to the same 1901 date that initUserList and
                ' initDeleteList use as their default, so a company that has never synced takes
                ' every record; the string is implicitly converted to Date on return.
                Return u.OverrideNull(mailingSetup("LastSync"), "01/01/1901")
            End Get
        End Property

        ''' <summary>
        ''' underTheshold measures its one-minute window from this value.
        ''' </summary>
        Public Property startTime As Date Implements IEmailMarketingBase.startTime
            Set(ByVal value As Date)
                _startTime = value
            End Set
            Get
                Return _startTime
            End Get
        End Property

        ''' <summary>
        ''' Callers add to this after each vendor request; underTheshold compares it with 100 and
        ''' resets it.
        ''' </summary>
        Public Property emmaRequestCounter As Integer
            Set(ByVal value As Integer)
                _emmaRequestCounter = value
            End Set
            Get
                Return _emmaRequestCounter
            End Get
        End Property

        ''' <summary>
        ''' Does nothing for entityKey of zero or less. Otherwise runs sptMarketingListListDelete
        ''' for the entity with the acting userKey and application; the activityKey argument is not
        ''' passed on. Return values -1 and -2 become exceptions, other negative values pass
        ''' silently, and a nonzero d.ErrorCount skips the checks.
        ''' </summary>
        Private Sub removeDBMember(entity As String, entityKey As Long, activityKey As Long)
            If entityKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Application", application)
                d.ExecNonQuery("sptMarketingListListDelete")

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            Throw New Exception("The email system could not be updated.")
                        ElseIf d.ReturnValue = -2 Then
                            Throw New Exception("The email system could not be inserted.")
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loads the acting user's DBSession so the delete can be logged under that user, then
        ''' deletes a lead or a contact according to entity; any other entity value deletes nothing.
        ''' </summary>
        Private Sub deleteDBMember(entity As String, entityKey As Long, activitykey As Long)
            Dim fn As New GALTEVIO.Framework.Functions
            Dim origUser As New GALTEVIO.Framework.DBSession

            origUser.Load("user", userKey)
            Dim userOwner As String = ""
            Dim userCreated As String = ""

            If entityKey > 0 Then

                Select Case entity
                    Case "tUserLead"
                        d.RemoveParameters()
                        d.AddParameter("@UserLeadKey", entityKey)
                        ' The lead's name and owner are read before the delete, because the log
                        ' message needs them after the row is gone.
                        Dim leadRow As DataRow = d.ExecuteDataRow("sptUserLeadGet")
                        userOwner = u.OverrideBlank(leadRow("FirstName")) & " " & u.OverrideBlank(leadRow("LastName"))
                        userCreated = fn.GetUserName(u.OverrideBlank(leadRow("OwnerKey"), 0, ""))

                        d.RemoveParameters()
                        d.AddParameter("@UserLeadKey", entityKey)
                        d.AddParameter("@UserKey", userKey)
                        d.ExecNonQuery("sptUserLeadDelete")
                    Case "tUser"
                        Dim userInfo As DataRow = fn.GetUserRow(entityKey)
                        userOwner = fn.GetUserName(entityKey)
                        ' A contact with no OwnerKey above zero leaves userCreated empty in the
                        ' log entry.
                        If u.OverrideNull(userInfo("OwnerKey"), 0) > 0 Then
                            userCreated = fn.GetUserName(userInfo("OwnerKey"))
                        End If

                        d.RemoveParameters()
                        d.AddParameter("@UserKey", entityKey)
                        d.AddParameter("@ModifiedByKey", userKey)
                        d.AddParameter("@Application", application)
                        d.ExecNonQuery("sptUserDeleteContact")

                End Select

                ' Only a call with no errors and a non-negative return value is logged as
                ' "Contact" or "Lead"; a negative return skips the log and raises nothing.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then

                    Else
                        If entity = "tUser" Then
                            fn.LogEvent(origUser, "Contact", entityKey, "Deleted", 0, "Contact " & userOwner & " was deleted", userCreated)
                        Else
                            fn.LogEvent(origUser, "Lead", entityKey, "Deleted", 0, "Lead " & userOwner & " was deleted", userCreated)
                        End If
                    End If
                End If

            End If

        End Sub

        ''' <summary>
        ''' key is an entity letter followed by a numeric id: "L123" updates lead 123 and "U45"
        ''' updates user 45. Any other letter, or a rest that does not parse as Long (for example
        ''' "L" alone or "Lx1"), changes nothing. Single quotes in message are doubled so it stays
        ''' one SQL string literal.
        ''' </summary>
        Protected Sub updateDBMemberMessage(key As String, message As String)
            If key.Length > 0 Then
                Dim entity As String = key.Substring(0, 1)
                Dim entityKey As String = key.Substring(1, key.Length - 1)
                Dim entityKeyValue As Long
                If Long.TryParse(entityKey, entityKeyValue) Then
                    Select Case entity
                        Case "L"
                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET MarketingMessage = '" & message.Replace("'", "''") & "' WHERE UserLeadKey = " & entityKeyValue.ToString, True)
                        Case "U"
                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET MarketingMessage = '" & message.Replace("'", "''") & "' WHERE UserKey = " & entityKeyValue.ToString, True)
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deactivates the record by setting Active = 0. The WHERE clause also requires the
        ''' record's company to match companyKey (CompanyKey for leads, OwnerCompanyKey for users),
        ''' so ids from another company are not changed; unknown entity values reach the
        ''' return-value check without running an update.
        ''' </summary>
        Private Sub updateDBMember(entity As String, entityKey As Long, activityKey As Long)
            If entityKey > 0 Then
                Select Case entity
                    Case "tUserLead"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET Active = 0 WHERE CompanyKey = " & companyKey.ToString & " AND UserLeadKey = " & entityKey, True)
                    Case "tUser"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET Active = 0 WHERE OwnerCompanyKey = " & companyKey.ToString & " AND UserKey = " & entityKey, True)
                End Select

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            Throw New Exception("The email system could not be updated. (method: updateDBMember code: - 1)")
                        ElseIf d.ReturnValue = -2 Then
                            Throw New Exception("The email system could not be inserted. (method: updateDBMember code: - 2)")
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Marks the record DoNotEmail = 1, with the same company scoping and -1/-2 error mapping
        ''' as updateDBMember.
        ''' </summary>
        Private Sub updateDBMemberEmailPreference(entity As String, entityKey As Long)
            If entityKey > 0 Then
                Select Case entity
                    Case "tUserLead"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET DoNotEmail = 1 WHERE CompanyKey = " & companyKey.ToString & " AND UserLeadKey = " & entityKey, True)
                    Case "tUser"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET DoNotEmail = 1 WHERE OwnerCompanyKey = " & companyKey.ToString & " AND UserKey = " & entityKey, True)
                End Select

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            Throw New Exception("The email system could not be updated. (method: updateDBMemberEmailPrefence code: -1)")
                        ElseIf d.ReturnValue = -2 Then
                            Throw New Exception("The email system could not be inserted. (method: updateDBMemberEmailPrefence code: -2)")
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs sptActivityUpdateEmailMarketing and uses its return value as the new activity key.
        ''' A negative return throws. When d.ErrorCount is nonzero the method returns 0, the default
        ''' of the local activityKey, which hides the activityKey field.
        ''' </summary>
        Protected Function addActivity(subject As String, activityDate As Date) As Long
            Dim activityKey As Long

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ActivityDate", activityDate)
            d.AddParameter("@Subject", subject)
            d.ExecNonQuery("sptActivityUpdateEmailMarketing")

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Throw New Exception("The activity could not be inserted")
                Else
                    activityKey = d.ReturnValue
                End If
            Else

            End If

            Return activityKey
        End Function

        ''' <summary>
        ''' Inserts the activity-entity link, then calls Activity.updateEntityLatest for the entity;
        ''' that call runs even when d.ErrorCount is nonzero.
        ''' </summary>
        Private Sub addActivityLink(activityKey As Long, entity As String, entityKey As Long)
            d.RemoveParameters()
            d.AddParameter("@ActivityKey", activityKey)
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@Action", "insert")
            d.ExecNonQuery("sptActivityLinkUpdate")

            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Throw New Exception("The activityLink could not be inserted")
                End If
            End If

            Dim activityFuncs As New GALTEVIO.Modules.sales.Activity
            activityFuncs.updateEntityLatest(entity, entityKey)

        End Sub

        ''' <summary>
        ''' Dispatches on type; an unknown type does nothing. Only the click path reads data, taking
        ''' MailingName and MailingDate from it, so a click call with data left as Nothing fails.
        ''' Any handler exception is rewrapped with its message and a trailing "||0|System".
        ''' </summary>
        Protected Sub processResponse(ByRef members As Object, type As String, Optional action As String = "", Optional activityKey As Long = -1, Optional forEachClick As Boolean = False, Optional data As Object = Nothing)
            Try
                Select Case type
                    Case RESPONSE_TYPE_BB
                        Call bbHandler(members, activityKey, action)
                    Case RESPONSE_TYPE_OO
                        Call ooHandler(members, activityKey, action)
                    Case RESPONSE_TYPE_CLICK
                        Call clickHandler(members, activityKey, forEachClick, data("MailingName"), data("MailingDate"))
                    Case RESPONSE_TYPE_OPEN
                        Call openHandler(members, activityKey)
                End Select
            Catch ex As Exception
                Throw New Exception("Method: processXML Msg: In Exception  LoadXML:  Msg: " & ex.Message & "||0|System")
            End Try
        End Sub

        ''' <summary>
        ''' Acts only on members with a member_id, an email and a delivery_type of "hard" or "soft"
        ''' that resolve to a local EntityKey above zero. action is lowercased, then "remove",
        ''' "deactivate" or "delete" changes the record, while "" links the bounce activity and sets
        ''' DoNotEmail; any other action does nothing.
        ''' </summary>
        Private Sub bbHandler(members As Object, activityKey As Long, action As String)
            Try
                For Each member In members
                    If IsNothing(member) = False Then
                        ' member_id is held as a String but getMailingUserInfo takes a Long, so a
                        ' non-numeric id fails the implicit conversion and stops the loop through
                        ' the Catch.
                        Dim externalMarketingKey As String = member("member_id")
                        If externalMarketingKey.Length > 0 Then
                            If u.OverrideBlank(member("email")).Length > 0 Then
                                If u.OverrideBlank(member("delivery_type")) = "hard" Or u.OverrideBlank(member("delivery_type")) = "soft" Then
                                    Dim userData = getMailingUserInfo(externalMarketingKey, member("email"))

                                    If u.OverrideBlank(userData("EntityKey"), 0, "") > 0 Then
                                        Select Case action.ToLower
                                            Case "remove"
                                                removeDBMember(userData("Entity"), userData("EntityKey"), activityKey)
                                            Case "deactivate"
                                                updateDBMember(userData("Entity"), userData("EntityKey"), activityKey)
                                            Case "delete"
                                                deleteDBMember(userData("Entity"), userData("EntityKey"), activityKey)
                                            Case ""
                                                addActivityLink(activityKey, userData("Entity"), userData("EntityKey"))
                                                updateDBMemberEmailPreference(userData("Entity"), userData("EntityKey"))
                                        End Select

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Method: bbXMLHandler Msg: In Exception Exception XML:   Msg: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Same member resolution and action table as bbHandler, but every opt-out counts, whatever
        ''' its delivery type.
        ''' </summary>
        Private Sub ooHandler(members As Object, activityKey As Long, action As String)
            Try
                For Each member In members
                    If IsNothing(member) = False Then
                        Dim externalMarketingKey As String = member("member_id")
                        If externalMarketingKey.Length > 0 Then
                            If u.OverrideBlank(member("email")).Length > 0 Then
                                Dim userData = getMailingUserInfo(externalMarketingKey, member("email"))

                                If u.OverrideBlank(userData("EntityKey"), 0, "") > 0 Then
                                    Select Case action.ToLower
                                        Case "remove"
                                            removeDBMember(userData("Entity"), userData("EntityKey"), activityKey)
                                        Case "deactivate"
                                            updateDBMember(userData("Entity"), userData("EntityKey"), activityKey)
                                        Case "delete"
                                            deleteDBMember(userData("Entity"), userData("EntityKey"), activityKey)
                                        Case ""
                                            addActivityLink(activityKey, userData("Entity"), userData("EntityKey"))
                                            updateDBMemberEmailPreference(userData("Entity"), userData("EntityKey"))
                                    End Select
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Method: ooXMLHandler Msg: In Exception Exception XML:  Msg: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Links each matched member to a click activity. With forEachClick, each matched member
        ''' gets its own new activity "Click For &lt;mailingName&gt;" dated mailingDate; for
        ''' example, three matched members give three activities and three links. Without it, all
        ''' members share the passed activityKey.
        ''' </summary>
        Private Sub clickHandler(members As Object, activityKey As Long, forEachClick As Boolean, mailingName As String, mailingDate As Date)
            Try
                For Each member In members
                    If IsNothing(member) = False Then
                        Dim externalMarketingKey As String = member("member_id")
                        If externalMarketingKey.Length > 0 Then
                            If u.OverrideBlank(member("email")).Length > 0 Then
                                Dim userData = getMailingUserInfo(externalMarketingKey, member("email"))

                                If u.OverrideBlank(userData("EntityKey"), 0, "") > 0 Then
                                    If forEachClick Then
                                        activityKey = addActivity("Click For " & mailingName, mailingDate)
                                    End If
                                    addActivityLink(activityKey, userData("Entity"), userData("EntityKey"))
                                End If
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Method: clickXMLHandler Msg: In Exception Exception XML:   Msg: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Unlike the other handlers it does not require an email before the lookup; every member
        ''' that resolves to a local EntityKey above zero is linked to the single activityKey.
        ''' </summary>
        Private Sub openHandler(members As Object, activityKey As Long)
            Try
                For Each member In members
                    If IsNothing(member) = False Then
                        Dim externalMarketingKey As String = member("member_id")
                        If externalMarketingKey.Length > 0 Then

                            Dim userData = getMailingUserInfo(externalMarketingKey, member("email"))

                            If u.OverrideBlank(userData("EntityKey"), 0, "") > 0 Then
                                addActivityLink(activityKey, userData("Entity"), userData("EntityKey"))
                            End If

                        End If
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Method: openXMLHandler Msg: In Exception Exception XML:  Msg: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Finds the local lead or user for a vendor member by company, external key and email
        ''' through sptMailingListFindUser; the handlers read its Entity and EntityKey columns.
        ''' </summary>
        Private Function getMailingUserInfo(memberId As Long, email As String) As DataRow
            d.RemoveParameters()
            d.AddParameter("CompanyKey", companyKey)
            d.AddParameter("ExternalMarketingKey", memberId)
            d.AddParameter("Email", email)
            Return d.ExecuteDataRow("sptMailingListFindUser")
        End Function

    End Class

End Namespace
