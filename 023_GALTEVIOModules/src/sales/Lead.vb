' Handles remote requests for sales leads: each handler calls initRequest before reading parms,
' runs stored procedures or SQL text, puts its results in data and returns the shared response
' object. Saving a lead runs in a fixed order: updateLead writes the lead row and returns its key,
' then marketing lists, addresses and three custom field groups are saved against that key.
' Duplicate handling is a three-step flow: search groups leads that share the chosen field values,
' getDetailRows lists one group's members, and the two merge methods fold duplicates into one
' surviving lead before calling sptUserLeadMerge. Conversion, deletion and bulk edits check user
' rights or procedure return values and report problems through appendError or per-row status
' text. prepImport and validateData check imported rows field by field.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace sales

    ''' <summary>
    ''' Implements IValidation through prepImport and validateData, the two import checks at the end
    ''' of the class.
    ''' </summary>
    Public Class Lead
        Inherits RemoteObjectHandler
        Implements IValidation

#Region "Member Variables"


        Private addressKey As Long
        Private homeAddressKey As Long
        Private otherAddressKey As Long
        ''' <summary>
        ''' Holds the lead object from the most recent update request; update assigns it from parms
        ''' before calling updateLead and then reads its marketingLists entry.
        ''' </summary>
        Private currentLead As ASObject

        ''' <summary>
        ''' deleteByKey reads these rights but never loads them; delete fills both from the user's
        ''' deleteLeads and editOtherLeads rights first, so any other caller must set them or both
        ''' stay False and no lead is deleted.
        ''' </summary>
        Public canDeleteLeads As Boolean
        Public canEditOthersLeads As Boolean

#End Region

#Region "Main Router Methods"
        ''' <summary>
        ''' Request entry point for loading one lead: only the data entry from the key-based
        ''' overload is copied into the response, and setEndTime is called before returning.
        ''' </summary>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim userLeadKey As Long = u.OverrideBlank(parms("userLeadKey"), 0)
            Dim result As ASObject = getData(userLeadKey)
            data("data") = result("data")
            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Loads a lead with sptUserLeadGet and maps the result tables by position: 0 is the lead
        ''' row, 1 its addresses, 2 its marketing list rows, 3 and 4 the last and next activity. If
        ''' the procedure reorders its result sets, these names point at the wrong tables. The three
        ''' CustomFields.getData calls all read the lead row but pass different entity names and key
        ''' columns, so company, contact and lead custom fields are each looked up from their own
        ''' key column.
        ''' </summary>
        Public Function getData(ByVal userLeadKey As Long) As ASObject
            Dim result As New ASObject
            Dim resultData As New ASObject
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", userLeadKey)
            Dim dsLead As DataSet = d.ExecuteDataset("sptUserLeadGet")
            resultData.Add("tUserLead", dsLead.Tables(0))
            resultData.Add("tAddress", dsLead.Tables(1))
            resultData.Add("tMarketingListList", dsLead.Tables(2))
            resultData.Add("lastActivity", dsLead.Tables(3))
            resultData.Add("nextActivity", dsLead.Tables(4))
            Dim cf As New Framework.CustomFields
            cf.getData(resultData, "Company", dsLead.Tables(0), "UserLeadKey", "", companyKey, "CompanyCustomFieldKey")
            cf.getData(resultData, "Contact", dsLead.Tables(0), "UserLeadKey", "", companyKey, "UserCustomFieldKey")
            cf.getData(resultData, "Lead", dsLead.Tables(0), "UserLeadKey", "", companyKey, "OppCustomFieldKey")
            result("data") = resultData
            Return result
        End Function

        Public Function getDataBasic(ByVal userLeadKey As Long) As ASObject
            Dim result As New ASObject
            Dim resultData As New ASObject
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", userLeadKey)
            d.AddParameter("@AllDetails", 0)
            Dim dsLead As DataSet = d.ExecuteDataset("sptUserLeadGet")
            resultData.Add("tUserLead", dsLead.Tables(0))
            Dim cf As New Framework.CustomFields
            cf.getData(resultData, "Company", dsLead.Tables(0), "UserLeadKey", "", companyKey, "CompanyCustomFieldKey")
            cf.getData(resultData, "Contact", dsLead.Tables(0), "UserLeadKey", "", companyKey, "UserCustomFieldKey")
            cf.getData(resultData, "Lead", dsLead.Tables(0), "UserLeadKey", "", companyKey, "OppCustomFieldKey")
            result("data") = resultData
            Return result
        End Function

        ''' <summary>
        ''' Returns just the lead row table under the data key lead; unlike getData it attaches no
        ''' custom fields and does not call setEndTime.
        ''' </summary>
        Public Function getUserListing(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim userLeadKey As Long = u.OverrideBlank(parms("userLeadKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", userLeadKey)
            Dim ds As DataSet = d.ExecuteDataset("sptUserLeadGet")
            data.Add("lead", ds.Tables(0))
            Return response
        End Function

        ''' <summary>
        ''' Saves a lead and its dependents. updateLead must run first because every later step
        ''' needs the saved key; when it returns 0 or less, nothing else is saved and the response
        ''' carries only what updateLead placed in data.
        ''' </summary>
        Public Function update(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            currentLead = parms("lead")

            Dim cf As New Framework.CustomFields

            Dim leadKey As Long = updateLead(currentLead)

            If leadKey > 0 Then
                ' A marketingLists entry inside the lead object takes precedence over any
                ' top-level marketingLists parameter; the chosen value replaces the parms entry
                ' and is then passed to updateMarketingLists.
                If currentLead.ContainsKey("marketingLists") Then
                    parms("marketingLists") = currentLead("marketingLists")
                End If
                updateMarketingLists(parms("marketingLists"), leadKey)

                updateAddresses(parms("addresses"), leadKey)

                ' Each custom field group gets its own CustomFields instance and is saved only
                ' when its data object is present. setNewEntityKey receives both the key the
                ' client sent in the lead and the key the save returned, which differ for a new
                ' lead. saveDataComplete is given tUserLead, UserLeadKey and that group's key
                ' column, together with response.
                Dim companyCF As New Framework.CustomFields
                Dim contactCF As New Framework.CustomFields
                Dim opportunityCF As New Framework.CustomFields

                ' update custom fields
                If Not parms("cfCompanyData") Is Nothing Then
                    companyCF.saveDataInit(d, parms("cfCompanyData"))
                    companyCF.setNewEntityKey(parms("lead")("UserLeadKey"), leadKey)
                    companyCF.saveData()
                    companyCF.saveDataComplete("Company", "tUserLead", "UserLeadKey", response, "CompanyCustomFieldKey")
                End If

                If Not parms("cfContactData") Is Nothing Then
                    contactCF.saveDataInit(d, parms("cfContactData"))
                    contactCF.setNewEntityKey(parms("lead")("UserLeadKey"), leadKey)
                    contactCF.saveData()
                    contactCF.saveDataComplete("Contact", "tUserLead", "UserLeadKey", response, "UserCustomFieldKey")
                End If

                If Not parms("cfOpportunityData") Is Nothing Then
                    opportunityCF.saveDataInit(d, parms("cfOpportunityData"))
                    opportunityCF.setNewEntityKey(parms("lead")("UserLeadKey"), leadKey)
                    opportunityCF.saveData()
                    opportunityCF.saveDataComplete("Lead", "tUserLead", "UserLeadKey", response, "OppCustomFieldKey")
                End If
            End If

            Return response
        End Function

        ''' <summary>
        ''' Writes the lead row through sptUserLeadUpdate and returns the procedure's return value
        ''' as the lead key, also storing it in data under UserLeadKey. The same call serves insert
        ''' and update: the incoming UserLeadKey is sent as it is, and when it resolves to 0 a
        ''' Created event is logged afterwards. The merge methods also call this with a merged lead
        ''' that already has a key, so they never log a creation.
        ''' </summary>
        Private Function updateLead(ByVal leadData As ASObject) As Long
            Dim func As New Functions
            Dim s As New DBSession
            s.Load("user", userKey)

            d.RemoveParameters()

            d.AddParameter("@UserLeadKey", u.OverrideBlank(leadData("UserLeadKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@FirstName", u.DBValue(leadData("FirstName")))
            d.AddParameter("@MiddleName", u.DBValue(leadData("MiddleName")))
            d.AddParameter("@LastName", u.DBValue(leadData("LastName")))
            d.AddParameter("@Salutation", u.DBValue(leadData("Salutation")))
            d.AddParameter("@Phone1", u.DBValue(leadData("Phone1")))
            d.AddParameter("@Phone2", u.DBValue(leadData("Phone2")))
            d.AddParameter("@Cell", u.DBValue(leadData("Cell")))
            d.AddParameter("@Fax", u.DBValue(leadData("Fax")))
            d.AddParameter("@Pager", u.DBValue(leadData("Pager")))
            d.AddParameter("@Title", u.DBValue(leadData("Title")))
            d.AddParameter("@Email", u.DBValue(leadData("Email")))
            d.AddParameter("@CompanyName", u.DBValue(leadData("CompanyName")))
            d.AddParameter("@CompanyPhone", u.DBValue(leadData("CompanyPhone")))
            d.AddParameter("@CompanyFax", u.DBValue(leadData("CompanyFax")))
            d.AddParameter("@CompanyWebsite", u.DBValue(leadData("CompanyWebsite")))
            ' Lookup keys such as source, type, project type, custom field keys, time zone, owner,
            ' folder and GL company all go through u.DBValue with a second argument of 0, while
            ' plain text fields use the one-argument form.
            d.AddParameter("@CompanySourceKey", u.DBValue(leadData("CompanySourceKey"), 0))
            d.AddParameter("@CompanyTypeKey", u.DBValue(leadData("CompanyTypeKey"), 0))
            d.AddParameter("@OppSubject", u.DBValue(leadData("OppSubject")))
            d.AddParameter("@OppAmount", u.OverrideBlank(leadData("OppAmount"), 0D, "", 2))
            d.AddParameter("@OppProjectTypeKey", u.DBValue(leadData("OppProjectTypeKey"), 0))
            d.AddParameter("@OppDescription", u.OverrideBlank(leadData("OppDescription")))

            ' The contact preference flags and Active go through u.OverrideBlank with a default
            ' argument; Active is the only one given 1 instead of 0.
            d.AddParameter("@ContactMethod", u.OverrideBlank(leadData("ContactMethod"), 0, ""))
            d.AddParameter("@DoNotCall", u.OverrideBlank(leadData("DoNotCall"), 0, ""))
            d.AddParameter("@DoNotEmail", u.OverrideBlank(leadData("DoNotEmail"), 0, ""))
            d.AddParameter("@DoNotMail", u.OverrideBlank(leadData("DoNotMail"), 0, ""))
            d.AddParameter("@DoNotFax", u.OverrideBlank(leadData("DoNotFax"), 0, ""))
            d.AddParameter("@Active", u.OverrideBlank(leadData("Active"), 1, ""))
            d.AddParameter("@UserCustomFieldKey", u.DBValue(leadData("UserCustomFieldKey"), 0))
            d.AddParameter("@CompanyCustomFieldKey", u.DBValue(leadData("CompanyCustomFieldKey"), 0))

            ' @UserKey is the acting user and is kept separate from @OwnerKey, which comes from
            ' the lead data.
            d.AddParameter("@UserKey", userKey)

            d.AddParameter("@TimeZoneIndex", u.DBValue(leadData("TimeZoneIndex"), 0))
            d.AddParameter("@OwnerKey", u.DBValue(leadData("OwnerKey"), 0))
            d.AddParameter("@CMFolderKey", u.DBValue(leadData("CMFolderKey"), 0))
            d.AddParameter("@Department", u.DBValue(leadData("Department")))
            d.AddParameter("@UserRole", u.DBValue(leadData("UserRole")))
            d.AddParameter("@Assistant", u.DBValue(leadData("Assistant")))
            d.AddParameter("@AssistantPhone", u.DBValue(leadData("AssistantPhone")))
            d.AddParameter("@AssistantEmail", u.DBValue(leadData("AssistantEmail")))

            ' Birthday and Anniversary go through u.DBDateValue with False, and Comments is the
            ' only field here declared with an explicit SqlDbType.Text.
            d.AddParameter("@Birthday", u.DBDateValue(leadData("Birthday"), False))
            d.AddParameter("@SpouseName", u.DBValue(leadData("SpouseName")))
            d.AddParameter("@Children", u.DBValue(leadData("Children")))
            d.AddParameter("@Anniversary", u.DBDateValue(leadData("Anniversary"), False))
            d.AddParameter("@Hobbies", u.DBValue(leadData("Hobbies")))
            d.AddParameter("@Comments", SqlDbType.Text, u.DBValue(leadData("Comments")))

            d.AddParameter("@GLCompanyKey", u.DBValue(leadData("GLCompanyKey"), 0))

            d.ExecNonQuery("sptUserLeadUpdate")
            ' The procedure's return value is the lead key; update continues to the dependent
            ' saves only when this is above 0.
            Dim leadKey As Long = d.ReturnValue

            data("UserLeadKey") = leadKey

            ' Creation is detected from the incoming key, not the returned one: only leads sent
            ' with key 0 get a Created log entry, which names the owner looked up from OwnerKey.
            If u.OverrideBlank(leadData("UserLeadKey"), 0) = 0 Then
                func.LogEvent(userKey, "Lead", CLng(data("UserLeadKey")), "Created", 0, "Lead " & u.OverrideBlank(leadData("FirstName")) & " " & u.OverrideBlank(leadData("LastName")) & " was created", func.GetUserName(u.OverrideBlank(leadData("OwnerKey"), 0, "")))
            End If

            ' When the client sets UpdateCustomFieldKey to 1, the three custom field key columns
            ' are rewritten by a separate statement after the save. keyOrNull turns each value
            ' into digits or the word NULL, so a CompanyCustomFieldKey of 42 with an
            ' OppCustomFieldKey of abc produces CompanyCustomFieldKey = 42 and OppCustomFieldKey =
            ' NULL.
            If u.OverrideBlank(leadData("UpdateCustomFieldKey"), 0) = 1 Then
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "Update tUserLead Set CompanyCustomFieldKey = " & keyOrNull(leadData("CompanyCustomFieldKey")) & ", UserCustomFieldKey = " & keyOrNull(leadData("UserCustomFieldKey")) & ", OppCustomFieldKey = " & keyOrNull(leadData("OppCustomFieldKey")) & " Where UserLeadKey = " & data("UserLeadKey"), True)
            End If

            Return leadKey
        End Function

        ''' <summary>
        ''' Applies marketing list selections from a wrapper object whose updatedItems array holds
        ''' one entry per list. Each entry becomes one sptMarketingListListUpdate call with its
        ''' MarketingListKey, the selected flag and the lead key under entity tUserLead. A Nothing
        ''' wrapper is skipped. prepImport builds this same shape, with selected set to 1 for every
        ''' valid list name.
        ''' </summary>
        Public Sub updateMarketingLists(ByVal items As ASObject, ByVal key As Long)

            If Not items Is Nothing Then
                Dim updatedItems As Array = items("updatedItems")
                For i As Long = 0 To updatedItems.Length - 1

                    Dim o As ASObject = updatedItems(i)

                    ' Parameters are cleared on every pass so each call carries only this item's
                    ' five values.
                    d.RemoveParameters()

                    d.AddParameter("@MarketingListKey", o("MarketingListKey"))
                    d.AddParameter("@Entity", "tUserLead")
                    d.AddParameter("@EntityKey", key)
                    d.AddParameter("@Selected", u.OverrideNull(o("selected"), 0))
                    d.AddParameter("@UserKey", userKey)

                    d.ExecNonQuery("sptMarketingListListUpdate")
                Next

            End If

        End Sub

        ''' <summary>
        ''' Saves the grid address edits first, then the three fixed address slots (business, home
        ''' and other), recording each slot's resulting key in the lead object and finally writing
        ''' all three keys with sptUserLeadUpdateAddress. A slot is touched only when its update
        ''' flag is true. For example, with updateHome true, homeAddress key 57 and hasAddress
        ''' false, address 57 is deleted and HomeAddressKey becomes 0.
        ''' </summary>
        Private Sub updateAddresses(ByVal addressUpdates As ASObject, ByVal key As Long)

            ' Constructed with the company key, 0, entity tUserLead and the saved lead key; this
            ' one instance handles the grid save and all three address slots.
            Dim leadAddress As New Address(companyKey, 0, "tUserLead", key)
            leadAddress.save(addressUpdates("insertedItems"), addressUpdates("updatedItems"), addressUpdates("deletedItems"))
            data.Add("newAddressKeys", leadAddress.getNewKeysHash)

            If CBool(parms("updateBusiness")) Then
                ' A key of 0 or less marks an address not yet stored; when hasAddress rejects it,
                ' nothing is inserted and the lead's AddressKey keeps its previous value.
                If parms("businessAddress")("AddressKey") <= 0 Then
                    If leadAddress.hasAddress(parms("businessAddress")) Then
                        parms("lead")("AddressKey") = leadAddress.insertAddress(parms("businessAddress"))
                    End If
                Else
                    If leadAddress.hasAddress(parms("businessAddress")) Then
                        leadAddress.updateAddress(parms("businessAddress"))
                        parms("lead")("AddressKey") = parms("businessAddress")("AddressKey")
                    Else
                        ' An existing business address that no longer passes hasAddress is
                        ' deleted, and the lead's link to it is set to 0.
                        leadAddress.deleteAddress((parms("businessAddress")("AddressKey")))
                        parms("lead")("AddressKey") = 0
                    End If
                End If
            End If

            If CBool(parms("updateHome")) Then
                ' Home follows the same insert, update or delete rules as the business slot and
                ' writes HomeAddressKey.
                If parms("homeAddress")("AddressKey") <= 0 Then
                    If leadAddress.hasAddress(parms("homeAddress")) Then
                        parms("lead")("HomeAddressKey") = leadAddress.insertAddress(parms("homeAddress"))
                    End If
                Else
                    If leadAddress.hasAddress(parms("homeAddress")) Then
                        leadAddress.updateAddress(parms("homeAddress"))
                        parms("lead")("HomeAddressKey") = parms("homeAddress")("AddressKey")
                    Else
                        leadAddress.deleteAddress((parms("homeAddress")("AddressKey")))
                        parms("lead")("HomeAddressKey") = 0
                    End If
                End If
            End If

            If CBool(parms("updateOther")) Then
                ' Other follows the same rules again and writes OtherAddressKey.
                If parms("otherAddress")("AddressKey") <= 0 Then
                    If leadAddress.hasAddress(parms("otherAddress")) Then
                        parms("lead")("OtherAddressKey") = leadAddress.insertAddress(parms("otherAddress"))
                    End If
                Else
                    If leadAddress.hasAddress(parms("otherAddress")) Then
                        leadAddress.updateAddress(parms("otherAddress"))
                        parms("lead")("OtherAddressKey") = parms("otherAddress")("AddressKey")
                    Else
                        leadAddress.deleteAddress((parms("otherAddress")("AddressKey")))
                        parms("lead")("OtherAddressKey") = 0
                    End If
                End If
            End If

            ' All three keys are written together, including slots whose flag was false; those
            ' keep whatever value the lead object already held.
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", key)
            d.AddParameter("@AddressKey", u.DBValue(parms("lead")("AddressKey"), 0))
            d.AddParameter("@HomeAddressKey", u.DBValue(parms("lead")("HomeAddressKey"), 0))
            d.AddParameter("@OtherAddressKey", u.DBValue(parms("lead")("OtherAddressKey"), 0))
            d.ExecNonQuery("sptUserLeadUpdateAddress")

            ' The final key of each slot, including keys just returned by insertAddress, is
            ' returned in data.
            data.Add("AddressKey", parms("lead")("AddressKey"))
            data.Add("HomeAddressKey", parms("lead")("HomeAddressKey"))
            data.Add("OtherAddressKey", parms("lead")("OtherAddressKey"))

        End Sub

        ''' <summary>
        ''' Applies one set of field changes to many leads at once. The lead keys pass through
        ''' toKeyList and ownership is checked before anything changes. A single UPDATE then writes
        ''' every field whose flag is set, followed by an optional marketing list insert or delete
        ''' and the three custom field groups. Any exception is caught and reported as a row error,
        ''' so the method still returns the response normally.
        ''' </summary>
        Public Function updateMultiple(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Try

                Dim optionData As ASObject = parms("options")
                ' toKeyList keeps only numeric entries, and this cleaned list is reused in every
                ' IN clause below.
                Dim leadKeys As String = toKeyList(optionData("UserLeadKeys"))
                Dim leadKey As Long = 0

                ' The owner and folder columns are fetched for the selected leads so the rights
                ' check below can filter them in memory.
                Dim sql As String = "Select UserLeadKey, OwnerKey, CMFolderKey from tUserLead Where UserLeadKey in (" & leadKeys & ")"
                Dim view As DataView = d.ExecuteDataView(CommandType.Text, sql)

                ' Without the editOtherLeads right, the whole batch is refused if even one
                ' selected lead belongs to someone else: the RowFilter keeps rows whose OwnerKey
                ' differs from the user, and any remaining row stops the method before any change
                ' is made.
                If Not f.GetUserRight(userKey, "editOtherLeads") Then
                    view.RowFilter = "OwnerKey <> " & userKey
                    If view.Count > 0 Then
                        appendError("You do not have the right to update all of the selected users", "row")
                        Return response
                    End If
                End If

                ' fields collects assignments as a comma-separated SET list, and a separator is
                ' added only when something already precedes it. For example, setting
                ' updateOwnerKey and updateFolder produces OwnerKey = owner value, CMFolderKey =
                ' folder value. If no flag is set, fields stays empty and the UPDATE is skipped.
                Dim fields As String = ""
                If CBool(optionData("updateOwnerKey")) Then fields &= "OwnerKey = " & u.SQLValue(optionData("OwnerKey"), False)
                If CBool(optionData("updateCompanyName")) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "CompanyName = " & u.SQLValue(optionData("CompanyName"), False)
                End If
                ' Choosing to update the contact method always rewrites all four DoNot flags along
                ' with it.
                If CBool(optionData("updateContactMethod")) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "ContactMethod = " & u.SQLValue(optionData("ContactMethod"), 0)
                    fields &= ", DoNotCall = " & u.SQLValue(optionData("DoNotCall"), 0)
                    fields &= ", DoNotEmail = " & u.SQLValue(optionData("DoNotEmail"), 0)
                    fields &= ", DoNotFax = " & u.SQLValue(optionData("DoNotFax"), 0)
                    fields &= ", DoNotMail = " & u.SQLValue(optionData("DoNotMail"), 0)
                End If
                If CBool(optionData("updateFolder")) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "CMFolderKey = " & u.SQLValue(optionData("Folder"), 0)
                End If
                ' Time zone and GL company are applied only when their flag is set and the
                ' supplied key is above 0, so a 0 value never clears them in bulk.
                If optionData("updateTimezone") And (u.OverrideNull(optionData("TimeZoneIndex"), 0) > 0) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "TimeZoneIndex = " & u.SQLValue(optionData("TimeZoneIndex"), 0)
                End If
                If CBool(optionData("updateSource")) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "CompanySourceKey = " & u.SQLValue(optionData("CompanySourceKey"), 0)
                End If
                If CBool(optionData("updateCompanyType")) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "CompanyTypeKey = " & u.SQLValue(optionData("CompanyTypeKey"), 0)
                End If
                If CBool(optionData("updateProjectType")) Then
                    If fields.Length > 0 Then fields &= ", "
                    ' The client sends this value as ProjectTypeKey, while the column is
                    ' OppProjectTypeKey.
                    fields &= "OppProjectTypeKey = " & u.SQLValue(optionData("ProjectTypeKey"), 0)
                End If

                If optionData("updateGLCompany") And (u.OverrideBlank(optionData("GLCompanyKey"), 0) > 0) Then
                    If fields.Length > 0 Then fields &= ", "
                    fields &= "GLCompanyKey = " & u.OverrideBlank(optionData("GLCompanyKey"), 0)
                End If

                If fields.Length > 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "Update tUserLead Set " & fields & " Where UserLeadKey in (" & leadKeys & ")", True)
                End If

                ' Marketing list changes run only for a key above 0. Action 1 inserts membership
                ' rows dated today for every selected lead not already in that list, so repeating
                ' the action adds no duplicates; any other action value removes the selected leads
                ' from the list.
                If optionData("updateMailingList") And (u.OverrideNull(optionData("MailingListKey"), 0) > 0) Then

                    Dim actionFlag As Short = optionData("MailingListAction")
                    Dim mailingListKey As Long = optionData("MailingListKey")
                    ' ToShortDateString formats with the server's current culture, and the result
                    ' is embedded as a quoted literal in the INSERT.
                    Dim dateStr As String = Now.ToShortDateString

                    If actionFlag = 1 Then
                        sql = "Insert tMarketingListList (DateAdded, Entity, EntityKey, MarketingListKey) Select '" & dateStr & "', 'tUserLead', UserLeadKey, " & mailingListKey & " from tUserLead Where UserLeadKey in (" & leadKeys & ") "
                        sql = sql & " and UserLeadKey not in (Select EntityKey from tMarketingListList Where Entity = 'tUserLead' and MarketingListKey = " & mailingListKey & ")"
                    Else
                        sql = "Delete tMarketingListList Where Entity = 'tUserLead' and MarketingListKey = " & mailingListKey & " and EntityKey in (" & leadKeys & ")"
                    End If

                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, sql, True)

                End If

                ' Each custom field group reads its own pair of option entries and writes under a
                ' separate entity name for the same lead keys.
                updateCustomFields(optionData("ContactCustomFields"), optionData("ContactCustomFieldData"), leadKeys, "tUserLeadContact")
                updateCustomFields(optionData("CompanyCustomFields"), optionData("CompanyCustomFieldData"), leadKeys, "tUserLeadCompany")
                updateCustomFields(optionData("OpportunityCustomFields"), optionData("OpportunityCustomFieldData"), leadKeys, "tUserLeadOpportunity")

            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

            Return response
        End Function

        ''' <summary>
        ''' Writes one custom field group to every lead in the comma-separated key list. Only the
        ''' entry stored under key -1 in the field data is used, and its fieldSetKey and fields
        ''' apply to every lead alike. Each field becomes one spCF_tFieldValueInsertUpdate call per
        ''' lead, so 3 leads with 2 fields make 6 calls. When that entry has no fields, nothing is
        ''' written.
        ''' </summary>
        Private Sub updateCustomFields(ByVal customFields As ASObject, ByVal customFieldData As ASObject, ByVal keys As String, ByVal entity As String)

            Dim cfields As ASObject = customFields

            Dim cfData As ASObject = customFieldData

            Dim leadCfData As ASObject = cfData("-1")

            If leadCfData("fields").Count > 0 Then
                Dim entityKey As Long
                Dim field As Object
                Dim fieldSetKey As Long = leadCfData("fieldSetKey")

                Dim leadKeys As String() = keys.Split(",")
                For i As Long = 0 To leadKeys.Length - 1

                    ' Each split item is converted to Long on assignment; the keys come from
                    ' toKeyList, so each is the string form of a Long.
                    entityKey = leadKeys.GetValue(i)

                    If leadCfData("fields").Count > 0 Then

                        For Each field In leadCfData("fields")
                            d.RemoveParameters()
                            d.AddParameter("@Entity", entity)
                            d.AddParameter("@EntityKey", entityKey)
                            d.AddParameter("@FieldSetKey", fieldSetKey)
                            ' field is late-bound: each element of fields must expose a Key and a
                            ' Value that holds fieldValue.
                            d.AddParameter("@FieldDefKey", field.Key)
                            d.AddParameter("@FieldValue", u.DBValue(field.Value("fieldValue")))
                            d.AddParameter("@UserKey", userKey)
                            d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                        Next

                    End If

                Next

            End If

        End Sub

        ''' <summary>
        ''' Overload that takes the item array directly instead of the wrapper and makes the same
        ''' sptMarketingListListUpdate call for each item.
        ''' </summary>
        Private Sub updateMarketingLists(ByVal items As Array, ByVal key As Long)
            For i As Long = 0 To items.Length - 1
                Dim o As ASObject = items(i)

                d.RemoveParameters()

                d.AddParameter("@MarketingListKey", o("MarketingListKey"))
                d.AddParameter("@Entity", "tUserLead")
                d.AddParameter("@EntityKey", key)
                d.AddParameter("@Selected", u.OverrideNull(o("selected"), 0))
                d.AddParameter("@UserKey", userKey)

                d.ExecNonQuery("sptMarketingListListUpdate")

            Next

        End Sub

        ''' <summary>
        ''' Converts a lead into some combination of contact, company, opportunity and activity in
        ''' one sptUserLeadConvert call, driven by the Create flags in the convert object. Nothing
        ''' runs unless UserLeadKey is above 0. The results come back as output parameters. After a
        ''' successful call the conversion is logged, the relevant activity is marked as latest, and
        ''' an email can be sent to the owner.
        ''' </summary>
        Public Function convert(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim func As New Functions
            Dim s As New DBSession
            Dim convertData As ASObject = parms("convert")
            s.Load("user", userKey)

            If convertData("UserLeadKey") > 0 Then

                Try

                    d.RemoveParameters()
                    d.AddParameter("@OwnerKey", u.DBValue(convertData("OwnerKey"), 0))
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@UserLeadKey", u.OverrideBlank(convertData("UserLeadKey"), 0, ""))
                    d.AddParameter("@UserCompanyKey", u.OverrideBlank(convertData("UserCompanyKey"), 0, ""))
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@CreateContact", u.OverrideBlank(convertData("CreateContact"), 0, ""))
                    d.AddParameter("@FirstName", u.DBValue(convertData("FirstName")))
                    d.AddParameter("@LastName", u.DBValue(convertData("LastName")))
                    d.AddParameter("@ContactFolderKey", u.DBValue(convertData("ContactFolderKey")))
                    d.AddParameter("@CreateCompany", u.OverrideBlank(convertData("CreateCompany"), 0, ""))
                    d.AddParameter("@CompanyName", u.DBValue(convertData("CompanyName")))
                    d.AddParameter("@CompanyFolderKey", u.DBValue(convertData("CompanyFolderKey")))
                    d.AddParameter("@CreateOpportunity", u.OverrideBlank(convertData("CreateOpportunity"), 0, ""))
                    d.AddParameter("@OppSubject", u.DBValue(convertData("OppSubject")))
                    d.AddParameter("@OppDescription", SqlDbType.Text, u.DBValue(convertData("OppDescription")))
                    d.AddParameter("@OppStageKey", u.DBValue(convertData("OppStageKey"), 0))
                    d.AddParameter("@OppFolderKey", u.DBValue(convertData("OppFolderKey")))
                    d.AddParameter("@OppStatusKey", u.DBValue(convertData("OppStatusKey")))
                    d.AddParameter("@CreateActivity", u.OverrideBlank(convertData("CreateActivity"), 0, ""))
                    d.AddParameter("@ActivitySubject", u.DBValue(convertData("ActivitySubject")))
                    d.AddParameter("@ActivityNote", SqlDbType.Text, u.DBValue(convertData("ActivityNote")))
                    d.AddParameter("@ActivityDate", u.DBDateValue(convertData("ActivityDate"), False))
                    d.AddParameter("@ActivityStartTime", u.DBDateValue(convertData("ActivityStartTime"), False))
                    d.AddParameter("@ActivityEndTime", u.DBDateValue(convertData("ActivityEndTime"), False))
                    d.AddParameter("@ActivityCompleted", u.OverrideBlank(convertData("ActivityCompleted"), 0, ""))
                    d.AddParameter("@AddToEmail", u.OverrideBlank(convertData("AddToEmail"), 0, ""))
                    d.AddParameter("@ActivityFolderKey", u.DBValue(convertData("ActivityFolderKey")))
                    d.AddParameter("@ActivityTypeKey", u.DBValue(convertData("ActivityTypeKey"), 0))
                    d.AddParameter("@ActivityAssignedUserKey", u.OverrideBlank(convertData("AssignedUserKey"), 0, ""))
                    d.AddParameter("@ActivityReminderMinutes", u.OverrideBlank(convertData("ReminderMinutes"), 0, ""))
                    d.AddParameter("@ActivityPriority", u.OverrideBlank(convertData("Priority")))

                    d.AddParameter("@oContactIdentity", SqlDbType.Int, ParameterDirection.Output)
                    ' Unlike the other identity parameters, this one is InputOutput: it is seeded
                    ' with OwnerCompanyKey, or -1, and its value after the call is returned as
                    ' companyKey.
                    d.AddParameter("@oCompanyIdentity", SqlDbType.Int, ParameterDirection.InputOutput, 4, u.DBValue(convertData("OwnerCompanyKey"), -1))
                    d.AddParameter("@oOpportunityIdentity", SqlDbType.Int, ParameterDirection.Output)
                    d.AddParameter("@oActivityIdentity", SqlDbType.Int, ParameterDirection.Output)
                    d.AddParameter("@oExistingActivityIdentity", SqlDbType.Int, ParameterDirection.Output)

                    d.ExecNonQuery("sptUserLeadConvert")

                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try

                ' Only a clean execution is interpreted. Return values -1 and -2 produce specific
                ' messages; any other negative value produces no message and no data. A value of
                ' zero or more counts as success, and the four output identities are copied into
                ' data.
                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            appendError("There was a problem convert your lead", "row")
                        ElseIf d.ReturnValue = -2 Then
                            appendError("The lead must be active to convert", "row")
                        End If
                    Else
                        data("contactKey") = u.OverrideNull(d.GetParameterValue("@oContactIdentity"), 0)
                        data("companyKey") = u.OverrideNull(d.GetParameterValue("@oCompanyIdentity"), 0)
                        data("opportunityKey") = u.OverrideNull(d.GetParameterValue("@oOpportunityIdentity"), 0)
                        data("activityKey") = u.OverrideNull(d.GetParameterValue("@oActivityIdentity"), 0)

                        ' The log text depends on the company: an existing UserCompanyKey above 0
                        ' is named through GetCompanyName, otherwise a typed CompanyName is used
                        ' if it is not empty, and otherwise no company is mentioned. The last
                        ' argument is the user name looked up from the new contact key.
                        If u.OverrideBlank(convertData("UserCompanyKey"), 0, "") > 0 Then
                            func.LogEvent(userKey, "Convert User", u.OverrideBlank(convertData("UserLeadKey"), 0, ""), "Converted Lead To Contact", 0, u.OverrideBlank(convertData("FirstName")) & " " & u.OverrideBlank(convertData("LastName")) & " was converted to a contact for company " & func.GetCompanyName(u.OverrideBlank(convertData("UserCompanyKey"), 0, "")), func.GetUserName(u.OverrideBlank(data("contactKey"), 0, "")))
                        Else
                            If u.OverrideBlank(convertData("CompanyName")).Length > 0 Then
                                func.LogEvent(userKey, "Convert User", u.OverrideBlank(convertData("UserLeadKey"), 0, ""), "Converted Lead To Contact", 0, u.OverrideBlank(convertData("FirstName")) & " " & u.OverrideBlank(convertData("LastName")) & " was converted to a contact for company " & u.OverrideBlank(convertData("CompanyName")), func.GetUserName(u.OverrideBlank(data("contactKey"), 0, "")))
                            Else
                                func.LogEvent(userKey, "Convert User", u.OverrideBlank(convertData("UserLeadKey"), 0, ""), "Converted Lead To Contact", 0, u.OverrideBlank(convertData("FirstName")) & " " & u.OverrideBlank(convertData("LastName")) & " was converted to a contact ", func.GetUserName(u.OverrideBlank(data("contactKey"), 0, "")))
                            End If
                        End If

                        'Update the latest activity and/or note only if there is an activity or a note
                        If u.OverrideNull(d.GetParameterValue("@oExistingActivityIdentity"), 0) > 0 Then
                            ' The procedure reported an existing activity, which is marked as
                            ' latest without a notification; the branch below handles a newly
                            ' created activity instead and also sends its notification email.
                            Dim leadActivity As New Activity
                            leadActivity.updateLatestByKey(d.GetParameterValue("@oExistingActivityIdentity"))
                        Else
                            If data("activityKey") > 0 Then
                                Dim leadActivity As New Activity
                                leadActivity.updateLatestByKey(data("activityKey"))
                                leadActivity.sendEmailNotificationInternal(data("activityKey"), userKey)
                            End If
                        End If

                        ' SendEmail set to 1 mails the lead owner, passing the same output
                        ' identities and the session loaded at the top of the method.
                        If u.OverrideBlank(convertData("SendEmail"), 0, "") = 1 Then
                            'if "Send Email" was selected for the conversion then pass info to function to send email.
                            SendMail(u.OverrideBlank(convertData("OwnerKey"), 0, ""), u.OverrideNull(d.GetParameterValue("@oContactIdentity"), 0), u.OverrideNull(d.GetParameterValue("@oCompanyIdentity"), 0), u.OverrideNull(d.GetParameterValue("@oOpportunityIdentity"), 0), u.OverrideNull(d.GetParameterValue("@oActivityIdentity"), 0), s)
                        End If

                    End If
                End If
            End If

            Return response
        End Function

        ''' <summary>
        ''' Returns folder lists for the four kinds of record a conversion can create. The local
        ''' userKey is read from parms and shadows the class field, so folders are fetched for the
        ''' requested user. Tables are attached only if present, in position order: contact,
        ''' company, opportunity, activity.
        ''' </summary>
        Public Function getFolderList(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            Dim ds As DataSet = d.ExecuteDataset("sptCMFolderUserLeadGet")
            If ds.Tables.Count > 0 Then data.Add("contact", ds.Tables(0))
            If ds.Tables.Count > 1 Then data.Add("company", ds.Tables(1))
            If ds.Tables.Count > 2 Then data.Add("opportunity", ds.Tables(2))
            If ds.Tables.Count > 3 Then data.Add("activity", ds.Tables(3))
            Return response
        End Function

        ''' <summary>
        ''' Emails a conversion summary built from a rendered page. The subject names the first
        ''' created record found in the order contact, company, opportunity, activity; for example,
        ''' contactKey 0, companyKey 15 and opportunityKey 8 give the company subject, and all keys
        ''' at 0 leave the subject empty. Mail is sent only when GetBodyFromPage returns True.
        ''' </summary>
        Private Sub SendMail(ByVal emailToUserKey As Long, ByVal contactKey As Long, ByVal contactCompanyKey As Long, ByVal opportunityKey As Long, ByVal activityKey As Long, ByVal s As DBSession, Optional ByVal message As String = "", Optional ByVal subject As String = "", Optional ByVal fromRoot As Boolean = False)
            'function to send email if convert lead selected "Send Email" button.
            Dim func As New Functions
            Dim emailToUserRow As DataRow = func.GetUserRow(emailToUserKey)
            Dim mail As New SMTP(s)
            Dim body As String
            Dim link As String = ""
            Dim logo As String = ""
            Dim strSubject As String = ""
            Dim HaveConverted As Boolean = False

            'Create the subject line based on whether a company, contact, opportunity or activity was created.
            If contactKey > 0 AndAlso (Not HaveConverted) Then
                strSubject = "A lead was converted to a contact"
                HaveConverted = True
            End If
            If contactCompanyKey > 0 AndAlso (Not HaveConverted) Then
                strSubject = "A lead was converted to a company"
                HaveConverted = True
            End If
            If opportunityKey > 0 AndAlso (Not HaveConverted) Then
                strSubject = "A lead was converted to a opportunity"
                HaveConverted = True
            End If
            If activityKey > 0 AndAlso (Not HaveConverted) Then
                strSubject = "A lead was converted to a activity"
                HaveConverted = True
            End If

            logo = ""
            link = "leaduser_email.aspx"

            ' The query string carries the converted record's company key, the session user's key
            ' and each identity, including zeros for records that were not created.
            body = "CompanyKey=" & contactCompanyKey & "&UserKey=" & s.UserKey & "&ContactKey=" & contactKey & "&OpportunityKey=" & opportunityKey & "&ActivityKey=" & activityKey

            If mail.GetBodyFromPage(s.CompanyKey, logo, u.BuildLink(link, body, False), True, True) Then
                mail.Subject = strSubject
                ' The sender is the session user's email, with the session's system email passed
                ' as the alternative argument.
                mail.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailhost.example"))
                mail.AddTo(emailToUserRow("Email"))
                mail.SendMail()
            End If

        End Sub

        ''' <summary>
        ''' Loads both delete rights into the public fields before calling deleteByKey, which bases
        ''' its decision on them.
        ''' </summary>
        Public Function [delete](ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim func As New Functions
            Dim leadData As ASObject = parms("lead")
            canDeleteLeads = func.GetUserRight(userKey, "deleteLeads")
            canEditOthersLeads = func.GetUserRight(userKey, "editOtherLeads")
            deleteByKey(leadData("UserLeadKey"), userKey, companyKey)
            Return response
        End Function

        ''' <summary>
        ''' Deletes one lead if the rights fields allow it and returns whether it did. It overwrites
        ''' the instance userKey and companyKey with the arguments, so later calls on this instance
        ''' use them too. The lead is read first because its name and owner are needed for the log
        ''' after the row is gone. Deletion needs canDeleteLeads plus either ownership or
        ''' canEditOthersLeads: a user with deleteLeads but not editOtherLeads can delete only leads
        ''' whose OwnerKey is their own key.
        ''' </summary>
        Public Function deleteByKey(ByVal DeleteKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long) As Boolean
            Dim leadName As String
            Dim leadOwner As String

            userKey = lUserKey
            companyKey = lCompanyKey

            Dim func As New Functions
            Dim s As New DBSession
            s.Load("user", userKey)

            ' get lead name for alert
            d.RemoveParameters()
            d.AddParameter("@UserLeadKey", DeleteKey)
            Dim drLead As DataRow = d.ExecuteDataRow("sptUserLeadGet")
            leadName = u.OverrideBlank(drLead("FirstName")) & " " & u.OverrideBlank(drLead("LastName"))
            leadOwner = func.GetUserName(u.OverrideBlank(drLead("OwnerKey"), 0, ""))

            Dim leadDelete As Boolean = False
            If canDeleteLeads Then
                If u.OverrideNull(drLead("OwnerKey"), 0) = lUserKey Then
                    leadDelete = True
                ElseIf canEditOthersLeads Then
                    leadDelete = True
                End If
            End If

            If leadDelete Then

                d.RemoveParameters()

                d.AddParameter("@UserLeadKey", DeleteKey)
                d.AddParameter("@UserKey", userKey)

                d.ExecNonQuery("sptUserLeadDelete")

                func.LogEvent(userKey, "Lead", DeleteKey, "Deleted", 0, "Lead " & leadName & " was deleted", leadOwner)

                ' delete activities for this lead
                Dim leadActivity As New Activity
                ' Activities tied to the lead are removed after the lead itself, using entity
                ' tUserLead and the same key.
                leadActivity.deleteAllForAnEntity("tUserLead", DeleteKey, userKey, companyKey)

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Merges duplicate groups found by search. Each incoming row describes one group by its
        ''' values for the fields in fieldList. The matching leads are queried in Updated Date
        ''' order: the first becomes the surviving lead, and each later lead fills its empty fields
        ''' through mergeLead. The surviving lead is saved with updateLead, and only if that added
        ''' no errors is sptUserLeadMerge run for each duplicate. Outcomes go into each row's status
        ''' text, and the rows are returned under rows.
        ''' </summary>
        Public Function mergeHeaderDupes(ByVal request As ASObject) As ASObject
            Dim i As Integer
            Dim j As Integer
            Dim userLeadRows As Array
            Dim userLeadRow As ASObject
            Dim sql As String
            Dim sqlFieldWhere As String = ""
            Dim orderBySql As String = ""
            Dim fieldList As Array
            Dim fieldItem As ASObject
            Dim field As String

            Dim mergeDal As New DAL
            Dim ds As DataSet
            Dim dr As DataRow
            Dim newUserLeadKey As Long
            Dim fullLead As ASObject
            Dim dupeLead As ASObject
            Dim counter As Integer = 0
            ' set up a remote object request from inside this object
            Dim ro As New RemoteObjectRequest(companyKey, userKey)
            Dim dupeArray As New ArrayList

            If Not initRequest(request) Then Return response

            Dim s As New DBSession
            s.Load("user", userKey)
            ' The folder filter is appended directly to the WHERE clause later, so the method
            ' stops unless Contact.IsFolderFilter accepts it.
            If Not Contact.IsFolderFilter(parms("folderKeys")) Then Return response
            Try
                userLeadRows = parms("rows")
                fieldList = parms("fieldList")

                ' iterate through each lead
                For i = 0 To userLeadRows.Length - 1

                    userLeadRow = userLeadRows(i)
                    sqlFieldWhere = ""
                    ' dupeArray and the WHERE fragment are reset for each group, so keys from one
                    ' group never reach another group's merge.
                    dupeArray.Clear()

                    ' start the sql statement
                    sql = "select UserLeadKey from vListing_UserLead (nolock) where CompanyKey = " & companyKey.ToString
                    For j = 0 To fieldList.Length - 1

                        ' add in the fields from the field list to the sql statement
                        fieldItem = fieldList(j)
                        field = fieldItem("field")
                        ' Brackets are stripped from the field name and added back around it, and
                        ' a Nothing value in the row matches a NULL column. Single quotes in
                        ' values are doubled, so it's becomes 'it''s'.
                        field = field.Replace("[", "")
                        field = field.Replace("]", "")
                        If userLeadRow(field) Is Nothing Then
                            sqlFieldWhere &= " and [" & field & "] is null "
                        Else
                            sqlFieldWhere &= " and [" & field & "] = '" & Replace(userLeadRow(field), "'", "''") & "'"
                        End If
                    Next

                    ' mergeDirection 1 orders oldest first, so the oldest lead survives; any other
                    ' value keeps the newest.
                    If parms("mergeDirection") = 1 Then
                        orderBySql = " order by [Updated Date] asc"
                    Else
                        orderBySql = " order by [Updated Date] desc"
                    End If

                    sql &= parms("folderKeys") & sqlFieldWhere
                    ' This is the same GL company restriction that search applies, so the merge
                    ' sees the same leads that search grouped.
                    If s.RestrictToGLCompany Then
                        sql &= vbCrLf & " And GLCompanyKey in ( " & vbCrLf
                        sql &= " select GLCompanyKey " & vbCrLf
                        sql &= " from   tUserGLCompanyAccess (nolock) " & vbCrLf
                        sql &= " where  UserKey = " & userKey & vbCrLf
                        sql &= " ) " & vbCrLf
                    End If
                    sql &= orderBySql

                    ' gather the leads based on the sql statement
                    ds = mergeDal.ExecuteDataset(CommandType.Text, sql)

                    ' if leads were found then begin merging
                    If mergeDal.Populated Then
                        counter = 0

                        ' iterate through each lead
                        For Each dr In ds.Tables(0).Rows

                            ' A new DAL is created for each lead row read; the instance left after
                            ' the loop runs the sptUserLeadMerge calls and is disposed in Finally.
                            mergeDal.Dispose()
                            mergeDal = New DAL

                            ' first lead will be the one to merge all the rest of the leads to, (if oldest first then it's oldest otherwise it's newest)
                            If counter = 0 Then
                                ' set up a new user lead key based on the merging to lead, and then add it to the fullLead object (this will be merged to)
                                newUserLeadKey = dr("UserLeadKey")
                                ' The surviving lead is flattened from the first tUserLead row of
                                ' getDataBasic. If that row has no key, counter is not
                                ' incremented, so the next row is tried as the surviving lead.
                                fullLead = ro.getASObjectFromFirstRow(getDataBasic(dr("UserLeadKey")), "tUserLead")
                                If fullLead("UserLeadKey") Is Nothing Then
                                    addRowError(userLeadRow, "The lead to merge to could not be found, please refresh your list using the 'Find Duplicates' button")
                                    Continue For
                                End If
                            Else
                                ' merging from some lead into our merge to lead
                                dupeLead = ro.getASObjectFromFirstRow(getDataBasic(dr("UserLeadKey")), "tUserLead")
                                ' A missing duplicate is skipped and its message is written to the
                                ' row, so that row's status will not become merged even though the
                                ' other duplicates are still merged.
                                If dupeLead("UserLeadKey") Is Nothing Then
                                    addRowError(userLeadRow, "The lead to merge from could not be found, please refresh your list using the 'Find Duplicates' button")
                                    Continue For
                                End If

                                dupeArray.Add(dr("UserLeadKey"))
                                ' mergeLead changes only fullLead in memory; nothing is written
                                ' until updateLead runs after the loop.
                                mergeLead(dupeLead, fullLead)

                            End If

                            counter = counter + 1
                        Next

                        ' updateLead reports problems through response errors. These are moved
                        ' onto the group's row status and removed from response so the next group
                        ' starts clean, and the duplicates are then left unmerged.
                        If Not fullLead("UserLeadKey") Is Nothing Then updateLead(fullLead)

                        If response.ContainsKey("errors") Then
                            Dim errors As ArrayList = response("errors")
                            For j = 0 To errors.Count - 1
                                addRowError(userLeadRow, errors(j)("message"))

                            Next
                            response.Remove("errors")
                        Else
                            ' Each duplicate is merged into the surviving key; a return value
                            ' other than 1 stops the remaining merges for this group.
                            For j = 0 To dupeArray.Count - 1
                                mergeDal.Parameters.Clear()
                                mergeDal.AddParameter("@OldUserLeadKey", dupeArray(j))
                                mergeDal.AddParameter("@NewUserLeadKey", newUserLeadKey)
                                mergeDal.ExecNonQuery("sptUserLeadMerge")
                                If mergeDal.ReturnValue <> 1 Then
                                    addRowError(userLeadRow, "Ther were some errors trying to merge some of the duplicate leads")
                                    Exit For
                                End If
                            Next

                            ' A row is marked merged only if nothing was written to its status, so
                            ' any earlier error keeps its messages instead.
                            If u.OverrideBlank(userLeadRows(i)("status")).Length = 0 Then
                                userLeadRows(i)("status") = "merged"
                            End If
                        End If
                    Else
                        addRowError(userLeadRow, "No leads were found to merge, please refresh your list using the 'Find Duplicates' button")
                    End If
                Next
                response.Add("rows", userLeadRows)
            Catch ex As Exception
                appendError(ex.Message, "row")

            Finally
                mergeDal.Dispose()
            End Try
            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Merges the rows the user selected in the detail list as a single group. Rows with
        ''' selected 1 and a status other than merged contribute their keys, which are cleaned by
        ''' toKeyList. The group is ordered by Updated Date, so the surviving lead follows
        ''' mergeDirection as in mergeHeaderDupes. Errors are copied to every row, and when no error
        ''' occurs, only selected rows not yet merged are marked merged.
        ''' </summary>
        Public Function mergeDetailDupes(ByVal request As ASObject) As ASObject
            Dim i As Integer
            Dim j As Integer
            Dim userLeadRows As Array
            Dim userLeadRow As ASObject
            Dim sql As String
            Dim sqlFieldWhere As String = ""
            Dim orderBySql As String = ""
            Dim ds As DataSet
            Dim dr As DataRow
            Dim newUserLeadKey As Long
            Dim fullLead As ASObject
            Dim dupeLead As ASObject
            Dim counter As Integer = 0
            ' set up a remote object request from inside this object
            Dim ro As New RemoteObjectRequest(companyKey, userKey)
            Dim dupeArray As New ArrayList
            Dim hasErrors As Boolean = False

            If Not initRequest(request) Then Return response

            Try
                userLeadRows = parms("rows")

                For i = 0 To userLeadRows.Length - 1

                    userLeadRow = userLeadRows(i)

                    ' For rows with keys 10 (selected), 11 (not selected) and 12 (selected but
                    ' already merged), only 10 is collected.
                    If u.OverrideBlank(userLeadRow("selected"), 0) = 1 And u.OverrideBlank(userLeadRow("status")) <> "merged" Then
                        If sqlFieldWhere.Length > 0 Then
                            sqlFieldWhere &= ("," & userLeadRow("UserLeadKey").ToString)
                        Else
                            sqlFieldWhere = userLeadRow("UserLeadKey")
                        End If
                    End If
                Next

                sql = "select UserLeadKey from vListing_UserLead (nolock) where CompanyKey = " & companyKey.ToString & " and UserLeadKey in (" & toKeyList(sqlFieldWhere) & ")"

                If parms("mergeDirection") = 1 Then
                    orderBySql = " order by [Updated Date] asc"
                Else
                    orderBySql = " order by [Updated Date] desc"
                End If

                sql &= orderBySql
                ' gather the leads based on the sql statement
                ds = d.ExecuteDataset(CommandType.Text, sql)

                ' if leads were found then begin merging
                If d.Populated Then
                    counter = 0

                    ' iterate through each lead
                    For Each dr In ds.Tables(0).Rows

                        ' first lead will be the one to merge all the rest of the leads to, (if oldest first then it's oldest otherwise it's newest)
                        If counter = 0 Then
                            ' set up a new user lead key based on the merging to lead, and then add it to the fullLead object (this will be merged to)
                            newUserLeadKey = dr("UserLeadKey")
                            fullLead = ro.getASObjectFromFirstRow(getDataBasic(dr("UserLeadKey")), "tUserLead")
                            ' A missing target ends the loop and sets hasErrors, so no row is
                            ' marked merged.
                            If fullLead("UserLeadKey") Is Nothing Then
                                hasErrors = True
                                addDetailErrors(userLeadRows, "The lead to merge to could not be found, please refresh your list using the 'Find Duplicates' button")
                                Exit For
                            End If
                        Else
                            ' merging from some lead into our merge to lead
                            dupeLead = ro.getASObjectFromFirstRow(getDataBasic(dr("UserLeadKey")), "tUserLead")
                            ' A missing duplicate sets hasErrors, so even though the other
                            ' duplicates are still merged, no row is marked merged at the end.
                            If dupeLead("UserLeadKey") Is Nothing Then
                                hasErrors = True
                                addDetailErrors(userLeadRows, "The lead to merge from could not be found, please refresh your list using the 'Find Duplicates' button")
                                Continue For
                            End If
                            dupeArray.Add(dr("UserLeadKey"))

                            mergeLead(dupeLead, fullLead)

                        End If

                        counter = counter + 1
                    Next

                    If Not fullLead("UserLeadKey") Is Nothing Then updateLead(fullLead)

                    If response.ContainsKey("errors") Then
                        Dim errors As ArrayList = response("errors")
                        For j = 0 To errors.Count - 1
                            addDetailErrors(userLeadRows, errors(j)("message"))
                        Next
                        response.Remove("errors")
                    Else
                        For j = 0 To dupeArray.Count - 1
                            d.Parameters.Clear()
                            d.AddParameter("@OldUserLeadKey", dupeArray(j))
                            d.AddParameter("@NewUserLeadKey", newUserLeadKey)
                            d.ExecNonQuery("sptUserLeadMerge")
                            If d.ReturnValue <> 1 Then
                                hasErrors = True
                                addDetailErrors(userLeadRows, "There were some errors trying to merge some of the duplicate leads")
                                Exit For
                            End If
                        Next
                    End If

                    If Not hasErrors Then
                        setStatusAllRows(userLeadRows, "merged")
                    End If
                Else
                    hasErrors = True
                    addDetailErrors(userLeadRows, "No leads were found to merge, please refresh your list using the 'Find Duplicates' button")
                End If

                response.Add("rows", userLeadRows)

            Catch ex As Exception
                appendError(ex.Message, "row")

            Finally
                d.Dispose()
            End Try
            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Sets the status only on selected rows not already marked merged, using the same test
        ''' that picks keys in mergeDetailDupes.
        ''' </summary>
        Private Sub setStatusAllRows(ByRef rows As Array, ByVal status As String)
            Dim row As ASObject
            For i As Integer = 0 To rows.Length - 1
                row = rows(i)
                If u.OverrideBlank(row("selected"), 0) = 1 And u.OverrideBlank(row("status")) <> "merged" Then
                    row("status") = status
                End If
            Next
        End Sub

        ''' <summary>
        ''' Appends the same message to every row, whether selected or not.
        ''' </summary>
        Private Sub addDetailErrors(ByRef rows As Array, ByVal err As String)
            Dim row As ASObject
            For i As Integer = 0 To rows.Length - 1
                row = rows(i)
                addRowError(row, err)
            Next
        End Sub


        ''' <summary>
        ''' Copies values from the duplicate into the surviving lead only where the surviving lead
        ''' holds DBNull, so any other value it has, including an empty string, is kept. Address
        ''' keys and the three custom field keys are never copied, so the surviving lead keeps its
        ''' own links. For example, a surviving Phone2 of DBNull and a duplicate Phone2 of 555 gives
        ''' 555, while a surviving Title of Manager stays Manager.
        ''' </summary>
        Private Sub mergeLead(ByRef fromLead As ASObject, ByRef toLead As ASObject)
            For Each dict As DictionaryEntry In fromLead
                Select Case dict.Key
                    Case "AddressKey", "HomeAddressKey", "OtherAddressKey", "UserCustomFieldKey", "CompanyCustomFieldKey", "OppCustomFieldKey"

                    Case Else
                        If IsDBNull(toLead(dict.Key)) Then
                            toLead(dict.Key) = fromLead(dict.Key)
                        End If

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Status text collects messages separated by line breaks; an empty status takes the
        ''' message alone.
        ''' </summary>
        Private Sub addRowError(ByRef row As ASObject, ByVal err As String)
            If u.OverrideBlank(row("status")).Length > 0 Then
                row("status") = row("status") + vbCrLf + err
            Else
                row("status") = err
            End If
        End Sub

        ''' <summary>
        ''' First step of duplicate finding: groups leads by the comma-separated fields in sqlField
        ''' and returns each combination shared by more than one lead, with its count. Rows with a
        ''' null in any of those fields are excluded. The Updated Date shown for each group is the
        ''' minimum when mergeDirection is 1 and the maximum otherwise. Empty selected and status
        ''' columns are added to every row.
        ''' </summary>
        Public Function search(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim sqlField As String = u.OverrideBlank(parms("sqlField"))
            Dim mergeDirection As Integer = CInt(u.OverrideBlank(parms("MergeDirection")))
            Dim folderString As String = u.OverrideBlank(parms("FolderKeys"))
            If Not Contact.IsFolderFilter(folderString) Then Return response

            Dim sqlComparison As String = ""
            Dim sqlfieldArray As Array = sqlField.Split(",")
            Dim i As Integer

            Dim s As New DBSession
            s.Load("user", userKey)

            If mergeDirection = 1 Then sqlComparison = " min([Updated Date]) as [Updated Date]," Else sqlComparison = " max([Updated Date]) as [Updated Date],"

            'First query is to find duplicates
            Dim sql As String = ""
            sql = "select 0 as selected, '' as status," & sqlComparison & " count(*) as total," & sqlField
            sql &= " from vListing_UserLead (nolock) where CompanyKey = " & companyKey
            For i = 0 To sqlfieldArray.Length - 1
                ' Every field must be a plain word or a bracketed name, such as LastName or
                ' [Company Name]; a single failing entry, such as Last Name without brackets,
                ' returns the response without running any query.
                If Not Regex.IsMatch(sqlfieldArray(i).ToString.Trim(), "^(\w+|\[[^\]]+\])$") Then Return response
                sql &= " and " & sqlfieldArray(i).ToString & " is not null "
            Next
            sql &= folderString
            ' When s.RestrictToGLCompany is true, only leads whose GLCompanyKey is listed for this
            ' user in tUserGLCompanyAccess are counted.
            If s.RestrictToGLCompany Then
                sql &= vbCrLf & " And GLCompanyKey in ( " & vbCrLf
                sql &= " select GLCompanyKey " & vbCrLf
                sql &= " from   tUserGLCompanyAccess (nolock) " & vbCrLf
                sql &= " where  UserKey = " & userKey & vbCrLf
                sql &= " ) " & vbCrLf
            End If
            ' sqlField is used unchanged in both the select list and the group by, so its fields
            ' appear as columns in each group row.
            sql &= " group by " & sqlField & " having count(*) > 1"

            d.RemoveParameters()
            ' The result goes out through addTable under the name table.
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")

            Return response
        End Function

        ''' <summary>
        ''' Second step of duplicate finding: returns every column of the leads that match one
        ''' group, ordered by Updated Date according to mergeDirection.
        ''' </summary>
        Public Function getDetailRows(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim sqlField As String = u.OverrideBlank(parms("sqlField"))
            Dim mergeDirection As Integer = CInt(u.OverrideBlank(parms("MergeDirection")))
            Dim folderString As String = u.OverrideBlank(parms("FolderKeys"))
            Dim sqlWhereDetail As String = u.OverrideBlank(parms("sqlWhereDetail"))
            If Not Contact.IsFolderFilter(folderString) Then Return response

            Dim s As New DBSession
            s.Load("user", userKey)

            Dim orderBy As String = ""
            Dim fieldArray As Array = sqlField.Split(",")

            If mergeDirection = 1 Then
                orderBy = " order by [Updated Date] asc"
            Else
                orderBy = " order by [Updated Date] desc"
            End If

            Dim sql As String = ""
            ' Rows get the same empty selected and status columns as search; mergeDetailDupes
            ' later reads both.
            sql = "select 0 as selected, '' as status, * from vListing_UserLead (nolock) "
            sql &= " where CompanyKey = " & companyKey

            d.RemoveParameters()
            ' Parameters are cleared before d is passed to Contact.DetailFilter and not
            ' afterwards, so the final query runs with whatever parameters remain on d after that
            ' call. A Nothing result stops the method without a table.
            sqlWhereDetail = Contact.DetailFilter(sqlWhereDetail, d)
            If sqlWhereDetail Is Nothing Then Return response
            sql &= folderString
            sql &= sqlWhereDetail

            If s.RestrictToGLCompany Then
                sql &= vbCrLf & " And GLCompanyKey in ( " & vbCrLf
                sql &= " select GLCompanyKey " & vbCrLf
                sql &= " from   tUserGLCompanyAccess (nolock) " & vbCrLf
                sql &= " where  UserKey = " & userKey & vbCrLf
                sql &= " ) " & vbCrLf
            End If

            sql &= orderBy

            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")

            Return response

        End Function

        ''' <summary>
        ''' Validates and normalises one imported lead row before it is saved. Text fields are
        ''' checked against their length limits, lookup names are resolved to keys with -1 as the
        ''' fallback argument, and booleans and dates are checked. OwnerKey falls back to the
        ''' importing user when validUser returns 0 or less, and a folder needs an owner to check
        ''' access against. Returns True only when the row has no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim func As Functions = New Functions
            Dim cfKey As Long = -1
            Dim marketingList As System.Collections.ArrayList = New System.Collections.ArrayList

            With validation
                .validLength("FirstName", 100)
                .validLength("MiddleName", 100)
                .validLength("LastName", 100)
                .validLength("Salutation", 10)
                .validLength("Phone1", 50)
                .validLength("Phone2", 50)
                .validLength("Cell", 50)
                .validLength("Fax", 50)
                .validLength("Pager", 50)
                .validLength("Title", 200)
                .validEmail("Email")
                .validLength("CompanyName", 200)
                .validLength("CompanyPhone", 50)
                .validLength("CompanyFax", 50)
                .validLength("CompanyWebsite", 100)
                .setEntityKey("CompanySourceKey", func.validCompanySource(.companyKey, .getFieldValue("CompanySourceKey"), -1))
                .setEntityKey("CompanyTypeKey", func.validCompanyType(.companyKey, .getFieldValue("CompanyTypeKey"), -1))
                .validLength("CAddress1", 100)
                .validLength("CAddress2", 100)
                .validLength("CAddress3", 100)
                .validLength("CCity", 100)
                .validLength("CState", 50)
                .validLength("CPostalCode", 20)
                .validLength("CCountry", 50)
                .validLength("HAddress1", 100)
                .validLength("HAddress2", 100)
                .validLength("HAddress3", 100)
                .validLength("HCity", 100)
                .validLength("HState", 50)
                .validLength("HPostalCode", 20)
                .validLength("HCountry", 50)
                .validLength("OAddress1", 100)
                .validLength("OAddress2", 100)
                .validLength("OAddress3", 100)
                .validLength("OCity", 100)
                .validLength("OState", 50)
                .validLength("OPostalCode", 20)
                .validLength("OCountry", 50)
                .validLength("Department", 300)
                .validLength("UserRole", 300)
                .validLength("Assistant", 300)
                .validLength("AssistantPhone", 50)
                .validLength("AssistantEmail", 100)
                .validDate("Birthday")
                .validLength("SpouseName", 300)
                .validLength("Children", 500)
                .validDate("Anniversary")
                .validLength("Hobbies", 500)
                .validLength("OppSubject", 200)
                .validNumber("OppAmount", 0D, False)
                .setEntityKey("OppProjectTypeKey", func.validProjectType(.companyKey, .getFieldValue("OppProjectTypeKey"), -1))
                .validLength("OppDescription", 4000)

                ' cfKey is reused as a scratch variable for each lookup result below.
                cfKey = func.validUser(.companyKey, .getFieldValue("OwnerKey"))
                If cfKey <= 0 Then cfKey = .userKey
                .setEntityKey("OwnerKey", cfKey)

                If .getFieldValue("CMFolderKey").Length > 0 Then
                    If .getFieldValue("OwnerKey", 0) <= 0 Then
                        .addRowError("Lead Owner field is required to determine folder access")
                    Else
                        .setFolderEntityKey("CMFolderKey", func.validFolderAdd(.getFieldValue("OwnerKey"), .getFieldValue("CMFolderKey"), "tUserLead", -1), "Lead")
                    End If
                End If

                .validTimeZone("TimeZoneIndex")


                .validBoolean("DoNotCall", False)
                .validBoolean("DoNotEmail", False)
                .validBoolean("DoNotMail", False)
                .validBoolean("DoNotFax", False)
                .validBoolean("Active", True)

                cfKey = func.validContactMethod(.getFieldValue("ContactMethod"))
                ' A validContactMethod result of -2 is stored as 0; every other result is stored
                ' as returned.
                .setEntityKey("ContactMethod", IIf(cfKey = -2, 0, cfKey))

                If .columnExists("MarketingLists") Then
                    Dim marketingListUpdates As New ASObject
                    marketingList = New System.Collections.ArrayList
                    ' MarketingLists text is split on semicolons. A key above 0 adds a selected
                    ' entry, 0 adds a row error naming the value, and any other result is ignored.
                    ' For example, A;B where A resolves to 7 and B to 0 gives one entry for key 7
                    ' and an error for B.
                    For Each value As String In .getFieldValue("MarketingLists").Split(";")
                        Dim marketingListInsert As New ASObject
                        cfKey = func.validMarketingList(.companyKey, value)
                        If cfKey > 0 Then
                            marketingListInsert("MarketingListKey") = cfKey
                            marketingListInsert.Add("Entity", "tUserLead")
                            marketingListInsert.Add("EntityKey", .getFieldValue("UserLeadKey"))
                            marketingListInsert.Add("selected", 1)
                            marketingList.Add(marketingListInsert)
                        ElseIf cfKey = 0 Then
                            .addRowError("The value '" & value & "' in field Marketing Groups is not a valid Marketing Group name")
                        End If
                    Next
                    ' The entries are stored as the updatedItems array that updateMarketingLists
                    ' reads; if no name resolves, the array is empty.
                    marketingListUpdates.Add("updatedItems", marketingList.ToArray())
                    .setFieldValue("marketingLists", marketingListUpdates)
                End If
                ' GLCompany security
                If .s.RestrictToGLCompany Then
                    ' When s.RestrictToGLCompany is true, the restricted check is used and given
                    ' the importing user's key; in both cases -1 is the fallback argument.
                    cfKey = func.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
                Else
                    cfKey = func.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
                End If
                .setEntityKey("GLCompanyKey", cfKey)
                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Second validation pass: GLCompanyKey is required only when s.RestrictToGLCompany is
        ''' true.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                If .s.RestrictToGLCompany Then
                    .required("GLCompanyKey")
                End If
                Return Not .rowErrorsExist
            End With
        End Function
#End Region

#Region "Helper Methods"

        ''' <summary>
        ''' Renders a value for direct inclusion in SQL text: the string form of a parsed Long, or
        ''' NULL when the value does not parse. For example, 42 gives 42 and abc gives NULL.
        ''' </summary>
        Private Function keyOrNull(ByVal value As Object) As String
            Dim keyValue As Long
            If Long.TryParse(u.OverrideBlank(value), keyValue) Then Return keyValue.ToString()
            Return "NULL"
        End Function

        ''' <summary>
        ''' Rebuilds a comma-separated key list, keeping only trimmed entries that parse as Long and
        ''' joining them again with commas. For example, 12, x ,7 gives 12,7, and Nothing gives an
        ''' empty string.
        ''' </summary>
        Private Function toKeyList(ByVal keys As String) As String
            Dim keyList As New List(Of String)
            If keys Is Nothing Then Return ""
            For Each item As String In keys.Split(","c)
                Dim keyValue As Long
                If Long.TryParse(item.Trim(), keyValue) Then keyList.Add(keyValue.ToString())
            Next
            Return String.Join(",", keyList)
        End Function

#End Region

    End Class

End Namespace
