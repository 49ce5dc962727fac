' Serves remote requests that read, save and delete address records, and records which slot (home,
' personal work, other, or a company default) an address fills for the user, lead or company that
' owns it. Each public entry point first calls initRequest and returns the bare response if that
' fails; otherwise it fills data and returns through setResponse. getAddress loads one address
' through sptAddressGet and, for user owners, works out which address types are still free.
' updateData checks input with validateData, saves through sptAddressUpdate, links the returned
' key to its owner and then sets or clears the validation timestamp. updateEDI feeds a nested
' "address" parameter into updateData, and prepImport and validateData also serve the IValidation
' contract.
Imports System
Imports System.Collections
Imports System.Data
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.CM
    Public Class Address : Inherits RemoteObjectHandler
        Implements IValidation
        Private rights As Rights
        ''' <summary>
        ''' Field name to display label map, built once in the constructor and handed to each
        ''' Validation created in updateData.
        ''' </summary>
        Private columnMap As Hashtable

        Public Sub New()
            columnMap = columns()
        End Sub

        ''' <summary>
        ''' Returns the address row under "address" and an "editAllowed" flag; for user-owned
        ''' addresses it also returns "types", the slots this user has not yet filled.
        ''' </summary>
        Public Function getAddress(request As ASObject) As ASObject

            Dim blnSuccess As Boolean = initRequest(request, True)
            If blnSuccess = False Then
                Return response
            End If

            packageSetup(data, "", "useContacts,addContacts,viewOtherContacts", "", "", "")
            Dim sess As New DBSession
            ' A blank key becomes 0 and the lookup still runs; if it finds no row, the owner is
            ' taken from the request's contact parameters instead.
            Dim addressKey As Long = u.OverrideBlank(parms("addressKey"), 0)
            Dim allowEdits As Boolean = True
            Dim entity As String
            Dim entityKey As Integer

            ' Get address record
            d.RemoveParameters()
            d.AddParameter("@AddressKey", addressKey)
            dt = d.ExecuteDataTable("sptAddressGet")
            If d.Populated = True Then
                ' Only company-owned addresses, including rows whose Entity is blank, have edit
                ' rights checked, using the current user's editOtherCompanies right; other owners
                ' keep allowEdits True.
                If u.OverrideBlank(dt.Rows(0)("Entity"), "Company") = "Company" Then
                    sess.LoadUser(userKey)
                    allowEdits = sess.Right("editOtherCompanies")
                End If
                entity = u.OverrideBlank(dt.Rows(0)("Entity"), "Company")
                entityKey = u.OverrideBlank(dt.Rows(0)("EntityKey"), 0L, "")
            Else
                ' No stored record, so this is treated as a new address whose owner comes from
                ' parms("contact"), defaulting to Company and key 0.
                entity = u.OverrideBlank(parms("contact")("entity"), "Company")
                entityKey = u.OverrideBlank(parms("contact")("entityKey"), 0L, "")
            End If

            data.Add("editAllowed", allowEdits)
            ' The address table must be added before dt is reused by the user query below.
            addTable(dt, "address")
            ' Only user owners add extra data; the company and lead cases add nothing.
            Select Case entity
                Case "tUser", "User"
                    ' Remove address types that have already been assigned
                    Dim types As New Hashtable
                    types.Add("home", "Home")
                    types.Add("office", "Personal Work")
                    types.Add("other", "Other")

                    d.RemoveParameters()
                    ' Joins every address owned by this user to the user's three slot columns, so
                    ' each row can be compared against them.
                    dt = d.ExecuteDataTable(CommandType.Text, "SELECT a.*, u.AddressKey As PWKey, u.HomeAddressKey, u.OtherAddressKey FROM tAddress a (nolock) INNER JOIN tUser u (nolock) ON a.EntityKey = u.UserKey WHERE a.Entity = 'tUser' AND a.EntityKey = " & entityKey)
                    If d.Populated Then
                        For Each dr As DataRow In dt.Rows
                            ' A missing AddressKey reads as -1 while empty slots read as 0, so an
                            ' empty slot never matches. Example: address 42 with HomeAddressKey 42
                            ' removes "home", leaving "office" and "other". The ElseIf chain
                            ' removes at most one type per row.
                            Dim key As Long = u.OverrideBlank(dr("AddressKey"), -1L)
                            If key = u.OverrideBlank(dr("HomeAddressKey"), 0L) Then
                                types.Remove("home")
                            ElseIf key = u.OverrideBlank(dr("PWKey"), 0L) Then
                                types.Remove("office")
                            ElseIf key = u.OverrideBlank(dr("OtherAddressKey"), 0L) Then
                                types.Remove("other")
                            End If
                        Next
                    End If

                    data.Add("types", types)

                Case "tCompany", "Company"

                Case "tUserLead", "UserLead"

            End Select


            Return setResponse()

        End Function

        ''' <summary>
        ''' Validates the posted address, saves it, links it to its owner's slot columns and
        ''' maintains the validation timestamp; "AddressKey" in the response carries the saved key.
        ''' </summary>
        Public Function updateData(request As ASObject) As ASObject

            Dim blnSuccess As Boolean = initRequest(request, True)
            If blnSuccess = False Then
                Return response
            End If

            ' 0 marks a new address; after a successful save it is replaced by the key the
            ' procedure returns.
            Dim addressKey As Long = u.OverrideBlank(parms("AddressKey"), 0)
            Dim validation As New Validation(Me, columnMap, parms, userKey)
            validation.errorColumn = "Errors"
            Dim companyName As String = u.OverrideBlank(parms("CompanyName"), "")
            ' NewAddress and UpdatedAddress only choose which event-log entries are written; both
            ' true writes two entries.
            Dim newAddress As Boolean = u.OverrideBlank(parms("NewAddress"), False, "")
            Dim updatedAddress As Boolean = u.OverrideBlank(parms("UpdatedAddress"), False, "")
            Dim companyID As String = u.OverrideBlank(parms("CompanyID"), "")


            ' When validation fails, the messages gathered in parms("Errors"), set as errorColumn
            ' above, are reported instead of saving.
            If validateData(validation) Then
                Try
                    d.RemoveParameters()
                    d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(addressKey))
                    ' The owning company is always the session's companyKey, not a value from the
                    ' request.
                    d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parms("CompanyKey"), 0L, "")))
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("Entity"))))
                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parms("EntityKey"), 0L, "")))
                    d.AddParameter("@AddressName", SqlDbType.VarChar, 200, parms("AddressName"))
                    d.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(parms("Address1"))))
                    d.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(parms("Address2"))))
                    d.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(parms("Address3"))))
                    d.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(parms("City"))))
                    d.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("State"))))
                    d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(u.OverrideBlank(parms("PostalCode"))))
                    d.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("Country"))))
                    ' Active defaults to 1 when blank.
                    d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("Active"), 1L))
                    d.ExecNonQuery("sptAddressUpdate")

                    ' The procedure's return value is the saved address key; zero or less is
                    ' reported as error -1 and skips linking, but control still reaches the
                    ' validation-date step with the key as sent.
                    If d.ReturnValue <= 0 Then
                        appendError("-1", "row")
                    Else
                        If updatedAddress Then
                            f.LogEvent(companyKey, userKey, "Address Change", u.OverrideBlank(parms("EntityKey"), 0L, "") _
                                    , "Address Updated", 0L, companyName & " (" & companyID & ") address has changed")
                        End If
                        If newAddress Then
                            f.LogEvent(companyKey, userKey, "Address Change", u.OverrideBlank(parms("EntityKey"), 0L, "") _
                                     , "New Address", 0L, companyName & " (" & companyID & ") address has been added")

                        End If
                        addressKey = d.ReturnValue

                        ' Assign contact type
                        Dim prop As String = ""
                        If addressKey > 0 Then
                            Select Case u.OverrideBlank(parms("Entity"))

                                Case "tUser"
                                    ' Maps the label to a tUser column: Home to HomeAddressKey,
                                    ' Personal Work or PersonalWork to AddressKey, Other to
                                    ' OtherAddressKey. Any other label leaves prop empty and no
                                    ' user update runs. Only "tUser" matches here, not "User".
                                    Select Case parms("AddressName")
                                        Case "Home"
                                            prop = "HomeAddressKey"
                                        Case "Personal Work", "PersonalWork"
                                            ' This normalisation runs after the save, so the
                                            ' stored AddressName keeps the spelling that was sent.
                                            parms("AddressName") = "Personal Work"
                                            prop = "AddressKey"
                                        Case "Other"
                                            prop = "OtherAddressKey"
                                    End Select
                                    If prop.Length > 0 Then
                                        d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET " & prop & " = " & addressKey.ToString & " WHERE UserKey = " & u.OverrideBlank(parms("EntityKey"), 0L, ""), True)
                                    End If

                                Case "tUserLead"
                                    ' AddressType 1, 2 and 3 set AddressKey, HomeAddressKey and
                                    ' OtherAddressKey. The other two columns are cleared only
                                    ' where they point at this same address, so one address fills
                                    ' at most one slot. Example: type 2 with key 42 sets
                                    ' HomeAddressKey to 42 and nulls AddressKey or OtherAddressKey
                                    ' if either equals 42.
                                    If u.OverrideBlank(parms("AddressType"), 0L) > 0 Then
                                        Select Case parms("AddressType")
                                            Case 1
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET AddressKey = " & addressKey.ToString & " WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, ""), True)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET HomeAddressKey = NULL WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, "") & " AND HomeAddressKey = " & addressKey.ToString, True)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET OtherAddressKey = NULL WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, "") & " AND OtherAddressKey = " & addressKey.ToString, True)
                                            Case 2
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET HomeAddressKey = " & addressKey.ToString & " WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, ""), True)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET AddressKey = NULL WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, "") & " AND AddressKey = " & addressKey.ToString, True)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET OtherAddressKey = NULL WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, "") & " AND OtherAddressKey = " & addressKey.ToString, True)
                                            Case 3
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET OtherAddressKey = " & addressKey.ToString & " WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, ""), True)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET HomeAddressKey = NULL WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, "") & " AND HomeAddressKey = " & addressKey.ToString, True)
                                                d.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET AddressKey = NULL WHERE UserLeadKey = " & u.OverrideBlank(parms("EntityKey"), 0L, "") & " AND AddressKey = " & addressKey.ToString, True)
                                        End Select
                                    End If
                                    If prop.Length > 0 Then
                                    End If

                                ' Any other entity, including blank and "tCompany", is handled as
                                ' a company: MainAddress true makes this the default address, and
                                ' ModifiedBy is always stamped with the current user.
                                Case Else
                                    If u.OverrideBlank(parms("MainAddress"), False, "") Then d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET DefaultAddressKey = " & addressKey.ToString & " WHERE CompanyKey = " & u.OverrideBlank(parms("EntityKey"), 0L, ""), True)
                                    d.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET ModifiedBy = " & userKey.ToString & " WHERE CompanyKey = " & u.OverrideBlank(parms("EntityKey"), 0L, ""), True)

                            End Select
                        End If
                    End If

                    Dim sess As New DBSession
                    sess.LoadUser(userKey)
                    ' Timestamp handling runs when the user has the azaddressvalidation
                    ' customization or the AvalaraEnabled preference is set.
                    Dim bypassValidationForWJ As Long = If(sess.HasCustomization("azaddressvalidation"), 1, 0)
                    If (bypassValidationForWJ Or u.OverrideNull(sess.Pref("AvalaraEnabled"), 0L)) Then
                        ' Validated sets the timestamp to now; changed and not validated clears
                        ' it; any other combination leaves it as it is.
                        If parms("AddressValidated") = True Then

                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, "UPDATE tAddress SET AddressLastValidated = GETDATE() WHERE AddressKey = " & addressKey.ToString, True)

                            ' If it was changed from being set as validated to not being validated, remove last validated date use in validation checks
                        ElseIf parms("AddressChanged") = True And parms("AddressValidated") = False Then
                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, "UPDATE tAddress SET AddressLastValidated = NULL WHERE AddressKey = " & addressKey.ToString, True)
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception from saving, linking or timestamping is reported as the
                    ' generic error -1.
                    appendError("-1", "row", , )

                End Try
            Else
                appendError(parms("Errors"), "row", , )
            End If
            ' Returned on success and failure alike; it holds the saved key only when the save
            ' succeeded.
            data("AddressKey") = addressKey

            Return setResponse()

        End Function

        ''' <summary>
        ''' Deletes an address after checking that the caller may touch its owner; both a refused
        ''' check and an exception are reported as -2.
        ''' </summary>
        Public Function deleteData(request As ASObject) As ASObject

            Dim blnSuccess As Boolean = initRequest(request, True)
            If blnSuccess = False Then
                Return response
            End If

            Dim addressKey As Long = u.OverrideBlank(parms("addressKey"), 0)

            Try
                d.RemoveParameters()
                d.AddParameter("@AddressKey", addressKey)
                dt = d.ExecuteDataTable("sptAddressGet")
                ' When the address exists: a blank Entity is checked with checkAccess against its
                ' CompanyKey; otherwise the entity and key must pass ValidEntityKey for the
                ' session company. When no row is found, the check is skipped and the delete is
                ' still attempted.
                If d.Populated AndAlso If(u.OverrideBlank(dt.Rows(0)("Entity"), "") = "", checkAccess("tCompany", u.OverrideBlank(dt.Rows(0)("CompanyKey"), 0L, "")), f.ValidEntityKey(companyKey, u.OverrideBlank(dt.Rows(0)("Entity"), ""), u.OverrideBlank(dt.Rows(0)("EntityKey"), 0L, ""))) = False Then
                    appendError("-2", "row", , )
                    Return setResponse()
                End If

                d.RemoveParameters()
                d.AddParameter("@AddressKey", SqlDbType.Int, 16, addressKey)
                d.ExecNonQuery("sptAddressDelete")
            Catch ex As Exception
                appendError("-2", "row", , )

            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Builds a fresh request for the same company and user whose parameters are the request's
        ''' nested "address" object, so initRequest runs again inside updateData.
        ''' </summary>
        Public Function updateEDI(request As ASObject) As ASObject
            Dim blnSuccess As Boolean = initRequest(request, True)
            If blnSuccess = False Then
                Return response
            End If
            Dim req As New RemoteObjectRequest(companyKey, userKey)
            req.clearParams()
            req("parameters") = parms("address")

            response = updateData(req)
            Return response
        End Function
        ''' <summary>
        ''' Resolves CompanyKey from the first usable source in order: the CompanyKey field, then
        ''' CompanyName, then ClientID, then VendorID, and adds a row error if none gives a positive
        ''' key.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim keyLookup As Long
            Dim mod_FW As New Functions

            With validation
                If u.OverrideBlank(.getFieldValue("CompanyKey"), 0L, "") > 0 Then
                    keyLookup = Long.Parse(.getFieldValue("CompanyKey"))
                    .setEntityKey("CompanyKey", keyLookup)
                End If

                ' A name match replaces a key taken from the CompanyKey field; if the name does
                ' not match, the earlier key stays.
                If u.OverrideBlank(.getFieldValue("CompanyName"), "") <> "" Then
                    Dim nameKey As Long = mod_FW.validCompanyName(.companyKey, .getFieldValue("CompanyName"))
                    If nameKey > 0 Then keyLookup = nameKey
                    If keyLookup > 0 Then .setEntityKey("CompanyKey", keyLookup)
                End If
                ' Client and vendor lookups run only while no key has been found.
                If keyLookup <= 0 Then
                    keyLookup = mod_FW.ValidClient(.companyKey, .getFieldValue("ClientID"))
                    If keyLookup > 0 Then .setEntityKey("CompanyKey", keyLookup)
                End If
                If keyLookup <= 0 Then
                    keyLookup = mod_FW.ValidVendor(.companyKey, .getFieldValue("VendorID"))
                    If keyLookup > 0 Then .setEntityKey("CompanyKey", keyLookup)
                End If
                If keyLookup <= 0 Then
                    .addRowError("You must pass in a valid companyKey, companyName, clientID or vendorID.")
                End If
            End With

            ' True when no row errors were recorded, including ones added before this call.
            Return Not (validation.rowErrorsExist)
        End Function
        ''' <summary>
        ''' AddressName is always required; only "tUser" owners are checked, with ValidEntityKey
        ''' against the validation's session company, and all other owners pass unchecked.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("AddressName")
                If u.OverrideBlank(.getFieldValue("Entity")) = "tUser" Then
                    If f.ValidEntityKey(.s.CompanyKey, .getFieldValue("Entity"), .getFieldValue("EntityKey")) = False Then
                        .addRowError("Unauthorized! (address)")
                    End If
                End If
            End With

            Return Not (validation.rowErrorsExist)
        End Function

        ''' <summary>
        ''' AddressName is the only mapped column, which is the one field validateData marks as
        ''' required.
        ''' </summary>
        Private Function columns() As Hashtable
            Dim cols As New Hashtable

            cols.Add("AddressName", "Address Name")
            Return cols
        End Function


    End Class

End Namespace
