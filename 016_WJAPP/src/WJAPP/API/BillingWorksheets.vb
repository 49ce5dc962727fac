' Exposes a read-only GET for a single billing worksheet; POST, PUT and DELETE always answer 405.
' GET rejects any extra path segment and requires an encrypted billingWorksheetKey that decrypts
' to a positive Long. It then loads the tBilling row through APIEntityDetailService and maps the
' load status to 403, 404 or 500. When access is allowed, the built detail is written under data.
Imports WJAPP.API.APIEntityDetailResult
Imports WJAPP.API.APIEntityDetailService
Imports WJAPP.API.APIFieldSecuritySurface

Namespace WJAPP.API
    Public Class BillingWorksheets
        Inherits APIBase

        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub getHandler()
            ' Any text in the sub-route position marks an unsupported route, which is answered
            ' with 404 before the key is examined.
            If getSubRoute.Length > 0 Then
                appendError("Unsupported billing worksheet route.", "", 0, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND)
                Exit Sub
            End If

            Dim billingWorksheetKeyString As String = u.OverrideBlank(request.QueryString("billingWorksheetKey")).Trim
            If billingWorksheetKeyString.Length = 0 Then
                appendError("billingWorksheetKey is required.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            Dim billingKey As Long
            Try
                ' An exception from Decrypt, a failed parse and a non-positive value all end in
                ' the same 400; for example, a key that decrypts to "0" or "abc" is rejected.
                If Not Long.TryParse(Decrypt(billingWorksheetKeyString), billingKey) OrElse billingKey <= 0 Then
                    Throw New FormatException("Invalid billing worksheet key.")
                End If
            Catch ex As Exception
                appendError("billingWorksheetKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End Try

            Dim detail = (New APIEntityDetailService(companyKey, userKey)).Load("tBilling", billingKey, BillingWorksheetDetail)

            Select Case detail.Status
                Case APIEntityDetailStatus.AccessDenied
                    appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                    setupResponse(context, StatusCodes.FORBIDDEN)
                    Exit Sub
                Case APIEntityDetailStatus.NotFound
                    appendError("The billing worksheet was not found.", "", 0, StatusCodes.NOT_FOUND)
                    setupResponse(context, StatusCodes.NOT_FOUND)
                    Exit Sub
                Case APIEntityDetailStatus.Allowed
                    ' Continue below.
                Case Else
                    ' Any status not matched above is reported as a 500 rather than passed
                    ' through.
                    appendError("Billing worksheet detail is unavailable.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
                    setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR)
                    Exit Sub
            End Select

            data("billingWorksheet") = BuildApprovalEntityDetail(detail)
        End Sub

        Public Overrides Sub postHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED)
        End Sub

        Public Overrides Sub putHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED)
        End Sub

        Public Overrides Sub deleteHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED)
        End Sub

        Private Function getSubRoute() As String
            ' The fifth slash-separated segment is the sub-route: "p0/p1/p2/p3/Extra" gives
            ' "extra", while "p0/p1/p2/p3" has only four pieces and gives an empty string.
            Dim pathSegments = u.OverrideBlank(path).Split("/"c)
            If pathSegments.Length > 4 Then
                Return pathSegments(4).ToLowerInvariant
            End If
            Return String.Empty
        End Function
    End Class
End Namespace
