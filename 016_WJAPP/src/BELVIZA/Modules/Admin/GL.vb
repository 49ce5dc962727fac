' Server-side handlers for general ledger admin settings: posting the WIP expense conversion,
' changing GL close dates for each GL company, turning multiple GL companies off or setting a
' default one, updating existing offices, and loading check format settings. Each handler runs
' initRequest, then a rights check, then its database work through the shared db object, and ends
' with setResponse. Results go back through the shared data collection and problems through
' appendError. The inherited dt field is reused for every query result, and companyKey and userKey
' scope each command to the caller.
#Region " Imports "
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Constants
Imports WJAPP.Framework
Imports WJAPI.Utils
Imports WJAPP.Modules.Admin.Utils
Imports WJAPP.Modules.Admin
#End Region

Namespace WJAPP.Modules.Admin

    Partial Public Class GL
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region " Action Methods "

#Region " Global Options Lists "

#Region " GL Company "

#Region " Details Action Methods "

        ''' <summary>
        ''' Returns the journal entries created by the WIP conversion. It records the company's
        ''' highest JournalEntryKey before calling the posting procedure, then selects keys above
        ''' that snapshot. For example, if the max was 500 and the procedure adds 501 and 502, those
        ''' two keys are returned. This relies on new entries getting larger keys than existing
        ''' ones.
        ''' </summary>
        Public Function createConversionJournalEntry(ByVal request As ASObject) As ASObject

            ' Initialize the request.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            ' Check security.
            If Not hasRight("adminsetup_globaloptionslists", True) Then
                Return setResponseAccessDenied()
            End If

            Dim maxKey As Long
            Dim sql As String

            sql = "select max(JournalEntryKey) as JournalEntryKey from tJournalEntry (nolock) " _
            & "where CompanyKey = @CompanyKey"
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)

            Dim maxKeyValue As Object = db.ExecScalar(CommandType.Text, sql)
            ' MAX returns NULL when the company has no journal entries yet, so the snapshot
            ' becomes 0 and every key found afterwards counts as new.
            maxKey = If(maxKeyValue Is Nothing OrElse IsDBNull(maxKeyValue), 0L, CLng(maxKeyValue))
            db.RemoveParameters(False)

            'Post and Convert

            db.AddParameter("CompanyKey", companyKey, 0, 0)
            db.AddParameter("UserKey", userKey, 0, 0)
            ' The snapshot query must run before this call, or the new entries would fall at or
            ' below maxKey and none would be returned.
            db.ExecNonQuery("spGLPostWIPConvertExpenseGross")



            sql = "select JournalEntryKey from tJournalEntry (nolock) " _
            & "where CompanyKey = @CompanyKey and JournalEntryKey > @MaxKey"

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@MaxKey", maxKey, 0, 0)

            'find the journal entry created for convert expenses

            dt = db.ExecuteDataTable(CommandType.Text, sql)

            'Pass back the journal entry keys
            data.Add("JournalEntryKeys", dt)

            Return setResponse()

        End Function

        ''' <summary>
        ''' For each submitted line, one GL company's close date is passed to sptGLCloseDateChange
        ''' with Validate and UpdateMultiGLCompany set. Unposted documents dated before the new date
        ''' are reported as row errors tagged with the GL company key. The company row is then
        ''' reloaded for the client, and a change is logged when the date differs. Appended errors
        ''' do not stop the reload, the log entry or later lines.
        ''' </summary>
        Public Function updateGLCloseDateChange(ByVal request As ASObject) As ASObject

            Dim lines As Array
            Dim glCompanyKey As Long

            ' Initialize the request.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            ' Check security.
            If Not hasRight("adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If

            lines = CType(parms("lines"), Array)

            For Each line As Object In lines

                glCompanyKey = CLng(DBValue(line("GLCompanyKey")))

                ' The old date and name are read before the procedure runs, so the log compares
                ' against the value as it was before this request.
                Dim glCompanyRow As DataRow = GetGLCompanyRow(glCompanyKey)
                Dim oldCloseDate As Object = DBValue(glCompanyRow("GLCloseDate"))
                Dim glCompanyName As Object = glCompanyRow("GLCompanyName")

                ' Validate and change the close date.
                db.RemoveParameters(False)
                db.AddParameter("CompanyKey", companyKey, 0, 0)
                db.AddParameter("GLCloseDate", DBValue(line("GLCloseDate")), 0, 0)
                db.AddParameter("GLCompanyKey", glCompanyKey, 0, 0)
                db.AddParameter("Validate", 1L, 0, 0)
                db.AddParameter("UpdateMultiGLCompany", 1L, 0, 0)
                dt = db.ExecuteDataTable("sptGLCloseDateChange")

                ' Only the first row of the procedure's result is read, and each nonzero count
                ' adds its own message.
                If dt.Rows(0)("VoucherCount") > 0 Then
                    appendError("There are unposted vendor invoices with a posting date before date selected that will need to be posted.", "row", CStr(glCompanyKey), "")
                End If

                If dt.Rows(0)("InvoiceCount") > 0 Then
                    appendError("There are unposted client invoices with a posting date before date selected that will need to be posted.", "row", CStr(glCompanyKey), "")
                End If

                If dt.Rows(0)("ReceiptCount") > 0 Then
                    appendError("There are unposted checks with a posting date before date selected that will need to be posted.", "row", CStr(glCompanyKey), "")
                End If

                If dt.Rows(0)("PaymentCount") > 0 Then
                    appendError("There are unposted payments with a posting date before date selected that will need to be posted.", "row", CStr(glCompanyKey), "")
                End If

                If dt.Rows(0)("JournalEntryCount") > 0 Then
                    appendError("There are unposted journal entries with a posting date before date selected that will need to be posted.", "row", CStr(glCompanyKey), "")
                End If

                ' Reload the GL Company.
                db.RemoveParameters(False)
                db.AddParameter("@companyKey", companyKey, 0, 0)
                db.AddParameter("@glCompanyKey", glCompanyKey, 0, 0)

                ' data("row") is overwritten on each pass, so with several lines the client
                ' receives only the last company's reloaded row.
                Dim sql As String = "select LastModified, * from tGLCompany (nolock) where CompanyKey = @companyKey and GLCompanyKey = @glCompanyKey"

                dt = db.ExecuteDataTable(CommandType.Text, sql)
                ' LastModified is shifted to the user's time zone before it is sent back.
                TableToLocalTime(dt, "LastModified", timeZoneIndex, 0, Nothing)

                ' Pass back to the client.
                data("row") = dt

                Dim userRow As DataRow = GetUserRow(userKey)
                data("UserFullName") = userRow("UserFullName")

                ' Log the change.
                If Not DBValue(oldCloseDate).Equals(DBValue(line("GLCloseDate"))) Then

                    Dim comment As String = String.Empty

                    ' oldCloseDate was already normalized by DBValue when it was read, so a direct
                    ' DBNull comparison is enough here.
                    If oldCloseDate.Equals(DBNull.Value) Then
                        comment = glCompanyName + " GL Close Date was Changed from Blank to " + ToLocalDate(line("GLCloseDate"), -1)
                    ElseIf DBValue(line("GLCloseDate")).Equals(DBNull.Value) Then
                        comment = glCompanyName + " GL Close Date was Changed from " + ToLocalDate(oldCloseDate, -1) + " to Blank"
                    Else
                        comment = glCompanyName + " GL Close Date was Changed from " + ToLocalDate(oldCloseDate, -1) + " to " + ToLocalDate(line("GLCloseDate"), -1)
                    End If

                    LogEvent(userKey, "GL Company", glCompanyKey, "GL Close Date Changed", 0, comment, "", "", 0)

                End If

            Next

            Return setResponse()

        End Function

        ''' <summary>
        ''' Removes every GL company for the company through sptGLCompanyRemoveAll. A negative
        ''' return value is sent back as the error text. Any other value is logged as turning GL
        ''' companies off, with key 0 because no single GL company applies.
        ''' </summary>
        Public Function glCompanyRemoveAll(ByVal request As ASObject) As ASObject

            ' Initialize the request.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            ' Check security.
            If Not hasRight("adminsetup_globaloptionslists", True) Then
                Return setResponseAccessDenied()
            End If

            ' Delete all GL Companies.
            db.RemoveParameters(False)
            db.AddParameter("CompanyKey", companyKey, 0, 0)
            db.ExecNonQuery("sptGLCompanyRemoveAll")

            ' OverrideBlank turns a blank return value into 0, which is treated as success.
            If OverrideBlank(db.ReturnValue, 0, "") < 0 Then
                appendError(CStr(db.ReturnValue), "row", "", "")
            Else
                LogEvent(userKey, "GL Company", 0, "GL Company Turned Off", 0, "", "", "", 0)
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Sets the default GL company and logs that GL companies were turned on. The return value
        ''' is not checked. The log comment uses GLCompanyName exactly as the request sent it.
        ''' </summary>
        Public Function glCompanySetDefaultCompany(ByVal request As ASObject) As ASObject

            ' Initialize the request.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            ' Check security.
            If Not hasRight("adminsetup_globaloptionslists", True) Then
                Return setResponseAccessDenied()
            End If

            ' Set default GL Company.
            db.RemoveParameters(False)
            db.AddParameter("CompanyKey", companyKey, 0, 0)
            db.AddParameter("GLCompanyKey", parms("GLCompanyKey"), 0, 0)
            db.ExecNonQuery("sptGLCompanySetDefaultCompany")

            LogEvent(userKey, "GL Company", parms("GLCompanyKey"), "GL Company Turned On", 0, "Default GL Company: " & parms("GLCompanyName"), "", "", 0)


            Return setResponse()

        End Function

#End Region

#End Region


#End Region

        ''' <summary>
        ''' Runs sptOfficeSetExistingUpdate for one office. Access is checked through checkAccess
        ''' instead of hasRight.
        ''' </summary>
        Public Function updateExistingNonOffice(ByVal request As ASObject) As ASObject

            ' Initialize the request.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            If Not checkAccess("", 0, "adminsetup_globaloptionslists", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If

            ' A missing or blank OfficeKey becomes 0, which takes the error branch without
            ' touching the database.
            Dim officeKey As Long = OverrideBlank(parms("OfficeKey"), 0, "")
            Dim officeName As String = OverrideBlank(parms("OfficeName"))

            If officeKey = 0 Then

                appendError("No office selected.", "row", "", "")

            Else

                Try

                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", companyKey, 0, 0)
                    ' OfficeKey is bound with an explicit SqlDbType.Int, unlike the untyped
                    ' CompanyKey.
                    db.AddParameter("@OfficeKey", SqlDbType.Int, 16, officeKey, 0, 0)
                    db.ExecNonQuery("sptOfficeSetExistingUpdate")


                Catch ex As Exception

                    ' A database exception is caught and returned as a row error, so the response
                    ' still goes out through setResponse.
                    appendError(ex.Message, "row", "", "")

                End Try

            End If

            Return setResponse()


        End Function

        ''' <summary>
        ''' Loads what the check format settings screen needs: setup data on first load, the
        ''' currency symbol, the check format list, a font lookup and the positive pay layout
        ''' lookup.
        ''' </summary>
        Public Function loadCheckFormats(ByVal request As ASObject) As ASObject

            ' Initialize the request.
            If Not initRequest(request, True, False) Then
                Return response
            End If

            If Not checkAccess("", 0, "adminsetup_GLSettings", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If

            ' Setup is packaged only when the request does not report itself as already loaded,
            ' which avoids resending it on refreshes.
            If Not loaded("loaded") Then
                packageSetup(
                    data,
                    "",
                    "adminsetup_GLSettings",
                    "",
                    "",
                    "")
            End If

            'get currency symbol
            Dim culture = CInt(OverrideBlank(permissions.Culture, 1033, ""))
            ' A blank permissions culture falls back to 1033, and a blank currency symbol for that
            ' culture falls back to "$".
            Dim currencySymbol = OverrideBlank(ci(culture).NumberFormat.CurrencySymbol, "$")
            data.Add("currencySymbol", currencySymbol)

            'check format list
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            dt = db.ExecuteDataTable("sptCheckFormatGetList")

            addTable(dt, "list", "")

            ' The font list is packaged with the same lookup options as the layout list below,
            ' using label and data as its text and value fields.
            Dim font As Array = LookupUtils.packageLookupList(getFontList(), "label", "data", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")

            data.Add("font", font)

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            ' Type 1 limits sptFlatFileGetList to one kind of flat file layout. Those layouts are
            ' returned with LayoutName as the label and FlatFileKey as the value.
            db.AddParameter("@Type", 1L, 0, 0)

            dt = db.ExecuteDataTable("sptFlatFileGetList")

            ' Pass back to the client.
            data.Add(
                "PositivePayLayouts",
                LookupUtils.packageLookupList(dt, "LayoutName", "FlatFileKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")
            )

            Return setResponse()

        End Function

#End Region

    End Class

End Namespace
