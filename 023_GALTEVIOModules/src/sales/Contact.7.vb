' Validates one imported contact row at a time and drives an email-marketing integration.
' Contact.prepImport runs field checks on the Validation object, resolves names to keys through
' Functions, and returns False if any row error was recorded. EmailMarketing's public methods each
' start with the overridden initRequest, which picks the vendor implementation into emVendor from
' the request's emailSystem parameter. They then either use the database session directly or
' delegate to emVendor. Only "myEmma" and "emmaJSON" set emVendor; any other name, or a missing
' emailSystem, leaves it as it was.
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.XML
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace sales

	Partial Public Class Contact
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation

#Region "Contact Validation"

		'--------------------------------------------------------------------------------------------------
		' prepImport
		' For DTS Imports
		'--------------------------------------------------------------------------------------------------
		Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
			' f performs the lookups from name to key; userKey is reused below as a scratch result
			' for every lookup, not only for users.
			Dim f As New Functions
			Dim userKey As Long = -1
			Dim lists As ArrayList

			Dim v As GALTEVIO.Framework.Validation
			v = validation

			' Each check works on the current row held by v and does not stop the method, so every
			' failing field can add its own error before the final result at the end.
			v.validLength("Salutation", 10)
			v.validLength("FirstName", 100)
			v.validLength("MiddleName", 100)
			v.validLength("LastName", 100)
			v.validLength("Title", 200)
			v.validBoolean("PrimaryContact", False)
			v.validLength("Phone1", 50)
			v.validLength("Phone2", 50)
			v.validLength("Cell", 50)
			v.validLength("Fax", 50)
			v.validLength("Pager", 50)
			v.validEmail("Email")
			v.validLength("SystemID", 50)
			' The company key is resolved against the session's company (v.s.CompanyKey), while
			' the lookups further down use v.companyKey.
			v.setEntityKey("CompanyKey", f.validCompanyName(v.s.CompanyKey, v.getFieldValue("CompanyKey"), -1))
			v.validLength("PAddress1", 100)
			v.validLength("PAddress2", 100)
			v.validLength("PAddress3", 100)
			v.validLength("PCity", 100)
			v.validLength("PState", 50)
			v.validLength("PPostalCode", 20)
			v.validLength("PCountry", 50)
			v.validLength("HAddress1", 100)
			v.validLength("HAddress2", 100)
			v.validLength("HAddress3", 100)
			v.validLength("HCity", 100)
			v.validLength("HState", 50)
			v.validLength("HPostalCode", 20)
			v.validLength("HCountry", 50)
			v.validLength("OAddress1", 100)
			v.validLength("OAddress2", 100)
			v.validLength("OAddress3", 100)
			v.validLength("OCity", 100)
			v.validLength("OState", 50)
			v.validLength("OPostalCode", 20)
			v.validLength("OCountry", 50)
			v.validLength("UserCompanyName", 200)
			v.validLength("Department", 300)
			v.validLength("UserRole", 300)
			v.validLength("Assistant", 300)
			v.validLength("AssistantPhone", 50)
			v.validEmail("AssistantEmail")
			v.validDate("Birthday")
			v.validLength("SpouseName", 300)
			v.validLength("Children", 500)
			v.validDate("Anniversary")
			v.validLength("Hobbies", 500)
			v.validLength("UserID", 100)
			v.validBoolean("Active", True)
			v.validBoolean("ClientVendorLogin", True)
			' LoginModified is set whenever either login column is present in the import, whatever
			' its values are.
			If v.columnExists("UserID") Or v.columnExists("Active") Then
				v.setFieldValue("LoginModified", True)
			End If

			v.setEntityKey("TitleKey", f.validTitle(v.companyKey, v.getFieldValue("TitleKey")))
			v.setEntityKey("SecurityGroupKey", f.validSecurityGroup(v.companyKey, v.getFieldValue("SecurityGroupKey")))
			v.setEntityKey("GLCompanyKey", f.ValidGLCompany(v.companyKey, v.getFieldValue("GLCompanyKey")))

			'Validate OwnerKey
			userKey = f.validUser(v.s.CompanyKey, v.getFieldValue("OwnerKey"), GALTEVIO.Framework.UserType.AnyUser)
			' A blank or unmatched owner gives a key of zero or less, and the row is then owned by
			' the importing session user, v.s.UserKey.
			If userKey <= 0 Then
				userKey = v.s.UserKey
			End If
			v.setEntityKey("OwnerKey", userKey)

			' This must run after OwnerKey is set above, because it reads OwnerKey back to decide
			' folder access; without an owner the row gets an error instead of a folder.
			If v.getFieldValue("CMFolderKey").Length > 0 Then
				If v.getFieldValue("OwnerKey", 0) <= 0 Then
					v.addRowError("Contact Owner is required to determine folder access")
				Else
					v.setFolderEntityKey("CMFolderKey", f.validFolderAdd(CLng(v.getFieldValue("OwnerKey")), v.getFieldValue("CMFolderKey"), "tUser"), "contact")
				End If
			End If

			' MarketingLists is a semicolon-separated list of names; for "A;;B" the split gives
			' "A", "", "B", and the empty entry is skipped. A key above zero adds an item, zero
			' adds a row error, and a negative result is passed over silently.
			If v.columnExists("MarketingLists") Then
				Dim list As New ASObject
				lists = New ArrayList
				Dim marketingLists As String() = v.getFieldValue("MarketingLists").Split(";")
				For Each li As String In marketingLists
					If li.Length > 0 Then
						Dim item As New ASObject
						userKey = f.validMarketingList(v.companyKey, li)
						If userKey > 0 Then
							item("MarketingListKey") = userKey
							item.Add("Entity", "tUser")
							' Each item is tied to the row's own UserKey field with entity
							' "tUser", and all items are wrapped under "updatedItems" in the
							' stored object.
							item.Add("EntityKey", v.getFieldValue("UserKey"))
							item.Add("selected", 1)
							lists.Add(item)
						ElseIf userKey = 0 Then
							v.addRowError("The value '" & li & "' in field Marketing Groups is not a valid Marketing Group name")
						End If
					End If
				Next
				list.Add("updatedItems", lists.ToArray)
				v.setFieldValue("marketingLists", list)
			End If

			'Validate Skills
			If v.columnExists("Skills") Then
				' Unlike marketing lists, empty entries are not skipped here, so a trailing ";"
				' passes an empty name to validSkill, and its return value decides what happens.
				Dim list As New ASObject
				lists = New ArrayList
				Dim userSkills As String() = v.getFieldValue("Skills").Split(";")
				For Each li As String In userSkills
					Dim item As New ASObject
					userKey = f.validSkill(v.companyKey, li)
					If userKey > 0 Then
						item("SkillKey") = userKey
						item("selected") = 1
						lists.Add(item)
					ElseIf userKey = 0 Then
						v.addRowError("The value '" & li & "' in field Skills is not a valid Skill")
					End If
				Next
				list.Add("updatedItems", lists.ToArray)
				v.setFieldValue("skills", list)
			End If

			'Validate Services
			If v.columnExists("Services") Then
				Dim list As New ASObject
				lists = New ArrayList
				Dim userServices As String() = v.getFieldValue("Services").Split(";")
				For Each li As String In userServices
					Dim item As New ASObject
					userKey = f.validService(v.companyKey, li)
					If userKey > 0 Then
						item("ServiceKey") = userKey
						item("selected") = 1
						lists.Add(item)
					ElseIf userKey = 0 Then
						v.addRowError("The value '" & li & "' in field Services is not a valid Service")
					End If
				Next
				list.Add("updatedItems", lists.ToArray)
				v.setFieldValue("services", list)
			End If

			'Validate ContactMethod
			userKey = f.validContactMethod(v.getFieldValue("ContactMethod"))
			' A lookup result of -2 is stored as 0; every other result, including other negative
			' values, is stored unchanged.
			v.setEntityKey("ContactMethod", IIf(userKey = -2, 0, userKey))

			v.validBoolean("DoNotCall", False)
			v.validBoolean("DoNotEmail", False)
			v.validBoolean("DoNotMail", False)
			v.validBoolean("DoNotFax", False)
			v.validTimeZone("TimeZoneIndex")
			v.validDate("DateConverted")

			'GL COmpanies
			If v.columnExists("GLCompanies") Then
				lists = New ArrayList
				Dim GLCompanies As String() = v.getFieldValue("GLCompanies").Split(";")
				For Each glComp As String In GLCompanies
					Dim item As New ASObject
					userKey = f.ValidGLCompany(v.companyKey, glComp)
					If userKey > 0 Then
						item("GLCompanyKey") = userKey
						item("Selected") = 1
						lists.Add(item)
					ElseIf userKey = 0 Then
						v.addRowError("The value '" & glComp & "' in field GL Companies is not a valid GL Company")
					End If
				Next
				v.setFieldValue("tGLCompanyAccess", lists.ToArray)
			End If

			' True only when none of the checks above recorded a row error.
			Return Not v.rowErrorsExist
		End Function


		''' <summary>
		''' No checks of its own run here; the result reflects only errors already recorded on v,
		''' for example by prepImport.
		''' </summary>
		Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
			Dim v As GALTEVIO.Framework.Validation
			v = validation

			Return Not v.rowErrorsExist
		End Function

		''' <summary>
		''' Both of these methods only initialize the request and return the response as initRequest
		''' left it, whether initialization succeeded or not.
		''' </summary>
		Public Function assignToProjects(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If
			Return response
		End Function

		Public Function updateRates(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If
			Return response
		End Function

		''' <summary>
		''' Reads the RestrictToGLCompany preference of the company that owns the current user,
		''' taking OwnerCompanyKey when it is set and CompanyKey otherwise. A NULL setting counts as
		''' 0, and the method returns True only when the value is exactly 1.
		''' </summary>
		Protected Function restrictToGLCompany() As Boolean
			Dim sql As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
			sql &= " from tUser u (nolock) "
			sql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
			sql = sql & " Where u.UserKey = " & CStr(userKey)

			d.RemoveParameters()
			Dim restrict As Integer = CInt(d.ExecScalar(CommandType.Text, sql))
			If restrict = 1 Then
				Return True
			Else
				Return False
			End If
		End Function

#End Region

	End Class

#Region "myEmma API Connections"

	Public Class EmailMarketing
		Inherits Framework.RemoteObjectHandler

		Private myEmmaWS As New GALTEVIO.myEmma.emmaRemoteService_Service
		Private activityKey As Long = 0
		Private emailSystem As ASObject
		Private mailingSetup As DataRow
		Private userList As DataSet
		Private deleteList As DataSet
		''' <summary>
		''' Chosen per request in initRequest; every vendor-backed method below relies on it having
		''' been set.
		''' </summary>
		Private emVendor As GALTEVIO.Framework.EmailMarketing.IEmailMarketingBase

		''' <summary>
		''' The base validation runs first, and a vendor is chosen only when it succeeds and the
		''' parameters carry emailSystem. The "myEmma" implementation also receives the emailSystem
		''' settings, while "emmaJSON" does not.
		''' </summary>
		Public Overrides Function initRequest(ByVal request As ASObject, Optional validateTicket As Boolean = True, Optional validateClientLogin As Boolean = False) As Boolean
			Dim result = MyBase.initRequest(request, validateTicket, validateClientLogin)

			If result = True Then
				emailSystem = request("parameters")("emailSystem")

				'Gets the email system from the pass in email system name
				If emailSystem IsNot Nothing Then
					Select Case u.OverrideBlank(emailSystem("EmailSystem"))
						Case "myEmma"
							emVendor = New GALTEVIO.Framework.EmailMarketingCore(d, companyKey, userKey, "UI", emailSystem)
						Case "emmaJSON"
							emVendor = New GALTEVIO.Framework.EmailMarketing.EmmaJSON(d, companyKey, userKey, "UI")
					End Select
				End If
			End If

			Return result
		End Function

		''' <summary>
		''' Gets tMailingSetup data for the current company
		''' </summary>
		Public Function getData(ByVal request As ASObject) As ASObject

			' Reads the setup straight from the database and does not use emVendor.
			If Not initRequest(request) Then
				Return response
			End If

			d.RemoveParameters()

			' set additional parameters
			d.AddParameter("@CompanyKey", companyKey)

			' The setup rows are returned under "tMailingSetup", and the end time is stamped
			' before the response goes back.
			data.Add("tMailingSetup", d.ExecuteDataTable("sptMailingSetupGet"))
			setEndTime()

			Return response
		End Function

#Region "myEmma"
		''' <summary>
		''' Gets the mailings (campaigns) of the email system as a table of name, id and date
		''' </summary>
		Public Function getList(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim xDoc As New Xml.XmlDocument()
			Dim dbConn As New DBSession

			Try
				' Each campaign entry's value supplies name, id and date; when an entry has no
				' date, MailingDate stays DBNull in the table.
				Dim mailings As ASObject = emVendor.getCampaigns(GALTEVIO.Framework.EmailMarketingCore.marketingVendor.myEmma)

				Dim dt As New DataTable
				Dim r As DataRow
				dt.Columns.Add("MailingName", Type.GetType("System.String"))
				dt.Columns.Add("MailingID", Type.GetType("System.String"))
				dt.Columns.Add("MailingDate", Type.GetType("System.DateTime"))

				If mailings IsNot Nothing Then
					For Each mailing As Object In mailings
						r = dt.NewRow
						r("MailingName") = mailing.value("MailingName")
						r("MailingID") = mailing.value("MailingID")
						If mailing.value("MailingDate") IsNot Nothing Then r("MailingDate") = u.OverrideBlank(mailing.value("MailingDate"))
						dt.Rows.Add(r)
					Next
				End If

				data.Add("mailings", dt)
			Catch ex As Exception
				appendError("Error: " & ex.Message)

			End Try

			Return response
		End Function

		Public Function save(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' Settings come from parms here. Every flag defaults to 0 when blank, and LastSync is
			' converted with DBDateValue.
			emailSystem = parms("emailSystem")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@EmailSystem", u.OverrideBlank(emailSystem("EmailSystem")))
			d.AddParameter("@SystemID", u.OverrideBlank(emailSystem("SystemID")))
			d.AddParameter("@UserID", u.OverrideBlank(emailSystem("UserID")))
			d.AddParameter("@Password", u.OverrideBlank(emailSystem("Password")))
			d.AddParameter("@AddActivityForSentEmail", u.OverrideBlank(emailSystem("AddActivityForSentEmail"), 0))
			d.AddParameter("@AddActivityForBB", u.OverrideBlank(emailSystem("AddActivityForBB"), 0))
			d.AddParameter("@AddActivityForOpens", u.OverrideBlank(emailSystem("AddActivityForOpens"), 0))
			d.AddParameter("@AddActivityForClick", u.OverrideBlank(emailSystem("AddActivityForClick"), 0))
			d.AddParameter("@AddActivityForEachClick", u.OverrideBlank(emailSystem("AddActivityForEachClick"), 0))
			d.AddParameter("@BBDeactivate", u.OverrideBlank(emailSystem("BBDeactivate"), 0))
			d.AddParameter("@BBRemoveFromLists", u.OverrideBlank(emailSystem("BBRemoveFromLists"), 0))
			d.AddParameter("@BBDelete", u.OverrideBlank(emailSystem("BBDelete"), 0))
			d.AddParameter("@AutoSync", u.OverrideBlank(emailSystem("AutoSync"), 0))
			d.AddParameter("@SyncUsers", u.OverrideBlank(emailSystem("SyncUsers"), 0))
			d.AddParameter("@LastSync", u.DBDateValue(emailSystem("LastSync")))
			d.ExecNonQuery("sptMailingSetupUpdate")

			' Nothing is reported here if the database call raised errors. A non-negative return
			' value is added under the key "Reponse", spelled exactly as clients must read it; -1
			' means the update failed and -2 the insert, while other negative values add no
			' message.
			If d.ErrorCount = 0 Then
				If d.ReturnValue >= 0 Then
					response.Add("Reponse", d.ReturnValue)
				Else
					If d.ReturnValue = -1 Then
						appendError("The email system could not be updated.")
					ElseIf d.ReturnValue = -2 Then
						appendError("The email system could not be inserted.")
					End If
				End If
			End If

			Return response

		End Function

		''' <summary>
		''' Processes a campaign through the email system
		''' </summary>
		Public Function processCampaigns(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If
			Dim campaign As ASObject = parms("campaign")
			' Defaults to the current time as a string when the caller sends no startTime; the
			' methods below do the same.
			emVendor.startTime = u.OverrideBlank(parms("startTime"), Now.ToString)

			Try
				emVendor.processCampaigns(campaign)
			Catch ex As Exception
				Throw New Exception(ex.Message)
			End Try

			Return response
		End Function


		''' <summary>
		''' Initializes the sync: returns the mailing credentials, the user list and, after a previous sync, the delete list.
		''' </summary>
		Public Function initialize(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim campaigns As ASObject = emVendor.getCampaigns(Nothing)

			data.Add("mailingCredentials", emVendor.getMailingInfo)

			'array of marketing List
			emVendor.initUserList(emVendor.lastSync)
			data.Add("userList", emVendor.getUserList)

			'initDeleteList
			If emVendor.lastSync > "01/01/1901" Then
				emVendor.initDeleteList(emVendor.lastSync)
				data.Add("deleteList", emVendor.getDeleteList)
			Else
				data.Add("deleteList", Nothing)
			End If

			Return response

		End Function

		''' <summary>
		''' Adds the custom fields in myEmma that are not built into the system.
		''' </summary>
		Public Function addFields(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Try
				emVendor.startTime = u.OverrideBlank(parms("startTime"), Now.ToString)
				emVendor.addFields()
			Catch ex As Exception
				' A failure is recorded as a response error, and the response is still returned
				' normally.
				appendError("addFields - EXCEPTION: " & ex.Message, "", CStr(0), "System")
			End Try

			Return response
		End Function

		''' <summary>
		''' Adds one group to myEmma and associates it to Marketing List
		''' </summary>
		Public Function createGroups(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If
			Try
				Dim group As ASObject = parms("group")
				emVendor.startTime = u.OverrideBlank(parms("startTime"), Now.ToString)
				emVendor.createGroup(group)

				' Echoes the caller's progress value and returns the start time actually used,
				' which is the current time if none was sent.
				response.Add("progress", parms("progress"))
				response.Add("startTime", emVendor.startTime.ToString)

			Catch ex As Exception
				appendError(ex.Message, "", CStr(0), "System")
			End Try

			Return response
		End Function

		Public Function addMembers(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim members As Array = parms("members")
			emVendor.startTime = u.OverrideBlank(parms("startTime"), Now.ToString)

			' An empty members array skips the vendor call entirely; a vendor exception becomes a
			' row-level error.
			If members.Length > 0 Then
				Try
					emVendor.updateMember(members)
				Catch ex As Exception
					appendError("METHOD: addMembers " & ex.Message, "row")
				End Try
			End If

			Return response
		End Function

		Public Function deleteMembers(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If
			Try
				' Here the cast and the vendor call both sit inside the Try, so any failure, not
				' only the vendor's, becomes a row-level error.
				Dim members As Array = parms("members")
				emVendor.startTime = u.OverrideBlank(parms("startTime"), Now.ToString)
				If members.Length > 0 Then
					emVendor.deleteMember(members)
				End If

			Catch ex As Exception
				appendError("METHOD: deleteMembers" & ex.Message, "row")
			End Try

			Return response
		End Function


		''' <summary>
		''' Adds Members to the newly created group or to groups already found in myEmma
		''' </summary>
		Public Function updateGroups(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim members As Object = parms("groups")
			emVendor.startTime = u.OverrideBlank(parms("startTime"), Now.ToString)

			'Ensure proper setup is loaded
			If Not emVendor.isInitialized Then
				emVendor.updateInitialized(emVendor.getMailingSetup)
			End If

			Try
				emVendor.addMembersToGroup(members)
			Catch ex As Exception
				appendError("METHOD: updateGroups" & ex.Message, "row")
			End Try

			Return response
		End Function

		Public Function updateLastSync(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' LastSync is set to the database server's UTC clock, not to any startTime sent by the
			' client; the company key is converted to Integer before it is placed into the SQL
			' text.
			Dim cKey As Integer = CInt(companyKey)
			Dim sql As String = ""

			sql = "UPDATE tMailingSetup SET LastSync = GETUTCDATE() WHERE CompanyKey = " & cKey.ToString

			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sql, True)

			Return response
		End Function
#End Region

	End Class

#End Region

End Namespace
