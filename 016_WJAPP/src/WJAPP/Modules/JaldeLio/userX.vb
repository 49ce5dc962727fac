' Handles user management: listing and searching users, reading and saving a user record, giving a
' blank template, inserting new users and deleting users. Every method starts with initRequest,
' and most require the sys_admin right. getUser and updateData also let callers act on their own
' record by comparing the requested key with the session's userKey. Most access failures append
' error -900 before returning the access-denied response. Database outcomes are reported as
' numbered errors from -901 to -905, and the normal response is still returned.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.JaldeLio
    Public Class UserX
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Public Function loadUserList(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            'Check For User Right 
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            Dim searchOptions As ASObject = parms("searchOptions")
            ' When no section is chosen, the session's saved UserDashSection is loaded through
            ' packageSetup and used, falling back to 1 when it is blank.
            If OverrideBlank(searchOptions("Section")).Length = 0 Then
                'data init
                packageSetup(data, "UserDashSection,UserDashSectionText")
                searchOptions("Section") = OverrideBlank(data("init")("session")("UserDashSection"), 1)
            End If
            d.RemoveParameters()
            ' Only sections below 2 narrow the list by @SearchType. For example, section 0 or 1 is
            ' passed on, while section 2 calls the procedure with no parameters at all.
            If OverrideBlank(searchOptions("Section"), 1) < 2 Then
                d.AddParameter("@SearchType", OverrideBlank(searchOptions("Section"), 1))
            End If
            addTable(d.ExecuteDataTable("sptUserGetList"), "users")
            Return setResponse()

        End Function

        Public Function dashSearch(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            'Check For User Right 
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            d.RemoveParameters()
            d.AddParameter("@SearchText", DBValue(parms("searchText")))
            ' The comparison treats a blank section as 1, but the parameter itself is sent through
            ' DBValue from the raw value. A section of 2 or higher searches by text alone.
            If OverrideBlank(parms("Section"), 1) < 2 Then
                d.AddParameter("@SearchType", DBValue(parms("Section")))
            End If
            data("results") = d.ExecuteDataTable("sptUserSearch")


            Return setResponse()
        End Function
        Public Function getUser(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            'Check For User Right 
            Dim adminUserKey As Long = OverrideBlank(parms("adminUserKey"), 0)
            ' Not binds tighter than And, so access is refused only when the caller lacks
            ' sys_admin and also asks for a key other than their own.
            If Not hasRight("sys_admin") And Not userKey = adminUserKey Then
                appendError("-900", "row", , "NJAdmin")
                Return setResponseAccessDenied()
            End If
            d.RemoveParameters()
            d.AddParameter("@UserKey", adminUserKey)
            data("user") = d.ExecuteDataTable("sptUserGet")
            Return setResponse()
        End Function
        Public Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim isAdmin As Boolean = hasRight("sys_admin")
            ' Non-admins may update only their own record, using the same key comparison as
            ' getUser.
            If Not isAdmin And Not userKey = OverrideBlank(parms("UserKey"), 0) Then
                appendError("-900", "row", , "NJAdmin")
                Return setResponseAccessDenied()
            End If
            Try
                Dim userData As DataRow = Nothing
                ' For non-admins the stored row is read first, so Active, SecurityGroupKey and
                ' Locked come from the database rather than the request, and users cannot change
                ' those fields on themselves.
                If Not isAdmin Then
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", OverrideBlank(parms("UserKey"), 0))
                    userData = d.ExecuteDataRow("sptUserGet")
                End If
                d.RemoveParameters()
                d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(OverrideBlank(parms("UserKey"))))
                d.AddParameter("@FirstName", DBValue(OverrideBlank(parms("FirstName"))))
                d.AddParameter("@LastName", DBValue(OverrideBlank(parms("LastName"))))
                d.AddParameter("@UserID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(parms("UserID"))))
                d.AddParameter("@Password", SqlDbType.VarChar, 50, DBValue(OverrideBlank(parms("Password"))))
                ' If() evaluates only the chosen branch, so userData, which stays Nothing for
                ' admins, is read only on the non-admin path.
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideBlank(If(isAdmin, parms("Active"), userData("Active")), 0))
                d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, OverrideBlank(If(isAdmin, parms("SecurityGroupKey"), userData("SecurityGroupKey")), 0))
                d.AddParameter("@Email", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("Email"))))
                ' The Text parameter's size is taken from the length of the signature itself
                ' instead of a fixed width.
                d.AddParameter("@Signature", SqlDbType.Text, Len(OverrideNull(parms("Signature"))), DBValue(OverrideBlank(parms("Signature"))))
                d.AddParameter("@VMToAddress", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("VMToAddress"))))
                d.AddParameter("@OverrideFromAddress", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("OverrideFromAddress"))))
                d.AddParameter("@SkypeID", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("SkypeID"))))
                d.AddParameter("@Locked", SqlDbType.TinyInt, 16, OverrideBlank(If(isAdmin, parms("Locked"), userData("Locked")), 0))
                d.AddParameter("@UserGroupKey", SqlDbType.Int, 16, DBValue(parms("UserGroupKey"), 0))
                d.ExecNonQuery("sptUserUpdate")
                ' A return value of zero or below is treated as a failed save and reported as
                ' -901.
                If d.ReturnValue <= 0 Then
                    appendError("-901", "row", , "NJAdmin")
                End If
            Catch ex As Exception
                ' Any exception in the lookup or the update is reported as -902, and the response
                ' is still returned.
                appendError("-902", "row", , "NJAdmin")
            End Try
            Return setResponse()
        End Function
        Public Function newUser(request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            'Check For User Right 
            If Not hasRight("sys_admin") Then
                appendError("-900", "row", , "NJAdmin")
                Return setResponseAccessDenied()
            End If

            ' No database call is made; the client starts from this in-memory template.
            Dim user As New ASObject
            user("Active") = "1"
            user("Locked") = "0"
            data("newUser") = user

            Return setResponse()
        End Function

        Public Function saveNewUser(request As ASObject) As ASObject
            Dim newUserKey As Long = 0
            If Not initRequest(request) Then Return response
            If Not hasRight("sys_admin") Then
                appendError("-900", "row", , "NJAdmin")
                Return setResponseAccessDenied()
            End If
            d.RemoveParameters()
            d.AddParameter("@FirstName", DBValue(OverrideBlank(parms("FirstName"))))
            d.AddParameter("@LastName", DBValue(OverrideBlank(parms("LastName"))))
            d.AddParameter("@UserID", SqlDbType.VarChar, 50, DBValue(OverrideBlank(parms("UserID"))))
            d.AddParameter("@Password", SqlDbType.VarChar, 50, DBValue(OverrideBlank(parms("Password"))))
            ' Blank Active, SecurityGroupKey and Locked all default to 1 here, whereas the newUser
            ' template starts Locked at 0.
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideBlank(parms("Active"), 1))
            d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, OverrideBlank(parms("SecurityGroupKey"), 1))
            d.AddParameter("@Email", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("Email"))))
            d.AddParameter("@Signature", SqlDbType.Text, Len(OverrideNull(parms("Signature"))), DBValue(OverrideBlank(parms("Signature"))))
            d.AddParameter("@VMToAddress", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("VMToAddress"))))
            d.AddParameter("@OverrideFromAddress", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("OverrideFromAddress"))))
            d.AddParameter("@SkypeID", SqlDbType.VarChar, 300, DBValue(OverrideBlank(parms("SkypeID"))))
            d.AddParameter("@Locked", SqlDbType.TinyInt, 16, OverrideBlank(parms("Locked"), 1))
            ' The insert procedure's identity comes back through this output parameter, while the
            ' rows the procedure returns are sent back under user.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            data("user") = d.ExecuteDataTable("sptUserInsert")
            ' A negative return code reports -903; otherwise the identity is read, with 0 used
            ' when it comes back null.
            If d.ReturnValue < 0 Then
                Call appendError("-903", "row", "", "NJAdmin")
            Else
                newUserKey = OverrideNull(d.GetParameterValue("@oIdentity"), 0)
            End If
            Return setResponse()

        End Function
        Public Function deleteUser(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("sys_admin") Then
                appendError("-900", "row", , "NJAdmin")
                Return setResponseAccessDenied()
            End If
            ' This local userKey is the user to delete, and it hides the class-level userKey of
            ' the caller for the rest of the method.
            Dim userKey As Long = parms("userKey")
            Try
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)

                d.ExecNonQuery("sptUserDelete")
                ' A negative return code gives -904 and an exception gives -905; both still return
                ' the normal response.
                If d.ReturnValue < 0 Then
                    appendError("-904", "row", "", "NJAdmin")
                End If
            Catch ex As Exception
                appendError("-905", "row", "", "NJAdmin")
            End Try

            Return setResponse()
        End Function

    End Class
End Namespace
