''' <summary>
''' Client of the vendor's licence server. That server cannot be reached from here, so this
''' stand-in refuses every request: it hands out no key and confirms none.
''' </summary>
Public Class eTrakWebLicensing
    Private Const kRefused As String = "The licence server is not available; the registration could not be confirmed."

    Public Property LastMessage As String = ""

    Public Function ValidateRegistration(ByVal SiteID As String, ByVal SiteAddress As String, ByVal RegistrationKey As String, ByVal UserLevelKey As String) As Activation.eTrakWebResult
        LastMessage = kRefused
        Return Activation.eTrakWebResult.ServerUnavailable
    End Function

    Public Function GetRegistration(ByVal SiteID As String, ByVal SiteAddress As String, ByRef RegistrationKey As String, ByRef UserLevelKey As String) As Activation.eTrakWebResult
        LastMessage = kRefused
        Return Activation.eTrakWebResult.ServerUnavailable
    End Function
End Class
