' Looks up users over the API. GET returns one user found by id, by encrypted key or by email, or,
' when there is no query string, a list of active staff contacts. Lookups by id or email first
' resolve a numeric user key through ag and then reuse the key-based userGet, so every single-user
' response has the same shape with the key encrypted. Problems are recorded as short negative
' codes in the inherited errors collection. POST, PUT and DELETE are empty overrides.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WJAPP.Framework.Data
Imports WJAPP.Framework
Imports WJAPP.Framework.WebAppUtil
Imports System.Collections
Imports WJAPP.Constants

Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonFunctions
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.API
Public Class UsersX
    Inherits APIBase

    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Overrides Sub getHandler()
        Dim id As String = String.Empty
        Dim key As Int64 = 0
        Dim email As String = ""

        Dim user As ASObject = Nothing
        Dim child As ASObject = Nothing
        Dim rowData As ArrayList = Nothing
        Try
            ' Only the first present parameter is used, checked in the order id, key, email. A
            ' query naming none of them produces neither data nor an error.
            If request.QueryString.HasKeys() Then
                If Not request.QueryString("id") Is Nothing Then
                    If request.QueryString("id").Length > 0 Then
                        id = request.QueryString("id").ToString
                        ' data is replaced wholesale by userGet's result, which can be an empty
                        ' ASObject when lookup fails.
                        data = userGet(id, GetByType.id)
                    Else
                        errors.Add("-1")
                    End If
                ElseIf Not request.QueryString("key") Is Nothing Then
                    If request.QueryString("key").Length > 0 Then
                        key = Decrypt(request.QueryString("key"))
                        data = userGet(key)
                    Else
                        errors.Add("-2")
                    End If
                ElseIf Not request.QueryString("email") Is Nothing Then
                    If request.QueryString("email").Length > 0 Then
                        email = request.QueryString("email")
                        data = userGet(email, GetByType.email)
                    Else
                        errors.Add("-6")
                    End If
                End If
            Else
                ' With no query string at all, the handler lists active staff through the contact
                ' lookup instead of a single user.
                Dim ol As New GALTEVIO.Framework.CommonFunctions.Lookup
                Dim remoteObjReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                Dim results As ASObject

                remoteObjReq.clearParams()
                remoteObjReq.addParam("searchMode", "staff")
                remoteObjReq.addParam("activeOnly", True)
                results = ol.contact(remoteObjReq)
                ' A missing table records -4 and an empty one records -3.
                Dim tblHit As DataTable = results("data")("table")

                If Not tblHit Is Nothing Then
                    If tblHit.Rows.Count > 0 Then
                        rowData = New ArrayList
                        For Each row As DataRow In tblHit.Rows
                            user = New ASObject
                            child = New ASObject
                            ' A null key becomes 0 before encryption; null IDs and names pass
                            ' through OverrideNull after trimming.
                            user.Add("UserKey", Encrypt(u.OverrideNull(row("UserKey"), 0).ToString))
                            user.Add("UserID", u.OverrideNull(row("UserID").ToString.Trim))
                            user.Add("UserName", u.OverrideNull(row("UserName").ToString.Trim))
                            rowData.Add(user)
                        Next
                        data.Add("user", rowData.ToArray)
                    Else
                        errors.Add("-3")
                    End If
                Else
                    errors.Add("-4")
                End If
            End If
        Catch ex As Exception
            appendError("Unknown error: " + ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Resolves an ID or email to a user key, then delegates to the Int64 overload. A key of zero
    ''' or less records -5 and returns an empty ASObject.
    ''' </summary>
    Private Function userGet(ByVal value As String, Optional ByVal type As GetByType = GetByType.id) As ASObject
        Dim lUserKey As Int64
        Dim result As New ASObject

        Try
            Select Case type
                Case GetByType.id
                    lUserKey = ag.validUserID(companyKey, value)

                Case GetByType.email
                    Dim r1 As DataRow = ag.GetUserRowByEmail(companyKey, value)
                    ' If GetUserRowByEmail gives back no row, indexing it throws, and the Catch
                    ' reports that as an unknown error.
                    lUserKey = r1("UserKey")

            End Select

            If lUserKey > 0 Then
                result = userGet(lUserKey)
            Else
                errors.Add("-5")
            End If
        Catch ex As Exception
            appendError("Unknown error: " + ex.Message)
        Finally
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Copies only UserKey, UserID, FirstName, MiddleName and LastName, whatever the column order.
    ''' The user is wrapped in a one-element array under "user", the same key the staff list uses.
    ''' Returns Nothing when no row is found.
    ''' </summary>
    Private Function userGet(ByVal lUserKey As Int64) As ASObject
        Dim row As DataRow
        Dim result As ASObject = Nothing
        Dim user As ASObject = Nothing
        Dim rowData As ArrayList = Nothing
        Try
            row = ag.GetUserRow(lUserKey)
            If Not row Is Nothing Then
                user = New ASObject
                result = New ASObject
                rowData = New ArrayList
                For Each col As DataColumn In row.Table.Columns
                    Select Case col.ToString
                        Case "UserKey"
                            user.Add(col.ToString, Encrypt(u.OverrideNull(row(col), 0)))

                        Case "UserID"
                            user.Add(col, u.OverrideNull(row(col)))

                        Case "FirstName"
                            user.Add(col, u.OverrideNull(row(col)))

                        Case "MiddleName"
                            user.Add(col, u.OverrideNull(row(col)))

                        Case "LastName"
                            user.Add(col, u.OverrideNull(row(col)))

                    End Select
                Next
                rowData.Add(user)
                result.Add("user", rowData.ToArray)
            End If
        Catch ex As Exception
            appendError("Unknown error: " + ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' These verbs are accepted but do nothing, so the response carries no data and no errors from
    ''' this class.
    ''' </summary>
    Public Overrides Sub postHandler()
    End Sub

    Public Overrides Sub putHandler()
    End Sub

    Public Overrides Sub deleteHandler()
    End Sub
End Class
End Namespace
