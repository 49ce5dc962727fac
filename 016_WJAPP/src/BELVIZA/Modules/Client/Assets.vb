' Serves client-portal asset requests by loading the module's setup package and saving a user's
' asset favorites. Each entry point first runs the overridden initRequest and returns the
' inherited response unchanged when that fails.
Imports WJ = GALTEVIO.Framework
Imports WJAPP
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization

Namespace WJAPP.Modules.Client
    Public Class Assets
        Inherits WJ.RemoteObjectHandler

        ''' <summary>
        ''' The caller's validateClientLogin value is discarded, and True is always forwarded to the
        ''' base handler.
        ''' </summary>
        Public Overloads Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
            Return MyBase.initRequest(request, validateTicket, True)
        End Function

        Public Function loadModule(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            ' Package setup runs only when the request has not already reported the module as
            ' loaded.
            If Not loaded("loaded") Then
                packageSetup(data, , "clientPortal")
            End If

            setResponse()
            Return response
        End Function

        Public Function saveFavorite(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response

            Dim AssetFavoriteKey As Long = OverrideBlank(parms("AssetFavoriteKey"), 0, "CleanNumber")

            If Not checkAccess("client_assetedit") Then Return setResponseAccessDenied()

            ' Parameters are cleared first so that none left from an earlier call reach
            ' sptAssetFavoriteSave. A blank AssetFavoriteKey arrives here as 0.
            db.RemoveParameters()
            db.AddParameter("@AssetFavoriteKey", AssetFavoriteKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@Favorites", OverrideBlank(parms("Favorites")), 3000, -1)

            db.ExecuteASObject("sptAssetFavoriteSave")

            setResponse()
            Return response
        End Function

    End Class


End Namespace
