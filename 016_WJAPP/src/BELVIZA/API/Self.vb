' Returns the calling user's own employee details, and refuses every other verb through
' responseInvalid. GET reads the user row for the request's userKey, converts it to an ASObject
' and reshapes it into a fixed set of camelCase fields under "self".
Imports System.Web
Imports System.IO
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Framework.CommonObjects
Imports MELVOTRO.Modules
Imports WJAPP.Modules

Namespace WJAPP.API
    Public Class Self
        Inherits APIBase
        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public Overrides Sub getHandler()
            Dim req As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)

            Try

                Dim emp As ASObject
                ' The row is looked up by the caller's own userKey, so no key is read from the
                ' query string.
                Dim e As DataRow = ag.GetUserRow(userKey)

                emp = u.getASObjectFromDataRow(e)


                data.Add("self", generateEmployeeResponse(emp))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            End Try
        End Sub
        Public Overrides Sub postHandler()
            responseInvalid()
        End Sub
        Public Overrides Sub putHandler()
            responseInvalid()
        End Sub
        Public Overrides Sub deleteHandler()
            responseInvalid()
        End Sub

        Private Function generateEmployeeResponse(ByVal Employee As ASObject) As ASObject
            Dim payload As New ASObject

            ' The user key goes out encrypted as employeeKey. Phone1 is exposed as phone, and
            ' ServiceCode as defaultServiceCode.
            payload.Add("employeeKey", Me.Encrypt(Employee("UserKey")))
            payload.Add("firstName", u.OverrideBlank(Employee("FirstName")))
            payload.Add("lastName", u.OverrideBlank(Employee("LastName")))
            payload.Add("employeeFullName", u.OverrideBlank(Employee("EmployeeFullName")))
            payload.Add("title", u.OverrideBlank(Employee("Title")))
            payload.Add("phone", u.OverrideBlank(Employee("Phone1")))
            payload.Add("cell", u.OverrideBlank(Employee("Cell")))
            payload.Add("fax", u.OverrideBlank(Employee("Fax")))
            payload.Add("email", u.OverrideBlank(Employee("Email")))
            ' Active becomes text: "No" when the value after OverrideBlank equals 0, and "Yes" for
            ' any other value.
            payload.Add("active", If(u.OverrideBlank(Employee("Active"), 0, "") = 0, "No", "Yes"))
            payload.Add("systemID", u.OverrideBlank(Employee("SystemID")))
            payload.Add("defaultServiceCode", u.OverrideBlank(Employee("ServiceCode")))
            payload.Add("birthday", u.OverrideBlank(Employee("Birthday")))
            payload.Add("inOutStatus", u.OverrideBlank(Employee("InOutStatus")))

            Return payload

        End Function
    End Class
End Namespace
