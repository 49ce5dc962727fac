' Serves remote admin-setup requests for Avalara tax codes: listing the stored codes, checking a
' code with the AvaTax service, and saving edits. Each public entry point calls initRequest first
' and returns its prepared response on failure. It then checks the billing-setup right and fills
' the shared data/response objects before setResponse returns them. updateData hands each changed
' line to updateDM, which calls back into the private update and delete routines. Those routines
' run stored procedures on the shared db object and log each change.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin

Public Class AvalaraTaxCodesX
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Returns the tax-code list under "list", read through the generic spInitLoad procedure for
    ''' the current company and user.
    ''' </summary>
    Public Function loadTaxCodes(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()
        packageSetup(data, "", "adminsetup_billing", "", "billingItemSetup", "")
        db.RemoveParameters(False)
        db.AddParameter("@List", "tAvalaraTaxCode", 0, 0)
        ' A null CheckTime is passed as DBNull, so the procedure receives SQL NULL rather than a
        ' date.
        db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        db.AddParameter("@UserKey", userKey, 0, 0)
        addTable(db.ExecuteDataTable("spInitLoad"), "list", "")
        Return setResponse()
    End Function

    Public Function validateTaxCode(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not checkAccess("", 0L, "adminsetup_billing", True, False, False, "") Then Return setResponseAccessDenied()

        ' The engine is built for the current company and user and asks the AvaTax service about
        ' the single code in parms("avalaraTaxCode").
        Dim avataxEngine As GALTEVIO.Framework.AvalaraAvaTax = New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, 0L, False)

        Dim avataxResponse As AvaTaxResponse = avataxEngine.validateTaxCode(CStr(parms("avalaraTaxCode")))

        ' The service reply goes to the client unchanged, with its "@recordsetCount" copied into a
        ' plain "count" field.
        data("avalaraTaxCode") = avataxResponse.resp
        data("avalaraTaxCode")("count") = avataxResponse.resp("@recordsetCount")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Uses hasRight rather than checkAccess for the same billing-setup right.
    ''' </summary>
    Public Function updateData(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not hasRight("adminsetup_billing", True) Then Return setResponseAccessDenied()

        ' updateAvalaraTaxCode serves as both the insert and the update callback, so it must
        ' handle new rows, whose key is blank, as well as existing ones. The key map that updateDM
        ' returns is sent back under "keyMap".
        response("keyMap") = updateDM(parms("lines"), "lines", "AvalaraTaxCodeKey", New DataManager.UpdateMethodCall(AddressOf updateAvalaraTaxCode), New DataManager.UpdateMethodCall(AddressOf updateAvalaraTaxCode), New DataManager.DeleteMethodCall(AddressOf deleteAvalaraTaxCode))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves one line and returns its key, or a negative value on failure. The row is read before
    ''' the save so that the audit log can compare old and new values.
    ''' </summary>
    Private Function updateAvalaraTaxCode(dataItem As ASObject) As Long
        Try
            Dim oldCompanyLobBillingAccts As New ASObject
            Dim changeMade As String = ""

            db.RemoveParameters(False)
            db.AddParameter("@AvalaraTaxCodeKey", dataItem("AvalaraTaxCodeKey"), 0, 0)
            ' An empty result here means the key is new, which the logging below treats as an add.
            oldCompanyLobBillingAccts = DataUtil.getASObjectFromDataRow(db.ExecuteDataRow("sptAvalaraTaxCodeGet"), False)

            db.RemoveParameters(False)
            ' A blank key becomes 0, which the update procedure receives for a line that has no
            ' key yet.
            db.AddParameter("@AvalaraTaxCodeKey", SqlDbType.Int, 16, DataUtil.OverrideBlank(dataItem("AvalaraTaxCodeKey"), 0L, ""), 0, 0)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            db.AddParameter("@AvalaraTaxCode", SqlDbType.VarChar, 100, dataItem("AvalaraTaxCode"), 0, 0)
            db.AddParameter("@Description", SqlDbType.NVarChar, 4000, DataUtil.DBValue(dataItem("Description")), 0, 0)
            db.AddParameter("@Active", SqlDbType.TinyInt, 16, DataUtil.DBValue(dataItem("Active")), 0, 0)
            db.ExecNonQuery("sptAvalaraTaxCodeUpdate")
            Dim lastInsertId As Long = db.ReturnValue

            ' A negative return value from the procedure is reported as the generic -99 translated
            ' message against this row, and no audit entry is written.
            If lastInsertId < 0 Then
                Dim language As Language = New Language(CInt(userKey))
                appendError(language.translateString("adminAvalaraTaxCodes", -99, ""), "row", dataItem("AvalaraTaxCodeKey"), "")
                Return lastInsertId
            End If

            If (oldCompanyLobBillingAccts.Count = 0) Then
                changeMade = "Avalara Tax Code '" + dataItem("AvalaraTaxCode") + "' was added"
                log.LogEvent(companyKey, userKey, "Avalara Tax Codes", lastInsertId, "Avalara Tax Code Added", 0L, changeMade, dataItem("AvalaraTaxCode"), "", 0L)
            Else
                ' A changed code is logged as a delete of the old code plus an add of the new one.
                ' A description change is only checked when the code itself is unchanged.
                If (DataUtil.OverrideBlank(oldCompanyLobBillingAccts("AvalaraTaxCode"), "") <> DataUtil.OverrideBlank(dataItem("AvalaraTaxCode"), "")) Then
                    changeMade = "Avalara Tax Code '" + oldCompanyLobBillingAccts("AvalaraTaxCode") + "' was deleted through a tax code update"
                    log.LogEvent(companyKey, userKey, "Avalara Tax Codes", dataItem("AvalaraTaxCodeKey"), "Avalara Tax Code Deleted", 0L, changeMade, dataItem("AvalaraTaxCode"), "", 0L)

                    changeMade = "Avalara Tax Code '" + dataItem("AvalaraTaxCode") + "' was added through a tax code update"
                    log.LogEvent(companyKey, userKey, "Avalara Tax Codes", dataItem("AvalaraTaxCodeKey"), "Avalara Tax Code Added", 0L, changeMade, dataItem("AvalaraTaxCode"), "", 0L)
                Else
                    If (DataUtil.OverrideBlank(oldCompanyLobBillingAccts("Description"), "") <> DataUtil.OverrideBlank(dataItem("Description"), "")) Then
                        changeMade = "Avalara Tax Code Description was changed from '" & oldCompanyLobBillingAccts("Description") & "' to '" & dataItem("Description") & "'"
                        log.LogEvent(companyKey, userKey, "Avalara Tax Codes", dataItem("AvalaraTaxCodeKey"), "Avalara Tax Code Changed", 0L, changeMade, dataItem("AvalaraTaxCode"), "", 0L)
                    End If
                End If
            End If

            ' The saved key is written to both data and response, so after several lines only the
            ' last one remains.
            data("AvalaraTaxCodeKey") = lastInsertId
            response("AvalaraTaxCodeKey") = lastInsertId

            Return lastInsertId
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
            Return -1L
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the row was deleted and logged. On failure it returns False after adding a
    ''' translated row error.
    ''' </summary>
    Private Function deleteAvalaraTaxCode(dataItem As ASObject) As Boolean
        Dim AvalaraTaxCodeKey As Long = DataUtil.OverrideBlank(dataItem("AvalaraTaxCodeKey"))
        Dim changeMade As String = ""

        db.RemoveParameters(False)
        db.AddParameter("@AvalaraTaxCodeKey", AvalaraTaxCodeKey, 0, 0)
        db.ExecNonQuery("sptAvalaraTaxCodeDelete")

        If db.ReturnValue < 0 Then
            Dim language As Language = New Language(CInt(userKey))
            ' Return codes -1 through -8 each select the translated message with the same number.
            ' Any other negative code falls back to message -99.
            Select Case db.ReturnValue
                Case -1
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -1, ""), "row", AvalaraTaxCodeKey, "")

                Case -2
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -2, ""), "row", AvalaraTaxCodeKey, "")

                Case -3
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -3, ""), "row", AvalaraTaxCodeKey, "")

                Case -4
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -4, ""), "row", AvalaraTaxCodeKey, "")

                Case -5
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -5, ""), "row", AvalaraTaxCodeKey, "")

                Case -6
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -6, ""), "row", AvalaraTaxCodeKey, "")

                Case -7
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -7, ""), "row", AvalaraTaxCodeKey, "")

                Case -8
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -8, ""), "row", AvalaraTaxCodeKey, "")

                Case Else
                    appendError(language.translateString("adminAvalaraTaxCodeDelete", -99, ""), "row", AvalaraTaxCodeKey, "")

            End Select

            Return False
        Else
            ' The log text uses the code sent by the client, not a value read back from the
            ' database.
            changeMade = "Avalara Tax Code '" + dataItem("AvalaraTaxCode") + "' was deleted"
            log.LogEvent(companyKey, userKey, "Avalara Tax Codes", dataItem("AvalaraTaxCodeKey"), "Avalara Tax Code Deleted", 0L, changeMade, dataItem("AvalaraTaxCode"), "", 0L)

            Return True
        End If
    End Function

End Class

End Namespace
