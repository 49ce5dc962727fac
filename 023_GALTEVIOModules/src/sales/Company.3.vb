' Private helpers of Company that save child records sent from the client as ASObject hashes,
' usually as insertedItems, updatedItems and deletedItems arrays. They cover GL company access
' rows, users linked to a company, company addresses and client divisions. Every command goes
' through the shared data helper d, and each call clears its parameters first. Results go back to
' the caller through the data dictionary as new or final keys. Row-level failures are added
' through appendError and do not stop the loop. In updateAddresses the address grid is saved
' before the tCompany address columns are written, so that negative temporary keys can be turned
' into real ones first.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Functions


Namespace sales
    
Partial Public Class Company
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

#Region " Member Functions "

    ''' <summary>
    ''' Replaces the whole access list for one company, entity and entity key. All existing rows are
    ''' deleted, then one row is inserted per element of glcompanies. An empty array therefore
    ''' leaves no access rows. An element without GLCompanyKey is inserted with key 0.
    ''' </summary>
    Private Sub updateGLCompanyAccess(ByVal glcompanies As Array, ByVal entity As String, ByVal entityKey As Long)

        Dim glkey As Long
        Dim sql As String = ""

        sql = "delete tGLCompanyAccess where CompanyKey = " & Me.companyKey
        ' Single quotes in entity are doubled so the value stays inside the SQL string literal.
        sql = sql & " and Entity = '" & Replace(entity, "'", "''") & "' "
        sql = sql & " and EntityKey = " & entityKey

        ' Parameters from an earlier command on the shared helper are cleared so they are not sent
        ' with this text command.
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql)

        Dim i As Long
        For i = 0 To glcompanies.Length - 1
            Dim hash As ASObject = glcompanies(i)
            glkey = OverrideNull(hash("GLCompanyKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@GLCompanyKey", glkey)
            d.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert")
        Next

    End Sub

    ''' <summary>
    ''' Links and unlinks users for the company given by key. Users in deletedItems get CompanyKey
    ''' set to NULL, and users in insertedItems get CompanyKey set to key. The updatedItems list is
    ''' not read here. Both deletedItems and insertedItems must be present, because their Length is
    ''' read without a check.
    ''' </summary>
    Private Sub updateContacts(ByVal val As ASObject, ByVal list As Array, ByVal key As Long)

        Dim deleted As Array = val("deletedItems")
        Dim userKeys As String = ""

        Dim i As Long
        For i = 0 To deleted.Length - 1
            Dim dm As ASObject = deleted(i)
            If userKeys.Length > 0 Then userKeys = userKeys & ","
            ' Keys are joined into a comma list for an IN clause, so UserKeys 5 and 9 give "5,9".
            ' A missing UserKey adds 0.
            userKeys = userKeys & CLng(OverrideNull(dm("UserKey"), 0))
        Next

        If userKeys.Length > 0 Then
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "Update tUser Set CompanyKey = NULL Where UserKey in (" & userKeys & ")")
        End If

        userKeys = ""
        Dim inserted As Array = val("insertedItems")
        For i = 0 To inserted.Length - 1
            Dim dm As ASObject = inserted(i)
            If userKeys.Length > 0 Then userKeys = userKeys & ","
            userKeys = userKeys & CLng(OverrideNull(dm("UserKey"), 0))
        Next

        If userKeys.Length > 0 Then
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "Update tUser Set CompanyKey = " & key & " Where UserKey in (" & userKeys & ")")
            ' Copies the company name onto linked users only where UserCompanyName is null, so
            ' existing names are kept. It runs only when at least one user was inserted.
            d.ExecNonQuery(CommandType.Text, "Update tUser Set UserCompanyName = CompanyName from tCompany Where tUser.CompanyKey = tCompany.CompanyKey and UserCompanyName is null and tUser.CompanyKey = " & key)
        End If

    End Sub

    ''' <summary>
    ''' Saves the address grid and then applies the optional company address form. It turns negative
    ''' temporary keys into real ones and writes DefaultAddressKey, BillingAddressKey and
    ''' PaymentAddressKey to tCompany. hash is the tCompany hash from parms, and it is changed in
    ''' place.
    ''' </summary>
    Private Sub updateAddresses(ByVal val As ASObject, ByVal key As Long)

        Dim f As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions()

        Dim addresses As Address = New Address(Me.companyKey, key, "", key)
        Dim hash As ASObject = parms("tCompany")

        addresses.save(val("insertedItems"), val("updatedItems"), val("deletedItems"))
        ' The client uses this map to swap its temporary address keys for the keys created by
        ' save.
        data.Add("newAddressKeys", addresses.getNewKeysHash)

        If CType(parms("updateCompany"), Boolean) Then
            'Try saving company address in the Main Address
            If Not OverrideBlank(parms("companyAddress")("AddressKey"), 0, "") > 0 Then
                If addresses.hasAddress(parms("companyAddress"), "") Then
                    'Make sure the Address Name is Main Address before updating the record
                    parms("companyAddress")("AddressName") = "Main Address"
                    hash("DefaultAddressKey") = addresses.insertAddress(parms("companyAddress"))
                End If
            Else
                If addresses.hasAddress(parms("companyAddress"), "") Then
                    addresses.updateAddress(parms("companyAddress"))
                    hash("DefaultAddressKey") = parms("companyAddress")("AddressKey")
                Else
                    ' An existing company address that is now empty is removed. DefaultAddressKey
                    ' is cleared first, so tCompany no longer points at the address when it is
                    ' deleted. The default then becomes 0, which leaves the column untouched
                    ' further down.
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", key)
                    d.ExecNonQuery(CommandType.Text, "Update tCompany Set DefaultAddressKey = NULL Where CompanyKey = @CompanyKey")
                    addresses.deleteAddress(parms("companyAddress")("AddressKey"))
                    hash("DefaultAddressKey") = 0
                End If
            End If
        End If

        ' A negative key refers to an address inserted in this same save, and getNewKey returns
        ' its real key. For example, -2 becomes the key that save created for row -2.
        If OverrideNull(hash("BillingAddressKey"), 0) < 0 Then hash("BillingAddressKey") = addresses.getNewKey(hash("BillingAddressKey"))
        ' A string payment value is passed to ValidAddressName with key and -1, and the result is
        ' then handled like any other key. If it is negative, the next line resolves it.
        If TypeOf hash("PaymentAddressKey") Is String Then hash("PaymentAddressKey") = f.ValidAddressName(key, hash("PaymentAddressKey"), -1)
        If OverrideNull(hash("PaymentAddressKey"), 0) < 0 Then hash("PaymentAddressKey") = addresses.getNewKey(hash("PaymentAddressKey"))
        If OverrideNull(hash("DefaultAddressKey"), 0) < 0 Then hash("DefaultAddressKey") = addresses.getNewKey(hash("DefaultAddressKey"))

        ' Builds the SET list. A positive key writes its value. A zero billing or payment key
        ' writes NULL. A zero default key writes nothing, and a key that is still negative leaves
        ' its column as it is. For example, Default 12, Billing 0 and Payment 7 give
        ' "DefaultAddressKey = 12, BillingAddressKey = NULL, PaymentAddressKey = 7".
        Dim sql As String = ""
        If OverrideNull(hash("DefaultAddressKey"), 0) > 0 Then sql += "DefaultAddressKey = " & CLng(hash("DefaultAddressKey"))
        If (OverrideNull(hash("BillingAddressKey"), 0) > 0) Then
            If sql.Length > 0 Then sql += ", "
            sql += "BillingAddressKey = " & CLng(hash("BillingAddressKey"))
        End If
        If OverrideNull(hash("BillingAddressKey"), 0) = 0 Then
            If sql.Length > 0 Then sql += ", "
            sql += "BillingAddressKey = NULL"
        End If
        If OverrideNull(hash("PaymentAddressKey"), 0) > 0 Then
            If sql.Length > 0 Then sql += ", "
            sql += "PaymentAddressKey = " & CLng(hash("PaymentAddressKey"))
        End If
        If OverrideNull(hash("PaymentAddressKey"), 0) = 0 Then
            If sql.Length > 0 Then sql += ", "
            sql += "PaymentAddressKey = NULL"
        End If

        If sql.Length > 0 Then
            sql = "Update tCompany Set " & sql & " Where CompanyKey = " & key
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql)
        End If

        ' The final keys are returned with null read as 0.
        data.Add("DefaultAddressKey", OverrideNull(hash("DefaultAddressKey"), 0))
        data.Add("BillingAddressKey", OverrideNull(hash("BillingAddressKey"), 0))
        data.Add("PaymentAddressKey", OverrideNull(hash("PaymentAddressKey"), 0))

    End Sub

    Private Sub updateDivisions(ByVal val As ASObject, ByVal key As Long)

        Dim newDivisions As New ASObject
        Dim import As ASObject
        Dim jj As Long
        Dim divisionID As String = ""
        Dim dupeDivisionID As Boolean = False

        'Check existing Division name, if duplicate, remove the item from insertedItems -- imported clients may have common Division key generated from client table
        If val.ContainsKey("importedItems") Then
            Dim insertedItems As New ArrayList
            Dim added As New Hashtable
            d.RemoveParameters()
            d.AddParameter("@ClientKey", key)
            dt = d.ExecuteDataTable("sptClientDivisionGetList")
            If d.Populated Then
                For Each r As DataRow In dt.Rows()
                    ' Existing division names for this client are indexed by name. Hashtable.Add
                    ' throws if the list returns the same DivisionName twice.
                    added.Add(r("DivisionName"), r("ClientDivisionKey"))
                Next
            End If

            Dim newArray As Array = val("importedItems")
            For jj = 0 To newArray.Length - 1
                import = newArray(jj)
                'If the division name is the same, ClientDivisionKey is already set on Python side
                'If the division name doesn't exist in database, ClientDivisioinKey is negative key of insertedItems
                If Not added.ContainsKey(import("DivisionName")) Then
                    ' The temporary key comes from the row's position in the imported array. For
                    ' example, the third item (jj = 2) gets -3, so skipped names leave gaps in the
                    ' numbering.
                    import("ClientDivisionKey") = (jj + 1) * -1
                    insertedItems.Add(import)
                End If
            Next

            val("insertedItems") = insertedItems.ToArray
            If Not val.ContainsKey("updatedItems") Then val("updatedItems") = New Object() {}
            If Not val.ContainsKey("deletedItems") Then val("deletedItems") = New Object() {}
        End If

        Dim divisions As Array = val("updatedItems")

        Dim i As Long
        For i = 0 To divisions.Length - 1

            Dim division As ASObject = divisions(i)

            d.RemoveParameters()
            d.AddParameter("@ClientDivisionKey", division("ClientDivisionKey"))
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@ClientKey", key)
            d.AddParameter("@DivisionName", u.DBValue(division("DivisionName")))
            d.AddParameter("@DivisionID", u.DBValue(division("DivisionID")))
            d.AddParameter("@ProjectNumPrefix", u.DBValue(division("ProjectNumPrefix")))
            d.AddParameter("@NextProjectNum", OverrideNull(division("NextProjectNum"), 0))
            d.AddParameter("@Active", OverrideNull(division("Active"), 1))
            d.AddParameter("@Action", "update")
            d.ExecNonQuery("sptClientDivisionUpdate")

            ' -4 marks a duplicate Division ID. When the ID is blank, the preference message is
            ' added only once, because dupeDivisionID is shared by the update and insert loops.
            ' When the ID is not blank, an error is added for each such row.
            Select Case d.ReturnValue

                Case -4 '	Duplicate DivisionID or AltID

                    divisionID = OverrideBlank(division("DivisionID"), "")
                    If divisionID.Length = 0 Then
                        If Not dupeDivisionID Then
                            dupeDivisionID = True
                            appendError("Your system preferences require unique Division IDs", "row")
                        End If
                    Else
                        appendError("Division ID '" & division("DivisionID") & "' is not a unique ID within the system and cannot be Updated", "row")
                    End If

            End Select

        Next

        divisions = val("insertedItems")

        For i = 0 To divisions.Length - 1

            Dim division As ASObject = divisions(i)

            d.RemoveParameters()
            d.AddParameter("@ClientDivisionKey", division("ClientDivisionKey"))
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@ClientKey", key)
            d.AddParameter("@DivisionName", u.DBValue(division("DivisionName")))
            d.AddParameter("@DivisionID", u.DBValue(division("DivisionID")))
            d.AddParameter("@ProjectNumPrefix", u.DBValue(division("ProjectNumPrefix")))
            d.AddParameter("@NextProjectNum", OverrideNull(division("NextProjectNum"), 0))
            d.AddParameter("@Active", OverrideNull(division("Active"), 1))
            d.AddParameter("@Action", "insert")
            d.ExecNonQuery("sptClientDivisionUpdate")

            Select Case d.ReturnValue

                Case -4 '	Duplicate DivisionID or AltID

                    divisionID = OverrideBlank(division("DivisionID"), "")
                    If divisionID.Length = 0 Then
                        If Not dupeDivisionID Then
                            dupeDivisionID = True
                            appendError("Your system preferences require unique Division IDs", "row")
                        End If
                    Else
                        appendError("Division ID '" & division("DivisionID") & "' is not a unique ID within the system and cannot be Updated", "row")
                    End If

            End Select

            ' The procedure's return value is stored against the temporary key. This includes -4
            ' when the insert was rejected.
            newDivisions.Add(division("ClientDivisionKey"), d.ReturnValue)

        Next

        ' The key map is added before the deletes run. Errors raised by the deletes do not change
        ' it.
        data.Add("newDivisionKeys", newDivisions)

        divisions = val("deletedItems")

        For i = 0 To divisions.Length - 1

            Dim division As ASObject = divisions(i)

            d.RemoveParameters()
            d.AddParameter("@ClientDivisionKey", division("ClientDivisionKey"))
            d.AddParameter("@CompanyKey", Me.companyKey)
            d.AddParameter("@ClientKey", key)
            d.AddParameter("@DivisionName", u.DBValue(division("DivisionName")))
            d.AddParameter("@DivisionID", u.DBValue(division("DivisionID")))
            d.AddParameter("@ProjectNumPrefix", u.DBValue(division("ProjectNumPrefix")))
            d.AddParameter("@NextProjectNum", OverrideNull(division("NextProjectNum"), 0))
            d.AddParameter("@Active", OverrideNull(division("Active"), 1))
            d.AddParameter("@Action", "delete")
            d.ExecNonQuery("sptClientDivisionUpdate")

            ' Return codes -1, -2 and -3 mean the division is still in use and was not deleted.
            ' Any other return value adds no error.
            Select Case d.ReturnValue

                Case -1 '	Division is on at least one Project

                    appendError("Division '" & division("DivisionName") & "' is currently on a Project", "row")

                Case -2 '	Division is on at least one Media Estimate

                    appendError("Division '" & division("DivisionName") & "' is currently on a Media Estimate", "row")

                Case -3 '	Division is on at least one Client Product

                    appendError("Division '" & division("DivisionName") & "' is currently on a Client Product", "row")

            End Select

        Next

    End Sub

#End Region

End Class
End Namespace
