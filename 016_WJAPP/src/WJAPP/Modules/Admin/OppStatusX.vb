' Serves the opportunity status setup screen, whose records are stored as lead statuses. Its calls
' fetch one status for a popup form, load the company's status list, save a batch of rows, and
' move one status to a new display position. Every public call runs initRequest with the same
' arguments and then checks "adminsetup_CM" access or right before touching db. Row saves and
' deletes go through updateDM callbacks, and prepImport fills in defaults for a blank key and
' display order before validateData enforces the required name.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.frmLeadStage
Imports MELVOTRO.RT


Namespace WJAPP.Modules.Admin
Public Class OppStatusX
    Inherits RemoteObjectHandler
    Implements IValidation

#Region " Opportunity Status "

    ''' <summary>
    ''' returns status details by key for use as a popup web form
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject

        ' check session data first
        If Not MyBase.initRequest(request, True, False) Then

            ' check security setting ( use a blank dealKey and it will use the default right set for this packageID )
        ElseIf Not MyBase.checkAccess("", 0, "adminsetup_CM", True) Then
            Return MyBase.setResponseAccessDenied()

        Else

            db.RemoveParameters()
            ' The client sends "opportunityStatusKey", while the procedure expects @LeadStatusKey;
            ' 0 is the fallback given to OverrideBlank.
            db.AddParameter("@LeadStatusKey", OverrideBlank(parms("opportunityStatusKey"), 0))

            Dim pTable As DataTable = db.ExecuteDataTable("sptLeadStatusGet")
            MyBase.addTable(pTable)

            Return MyBase.setResponse()
        End If

        ' Reached only when initRequest fails, since the other branches return.
        Return response

    End Function

    Public Function loadOppStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
        ElseIf Not checkAccess("", 0, "adminsetup_CM", True) Then
            Return setResponseAccessDenied()
        Else
            ' Prepares the "oppStatusSetup" screen of the package before the list is fetched.
            packageSetup(data, , "adminsetup_CM", , "oppStatusSetup")
            db.RemoveParameters()
            ' The list comes from the general spInitLoad procedure, selected by the table name
            ' "tLeadStatus", with a null @CheckTime and the current user's key.
            db.AddParameter("@List", "tLeadStatus")
            db.AddParameter("@CheckTime", DBNull.Value)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)

            Dim list As DataTable = db.ExecuteDataTable("spInitLoad")
            addTable(list, "list")
            Return setResponse()
        End If
        Return response
    End Function

    Public Function updateOppStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
        ElseIf Not hasRight("adminsetup_CM", True) Then
            Return setResponseAccessDenied()
        Else
            ' Both new and changed rows go to updateOppStatusLine, keyed on LeadStatusKey; the
            ' delete callback is a Sub, so it returns nothing to updateDM.
            response("keyMap") = updateDM(parms("lines"), "lines", "LeadStatusKey", New UpdateMethodCall(AddressOf updateOppStatusLine), New UpdateMethodCall(AddressOf updateOppStatusLine), New DeleteMethodCall(AddressOf deleteOppStatusLine))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Has no Try block, so a database exception escapes to updateDM; it returns the procedure's
    ''' return value unchanged, including -1.
    ''' </summary>
    Private Function updateOppStatusLine(ByVal item As ASObject) As Long
        db.RemoveParameters()

        ' Uses DBValue with 0 as its second argument, where the media screens use OverrideBlank
        ' for their keys.
        db.AddParameter("@LeadStatusKey", DBValue(item("LeadStatusKey"), 0))
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@LeadStatusName", DBValue(item("LeadStatusName")))
        db.AddParameter("@DisplayOrder", DBValue(item("DisplayOrder")))
        db.AddParameter("@Active", OverrideBlank(item("Active"), 0))
        db.ExecNonQuery("sptLeadStatusUpdate")
        ' The same return value is written to response twice, as "LeadStatusKey" here and as
        ' "OpportunityStatusKey" below, so a client may read either name.
        response("LeadStatusKey") = db.ReturnValue

        Select Case db.ReturnValue
            Case -1
                ' The error text is the return value as a string, tied to the row's key and tagged
                ' "adminOppStatus".
                appendError(db.ReturnValue.ToString, "row", item("LeadStatusKey"), "adminOppStatus")
            Case Else
        End Select

        response("OpportunityStatusKey") = db.ReturnValue

        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Deletes by the row's key exactly as received; a negative return is recorded as a row error
    ''' tagged "adminLeadStatus".
    ''' </summary>
    Private Sub deleteOppStatusLine(ByVal item As ASObject)
        db.RemoveParameters()

        db.AddParameter("@LeadStatusKey", item("LeadStatusKey"))
        db.ExecNonQuery("sptLeadStatusDelete")
        If db.ReturnValue < 0 Then appendError((db.ReturnValue - 1).ToString, "row", item("LeadStatusKey"), "adminLeadStatus")
    End Sub

    ''' <summary>
    ''' Moves the dragged status to the requested position in one procedure call and returns the
    ''' table that the procedure produces as "list", so the client can redraw the order without
    ''' reloading.
    ''' </summary>
    Public Function updateOppStatusDisplayOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
        ElseIf Not hasRight("adminsetup_CM", True) Then
            Return setResponseAccessDenied()
        Else
            db.RemoveParameters()

            db.AddParameter("@CompanyKey", companyKey)
            ' dragKey and displayOrder go to the procedure as received, with no blank handling.
            db.AddParameter("@InsertedLeadStatusKey", parms("dragKey"))
            db.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))

            Dim list As DataTable = db.ExecuteDataTable("sptLeadStatusDisplayOrderUpdate")

            MyBase.addTable(list, "list")

            Return setResponse()
        End If
        Return response
    End Function

#End Region

    ''' <summary>
    ''' Import preparation: it caps LeadStatusName at 200 characters and fills in defaults so that
    ''' blank cells reach the save as numbers.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation
            .validLength("LeadStatusName", 200)

            ' Example: an import row with an empty LeadStatusKey gets -1, and an empty
            ' DisplayOrder gets 0.
            If .getFieldValue("LeadStatusKey") Is Nothing Or .getFieldValue("LeadStatusKey") = "" Then
                .setFieldValue("LeadStatusKey", -1)
            End If

            If .getFieldValue("DisplayOrder") Is Nothing Or .getFieldValue("DisplayOrder") = "" Then
                .setFieldValue("DisplayOrder", 0)
            End If

            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' LeadStatusName is the only required field; the result also counts any errors raised in
    ''' prepImport.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("LeadStatusName")

            Return Not .rowErrorsExist
        End With

    End Function

End Class
End Namespace
