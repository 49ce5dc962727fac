' Serves the project billing status list for one company. It can read one record or the whole
' list, save edited lines, delete lines, and move one entry to a new display order, each through a
' stored procedure on the inherited d helper. Every request method first calls initRequest, then
' builds parameters on d, runs a procedure and passes the resulting table or key map to
' setResponse. Saves go through updateDM, which is given the per-line update and delete routines.
' The IValidation pair checks imported rows for lengths and number and boolean formats, then for
' required fields.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace WJAPP.Modules.Admin
Public Class ProjectBillingCodesX
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    Function getData(ByVal request As ASObject) As ASObject
        ' If initRequest returns False, the method stops and returns response as it stands,
        ' without touching the database.
        If Not initRequest(request, True) Then Return response

        ' d is shared by every method, so the parameters left from any earlier procedure call are
        ' cleared before this set is built.
        d.RemoveParameters()
        ' The key is read from the request field ProjectBillingKey, the same name the line update
        ' writes the saved key under; a blank value is sent as 0.
        d.AddParameter("@ProjectBillingStatusKey", OverrideBlank(parms.Item("ProjectBillingKey"), 0))
        d.AddParameter("@ProjectBillingStatusID", OverrideBlank(parms.Item("ProjectBillingStatusID")))
        d.AddParameter("@CompanyKey", companyKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptProjectBillingStatusGet")
        addTable(dt, "table")

        Return setResponse()
    End Function
    Function loadProjectBillingStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' A fixed -1 is sent as the key here, whereas getData sends the caller's key or 0.
        d.AddParameter("@ProjectBillingStatusKey", -1)
        addTable(d.ExecuteDataTable("sptProjectBillingStatusGetList"), "list")
        Return setResponse()
    End Function

    Function updateProjectBillingStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim uProjectBillingStatus As New DataManager(parms.Item("lines"))
        ' The same line routine fills both handler slots, so both go through one code path; the
        ' key map that updateDM returns is sent back to the client under keyMap.
        response.Item("keyMap") = updateDM(uProjectBillingStatus, "lines", "ProjectBillingStatusKey", AddressOf updateProjectBillingStatusLine, AddressOf updateProjectBillingStatusLine, AddressOf deleteProjectBillingStatusLine, True)

        Return setResponse()
    End Function
    Private Function updateProjectBillingStatusLine(ByVal item As ASObject) As Long
        Dim ProjectBillingStatusKey As Long = OverrideBlank(item.Item("ProjectBillingStatusKey"), 0)
        d.RemoveParameters()

        d.AddParameter("@ProjectBillingStatusKey", ProjectBillingStatusKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectBillingStatusID", DBValue(item.Item("ProjectBillingStatusID")))
        d.AddParameter("@ProjectBillingStatus", DBValue(item.Item("ProjectBillingStatus")))
        d.AddParameter("@DisplayOrder", OverrideBlank(item.Item("DisplayOrder"), 0))
        d.AddParameter("@Active", OverrideBlank(item.Item("Active"), 0))
        d.AddParameter("@IsDefault", OverrideBlank(item.Item("IsDefault"), 0))
        d.ExecNonQuery("sptProjectBillingStatusUpdate")

        ' A negative return is reported as error -1 with the incoming key, and that incoming key
        ' is also what gets returned. Otherwise the procedure's value becomes the key: a blank key
        ' sent as 0 that comes back as 57 returns 57.
        If d.ReturnValue < 0 Then
            appendError("-1", "row", OverrideBlank(item.Item("ProjectBillingStatusKey"), 0))
        Else
            ProjectBillingStatusKey = d.ReturnValue
        End If

        response.Item("ProjectBillingKey") = ProjectBillingStatusKey
        data.Item("ProjectBillingKey") = ProjectBillingStatusKey
        Return ProjectBillingStatusKey
    End Function

    Public Sub deleteProjectBillingStatusLine(ByVal item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@ProjectBillingStatusKey", item.Item("ProjectBillingStatusKey"))
        d.ExecNonQuery("sptProjectBillingStatusDelete")

        If d.ReturnValue < 0 Then
            appendError("-2", "row", OverrideBlank(item.Item("ProjectBillingStatusKey"), 0))
        End If
    End Sub

    Function updateProjectBillingStatusOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response


        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@InsertedKey", parms.Item("dragKey"))
        d.AddParameter("@InsertedDisplayOrder", parms.Item("displayOrder"))
        ' dragKey and displayOrder are passed without defaults, and the procedure's table is
        ' returned under list, the same name loadProjectBillingStatus uses.
        addTable(d.ExecuteDataTable("sptProjectBillingStatusUpdateDisplayOrder"), "list")

        Return setResponse()
    End Function

    Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation
            .validLength("ProjectBillingStatusID", 30)
            .validLength("ProjectBillingStatus", 200)
            .validNumber("DisplayOrder", 0, False)
            .validBoolean("Active", True)

            Return Not .rowErrorsExist()
        End With
    End Function

    Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("ProjectBillingStatusID")
            .required("ProjectBillingStatus")
            .required("DisplayOrder")

            Return Not .rowErrorsExist()
        End With
    End Function

End Class
End Namespace
