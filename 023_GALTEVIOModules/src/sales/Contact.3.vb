' Private helpers of the Contact class that save a user contact's related records: services, GL
' company access, skills, specialties, marketing lists, notifications, preferences and addresses.
' Most helpers take an ASObject from the client, read its "updatedItems" array and call one stored
' procedure per row. Before each call they clear the parameters on d and add the row's values
' again. The two GL company helpers delete the existing access rows first and then insert the new
' set. updateAddresses reads the shared parms object and writes the resulting address keys both
' into parms' "contact" entry and into data.
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web


Namespace sales
Partial Public Class Contact
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Sends every row in items("updatedItems") to sptUserServiceUpdate for the user identified by
    ''' key.
    ''' </summary>
    Private Sub updateServices(ByVal items As ASObject, ByVal key As Long)
        ' A missing wrapper or a missing updatedItems array means there is nothing to save, and
        ' the method returns without calling the database.
        If items Is Nothing Then Exit Sub
        If items.Item("updatedItems") Is Nothing Then Exit Sub
        Dim updates As Array = items.Item("updatedItems")
        Dim obj As ASObject
        Dim i As Long
        For i = 0 To updates.Length - 1
            obj = updates(i)
            ' RemoveParameters runs at the start of each row, so parameters added for the previous
            ' row are not sent again.
            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            d.AddParameter("@ServiceKey", obj.Item("ServiceKey"))
            ' When a row has no "selected" value, 0 is passed as the fallback.
            d.AddParameter("@Selected", u.OverrideNull(obj.Item("selected"), 0))
            d.ExecNonQuery("sptUserServiceUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Replaces the user's GL company access as a whole: all existing rows for the user are
    ''' deleted, then one row is inserted per item whose Selected equals 1. For example, items {3,
    ''' Selected 1} and {5, Selected 0} leave access to company 3 only.
    ''' </summary>
    Private Sub updateGLCompanies(ByVal items As Array, ByVal key As Long)
        If items Is Nothing Then Exit Sub
        Dim obj As ASObject
        Dim i As Long

        d.RemoveParameters()
        d.AddParameter("@UserKey", key)
        ' The delete runs before the Try block. If an insert later fails, the rows inserted so far
        ' remain and any remaining items are skipped.
        d.ExecNonQuery("sptUserGLCompanyAccessDelete")

        Try
            For i = 0 To items.Length - 1
                obj = items(i)
                If obj.Item("Selected") = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", key)
                    d.AddParameter("@GLCompanyKey", obj.Item("GLCompanyKey"))
                    d.ExecNonQuery("sptUserGLCompanyAccessInsert")
                End If
            Next
        Catch ex As Exception
            ' A failure is not rethrown. Its message is passed to appendError, and the method
            ' returns normally.
            appendError(ex.Message, "row", "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the tGLCompanyAccess rows for any entity/key pair within the current companyKey by
    ''' deleting them and inserting every entry of glcompanies. Unlike updateGLCompanies, no
    ''' Selected flag is checked.
    ''' </summary>
    Private Sub updateGLCompanyAccess(ByVal glcompanies As Array, ByVal entity As String, ByVal entityKey As Long)
        Dim i As Long
        Dim sql As String = ""
        Dim key As Long

        sql = "delete tGLCompanyAccess where CompanyKey = " & companyKey
        ' Single quotes in entity are doubled so the value can sit inside the quoted literal of
        ' the delete text.
        sql = sql & " and Entity = '" & Replace(entity, "'", "''") & "' "
        sql = sql & " and EntityKey = " & entityKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sql, True)

        For i = 0 To glcompanies.Length - 1
            Dim obj As ASObject = glcompanies(i)

            ' An entry without GLCompanyKey is inserted with key 0.
            key = u.OverrideNull(obj.Item("GLCompanyKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            d.AddParameter("@GLCompanyKey", key)
            d.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)
        Next
    End Sub

    ''' <summary>
    ''' Sends each updated skill row to sptUserSkillUpdate. When a row has no Rating, 5 is passed as
    ''' the fallback, and when it has no selected flag, 0 is passed.
    ''' </summary>
    Private Sub updateSkills(ByVal items As ASObject, ByVal key As Long)
        If items Is Nothing Then Exit Sub
        If items.Item("updatedItems") Is Nothing Then Exit Sub
        Dim updates As Array = items.Item("updatedItems")
        Dim obj As ASObject
        Dim i As Long
        For i = 0 To updates.Length - 1
            obj = updates(i)
            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            d.AddParameter("@SkillKey", obj.Item("SkillKey"))
            d.AddParameter("@Rating", u.OverrideNull(obj.Item("Rating"), 5))
            ' The Description value goes through u.DBValue before it is added as a parameter.
            d.AddParameter("@Description", u.DBValue(obj.Item("Description")))
            d.AddParameter("@Selected", u.OverrideNull(obj.Item("selected"), 0))
            d.ExecNonQuery("sptUserSkillUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Follows the same pattern as updateSkills, but keys each row by SkillSpecialtyKey and calls
    ''' sptUserSkillSpecialtyUpdate.
    ''' </summary>
    Private Sub updateSpecialties(ByVal items As ASObject, ByVal key As Long)
        If items Is Nothing Then Exit Sub
        If items.Item("updatedItems") Is Nothing Then Exit Sub
        Dim updates As Array = items.Item("updatedItems")
        Dim obj As ASObject
        Dim i As Long
        For i = 0 To updates.Length - 1
            obj = updates(i)
            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            d.AddParameter("@SkillSpecialtyKey", obj.Item("SkillSpecialtyKey"))
            d.AddParameter("@Rating", u.OverrideNull(obj.Item("Rating"), 5))
            d.AddParameter("@Description", u.DBValue(obj.Item("Description")))
            d.AddParameter("@Selected", u.OverrideNull(obj.Item("selected"), 0))
            d.ExecNonQuery("sptUserSkillSpecialtyUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Links or unlinks the user, stored as entity "tUser" with EntityKey key, to each marketing
    ''' list in updatedItems.
    ''' </summary>
    Private Sub updateMarketingLists(ByVal items As ASObject, ByVal key As Long)
        If items Is Nothing Then Exit Sub
        If items.Item("updatedItems") Is Nothing Then Exit Sub
        Dim updates As Array = items.Item("updatedItems")
        Dim obj As ASObject
        Dim i As Long
        For i = 0 To updates.Length - 1
            obj = updates(i)
            d.RemoveParameters()
            d.AddParameter("@MarketingListKey", obj.Item("MarketingListKey"))
            d.AddParameter("@Entity", "tUser")
            d.AddParameter("@EntityKey", key)
            d.AddParameter("@Selected", u.OverrideNull(obj.Item("selected"), 0))
            ' @UserKey here is the current object's userKey, not the key of the contact being
            ' saved. The contact's key goes in @EntityKey.
            d.AddParameter("@UserKey", Me.userKey)
            d.ExecNonQuery("sptMarketingListListUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Saves each notification row with its three value slots, each passed through u.DBValue, plus
    ''' the selected flag.
    ''' </summary>
    Private Sub updateNotifications(ByVal items As ASObject, ByVal key As Long)
        If items Is Nothing Then Exit Sub
        If items.Item("updatedItems") Is Nothing Then Exit Sub
        Dim updates As Array = items.Item("updatedItems")
        Dim obj As ASObject
        Dim i As Long
        For i = 0 To updates.Length - 1
            obj = updates(i)
            d.RemoveParameters()
            d.AddParameter("@UserKey", key)
            d.AddParameter("@NotificationID", obj.Item("NotificationID"))
            d.AddParameter("@Value", u.DBValue(obj.Item("Value")))
            d.AddParameter("@Value2", u.DBValue(obj.Item("Value2")))
            d.AddParameter("@Value3", u.DBValue(obj.Item("Value3")))
            d.AddParameter("@Selected", u.OverrideNull(obj.Item("selected"), 0))
            d.ExecNonQuery("sptUserNotificationUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Writes one preferences record for the user. A Nothing pref leaves the stored preferences
    ''' unchanged.
    ''' </summary>
    Private Sub updatePreferences(ByVal pref As ASObject, ByVal key As Long)
        If pref Is Nothing Then Exit Sub
        d.RemoveParameters()
        d.AddParameter("@UserKey", SqlDbType.Int, 16, key)
        d.AddParameter("@TimesheetRequired", SqlDbType.TinyInt, 16, u.OverrideNull(pref.Item("TimesheetRequired"), 0))
        ' Each day's hours is added as a decimal parameter, with 0 as the fallback when the value
        ' is missing.
        d.AddParameterDec("@HoursMonday", u.OverrideNull(pref.Item("HoursMonday"), 0))
        d.AddParameterDec("@HoursTuesday", u.OverrideNull(pref.Item("HoursTuesday"), 0))
        d.AddParameterDec("@HoursWednesday", u.OverrideNull(pref.Item("HoursWednesday"), 0))
        d.AddParameterDec("@HoursThursday", u.OverrideNull(pref.Item("HoursThursday"), 0))
        d.AddParameterDec("@HoursFriday", u.OverrideNull(pref.Item("HoursFriday"), 0))
        d.AddParameterDec("@HoursSaturday", u.OverrideNull(pref.Item("HoursSaturday"), 0))
        d.AddParameterDec("@HoursSunday", u.OverrideNull(pref.Item("HoursSunday"), 0))
        d.AddParameter("@RequireMinimumHours", u.DBValue(pref.Item("RequireMinimumHours")))
        d.ExecNonQuery("sptUserPreferenceUpdate")
    End Sub

    ''' <summary>
    ''' Saves the user's address list, then handles the business, home, other and company addresses,
    ''' each only when its update flag in parms is true. Finally it writes the three user address
    ''' keys with sptUserUpdateContactAddress.
    ''' </summary>
    Private Sub updateAddresses(ByVal addressUpdates As asObject, ByVal key As Long)
        Dim business As New Address(companyKey, 0, "tUser", key)

        ' Inserted, updated and deleted address rows are handed to Address.save together. The new
        ' keys it assigns are returned to the client through data.
        business.save(addressUpdates.item("insertedItems"), addressUpdates.item("updatedItems"), addressUpdates.item("deletedItems"))
        data.add("newAddressKeys", business.getNewKeysHash)

        ' AddressKey 0 with address data present inserts the address and stores the new key on the
        ' contact. AddressKey 42 with no address data deletes address 42 and sets the contact's
        ' AddressKey to 0. AddressKey 0 with no data changes nothing.
        If CType(parms.item("updateBusiness"), Boolean) = True Then
            If parms.item("businessAddress").item("AddressKey") <= 0 Then
                If business.hasAddress(parms.item("businessAddress"), "") Then
                    parms.item("contact").item("AddressKey") = business.insertAddress(parms.item("businessAddress"))
                End If
            Else
                If business.hasAddress(parms.item("businessAddress"), "") Then
                    business.updateAddress(parms.item("businessAddress"))
                    parms.item("contact").item("AddressKey") = parms.item("businessAddress").item("AddressKey")
                Else
                    business.deleteAddress(CType(parms.item("businessAddress").item("AddressKey"), Long))
                    parms.item("contact").item("AddressKey") = 0
                End If
            End If
        End If

        ' The home address follows the same insert, update or delete rules as the business
        ' address, writing the result to HomeAddressKey.
        If CType(parms.item("updateHome"), Boolean) = True Then
            If parms.item("homeAddress").item("AddressKey") <= 0 Then
                If business.hasAddress(parms.item("homeAddress"), "") Then
                    parms.item("contact").item("HomeAddressKey") = business.insertAddress(parms.item("homeAddress"))
                End If
            Else
                If business.hasAddress(parms.item("homeAddress"), "") Then
                    business.updateAddress(parms.item("homeAddress"))
                    parms.item("contact").item("HomeAddressKey") = parms.item("homeAddress").item("AddressKey")
                Else
                    business.deleteAddress(CType(parms.item("homeAddress").item("AddressKey"), Long))
                    parms.item("contact").item("HomeAddressKey") = 0
                End If
            End If
        End If

        ' The other address follows the same rules, writing the result to OtherAddressKey.
        If CType(parms.item("updateOther"), Boolean) = True Then
            If parms.item("otherAddress").item("AddressKey") <= 0 Then
                If business.hasAddress(parms.item("otherAddress"), "") Then
                    parms.item("contact").item("OtherAddressKey") = business.insertAddress(parms.item("otherAddress"))
                End If
            Else
                If business.hasAddress(parms.item("otherAddress"), "") Then
                    business.updateAddress(parms.item("otherAddress"))
                    parms.item("contact").item("OtherAddressKey") = parms.item("otherAddress").item("AddressKey")
                Else
                    business.deleteAddress(CType(parms.item("otherAddress").item("AddressKey"), Long))
                    parms.item("contact").item("OtherAddressKey") = 0
                End If
            End If
        End If

        ' The company address belongs to the contact's company record rather than to the user, so
        ' a second Address object is built from the contact's CompanyKey.
        If CType(parms.item("updateCompany"), Boolean) = True Then
            Dim company As New Address(companyKey, parms.item("contact").item("CompanyKey"), "")

            ' A blank AddressKey counts as 0, so it takes the insert path.
            If u.OverrideBlank(parms.item("companyAddress").item("AddressKey"), 0) <= 0 Then
                If company.hasAddress(parms.item("companyAddress"), "") Then
                    ' A newly inserted company address is always named "Main Address".
                    parms.item("companyAddress").item("AddressName") = "Main Address"
                    parms.item("contact").item("CompanyAddressKey") = company.insertAddress(parms.item("companyAddress"))

                    ' The new address also becomes the company's default, through a parameterised
                    ' update of tCompany.
                    d.RemoveParameters()
                    d.AddParameter("@DefaultAddressKey", CType(parms.item("contact").item("CompanyAddressKey"), Long))
                    d.AddParameter("@CompanyKey", CType(parms.item("contact").item("CompanyKey"), Long))
                    d.ExecNonQuery(CommandType.Text, "Update tCompany Set DefaultAddressKey = @DefaultAddressKey Where CompanyKey = @CompanyKey", True)
                End If
            Else
                If business.hasAddress(parms.item("companyAddress"), "") Then
                    company.updateAddress(parms.item("companyAddress"))
                    parms.item("contact").item("CompanyAddressKey") = parms.item("companyAddress").item("AddressKey")
                Else
                    company.deleteAddress(CType(parms.item("companyAddress").item("AddressKey"), Long))
                    parms.item("contact").item("CompanyAddressKey") = 0
                End If
            End If
            ' CompanyAddressKey is returned only when updateCompany was set.
            data.add("CompanyAddressKey", parms.item("contact").item("CompanyAddressKey"))
        End If

        ' This call runs after all the branches above, so it stores the keys they produced. Keys
        ' that are missing or null are sent as 0.
        d.RemoveParameters()
        d.AddParameter("@UserKey", key)
        d.AddParameter("@AddressKey", u.DBValue(parms.item("contact").item("AddressKey"), 0))
        d.AddParameter("@HomeAddressKey", u.DBValue(parms.item("contact").item("HomeAddressKey"), 0))
        d.AddParameter("@OtherAddressKey", u.DBValue(parms.item("contact").item("OtherAddressKey"), 0))
        d.ExecNonQuery("sptUserUpdateContactAddress")

        ' The final keys are echoed to the client so it can update its copy of the contact.
        data.add("AddressKey", parms.item("contact").item("AddressKey"))
        data.add("HomeAddressKey", parms.item("contact").item("HomeAddressKey"))
        data.add("OtherAddressKey", parms.item("contact").item("OtherAddressKey"))
    End Sub

End Class
End Namespace
