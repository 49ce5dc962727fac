' Functions members the WJAPI (014) endpoints call.
Partial Public Class Functions

    ''' <summary>
    ''' ValidClient in the two-argument form the API reports call: inactive clients are found too
    ''' (ActiveOnly 0, as the imports pass it).
    ''' </summary>
    Public Function ValidClient(ByVal CompanyKey As Long, ByVal CustomerID As String) As Long
        Return ValidClient(CompanyKey, CustomerID, 0)
    End Function

End Class
