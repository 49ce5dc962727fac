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
