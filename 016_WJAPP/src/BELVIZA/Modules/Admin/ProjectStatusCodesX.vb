' Maintains the project status codes for one company. It offers list and single-record reads,
' batch saves of edited lines through updateDM, per-line deletes and drag reordering, each done by
' one stored procedure on the shared d helper. Line saves carry many flags, each defaulted when
' blank, and write the resulting key into both response and data. The IValidation pair checks
' imported rows, tolerates missing optional flag columns, and turns any exception into a row
' error.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace WJAPP.Modules.Admin
Public Class ProjectStatusCodesX
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    Function loadProjectStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        ' d is shared by every method, so its parameters from any earlier call are cleared before
        ' this set is built.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        addTable(d.ExecuteDataTable("sptProjectStatusGetList"), "list")

        Return setResponse()
    End Function

    Function updateProjectStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim uProjectStatus As New DataManager(parms.Item("lines"))
        ' The line routine fills both handler slots, and the trailing True is passed here as in
        ' the billing and priority handlers, while RequestRejectReasonX leaves it out.
        response.Item("keyMap") = updateDM(uProjectStatus, "lines", "ProjectStatusKey", AddressOf updateProjectStatusLine, AddressOf updateProjectStatusLine, AddressOf deleteProjectStatusLine, True)

        Return setResponse()

    End Function
    Private Function updateProjectStatusLine(ByVal item As ASObject) As Long
        Dim ProjectStatusKey As Long = OverrideBlank(item.Item("ProjectStatusKey"), 0)
        d.RemoveParameters()

        d.AddParameter("@ProjectStatusKey", ProjectStatusKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectStatusID", DBValue(item.Item("ProjectStatusID")))
        d.AddParameter("@ProjectStatus", DBValue(item.Item("ProjectStatus")))
        d.AddParameter("@DisplayOrder", OverrideBlank(item.Item("DisplayOrder"), 0))
        ' StatusCategory defaults to 1 when blank, unlike the flag fields below, which default to
        ' 0.
        d.AddParameter("@StatusCategory", OverrideBlank(item.Item("StatusCategory"), 1))
        d.AddParameter("@IsActive", OverrideBlank(item.Item("IsActive"), 0))
        d.AddParameter("@Active", OverrideBlank(item.Item("Active"), 0))
        d.AddParameter("@TimeActive", OverrideBlank(item.Item("TimeActive"), 0))
        d.AddParameter("@ExpenseActive", OverrideBlank(item.Item("ExpenseActive"), 0))
        d.AddParameter("@Locked", OverrideBlank(item.Item("Locked"), 0))
        d.AddParameter("@OnHold", OverrideBlank(item.Item("OnHold"), 0))
        d.AddParameter("@IncludeInForecast", OverrideBlank(item.Item("IncludeInForecast"), 0))
        d.AddParameter("@IsDefault", OverrideBlank(item.Item("IsDefault"), 0))
        d.ExecNonQuery("sptProjectStatusUpdate")

        ' On a negative return, the error is tagged with adminProjectStatusCodes and the incoming
        ' key is kept and returned. Otherwise the returned value replaces it; for example, a line
        ' sent with key 0 that comes back as 12 returns 12.
        If d.ReturnValue < 0 Then
            appendError("-1", "row", OverrideBlank(item.Item("ProjectStatusKey"), 0), "adminProjectStatusCodes")
        Else
            ProjectStatusKey = d.ReturnValue
        End If

        response.Item("ProjectStatusKey") = ProjectStatusKey
        data.Item("ProjectStatusKey") = ProjectStatusKey
        Return ProjectStatusKey
    End Function

    Public Sub deleteProjectStatusLine(ByVal item As ASObject)
        d.RemoveParameters()

        d.AddParameter("@ProjectStatusKey", item.Item("ProjectStatusKey"))
        d.ExecNonQuery("sptProjectStatusDelete")

        ' Deletes report the fixed code -2 rather than the procedure's own negative value.
        If d.ReturnValue < 0 Then
            appendError("-2", "row", OverrideBlank(item.Item("ProjectStatusKey"), 0), "adminProjectStatusCodes")
        End If
    End Sub
    Function updateProjectStatusOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response


        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@InsertedKey", parms.Item("dragKey"))
        d.AddParameter("@InsertedDisplayOrder", parms.Item("displayOrder"))
        addTable(d.ExecuteDataTable("sptProjectStatusUpdateDisplayOrder"), "list")

        Return setResponse()
    End Function
    Function getProjectStatusCodesData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@ProjectStatusKey", OverrideBlank(parms.Item("ProjectStatusKey"), 0))
        ' The lookup takes both a key and an ID; a blank key becomes 0, while the ID goes through
        ' OverrideBlank with no default given.
        d.AddParameter("@ProjectStatusID", OverrideBlank(parms.Item("ProjectStatusID")))
        d.AddParameter("@CompanyKey", companyKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptProjectStatusGet")
        addTable(dt, "table")

        Return setResponse()
    End Function
    Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim common As New GALTEVIO.Framework.Functions

        Try
            With validation

                .validLength("ProjectStatusID", 30)
                .validLength("ProjectStatus", 200)
                .validNumber("DisplayOrder", 0, False)
                ' These flag columns are checked only when the import file contains them, so files
                ' without them still pass; IncludeInForecast below is checked regardless.
                If .columnExists("TimeActive") Then
                    .validBoolean("TimeActive", False)
                End If
                If .columnExists("ExpenseActive") Then
                    .validBoolean("ExpenseActive", False)
                End If
                If .columnExists("IsActive") Then
                    .validBoolean("IsActive", False)
                End If
                If .columnExists("Active") Then
                    .validBoolean("Active", False)
                End If
                If .columnExists("Locked") Then
                    .validBoolean("Locked", False)
                End If
                If .columnExists("OnHold") Then
                    .validBoolean("OnHold", False)
                End If

                .validBoolean("IncludeInForecast", False)
                Return Not .rowErrorsExist()
            End With
        Catch ex As Exception
            appendError("Validate Project Status: " & ex.Message)
            validation.addRowError(ex.Message)
            Return False
        End Try
    End Function


    Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        Dim common As New GALTEVIO.Framework.Functions

        Try
            With validation
                Dim s As DBSession = .s
                .required("ProjectStatusID")
                .required("ProjectStatus")
                .required("DisplayOrder")
                Return Not .rowErrorsExist()
            End With
        Catch ex As Exception
            ' Handled as in prepImport: the exception text becomes both a response error and a row
            ' error, and False is returned.
            appendError("Validate Project Status: " & ex.Message)
            validation.addRowError(ex.Message)
            Return False
        End Try
    End Function
End Class
End Namespace
