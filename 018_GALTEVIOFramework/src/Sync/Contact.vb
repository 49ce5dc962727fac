' Holds one contact's fields as strings plus the ISyncItem members used during a sync.
' Communications.getApplicationItems fills most of these from a reply's item elements; the rest
' keep their empty-string or zero defaults unless set by other code. updateAction stores an
' integer behind a string property, and fullName is computed on each read from the first and last
' names.
Namespace Sync
    Public Class Contact
        Implements ISyncItem

        ''' <summary>
        ''' Long, so the userKey text assigned to it must be numeric.
        ''' </summary>
        Public Property applicationItemKey As Long = 0 Implements ISyncItem.applicationItemKey
        Public Property dataStoreItemID As String = "" Implements ISyncItem.dataStoreItemID
        Public Property lastSync As Date Implements ISyncItem.lastSync
        Public Property anniversary As String = ""
        ''' <summary>
        ''' Backing integer for updateAction; 0 until set.
        ''' </summary>
        Private _updateAction As Integer = 0
        ''' <summary>
        ''' The setter converts with CInt, so "3" is stored as 3 and read back as "3", "2.5" rounds
        ''' to 2, and non-numeric text throws.
        ''' </summary>
        Public Property updateAction As String
            Get
                Return CStr(_updateAction)
            End Get
            Set(value As String)
                _updateAction = CInt(value)
            End Set
        End Property
        Public Property assistantsName As String = ""
        Public Property assistantsPhone As String = ""
        Public Property birthday As String = ""
        Public Property businessAddressCity As String = ""
        Public Property businessAddressCountry As String = ""
        Public Property businessAddressPostalCode As String = ""
        Public Property businessAddressState As String = ""
        Public Property businessAddressStreet As String = ""
        Public Property businessAddressStreet2 As String = ""
        Public Property businessAddressStreet3 As String = ""
        Public Property businessFax As String = ""
        Public Property businessPhone As String = ""
        Public Property children As String = ""
        Public Property company As String = ""
        Public Property email As String = ""
        Public Property firstName As String = ""
        ''' <summary>
        ''' Built on each read and never stored; always joins with one space, so an empty first name
        ''' with last name "Smith" gives " Smith".
        ''' </summary>
        Public ReadOnly Property fullName As String ' does not come from cm
            Get
                Return firstName & " " & lastName
            End Get
        End Property
        Public Property hobbies As String = ""
        Public Property homeAddressCity As String = ""
        Public Property homeAddressCountry As String = ""
        Public Property homeAddressPostalCode As String = ""
        Public Property homeAddressState As String = ""
        Public Property homeAddressStreet As String = ""
        Public Property homeAddressStreet2 As String = ""
        Public Property homeAddressStreet3 As String = ""
        Public Property homePhone As String = ""
        Public Property lastName As String = ""
        Public Property middleName As String = ""
        Public Property mobilePhone As String = ""
        Public Property notes As String = ""
        Public Property otherAddressCity As String = ""
        Public Property otherAddressCountry As String = ""
        Public Property otherAddressPostalCode As String = ""
        Public Property otherAddressState As String = ""
        Public Property otherAddressStreet As String = ""
        Public Property otherAddressStreet2 As String = ""
        Public Property otherAddressStreet3 As String = ""
        Public Property spouse As String = ""
        Public Property salutation As String = ""
        Public Property pager As String = ""
        Public Property title As String = ""
        ''' <summary>
        ''' Holds the add, update or delete action as free text; nothing here restricts it to those
        ''' values.
        ''' </summary>
        Public Property itemAction As String = "" Implements ISyncItem.itemAction 'add/update/delete
        ''' <summary>
        ''' Key of the contact's vcard object.
        ''' </summary>
        Public Property href As String = "" 'unique key of vcard or ics object
        Public Property department As String = ""
        'exchange specific
        Public Property exchangeInstanceType As Integer = 0 Implements ISyncItem.exchangeInstanceType 'not needed for mail
        'google specific
        Public Property googleData As String = "" 'json encoded information returned by google sdk
        ' iCloud specific
        Public Property uid As String = ""
        ' outlook specific
        Public Property originalVCard As String = "" 'used to compare to vcard and determine if important fields changed
    End Class
End Namespace
