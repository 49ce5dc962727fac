Namespace Enums

    ''' <summary>
    ''' How generated fixed fee lines are grouped on a billing worksheet (the @OneLinePer value of
    ''' sptBillingFixedFeeGenerate); Client, Project and BillingItem carry the worksheet's FixedFeeDisplay codes.
    ''' </summary>
    Public Enum OneLinePer
        None = 0
        Client = 2
        Project = 3
        BillingItem = 4
    End Enum

End Namespace

''' <summary>
''' The kind of client an import row names (ClientInvoice import). ValidClient and ValidClientRestrict take it
''' as their ActiveOnly value, so company (0) lets inactive clients pass, as the other import checks pass 0.
''' Vendor is what the credit card charge import passes for a line's client: 0 too, as that import's other copy
''' passes ClientStatus.Regular.
''' </summary>
Public Enum ClientType
    company = 0
    Vendor = 0
End Enum

''' <summary>The ActiveOnly value the credit card charge import passes to ValidClient: Regular (0) lets inactive clients pass.</summary>
Public Enum ClientStatus
    Regular = 0
End Enum

''' <summary>The ActiveOnly value the credit card charge import passes to ValidVendor: All (0) lets inactive vendors pass.</summary>
Public Enum VendorStatus
    All = 0
End Enum

''' <summary>
''' A voucher's VoucherType: Normal 0, and 1 for the type that needs no items (the import's "Items are not
''' required when VoucherType is 1"; the API calls the field "overhead").
''' </summary>
Public Enum VoucherType
    Normal = 0
    Credit_Memo = 1
End Enum
