' Writes address records through the DAL stored procedures sptAddressInsert, sptAddressUpdate and
' sptAddressDelete, each scoped by the owner company, company, entity and entity key given to the
' constructor. save runs inserts, then updates, then deletes. insertAddress records each new
' identity in hKeyMap under the address key the caller sent, so getNewKey can later resolve a key
' below zero to its stored key. Failures are not thrown but reported through u.ErrorAdd. One DAL
' instance is reused for every row, with its parameter list cleared before each call.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework



Namespace sales
Public Class Address
	Private _ownerCompanyKey As Int64
	Private _companyKey As Int64
	Private _entity As String
	Private _entityKey As Int64
	''' <summary>
	''' These scratch fields are overwritten by each insert, update or delete row, so a row's values
	''' stay here until the next row replaces them.
	''' </summary>
	Private address As Object
	Private addressName, address1, address2, address3 As String
	Private city, state, postalCode, country As String
	Private active As Integer
	Private addressKey, newAddressKey As Int64
	''' <summary>
	''' Maps the caller's AddressKey for each inserted row to the identity returned by the database.
	''' It grows across every insertAddress call on this instance and is never cleared here.
	''' </summary>
	Private hKeyMap As ASObject = New ASObject
	Private d As DAL = New DAL
	Private u As Utilities = New Utilities

	''' <summary>
	''' The entity key stays 0 with this constructor until it is set through the entityKey property.
	''' </summary>
	Public Sub New(ByVal ownerCompanyKey As Int64, Optional ByVal companyKey As Int64 = 0, Optional ByVal entity As String = "") 
		_ownerCompanyKey = ownerCompanyKey
		_companyKey = companyKey
		_entity = entity
	End Sub
	Public Sub New(ByVal ownerCompanyKey As Int64, ByVal companyKey As Int64, ByVal entity As String, ByVal entityKey As Int64) 
		_ownerCompanyKey = ownerCompanyKey
		_companyKey = companyKey
		_entity = entity
		_entityKey = entityKey
	End Sub
	Public WriteOnly Property entityKey() As Int64
		Set(value As Int64)
			_entityKey = value
		End Set
	End Property
    Public Structure AddressResult
        Dim AddressKey As Int64
        Dim NewAddressKey As Int64
    End Structure

	''' <summary>
	''' Inserts must run first so that hKeyMap already holds new keys when delete resolves keys
	''' through getNewKey. A Nothing array skips its step.
	''' </summary>
	Public Sub save(ByRef insertedAddresses As Array, ByRef updatedAddresses As Array, ByRef deletedAddresses As Array)
		If insertedAddresses IsNot Nothing Then
			insert(insertedAddresses)
		End If
		If updatedAddresses IsNot Nothing Then
			update(updatedAddresses)
		End If
		If deletedAddresses IsNot Nothing Then 
			delete(deletedAddresses) 
		End If
	End Sub
	''' <summary>
	''' A key of zero or above is returned as given. A key below zero is looked up in hKeyMap, for
	''' example -3 mapped to 812 returns 812, while an unmapped -4 returns 0, which deleteAddress
	''' then skips.
	''' </summary>
	Public Function getNewKey(ByVal addressKey As Object) As Int64	
		Dim tNewAddressKey As Int64
		If addressKey >= 0 Then
			getNewKey = addressKey
		Else
			If hKeyMap.ContainsKey(addressKey) Then tNewAddressKey = hKeyMap.Item(addressKey)
			getNewKey = tNewAddressKey
		End If
	End Function
    Public Function getNewKeysArrayList() As ArrayList
        Dim results As New ArrayList
        ' AddressResult is a structure, so each Add stores a boxed copy and reusing this one
        ' variable does not change entries already added.
        Dim result As New AddressResult	
		Dim i As Integer
        Dim newKey As Int64
		Dim key As Int64 
		Dim keyEnumerator As IDictionaryEnumerator = hKeyMap.GetEnumerator()
		While keyEnumerator.MoveNext()
			key = keyEnumerator.Key
			newKey = keyEnumerator.Value
			result.AddressKey = key
            result.NewAddressKey = newKey
			results.Add(result)
			i += 1
		End While
		getNewKeysArrayList = results
    End Function
    ''' <summary>
    ''' Returns the key map that getNewKey reads, holding every insert made by this instance so far.
    ''' </summary>
    Public Function getNewKeysHash() As ASObject
		getNewKeysHash = hKeyMap
	End Function
    Private Sub insert(ByRef insertedAddresses As Array)
		Dim i As Integer
		For i = 0 To insertedAddresses.Length - 1
			address = insertedAddresses(i)
			insertAddress(address)
		Next
	End Sub
    Public Function insertAddress(ByVal address As Object) As Int64
		newAddressKey = 0

		' A positive AddressKey marks a reference to an existing address, so nothing is written
		' and the function returns 0. A key of 0, a blank key or a key below zero leads to an
		' insert.
		If u.OverrideBlank(address("AddressKey"), 0, "") > 0 Then
			'We have an address key, so no need to save as this is a reference to an existing address
		Else
			' Unlike updateAddress, a blank name defaults to "Address" here.
			addressName = u.OverrideBlank(address("AddressName"), "Address")
			address1 = u.OverrideBlank(address("Address1"), "")
			address2 = u.OverrideBlank(address("Address2"), "")
			address3 = u.OverrideBlank(address("Address3"), "")
			city = u.OverrideBlank(address("City"), "")
			state = u.OverrideBlank(address("State"), "")
			postalCode = u.OverrideBlank(address("PostalCode"), "")
			country = u.OverrideBlank(address("Country"), "")
			' Active defaults to 1 when blank.
			active = u.OverrideBlank(address("Active"), 1, "")

			' Clears the parameters left from the previous call on the shared DAL before this
			' row's parameters are added.
			d.RemoveParameters(False)
			d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16,u.DBValue(_ownerCompanyKey))
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16,u.DBValue(_companyKey, 0))
			d.AddParameter("@Entity", SqlDbType.VarChar, 50,u.DBValue(_entity))
			d.AddParameter("@EntityKey", SqlDbType.Int, 16,u.DBValue(_entityKey, 0))
			d.AddParameter("@AddressName", SqlDbType.VarChar, 200, addressName)
			d.AddParameter("@Address1", SqlDbType.VarChar, 100,u.DBValue(address1))
			d.AddParameter("@Address2", SqlDbType.VarChar, 100,u.DBValue(address2))
			d.AddParameter("@Address3", SqlDbType.VarChar, 100,u.DBValue(address3))
			d.AddParameter("@City", SqlDbType.VarChar, 100,u.DBValue(city))
			d.AddParameter("@State", SqlDbType.VarChar, 50,u.DBValue(state))
			d.AddParameter("@PostalCode", SqlDbType.VarChar, 20,u.DBValue(postalCode))
			d.AddParameter("@Country", SqlDbType.VarChar, 50,u.DBValue(country))
			d.AddParameter("@Active", SqlDbType.TinyInt, 16,u.DBValue(active))
			' Output parameter that receives the identity of the new row, read back after a
			' successful call.
			d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptAddressInsert")
			If d.ErrorCount = 0 Then
				' Only a non-negative return value counts as success. -1 adds an error message,
				' while any other negative value leaves newAddressKey at 0 without a message.
				If d.ReturnValue >= 0 Then
					newAddressKey = d.GetParameterValue("@oIdentity")
					' The caller's key (0 when blank) is stored only once, so a second insert with
					' the same key keeps the first mapping.
					If hKeyMap.ContainsKey(u.OverrideBlank(address("AddressKey"), 0, "")) = False Then
						hKeyMap.Add(u.OverrideBlank(address("AddressKey"), 0, ""), newAddressKey)
					End If
				Else
					If d.ReturnValue = -1 Then u.ErrorAdd("Address " & addressName & " could not be added")
				End If
			Else
				u.ErrorAdd("Address " & addressName & " could not be added")
			End If
		End If
		insertAddress = newAddressKey
	End Function
    Private Sub update(ByRef updatedAddresses As Array)
		Dim i As Integer
		For i = 0 To updatedAddresses.Length - 1
			address = updatedAddresses(i)
			updateAddress(address)
		Next
	End Sub
    ''' <summary>
    ''' Rows without a positive AddressKey are ignored, since there is no stored address to update.
    ''' </summary>
    Public Sub updateAddress(ByVal address As Object)
		If u.OverrideBlank(address("AddressKey"), 0, "") > 0 Then
			' A blank name stays empty here, unlike insertAddress, which uses "Address".
			addressName = u.OverrideBlank(address("AddressName"), "")
			address1 = u.OverrideBlank(address("Address1"), "")
			address2 = u.OverrideBlank(address("Address2"), "")
			address3 = u.OverrideBlank(address("Address3"), "")
			city = u.OverrideBlank(address("City"), "")
			state = u.OverrideBlank(address("State"), "")
			postalCode = u.OverrideBlank(address("PostalCode"), "")
			country = u.OverrideBlank(address("Country"), "")
			active = u.OverrideBlank(address("Active"), 1, "")

			d.RemoveParameters(False)
			' The key is passed as sent, not through OverrideBlank, which only gates this branch.
			d.AddParameter("@AddressKey", SqlDbType.Int, 16, address("AddressKey"))
			d.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, _ownerCompanyKey)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16,u.DBValue(_companyKey, 0))
			d.AddParameter("@Entity", SqlDbType.VarChar, 50,u.DBValue(_entity))
			d.AddParameter("@EntityKey", SqlDbType.Int, 16,u.DBValue(_entityKey, 0))
			d.AddParameter("@AddressName", SqlDbType.VarChar, 200,u.DBValue(addressName))
			d.AddParameter("@Address1", SqlDbType.VarChar, 100,u.DBValue(address1))
			d.AddParameter("@Address2", SqlDbType.VarChar, 100,u.DBValue(address2))
			d.AddParameter("@Address3", SqlDbType.VarChar, 100,u.DBValue(address3))
			d.AddParameter("@City", SqlDbType.VarChar, 100,u.DBValue(city))
			d.AddParameter("@State", SqlDbType.VarChar, 50,u.DBValue(state))
			d.AddParameter("@PostalCode", SqlDbType.VarChar, 20,u.DBValue(postalCode))
			d.AddParameter("@Country", SqlDbType.VarChar, 50,u.DBValue(country))
			d.AddParameter("@Active", SqlDbType.TinyInt, 16,u.DBValue(active))
			d.ExecNonQuery("sptAddressUpdate")
			If d.ErrorCount = 0 Then
				' As with insert, only -1 adds an error message, and other negative values pass
				' silently.
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then u.ErrorAdd("Address " & addressName & " could not be updated")
				End If
			Else
				u.ErrorAdd("Address " & addressName & " could not be updated")
			End If
		End If
	End Sub
    Private Sub delete(ByRef deletedAddresses As Array)
		Dim i As Integer
		For i = 0 To deletedAddresses.Length - 1
			address = deletedAddresses(i)
			' Resolves a key below zero from rows inserted earlier in the same save. An unmapped
			' negative key becomes 0.
			addressKey = getNewKey(u.OverrideBlank(address("AddressKey"), 0, ""))
			deleteAddress(addressKey)
		Next
	End Sub
    Public Sub deleteAddress(ByVal addressKey As Int64)
		' A key of 0 means there is nothing to delete, so no procedure call is made.
		If addressKey <> 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@AddressKey", SqlDbType.Int, 16,u.DBValue(addressKey))
			d.ExecNonQuery("sptAddressDelete")
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then u.ErrorAdd("Address " & addressKey & " could not be deleted")
				End If
			Else
				u.ErrorAdd("Address " & addressKey & " could not be deleted")
			End If
		End If
	End Sub
    ''' <summary>
    ''' Reads the seven location fields under the given prefix, for example prefix "Ship" reads
    ''' "ShipAddress1" through "ShipCountry". AddressName and Active are not considered.
    ''' </summary>
    Public Function hasAddress(ByVal address As Object, Optional ByVal prefix As String = "") As Boolean
		Dim s As String
		s = u.OverrideBlank(address(prefix & "Address1")) & _
			u.OverrideBlank(address(prefix & "Address2")) & _
			u.OverrideBlank(address(prefix & "Address3")) & _
			u.OverrideBlank(address(prefix & "City")) & _
			u.OverrideBlank(address(prefix & "State")) & _
			u.OverrideBlank(address(prefix & "PostalCode")) & _
			u.OverrideBlank(address(prefix & "Country"))
		' The result is true when the joined fields give at least one character.
		If s.Length > 0 Then
			hasAddress = True
		Else
			hasAddress = False
		End If
	End Function
End Class
End Namespace
