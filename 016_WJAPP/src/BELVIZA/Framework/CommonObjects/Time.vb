' Handles single time entries: updateEDI wraps one time record in the inserted/updated/deleted
' line structure that updateData takes, then copies the new time sheet and time keys onto the
' response. prepImport and validateData fulfil IValidation for imports. prepImport turns user,
' project, task and service identifiers into keys and checks values. validateData reads the user's
' preference row to decide which fields are required.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Framework.CommonObjects

Partial Public Class Time
    Inherits TransactionEntryBase
    Implements IValidation


    Public Function updateEDI(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the shared response field is returned unchanged.
        If Not initRequest(request, True, False) Then Return response

        Dim insertData As New ArrayList()
        Dim updateItems As New ArrayList()
        Dim deleteData As New ArrayList()
        Dim lines As New ASObject
        Dim updateRequest As New RemoteObjectRequest(companyKey, userKey)
        Dim timeParams As ASObject = request("parameters")("time")

        ' A blank or zero TimeKey becomes 0 and the record is inserted. A positive one, such as
        ' 42, marks an update. Both branches pass the same userKey.
        If u.OverrideBlank(timeParams("TimeKey"), 0L, "") > 0 Then
            updateItems.Add(timeParams)
            updateRequest.addParam("userKey", timeParams("UserKey"))
        Else
            insertData.Add(timeParams)
            updateRequest.addParam("userKey", timeParams("UserKey"))
        End If

        lines("insertedItems") = insertData.ToArray()
        lines("updatedItems") = updateItems.ToArray()
        ' An upper bound of -1 gives an empty array, so this call never deletes anything.
        lines("deletedItems") = New [Object](-1) {}
        updateRequest.addParam("lines", lines)
        updateRequest.addParam("source", "API")
        response = updateData(updateRequest)

        ' Keys are copied back only when updateData reported no errors.
        If Not response.Contains("errors") Then
            If Not IsNothing(response("data")("NewTimeSheetKey")) Then
                response.Add("timeSheetKey", response("data")("NewTimeSheetKey"))
            End If
            If u.OverrideBlank(response("accessDenied"), False, "") Then
                appendError("|0|The user does not have the right to update their time|", "row", "", "")
            End If

            ' The new time key comes from the first keyMap entry, and only when keyMap exists and
            ' is not empty.
            If Not IsNothing(response("keyMap")) Then
                If response("keyMap").length > 0 Then
                    If Not IsNothing(response("keyMap")(0)("NewKey")) Then
                        response.Add("timeKey", response("keyMap")(0)("NewKey"))
                    End If
                End If
            End If
        End If

        Return response

    End Function

    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim val As GALTEVIO.Framework.Validation
        Dim func As New Functions
        Dim key As Long
        Dim intActual As Double
        val = validation

        ' The user is looked up by ID first, with validUser as a fallback when that returns 0. The
        ' result is written to the header and to every detail row.
        key = func.validUserID(val.companyKey, val.getFieldValue("UserKey"), -1L)
        If key = 0 Then
            key = func.validUser(val.companyKey, val.getFieldValue("UserKey"), UserType.All, -1L, 0L)
        End If
        val.setEntityKey("UserKey", key, False, "")
        val.setValueOnEveryDetailRow("UserKey", key)

        val.validDate("WorkDate")

        If val.validNumber("ActualHours", 0.0, False) Then
            intActual = val.getFieldValue("ActualHours", 0.0)
            ' An entry of 0 hours is rejected unless it has comments.
            If intActual = 0 And val.getFieldValue("Comments").Length = 0 Then val.addRowError("Comments are required when the Actual Hours are 0")
        End If

        ' If the project number is not recognised, ProjectKey is set to 0. Otherwise the project
        ' is resolved again with the user key, so a known project the user cannot reach becomes a
        ' row error.
        key = func.ValidProjectNumber(val.companyKey, val.getFieldValue("ProjectKey"), -1L, 0)
        If key = 0 Then
            val.setEntityKey("ProjectKey", key, False, "")
        Else
            key = func.ValidProject(val.companyKey, val.getFieldValue("ProjectKey"), val.getFieldValue("UserKey", 0L), ProjectActiveStatus.All, -1L, 1L, 0L)

            If key > 0 Then
                val.setEntityKey("ProjectKey", key, False, "")
            Else
                val.addRowError("The project is valid, but the user doesn't have access to it.")
            End If
        End If
        ' The task is checked against the project key from the steps above, so this line must stay
        ' after the project lookup.
        val.setEntityKey("TaskKey", func.ValidTask(key, val.getFieldValue("TaskKey"), TaskRestriction.Open, -1L), False, "")
        val.setEntityKey("ServiceKey", func.validService(val.companyKey, val.getFieldValue("ServiceKey"), -1L), False, "")

        val.validLength("Comments", 2000L)

        Return Not val.rowErrorsExist
    End Function

    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        Dim validTimeSheet As Boolean
        Dim val As Validation
        Dim row As DataRow

        val = validation
        ' Earlier parameters are cleared first because the data object d is reused.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", val.companyKey, 0, 0)
        d.AddParameter("@UserKey", val.getFieldValue("UserKey"), 0, 0)
        row = d.ExecuteDataRow("sptPreferenceGetWJ")
        ' Populated shows whether a preference row was returned. Without one, comments, project,
        ' task and service are all required.
        validTimeSheet = d.Populated

        If Not validTimeSheet Then
            val.required("Comments")
            val.required("ProjectKey")
            val.required("TaskKey")
            val.required("ServiceKey")
        Else
            ' Each preference flag demands its fields only when it equals 1, and a blank flag
            ' counts as 0.
            If u.OverrideBlank(row("RequireCommentsOnTime"), 0L, "") = 1 Then
                val.required("Comments")
            End If

            If u.OverrideBlank(row("RequireUserTimeDetails"), 0L, "") = 1 Then
                val.required("StartTime")
                val.required("EndTime")
            End If

            If u.OverrideBlank(row("ReqProjectOnTime"), 0L, "") = 1 Then
                val.required("ProjectKey")
                val.required("TaskKey")
            End If

            If u.OverrideBlank(row("ReqServiceOnTime"), 0L, "") = 1 Then
                val.required("ServiceKey")
            End If
        End If

        ' WorkDate is required whether or not a preference row exists.
        val.required("WorkDate")

        Return Not val.rowErrorsExist
    End Function


End Class

End Namespace
