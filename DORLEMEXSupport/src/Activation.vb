''' <summary>
''' Checks a site's registration with the licence server through eTrakWebLicensing. No key is
''' made or accepted here: whatever the server does not confirm stays unregistered.
''' </summary>
Public Class Activation
    Public Enum eTrakWebResult
        Registered = 1
        NotRegistered = 0
        ServerUnavailable = -1
    End Enum

    Public Property Message As String = ""

    ''' <summary>Test Key: asks the licence server whether the keys belong to the site.</summary>
    Public Function TestKey(ByVal Site As Config, ByVal RegistrationKey As String, ByVal UserLevelKey As String) As eTrakWebResult
        If RegistrationKey.Trim.Length = 0 Then
            Message = "No registration key entered."
            Return eTrakWebResult.NotRegistered
        End If
        Dim lic As New eTrakWebLicensing
        Dim r As eTrakWebResult = lic.ValidateRegistration(Site.SiteID, Site.WebPublicSiteAddress, RegistrationKey, UserLevelKey)
        Message = lic.LastMessage
        Return r
    End Function

    ''' <summary>Get Registration: asks the licence server for the site's keys.</summary>
    Public Function GetRegistration(ByVal Site As Config, ByRef RegistrationKey As String, ByRef UserLevelKey As String) As eTrakWebResult
        Dim lic As New eTrakWebLicensing
        Dim r As eTrakWebResult = lic.GetRegistration(Site.SiteID, Site.WebPublicSiteAddress, RegistrationKey, UserLevelKey)
        Message = lic.LastMessage
        Return r
    End Function
End Class
