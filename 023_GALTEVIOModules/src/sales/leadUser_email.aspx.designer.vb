Namespace sales
Partial Public Class leadUser_email

    Protected mlCompanyKey As Long

    Protected msSubject As String

    Protected msMessageType As String

    Protected msConvertedLeadUserName As String

    Protected msUserName As String

    Protected mlContactKey As Long

    Protected mlOpportunityKey As Long

    Protected mlActivityKey As Long

    Protected msContactCreatedDate As String

    Protected msCompanyName As String

    Protected msOpportunitySubject As String

    Protected msOpportunityStatus As String

    Protected msActivitySubject As String

    Protected msActivityAssignTo As String

    Protected timeZoneIndex As Integer = oSession.Culture

    '''<summary>
    '''PageList control.
    '''</summary>
    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid

    Protected mlUserKey As Long

    Protected msEditLink As String = ""

    Protected msMessage As String
End Class
End Namespace
