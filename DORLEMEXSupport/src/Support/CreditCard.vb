Namespace Support
    ''' <summary>Credit-card statement download (OFX) through nsoftware InEBank.</summary>
    Public Class CreditCard
        ''' <summary>
        ''' Asks the card issuer for the last day's statement with the given FI and login values
        ''' (FIID, FIOrg, FIUrl, CreditCardNumber, CreditCardLogin, CreditCardPassword); returns
        ''' "Success" or the error.
        ''' </summary>
        Public Function TestConnection(ByVal args As Hashtable) As String
            Dim cc As New nsoftware.InEBank.Ccstatement
            Try
                cc.OFXAppId = "QWIN"
                cc.OFXAppVersion = "1800"
                cc.FIId = args("FIID")
                cc.FIOrganization = args("FIOrg")
                cc.FIUrl = args("FIUrl")
                cc.CardNumber = args("CreditCardNumber")
                cc.OFXUser = args("CreditCardLogin")
                cc.OFXPassword = args("CreditCardPassword")
                cc.StartDate = Today.AddDays(-1).ToShortDateString
                cc.EndDate = Today.ToShortDateString
                cc.GetStatement()
                Return "Success"
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class
End Namespace
