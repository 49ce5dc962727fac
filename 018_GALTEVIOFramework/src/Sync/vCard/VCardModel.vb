' Plain data holders for one contact card. VCard keeps single-valued name, organisation, note and
' date fields, plus lists of EmailAddress, PhoneNumber, Address and URL entries that VCardReader
' fills with one entry per property line. Every string starts as "" and every list starts empty,
' so an absent property never reads as Nothing.
Namespace Sync.vCard

    ''' <summary>
    ''' A contact card as VCardReader reads it and VCardWriter writes it (vCard 2.1 fields).
    ''' </summary>
    Public Class VCard
        Public Property Surname As String = ""
        Public Property GivenName As String = ""
        Public Property MiddleName As String = ""
        Public Property Prefix As String = ""
        Public Property Suffix As String = ""
        Public Property FormattedName As String = ""
        Public Property Title As String = ""
        Public Property Org As String = ""
        Public Property Department As String = ""
        Public Property Role As String = ""
        Public Property Spouse As String = ""
        Public Property Note As String = ""
        ''' <summary>
        ''' DateTime.MinValue means no date: VCardReader.ParseDate returns it for an unreadable
        ''' value, so these three dates hold it both when the property is absent and when it cannot
        ''' be parsed.
        ''' </summary>
        Public Property Birthday As DateTime = DateTime.MinValue
        Public Property Anniversary As DateTime = DateTime.MinValue
        Public Property Rev As DateTime = DateTime.MinValue
        Public Property Emails As New List(Of EmailAddress)
        Public Property Phones As New List(Of PhoneNumber)
        Public Property Addresses As New List(Of Address)
        Public Property URLs As New List(Of URL)
    End Class

    Public Class EmailAddress
        Public Property Address As String = ""
        Public Property Pref As Boolean
    End Class

    Public Class PhoneNumber
        Public Property Number As String = ""
        Public Property Pref As Boolean
        Public Property HomeWorkTypes As HomeWorkTypes = HomeWorkTypes.None
        ''' <summary>
        ''' Can hold several flags combined with Or, one for each TEL type parameter that parses as
        ''' a PhoneTypes member.
        ''' </summary>
        Public Property PhoneTypes As PhoneTypes = PhoneTypes.None
    End Class

    Public Class Address
        Public Property POBox As String = ""
        Public Property Ext As String = ""
        Public Property Street As String = ""
        Public Property Locality As String = ""
        Public Property Region As String = ""
        Public Property Postcode As String = ""
        Public Property Country As String = ""
        ''' <summary>
        ''' Holds one value only; an ADR line typed both HOME and WORK reads as HOME.
        ''' </summary>
        Public Property HomeWorkType As HomeWorkTypes = HomeWorkTypes.None
    End Class

    Public Class URL
        Public Property Address As String = ""
        Public Property HomeWorkTypes As HomeWorkTypes = HomeWorkTypes.None
    End Class

End Namespace
