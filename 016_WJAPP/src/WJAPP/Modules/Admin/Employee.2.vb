' Saves an employee record and then its addresses in one remote call. updateEDI first copies the
' employee's GL company list and default calendar colour into the request parameters. It then runs
' the inherited updateData and exposes the saved UserKey as employeeKey. Only when that save
' raised no errors does it pass each supplied business, home or other address to the CM Address
' object, tagged with entity tUser and the employee key. Results of the address saves are not
' merged into the response, which carries the employee save alone.
Imports System.Web
Imports System.Web.Mail
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography
Imports GALTEVIO.Framework
Imports WJAPP.Modules.PR
Imports WJAPP.Modules.CM
Imports WJAPP.Modules.Admin

Namespace WJAPP.Modules.Admin
Partial Public Class Employee : Inherits GALTEVIO.Framework.RemoteObjectHandler : Implements GALTEVIO.Framework.IValidation

#Region " Update Data - Override from Parent "
    Function updateEDI(ByVal request As ASObject) As ASObject

        ' When initRequest rejects the request, the response already held is returned and nothing
        ' is saved.
        If Not initRequest(request, True, False) Then Return response
        Dim o As New WJAPP.Modules.CM.Address
        ' One request object, built from the current company and user keys, is reused for all
        ' three address saves, and its parameters are replaced before each call.
        Dim aRequest As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        If parms("employee").ContainsKey("glCompanies") Then
            request("parameters")("glCompanies") = parms("employee")("glCompanies")
        End If

        If parms("employee").ContainsKey("DefaultCalendarColor") Then
            Dim cal As New ASObject
            cal.Add("DefaultCalendarColor", parms("employee")("DefaultCalendarColor"))
            request("parameters")("calendar") = cal
        End If

        response = updateData(request)
        response.Add("employeeKey", response("data")("UserKey"))
        If (Not MyBase.errorsExist) Then

            If parms.ContainsKey("businessAddress") Then
                ' Copying the employee's AddressKey into the business address ties this save to
                ' that key; the home and other blocks do the same with their own keys.
                If parms("employee").ContainsKey("AddressKey") Then
                    parms("businessAddress")("AddressKey") = parms("employee")("AddressKey")
                End If
                aRequest("parameters") = parms("businessAddress")
                aRequest("parameters")("Entity") = "tUser"
                aRequest("parameters")("EntityKey") = response("employeeKey")
                o.updateData(aRequest)
            End If

            If parms.ContainsKey("homeAddress") Then
                If parms("employee").ContainsKey("HomeAddressKey") Then
                    parms("homeAddress")("AddressKey") = parms("employee")("HomeAddressKey")
                End If
                aRequest("parameters") = parms("homeAddress")
                aRequest("parameters")("Entity") = "tUser"
                aRequest("parameters")("EntityKey") = response("employeeKey")
                o.updateData(aRequest)
            End If

            If parms.ContainsKey("otherAddress") Then
                If parms("employee").ContainsKey("OtherAddressKey") Then
                    parms("otherAddress")("AddressKey") = parms("employee")("OtherAddressKey")
                End If
                aRequest("parameters") = parms("otherAddress")
                aRequest("parameters")("Entity") = "tUser"
                aRequest("parameters")("EntityKey") = response("employeeKey")
                o.updateData(aRequest)
            End If

        End If
        Return response

    End Function
#End Region

End Class
End Namespace
