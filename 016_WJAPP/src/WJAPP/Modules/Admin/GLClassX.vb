' Answers remote requests for class records of the caller's company: fetching one by key, listing
' all, saving edited lines, deleting lines, and the two IValidation steps used on import. Each
' request method calls initRequest and then an access check before setting any parameters, and
' returns early when either fails. updateClass hands the incoming "lines" to updateDM, which calls
' back into updateClassLine or deleteClassLine for each line and yields a key map. prepImport
' checks field lengths and resolves entity keys before validateData checks required fields.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Admin
Public Class GLClassX : Inherits RemoteObjectHandler : Implements IValidation

  Function getData(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    ' The check names the tClass row being requested, unlike loadClasses, which passes no table
    ' and key 0.
    If Not checkAccess("tClass", parms("ClassKey"), "adminsetup_GLSettings") Then Return setResponseAccessDenied()

      dm.RemoveParameters()
      dm.AddParameter("@ClassKey", OverrideBlank(parms("ClassKey"), 0L))
      Dim dt As DataTable = dm.ExecuteDataTable("sptClassGet")

      addTable(dt)
      Return setResponse()
  End Function

  Function loadClasses(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("", 0, "adminsetup_GLSettings") Then Return setResponseAccessDenied()
      ' packageSetup runs only when loaded("loaded") is false.
      If Not loaded("loaded") Then packageSetup(data, "", "adminsetup_GLSettings", "UseBillingTitles")

      dm.RemoveParameters()
      dm.AddParameter("@CompanyKey", companyKey)
      Dim dt As DataTable = dm.ExecuteDataTable("sptClassGetList")

      addTable(dt, "list")
      Return setResponse()
  End Function

  Function updateClass(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_GLSettings") Then Return setResponseAccessDenied()
      ' The same updateClassLine callback fills both update slots, so new and existing lines send
      ' identical parameters; a blank ClassKey is overridden to 0.
      response("keyMap") = updateDM(parms("lines"), "lines", _
      "ClassKey", New DataManager.UpdateMethodCall(AddressOf updateClassLine), New DataManager.UpdateMethodCall(AddressOf updateClassLine), New DataManager.DeleteMethodCall(AddressOf deleteClassLine))
      Return setResponse()
  End Function

  Private Function updateClassLine(ByVal item As ASObject) As Long
    dm.RemoveParameters()
    dm.AddParameter("@ClassKey", OverrideBlank(item("ClassKey"), 0L))
    dm.AddParameter("@CompanyKey", companyKey)
    dm.AddParameter("@ClassID", item("ClassID"))
    dm.AddParameter("@ClassName", item("ClassName"))
    dm.AddParameter("@Description", DBValue(item("Description")))
    dm.AddParameter("@Active", OverrideBlank(item("Active"), 0L))
    dm.AddParameter("@OfficeKey", DBValue(OverrideBlank(item("OfficeKey"), 0L), 0L))
    dm.AddParameter("@DepartmentKey", DBValue(OverrideBlank(item("DepartmentKey"), 0L), 0L))
    dm.ExecNonQuery("sptClassUpdate")

    ' A negative return is recorded as a row error whose text is the number itself, yet it is
    ' still written to response, data and the return value, so updateDM receives the negative key
    ' too.
    If dm.ReturnValue < 0 Then appendError(CStr(dm.ReturnValue), "row", item("ClassKey"), "adminClass")
    response("ClassKey") = dm.ReturnValue
    data("ClassKey") = dm.ReturnValue

    Return dm.ReturnValue
  End Function

  Private Sub deleteClassLine(ByVal item As ASObject)
    dm.RemoveParameters()
    dm.AddParameter("@ClassKey", item("ClassKey"))
    dm.ExecNonQuery("sptClassDelete")
    If dm.ReturnValue < 0 Then appendError(CStr(dm.ReturnValue), "row", item("ClassKey"), "adminClass")
  End Sub

  Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
    Dim functions As New Functions
    With validation
      .validLength("ClassID", 50)
      .validLength("ClassName", 200)
      .validLength("Description", 1000)
      ' Department and office values from the import row are resolved against the validation's
      ' company, and the results are stored as entity keys.
      .setEntityKey("DepartmentKey", functions.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))
      .setEntityKey("OfficeKey", functions.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
      .validBoolean("Active")
    End With
    Return Not validation.rowErrorsExist
  End Function

  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
    With validation
      .required("ClassID")
      .required("ClassName")
    End With
    Return Not validation.rowErrorsExist
  End Function


End Class
End Namespace
