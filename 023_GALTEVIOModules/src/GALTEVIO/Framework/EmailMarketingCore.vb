' Synchronises a company's contacts and leads with a SOAP email-marketing service, and pulls
' campaign results back into the database. The constructor loads or receives the company's mailing
' setup record. Its login columns feed getLoginInfo on every web-service call, and its flag
' columns steer processCampaigns. Outbound, member rows from vMailingMembers_EMMA become key/value
' arrays sent one member at a time, while addMembersToGroup pages group membership 500 rows at a
' time and then applies pending deletes. Inbound, processCampaigns fetches bounce, opt-out, click
' and open XML per mailing through makeWSCall, and processXML hands each reply to a handler that
' splits remote ids such as L151510 into a table letter and key before updating records or linking
' activities.
Imports GALTEVIO.Modules
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Xml
Imports com.TheSilentGroup

Namespace Global.GALTEVIO.Framework
    Partial Public Class EmailMarketingCore
        Implements EmailMarketing.IEmailMarketingBase

        ''' <summary>
        ''' Web-service proxy created once per instance; every remote call goes through it, with
        ''' credentials rebuilt from mailingSetup on each call.
        ''' </summary>
        Private myEmmaWS As New GALTEVIO.myEmma.emmaRemoteService_Service
        ''' <summary>
        ''' Setup record indexed by column name: UserID, Password and SystemID, the Initialized and
        ''' LastSync values, and the processing flags. It is either the row getMailingSetup returns
        ''' or the object the caller passes in, and most remote methods reload it when it is
        ''' Nothing.
        ''' </summary>
        Private mailingSetup As Object
        ''' <summary>
        ''' Set only when getMailingSetup finds data, so getMailingInfo returns Nothing when the
        ''' constructor was given an email system object.
        ''' </summary>
        Private mailingSetupDT As DataTable
        ''' <summary>
        ''' Filled by initUserList and initDeleteList; the getUserList and getDeleteList properties
        ''' read table 0, so they throw a NullReferenceException if read before the matching init
        ''' call.
        ''' </summary>
        Private userList As DataSet
        Private deleteList As DataSet
        Private application As String
        ''' <summary>
        ''' Shared data-access object whose parameter list is instance state, so every query below
        ''' starts with RemoveParameters and reads ErrorCount and ReturnValue straight after
        ''' executing.
        ''' </summary>
        Private d As DAL
        Private u As New Utilities
        ''' <summary>
        ''' companyKey scopes every query; userKey is sent as the acting user to stored procedures
        ''' and loads the session used for event logging in deleteDBMember.
        ''' </summary>
        Private companyKey As Long
        Private userKey As Long
        ''' <summary>
        ''' Carried from processCampaigns to clickXMLHandler when one activity is created per click;
        ''' getCampaigns also overwrites mailingDate with each mailing's date, leaving the last one
        ''' behind.
        ''' </summary>
        Private mailingName As String = ""
        Private mailingDate As Date = Nothing

        ''' <summary>
        ''' Matched against method.ToLower in makeWSCall, so these values must stay lowercase;
        ''' processXML's dispatch compares the type exactly as passed.
        ''' </summary>
        Public Const RESPONSE_TYPE_BB As String = "bounceback"
        Public Const RESPONSE_TYPE_OO As String = "optout"
        Public Const RESPONSE_TYPE_CLICK As String = "click"
        Public Const RESPONSE_TYPE_OPEN As String = "opens"

        ''' <summary>
        ''' processCampaigns fetches the whole mailing list itself only when application equals
        ''' EMAIL_CALLER_TM; any other caller must supply the campaign.
        ''' </summary>
        Public Const EMAIL_CALLER_UI As String = "UI"
        Public Const EMAIL_CALLER_TM As String = "EmailMarketing - TM"

        ''' <summary>
        ''' Only myEmma has a branch in the vendor dispatchers of this class; any other value falls
        ''' through the Select Case and does nothing, or makes getList return Nothing.
        ''' </summary>
        Public Enum marketingVendor
            myEmma = 1
            emmaJSON = 2
            mailChimp = 3
            constantContact = 4
        End Enum

        Public Sub New(ByVal dataAccess As DAL, ByVal compKey As Long, ByVal uKey As Long, ByVal appCaller As String, Optional ByVal emailSystem As Object = Nothing)
            d = dataAccess
            companyKey = compKey
            userKey = uKey

            ' d and companyKey are assigned above first because getMailingSetup queries through d
            ' with companyKey.
            If emailSystem Is Nothing Then
                mailingSetup = getMailingSetup()
            Else
                mailingSetup = emailSystem
            End If

            application = appCaller
        End Sub

        Private _startTime As DateTime

        ''' <summary>
        ''' Loads changed members for the company. CDate parses lastModified, and
        ''' TimeZone.ToLocalTime treats it as UTC, which matches lastSync as stored by
        ''' updateMemberLastSync's GETUTCDATE. Rows with a null or blank DEFAULT_Email are left out,
        ''' and the default 01/01/1901 selects every member.
        ''' </summary>
        Public Sub initUserList(Optional ByVal lastModified As String = "01/01/1901") Implements EmailMarketing.IEmailMarketingBase.initUserList
            d.RemoveParameters()
            ' The converted date is concatenated as text in the server's locale format inside
            ' quotes, so the database has to accept that format.
            userList = d.ExecuteDataset(CommandType.Text, "SELECT * FROM vMailingMembers_EMMA WHERE IGNORE_ALWAYS_CompanyKey = " & companyKey & " AND Last_Modified > '" & TimeZone.CurrentTimeZone.ToLocalTime(CDate(lastModified)) & "' AND ISNULL(DEFAULT_Email,'') <> '' ")
        End Sub

        ''' <summary>
        ''' Reads the company's member delete log since lastModified through
        ''' sptMarketingListListDeleteLogGet; the date goes through u.DBDateValue without the
        ''' time-zone conversion initUserList applies.
        ''' </summary>
        Public Sub initDeleteList(Optional ByVal lastModified As String = "01/01/1901") Implements EmailMarketing.IEmailMarketingBase.initDeleteList
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LastSync", u.DBDateValue(CDate(lastModified)))
            deleteList = d.ExecuteDataset("sptMarketingListListDeleteLogGet")
        End Sub

        ''' <summary>
        ''' Returns one page of EntityKey values for a marketing list as a String array. rowStart
        ''' and rowEnd pass unchanged to sptMarketingListListGetGroupsPagination; addMembersToGroup
        ''' supplies windows (0, 500), (500, 1000) and so on, and stops at the first empty page.
        ''' </summary>
        Private Function generateMemberListPagination(ByVal marketingListKey As Integer, ByVal rowStart As Integer, ByVal rowEnd As Integer)
            Dim list As DataTable
            Dim membersList As String()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MarketingListKey", marketingListKey)
            d.AddParameter("@RowStart", rowStart)
            d.AddParameter("@RowEnd", rowEnd)
            list = d.ExecuteDataTable("sptMarketingListListGetGroupsPagination")

            Dim i As Integer
            ' ReDim to Count - 1 gives a zero-length array when no rows come back, which the
            ' callers' Length > 0 tests rely on.
            ReDim membersList(list.Rows.Count - 1)
            For i = 0 To list.Rows.Count - 1
                membersList.SetValue(list.Rows(i)("EntityKey"), i)
            Next

            Return membersList
        End Function

        ''' <summary>
        ''' Same projection as the paginated version but over the whole list; findMissingMember
        ''' walks every key it returns.
        ''' </summary>
        Private Function generateMemberList(ByVal marketingListKey As Integer)
            Dim list As DataTable
            Dim membersList As String()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MarketingListKey", marketingListKey)
            list = d.ExecuteDataTable("sptMarketingListListGetGroups")

            Dim i As Integer
            ReDim membersList(list.Rows.Count - 1)
            For i = 0 To list.Rows.Count - 1
                membersList.SetValue(list.Rows(i)("EntityKey"), i)
            Next

            Return membersList
        End Function

        ''' <summary>
        ''' Keys of members to take out of the list's remote group, read through
        ''' sptMarketingListListGetDeletes; the local array hides the deleteList field inside this
        ''' function.
        ''' </summary>
        Private Function generateDeleteList(ByVal marketingListKey As Integer)
            Dim list As DataTable
            Dim deleteList As String()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MarketingListKey", marketingListKey)
            list = d.ExecuteDataTable("sptMarketingListListGetDeletes")

            Dim i As Integer
            ReDim deleteList(list.Rows.Count - 1)
            For i = 0 To list.Rows.Count - 1
                deleteList.SetValue(list.Rows(i)("EntityKey"), i)
            Next

            Return deleteList
        End Function

        Public ReadOnly Property getUserList() As DataTable Implements EmailMarketing.IEmailMarketingBase.getUserList
            Get
                Return userList.Tables(0)
            End Get
        End Property

        Public ReadOnly Property getDeleteList() As DataTable Implements EmailMarketing.IEmailMarketingBase.getDeleteList
            Get
                Return deleteList.Tables(0)
            End Get
        End Property

        Public ReadOnly Property getMailingInfo() As DataTable Implements EmailMarketing.IEmailMarketingBase.getMailingInfo
            Get
                Return mailingSetupDT
            End Get
        End Property

        ''' <summary>
        ''' Converts the setup's Initialized column through u.DBBool; updateInitialized is what sets
        ''' it to 1 in the database.
        ''' </summary>
        Public ReadOnly Property isInitialized() As Boolean Implements EmailMarketing.IEmailMarketingBase.isInitialized
            Get
                Return u.DBBool(mailingSetup("Initialized"))
            End Get
        End Property

        Public ReadOnly Property lastSync() As DateTime Implements EmailMarketing.IEmailMarketingBase.lastSync
            Get
                ' A null LastSync falls back to 01/01/1901, the same default initUserList and
                ' initDeleteList use, so a first sync pulls everything.
                Return CDate(u.OverrideNull(mailingSetup("LastSync"), "01/01/1901"))
            End Get
        End Property

        Public Property startTime() As DateTime Implements EmailMarketing.IEmailMarketingBase.startTime
            Get
                Return _startTime
            End Get
            Set(ByVal value As DateTime)
                _startTime = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the raw mailings XML for myEmma; processCampaigns and getCampaigns parse it as
        ''' mailings/mailing nodes.
        ''' </summary>
        Public Function getList(ByVal vendor As marketingVendor) As String
            Select Case vendor
                Case marketingVendor.myEmma
                    Return emmaGetMailings()
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Array elements pass as-is to updateMember, which expects either a DataRow or an object
        ''' with a keys collection and an indexer. Any exception stops the loop, so later elements
        ''' are not sent.
        ''' </summary>
        Public Sub updateMembers(ByVal vendor As marketingVendor, ByVal data As Array)
            Dim i As Integer
            For i = 0 To data.Length - 1
                Select Case vendor
                    Case marketingVendor.myEmma
                        updateMember(data(i))
                End Select
            Next
        End Sub

        ''' <summary>
        ''' DataTable rows take updateMember's DataRow branch; the same stop-on-first-error rule
        ''' applies.
        ''' </summary>
        Public Sub updateMembers(ByVal vendor As marketingVendor, ByVal data As DataTable)
            Dim i As Integer
            For i = 0 To data.Rows.Count - 1
                Select Case vendor
                    Case marketingVendor.myEmma
                        updateMember(data.Rows(i))
                End Select
            Next
        End Sub

        ''' <summary>
        ''' deleteMember reads MemberID from each element, so these items need that key; a failure
        ''' ends the loop.
        ''' </summary>
        Public Sub deleteMembers(ByVal vendor As marketingVendor, ByVal data As Array)
            Dim i As Integer
            For i = 0 To data.Length - 1
                Select Case vendor
                    Case marketingVendor.myEmma
                        deleteMember(data(i))
                End Select
            Next
        End Sub

        Public Sub deleteMembers(ByVal vendor As marketingVendor, ByVal data As DataTable)
            Dim i As Integer
            For i = 0 To data.Rows.Count - 1
                Select Case vendor
                    Case marketingVendor.myEmma
                        deleteMember(data.Rows(i))
                End Select
            Next
        End Sub

        ''' <summary>
        ''' data needs MarketingListKey and ListName, which become the remote group id and its name.
        ''' </summary>
        Public Sub createGroups(ByVal vendor As marketingVendor, ByVal data As Object)
            Select Case vendor
                Case marketingVendor.myEmma
                    createGroup(data)
            End Select
        End Sub

        ''' <summary>
        ''' Resolves to the single-argument updateGroups overload with the same data.
        ''' </summary>
        Public Sub updateGroups(ByVal vendor As marketingVendor, ByVal data As Object)
            Select Case vendor
                Case marketingVendor.myEmma
                    updateGroups(data)
            End Select
        End Sub

        ''' <summary>
        ''' Resolves to the parameterless addFields, which registers the view's custom columns as
        ''' remote fields.
        ''' </summary>
        Public Sub addFields(ByVal vendor As marketingVendor)
            Select Case vendor
                Case marketingVendor.myEmma
                    addFields()
            End Select
        End Sub

        ''' <summary>
        ''' Uses the CompanyKey in data rather than the instance's companyKey, with CLng forcing a
        ''' numeric value into the SQL text. The cached mailingSetup row is not refreshed, so
        ''' isInitialized on this instance keeps its old value until the setup is read again.
        ''' </summary>
        Public Sub updateInitialized(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.updateInitialized
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "UPDATE tMailingSetup SET Initialized = 1 WHERE CompanyKey = " & CLng(data("CompanyKey")).ToString, True)
        End Sub

        ''' <summary>
        ''' For the TM caller, data is ignored and every mailing the service returns is processed.
        ''' Each mailing node becomes a row holding name, id and start date, and the one-argument
        ''' processCampaigns runs on it before the row is added. campaignDT only gives the rows
        ''' their columns and is not returned.
        ''' </summary>
        Public Sub processCampaigns(ByVal vendor As marketingVendor, ByVal data As Object)
            Select Case vendor
                Case marketingVendor.myEmma
                    If application = EMAIL_CALLER_TM Then
                        Dim result As String = Me.getList(vendor)

                        Dim resultXML As New XmlDocument
                        resultXML.LoadXml(result)

                        Dim campaignDT As New DataTable
                        campaignDT.Columns.Add("MailingName", Type.GetType("System.String"))
                        campaignDT.Columns.Add("MailingID", Type.GetType("System.String"))
                        campaignDT.Columns.Add("MailingDate", Type.GetType("System.DateTime"))

                        Dim node As XmlElement, row As DataRow, mailingDate As Date
                        For Each node In resultXML.SelectNodes("mailings/mailing")
                            row = campaignDT.NewRow
                            ' mailing_start is parsed with CDate, passed through u.ToUTCTime with
                            ' the argument 20 and then through u.ToLocalDateTime; getCampaigns
                            ' applies the same conversion.
                            mailingDate = u.ToLocalDateTime(u.ToUTCTime(CDate(node.SelectSingleNode("mailing_start").InnerText), 20))
                            row("MailingName") = node.SelectSingleNode("name").InnerText
                            row("MailingID") = node.SelectSingleNode("mailing_id").InnerText
                            row("MailingDate") = mailingDate
                            ' The row is still detached at this point; processCampaigns only reads
                            ' its fields by name.
                            Me.processCampaigns(row)
                            campaignDT.Rows.Add(row)
                        Next
                    Else
                        ' Other callers must pass an object indexable by MailingName, MailingID
                        ' and MailingDate.
                        Me.processCampaigns(data)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Stamps the server's UTC time, which lastSync later returns and initUserList converts
        ''' back to local time. As with updateInitialized, the key comes from data.
        ''' </summary>
        Public Sub updateLastSync(ByVal data As Object)
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "UPDATE tMailingSetup SET LastSync = GETUTCDATE() WHERE CompanyKey = " & CLng(data("CompanyKey")).ToString, True)
        End Sub

        ''' <summary>
        ''' Runs a group-member lookup for one member row on myEmma; the result string is discarded,
        ''' so only the error handling has effect.
        ''' </summary>
        Public Sub getReconciliation(ByVal vendor As marketingVendor, ByVal data As Object)
            Select Case vendor
                Case marketingVendor.myEmma
                    emmaReconciliation(data)
            End Select
        End Sub

        Private Function emmaReconciliation(ByVal data As Object) As String
            Dim groupID As Object
            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                Dim result As String = myEmmaWS.getGroupMembers(getLoginInfo(mailingSetup), data("IGNORE_ALWAYS_MemberID"), groupID, Nothing)
            Catch soapHeaderEx As SoapHeaderException
                ' Errors are written to the member's MarketingMessage before deciding whether to
                ' rethrow; the same three messages updateMember tolerates are swallowed here too.
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), soapHeaderEx.Message)
                If Not soapHeaderEx.Message.Contains("Can't update an opted out member") And Not soapHeaderEx.Message.Contains("the email address already belongs to another member") And Not soapHeaderEx.Message.Contains("Email exists under another remote id") Then
                    Throw New Exception(data("DEFAULT_First_Name") & " " + data("DEFAULT_Last_Name") & ": Please check the email field," & data("IGNORE_ALWAYS_MemberID") & " << Exception Message >> ==> " & soapHeaderEx.Message)
                End If
            Catch soapEx As SoapException
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), soapEx.Message)
                Throw New Exception("addMember - MEMBER_ID: " + friendlyMemberID(data("IGNORE_ALWAYS_MemberID")) + "[" + data("DEFAULT_First_Name") + " " + data("DEFAULT_Last_Name") + "] SOAP EXCEPTION: " + RTrim(soapEx.Message))
            Catch ex As Exception
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), ex.Message)
                Throw New Exception("addMember - MEMBER_ID: " + friendlyMemberID(data("IGNORE_ALWAYS_MemberID")) + "[" + data("DEFAULT_First_Name") + " " + data("DEFAULT_Last_Name") + "] EXCEPTION: " + RTrim(ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Fetches all mailings from a fixed start of 2008-01-01. Catch order matters:
        ''' SoapHeaderException derives from SoapException, so it has to come first to be told
        ''' apart.
        ''' </summary>
        Private Function emmaGetMailings() As String
            Dim mailingDate As String = "2008-01-01"
            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                Return myEmmaWS.getMailings(getLoginInfo(mailingSetup), mailingDate)
            Catch soapHeaderEx As SoapHeaderException
                Throw New Exception("Email System Error: " & soapHeaderEx.Message)
            Catch soapEx As SoapException
                Throw New Exception("Email System Error: " & soapEx.Message)
            Catch ex As Exception
                Throw New Exception("Error: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sends one member's fields through editMember, keyed by IGNORE_ALWAYS_MemberID, and
        ''' clears the stored MarketingMessage when the call returns.
        ''' </summary>
        Private Sub updateMember(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.updateMember
            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()

                Dim keyarray As Object
                ' Only an exact DataRow takes the column branch; GetType.Equals does not match
                ' subclasses, which go to the keys branch instead.
                If data.GetType.Equals(GetType(DataRow)) Then
                    keyarray = getMemberInfoDR(data, data.Table.Columns)
                Else
                    ' Dictionary-style data: its keys collection supplies the field names and
                    ' data(key) the values.
                    keyarray = getMemberInfo(data, data.keys)
                End If

                Dim result As String = myEmmaWS.editMember(getLoginInfo(mailingSetup), data("IGNORE_ALWAYS_MemberID"), keyarray, Nothing)
                ' Every listed result code leads to the same outcome, and an unlisted string is
                ' accepted as well.
                Select Case result
                    Case "A2"
                    Case "A1"
                    Case "U1.live"
                    Case "U1.undeleted"
                    Case "U2.live"
                    Case "U2.undeleted"
                    Case "U3.live"
                    Case "U3.undeleted"
                    Case "U6.live"
                    Case "U6.undeleted"
                    Case "U7.live"
                    Case "U7.undeleted"
                End Select
                ' An empty message clears any error left on the lead or user by an earlier failed
                ' sync.
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), "")
            Catch soapHeaderEx As SoapHeaderException
                ' The error text is saved on the member first, so it is recorded even when the
                ' exception is then swallowed.
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), soapHeaderEx.Message)
                ' Opted-out members and emails already owned by another remote member are
                ' tolerated: the message is stored and the loop in updateMembers carries on. Any
                ' other header fault becomes an exception naming the member and asking to check
                ' the email field.
                If Not soapHeaderEx.Message.Contains("Can't update an opted out member") And Not soapHeaderEx.Message.Contains("the email address already belongs to another member") And Not soapHeaderEx.Message.Contains("Email exists under another remote id") Then
                    Throw New Exception(data("DEFAULT_First_Name") & " " + data("DEFAULT_Last_Name") & ": Please check the email field," & data("IGNORE_ALWAYS_MemberID") & " << Exception Message >> ==> " & soapHeaderEx.Message)
                End If
            Catch soapEx As SoapException
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), soapEx.Message)
                ' friendlyMemberID returns "" whatever it is given, so the member is identified
                ' here by first and last name. The original message text is kept, which
                ' findMissingMember depends on when it matches with Contains.
                Throw New Exception("addMember - MEMBER_ID: " + friendlyMemberID(data("IGNORE_ALWAYS_MemberID")) + "[" + data("DEFAULT_First_Name") + " " + data("DEFAULT_Last_Name") + "] SOAP EXCEPTION: " + RTrim(soapEx.Message))
            Catch ex As Exception
                updateDBMemberMessage(data("IGNORE_ALWAYS_MemberID"), ex.Message)
                Throw New Exception("addMember - MEMBER_ID: " + friendlyMemberID(data("IGNORE_ALWAYS_MemberID")) + "[" + data("DEFAULT_First_Name") + " " + data("DEFAULT_Last_Name") + "] EXCEPTION: " + RTrim(ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Deletes one remote member by data("MemberID"). The service's "1" and "0" results both
        ''' pass, and any failure is rethrown quoting IGNORE_ALWAYS_MemberID from the same data.
        ''' </summary>
        Private Sub deleteMember(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.deleteMember
            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                Dim result As String = myEmmaWS.deleteMember(getLoginInfo(mailingSetup), data("MemberID"))
                Select Case result
                    Case "1"
                    Case "0"
                End Select
            Catch ex As Exception
                Throw New Exception("METHOD: deleteMember MEMBER_ID:" + data("IGNORE_ALWAYS_MemberID") + " ERROR: " + ex.Message)
            End Try
        End Sub

        Private Sub createGroup(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.createGroup
            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                ' MarketingListKey serves as the remote group id and ListName as its name.
                Dim result As String = myEmmaWS.addGroup(getLoginInfo(mailingSetup), data("MarketingListKey"), data("ListName"))
            Catch soapHeaderEx As SoapHeaderException
                ' When the id is already mapped, this exact message triggers editGroup, so
                ' repeating creation renames the existing group instead of failing. The text has
                ' to match the service's message character for character.
                If soapHeaderEx.Message = "The group id given is already mapped to an emma group. delete it to continue" Then
                    Try
                        Dim result As String = myEmmaWS.editGroup(getLoginInfo(mailingSetup), data("MarketingListKey"), data("ListName"))
                    Catch ex As Exception
                        Throw New Exception("createGroups (editGroup) - EXCEPTION: " & ex.Message)
                    End Try
                Else
                    Throw New Exception("createGroups - SOAPHEADER EXCEPTION: " & soapHeaderEx.Message)
                End If
            Catch soapEx As SoapException
                ' These wrappers append the same ||0|System suffix as the other wrappers in this
                ' class.
                Throw New Exception("createGroups - SOAP EXCEPTION: " & soapEx.Message & "||0|System")
            Catch ex As Exception
                Throw New Exception("createGroups - EXCEPTION: " & ex.Message & "||0|System")
            End Try
        End Sub

        ''' <summary>
        ''' Pushes a marketing list's members into the remote group whose id is MarketingListKey,
        ''' page by page, then removes the members listed for deletion. Nothing happens when data is
        ''' Nothing.
        ''' </summary>
        Private Sub addMembersToGroup(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.addMembersToGroup
            Dim result As String
            Dim resultXML As XmlDocument

            ' Holds "1" through implicit conversion and is passed as the flag to both bulk group
            ' calls.
            Dim removeUndeleted As String = 1
            Dim i As Integer = 0
            ' i and limit are the row window handed to generateMemberListPagination, and both
            ' advance by 500 per page.
            Dim limit As Integer = 500
            Dim addMembers As Boolean = True

            Try
                If Not data Is Nothing Then
                    Dim membersOBJ As Object
                    Dim deleteListOBJ As Object

                    If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()
                    While addMembers
                        membersOBJ = generateMemberListPagination(data("MarketingListKey"), i, limit)
                        If membersOBJ.Length > 0 Then
                            ' With the app setting emmaAddMemberToGroup equal to 1, members are
                            ' added one call at a time, and a failure for one member is logged and
                            ' skipped instead of ending the page.
                            If u.GetAppSetting("emmaAddMemberToGroup") = "1" Then
                                Dim index As Integer
                                For index = 0 To membersOBJ.Length - 1 Step 1
                                    Try
                                        myEmmaWS.addMemberToGroup(getLoginInfo(mailingSetup), membersOBJ(index), data("MarketingListKey"))
                                    Catch ex As Exception
                                        ' Appends to log\<companyKey>_emmaLogging.wjlog under the
                                        ' application base directory. If that folder does not
                                        ' exist, the StreamWriter throws inside this Catch, and
                                        ' the exception leaves the loop through the outer handler.
                                        Dim file As StreamWriter = New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\" & companyKey.ToString & "_emmaLogging.wjlog", True)
                                        file.WriteLine(ex.Message & " --> MarketingListKey: " & data("MarketingListKey") & " --> memberKey: " & membersOBJ(index))
                                        file.Close()
                                        file = Nothing
                                    End Try
                                Next
                            Else
                                ' The bulk path sends the whole page in one call; the reply is XML
                                ' listing added and failed members.
                                result = myEmmaWS.addMembersToGroup(getLoginInfo(mailingSetup), membersOBJ, data("MarketingListKey"), removeUndeleted)
                                If result.Length > 0 Then
                                    ' A reply that fails to parse falls into the empty Catch of
                                    ' this block, and paging continues with the next window.
                                    Try
                                        If resultXML Is Nothing Then resultXML = New XmlDocument
                                        resultXML.LoadXml(result)

                                        If resultXML.SelectNodes("results/added/member[status='active' and is_deleted='true']").Count > 0 Then
                                        End If

                                        If resultXML.SelectNodes("results/added/member[status='error']").Count > 0 Then
                                        End If

                                        ' Each failed member node carries a remote_id such as
                                        ' L215732, and that member's MarketingMessage is cleared
                                        ' through updateDBMemberMessage.
                                        If Not resultXML.SelectNodes("results/failed/member") Is Nothing Then
                                            If resultXML.SelectNodes("results/failed/member").Count > 0 Then
                                                Dim node As Object
                                                For Each node In resultXML.SelectNodes("results/failed/member")
                                                    '<member><remote_id>L215732</remote_id><error>Not a member of the remote list</error></member>
                                                    updateDBMemberMessage(node.SelectSingleNode("remote_id").InnerText, "")
                                                Next
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If

                            ' Worked example: the first pass asks for rows 0 to 500 and the second
                            ' for 500 to 1000. The loop ends on the first page that returns no
                            ' keys, and the counters reset.
                            i = i + 500
                            limit = limit + 500
                        Else
                            addMembers = False
                            i = 0
                            limit = 500
                        End If
                    End While

                    ' Deletes run only after all pages are added, using the full delete list for
                    ' the same group.
                    deleteListOBJ = generateDeleteList(data("MarketingListKey"))
                    If deleteListOBJ.Length > 0 Then
                        Try
                            myEmmaWS.deleteMembersFromGroup(getLoginInfo(mailingSetup), deleteListOBJ, data("MarketingListKey"), removeUndeleted)
                        Catch ex As Exception
                            ' This message is ignored. Any other failure is rethrown as a plain
                            ' Exception, so the outer handler wraps it under EXCEPTION rather than
                            ' SOAP.
                            If ex.Message = "remote keys given do not exist in emma" Then
                                'do nothing
                            Else
                                Throw New Exception(ex.Message)
                            End If
                        End Try
                    End If
                End If
            Catch soapHeaderEx As SoapHeaderException
                ' A group that is not mapped yet is created instead; this list's members are not
                ' added during this call.
                If soapHeaderEx.Message = "The group id given is not mapped to an emma group." Then
                    createGroup(data)
                ElseIf soapHeaderEx.Message = "remote keys given do not exist in emma" Then
                    ' Unknown remote keys reported while adding trigger findMissingMember, which
                    ' pushes and adds each member singly.
                    findMissingMember(data)
                Else
                    Throw New Exception("updateMarketingGroups - SOAPHEADER EXCEPTION: " & soapHeaderEx.Message)
                End If
            Catch soapEx As SoapException
                Throw New Exception("updateMarketingGroups - SOAP EXCEPTION: " & soapEx.Message & "||0|System")
            Catch ex As Exception
                Throw New Exception("updateMarketingGroups - EXCEPTION: " & ex.Message & "||0|System")
            End Try
        End Sub

        ''' <summary>
        ''' Registers every custom column of vMailingMembers_EMMA as a remote field. The WHERE 1 = 2
        ''' query returns no rows but still yields the view's column schema.
        ''' </summary>
        Private Sub addFields() Implements EmailMarketing.IEmailMarketingBase.addFields
            Try
                If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()

                d.RemoveParameters()
                Dim userListDS = d.ExecuteDataset(CommandType.Text, "SELECT * FROM vMailingMembers_EMMA WHERE 1 = 2")

                If userListDS.Tables(0).Columns.Count > 0 Then
                    Dim result As String
                    Dim columnName As String
                    Dim index As Integer
                    For index = 0 To userListDS.Tables(0).Columns.Count - 1 Step 1
                        columnName = userListDS.Tables(0).Columns(index).ColumnName
                        ' Skipped prefixes match getMemberInfoDR, which sends DEFAULT_ columns
                        ' under their bare names and drops IGNORE_ columns.
                        If Not columnName.StartsWith("IGNORE_") And Not columnName.StartsWith("DEFAULT_") Then
                            ' Example: a column Home_Phone becomes field home_phone, with title
                            ' and display text home phone. The returned result is not checked.
                            result = myEmmaWS.addField(getLoginInfo(mailingSetup), columnName.ToLower, getFieldInfo(columnName.Replace("_", " ").ToLower, columnName.Replace("_", " ").ToLower))
                        End If
                    Next
                End If
            Catch soapHeaderEx As SoapHeaderException
                Throw New Exception("addFields - SOAPHEADER EXCEPTION: " & soapHeaderEx.Message)
            Catch soapEx As SoapException
                Throw New Exception("addFields - SOAP EXCEPTION: " & soapEx.Message & "||0|System")
            Catch ex As Exception
                Throw New Exception("addFields - EXCEPTION: " & ex.Message & "||0|System")
            End Try
        End Sub

        Public Sub addMember(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.addMember
        End Sub

        Public Sub updateGroups(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.updateGroups
        End Sub

        Public Sub removeMembersFromGroup(ByVal data As Object) Implements EmailMarketing.IEmailMarketingBase.removeMembersFromGroup
        End Sub

        ''' <summary>
        ''' Builds an ASObject keyed by mailing_id whose values are ASObjects holding MailingName,
        ''' MailingID and MailingDate, with the date converted as in processCampaigns.
        ''' </summary>
        Public Function getCampaigns(ByVal data As Object) As Fluorine.ASObject Implements EmailMarketing.IEmailMarketingBase.getCampaigns
            Dim resultXML As New XmlDocument
            Dim campaigns As New Fluorine.ASObject

            resultXML.LoadXml(emmaGetMailings())
            Dim node As Object
            For Each node In resultXML.SelectNodes("mailings/mailing")
                Dim campaign As New Fluorine.ASObject
                ' Writes the shared mailingDate field rather than a local variable, so after the
                ' loop the field holds the last mailing's date.
                mailingDate = u.ToLocalDateTime(u.ToUTCTime(CDate(node.SelectSingleNode("mailing_start").InnerText), 20))

                campaign.Add("MailingName", node.SelectSingleNode("name").InnerText)
                campaign.Add("MailingID", node.SelectSingleNode("mailing_id").InnerText)
                campaign.Add("MailingDate", mailingDate)

                campaigns.Add(node.SelectSingleNode("mailing_id").InnerText, campaign)
            Next

            Return campaigns
        End Function

        ''' <summary>
        ''' Reads the company's setup through sptMailingSetupGet. When d.Populated is set, the table
        ''' is cached for getMailingInfo and row 0 is returned; otherwise Nothing comes back, and
        ''' later indexing of mailingSetup fails.
        ''' </summary>
        Public Function getMailingSetup() As DataRow Implements EmailMarketing.IEmailMarketingBase.getMailingSetup
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim myDS As DataSet = d.ExecuteDataset("sptMailingSetupGet")
            If d.Populated Then
                mailingSetupDT = myDS.Tables(0)
                Return myDS.Tables(0).Rows(0)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Runs after the service reports unknown remote keys. For each EntityKey in the list, the
        ''' member's row is read from vMailingMembers_EMMA, pushed with updateMember, and then added
        ''' to the group on its own.
        ''' </summary>
        Private Sub findMissingMember(ByVal data As Object)
            Dim users As Object = generateMemberList(data("MarketingListKey"))
            ' The loop variable userKey hides the userKey field inside this loop.
            For Each userKey As Object In users
                Try
                    ' Quotes in the key are doubled before it is concatenated into the literal.
                    Dim rowDR As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM vMailingMembers_EMMA WHERE IGNORE_ALWAYS_CompanyKey = " & companyKey.ToString & " AND IGNORE_ALWAYS_MemberID = '" & userKey.ToString.Replace("'", "''") & "'")
                    ' A key with no row in the view is skipped without contacting the service.
                    If Not rowDR Is Nothing Then
                        updateMember(rowDR)
                        myEmmaWS.addMemberToGroup(getLoginInfo(mailingSetup), userKey, data("MarketingListKey"))
                    End If
                Catch ex As Exception
                    ' Both texts are matched anywhere in the message, including inside
                    ' updateMember's wrapped messages. Such a member gets the message recorded and
                    ' the next one is tried; anything else stops the loop.
                    If ex.Message.Contains("The remote key given does not exist in emma") Or ex.Message.Contains("you must enter a valid email address") Then
                        updateDBMemberMessage(userKey.ToString, ex.Message)
                    Else
                        Throw New Exception("findMissingMember - EXCEPTION: " & ex.Message)
                    End If
                End Try
            Next
        End Sub

        Private Function friendlyMemberID(ByVal value As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Applies the setup flags to one campaign in a fixed order: the bounce/opt-out activity,
        ''' removal from lists, delete, deactivate, clicks, then opens. Each flag counts only when
        ''' u.OverrideBlank turns it into 1. The bounce and opt-out lists are fetched again for
        ''' every block that is switched on.
        ''' </summary>
        Public Sub processCampaigns(ByVal campaign As Object) Implements EmailMarketing.IEmailMarketingBase.processCampaigns
            Dim responseReturn As String = ""
            Dim responseReturnOO As String = ""
            Dim responseReturnOpen As String = ""

            Dim xmlRevert As New XmlDocument
            ' activityKey starts at 0 and carries from block to block; the remove, delete and
            ' deactivate handlers receive it, but those paths do not link activities.
            Dim activityKey As Long = 0
            Dim clickDynamic As Boolean = False

            If mailingSetup Is Nothing Then mailingSetup = getMailingSetup()

            '============================================================================
            ' Add a new ACTIVITY for each Bounce Back and Opt Out Records  (Record)
            '============================================================================
            If u.OverrideBlank(mailingSetup("AddActivityForBB"), 0, "") = 1 Then
                ' One activity covers every bounce back and opt-out of the mailing; the handlers
                ' link each member to it and set DoNotEmail.
                activityKey = addActivity("Bounce Backs / OptOuts For " + campaign("MailingName"), campaign("MailingDate"))
                Dim result As String = makeWSCall(responseReturnOO, campaign("MailingID"), RESPONSE_TYPE_BB)
                processXML(result, RESPONSE_TYPE_BB, , activityKey)
                result = makeWSCall(responseReturn, campaign("MailingID"), RESPONSE_TYPE_OO)
                processXML(result, RESPONSE_TYPE_OO, , activityKey)
            End If

            '============================================================================
            ' Remove Bounce Back and Opt Outs from list  (Record)
            '============================================================================
            If u.OverrideBlank(mailingSetup("BBRemoveFromLists"), 0, "") = 1 Then
                Dim result As String = makeWSCall(responseReturnOO, campaign("MailingID"), RESPONSE_TYPE_BB)
                ' remove calls sptMarketingListListDelete for each member, and the lead or contact
                ' record itself stays.
                processXML(result, RESPONSE_TYPE_BB, "remove", activityKey)
                result = makeWSCall(responseReturn, campaign("MailingID"), RESPONSE_TYPE_OO)
                processXML(result, RESPONSE_TYPE_OO, "remove", activityKey)
            End If

            '============================================================================
            ' Delete Bounce Back and Opt Outs from database?  (Record)
            '============================================================================
            If u.OverrideBlank(mailingSetup("BBDelete"), 0, "") = 1 Then
                Dim result As String = makeWSCall(responseReturnOO, campaign("MailingID"), RESPONSE_TYPE_BB)
                ' delete removes the lead or contact through its stored procedure and logs a
                ' Deleted event.
                processXML(result, RESPONSE_TYPE_BB, "delete", activityKey)
                result = makeWSCall(responseReturn, campaign("MailingID"), RESPONSE_TYPE_OO)
                processXML(result, RESPONSE_TYPE_OO, "delete", activityKey)
            End If

            '============================================================================
            ' Deactivate Bounce Backs and Opt Outs  (Record)
            '============================================================================
            If u.OverrideBlank(mailingSetup("BBDeactivate"), 0, "") = 1 Then
                Dim result As String = makeWSCall(responseReturnOO, campaign("MailingID"), RESPONSE_TYPE_BB)
                ' deactivate sets Active = 0 on the lead or user within this company.
                processXML(result, RESPONSE_TYPE_BB, "deactivate", activityKey)
                result = makeWSCall(responseReturn, campaign("MailingID"), RESPONSE_TYPE_OO)
                processXML(result, RESPONSE_TYPE_OO, "deactivate", activityKey)
            End If

            If u.OverrideBlank(mailingSetup("AddActivityForSentEmail"), 0, "") = 1 Then
            End If

            '============================================================================
            ' Add a New Activity for each mailing clicked on (Record)
            '============================================================================
            If u.OverrideBlank(mailingSetup("AddActivityForClick"), 0, "") = 1 Then
                ' With the per-click flag at 0, clicks share one Click activity. Otherwise the
                ' name and date go into fields, and clickXMLHandler creates a new activity for
                ' each clicking member.
                If u.OverrideBlank(mailingSetup("AddActivityForEachClick"), 0, "") = 0 Then
                    activityKey = addActivity("Click For " + campaign("MailingName"), campaign("MailingDate"))
                Else
                    clickDynamic = True
                    mailingName = campaign("MailingName")
                    mailingDate = campaign("MailingDate")
                End If
                Dim result As String = makeWSCall(responseReturn, campaign("MailingID"), RESPONSE_TYPE_CLICK)
                ' When clickDynamic is True, activityKey here is only whatever earlier blocks
                ' left; the handler replaces it per member.
                processXML(result, RESPONSE_TYPE_CLICK, , activityKey, clickDynamic)
            End If

            '============================================================================
            ' Add a new Activity for each mailing openend and make a link to the userLead (Record)
            '============================================================================
            If u.OverrideBlank(mailingSetup("AddActivityForOpens"), 0, "") = 1 Then
                ' Opens get one activity per campaign, linked to each opening member.
                activityKey = addActivity("Opened Email For " + campaign("MailingName"), campaign("MailingDate"))
                Dim result As String = makeWSCall(responseReturnOpen, campaign("MailingID"), RESPONSE_TYPE_OPEN)
                processXML(result, RESPONSE_TYPE_OPEN, , activityKey)
            End If

            responseReturnOO = ""
            responseReturn = ""
            responseReturnOpen = ""
        End Sub

        ''' <summary>
        ''' Calls the service method for one response type and returns its XML. method is lowered
        ''' before matching, and overview takes the bare mailing id rather than a key/value array.
        ''' For an unmatched method, inputXML comes back unchanged.
        ''' </summary>
        Private Function makeWSCall(ByVal inputXML As String, ByVal mailingID As String, ByVal method As String) As String
            Dim outputXML As String = inputXML
            Try
                Select Case method.ToLower
                    Case RESPONSE_TYPE_BB : outputXML = myEmmaWS.getBounces(getLoginInfo(mailingSetup), buildCampaignsObj(mailingID))
                    Case RESPONSE_TYPE_OO : outputXML = myEmmaWS.getOptOuts(getLoginInfo(mailingSetup), buildCampaignsObj(mailingID))
                    Case RESPONSE_TYPE_CLICK : outputXML = myEmmaWS.getClicks(getLoginInfo(mailingSetup), buildCampaignsObj(mailingID))
                    Case RESPONSE_TYPE_OPEN : outputXML = myEmmaWS.getOpens(getLoginInfo(mailingSetup), buildCampaignsObj(mailingID))
                    Case "overview" : outputXML = myEmmaWS.getOverview(getLoginInfo(mailingSetup), mailingID)
                End Select
            Catch soapHeaderEx As SoapHeaderException
                Throw New Exception("makeWSCall - SOAPHEADER EXCEPTION: " & soapHeaderEx.Message)
            Catch soapEx As SoapException
                Throw New Exception("makeWSCall - SOAP EXCEPTION: " & soapEx.Message & "||0|System")
            Catch ex As Exception
                Throw New Exception("makeWSCall - EXCEPTION: " & ex.Message & "||0|System")
            End Try

            Return outputXML
        End Function

        ''' <summary>
        ''' Parses a reply and dispatches it by type to the matching handler, passing action,
        ''' activityKey and forEachClick. LoadXml throws on empty or malformed text, so an empty
        ''' reply ends up in the XmlException branch.
        ''' </summary>
        Private Sub processXML(ByRef xml As String, ByVal type As String, Optional ByVal action As String = "", Optional ByVal activityKey As Long = -1, Optional ByVal forEachClick As Boolean = False)
            Dim memberDoc As New XmlDocument

            Try
                memberDoc.LoadXml(xml)
                If memberDoc Is Nothing Then
                    Select Case type.ToLower
                        Case RESPONSE_TYPE_BB : Throw New Exception("Problem loading response for bounce backs")
                        Case RESPONSE_TYPE_OO : Throw New Exception("Problem loading response for opt outs")
                        Case RESPONSE_TYPE_CLICK : Throw New Exception("Problem loading response for clicks")
                        Case RESPONSE_TYPE_OPEN : Throw New Exception("Problem loading response for opens")
                    End Select
                Else
                    Select Case type
                        Case RESPONSE_TYPE_BB : bbXMLHandler(memberDoc, activityKey, action)
                        Case RESPONSE_TYPE_OO : ooXMLHandler(memberDoc, activityKey, action)
                        Case RESPONSE_TYPE_CLICK : clickXMLHandler(memberDoc, activityKey, forEachClick)
                        Case RESPONSE_TYPE_OPEN : openXMLHandler(memberDoc, activityKey)
                    End Select
                End If
            Catch xmlEx As XmlException
                ' The whole reply text is embedded in the message; handler exceptions reach the
                ' second branch and are wrapped again, so messages nest.
                Throw New Exception("Method: processXML Msg: In XmlException Exception  Load XML: " & xml & " Msg: " & xmlEx.Message & "||0|System")
            Catch ex As Exception
                Throw New Exception("Method: processXML Msg: In Exception  LoadXML: " & xml & "  Msg: " & ex.Message & "||0|System")
            End Try
        End Sub

        ''' <summary>
        ''' Wraps a single mailing_id pair in the key/value array the service's campaign calls take.
        ''' </summary>
        Private Function buildCampaignsObj(ByVal mailingId As String)
            Dim values(,) As String = {{"mailing_id", mailingId}}
            Return buildKeyValue(values)
        End Function

        ''' <summary>
        ''' Maps the setup columns UserID, Password and SystemID to the login, password and
        ''' emma_account_id keys.
        ''' </summary>
        Private Function getLoginInfo(ByVal login As Object)
            Dim values(,) As String = {{"login", login("UserID")}, {"password", login("Password")}, {"emma_account_id", login("SystemID")}}
            Return buildKeyValue(values)
        End Function

        ''' <summary>
        ''' Converts a DataRow into service key/value pairs. Columns starting IGNORE_ are skipped,
        ''' DEFAULT_ is stripped and names are lowered, so DEFAULT_First_Name becomes first_name.
        ''' Null values become empty strings through u.OverrideNull.
        ''' </summary>
        Private Function getMemberInfoDR(ByVal data As Object, ByVal Keys As Object)
            Dim i As Integer = 0
            ' VB bounds give members(Keys.Count) Keys.Count + 1 slots, and i only advances on kept
            ' columns, so trailing slots stay Nothing. Example: 10 columns with 3 IGNORE_ give 11
            ' slots, 7 of them filled.
            Dim members(Keys.Count) As GALTEVIO.myEmma.KeyValue
            For Each key In Keys
                If Not key.ColumnName.StartsWith("IGNORE_") Then
                    Dim member As New GALTEVIO.myEmma.KeyValue
                    member.key = key.ColumnName.Replace("DEFAULT_", "").ToLower
                    member.value = u.OverrideNull(data(key.ColumnName), "")
                    members.SetValue(member, i)
                    i = i + 1
                End If
            Next

            Return members
        End Function

        ''' <summary>
        ''' Same conversion for a dictionary-style object whose Keys are strings; values are read
        ''' with data(key).
        ''' </summary>
        Private Function getMemberInfo(ByVal data As Object, ByVal Keys As Object)
            Dim i As Integer = 0
            Dim members(Keys.Count) As GALTEVIO.myEmma.KeyValue
            For Each key In Keys
                If Not key.StartsWith("IGNORE_") Then
                    Dim member As New GALTEVIO.myEmma.KeyValue
                    member.key = key.Replace("DEFAULT_", "").ToLower
                    member.value = u.OverrideNull(data(key), "")
                    members.SetValue(member, i)
                    i = i + 1
                End If
            Next

            Return members
        End Function

        ''' <summary>
        ''' Builds the field definition for addFields: short title, display text and a text input
        ''' type. The array has 6 slots and 3 are filled.
        ''' </summary>
        Private Function getFieldInfo(ByVal shortFieldTitle As String, ByVal formDisplayText As String)
            Dim fields As GALTEVIO.myEmma.KeyValue() = New GALTEVIO.myEmma.KeyValue(5) {}
            Dim parameters(,) As String = {{"short_field_title", shortFieldTitle}, {"form_display_text", formDisplayText}, {"form_input_type", "text"}}
            Dim index As Integer
            For index = 0 To parameters.GetLength(0) - 1
                Dim field As New GALTEVIO.myEmma.KeyValue
                field.key = parameters(index, 0)
                field.value = parameters(index, 1)
                fields.SetValue(field, index)
            Next

            Return fields
        End Function

        ''' <summary>
        ''' Turns an n-by-2 array into KeyValue objects, with column 0 as key and column 1 as value.
        ''' The result gets GetLength(0) + 1 slots, so getLoginInfo's 3 pairs yield 4, the last one
        ''' Nothing.
        ''' </summary>
        Private Function buildKeyValue(ByVal values As Array)
            Dim keyValue As GALTEVIO.myEmma.KeyValue() = New GALTEVIO.myEmma.KeyValue(values.GetLength(0)) {}
            Dim index As Integer
            For index = 0 To values.GetLength(0) - 1
                Dim keyValueSet As New GALTEVIO.myEmma.KeyValue
                keyValueSet.key = values(index, 0)
                keyValueSet.value = values(index, 1)
                keyValue.SetValue(keyValueSet, index)
            Next

            Return keyValue
        End Function

        ''' <summary>
        ''' Takes a member off marketing lists through sptMarketingListListDelete. entity arrives as
        ''' the remote-id letter and is mapped to a table name, and unknown letters become an empty
        ''' entity. Keys of 0 or less are ignored.
        ''' </summary>
        Private Sub removeDBMember(ByVal entity As String, ByVal entityKey As Long, ByVal activityKey As Long)
            If entityKey > 0 Then
                Select Case entity
                    Case "L" : entity = "tUserLead"
                    Case "U" : entity = "tUser"
                    Case Else : entity = ""
                End Select

                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Application", application)
                d.ExecNonQuery("sptMarketingListListDelete")

                ' Only return values -1 and -2 raise; other negatives and DAL errors (ErrorCount
                ' above 0) pass silently.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            Throw New Exception("The email system could not be updated.") 'data could not be updated
                        ElseIf d.ReturnValue = -2 Then
                            Throw New Exception("The email system could not be inserted.") 'data could not be inserted
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Deletes a bounced or opted-out lead or contact and logs the deletion against a session
        ''' loaded for the acting userKey.
        ''' </summary>
        Private Sub deleteDBMember(ByVal entity As String, ByVal entityKey As Long, ByVal activitykey As Long)
            Dim f As New Functions
            Dim sys As New DBSession
            sys.Load("user", userKey)

            Dim name As String = ""
            Dim owner As String = ""

            If entityKey > 0 Then
                Dim rowDR As DataRow
                Select Case entity
                    Case "L"
                        entity = "tUserLead"
                        d.RemoveParameters()
                        d.AddParameter("@UserLeadKey", entityKey)
                        ' Name and owner are read before the delete runs, so they can go into the
                        ' log text afterwards.
                        rowDR = d.ExecuteDataRow("sptUserLeadGet")
                        name = u.OverrideBlank(rowDR("FirstName")) & " " & u.OverrideBlank(rowDR("LastName"))
                        owner = f.GetUserName(u.OverrideBlank(rowDR("OwnerKey"), 0, ""))

                        d.RemoveParameters()
                        d.AddParameter("@UserLeadKey", entityKey)
                        d.AddParameter("@UserKey", userKey)
                        d.ExecNonQuery("sptUserLeadDelete")
                    Case "U"
                        entity = "tUser"
                        rowDR = f.GetUserRow(entityKey)
                        name = f.GetUserName(entityKey)
                        ' The owner is looked up only for a positive OwnerKey; otherwise it stays
                        ' blank.
                        If u.OverrideNull(rowDR("OwnerKey"), 0) > 0 Then
                            owner = f.GetUserName(CLng(rowDR("OwnerKey")))
                        End If

                        d.RemoveParameters()
                        d.AddParameter("@UserKey", entityKey)
                        d.AddParameter("@ModifiedByKey", userKey)
                        d.AddParameter("@Application", application)
                        d.ExecNonQuery("sptUserDeleteContact")
                End Select

                ' A Deleted event is logged only when the DAL reports no errors and a non-negative
                ' return; negative returns are ignored. The event is Contact for tUser and Lead
                ' for anything else.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        Select Case d.ReturnValue
                            Case -1 'data could not be updated
                            Case -2 'data could not be inserted
                        End Select
                    Else
                        If entity = "tUser" Then
                            f.LogEvent(sys, "Contact", entityKey, "Deleted", 0, "Contact " & name & " was deleted", owner, "")
                        Else
                            f.LogEvent(sys, "Lead", entityKey, "Deleted", 0, "Lead " & name & " was deleted", owner, "")
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Stores a message on a member record keyed by a remote id. The first character picks the
        ''' table and the rest has to parse as Long: L151510 updates tUserLead row 151510, and U42
        ''' updates tUser row 42. Empty keys, a non-numeric rest or other prefixes do nothing.
        ''' </summary>
        Private Sub updateDBMemberMessage(ByVal key As String, ByVal message As String)
            If key.Length > 0 Then
                Dim type As String = key.Substring(0, 1)
                Dim entityKey As String = key.Substring(1, key.Length - 1)
                Dim numericKey As Long
                If Not Long.TryParse(entityKey, numericKey) Then Exit Sub

                Select Case type
                    Case "L"
                        d.RemoveParameters()
                        ' Quotes are doubled so the message can sit inside the SQL literal.
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET MarketingMessage = '" & message.Replace("'", "''") & "' WHERE UserLeadKey = " & numericKey.ToString, True)
                    Case "U"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET MarketingMessage = '" & message.Replace("'", "''") & "' WHERE UserKey = " & numericKey.ToString, True)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Deactivates a lead or user by setting Active = 0, scoped to the company through
        ''' CompanyKey for leads and OwnerCompanyKey for users.
        ''' </summary>
        Private Sub updateDBMember(ByVal entity As String, ByVal entityKey As Long, ByVal activityKey As Long)
            If entityKey > 0 Then
                Select Case entity
                    Case "L"
                        entity = "tUserLead"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET Active = 0 WHERE CompanyKey = " & companyKey.ToString & " AND UserLeadKey = " & entityKey, True)
                    Case "U"
                        entity = "tUser"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET Active = 0 WHERE OwnerCompanyKey = " & companyKey.ToString & " AND UserKey = " & entityKey, True)
                End Select

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            Throw New Exception("The email system could not be updated. (method: updateDBMember code: - 1)") 'data could not be updated
                        ElseIf d.ReturnValue = -2 Then
                            Throw New Exception("The email system could not be inserted. (method: updateDBMember code: - 2)") 'data could not be inserted
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets DoNotEmail = 1. Here entity is already a table name (tUserLead or tUser), because
        ''' the handlers map the letter before calling.
        ''' </summary>
        Private Sub updateDBMemberEmailPreference(ByVal entity As String, ByVal entityKey As Long)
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
                            Throw New Exception("The email system could not be updated. (method: updateDBMemberEmailPrefence code: -1)") 'data could not be updated
                        ElseIf d.ReturnValue = -2 Then
                            Throw New Exception("The email system could not be inserted. (method: updateDBMemberEmailPrefence code: -2)") 'data could not be inserted
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Creates an email-marketing activity and returns its key from the procedure's return
        ''' value; a negative return throws. When the DAL reports errors no Return runs, and the
        ''' function yields 0, the default for Long.
        ''' </summary>
        Private Function addActivity(ByVal subject As String, ByVal activityDate As Date) As Long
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
                    Return d.ReturnValue
                End If
            End If
        End Function

        ''' <summary>
        ''' Links an activity to a lead or user and throws on a negative return, then calls
        ''' Activity.updateEntityLatest for the same entity.
        ''' </summary>
        Private Sub addActivityLink(ByVal activityKey As Long, ByVal entity As String, ByVal entityKey As Long)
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

            Dim a As New GALTEVIO.Modules.sales.Activity
            a.updateEntityLatest(entity, entityKey)
        End Sub

        ''' <summary>
        ''' Walks bounces/member nodes. Each remote_id is split into letter and number, such as
        ''' L151510 into L and 151510. The action picks remove, deactivate or delete; with no
        ''' action, the member is linked to activityKey and marked DoNotEmail.
        ''' </summary>
        Private Sub bbXMLHandler(ByVal memberDoc As XmlDocument, ByVal activityKey As Long, ByVal action As String)
            Dim noder As XmlElement
            Dim memberKey As Long
            Dim entity As String = "", remote_id As String
            Try
                '<member><remote_id>L151510</remote_id>
                'bounces/member  - get remote id from node
                '<remote_id>L99999</remote_id>
                For Each noder In memberDoc.SelectNodes("bounces/member")
                    If Not noder Is Nothing Then
                        ' A member node without remote_id throws here; the Catch below wraps it
                        ' and the rest of the list is not processed.
                        remote_id = noder.SelectSingleNode("remote_id").InnerText
                        If remote_id.Length > 0 Then
                            ' u.OverrideBlank supplies 0 for a blank number part, which the later
                            ' > 0 checks skip.
                            memberKey = u.OverrideBlank(remote_id.Substring(1, remote_id.Length - 1), 0, "")
                            entity = remote_id.ToString.Substring(0, 1)

                            Select Case action.ToLower
                                Case "remove" : removeDBMember(entity, memberKey, activityKey)
                                Case "deactivate" : updateDBMember(entity, memberKey, activityKey)
                                Case "delete" : deleteDBMember(entity, memberKey, activityKey)
                                Case ""
                                    If memberKey > 0 Then
                                        Select Case entity
                                            Case "L" : entity = "tUserLead"
                                            Case "U" : entity = "tUser"
                                        End Select
                                        ' Letters other than L and U leave entity unmapped, and
                                        ' those members are skipped.
                                        If (entity = "tUserLead" Or entity = "tUser") Then
                                            addActivityLink(activityKey, entity, memberKey)
                                            updateDBMemberEmailPreference(entity, memberKey)
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
            Catch xmlEx As XmlException
                Throw New Exception("Method: bbXMLHandler Msg: In XmlException Exception XML: " & memberDoc.OuterXml & "  Msg: " & xmlEx.Message)
            Catch ex As Exception
                Throw New Exception("Method: bbXMLHandler Msg: In Exception Exception XML: " & memberDoc.OuterXml & "  Msg: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Same handling as bbXMLHandler, but over the unsubs/member nodes of the opt-out reply.
        ''' </summary>
        Private Sub ooXMLHandler(ByVal memberDoc As XmlDocument, ByVal activityKey As Long, ByVal action As String)
            Dim noder As XmlElement
            Dim memberKey As Long
            Dim entity As String = "", remote_id As String
            Try
                '<member><remote_id>L151510</remote_id>
                'unsubs/member  - get remote id from node
                '<remote_id>L99999</remote_id>
                For Each noder In memberDoc.SelectNodes("unsubs/member")
                    If Not noder Is Nothing Then
                        remote_id = noder.SelectSingleNode("remote_id").InnerText
                        If remote_id.Length > 0 Then
                            memberKey = u.OverrideBlank(remote_id.Substring(1, remote_id.Length - 1), 0, "")
                            entity = remote_id.ToString.Substring(0, 1)

                            Select Case action.ToLower
                                Case "remove" : removeDBMember(entity, memberKey, activityKey)
                                Case "deactivate" : updateDBMember(entity, memberKey, activityKey)
                                Case "delete" : deleteDBMember(entity, memberKey, activityKey)
                                Case ""
                                    If memberKey > 0 Then
                                        Select Case entity
                                            Case "L" : entity = "tUserLead"
                                            Case "U" : entity = "tUser"
                                        End Select
                                        If (entity = "tUserLead" Or entity = "tUser") Then
                                            addActivityLink(activityKey, entity, memberKey)
                                            updateDBMemberEmailPreference(entity, memberKey)
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
            Catch xmlEx As XmlException
                Throw New Exception("Method: ooXMLHandler Msg: In XmlException Exception XML: " & memberDoc.OuterXml & "  Msg: " & xmlEx.Message)
            Catch ex As Exception
                Throw New Exception("Method: ooXMLHandler Msg: In Exception Exception XML: " & memberDoc.OuterXml & "  Msg: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Links each member in clicks/member to an activity. With forEachClick, each member gets a
        ''' new Click activity built from the mailingName and mailingDate fields set by
        ''' processCampaigns; otherwise they share the activityKey passed in.
        ''' </summary>
        Private Sub clickXMLHandler(ByVal memberDoc As XmlDocument, ByVal activityKey As Long, ByVal forEachClick As Boolean)

            Dim memberKey As Long
            Dim entity As String = "", remote_id As String
            Try
                '<member><remote_id>L151510</remote_id>
                'clicks/member  - get remote id from node
                '<remote_id>L99999</remote_id>
                Dim noder As XmlElement
                For Each noder In memberDoc.SelectNodes("clicks/member")
                    If Not noder Is Nothing Then
                        remote_id = noder.SelectSingleNode("remote_id").InnerText
                        If remote_id.Length > 0 Then
                            memberKey = u.OverrideBlank(remote_id.Substring(1, remote_id.Length - 1), 0, "")
                            entity = remote_id.ToString.Substring(0, 1)

                            If memberKey > 0 Then
                                ' Unlike the bounce handler, an unknown letter is passed to
                                ' addActivityLink as it stands.
                                Select Case entity
                                    Case "L" : entity = "tUserLead"
                                    Case "U" : entity = "tUser"
                                End Select

                                If forEachClick Then activityKey = addActivity("Click For " & mailingName, mailingDate)
                                addActivityLink(activityKey, entity, memberKey)
                            End If
                        End If
                    End If
                Next
            Catch xmlEx As XmlException
                Throw New Exception("Method: clickXMLHandler Msg: In XmlException Exception XML: " & memberDoc.OuterXml & "  Msg: " & xmlEx.Message)
            Catch ex As Exception
                Throw New Exception("Method: clickXMLHandler Msg: In Exception Exception XML: " & memberDoc.OuterXml & "  Msg: " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Links each member in opens/member to the single open activity created for the campaign.
        ''' </summary>
        Private Sub openXMLHandler(ByVal memberDoc As XmlDocument, ByVal activityKey As Long)
            Dim noder As XmlElement
            Dim memberKey As Long
            Dim entity As String = "", remote_id As String
            Try
                '<member><remote_id>L151510</remote_id>
                'opens/member  - get remote id from node
                '<remote_id>L99999</remote_id>

                For Each noder In memberDoc.SelectNodes("opens/member")
                    If Not noder Is Nothing Then
                        remote_id = noder.SelectSingleNode("remote_id").InnerText
                        If remote_id.Length > 0 Then
                            memberKey = u.OverrideBlank(remote_id.Substring(1, remote_id.Length - 1), 0, "")
                            entity = remote_id.ToString.Substring(0, 1)

                            If memberKey > 0 Then
                                Select Case entity
                                    Case "L" : entity = "tUserLead"
                                    Case "U" : entity = "tUser"
                                End Select
                                addActivityLink(activityKey, entity, memberKey)
                            End If
                        End If
                    End If
                Next
            Catch xmlEx As XmlException
                Throw New Exception("Method: openXMLHandler Msg: In XmlException Exception XML: " & memberDoc.OuterXml & "  Msg: " & xmlEx.Message)
            Catch ex As Exception
                Throw New Exception("Method: openXMLHandler Msg: In Exception Exception XML: " & memberDoc.OuterXml & "  Msg: " & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
