''' <summary>
''' Holds the names of the data fields that supply an address, either as one block field or as
''' separate line, city, state, zip and country fields; each name defaults to an empty string.
''' </summary>
Public Class AddressField
    Public addressBlockDataField As String = ""
    Public addr1DataField As String = ""
    Public addr2DataField As String = ""
    Public addr3DataField As String = ""
    Public cityDataField As String = ""
    Public stateDataField As String = ""
    Public zipDataField As String = ""
    Public countryDataField As String = ""

    ''' <summary>
    ''' Country is optional and stays empty when the caller leaves it out.
    ''' </summary>
    Public Sub New(addressBlockDataField As String, addr1DataField As String, addr2DataField As String, addr3DataField As String, cityDataField As String, stateDataField As String, zipDataField As String, Optional countryDataField As String = "")
        Me.addressBlockDataField = addressBlockDataField
        Me.addr1DataField = addr1DataField
        Me.addr2DataField = addr2DataField
        Me.addr3DataField = addr3DataField
        Me.cityDataField = cityDataField
        Me.stateDataField = stateDataField
        Me.zipDataField = zipDataField
        Me.countryDataField = countryDataField
    End Sub
End Class
