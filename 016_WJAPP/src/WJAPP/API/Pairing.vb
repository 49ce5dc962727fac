' Handles the app pairing claim: a GET whose path ends in "claim" with a token query parameter
' checks the token, claims it through a stored procedure, and returns the linked user's API access
' token, public user token, encrypted keys and profile fields. processClaim is the entry point. It
' resets the response collections and cache headers, then calls getHandler and then buildResponse,
' so whatever getHandler appends goes out in that one response. POST, PUT and DELETE answer only
' 405.
Imports System.Web
Imports System.IO
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports WJAPP.Modules

Namespace WJAPP.API
    Public Class Pairing : Inherits APIBase

        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Sub processClaim()
            ' The inherited errors, success, failure and data collections are replaced before
            ' getHandler appends to them.
            errors = New ArrayList
            success = New ArrayList
            failure = New ArrayList
            data = New ASObject()
            ' The response carries access tokens, so it is marked no-cache, no-store and already
            ' expired (one year before now) to keep browsers and proxies from keeping a copy.
            response.Cache.SetCacheability(HttpCacheability.NoCache)
            response.Cache.SetNoStore()
            response.Cache.SetExpires(DateTime.UtcNow.AddYears(-1))

            getHandler()
            buildResponse()
        End Sub

        Public Overrides Sub getHandler()
            Dim parms As Array = u.OverrideBlank(path).Split("/")
            ' Only a path whose last segment is "claim", in any letter case, is served. For
            ' example, "pairing/Claim" passes, while "pairing/claim/" ends in an empty segment and
            ' gets 404.
            If parms(parms.Length - 1).ToString().ToLower() <> "claim" Then
                appendError("Unsupported pairing route.", "", 0, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Exit Sub
            End If

            Dim pairingToken As String = u.OverrideBlank(request.QueryString("token"))
            If pairingToken.Length = 0 Then
                appendError("The pairing token is required.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            Dim pairingUserKey As Long = 0
            Dim pairingCompanyKey As Long = 0
            Try
                ' A False return and a thrown exception give the same 401 text, so the response
                ' does not show which of the two happened.
                If Not u.parseAuth(pairingToken, pairingUserKey, pairingCompanyKey, False, "pairing") Then
                    appendError("The pairing link is invalid or has expired.", "", 0, StatusCodes.UNAUTHORIZED)
                    setupResponse(context, StatusCodes.UNAUTHORIZED, 0, "application/json")
                    Exit Sub
                End If
            Catch ex As Exception
                appendError("The pairing link is invalid or has expired.", "", 0, StatusCodes.UNAUTHORIZED)
                setupResponse(context, StatusCodes.UNAUTHORIZED, 0, "application/json")
                Exit Sub
            End Try

            ' Clears any parameters still held by the shared data helper before the claim's three
            ' parameters are added.
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", pairingUserKey, 0, 0)
            d.AddParameter("@CompanyKey", pairingCompanyKey, 0, 0)
            d.AddParameter("@AppPairingToken", pairingToken, 0, 0)
            Dim link As DataRow = d.ExecuteDataRow("sptUserPreferenceAppPairingTokenClaim")
            ' No row from the claim procedure means there was nothing to claim for this user,
            ' company and token, reported as a 401.
            If link Is Nothing Then
                appendError("The pairing link has already been used or replaced.", "", 0, StatusCodes.UNAUTHORIZED)
                setupResponse(context, StatusCodes.UNAUTHORIZED, 0, "application/json")
                Exit Sub
            End If

            ' Both tokens must be non-blank. A claimed link that lacks either one returns 403 with
            ' no data added.
            If u.OverrideBlank(link("APIAccessToken")).Length = 0 OrElse u.OverrideBlank(link("PublicUserToken")).Length = 0 Then
                appendError("API access is not configured for this company or user.", "", 0, StatusCodes.FORBIDDEN)
                setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                Exit Sub
            End If

            data.Add("apiAccessToken", u.OverrideBlank(link("APIAccessToken")))
            data.Add("userToken", u.OverrideBlank(link("PublicUserToken")))
            ' Keys leave the API encrypted, in the form that other handlers Decrypt when they read
            ' keys from requests.
            data.Add("userKey", APIBase.Encrypt(link("UserKey").ToString()))
            data.Add("companyKey", APIBase.Encrypt(link("CompanyKey").ToString()))
            data.Add("userID", u.OverrideBlank(link("UserID")))
            data.Add("firstName", u.OverrideBlank(link("FirstName")))
            data.Add("lastName", u.OverrideBlank(link("LastName")))
            data.Add("email", u.OverrideBlank(link("Email")))
            data.Add("companyName", u.OverrideBlank(link("CompanyName")))
            ' A null AfterNotificationKey is returned as null rather than passed to Encrypt.
            If Convert.IsDBNull(link("AfterNotificationKey")) Then
                data.Add("afterNotificationKey", Nothing)
            Else
                data.Add("afterNotificationKey", APIBase.Encrypt(link("AfterNotificationKey").ToString()))
            End If
        End Sub

        Public Overrides Sub postHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        Public Overrides Sub putHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        Public Overrides Sub deleteHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

    End Class
End Namespace
