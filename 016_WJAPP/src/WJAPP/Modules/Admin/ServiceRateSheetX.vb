' Handles remote requests from the administration client for service rate sheets: listing them,
' saving a sheet's name and active flag, loading a sheet's header and per-service rate lines,
' deleting a sheet, saving or adjusting lines, exporting to CSV and finding a sheet by name. Most
' handlers start with initRequest and a rights check, then call stored procedures through the
' shared data object d, clearing its parameters before each call. Results go into data or
' response, and each handler returns setResponse. Line saves go through updateDM, which hands
' items to the private line methods. The IValidation members supply header and line checks for
' imports.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports MELVOTRO
Imports System.Text
Imports System.Text.RegularExpressions
Imports nsoftware.InEBank

Namespace WJAPP.Modules.Admin

''' <summary>
''' Request handler class for rate sheets. It also takes part in import validation through
''' IValidation.
''' </summary>
Public Class ServiceRateSheetX
    Inherits RemoteObjectHandler
    Implements IValidation

    Private _forAPI As Boolean = False

    Public Function loadServiceRateSheets(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        ' Packages the listed rights and setup names with the response data alongside the sheet
        ' list.
        packageSetup(data, , "adminsetup_timeoptions,adminsetup_glcompanyaccess", "ShowICTSetup", "adminServiceRateSheet|adminServiceRateSheetDetails|serviceSetup")

        ' d is shared by every call in the class, so parameters left over from an earlier
        ' procedure must be cleared first.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' The list is scoped to the caller's company and goes back to the client as the "list"
        ' table.
        addTable(d.ExecuteDataTable("sptTimeRateSheetGetList"), "list")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves a sheet's name and active flag, logs what changed and returns the sheet's lines. It
    ''' checks the right with hasRight rather than checkAccess.
    ''' </summary>
    Public Function updateServiceRateSheet(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        If Not hasRight("adminsetup_timeoptions") Then Return setResponseAccessDenied()

        Dim rateSheet As ASObject = parms("rateSheet")

        Dim isNew As Boolean = False

        Dim currentDr As DataRow = Nothing

        ' A blank or zero key means a new sheet. For an existing sheet, the stored row is read
        ' first so the log entry can describe the differences.
        If OverrideBlank(rateSheet("TimeRateSheetKey"), 0) = 0 Then
            isNew = True
        Else
            d.RemoveParameters()
            d.AddParameter("@TimeRateSheetKey", OverrideBlank(rateSheet("TimeRateSheetKey"), 0))

            currentDr = d.ExecuteDataRow("sptTimeRateSheetGet")
        End If

        Try
            d.RemoveParameters()
            ' The same key, 0 for a new sheet, is passed to the update procedure along with the
            ' company.
            d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, 16, OverrideBlank(rateSheet("TimeRateSheetKey"), 0))
            d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, DBValue(rateSheet("RateSheetName")))
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(rateSheet("Active")))

            d.ExecNonQuery("sptTimeRateSheetUpdate")

            ' A negative return value means failure. Otherwise the return value is the sheet key,
            ' and updateEDI reads it back from response("key").
            If d.ReturnValue < 0 Then
                appendError("This Rate Sheet could not be updated")
                Return setResponse()
            Else
                response("key") = d.ReturnValue
            End If

            Dim timeRateSheetKey As Long = d.ReturnValue

            data("TimeRateSheetKey") = timeRateSheetKey
            data("CompanyKey") = companyKey

            If isNew Then
                LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Added", 0, "Service rate Sheet: " & OverrideBlank(rateSheet("RateSheetName"), "") & " was created", "", "", 0)
            Else

                Dim changeText As String = ""

                ' Builds the change text for the log. Example: name "A" renamed to "B" and set
                ' inactive logs "Service rate Sheet: B name was changed from A and was made
                ' inactive. ".
                If OverrideBlank(currentDr("RateSheetName"), "") <> OverrideBlank(rateSheet("RateSheetName"), "") Then
                    changeText = " name was changed from " & OverrideBlank(currentDr("RateSheetName"), "")
                End If

                If Not OverrideBlank(currentDr("Active"), 0) = OverrideBlank(rateSheet("Active"), 0) Then

                    If changeText.Length > 0 Then
                        If OverrideBlank(rateSheet("Active"), 0) = 0 Then
                            changeText += " and was made inactive. "
                        Else
                            changeText += " and was made active. "
                        End If
                    Else
                        ' With no name change, the text still starts with " and was made", giving
                        ' for example "Service rate Sheet: B and was made active. ".
                        If OverrideBlank(rateSheet("Active"), 0) = 0 Then
                            changeText = " and was made inactive. "
                        Else
                            changeText = " and was made active. "
                        End If
                    End If

                End If

                Dim eventDesc As String = "Service rate Sheet: " & OverrideBlank(rateSheet("RateSheetName"), "") & changeText

                LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Updated", 0, eventDesc, "", "", 0)
            End If

            ' Sends the saved sheet's lines back so the client can show them under the returned
            ' key.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)
            addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines")

        Catch e As Exception
            ' Any exception from the save, the logging or the reload becomes an error message in
            ' the response instead of propagating.
            appendError(e.Message)
        End Try


        Return setResponse()

    End Function

    ''' <summary>
    ''' Loads one sheet's header row and its rate lines. A missing key becomes 0.
    ''' </summary>
    Public Function loadServiceRateSheetDetails(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        packageSetup(data, , "adminsetup_timeoptions", , "adminServiceRateSheetDetails")

        Dim timeRateSheetKey As Long = OverrideBlank(parms("TimeRateSheetKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)
        addTable(d.ExecuteDataTable("sptTimeRateSheetGet"), "header")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)
        addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes a whole rate sheet and records the result in data("results").
    ''' </summary>
    Public Function deleteServiceRateSheetDetails(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        Dim timeRateSheetKey As Long = OverrideBlank(parms("TimeRateSheetKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)
        ' The row is read before deleting so the sheet's name is still available for the log
        ' entry.
        Dim rateSheetDr As DataRow = d.ExecuteDataRow("sptTimeRateSheetGet")

        d.RemoveParameters()
        d.AddParameter("@TimeRateSheetKey", OverrideBlank(parms("TimeRateSheetKey"), 0))

        d.ExecNonQuery("sptTimeRateSheetDelete")

        If d.ReturnValue < 0 Then

            ' -1 means the procedure has already appended its own error. Any other negative value
            ' is shifted down by one into an error code, so -3 is reported as "-4", together with
            ' the sheet key.
            Select Case d.ReturnValue
                Case -1
                    'stored procedure handles error appending to the response
                Case Else
                    appendError((d.ReturnValue - 1).ToString, , timeRateSheetKey, "adminServiceRateSheet")
            End Select

            data("results") = False

        Else
            LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Deleted", 0, "Service rate Sheet: " & OverrideBlank(rateSheetDr("RateSheetName"), "") & " was deleted", "", "", 0)
            data("results") = True
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves the added, changed and removed lines sent in parms("lines").
    ''' </summary>
    Public Function updateServiceRateSheetDetails(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim parmtest As String = parmsForTest

        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        ' Items are matched on ServiceKey. Inserted and updated items both go to the same line
        ' method, and the resulting key map is returned as response("keyMap").
        response("keyMap") = updateDM(parms("lines"), "lines", "ServiceKey", New UpdateMethodCall(AddressOf updateServiceRateSheetDetailLine), New UpdateMethodCall(AddressOf updateServiceRateSheetDetailLine), New DeleteMethodCall(AddressOf deleteServiceRateSheetDetailLine))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Called by updateDM for each removed line. It returns False after appending an error when the
    ''' procedure reports a negative value, and True otherwise, using the same minus-one error code
    ''' shift as deleteServiceRateSheetDetails.
    ''' </summary>
    Private Function deleteServiceRateSheetDetailLine(ByVal item As ASObject) As Object

        d.RemoveParameters()
        d.AddParameter("@TimeRateSheetKey", item("ActivityTypeKey"))

        d.ExecNonQuery("sptTimeRateSheetDelete")

        If d.ReturnValue < 0 Then

            appendError((d.ReturnValue - 1).ToString, , item("ActivityTypeKey"), "adminActivityType")

            Return False

        Else

            Return True

        End If

    End Function

    ''' <summary>
    ''' Writes one service line of a sheet and logs a field-by-field description of the changes. It
    ''' returns the ServiceKey on success or -1 on failure.
    ''' </summary>
    Private Function updateServiceRateSheetDetailLine(ByVal item As ASObject) As Long

        Dim result As Long

        d.RemoveParameters()

        d.AddParameter("@TimeRateSheetKey", item("TimeRateSheetKey"))
        d.AddParameter("@ServiceKey", item("ServiceKey"))

        ' The stored line for this sheet and service is read before writing, so the old values,
        ' the sheet name and the service description are available for the log.
        Dim origDr As DataRow = d.ExecuteDataRow("sptTimeRateSheetDetailServiceGet")


        Try
            d.RemoveParameters()

            d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, item("TimeRateSheetKey"))
            d.AddParameter("@ServiceKey", SqlDbType.Int, item("ServiceKey"))
            d.AddParameter("@HourlyRate1", SqlDbType.Money, OverrideBlank(item("Rate1"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate2", SqlDbType.Money, OverrideBlank(item("Rate2"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate3", SqlDbType.Money, OverrideBlank(item("Rate3"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate4", SqlDbType.Money, OverrideBlank(item("Rate4"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate5", SqlDbType.Money, OverrideBlank(item("Rate5"), CDbl(0), "", 5))
            d.AddParameter("@InvoiceLabel", SqlDbType.VarChar, 100, DBValue(item("InvoiceLabel")))
            d.AddParameter("@HourlyCost", SqlDbType.Money, OverrideBlank(item("HourlyCost"), CDbl(0), "", 5))

            ' The insert procedure's return value is treated as a status: 0 is success, and
            ' anything else is reported as a failed update.
            d.ExecNonQuery("sptTimeRateSheetDetailInsert")

            Dim rowCount As Long = d.ReturnValue

            Dim changeText As String = ""

            ' Each field is compared with blanks defaulted the same way on both sides, so blank
            ' and 0 count as equal. Example: Rate1 going from 10 to 12 and the label from "Y" to
            ' "X" gives " Rate 1 was changed to 12 from 10, Invoice Label was changed to X from
            ' Y".
            If Not (OverrideBlank(origDr("HourlyRate1"), CDbl(0), "", 5) = OverrideBlank(item("Rate1"), CDbl(0), "", 5)) Then
                changeText = " Rate 1 was changed to " & OverrideBlank(item("Rate1"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate1"), CDbl(0), , 5).ToString
            End If

            If Not (OverrideBlank(origDr("HourlyRate2"), CDbl(0), "", 5) = OverrideBlank(item("Rate2"), CDbl(0), "", 5)) Then
                If changeText.Length > 0 Then
                    changeText &= ", Rate 2 was changed to " & OverrideBlank(item("Rate2"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate2"), CDbl(0), , 5).ToString

                Else
                    changeText = " Rate 2 was changed to " & OverrideBlank(item("Rate2"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate2"), CDbl(0), , 5).ToString

                End If
            End If

            If Not (OverrideBlank(origDr("HourlyRate3"), CDbl(0), "", 5) = OverrideBlank(item("Rate3"), CDbl(0), "", 5)) Then

                If changeText.Length > 0 Then
                    changeText &= ", Rate 3 was changed to " & OverrideBlank(item("Rate3"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate3"), CDbl(0), , 5).ToString

                Else
                    changeText = " Rate 3 was changed to " & OverrideBlank(item("Rate3"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate3"), CDbl(0), , 5).ToString

                End If
            End If

            If Not (OverrideBlank(origDr("HourlyRate4"), CDbl(0), "", 5) = OverrideBlank(item("Rate4"), CDbl(0), "", 5)) Then

                If changeText.Length > 0 Then
                    changeText &= ", Rate 4 was changed to " & OverrideBlank(item("Rate4"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate4"), CDbl(0), , 5).ToString

                Else
                    changeText = " Rate 4 was changed to " & OverrideBlank(item("Rate4"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate4"), CDbl(0), , 5).ToString

                End If
            End If


            If Not (OverrideBlank(origDr("HourlyRate5"), CDbl(0), "", 5) = OverrideBlank(item("Rate5"), CDbl(0), "", 5)) Then

                If changeText.Length > 0 Then
                    changeText &= ", Rate 5 was changed to " & OverrideBlank(item("Rate5"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate5"), CDbl(0), , 5).ToString

                Else
                    changeText = " Rate 5 was changed to " & OverrideBlank(item("Rate5"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyRate5"), CDbl(0), , 5).ToString

                End If
            End If


            If Not (OverrideBlank(origDr("InvoiceLabel"), "") = OverrideBlank(item("InvoiceLabel"), "")) Then
                If changeText.Length > 0 Then
                    changeText &= ", Invoice Label was changed to " & OverrideBlank(item("InvoiceLabel"), "") & " from " & OverrideBlank(origDr("InvoiceLabel"), "")

                Else
                    changeText = " Invoice Label was changed to " & OverrideBlank(item("InvoiceLabel"), "") & " from " & OverrideBlank(origDr("InvoiceLabel"), "")

                End If
            End If

            If Not (OverrideBlank(origDr("HourlyCost"), CDbl(0), "", 5) = OverrideBlank(item("HourlyCost"), CDbl(0), "", 5)) Then

                If changeText.Length > 0 Then
                    changeText &= ", Hourly Cost was changed to " & OverrideBlank(item("HourlyCost"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyCost"), CDbl(0), , 5).ToString

                Else
                    changeText = " Hourly Cost was changed to " & OverrideBlank(item("HourlyCost"), CDbl(0), , 5).ToString & " from " & OverrideBlank(origDr("HourlyCost"), CDbl(0), , 5).ToString

                End If
            End If

            Dim eventDesc As String = "Service rate Sheet: " & OverrideBlank(origDr("RateSheetName"), "") & " Service: " & OverrideBlank(origDr("Description"), "") & changeText

            ' An "Updated" event is logged even when no field differed, in which case only the
            ' sheet name and service are recorded.
            LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Updated", 0, eventDesc, "", "", 0)

            ' On success, the ServiceKey is also placed in data and returned to updateDM as the
            ' item's key.
            If rowCount = 0 Then
                data("ServiceKey") = item("ServiceKey")
                Return CLng(item("ServiceKey"))
            Else
                appendError("This Rate Sheet detail could not be updated", "row", "", "")
                Return -1
            End If

        Catch ex As Exception
            ' Exceptions are turned into an error message, and -1 is returned like any other
            ' failure.
            appendError(ex.Message)
            Return -1

        End Try

        Return result

    End Function

    ''' <summary>
    ''' Rewrites a sheet's lines with the rates the client sends and logs the percentage it reports.
    ''' </summary>
    Public Function saveAdjustments(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        Dim ary As Array = New Object(-1) {}

        Dim timeRateSheetKey As Long = OverrideBlank(parms("rateSheetKey"), 0)
        ' The adjustment is read only for the log text. The rates written are the values already
        ' present in each line.
        Dim adjustment As Double = OverrideBlank(parms("adjustment"), CDbl(0), "", 2)
        ary = parms("lines")

        d.RemoveParameters()
        d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)
        Dim rateSheetDr As DataRow = d.ExecuteDataRow("sptTimeRateSheetGet")

        ' Each line is written with the same insert procedure used for single lines, and return
        ' values are not checked. With an empty array nothing is written, but the event is still
        ' logged.
        For i As Integer = 0 To ary.Length - 1

            d.RemoveParameters()
            d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, timeRateSheetKey)
            d.AddParameter("@ServiceKey", SqlDbType.Int, ary(i)("ServiceKey"))
            d.AddParameter("@HourlyRate1", SqlDbType.Money, OverrideBlank(ary(i)("Rate1"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate2", SqlDbType.Money, OverrideBlank(ary(i)("Rate2"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate3", SqlDbType.Money, OverrideBlank(ary(i)("Rate3"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate4", SqlDbType.Money, OverrideBlank(ary(i)("Rate4"), CDbl(0), "", 5))
            d.AddParameter("@HourlyRate5", SqlDbType.Money, OverrideBlank(ary(i)("Rate5"), CDbl(0), "", 5))
            ' Unlike the single-line save, no invoice label length or hourly cost is passed here.
            d.AddParameter("@InvoiceLabel", DBValue(ary(i)("InvoiceLabel")))

            d.ExecNonQuery("sptTimeRateSheetDetailInsert")

        Next

        ' Example: an adjustment of 5 logs "Service rate Sheet: Name was adjusted by 5 percent".
        Dim eventDesc As String = "Service rate Sheet: " & OverrideBlank(rateSheetDr("RateSheetName"), "") & " was adjusted by " & adjustment.ToString & " percent"

        LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Updated", 0, eventDesc, "", "", 0)

        ' Reloads the header and lines so the client shows the stored values after the batch.
        d.RemoveParameters()
        d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)

        addTable(d.ExecuteDataTable("sptTimeRateSheetGet"), "header")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@TimeRateSheetKey", timeRateSheetKey)
        addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines")

        Return setResponse()

    End Function

    ' RMT-1737: Export ICT Service Rate Sheets
    Public Function exportServiceRateSheet(ByVal request As ASObject)
        ' Requires the data exchange right rather than the rate sheet setup right.
        If Not initRequest(request) Then Return response

        If Not hasRight("dataexchange") Then Return setResponseAccessDenied()

        Dim timeRateSheetKey As Long = OverrideBlank(parms("TimeRateSheetKey"), 0)
        Dim excludeExportFields As String = OverrideBlank(parms("ExcludeExportFields"), "")
        Dim excludeExportHeaders As String = OverrideBlank(parms("ExcludeExportHeaders"), "")


        Dim imx As New WJAPP.Admin.ImportX()

        Dim dataHeaders As New StringBuilder()

        ' ImportX builds the export query and fills dataHeaders with the column headers to match.
        Dim sqlString As String = imx.generateExportSQL(request, dataHeaders)
        Dim arrayHeaders As String()


        ' Excluded headers arrive pipe-separated and are removed by plain substring replacement.
        ' Empty entries, from leading, trailing or doubled pipes, are skipped.
        arrayHeaders = excludeExportHeaders.Split("|")

        For Each header As String In arrayHeaders
            If header.Length > 0 Then
                dataHeaders = dataHeaders.Replace(header, "")
            End If
        Next

        Dim arrayFields As String()

        arrayFields = excludeExportFields.Split("|")

        Dim selectList As String = sqlString
        Dim remainingSql As String = ""
        ' The query is split at the first whole-word FROM so excluded field names are removed only
        ' from the select list and not from the table or conditions. With no FROM, the whole
        ' string counts as the select list.
        Dim fromMatch As Match = Regex.Match(sqlString, "\bFROM\b", RegexOptions.IgnoreCase)

        If fromMatch.Success Then
            selectList = sqlString.Substring(0, fromMatch.Index)
            remainingSql = sqlString.Substring(fromMatch.Index)
        End If

        For Each importField As String In arrayFields
            If importField.Length > 0 Then
                selectList = selectList.Replace(importField, "")
            End If
        Next

        sqlString = selectList & remainingSql


        d.RemoveParameters()
        ' The parameter is always added, but the filter is appended only for a positive key, so a
        ' key of 0 exports every sheet the query returns.
        d.AddParameter("timeRateSheetKey", SqlDbType.Int, timeRateSheetKey.ToString)

        If timeRateSheetKey > 0 Then
            sqlString &= " AND TimeRateSheetKey = @timeRateSheetKey"
        End If

        sqlString &= " Order by RateSheetName, ServiceCode"
        dt = d.ExecuteDataTable(CommandType.Text, sqlString)

        ' The result rows and the remaining headers are turned into CSV text and returned as
        ' "fileData".
        Dim csvData As String = imx.generateExportCsv(dt, dataHeaders)

        data.Add("fileData", csvData)


        Return setResponse()

    End Function


    ''' <summary>
    ''' Finds a sheet by name within the caller's company. This handler makes no rights check.
    ''' </summary>
    Public Function getRateSheetByName(ByVal request As ASObject)

        If Not initRequest(request) Then Return response

        Dim rateSheetName As String = OverrideBlank(parms("rateSheetName"), String.Empty)

        ' Names are cut to 100 characters, the same length the save passes for RateSheetName.
        rateSheetName = Left(rateSheetName, 100)

        d.RemoveParameters()

        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@RateSheetName", rateSheetName)

        Dim rateSheetDt As DataTable = d.ExecuteDataTable("sptTimeRateSheetGetByRateSheetName")

        ' The first matching row is returned, or an empty object when no sheet has that name.
        If rateSheetDt.Rows.Count > 0 Then

            data.Add("rateSheet", getASObjectFromDataRow(rateSheetDt.Rows(0)))

        Else
            data.Add("rateSheet", New ASObject)

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves a sheet header and then its lines in one request, so lines can attach to a sheet that
    ''' is being created.
    ''' </summary>
    Public Function updateEDI(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim serviceRateSheetResponse As ASObject

        ' The header save runs on the same request. Its result object is not used; the new key is
        ' read from response("key").
        serviceRateSheetResponse = updateServiceRateSheet(request)

        Dim insertedKey As Object = response("key")

        ' Each inserted line is stamped with the saved sheet's key before the line save, so new
        ' lines belong to the sheet just written.
        For Each parm As ASObject In parms("lines")("insertedItems")
            parm("TimeRateSheetKey") = insertedKey
        Next

        updateServiceRateSheetDetails(request)

        ' The saved sheet's key is also returned as "serviceRateSheetKey".
        data.Add("serviceRateSheetKey", insertedKey)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Import preparation. Header rows check the name length and the Active boolean. Line rows
    ''' resolve ServiceKey through validService, then check the five rates as numbers and the label
    ''' length.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

        With validation

            If .fieldScope = Validation.ValidationFieldScope.Header_Only Then

                .validLength("RateSheetName", 100)
                .validBoolean("Active", True)

            Else

                Dim finderFunctions As New Functions

                .setEntityKey("ServiceKey", finderFunctions.validService(.companyKey, .getFieldValue("ServiceKey"), -1))
                .validNumber("Rate1")
                .validNumber("Rate2")
                .validNumber("Rate3")
                .validNumber("Rate4")
                .validNumber("Rate5")
                .validLength("InvoiceLabel", 100)


            End If

        End With

        ' Returns True only when none of these checks recorded a row error.
        Return Not validation.rowErrorsExist

    End Function

    ''' <summary>
    ''' Import validation. Header rows need a name, and line rows need a resolved ServiceKey and a
    ''' Rate1.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        With validation

            If .fieldScope = Validation.ValidationFieldScope.Header_Only Then

                .required("RateSheetName")

            Else
                .required("ServiceKey")
                .required("Rate1")

            End If

        End With

        Return Not validation.rowErrorsExist

    End Function

End Class

End Namespace
