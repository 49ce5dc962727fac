' Serves remote requests about sales opportunities, which are stored as tLead rows. Each request
' handler takes an ASObject, calls initRequest, and returns the response unchanged if that fails.
' Otherwise it reads values from parms, runs a stored procedure or built SQL text, and adds the
' results to the shared response as named tables. updateOpportunity saves the lead and stores the
' returned key in data("LeadKey"); people, segments, custom fields and billing items then use that
' key, so they must run after the save. Deletion goes through deleteOpportunityByKey, which reads
' rights flags that its caller sets first.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework

Namespace sales
	''' <summary>
	''' Also implements IValidation: prepImport normalises an imported row and validateData enforces
	''' its required columns, and both return whether the row is free of errors.
	''' </summary>
	Public Class Opportunity
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements IValidation
        Private f As New Framework.Functions
		''' <summary>
		''' Set from the caller's deleteOpp right by delete and deleteAllForACompany. It starts
		''' False, so no delete right is assumed until one of those methods has checked it.
		''' </summary>
		Public canDeleteOpportunities As Boolean = False
		''' <summary>
		''' Filled from the editOtherOpp right by updateMultiple, delete and deleteAllForACompany.
		''' deleteOpportunityByKey reads it to allow or refuse leads managed by other users, so it
		''' must be set before that method runs.
		''' </summary>
		Public canEditOtherOpportunities As Boolean = False

		''' <summary>
		''' Returns the lead header and its user list for the listing tab. sptLeadInfoGet gets only
		''' the lead key, and its first two result sets are added as tLead and tLeadUser, so the
		''' procedure must keep that result order.
		''' </summary>
		Public Function getListingTabInfo(request As ASObject) As ASObject
            ' initRequest must succeed before parms, companyKey or userKey are read. When it
            ' fails, the response is returned as it stands and nothing touches the database.
            If Not initRequest(request) Then Return response
            
			' LeadKey is read with 0 given as the fallback value.
			Dim leadKey As Long = u.OverrideBlank(parms("LeadKey"), 0, "")
            
			' Parameters from any earlier call are removed first, so only the lead key reaches
			' sptLeadInfoGet.
			d.RemoveParameters()
			d.AddParameter("@LeadKey", leadKey)
			Dim ds As DataSet = d.ExecuteDataset("sptLeadInfoGet")
			Dim dt As DataTable = ds.Tables(0)
			addTable(ds.Tables(0), "tLead")
			addTable(ds.Tables(1), "tLeadUser")
			setEndTime()
			Return response
		End Function
		
        ''' <summary>
        ''' Loads everything the opportunity detail view needs in one call. sptLeadGetAllDetails
        ''' gets the company, the lead and the calling user, and its ten result sets are mapped to
        ''' table names by position. Adding or reordering result sets in the procedure means
        ''' changing this mapping as well.
        ''' </summary>
        Public Function getData(ByVal request as ASObject) as ASObject
            If Not initRequest(request) Then Return response
	
            Dim leadKey As Long = u.OverrideBlank(parms("LeadKey"), 0, "")
             
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@LeadKey", leadKey)
			d.AddParameter("@UserKey", userKey)
			Dim ds As DataSet = d.ExecuteDataset("sptLeadGetAllDetails")
			Dim dt As DataTable = ds.Tables(0)
            
			addTable(ds.Tables(0), "tLead")
			addTable(ds.Tables(1), "lastActivity")
			addTable(ds.Tables(2), "nextActivity")
		    addTable(ds.Tables(3), "tLeadUser")
			addTable(ds.Tables(4), "tLeadSpecSheets")
			addTable(ds.Tables(5), "attachments")
            addTable(ds.Tables(6), "segments")
            addTable(ds.Tables(7), "billingItems")
			addTable(ds.Tables(8), "divisions")
			addTable(ds.Tables(9), "products")

            ' Custom field values for the lead are merged into response("data"). The source is the
            ' lead table, which is the first result set, keyed on LeadKey and scoped to the
            ' caller's company.
            Dim cf as New Framework.CustomFields
            cf.getData(response("data"), "Lead", dt, "LeadKey", "", companyKey)

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Returns the lead's history as two tables: the first result set of sptLeadGetHistory as
		''' tActivity and the second as tCalendar.
		''' </summary>
		Public Function getHistory(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			d.RemoveParameters()
			d.AddParameter("@LeadKey", parms("LeadKey"))
			Dim ds As DataSet = d.ExecuteDataset("sptLeadGetHistory")
			Dim dt As DataTable = ds.Tables(1)
			addTable(ds.Tables(0), "tActivity")
			addTable(ds.Tables(1), "tCalendar")

			setEndTime()
			Return response
		End Function

        ''' <summary>
        ''' Looks up one user's key, name and role. The key is held in a Long before it is joined
        ''' into the query text, so the WHERE clause always compares UserKey with a number.
        ''' </summary>
        Public Function getUserInfo(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim lUserKey As Long = u.OverrideBlank(parms("UserKey"))
            Dim sQuery As String = ""
            sQuery = "SELECT UserKey, UserName, UserRole FROM vUserName (nolock) WHERE UserKey = " & lUserKey

            d.RemoveParameters()
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)

            addTable(dt, "table")

            Return response
        End Function

        ''' <summary>
        ''' Returns the account manager key of the company given in CompanyKey as a one-column
        ''' table. No row comes back when the key matches no company.
        ''' </summary>
        Public Function getCompanyAccountManager(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim lCompanyKey As Long = u.OverrideBlank(parms("CompanyKey"))
            Dim sQuery As String = ""
            sQuery = "SELECT c.AccountManagerKey FROM tCompany c (nolock) WHERE c.CompanyKey = " & lCompanyKey

            d.RemoveParameters()
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)

            addTable(dt, "table")

            Return response
        End Function

		''' <summary>
		''' Lists the spec sheets attached to a lead, limited to Entity 'Lead' and sorted by
		''' subject.
		''' </summary>
		Public Function getSpecList(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Dim leadKey As Long = u.OverrideBlank(parms("LeadKey"))
			Dim sQuery As String = ""
            sQuery = "Select SpecSheetKey, Subject, Description FROM tSpecSheet (nolock)"
            sQuery &= " Where Entity='Lead' And EntityKey = " & leadKey
            sQuery &= " Order By Subject "

			d.RemoveParameters()
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)

			addTable(dt, "table")

			Return response
		End Function

		''' <summary>
		''' Finds the primary contact of a contact company together with the company's account
		''' manager. The result is then narrowed by folder access and by ownership, according to the
		''' flags the client sends.
		''' </summary>
		Public Function getPrimaryContact(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Dim ContactCompanyKey As Long = u.OverrideBlank(parms("ContactCompanyKey"))
			' SafeKeyList keeps only the whole-number entries, so ContactFolderKeys is either
			' empty or a comma list of numbers that can go straight into an IN clause.
			Dim ContactFolderKeys As String = SafeKeyList(u.OverrideBlank(parms("ContactFolderKeys"), ""))
			Dim UseContactFolders As Integer = u.OverrideBlank(parms("UseContactFolders"), 0, "")
			Dim ViewOtherContacts As Integer = u.OverrideBlank(parms("ViewOtherContacts"), 0, "")

			Dim sQuery As String = ""
			sQuery = "SELECT u.UserKey, u.UserName, c.AccountManagerKey FROM tCompany c (nolock) "
			sQuery &= " INNER JOIN vUserName u (nolock) ON c.PrimaryContact = u.UserKey"
            sQuery &= " WHERE c.CompanyKey = " & ContactCompanyKey
			' When folders are in use, contacts with no folder stay visible along with those in
			' the listed folders; an empty list lets only contacts with no folder through.
			' Example: keys '3,7' add CMFolderKey IS NULL OR CMFolderKey IN (3,7).
			If UseContactFolders = 1 Then
				If ContactFolderKeys.Length > 0 Then
					sQuery &= " AND (u.CMFolderKey IS NULL OR u.CMFolderKey IN (" & ContactFolderKeys & "))"
				Else
					sQuery &= " AND u.CMFolderKey IS NULL "
				End If
			End If

            ' A ViewOtherContacts value of 0 limits the result to contacts whose OwnerKey is the
            ' calling user.
            If ViewOtherContacts = 0 Then
                sQuery &= " AND OwnerKey = " & userKey
            End If
			
			d.RemoveParameters()
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)
			addTable(dt, "table")

			Return response
		End Function

		''' <summary>
		''' Counts estimates of types 1, 2 and 3 that are linked to the lead. The LeadKey &gt; 0
		''' test makes a key of 0 return a count of 0, instead of counting estimates that have no
		''' lead.
		''' </summary>
		Public Function getEstimateCount(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Dim leadKey As Long = u.OverrideBlank(parms("LeadKey"))
			Dim sQuery As String = ""
			sQuery = "select count(*) as EstimateCount from tEstimate (NOLOCK) where EstType in (1,2,3) and LeadKey > 0 and LeadKey= " & leadKey

			d.RemoveParameters()
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)

			addTable(dt, "table")

			Return response
		End Function

		''' <summary>
		''' Returns the BillableClient value of the company passed in as ContactCompanyKey.
		''' </summary>
		Public Function getBillableClient(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Dim lCompanyKey As Long = u.OverrideBlank(parms("ContactCompanyKey"))
			Dim sQuery As String = ""
			sQuery = "select BillableClient from tCompany (NOLOCK) where CompanyKey=" & lCompanyKey

			d.RemoveParameters()
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)
			addTable(dt, "table")

			Return response
		End Function

		''' <summary>
		''' Builds a people search whose base set depends on AreaValue. 0 gives active users of the
		''' company the client names in CurrentCompanyKey, 1 gives active users of the caller's own
		''' company, and 2 gives active users owned by the caller's company. The name filter and the
		''' exclusion list are then appended to that base.
		''' </summary>
		Public Function searchPeople(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Dim CurrentCompanyKey As Long = u.OverrideBlank(parms("CurrentCompanyKey"))
			Dim ContactFolderKeys As String = SafeKeyList(u.OverrideBlank(parms("ContactFolderKeys"), ""))
			Dim AreaValue As Long = u.OverrideBlank(parms("AreaValue"))
			Dim SearchText As String = u.OverrideBlank(parms("SearchText"), "")
			Dim CurrentPeople As String = SafeKeyList(u.OverrideBlank(parms("CurrentPeople"), ""))

            Dim sQuery As String = ""

			Select Case AreaValue
				Case 0	' Current company and current contact
                    sQuery = "Select UserKey, UserName, u.Email, u.UserRole as Role, u.CompanyName"
                    sQuery &= " from vUserName u (nolock) "
                    sQuery &= " Where u.Active = 1 AND u.CompanyKey = " & CurrentCompanyKey
                    ' Same folder rule as in getPrimaryContact: contacts with no folder always
                    ' pass, and listed folders are added when any keys were sent.
                    If ContactFolderKeys.Length > 0 Then
                        sQuery &= " AND (CMFolderKey is null OR CMFolderKey in (" & ContactFolderKeys & "))"
                    Else
                        sQuery &= " AND CMFolderKey is null"
                    End If
				' No folder filter applies here, so the caller's own company users are not limited
				' by contact folders.
				Case 1	' MyMonkee for current company
                    sQuery = "Select UserKey, u.UserName, u.Email, u.UserRole as Role, u.CompanyName"
                    sQuery &= " from vUserName u (nolock) "
                    sQuery &= " Where u.Active = 1 AND u.CompanyKey = " & companyKey
				Case 2	' My Customers
                    sQuery = "Select UserKey, UserName, u.Email, u.UserRole as Role, u.CompanyName"
                    sQuery &= " from vUserName u (nolock) "
                    ' Selects on OwnerCompanyKey rather than CompanyKey, so the rows are contacts
                    ' owned by the caller's company whatever company they belong to.
                    sQuery &= " Where u.Active = 1 AND u.OwnerCompanyKey = " & companyKey
                    If ContactFolderKeys.Length > 0 Then
                        sQuery &= " AND (CMFolderKey is null OR CMFolderKey in (" & ContactFolderKeys & "))"
                    Else
                        sQuery &= " AND CMFolderKey is null"
                    End If
			End Select

			' Both sides are upper-cased, so matching ignores case. The text is wrapped in %
			' wildcards, so for example 'ann' matches Joanne anywhere in the name.
			If SearchText.Length > 0 Then
				sQuery &= " AND UPPER(UserName) like '%" & u.DBSafe(SearchText.ToUpper) & "%' "
			End If

			' Keys in CurrentPeople are left out of the results. Example: '5,9' appends UserKey
			' not in (5,9).
			If CurrentPeople.Length > 0 Then
				sQuery &= " AND UserKey not in (" & CurrentPeople & ")"
			End If

			' Sorting is appended last because every filter above is added with AND onto the WHERE
			' clause.
			sQuery &= " Order By UserName"

			d.RemoveParameters()
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)

			addTable(dt, "table")

			Return response
		End Function

		''' <summary>
		''' Lists rows from the lead listing view for one contact, whose key the client sends as
		''' UserKey, falling back to 0.
		''' </summary>
		Public Function getOppsForAContact(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Dim contactUserKey As Long = u.OverrideBlank(parms("UserKey"), 0, "")
			Dim sQuery As String = ""

			' What youre trying to get back here is all opportunities that the user (contactkey) has been a part of.
			' not just all opportunities that the user is the account manager on, this will conflict with thinking about
			' the contact and their relationship to the the opportunity.

            sQuery = "select * from vListing_Lead (nolock) Where ContactKey = " & contactUserKey

			' When ViewOtherManagers is False, or the caller lacks the right to other
			' opportunities, only opportunities managed by the caller are returned.
			If parms("ViewOtherManagers") = False OrElse Not f.GetUserRight(userKey, "viewOtherOpp") Then
				sQuery &= " AND AccountManagerKey = " & userKey.ToString
			End If

			d.RemoveParameters()
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sQuery)

			addTable(dt, "table")

			Return response
		End Function

        ''' <summary>
        ''' Saves one opportunity, new or existing, and then its dependent data. The order matters
        ''' because every later step uses the key stored in data("LeadKey") after the save. For a
        ''' new lead the client sends LeadKey 0 and receives the new key and LeadID. For an existing
        ''' lead, stage and status changes are logged by comparing the stored row with the submitted
        ''' values.
        ''' </summary>
        Public Function updateOpportunity(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
			
			Dim u2 As New Framework.DBSession() 
            u2.Load("user", userKey)
			
            Dim opportunity As ASObject = parms("opportunity")
            Dim LeadStageKey As Long = u.OverrideBlank(opportunity("LeadStageKey"), 0, "")

            ' leadrow is read before sptLeadUpdate runs, so it still holds the stored stage and
            ' status that the change checks below compare against. For a new opportunity it stays
            ' Nothing, and it is read only in the branch for existing leads.
            Dim leadrow As DataRow
            If u.OverrideNull(opportunity("LeadKey"), 0) > 0 Then
                leadrow = f.GetLeadRow(u.OverrideNull(opportunity("LeadKey"), 0))
            End If
		
			d.RemoveParameters()
			' A missing LeadKey is sent as 0, which marks the save as a new opportunity.
			d.AddParameter("@LeadKey", u.OverrideNull(opportunity("LeadKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)

			d.AddParameter("@Subject", u.DBValue(opportunity("Subject")))
			d.AddParameter("@ContactCompanyKey", u.DBValue(opportunity("ContactCompanyKey"), 0))
			d.AddParameter("@ContactKey", u.DBValue(opportunity("ContactKey"), 0))  
            d.AddParameter("@AccountManagerKey", u.DBValue(opportunity("AccountManagerKey"), 0))
			d.AddParameter("@ProjectTypeKey", u.DBValue(opportunity("ProjectTypeKey"), 0))
			d.AddParameter("@Competitors", u.DBValue(opportunity("Competitors")))
			d.AddParameter("@LeadStatusKey", u.DBValue(opportunity("LeadStatusKey"), 0))
			d.AddParameter("@LeadStageKey", u.DBValue(opportunity("LeadStageKey"), 0))
			d.AddParameter("@LeadOutcomeKey", u.DBValue(opportunity("LeadOutcomeKey"), 0))
            d.AddParameter("@CurrentStatus", u.DBValue(opportunity("CurrentStatus")))
            d.AddParameter("@OutcomeComment", SqlDbType.Text, u.DBValue(opportunity("OutcomeComment")))
			d.AddParameter("@Probability", SqlDbType.Int, u.DBValue(opportunity("Probability"), 0))    
			' Money amounts, the two cost percentages, VALLELOR and Labor are read with 0.00 given
			' as the fallback value.
			d.AddParameter("@SaleAmount", SqlDbType.Money, u.OverrideBlank(opportunity("SaleAmount"), 0.00, "", 2))
			d.AddParameter("@OutsideCostsGross", SqlDbType.Money, u.OverrideBlank(opportunity("OutsideCostsGross"), 0.00, "", 2))
			d.AddParameter("@MediaGross", SqlDbType.Money, u.OverrideBlank(opportunity("MediaGross"), 0.00, "", 2))
			d.AddParameterDec("@OutsideCostsPerc", u.OverrideBlank(opportunity("OutsideCostsPerc"), 0.00, "", 2))
			d.AddParameterDec("@MediaPerc", u.OverrideBlank(opportunity("MediaPerc"), 0.00, "", 2))
            d.AddParameter("@VALLELOR", SqlDbType.Money, u.OverrideBlank(opportunity("VALLELOR"), 0.00, "", 2))
			d.AddParameter("@SubAmount", SqlDbType.Money, u.DBValue(opportunity("SubAmount")))
			d.AddParameter("@Margin", u.DBValue(opportunity("Margin")))
            d.AddParameter("@Bid", u.DBValue(opportunity("Bid")))
            d.AddParameter("@BidDate", u.DBValue(opportunity("BidDate")))
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(opportunity("StartDate")))
			d.AddParameter("@EstCloseDate", SqlDbType.SmallDateTime, u.DBValue(opportunity("EstCloseDate")))
			d.AddParameter("@ActualCloseDate", SqlDbType.SmallDateTime, u.DBValue(opportunity("ActualCloseDate")))
			d.AddParameter("@Comments", SqlDbType.Text, u.DBValue(opportunity("Comments")))

            d.AddParameter("@WWPCurrentLevel", u.DBValue(opportunity("WWPCurrentLevel")))
            d.AddParameter("@WWPNeedSupply", u.DBValue(opportunity("WWPNeedSupply")))
            d.AddParameter("@WWPNeedSupplyComment", SqlDbType.Text, u.DBValue(opportunity("WWPNeedSupplyComment")))
            d.AddParameter("@WWPTimeline", u.DBValue(opportunity("WWPTimeline")))
            d.AddParameter("@WWPTimelineComment", SqlDbType.Text, u.DBValue(opportunity("WWPTimelineComment")))
            d.AddParameter("@WWPDecisionMakers", u.DBValue(opportunity("WWPDecisionMakers")))
            d.AddParameter("@WWPDecisionMakersComment", SqlDbType.Text, u.DBValue(opportunity("WWPDecisionMakersComment")))
            d.AddParameter("@WWPBudget", u.DBValue(opportunity("WWPBudget")))
            d.AddParameter("@WWPBudgetComment", SqlDbType.Text, u.DBValue(opportunity("WWPBudgetComment")))

            d.AddParameter("@UpdatedByKey", userKey)
            d.AddParameter("@CMFolderKey", u.DBValue(opportunity("CMFolderKey"), 0))
			d.AddParameter("@DateConverted", SqlDbType.SmallDateTime, u.DBDateValue(opportunity("DateConverted"), false))
  		  	' EstimateType is read with 1 as its fallback value, while the other numeric options
  		  	' here use 0.
  		  	d.AddParameter("@EstimateType", u.OverrideBlank(opportunity("EstimateType"), 1, ""))
            d.AddParameter("@TemplateProjectKey", u.DBValue(u.OverrideBlank(opportunity("TemplateProjectKey"), 0, ""), 0))
            d.AddParameter("@MultipleSegments", u.OverrideBlank(opportunity("MultipleSegments"), 0, ""))
  		  	d.AddParameter("@LayoutKey", u.DBValue(u.OverrideBlank(opportunity("LayoutKey"), 0,""),0))
            d.AddParameter("@ConvertEntity", u.DBValue(u.OverrideBlank(opportunity("ConvertEntity"))))
            d.AddParameter("@ConvertEntityKey", u.DBValue(u.OverrideBlank(opportunity("ConvertEntityKey"), 0, ""), 0))
            d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(opportunity("GLCompanyKey"), 0, ""), 0))
            d.AddParameter("@Labor", SqlDbType.Money, u.OverrideBlank(opportunity("Labor"), 0.00, "", 2))
            d.AddParameter("@Months", u.OverrideBlank(opportunity("Months"), 0, ""))
            d.AddParameter("@SpreadExpense", u.OverrideBlank(opportunity("SpreadExpense"), 0, ""))

            d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(opportunity("ClientDivisionKey"), 0, ""), 0))
            d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(opportunity("ClientProductKey"), 0, ""), 0))

            ' The same procedure serves both inserts and updates. Its return value is taken as the
            ' lead's key either way, and every step below uses that key.
            d.ExecNonQuery("sptLeadUpdate")

            data("LeadKey") = d.ReturnValue
            ' A submitted LeadKey of 0 means this call created the lead. The creation is logged,
            ' and the new row is read back so its LeadID can be returned to the client.
            If u.OverrideNull(opportunity("LeadKey"), 0) = 0 Then
                f.LogEvent(userKey, "Opportunity", data("LeadKey"), "Created", 0, "Opportunity Subject: " & u.OverrideBlank(opportunity("Subject")) & " was created", u.OverrideBlank(opportunity("CompanyName")), "", 0)
                Dim lead As DataRow = f.GetLeadRow(u.OverrideNull(data("LeadKey"), 0))
                data("LeadID") = lead("LeadID")
            Else

                ' ** changed from leadrow to actual row from db because the stored procedure updates status to new status this caused a bug
                ' ** which caused a infinite loop at stage change history
                If u.OverrideBlank(leadrow("LeadStatusKey"), 0, "") <> u.OverrideBlank(opportunity("LeadStatusKey"), 0, "") Then	' status change
                    ' The new status name is looked up from the submitted key, while the old name
                    ' comes from the row read before the save.
                    f.LogEvent(userKey, "Opportunity", data("LeadKey"), "Status Changed", 0, "Opportunity Subject: " & u.OverrideBlank(opportunity("Subject")) & " status was changed to " & f.GetLeadStatusName(u.OverrideBlank(opportunity("LeadStatusKey"), 0, "")) & " from " & u.OverrideBlank(leadrow("LeadStatusName")), u.OverrideBlank(opportunity("CompanyName")), "", 0)
                End If
                If u.OverrideBlank(leadrow("LeadStageKey"), 0, "") <> u.OverrideBlank(opportunity("LeadStageKey"), 0, "") Then	' stage change
                    ' Unlike the status message, the new stage name is taken from the
                    ' LeadStageName the client sent, not looked up from the key.
                    f.LogEvent(userKey, "Opportunity", data("LeadKey"), "Stage Changed", 0, "Opportunity Subject: " & u.OverrideBlank(opportunity("Subject")) & " stage was changed to " & u.OverrideBlank(opportunity("LeadStageName"), "") & " from " & u.OverrideBlank(leadrow("LeadStageName")), u.OverrideBlank(opportunity("CompanyName")), "", 0)
                End If
            End If


            ' update people
            updatePeople()

            ' update segments
            If parms("segments") IsNot Nothing Then
                ' Segments and billing items are saved through Project.Campaign, which is given
                ' this response. It receives the submitted key (0 for a new lead) and the saved
                ' key, and the map it returns goes back to the client as keyMap.
                Dim camp As New Project.Campaign()
                camp.response = response
                response("keyMap") = camp.updateSegmentsAndBillingItems(parms("segments"), parms("billingItems"), u.OverrideBlank(opportunity("LeadKey"), 0, ""), "LeadKey", data("LeadKey"))
            End If
			
            ' update custom field data
            Dim cf As New Framework.CustomFields()
            ' Custom field values are saved only when cfData is present. setNewEntityKey is given
            ' the submitted LeadKey and the saved key before saveData runs.
            If (parms("cfData") IsNot Nothing) Then
                cf.saveDataInit(d, parms("cfData"))
                cf.setNewEntityKey(parms("opportunity")("LeadKey"), data("LeadKey"))
                cf.saveData()
                cf.saveDataComplete("Lead", "tLead", "LeadKey", response, "CustomFieldKey")
            End If

            ' When the client sets UpdateCustomFieldKey to 1, the lead's CustomFieldKey column is
            ' written directly. CLng converts the submitted key and throws if it is not numeric.
            If u.OverrideBlank(opportunity("UpdateCustomFieldKey"), 0, "") = 1 Then
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "Update tLead Set CustomFieldKey = " & CLng(opportunity("CustomFieldKey")) & " Where LeadKey = " & data("LeadKey"), True)
            End If

            ' Billing items are read again after all saves, so the client receives the stored list
            ' under billingItems.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@LeadKey", u.OverrideBlank(data("LeadKey"), 0, ""))
            addTable(d.ExecuteDataTable("sptWorkTypeCustomGetLeadList"), "billingItems")

            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Copies estimates from a template project into the lead through
        ''' sptLeadCopyEstimatesFromProject. It then returns the lead's current estimates and
        ''' billing items. The billing items table is named 'billingitems' here, while
        ''' updateOpportunity uses 'billingItems'.
        ''' </summary>
        Public Function copyTemplate(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			 
			Dim templateProjectKey As Long = u.OverrideBlank(parms("templateProjectKey"), 0, "")
			Dim leadKey As Long = u.OverrideBlank(parms("leadKey"), 0, "")
			
			d.RemoveParameters()
			d.AddParameter("@TemplateProjectKey", templateProjectKey)
			d.AddParameter("@LeadKey", leadKey)
			d.AddParameter("@UserKey", userKey)
			d.ExecNonQuery(CommandType.StoredProcedure, "sptLeadCopyEstimatesFromProject", True)
			
			' The estimate list is read only after the copy has run, so it includes the copied
			' estimates.
			d.RemoveParameters()
			d.AddParameter("@LeadKey", leadKey)
			Dim dt As DataTable = d.ExecuteDataTable("sptEstimateGetOpportunityList")
			addTable(dt, "estimates")
			
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@LeadKey", leadKey)
			dt = d.ExecuteDataTable("sptWorkTypeCustomGetLeadList")
			addTable(dt, "billingitems")
			
			Return setResponse()
        End Function

		''' <summary>
		''' Applies the people changes sent with an opportunity save to the lead in data("LeadKey"),
		''' so it must run after sptLeadUpdate has set that key. Inserted and updated people both go
		''' to sptLeadUserUpdate with action 'update', and deleted people with action 'delete'. With
		''' no people object nothing changes. When it is present, all three lists must be present,
		''' since Length is read on each.
		''' </summary>
		Private Sub updatePeople()
            Dim peopleSet As ASObject = parms("people")
            If Not peopleSet Is Nothing Then
				Dim people As Array = peopleSet("insertedItems")
	
				Dim pcount As Long
				' A loop from 0 to Length - 1 runs zero times for an empty array, so an empty list
				' makes no calls.
				For pcount = 0 To people.Length - 1
					Dim person As ASObject = people(pcount)
					d.RemoveParameters()
	            	d.AddParameter("@LeadKey", data("LeadKey"))
					d.AddParameter("@UserKey", u.OverrideBlank(person("UserKey"), 0, ""))
					d.AddParameter("@Role", u.DBValue(person("Role")))
					d.AddParameter("@Action", "update")
					d.ExecNonQuery("sptLeadUserUpdate")
				Next
				
				people = peopleSet("updatedItems")
	
				For pcount = 0 To people.Length - 1
					Dim person As ASObject = people(pcount)
					d.RemoveParameters()
	            	d.AddParameter("@LeadKey", data("LeadKey"))
					d.AddParameter("@UserKey", u.OverrideBlank(person("UserKey"), 0, ""))
					d.AddParameter("@Role", u.DBValue(person("Role")))
					d.AddParameter("@Action", "update")
					d.ExecNonQuery("sptLeadUserUpdate")
				Next
				
				people = peopleSet("deletedItems")
				For pcount = 0 To people.Length - 1
					Dim person As ASObject = people(pcount)
					d.RemoveParameters()
	            	d.AddParameter("@LeadKey", data("LeadKey"))
					d.AddParameter("@UserKey", u.OverrideBlank(person("UserKey"), 0, ""))
					d.AddParameter("@Role", u.DBValue(person("Role")))
					d.AddParameter("@Action", "delete")
					d.ExecNonQuery("sptLeadUserUpdate")
				Next
			End If
		End Sub

		''' <summary>
		''' Applies one set of field changes to many leads at once. It first checks edit rights over
		''' all the selected leads, then builds a single UPDATE from the options flags. After that
		''' it writes stage history rows, logs stage and status events for each lead, and saves
		''' custom field values for each lead. Any exception stops the remaining steps and is
		''' returned as a row error.
		''' </summary>
		Public Function updateMultiple(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

			Try
                Dim options As ASObject = parms("options")
				' LeadKeys is cut down to whole numbers before it is used in the IN clauses below.
				Dim LeadKeys As String = SafeKeyList(options("LeadKeys"))
                Dim cfLeadKey As Long = 0
				Dim updateStage As Boolean = False
				Dim updateStatus As Boolean = False

                ' The owner of each selected lead is read first, so the rights check can look for
                ' leads managed by someone else.
                Dim sQuery As String = "Select LeadKey, AccountManagerKey, CMFolderKey from tLead (NOLOCK) Where LeadKey in (" & LeadKeys & ")"
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sQuery)
				Dim queries As New ArrayList


                canEditOtherOpportunities = f.GetUserRight(userKey, "editOtherOpp")
                If Not canEditOtherOpportunities Then
                    ' The filter keeps only leads managed by someone other than the caller. If
                    ' there is even one, the whole request is rejected before anything is written.
                    dv.RowFilter = "AccountManagerKey <> " & userKey
                    If dv.Count > 0 Then
                        appendError("You do not have the right to update all of the selected opportunities", "row")
                        Return response
                    End If
                End If

                Dim folder As ASObject
                ' Without a Folder option the folder key is 0.
                If options.ContainsKey("Folder") Then
                    folder = options("Folder")
                    cfLeadKey = folder("CMFolderKey")
                Else
                    folder = New ASObject
                    cfLeadKey = 0
                End If

				' updateString collects 'Column = value' assignments. Each later block adds a
				' comma only when something is already there. For example, choosing owner and
				' probability gives 'AccountManagerKey = …, Probability = …'.
				Dim updateString As String = ""

				If options("updateOwnerKey") Then
					updateString += "AccountManagerKey = " & u.SQLValue(options("OwnerKey"), False)
				End If

				If options("updateFolder") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "CMFolderKey = " & u.SQLValue(cfLeadKey, 0)
				End If

				If options("updateLeadStageKey") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "LeadStageKey = " & u.SQLValue(options("LeadStageKey"), 0)
					' A stage history row is queued for each lead and written after the UPDATE. It
					' records the new stage, the current UTC time and the lead's status text,
					' probability, amount and close date.
					queries.Add("Insert tLeadStageHistory (LeadKey, LeadStageKey, HistoryDate, Comment, Probability, SaleAmount, EstCloseDate) SELECT LeadKey, " & u.SQLValue(options("LeadStageKey"), 0) & ", GETUTCDATE(), CurrentStatus, Probability, SaleAmount, EstCloseDate from tLead (NOLOCK) Where LeadKey in (" & LeadKeys & ")")
					updateStage = True
				End If

				If options("updateLeadStatusKey") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "LeadStatusKey = " & u.SQLValue(options("LeadStatusKey"), 0)
					updateStatus = True
				End If

				If options("updateNextSteps") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "CurrentStatus = " & u.SQLValueSafe(options("NextSteps"), True)
				End If

				If options("updateLeadOutcomeKey") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "LeadOutcomeKey = " & u.SQLValue(options("LeadOutcomeKey"), 0)
				End If

				If options("updateProjectTypeKey") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "ProjectTypeKey = " & u.SQLValue(options("ProjectTypeKey"), 0)
				End If

				If options("updateProbability") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "Probability = " & u.SQLValue(options("Probability"), 0)
					' Changing the probability alone also writes a history row. That row keeps the
					' lead's stage and records the new probability.
					queries.Add("Insert tLeadStageHistory (LeadKey, LeadStageKey, HistoryDate, Comment, Probability, SaleAmount, EstCloseDate) SELECT LeadKey, LeadStageKey, GETUTCDATE(), CurrentStatus, " & u.SQLValue(options("Probability"), 0) & ", SaleAmount, EstCloseDate from tLead (NOLOCK) Where LeadKey in (" & LeadKeys & ")")
				End If

				If options("updateForcastedCloseDate") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "EstCloseDate = " & u.SQLValue(options("ForcastedCloseDate"), False)
				End If

				If options("updateActualCloseDate") Then
					If updateString.Length > 0 Then updateString += ", "
					updateString += "ActualCloseDate = " & u.SQLValue(options("ActualCloseDate"), False)
				End If

                ' The GL company is changed only when a key above 0 is given, so a key of 0 or a
                ' blank key leaves the column as it is.
                If options("updateGLCompany") And (u.OverrideBlank(options("GLCompanyKey"), 0, "") > 0) Then
                    If updateString.Length > 0 Then updateString += ", "
                    updateString += "GLCompanyKey = " & u.OverrideBlank(options("GLCompanyKey"), 0, "")
                End If

				' With no option chosen, no UPDATE runs and DateUpdated is left alone. Otherwise
				' the update time and the updating user are added to every update.
				If updateString.Length > 0 Then

                    updateString += ", DateUpdated = GETUTCDATE() "

                    updateString += ", UpdatedByKey = " & userKey
					d.RemoveParameters()
					d.ExecNonQuery(CommandType.Text, "Update tLead Set " & updateString & " Where LeadKey in (" & LeadKeys & ")", True)
				End If

				' The queued inserts run after the UPDATE, so the columns they copy from tLead
				' already hold the new values. Example: changing stage and probability together
				' records the new probability in both history rows and the new stage in both.
				For Each sQuery In queries
					d.RemoveParameters()
					d.ExecNonQuery(CommandType.Text, sQuery, True)
				Next

				' Each lead is read back after the update, so the stage or status name in the log
				' is the new one.
				If updateStage Or updateStatus Then
					Dim i As Long
					' LeadKeys was filtered to whole numbers, so each part of the split converts
					' to a Long.
					Dim leads() As String = LeadKeys.Split(",")
					For i = 0 To leads.Length - 1
						Dim leadKey As Long = leads.GetValue(i)
						Dim lead As DataRow = f.GetLeadRow(leadKey)
						If updateStage Then
							f.LogEvent(userKey, "Opportunity", leadKey, "Stage Changed", 0, "Opportunity Subject: " & u.OverrideBlank(lead("Subject")) & " was part of an update multiple in which it's stage was set to " & u.OverrideBlank(lead("LeadStageName"), ""), u.OverrideBlank(lead("CompanyName")), "", 0)
						End If
						If updateStatus Then
							f.LogEvent(userKey, "Opportunity", leadKey, "Status Changed", 0, "Opportunity Subject: " & u.OverrideBlank(lead("Subject")) & " was part of an update multiple in which it's Status was set to " & u.OverrideBlank(lead("LeadStatusName"), 0, ""), u.OverrideBlank(lead("CompanyName")), "", 0)
						End If
					Next
				End If

                ' CustomFields
                Dim customFields As ASObject = options("CustomFields")
                Dim customFieldData As ASObject = options("CustomFieldData")
                ' The custom field set is taken from the entry stored under the key "-1", and its
                ' fieldSetKey is used for every lead.
                Dim customFieldLookup As ASObject = customFieldData("-1")
                Dim fieldSetKey As Long
                Dim fieldDefKey As Object
                Dim leadKey2 As Long
                ' Each key of CustomFields is a field definition key, and its value is the field
                ' value. One insert-or-update call is made per lead per field, so 3 leads and 2
                ' fields make 6 calls.
                If customFields.Count > 0 Then
                    fieldSetKey = customFieldLookup("fieldSetKey")
                    Dim leadKeyList As String() = LeadKeys.Split(",")
                    Dim iii As Long
                    For iii = 0 To leadKeyList.Length - 1
                        leadKey2 = leadKeyList.GetValue(iii)
                        If customFields.Count > 0 Then
                            For Each fieldDefKey In customFields.Keys
                                d.RemoveParameters()
                                d.AddParameter("@Entity", "tLead")
                                d.AddParameter("@EntityKey", leadKey2)
                                d.AddParameter("@FieldSetKey", fieldSetKey)
                                d.AddParameter("@FieldDefKey", fieldDefKey)
                                d.AddParameter("@FieldValue", u.DBValue(customFields(fieldDefKey)))
                                d.AddParameter("@UserKey", userKey)
                                d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
			
			setEndTime()
			Return response
        End Function
		
		''' <summary>
		''' Deletes one opportunity, but only when the caller holds the deleteOpp right. The
		''' editOtherOpp right is loaded too, because deleteOpportunityByKey uses it to decide about
		''' leads managed by other users.
		''' </summary>
		Public Function delete(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
			
			canDeleteOpportunities = f.GetUserRight(userKey, "deleteOpp")
			canEditOtherOpportunities = f.GetUserRight(userKey, "editOtherOpp")
			If canDeleteOpportunities Then
				deleteOpportunityByKey(u.OverrideNull(parms("LeadKey"), 0), userKey, companyKey)
			Else
				appendError("You do not have rights to delete opportunities", "row")
			End If
			
			setEndTime()
			Return response
        End Function

		''' <summary>
		''' Handles the opportunities linked to a contact company. When the caller may delete
		''' opportunities, each lead whose contact company is LinkedCompanyKey is deleted. Otherwise
		''' the leads are kept and only their link to that company is set to NULL. The rights flags
		''' are loaded here before deleteOpportunityByKey reads them.
		''' </summary>
		Function deleteAllForACompany(ByVal LinkedCompanyKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long)
			canDeleteOpportunities = f.GetUserRight(userKey, "deleteOpp")
			canEditOtherOpportunities = f.GetUserRight(userKey, "editOtherOpp")
			If canDeleteOpportunities Then
				d.RemoveParameters()
				Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "Select LeadKey from tLead (nolock) Where ContactCompanyKey = " & LinkedCompanyKey)
				If d.Populated Then
					For Each dr As DataRow In dt.Rows
						' Each lead goes through the same rules as a single delete, so a lead
						' blocked by its campaign or by ownership adds an error, and the loop
						' moves on to the next lead.
						deleteOpportunityByKey(dr.Item("LeadKey"), lUserKey, lCompanyKey)
					Next
				End If
			Else
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, "Update tLead Set ContactCompanyKey = NULL Where ContactCompanyKey = " & LinkedCompanyKey, True)
			End If
		End Function

		''' <summary>
		''' Deletes one lead and its related data. It returns False when a linked campaign cannot be
		''' removed or the caller may not delete the lead, and True otherwise, including when the
		''' lookup is not populated. The order matters: the campaign is removed first, then the
		''' lead's activities, then the lead and its attachments. The event is logged last, using
		''' the subject and company read before the delete.
		''' </summary>
		Function deleteOpportunityByKey(ByVal leadKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long) As Boolean
			d.RemoveParameters()
			d.AddParameter("@LeadKey", leadKey)
            Dim leadrow As DataRow = d.ExecuteDataRow("sptLeadGet")
            Dim u2 As New Framework.DBSession()
            u2.Load("user", userKey)
			Dim canDelete As Boolean
			If d.Populated Then
				' Callers with editOtherOpp may delete any lead they reach here. Other callers may
				' delete only leads whose AccountManagerKey equals their user key, and a missing
				' manager is read as 0.
				If canEditOtherOpportunities Then
					canDelete = True
				Else
					If u.OverrideNull(leadrow("AccountManagerKey"), 0) = userKey Then
						canDelete = True
					Else
						canDelete = False
					End If
				End If
				If canDelete = True Then
					Dim campaignKey As Long = u.OverrideNull(leadrow("CampaignKey"), 0)
					' A linked campaign is deleted through Project.Campaign first. If that reports
					' errors, the opportunity is kept and the user is told which campaign to
					' delete.
					If campaignKey > 0 Then
						Dim rRequest As New RemoteObjectRequest(companyKey, userKey)
						Dim cCampaign As New Project.Campaign
						rRequest.addParam("CampaignKey", campaignKey)
						Dim StreamlineLPResponse As ASObject = cCampaign.deleteData(rRequest)
						If StreamlineLPResponse("errors") IsNot Nothing Then
							Dim CampaignName As String = f.GetCampaignName(campaignKey)
							appendError("You must delete Campaign '" & CampaignName & "' prior to deleting this Opportunity.", "row")
							Return False
						End If
					End If
				
					Dim oActivity As New Activity
					' Activities attached to the lead are removed before the lead row itself.
					oActivity.deleteAllForAnEntity("tLead", leadKey, lUserKey, lCompanyKey)
					
					d.RemoveParameters()
					d.AddParameter("@LeadKey", leadKey)
					d.AddParameter("@UserKey", userKey)
		            d.ExecNonQuery("sptLeadDelete")
					
					f.DeleteAttachments("tLead", leadKey, lCompanyKey, lUserKey)
					
		            ' The log message uses leadrow, read before the delete, because the lead row
		            ' no longer exists at this point.
		            f.LogEvent(userKey, "Opportunity", leadKey, "Deleted", 0, "Opportunity Subject: " & u.OverrideBlank(leadrow("Subject")) & " was deleted", u.OverrideBlank(leadrow("CompanyName")), "", 0)
				Else
					appendError("You can not delete opportunities you do not own", "row")
					Return False
				End If
			End If
			Return True
		End Function

        ''' <summary>
        ''' Checks and normalises one imported opportunity row before it is saved. Text in the key
        ''' columns is resolved to keys through the lookups in f. Lengths, numbers, dates and flags
        ''' are checked, and the two cost percentages are capped at 100. The sale amount is widened
        ''' to cover the gross costs, and VALLELOR is computed from the final amounts and stored in
        ''' the row. The method returns True only when the row has no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.prepImport
            With validation
                .validLength("ContactCompanyKey", 200)
				
                If .columnExists("ContactCompanyKey") Then _
                    .setEntityKey("ContactCompanyKey", f.validCompanyName(.companyKey, .getFieldValue("ContactCompanyKey"))) 

                If .columnExists("ContactKey") Then _
                    .setEntityKey("ContactKey",f.validUser(.companyKey, .getFieldValue("ContactKey"))) 

                .validLength("Subject", 200)

                If .columnExists("AccountManagerKey") Then _
                    .setEntityKey("AccountManagerKey", f.validUser(.companyKey, .getFieldValue("AccountManagerKey"), GALTEVIO.Framework.UserType.OurCompany))

                If .columnExists("ProjectTypeKey") Then _
                    .setEntityKey("ProjectTypeKey", f.validProjectType(.companyKey, .getFieldValue("ProjectTypeKey"))) 

                ' The folder is checked only when CMFolderKey has text, and it is resolved after
                ' AccountManagerKey has been handled above.
                If .getFieldValue("CMFolderKey").Length > 0 Then
                    If u.OverrideBlank(.getFieldValue("AccountManagerKey"), 0, "") = 0 Then
                        .addRowError("Opportunity Owner is required to determine folder access")
                    Else
                        .setFolderEntityKey("CMFolderKey", f.validFolderAdd(.getFieldValue("AccountManagerKey"), .getFieldValue("CMFolderKey"), "tLead"), "Opportunity")
                    End If
                End If

                .validLength("Competitors", 200)

                If .columnExists("LeadStageKey") Then _
                    .setEntityKey("LeadStageKey", f.validLeadStageName(.companyKey, .getFieldValue("LeadStageKey"))) 

                If .columnExists("LeadStatusKey") Then _
                    .setEntityKey("LeadStatusKey", f.validLeadStatusName(.companyKey, .getFieldValue("LeadStatusKey")))

                .validLength("CurrentStatus", 200)

                .validNumber("Probability",100,True)
		
				Dim SaleAmount As Double = 0
				Dim OutsideCostsGross As Double = 0
				Dim OutsideCostsPerc As Double = 0
				Dim MediaGross As Double = 0
				Dim MediaPerc As Double = 0
				Dim VALLELOR As Double = 0
                    
				' A field that fails its number check leaves its variable at 0, so it drops out of
				' the sale amount check and the VALLELOR below.
				If .validNumber("SaleAmount",0) Then
					SaleAmount = .getFieldValue("SaleAmount",0R)
				End If
			
				If .validNumber("OutsideCostsGross",0) Then
					OutsideCostsGross = .getFieldValue("OutsideCostsGross",0R)
				End If
			
				If .validNumber("OutsideCostsPerc",0) Then
                    ' Percentages above 100 are stored as 100 before being read back, so VALLELOR never
                    ' adds back more than the gross cost itself.
                    If u.OverrideBlank(.getFieldValue("OutsideCostsPerc"), 0, "") > 100 Then
                        .setFieldValue("OutsideCostsPerc", 100)
                    End If
					OutsideCostsPerc = .getFieldValue("OutsideCostsPerc",0R)
				End If
			
				If .validNumber("MediaGross",0) Then
					MediaGross = .getFieldValue("MediaGross",0R)
				End If
			
				If .validNumber("MediaPerc",0) Then
                    If u.OverrideBlank(.getFieldValue("MediaPerc"), 0, "") > 100 Then
                        .setFieldValue("MediaPerc", 100)
                    End If
					MediaPerc = .getFieldValue("MediaPerc",0R)
				End If

                .validDate("BidDate")

                .validDate("EstCloseDate")

                If .columnExists("LeadOutcomeKey") Then _
                    .setEntityKey("LeadOutcomeKey", f.validLeadOutcome(.companyKey, .getFieldValue("LeadOutcomeKey"))) 

                .validDate("ActualCloseDate")

                .validLength("OutcomeComment", 200)

                .validDate("DateConverted")

                .validNumber("SubAmount", 0)

                .validNumber("Margin", 0)

                .validBoolean("Bid", False)

                .validDate("StartDate")

                .validBoolean("WWPNeedSupply", False)

                .validLength("WWPNeedSupplyComment", 200)

                .validBoolean("WWPTimeline", False)

                .validLength("WWPTimelineComment", 200)

                .validBoolean("WWPBudget", False)

                .validLength("WWPBudgetComment", 200)

                .validBoolean("WWPDecisionMakers", False)

                .validLength("WWPDecisionMakersComment", 200)

                ' The sale amount is widened to cover both gross costs. An amount of zero or more
                ' is raised to their sum when it is smaller: sale 400 with costs 200 and 300
                ' becomes 500. A negative amount is lowered to their sum when that sum is smaller
                ' still.
                If SaleAmount >= 0 Then
                    If (OutsideCostsGross + MediaGross) > SaleAmount Then
                        SaleAmount = OutsideCostsGross + MediaGross
                        .setFieldValue("SaleAmount", SaleAmount)
                    End If
                Else
                    If (OutsideCostsGross + MediaGross) < SaleAmount Then
                        SaleAmount = OutsideCostsGross + MediaGross
                        .setFieldValue("SaleAmount", SaleAmount)
                    End If
                End If
                ' VALLELOR is the sale amount less both gross costs, plus the kept percentage of each
                ' cost added back. Example: sale 1000, outside costs 200 at 10% and media 300 at
                ' 20% give 1000 - 200 - 300 + 60 + 20 = 580.
                VALLELOR = SaleAmount - OutsideCostsGross - MediaGross + (MediaGross * 0.01 * MediaPerc) + (OutsideCostsGross * 0.01 * OutsideCostsPerc)
			    .setFieldValue("VALLELOR", VALLELOR)
                Dim Company As Long
                ' Under GL company restriction the key is resolved with the importing user's key.
                ' Otherwise it is resolved for the company alone.
                If .s.RestrictToGLCompany Then
                    Company = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    Company = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If
                .setEntityKey("GLCompanyKey", Company)
            End With
            Return Not validation.rowErrorsExist
        End Function

        ''' <summary>
        ''' Marks the required columns of an imported row: contact company, subject and status
        ''' always, stage only when the company has stages, and GL company only under GL company
        ''' restriction. Each call queries tLeadStage for the validating company.
        ''' </summary>
        Public Function validateData(ByRef validation As Framework.Validation) As Boolean Implements Framework.IValidation.validateData


            'we only require validating the stageId if the company uses stages
            d.RemoveParameters()
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "Select * from tLeadStage (nolock) Where CompanyKey = " & validation.companyKey)
            Dim companyHasStage As Boolean = d.Populated
            
            With validation
                .required("ContactCompanyKey")
                .required("Subject")

                If companyHasStage Then
                    .required("LeadStageKey")
                End If
                .required("LeadStatusKey")

                If .s.RestrictToGLCompany Then
                    .required("GLCompanyKey")
                End If


            End With



            Return Not validation.rowErrorsExist
        End Function

		''' <summary>
		''' Turns the lead into a campaign, using the ID, name and customer ID sent in convert.
		''' sptLeadConvertToCampaign returns either a negative error code or the new campaign key.
		''' </summary>
		Public Function convertToCampaign(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
			
			Dim convert As ASObject = parms("convert")
			d.RemoveParameters()
            d.AddParameter("@LeadKey", u.OverrideBlank(parms("leadKey"), 0, ""))
            d.AddParameter("@CampaignID", u.OverrideBlank(convert("CampaignID")))
            d.AddParameter("@CampaignName", u.OverrideBlank(convert("CampaignName")))
            d.AddParameter("@CustomerID", u.DBValue(convert("CustomerID")))
			d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("sptLeadConvertToCampaign")
			
			' The codes -1 and -101 become messages for the user. Any other negative code returns
			' with no message and no new key.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1	' existing campaignid
						appendError("A campaign already exists with this ID", "row")
                    Case -101 'existing client customer id
                        appendError("The Client ID already exists", "row")
				End Select
			Else
				' A return value of zero or more is passed back to the client as newCampaignKey.
				response("newCampaignKey") = d.ReturnValue
				
			End If
			
			Return setResponse()
		End Function

		' keeps only the whole numbers of a comma separated key list
		Private Function SafeKeyList(ByVal keys As String) As String
			' Parts that do not parse as a Long are dropped, and the rest are rewritten from the
			' parsed value. So ' 5,abc,007' becomes '5,7', a number too large for Long is dropped,
			' and Nothing or an empty string gives an empty string.
			Dim safeKeys As New List(Of String)
			If keys IsNot Nothing Then
				For Each part As String In keys.Split(","c)
					Dim key As Long
					If Long.TryParse(part, key) Then safeKeys.Add(key.ToString)
				Next
			End If
			Return String.Join(",", safeKeys)
		End Function

	End Class
End Namespace
