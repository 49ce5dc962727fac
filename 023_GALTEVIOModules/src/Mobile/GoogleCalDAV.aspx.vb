Namespace Mobile
Public Class GoogleCalDAV
    Inherits GALTEVIO.Framework.MobilePage

    Protected authorizationSuccessful As Boolean = False
    Protected authorizationErrorMessage As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Step 0: Create a token object
        Dim tk As New GALTEVIO.Framework.Sync.GoogleCalendarToken

        Try

            'Step 1: Write the keys of the returning request into the log file. 
            tk.writeToLog("The returning request has the keys " + String.Join(",", Request.QueryString.AllKeys))

            'Step 1: Get the code and state from the returning request
            Dim code As String = u.OverrideBlank(Request("code"))
            Dim encryptedCallingUser As String = u.OverrideBlank(Request("state"))

            'Step 2: The state is encrypted as type String.  Let's decrypt the state and assign it to the calling user.
            Dim callingUser As String = u.Decrypt(encryptedCallingUser)

            'Step 3: Write to the log whether a code came back, and the user
            tk.writeToLog("The code is " + If(code = "", "missing", "present") + " and the state is " + callingUser.ToString)

            'Step 4: Process the response.  This function will both write and save the token.  This function will return 
            'a boolean on whether the response was successful.
            authorizationSuccessful = tk.processGoogleAuthResponse(code, callingUser)

            authorizationErrorMessage = tk.errorList(True)

        Catch ex As Exception
            tk.writeToLog("Authorization callback failed: " & ex.ToString)
            authorizationErrorMessage = tk.errorList(True)
            If String.IsNullOrEmpty(authorizationErrorMessage) Then authorizationErrorMessage = "An unexpected error occurred trying to get authorization"
            authorizationSuccessful = False
        End Try


    End Sub

End Class
End Namespace
