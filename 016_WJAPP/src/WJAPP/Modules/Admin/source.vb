' Serves remote requests that manage a company's list of sources: fetching one source, listing all
' of them, and saving edited lines, plus validation rules for imported source rows. Each public
' request method calls initRequest first and returns the early response if that fails, then checks
' the adminsetup_CM right before running a stored procedure. updateSources passes the "lines"
' collection to updateDM, with updateSourceLine and deleteSourceLine as the callbacks for each
' row.
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Imports GALTEVIO.API
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Admin
Public Class Source
  Inherits RemoteObjectHandler
  Implements IValidation

#Region "Public Methods"

#Region "RemoteScripting Methods"

  Public Function getData(ByVal request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return response

    If Not MyBase.checkAccess("", 0, "adminsetup_CM") Then
      Return setResponseAccessDenied()
    End If

    ' Parameters are cleared first so none left from an earlier procedure call are sent with this
    ' one.
    d.RemoveParameters()
    d.AddParameter("@SourceKey", u.OverrideBlank(parms("sourceKey")))
    Dim dt As DataTable = d.ExecuteDataTable("sptSourceGet")
    MyBase.addTable(dt)
    Return MyBase.setResponse()

  End Function

  Public Function loadSources(ByVal request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return response

    If Not MyBase.checkAccess("", 0, "adminsetup_CM") Then
      Return setResponseAccessDenied()
    End If

    packageSetup(data, "", "adminsetup_CM", , "adminSource")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    MyBase.addTable(d.ExecuteDataTable("sptSourceGetList"), "list")

    Return setResponse()
  End Function

  Public Function updateSources(ByVal request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return response

    If Not MyBase.hasRight("adminsetup_CM") Then
      Return setResponseAccessDenied()
    End If

    ' updateSourceLine is given for both update callbacks, so new and changed rows both go through
    ' sptSourceUpdate; the map updateDM returns is sent back to the client as keyMap.
    response("keyMap") = updateDM(parms("lines"), "lines", "SourceKey", New DataManager.UpdateMethodCall(AddressOf updateSourceLine), New DataManager.UpdateMethodCall(AddressOf updateSourceLine), New DataManager.DeleteMethodCall(AddressOf deleteSourceLine))

    Return setResponse()
  End Function

  Private Function updateSourceLine(ByVal item As ASObject) As Long
    d.RemoveParameters()
    d.AddParameter("@SourceKey", u.OverrideBlank(item("SourceKey")))
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@SourceName", u.DBValue(item("SourceName")))
    d.AddParameter("@Active", u.OverrideBlank(item("Active")))

    d.ExecNonQuery("sptSourceUpdate")

    Dim key As Long = d.ReturnValue
    ' A negative return value is an error code, recorded as a row error against the incoming
    ' SourceKey and returned without storing a key.
    If key < 0 Then
      appendError(key.ToString, "row", CType(item("SourceKey"), String), "adminSource")
      Return key
    End If

    ' On success the key is written to both data and response, so the caller sees the saved row's
    ' key.
    data("SourceKey") = key
    response("SourceKey") = key

    Return key
  End Function

  Private Sub deleteSourceLine(ByVal item As ASObject)

    d.RemoveParameters()
    d.AddParameter("@SourceKey", item("SourceKey"))

    d.ExecNonQuery("sptSourceDelete")

    ' A negative result is recorded as a row error for that SourceKey; nothing else is done.
    If d.ReturnValue < 0 Then
      appendError(d.ReturnValue.ToString, "row", CType(item("SourceKey"), String), "adminSource")
    End If

  End Sub

#End Region

#Region "Import Methods"

  Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
    Dim v As Validation = validation
    ' SourceName may be at most 200 characters, and Active must hold a boolean value.
    v.validLength("SourceName", 200)
    v.validBoolean("Active", False)
    Return Not v.rowErrorsExist
  End Function

  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
    Dim v As Validation = validation

    ' A row with no SourceName fails validation.
    v.required("SourceName")

    Return Not v.rowErrorsExist
  End Function

#End Region

#End Region

End Class
End Namespace
