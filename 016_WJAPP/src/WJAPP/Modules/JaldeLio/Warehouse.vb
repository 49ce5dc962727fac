' Serves remote calls from a Flex client, each taking and returning an ASObject. Every public
' function first calls Me.initRequest and stops early if it fails, then reads its arguments from
' parms, clears d's parameters before adding new ones, and puts results in data or in named tables
' via addTable before setResponse builds the reply. One function returns warehouse API totals;
' most of the others read, create, update or delete user records through stored procedures. User
' changes need the sys_admin right, though reading or updating your own record is also allowed.
' Failures are mostly reported as appendError codes -900 to -905 under "NJAdmin" rather than as
' exceptions.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Shared.DBUtility
Imports System.Xml.Serialization
Imports System.Web
Imports com.TheSilentGroup.Fluorine 'Required for Packaging objects for Flex 
Imports MELVOTRO.Shared.DBUtility

Namespace WJAPP.Modules.JaldeLio
    ''' <summary>
    ''' Methods here rely on instance members not declared in this class, such as Me.initRequest and
    ''' Me.userKey, so they come from the RemoteObjectHandler base.
    ''' </summary>
    Public Class Warehouse
        Inherits GALTEVIO.Framework.RemoteObjectHandler


        Public Function loadWarehouse(ByVal request As ASObject) As ASObject
            Dim searchOptions As ASObject

            ' If initRequest fails, the response it has already prepared is returned as it stands
            ' and no database work is done.
            If Me.initRequest(request) = False Then
                Return response
            End If

            searchOptions = CType(parms("searchOptions"), ASObject)

            d.RemoveParameters()
            ' sptApiWarehouseGetTotals must return at least nine result sets in the order read
            ' below. With fewer, Tables(n) throws, and nothing in this function catches it.
            Dim dsCounts As DataSet = d.ExecuteDataset("sptApiWarehouseGetTotals")

            ' Each result set is added under a fixed name, so the client reads the sets by name
            ' rather than by position. For example, the sixth set (index 5) arrives as "post".
            addTable(dsCounts.Tables(0), "counts")
            addTable(dsCounts.Tables(1), "all")
            addTable(dsCounts.Tables(2), "api")
            addTable(dsCounts.Tables(3), "import")
            addTable(dsCounts.Tables(4), "get")
            addTable(dsCounts.Tables(5), "post")
            addTable(dsCounts.Tables(6), "put")
            addTable(dsCounts.Tables(7), "delete")
            addTable(dsCounts.Tables(8), "company")

            Return Me.setResponse
        End Function

        Public Function getDetails(ByVal request As ASObject) As ASObject
            Dim searchOptions As ASObject

            If Me.initRequest(request) = False Then
                Return response
            End If

            searchOptions = CType(parms("data"), ASObject)

            d.RemoveParameters()

            d.AddParameter("Button", parms("button"))
            d.AddParameter("Server", searchOptions("Server"))


            Return Me.setResponse
        End Function

        Public Function getUser(ByVal request As ASObject) As ASObject
            Dim adminUserKey As Long

            If Me.initRequest(request) = False Then
                Return response
            End If

            ' Callers with sys_admin may read any user, and others only the user whose key equals
            ' their own Me.userKey. User 42 asking for key 42 passes; asking for key 43 gets error
            ' -900 and an access-denied response.
            adminUserKey = u.OverrideBlank(parms("adminUserKey"), 0)
            'check permission to view user data
            If Not (hasRight("sys_admin")) And Not (Me.userKey = adminUserKey) Then
                appendError("-900", "row", "", "NJAdmin")
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters()

            d.AddParameter("@UserKey", adminUserKey)

            ' The single table from sptUserGet goes to the client under "user".
            data("user") = d.ExecuteDataTable("sptUserGet")

            Return Me.setResponse
        End Function

        Public Function updateData(ByVal request As ASObject) As ASObject

            If Me.initRequest(request) = False Then
                Return response
            End If

            'check permission to update user data
            If Not (hasRight("sys_admin")) And Not (Me.userKey = u.OverrideBlank(parms("UserKey"), 0)) Then
                ' This is the same rule as in getUser, but the key compared is the UserKey being
                ' updated, so a non-admin can change only their own record.
                appendError("-900", "row", "", "NJAdmin")
                Return setResponseAccessDenied()
            End If

            ' Any exception while building the parameters or running the update is caught and
            ' reported as -902, so the client still gets a normal response.
            Try
                d.RemoveParameters()

                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parms("UserKey"))))
                d.AddParameter("@FirstName", u.DBValue(u.OverrideBlank(parms("FirstName"))))
                d.AddParameter("@LastName", u.DBValue(u.OverrideBlank(parms("LastName"))))
                d.AddParameter("@UserID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("UserID"))))
                d.AddParameter("@Password", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("Password"))))
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("Active"), 0))
                d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, u.OverrideBlank(parms("SecurityGroupKey"), 0))
                d.AddParameter("@Email", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("Email"))))
                ' The declared size of @Signature is the length of the incoming text, so it
                ' follows the value rather than a fixed width.
                d.AddParameter("@Signature", SqlDbType.Text, Len(u.OverrideNull(parms("Signature"))), u.DBValue(u.OverrideBlank(parms("Signature"))))
                d.AddParameter("@VMToAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("VMToAddress"))))
                d.AddParameter("@OverrideFromAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("OverrideFromAddress"))))
                d.AddParameter("@SkypeID", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("SkypeID"))))
                d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("Locked"), 0))
                d.AddParameter("@UserGroupKey", SqlDbType.Int, 16, u.DBValue(parms("UserGroupKey"), 0))
                d.ExecNonQuery("sptUserUpdate")

                ' Here a return value of zero counts as a failure (-901), as well as a negative
                ' one.
                If d.ReturnValue <= 0 Then
                    appendError("-901", "row", "", "NJAdmin")
                End If

            Catch ex As Exception
                appendError("-902", "row", "", "NJAdmin")
            End Try

            Return Me.setResponse
        End Function

        Public Function newUser(ByVal request As ASObject) As ASObject
            Dim qData As New ASObject

            If Me.initRequest(request) = False Then
                Return response
            End If

            If Not hasRight("sys_admin") Then
                appendError("-900", "row", "", "NJAdmin")
                Return setResponseAccessDenied()
            End If

            ' Nothing is read from the database here. The client gets a blank template under
            ' "newUser" with Active "1" and Locked "0", both as strings.
            qData("Active") = "1"
            qData("Locked") = "0"
            data("newUser") = qData

            Return Me.setResponse
        End Function

        Public Function saveNewUser(ByVal request As ASObject) As ASObject
            Dim userKey As Long = 0

            If Me.initRequest(request) = False Then
                Return response
            End If

            If Not hasRight("sys_admin") Then
                appendError("-900", "row", "", "NJAdmin")
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters()
            d.AddParameter("@FirstName", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(parms("FirstName"))))
            d.AddParameter("@LastName", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(parms("LastName"))))
            d.AddParameter("@UserID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("UserID"))))
            d.AddParameter("@Password", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms("Password"))))
            ' Unlike updateData, which passes 0, Active, SecurityGroupKey and Locked pass 1 as the
            ' fallback argument.
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("Active"), 1))
            d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, u.OverrideBlank(parms("SecurityGroupKey"), 1))
            d.AddParameter("@Email", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("Email"))))
            d.AddParameter("@Signature", SqlDbType.Text, Len(u.OverrideNull(parms("Signature"))), u.DBValue(u.OverrideBlank(parms("Signature"))))
            d.AddParameter("@VMToAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("VMToAddress"))))
            d.AddParameter("@OverrideFromAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("OverrideFromAddress"))))
            d.AddParameter("@SkypeID", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms("SkypeID"))))
            d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("Locked"), 1))
            ' @oIdentity is added as an output parameter so the key created by sptUserInsert can
            ' be read after the call.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            data("user") = d.ExecuteDataTable("sptUserInsert")
            ' Only a negative return value is an error here, so zero is accepted. There is no Try,
            ' so an exception from the insert reaches the caller instead of becoming an error
            ' code.
            If d.ReturnValue < 0 Then
                appendError("-903", "row", "", "NJAdmin")
            Else
                userKey = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0)
            End If

            Return Me.setResponse
        End Function


        Public Function deleteUser(ByVal request As ASObject) As ASObject
            Dim userId As Long

            If Me.initRequest(request) = False Then
                Return response
            End If

            If Not hasRight("sys_admin") Then
                appendError("-900", "row", "", "NJAdmin")
                Return setResponseAccessDenied()
            End If

            ' The key is converted with CLng before the Try block. A non-numeric userKey therefore
            ' throws to the caller instead of becoming -905.
            userId = CLng(parms("userKey"))

            Try
                d.RemoveParameters()

                d.AddParameter("@UserKey", userId)
                d.ExecNonQuery("sptUserDelete")

                ' A negative return value from sptUserDelete gives -904, and an exception during
                ' the delete gives -905.
                If d.ReturnValue < 0 Then
                    appendError("-904", "row", "", "NJAdmin")
                End If

            Catch ex As Exception
                appendError("-905", "row", "", "NJAdmin")
            End Try

            Return Me.setResponse
        End Function

    End Class
End Namespace
