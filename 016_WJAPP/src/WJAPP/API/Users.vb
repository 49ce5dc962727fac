' Answers GET requests for user records, returning one user found by id, encrypted key or email,
' or a list of active staff when the query string is empty. Only the first of id, key and email
' present in the query is used, and an empty value adds a numeric error code instead of a lookup.
' Lookups by id or email resolve to a numeric user key and then call the key-based userGet, so
' every single-user result is built the same way. Results replace the inherited data object, while
' failures go to errors or appendError.
Imports System
Imports System.Web
Imports System.Data
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.API
Public Class Users
    Inherits APIBase

    ''' <summary>
    ''' The base constructor runs first, so the path given here replaces whatever path it set.
    ''' </summary>
    Sub New(path As String)
        MyBase.New()
        'override base path
        Me.path = path
    End Sub

    Public Overrides Sub getHandler()
        Dim userid As String = String.Empty
        Dim key As Int64 = 0
        Dim email As String = ""
        Try

            ' If the query string has keys but none of id, key or email, neither data nor errors
            ' is changed.
            If request.QueryString.HasKeys() Then
                If Not request.QueryString("id") Is Nothing Then
                    If request.QueryString("id").Length > 0 Then
                        userid = request.QueryString("id").ToString
                        'by id
                        data = userGet(userid, GetByType.id)
                    Else
                        errors.Add("-1")
                    End If
                ElseIf Not request.QueryString("key") Is Nothing Then
                    If request.QueryString("key").Length > 0 Then
                        ' The key is expected in the same encrypted form as the UserKey values
                        ' this class returns, and the decrypted result is held as Int64 for the
                        ' key-based lookup.
                        key = Decrypt(request.QueryString("key"))
                        data = userGet(key)
                    Else
                        errors.Add("-2")
                    End If
                ElseIf Not request.QueryString("email") Is Nothing Then
                    If request.QueryString("email").Length > 0 Then
                        email = request.QueryString("email")
                        'by email
                        data = userGet(email, GetByType.email)
                    Else
                        errors.Add("-6")
                    End If
                End If
            Else
                Dim llookup As New GALTEVIO.Framework.CommonFunctions.Lookup

                ' The request carries the caller's company and user keys, and the two parameters
                ' limit the contact search to active staff.
                Dim lrq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                lrq.clearParams()
                lrq.addParam("searchMode", "staff")
                lrq.addParam("activeOnly", True)

                Dim hshResponse As ASObject = llookup.contact(lrq)
                Dim dt As DataTable = hshResponse("data")("table")
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim userList As ArrayList = New ArrayList()
                        For Each row As DataRow In dt.Rows
                            Dim user As ASObject, userBase As ASObject
                            user = New ASObject()
                            userBase = New ASObject()

                            ' A null UserKey becomes 0 before it is encrypted, so each entry has a
                            ' key string. UserID and UserName are trimmed.
                            user.Add("UserKey", Encrypt(u.OverrideNull(row("UserKey"), 0).ToString))
                            user.Add("UserID", u.OverrideNull(row("UserID").ToString.Trim))
                            user.Add("UserName", u.OverrideNull(row("UserName").ToString.Trim))
                            userList.Add(user)
                        Next
                        ' Storing the list as an array under "user" gives the same shape as a
                        ' single-user result, which is a one-element array under that name.
                        data.Add("user", userList.ToArray())

                    Else
                        'no data
                        errors.Add("-3")
                    End If
                Else
                    'no data
                    errors.Add("-4")
                End If

            End If

        Catch ltex As Exception
            ' Any exception in the lookups ends up here as a 500 error carrying the exception
            ' message.
            appendError("Unknown error: " & ltex.Message, "", 500, StatusCodes.None)
        Finally

        End Try
    End Sub

    Private Function userGet(value As String, Optional type As GetByType = GetByType.id) As ASObject
        Dim returnData As New ASObject()
        Dim lUserKey As Int64
        Try
            Select Case type
                Case GetByType.id
                    ' A key of zero or less from either branch counts as not found, adds -5 and
                    ' returns an empty object.
                    lUserKey = ag.validUserID(companyKey, value, 0)
                Case GetByType.email
                    Dim user As DataRow = ag.GetUserRowByEmail(companyKey, value)
                    lUserKey = user("UserKey")
            End Select
            If lUserKey > 0 Then
                returnData = userGet(lUserKey)
            Else
                'no data found
                errors.Add("-5")
            End If
        Catch ltex As Exception
            appendError("Unknown error: " & ltex.Message, "", 500, StatusCodes.None)
        Finally

        End Try
        Return returnData
    End Function

    ''' <summary>
    ''' When GetUserRow returns Nothing, or an exception is caught, this returns Nothing rather than
    ''' an empty object, and the caller stores that as data.
    ''' </summary>
    Private Function userGet(lUserKey As Int64) As ASObject
        Dim user As DataRow
        Dim data As ASObject = Nothing
        Dim userBase As ASObject = Nothing
        Dim userList As ArrayList = Nothing
        Try

            user = ag.GetUserRow(lUserKey)
            If Not user Is Nothing Then
                data = New ASObject()
                userBase = New ASObject()
                userList = New ArrayList()

                'step through users table columns and only add items
                'we want to return (some data needs to be encrypted)
                For Each col As DataColumn In user.Table.Columns
                    Select Case col.ToString
                        Case "UserKey"
                            'add encrypted value
                            data.Add(col.ToString, Encrypt(u.OverrideNull(user(col), 0)))
                        Case "UserID"
                            data.Add(col, u.OverrideNull(user(col)))
                        Case "FirstName"
                            data.Add(col, u.OverrideNull(user(col)))
                        Case "MiddleName"
                            data.Add(col, u.OverrideNull(user(col)))
                        Case "LastName"
                            data.Add(col, u.OverrideNull(user(col)))
                        Case Else
                    End Select
                Next
                userList.Add(data)
                ' The single user is wrapped in a one-element array under "user", matching the
                ' list response.
                userBase.Add("user", userList.ToArray())
            End If

        Catch ltex As Exception
            appendError("Unknown error: " & ltex.Message, "", 500, StatusCodes.None)
        End Try
        Return userBase
    End Function
    Public Overrides Sub postHandler()

    End Sub
    Public Overrides Sub putHandler()

    End Sub
    Public Overrides Sub deleteHandler()

    End Sub

End Class
End Namespace
