' Updates hourly rates on project staff assignments from grid edits and validates imported
' staff-rate rows. updateEDI checks the prjEditTeam right and passes the edited lines to updateDM,
' which calls updateProjectStaffRates for each line. The import pair checks field formats, stamps
' the importing user's key, and then requires rate, user and project.
Imports GALTEVIO.Framework
Imports WJAPP.Modules
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Public Class ProjectStaffRates : Inherits RemoteObjectHandler : Implements IValidation
    Dim s As New DBSession
#Region "Core"
    Sub New()
        _forAPI = False
    End Sub
    ''' <summary>
    ''' The verb is stored in upper case; an empty verb leaves _apiVerb as "".
    ''' </summary>
    Sub New(ByVal forAPI As Boolean, Optional ByVal verb As String = "")
        _forAPI = forAPI

        If verb.Length > 0 Then
            _apiVerb = verb.ToUpper
        End If
    End Sub
    Private _forAPI As Boolean = False
    Private _apiVerb As String = ""
#End Region

#Region " Grid Data"
    Public Function updateEDI(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("prjEditTeam") Then Return setResponseAccessDenied()
        ' The same function serves all three callbacks, so every kind of line becomes an
        ' AssignmentKey rate update.
        response("keyMap") = updateDM(parms("lines"), "lines", "AssignmentKey", AddressOf updateProjectStaffRates, AddressOf updateProjectStaffRates, AddressOf updateProjectStaffRates)
        Return setResponse()
    End Function

#End Region

    Private Function updateProjectStaffRates(ByVal dataItem As ASObject) As Long
        ' Storing into an Integer throws an overflow for keys above Int32.MaxValue; keys of 0 or
        ' below skip the update and are returned unchanged.
        Dim key As Integer = u.OverrideBlank(dataItem("AssignmentKey"), 0L, "")
        If key > 0 Then
            d.RemoveParameters()
            d.AddParameter("@AssignmentKey", key)
            d.AddParameter("@HourlyRate", u.OverrideBlank(dataItem("HourlyRate"), 0.0, ""))
            d.ExecNonQuery("sptAssignmentUpdate")
        End If

        Return key
    End Function

#Region "Data Import"
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        With validation

            ' The handler's company and user keys are copied from the validation, so later work
            ' runs as the importing user.
            companyKey = .companyKey
            userKey = .userKey
            .validLength("ProjectNumber", 100)

            .validNumber("HourlyRate")
            ' The row's UserKey is set to the importing user's key, which satisfies the UserKey
            ' requirement in validateData.
            .setEntityKey("UserKey", userKey, False)
            Return Not .rowErrorsExist
        End With
    End Function

    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("HourlyRate")
            .required("UserKey")
            .required("ProjectKey")
            Return Not .rowErrorsExist
        End With
    End Function
#End Region

End Class
End Namespace
