' Server-side request handlers for two admin setup areas: title rate sheets, which hold an hourly
' rate per title, and billing groups. Each public request method follows the same sequence:
' initRequest, then a rights check, then stored procedure calls through the shared helper d, with
' the result tables added to the reply before setResponse returns it. Batches of line edits go
' through updateDM, which calls the class's save or delete routine for each row and returns a key
' map. Both classes implement IValidation for imports: prepImport checks formats and resolves
' entered values to keys, and validateData checks required fields. The updateEDI methods chain the
' header save and the line save within one request.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin

#Region "Title Rate Sheets"

''' <summary>
''' Handles title rate sheet requests: listing sheets, loading one sheet with its rates per title,
''' saving the header and lines, deleting, CSV export and import validation.
''' </summary>
Public Class TitleRateSheetX
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "Title Rate Sheets"
    ''' <summary>
    ''' Returns the company's rate sheets as the "list" table. The comma-separated rights string
    ''' names both the time options and billing setup rights.
    ''' </summary>
    Function loadTitleRateSheets(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the current response is returned unchanged and no access check
        ' or query runs.
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If checkAccess("", 0, "adminsetup_timeoptions,adminsetup_billing", True) = False Then
            Return setResponseAccessDenied()
        End If

        packageSetup(data, "", "adminsetup_timeoptions,adminsetup_glcompanyaccess", "ShowICTSetup", "adminTitleRateSheet")

        ' Parameters are cleared before every procedure call because d is shared for the whole
        ' request; leftovers from an earlier call would otherwise be sent with the next one.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        addTable(d.ExecuteDataTable("sptTitleRateSheetGetList"), "list")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Fills "header" with the sheet row and "lines" with its rates. A missing or blank
    ''' TitleRateSheetKey becomes 0 through OverrideBlank, so both procedures then run with key 0.
    ''' </summary>
    Function loadTitleRateSheetDetails(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If checkAccess("", 0, "adminsetup_timeoptions", True) = False Then
            Return setResponseAccessDenied()
        End If

        packageSetup(data, "", "adminsetup_timeoptions", "", "adminTitleRateSheetDetails")

        Dim titleRateSheetKey As Long = OverrideBlank(parms("TitleRateSheetKey"), 0L)
        d.RemoveParameters()
        d.AddParameter("@TitleRateSheetKey", titleRateSheetKey)
        addTable(d.ExecuteDataTable("sptTitleRateSheetGet"), "header")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@TitleRateSheetKey", titleRateSheetKey)
        addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines")

        Return setResponse()
    End Function

#End Region


    ''' <summary>
    ''' Saves the sheet header and treats the procedure's return value as the sheet key. A blank key
    ''' is sent as 0.
    ''' </summary>
    Function updateTitleRateSheet(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If hasRight("adminsetup_timeoptions") = False Then
            Return setResponseAccessDenied()
        End If

        Dim rateSheet As ASObject = parms("rateSheet")

        Try
            d.RemoveParameters()
            d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, 16, OverrideBlank(rateSheet("TitleRateSheetKey"), 0L))
            d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, DBValue(rateSheet("RateSheetName")))
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(rateSheet("Active")))
            d.ExecNonQuery("sptTitleRateSheetUpdate")

            ' For example, a return of -3 adds the row error and returns at once, skipping the
            ' lines query; a return of 42 sets response("key") to 42 and loads the lines for sheet
            ' 42.
            If d.ReturnValue < 0 Then
                appendError("This Rate Sheet could not be updated", "row")
                Return setResponse()
            Else
                ' updateEDI reads this "key" entry to attach new lines to the sheet.
                response("key") = d.ReturnValue
            End If

            Dim newKey As Long = d.ReturnValue
            data("TitleRateSheetKey") = newKey
            data("CompanyKey") = companyKey

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@TitleRateSheetKey", newKey)
            ' Reloading the lines lets the client show a newly created sheet's rates straight
            ' away.
            addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines")

        Catch ex As Exception
            ' Any exception, such as a database error, becomes a row error on the response instead
            ' of leaving the method.
            appendError(ex.Message, "row")
        End Try

        Return setResponse()
    End Function


    ''' <summary>
    ''' Applies the client's line edits through updateDM, keyed by TitleRateSheetKey. One routine
    ''' serves both inserted and updated rows, and deletes go to the delete routine. The resulting
    ''' key map is returned as "keyMap".
    ''' </summary>
    Function updateTitleRateSheetDetails(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If checkAccess("", 0, "adminsetup_timeoptions", True) = False Then
            Return setResponseAccessDenied()
        End If

        response("keyMap") = updateDM(parms("lines"), "lines", "TitleRateSheetKey", AddressOf updateTitleRateSheetDetailLine, AddressOf updateTitleRateSheetDetailLine, AddressOf deleteTitleRateSheetDetailLine)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Writes one title's hourly rate with sptTitleRateSheetDetailInsert for both new and changed
    ''' rows, saving a blank rate as 0.0. Returns to updateDM: a procedure result of 0 returns the
    ''' row's TitleKey (for example 0 with TitleKey 7 gives 7), a negative result adds an error and
    ''' returns -1, and a positive result returns 0.
    ''' </summary>
    Private Function updateTitleRateSheetDetailLine(ByVal item As ASObject) As Long

        Try
            d.RemoveParameters()
            d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, item("TitleRateSheetKey"))
            d.AddParameter("@TitleKey", SqlDbType.Int, item("TitleKey"))
            d.AddParameter("@HourlyRate", SqlDbType.Money, OverrideBlank(item("HourlyRate"), 0.0))
            d.ExecNonQuery("sptTitleRateSheetDetailInsert")
            Dim newKey As Long = d.ReturnValue

            If newKey = 0 Then
                data("TitleKey") = item("TitleKey")
                Return item("TitleKey")
            End If

            If newKey < 0 Then
                appendError("This Rate Sheet line could not be updated", "row")
                Return -1
            End If
            Return 0
        Catch ex As Exception
            appendError(ex.Message, "row")
            Return -1
        End Try

    End Function


    ''' <summary>
    ''' Saves a batch of rate changes for one sheet, with one procedure call per line. It then
    ''' reloads the header and lines so the client sees the stored values. The return values of the
    ''' per-line calls are not inspected.
    ''' </summary>
    Function saveAdjustments(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If checkAccess("", 0, "adminsetup_timeoptions", True) = False Then
            Return setResponseAccessDenied()
        End If

        ' The empty array is only a starting value and is replaced by parms("lines"). A
        ' zero-length lines array skips the loop and only reloads the data.
        Dim lines As Array = New [Object](-1) {}
        ' This method reads the sheet key from "rateSheetKey", not from "TitleRateSheetKey" as the
        ' other methods do.
        Dim titleRatesheetKey As Long = OverrideBlank(parms("rateSheetKey"), 0L)
        lines = CType(parms("lines"), Array)

        For i As Integer = 0 To lines.Length - 1
            d.RemoveParameters()
            d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, titleRatesheetKey)
            d.AddParameter("@TitleKey", SqlDbType.Int, lines(i)("TitleKey"))
            d.AddParameter("@HourlyRate", SqlDbType.Money, OverrideBlank(lines(i)("HourlyRate"), 0.0))
            d.ExecNonQuery("sptTitleRateSheetDetailInsert")
        Next

        d.RemoveParameters()
        d.AddParameter("@TitleRateSheetKey", titleRatesheetKey)
        addTable(d.ExecuteDataTable("sptTitleRateSheetGet"), "header")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@TitleRateSheetKey", titleRatesheetKey)
        addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a whole sheet by key. data("results") is True when the procedure returns 0 or more
    ''' and False when it returns a negative value.
    ''' </summary>
    Function deleteTitleRateSheetDetails(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If checkAccess("", 0, "adminsetup_timeoptions", True) = False Then
            Return setResponseAccessDenied()
        End If
        Dim TitleRateSheetKey As Long = OverrideBlank(parms("TitleRateSheetKey"), 0L)
        d.RemoveParameters()
        d.AddParameter("@TitleRateSheetKey", OverrideBlank(parms("TitleRateSheetKey"), 0L))
        d.ExecNonQuery("sptTitleRateSheetDelete")

        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    appendError((d.ReturnValue - 1).ToString, "row", TitleRateSheetKey, "adminTitleRateSheet")
                Case Else
            End Select
            data("results") = False
        Else
            data("results") = True
        End If

        Return setResponse()
    End Function

    Private Function deleteTitleRateSheetDetailLine(ByVal item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@TitleRateSheetKey", item("TitleypeKey"))
        d.ExecNonQuery("sptTitleRateSheetDelete")

        If d.ReturnValue < 0 Then
            appendError((d.ReturnValue - 1).ToString, "row", item("TitleKey"), "adminActivityType")
            Return False
        End If
        Return True
    End Function

#Region "Export and Import"
    ''' <summary>
    ''' Exports the sheet's rows as CSV. ImportX builds the base export SQL from the request, this
    ''' method appends a filter on the sheet key, and the resulting table is converted to CSV under
    ''' data("fileData"). It requires the dataexchange right.
    ''' </summary>
    Function exportTitleRateSheet(ByVal request As ASObject)
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If hasRight("dataexchange") = False Then
            Return setResponseAccessDenied()
        End If

        Dim TitleRateSheetKey As Long = OverrideBlank(parms("TitleRateSheetKey"), 0L)


        Dim c As New WJAPP.Admin.ImportX
        Dim sb As New System.Text.StringBuilder
        Dim sql As String

        sql = c.generateExportSQL(request, sb)
        d.RemoveParameters()
        d.AddParameter("titleRateSheetKey", SqlDbType.Int, TitleRateSheetKey.ToString)
        ' The appended AND needs the generated SQL to already end inside a WHERE clause. The key
        ' travels as a parameter, so its value never becomes part of the SQL text.
        sql = sql & " AND TitleRateSheetKey = @titleRateSheetKey"
        dt = d.ExecuteDataTable(CommandType.Text, sql)
        Dim csv As String = c.generateExportCsv(dt, sb)
        data.Add("fileData", csv)


        Return setResponse()
    End Function

#Region "EDI"

    ''' <summary>
    ''' Saves the header and lines in one call. updateTitleRateSheet must run first, because it
    ''' leaves the sheet key in response("key"). That key is then written into every inserted line
    ''' before updateTitleRateSheetDetails saves them. The rights checks happen inside the two
    ''' called methods.
    ''' </summary>
    Function updateEDI(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If
        Dim rateSheetKey As Object
        Dim r As ASObject
        r = updateTitleRateSheet(request)
        rateSheetKey = response("key")
        ' Only the insertedItems collection of the lines payload is given the key here.
        For Each a As ASObject In parms("lines")("insertedItems")
            a("TitleRateSheetKey") = rateSheetKey
        Next
        updateTitleRateSheetDetails(request)
        data.Add("TitleRateSheetKey", rateSheetKey)
        Return setResponse()
    End Function

#End Region

    ''' <summary>
    ''' Import preparation. For the header, the name must be at most 100 characters and Active must
    ''' be a boolean. For lines, the entered title is resolved to a TitleKey for the company through
    ''' validTitle and stored with setEntityKey, and HourlyRate must be numeric. Returns True only
    ''' when no row errors were recorded.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        With validation
            If .fieldScope = Validation.ValidationFieldScope.Header Then
                .validLength("RateSheetName", 100L)
                .validBoolean("Active")
            Else
                Dim F As New GALTEVIO.Framework.Functions
                Dim s As String = .getFieldValue("TitleKey")
                Dim key As Long = F.validTitle(.companyKey, s)
                .setEntityKey("TitleKey", key, False, "")

                .validNumber("HourlyRate")

            End If
        End With

        Return Not validation.rowErrorsExist
    End Function
    ''' <summary>
    ''' Required fields depend on the scope: the header needs RateSheetName, and each line needs
    ''' TitleKey and HourlyRate.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            If .fieldScope = Validation.ValidationFieldScope.Header Then
                .required("RateSheetName")
            Else
                .required("TitleKey")
                .required("HourlyRate")

            End If
        End With

        Return Not validation.rowErrorsExist
    End Function

#End Region

End Class
#End Region

#Region "Billing Group"

''' <summary>
''' Handles billing group requests: listing, batch save and delete, lookup by key or code, a
''' single-record EDI save and import validation.
''' </summary>
Public Class BillingGroupX
    Inherits RemoteObjectHandler
    Implements IValidation
#Region "Billing Group List"
    ''' <summary>
    ''' Calls packageSetup only when loaded("loaded") is false. The list comes from the generic
    ''' spInitLoad procedure, called with the list name tBillingGroup, a null CheckTime and the
    ''' current company and user.
    ''' </summary>
    Function loadBillingGroups(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then
            Return response
        End If

        If checkAccess("", 0, "adminsetup_billing", True) = False Then
            Return setResponseAccessDenied()
        End If

        Dim companySettings As String = "UseGLCompany,RequireGLCompany"
        Dim htmlFileRef As String = "billingGroupSetup"

        Const packageAlias As String = "spInitLoad"

        If Not loaded("loaded") Then
            packageSetup(data, "", "", companySettings, htmlFileRef)
        End If

        d.RemoveParameters()
        d.AddParameter("@List", "tBillingGroup")
        d.AddParameter("@CheckTime", DBNull.Value)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        addTable(d.ExecuteDataTable(packageAlias), "list")

        Return setResponse()
    End Function
#End Region

#Region "Update Billing Group"
    ''' <summary>
    ''' Sends the "lines" payload through updateDM keyed by BillingGroupKey. The same routine
    ''' handles inserted and updated rows. The right is checked with hasRight, not checkAccess.
    ''' </summary>
    Function updateData(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If


        If hasRight("adminsetup_billing") = False Then
            Return setResponseAccessDenied()
        End If

        response("keyMap") = updateDM(parms("lines"), "lines", "BillingGroupKey", AddressOf updateBillingGroup, AddressOf updateBillingGroup, AddressOf deleteBillingGroup)

        Return setResponse()
    End Function
#End Region

#Region "Save Billing Group Item"
    ''' <summary>
    ''' Saves one billing group, sending a blank key as 0. The procedure's return value is the group
    ''' key. Negative results -1 to -4 are passed to appendError as codes with the row key and the
    ''' adminBillingGroup context, and any other negative value gets a generic message.
    ''' </summary>
    Private Function updateBillingGroup(ByVal dataItem As ASObject) As Long
        Try
            d.RemoveParameters()
            d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, OverrideBlank(dataItem("BillingGroupKey"), 0L))
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(dataItem("GLCompanyKey")))
            d.AddParameter("@BillingGroupCode", SqlDbType.VarChar, 200, dataItem("BillingGroupCode"))
            d.AddParameter("@Description", SqlDbType.VarChar, 200, DBValue(dataItem("Description")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(dataItem("Active")))
            d.AddParameter("@Comments", DBValue(dataItem("Comments")))
            d.ExecNonQuery("sptBillingGroupUpdate")

            Dim newKey As Long = d.ReturnValue

            If newKey < 0 Then
                Select Case newKey
                    Case -1
                        appendError(-1, "row", OverrideBlank(dataItem("BillingGroupKey"), 0L), "adminBillingGroup")

                    Case -2
                        appendError(-2, "row", OverrideBlank(dataItem("BillingGroupKey"), 0L), "adminBillingGroup")

                    Case -3
                        appendError(-3, "row", OverrideBlank(dataItem("BillingGroupKey"), 0L), "adminBillingGroup")

                    Case -4
                        appendError(-4, "row", OverrideBlank(dataItem("BillingGroupKey"), 0L), "adminBillingGroup")

                    Case Else
                        appendError("Error saving this record.", "row", OverrideBlank(dataItem("BillingGroupKey"), 0L), "adminBillingGroup")

                End Select
            End If

            ' The value is stored and returned even when negative, so updateDM receives the error
            ' code. For example, a result of -2 logs code -2 and returns -2.
            data("BillingGroupKey") = newKey
            response("BillingGroupKey") = newKey
            Return newKey

        Catch ex As Exception
            appendError(ex.Message, "row")
            Return -1
        End Try
    End Function
#End Region

#Region "Delete Billing Group"
    ''' <summary>
    ''' Deletes one billing group. Results -1 to -3 are reported as coded errors under
    ''' adminBillingGroupDelete, and any other negative value gets a generic message.
    ''' </summary>
    Private Function deleteBillingGroup(ByVal dataItem As ASObject) As Boolean
        'return true if deleted from database in this method; false if "inactivated" or do not want remove if from collection
        Dim key As Long = OverrideBlank(dataItem("BillingGroupKey"))
        d.RemoveParameters()
        d.AddParameter("@BillingGroupKey", key)

        d.ExecNonQuery("sptBillingGroupDelete")

        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    appendError(-1, "row", key, "adminBillingGroupDelete")
                Case -2
                    appendError(-2, "row", key, "adminBillingGroupDelete")
                Case -3
                    appendError(-3, "row", key, "adminBillingGroupDelete")
                Case Else
                    appendError("Error deleting this record.", "row", key, "adminBillingGroupDelete")
            End Select

            Return False
        Else
            Return True     'return true as we  are going to remove it
        End If
    End Function
#End Region

#Region "Get Data"
    ''' <summary>
    ''' Looks up one billing group within the company, passing both a key (blank becomes 0) and a
    ''' code (blank becomes an empty string).
    ''' </summary>
    Function getData(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@BillingGroupKey", OverrideBlank(parms("billingGroupKey"), 0L))
        d.AddParameter("@BillingGroupCode", OverrideBlank(parms("billingGroupCode"), String.Empty))
        d.AddParameter("@CompanyKey", companyKey)

        dt = d.ExecuteDataTable("sptBillingGroupGet")

        Dim billingGroup As New ASObject

        ' Only a result of exactly one row fills billingGroup; no rows or several rows leave an
        ' empty ASObject.
        If dt.Rows.Count = 1 Then
            billingGroup = getASObjectFromDataRow(dt.Rows(0))
        End If

        data.Add("billingGroup", billingGroup)

        Return response
    End Function
#End Region

#Region "EDI"
    ''' <summary>
    ''' Saves the single billing group in parms("billingGroup") through the same path as the batch
    ''' save. It wraps the group in a DataManager keyed by BillingGroupKey and sends that payload as
    ''' parameters.lines on a new request to updateData, whose result replaces response.
    ''' </summary>
    Function updateEDI(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then
            Return response
        End If

        Dim manager As New DataManager
        Dim list As New List(Of ASObject)

        list.Add(parms("billingGroup"))

        manager.loadFromListOfObject(list, "BillingGroupKey")

        ' The new request carries only the current company and user, and its parameters are
        ' cleared before the lines payload is set.
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        req.clearParams()
        req("parameters")("lines") = manager.toASObject()

        response = updateData(req) 'run the update so we can get the billingGroupKey
        ' Without a key map the response from updateData is returned as it is.
        If response("keyMap") Is Nothing Then Return response
        ' A non-empty key map gives the key through its "0" entry's NewKey. Otherwise the key from
        ' the incoming group is returned, when the list has an entry.
        If response("keyMap").Length > 0 Then
            response.Add("billingGroupKey", response("keyMap")("0").NewKey)
        Else
            If list.Count > 0 Then
                response.Add("billingGroupKey", list(0)("BillingGroupKey"))
            End If
        End If

        Return response
    End Function
#End Region

#Region "Prep Validate"
    ''' <summary>
    ''' Import preparation: the code and description are limited to 200 characters, and Active must
    ''' be a boolean. The GL company value is resolved to a key with the user-restricted lookup when
    ''' .s.RestrictToGLCompany is set, and with the plain company lookup otherwise. The key is then
    ''' stored with setEntityKey.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim functions As New GALTEVIO.Framework.Functions

        With validation
            .validLength("BillingGroupCode", 200L)
            .validLength("Description", 200L)
            .validBoolean("Active")

            Dim glCompanyKey As Long

            If .s.RestrictToGLCompany Then
                glCompanyKey = functions.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
            Else
                glCompanyKey = functions.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
            End If

            .setEntityKey("GLCompanyKey", glCompanyKey)

        End With

        Return Not validation.rowErrorsExist

    End Function

    ''' <summary>
    ''' BillingGroupCode is always required. GLCompanyKey is required only when
    ''' .s.RequireGLCompanies is set.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            .required("BillingGroupCode")
            If .s.RequireGLCompanies Then
                .required("GLCompanyKey")
            End If
        End With

        Return Not validation.rowErrorsExist
    End Function
#End Region
End Class
#End Region 'End billing group class

End Namespace
