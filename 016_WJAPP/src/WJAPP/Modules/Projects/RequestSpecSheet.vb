' Remote handler for spec sheets attached to project requests. It loads one sheet with its custom
' fields, and checks that a batch of sheets shares one field set before building a custom-field
' form for them. It also applies selected custom-field changes to every sheet in a batch, and
' forwards a single sheet save to Specs.updateSpec. Each request method first calls initRequest
' and returns the prepared response at once when that fails. Before each stored procedure call,
' RemoveParameters(False) clears the earlier parameters. The IValidation pair supports import by
' resolving field set and request keys and then requiring RequestKey and FSID.
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.serialization
Imports GALTEVIO.Framework
Namespace WJAPP.Modules.Projects
Public Class RequestSpecSheet
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Looks up the sheet's field set so that its FieldSetName can be the fallback for a blank
    ''' Subject. It then builds a new request for companyKey and userKey, and the response comes
    ''' from Specs.updateSpec.
    ''' </summary>
    Public Function updateEDI(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim specSheet As ASObject = DirectCast(parms.Item("specSheet"), ASObject)
        Dim specFieldSetKey As Long = specSheet.Item("FieldSetKey")
        Dim requestKey As Long = specSheet.Item("RequestKey")

        Dim fieldSet As New ASObject
        d.RemoveParameters(False)
        d.AddParameter("@FieldSetKey", specFieldSetKey, 0, 0)
        Dim row As DataRow = d.ExecuteDataRow("spCF_tFieldSetGet")
        fieldSet = u.getASObjectFromDataRow(row, False)

        Dim cfReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        cfReq.clearParams()
        cfReq.addParam("CF", specSheet.Item("CF"))
        cfReq.addParam("Description", u.OverrideNull(specSheet.Item("Description"), String.Empty))
        ' The EntityKey and Entity pair ties the saved spec sheet to this project request.
        cfReq.addParam("EntityKey", u.OverrideBlank(requestKey, 0L, ""))
        cfReq.addParam("Entity", "ProjectRequest")
        cfReq.addParam("Subject", u.OverrideBlank(specSheet.Item("Subject"), fieldSet.Item("FieldSetName")))
        cfReq.addParam("SpecSheetKey", u.OverrideBlank(specSheet.Item("SpecSheetKey"), 0L, ""))
        ' FieldSetKey comes from the fetched field set row, not directly from the incoming sheet.
        cfReq.addParam("FieldSetKey", u.OverrideBlank(fieldSet.Item("FieldSetKey"), 0L, ""))

        Dim specoperations As New WJAPP.Modules.Projects.Specs
        Return specoperations.updateSpec(cfReq)
    End Function

#Region "IValidation"
#Region "Import"

    ''' <summary>
    ''' A FieldSetKey column is used as is, and only without one is FSID resolved through
    ''' validFieldSetID. EntityKey and RequestKey are handled the same way. Both keys are written
    ''' back with setEntityKey. The row passes only if no row errors were recorded, including any
    ''' from the Subject length check against 100.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim func As New GALTEVIO.Framework.Functions

        Dim requestKey As Long = 0
        Dim fieldSetKey As Long = 0
        With validation
            If .columnExists("FieldSetKey") Then
                fieldSetKey = .getFieldValue("FieldSetKey")
            Else
                fieldSetKey = func.validFieldSetID(.companyKey, .getFieldValue("FSID"), -1L)
            End If
            .setEntityKey("FieldSetKey", fieldSetKey, False, "Spec Sheet ID Prefix")
            If .columnExists("EntityKey") Then
                requestKey = .getFieldValue("EntityKey")
            Else
                requestKey = func.ValidProjectRequestID(.companyKey, .getFieldValue("RequestKey"), -1L)
            End If
            .validLength("Subject", 100)
            .setEntityKey("RequestKey", requestKey, False, "")
            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' The row passes only if no row errors exist after RequestKey and FSID are checked with
    ''' required.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("RequestKey")
            .required("FSID")
            Return Not .rowErrorsExist
        End With
    End Function

#End Region
#End Region

    ''' <summary>
    ''' A blank specSheetKey becomes 0. Package setup with prjviewspecs and prjeditspecs runs only
    ''' when loaded("loaded") is false.
    ''' </summary>
    Public Function getSingleSpecSheet(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, True) Then Return response

        Dim specSheetKey As Long = u.OverrideBlank(parms.Item("specSheetKey"), 0L, "")
        If Not loaded("loaded") Then _
            packageSetup(data, String.Empty, "prjviewspecs,prjeditspecs", String.Empty, "projectSpecSheets", String.Empty)

        Dim specData As ASObject
        d.RemoveParameters(False)
        d.AddParameter("@SpecSheetKey", specSheetKey, 0, 0)
        specData = d.ExecuteASObject("sptSpecSheetGet")

        Dim cfmanager As New GALTEVIO.Framework.CFManager
        ' Custom fields are attached only when the query populated a result, and a null
        ' CustomFieldKey is passed as 0.
        If d.Populated Then
            specData.Item("CF") = cfmanager.loadCF(specData.Item("FieldSetKey"), u.OverrideNull(specData.Item("CustomFieldKey"), 0L), False, userKey, "", False, 0L)
        End If
        data.Item("spec") = specData

        Return setResponse()
    End Function

    ''' <summary>
    ''' The first key sets the reference field set, and every later sheet must match it. For keys
    ''' "12,15", where sheet 15 has a different FieldSetKey, one error is appended and no specSheet
    ''' is added. When all match, an empty form for that field set is loaded with CustomFieldKey 0.
    ''' </summary>
    Public Function getMultipleSpecCustomFields(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim cfmanager As New GALTEVIO.Framework.CFManager
        Dim specSheet As New ASObject
        Dim keysString As String = parms.Item("keys")
        ' RemoveEmptyEntries makes ",12,,15" yield just the two keys 12 and 15.
        Dim keys() As String = keysString.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim fieldSetKey As Long
        If keys.Length > 0 Then
            Dim specSheetKey As Long = keys.GetValue(0)
            d.RemoveParameters(False)
            d.AddParameter("@SpecSheetKey", specSheetKey, 0, 0)
            Dim specSheetRow As DataRow = d.ExecuteDataRow("sptSpecSheetGet")
            fieldSetKey = specSheetRow("FieldSetKey")
        Else
            appendError("You must select at least one Spec Sheet for Multiple Update.", "row", "", "")
        End If


        ' Starts at index 1 because key 0 already set fieldSetKey. The loop stops at the first
        ' mismatch, so only one type error is reported.
        For i As Long = 1 To keys.Length - 1
            Dim specSheetKey As Long = keys.GetValue(i)
            d.RemoveParameters(False)
            d.AddParameter("@SpecSheetKey", specSheetKey, 0, 0)
            Dim specSheetRow As DataRow = d.ExecuteDataRow("sptSpecSheetGet")
            If CLng(specSheetRow("FieldSetKey")) <> fieldSetKey Then
                appendError("The Spec Sheets selected for Multiple Update must all be the same Type.", "row", "", "")
                Exit For
            End If
        Next

        If Not errorsExist() Then
            specSheet.Item("CF") = cfmanager.loadCF(fieldSetKey, 0L, False, userKey, "", False, 0L)
            data.Add("specSheet", specSheet)
        End If

        Return response
    End Function

    ''' <summary>
    ''' Nothing is saved or logged when the options carry no custom fields. Otherwise every key in
    ''' the comma list is processed in turn.
    ''' </summary>
    Public Function multipleUpdateSpecCF(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim projReq As ASObject = parms.Item("projReq")
        Dim opts As ASObject = parms.Item("options")
        Dim keysString As String = parms.Item("keys")
        Dim cflist As Object = opts.Item("CF").Item("fields")
        If cflist.Length > 0 Then
            Dim keys() As String = keysString.Split(",")
            Dim [option] As String = ""
            For i As Long = 0 To keys.Length - 1
                Dim specSheetKey As Long = keys.GetValue(i)
                d.RemoveParameters(False)
                d.AddParameter("@SpecSheetKey", specSheetKey, 0, 0)
                Dim specSheetRow As DataRow = d.ExecuteDataRow("sptSpecSheetGet")
                Dim specID As String = u.OverrideNull(specSheetRow("SpecID"))
                Dim fullSpecID As String = u.OverrideNull(specSheetRow("FullSpecID"))
                Dim specSubject As String = u.OverrideNull(specSheetRow("Subject"))
                For Each field As Object In cflist
                    ' For FieldDefKey 42 the flag read is "change42", and the value copied on the
                    ' next lines is "f42". A field is saved only when its flag equals 1.
                    [option] = "change" & field.Item("FieldDefKey").ToString
                    If opts.Item([option]) = 1 Then
                        Dim cfmanager As New GALTEVIO.Framework.CFManager
                        Dim newValuesObj As New ASObject
                        Dim cf As New ASObject
                        ' Each save carries a one-field set holding only this field and its new
                        ' value, so fields that are not flagged on the sheet are left as they
                        ' were.
                        Dim fields(0) As ASObject
                        cf.Item("f" & field.Item("FieldDefKey").ToString) = opts.Item("CF").Item("values").Item("f" & field.Item("FieldDefKey").ToString)
                        fields(0) = field
                        newValuesObj.Item("values") = cf
                        newValuesObj.Item("fields") = fields
                        newValuesObj.Item("fieldSetKey") = opts.Item("CF").Item("fieldSetKey")
                        cfmanager.save(newValuesObj, "Spec", specSheetKey, userKey)
                        '-- Log multiple update - on the Spec Sheet
                        For Each changedValue As String In cfmanager.ChangedValues
                            Dim description As String = "Spec Sheet Updated - ID " & fullSpecID & " - " & specSubject & ": " & changedValue
                            f.LogEvent(companyKey, userKey, "Spec Sheets", specSheetKey, "CF_Field Updated", 0, description, specID, "", 0)
                        Next
                    End If
                Next
                'Log Multiple Update on the Project Request.
                Dim description2 As String = "Spec Sheet Updated - ID " & fullSpecID & " - " & specSubject
                ' One summary event per sheet is logged on the project request, even when no field
                ' was flagged.
                f.LogEvent(companyKey, userKey, "Project Request", projReq.Item("RequestKey"), "Spec Sheet Updated", 0, description2, projReq.Item("RequestID"), "", 0)
            Next
        End If
        Return setResponse()
    End Function

End Class
End Namespace
