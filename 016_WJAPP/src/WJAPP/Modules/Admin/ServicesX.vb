' Serves the admin screens for services and time rate sheets, and provides import validation for
' services. Each public entry point follows the same path: it calls initRequest, checks the
' "adminsetup_timeoptions" right, runs stored procedures through the shared data accessor da,
' places results in data or response, and returns setResponse. Parameters are cleared with
' RemoveParameters before every procedure call because da is reused for each call. The multi-line
' saves, updateService and updateServiceRateSheetDetails, pass each line to updateDM with the
' private per-line callbacks. prepImport and validateData are the IValidation hooks used when
' services are imported.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataManager
Imports GALTEVIO.Framework.ApplicationBase
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Utilities
Imports System.Web
Imports Google.Ads.Common
Imports GALTEVIO.Framework.Integration
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Admin
Public Class ServicesX
    Inherits RemoteObjectHandler
    Implements IValidation


    ''' <summary>
    ''' Defaults to False and is changed only through the Boolean constructor.
    ''' </summary>
    Private _forAPI As Boolean = False

    Public Sub New()

    End Sub

    Public Sub New(ByVal forAPI As Boolean)
        _forAPI = forAPI
    End Sub

    Public Function loadServices(ByVal request As ASObject) As ASObject
        ' If initRequest fails, Response is returned as it stands and no access check or query
        ' runs.
        If Not Me.initRequest(request) Then Return Response

        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        ' Loads the listed user settings, rights and setup flags into data before the service list
        ' is added.
        packageSetup(data, , "adminUserSettings,adminsetup_glcompanyaccess", "RestrictToGLCompany,UseGLCompany,ShowInactiveInCriteria,UseClass,UseDepartment,ShowICTSetup,AvalaraEnabled", "serviceSetup")

        With Me.da
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            ' Only the first table of the returned dataset is sent to the client, under the name
            ' "list".
            Dim ds As DataSet = .ExecuteDataset("sptServiceGetAllDetails")
            addTable(ds.Tables(0), "list")

        End With

        Return Me.setResponse()

    End Function

    Public Function getData(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return Response

        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        packageSetup(data, , "adminUserSettings", "RestrictToGLCompany,UseGLCompany,ShowInactiveInCriteria,UseClass,UseDepartment", "serviceSetup")

        With Me.da
            .RemoveParameters()
            ' Both the key and the code from parms go to the procedure, so the client may supply
            ' either one.
            .AddParameter("@ServiceKey", parms("serviceKey"))
            .AddParameter("@ServiceCode", parms("serviceCode"))
            .AddParameter("@CompanyKey", companyKey)
            Dim dt As DataTable = .ExecuteDataTable("sptServiceGet")
            ' Only the first matching row becomes the "service" object. If no row matches, data
            ' gets no "service" entry and the response still succeeds.
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.Rows(0)
                Dim item As New ASObject
                item = util.getASObjectFromDataRow(dr)
                data.Add("service", item)
            End If
        End With

        Return Me.setResponse

    End Function

    Public Function updateService(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return Response
        If Not Me.hasRight("adminsetup_timeoptions") Then Return Me.setResponseAccessDenied()
        ' updateServiceLine is passed in both update-callback slots, so new and existing lines
        ' take one path. The key each call returns is what goes into the key map sent back as
        ' "keyMap".
        response("keyMap") = updateDM(parms("lines"), "lines", "ServiceKey", New UpdateMethodCall(AddressOf updateServiceLine), New UpdateMethodCall(AddressOf Me.updateServiceLine), New DeleteMethodCall(AddressOf Me.deleteServiceLine))
        Return Me.setResponse
    End Function

    Private Function updateServiceLine(ByVal item As ASObject) As Long
        ' A missing or blank ServiceKey becomes 0. Here and in the update below, 0 is used for a
        ' line that has no stored key yet.
        Dim serviceKey As Long = util.OverrideBlank(item("ServiceKey"), CLng(0), "")
        Dim tDataRow As DataRow

        ' Reads the stored row before the update so its old AvalaraTaxCodeKey can be compared with
        ' the incoming one afterwards. If this read came after sptServiceUpdate, the change log
        ' below would never see a difference.
        With Me.da
            .RemoveParameters()
            .AddParameter("@ServiceKey", serviceKey)
            tDataRow = .ExecuteDataRow("sptServiceGet")
        End With

        Dim effect As String = ""

        With Me.da
            .RemoveParameters()
            ' The key is normalised again rather than reusing serviceKey, but it gives the same
            ' value.
            .AddParameter("@ServiceKey", SqlDbType.Int, 16, util.OverrideBlank(item("ServiceKey"), CLng(0), ""))
            .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            .AddParameter("@ServiceCode", item("ServiceCode"))
            .AddParameter("@Description", item("Description"))
            ' A blank hourly rate is sent as zero, not as NULL.
            .AddParameter("@HourlyRate1", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate1"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate2", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate2"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate3", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate3"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate4", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate4"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate5", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate5"), Decimal.Zero, , 5))
            .AddParameter("@Active", SqlDbType.TinyInt, 4, util.DBValue(item("Active")))
            .AddParameter("@Description1", util.DBValue(item("Description1")))
            .AddParameter("@Description2", util.DBValue(item("Description2")))
            .AddParameter("@Description3", util.DBValue(item("Description3")))
            .AddParameter("@Description4", util.DBValue(item("Description4")))
            .AddParameter("@Description5", util.DBValue(item("Description5")))
            ' WorkTypeKey, DepartmentKey, GLAccountKey and ClassKey are passed through DBValue
            ' with 0 as the second argument.
            .AddParameter("@WorkTypeKey", SqlDbType.Int, 4, util.DBValue(item("WorkTypeKey"), 0))
            .AddParameter("@DepartmentKey", SqlDbType.Int, 4, util.DBValue(item("DepartmentKey"), 0))
            .AddParameter("@GLAccountKey", SqlDbType.Int, 4, util.DBValue(item("GLAccountKey"), 0))
            .AddParameter("@ClassKey", SqlDbType.Int, 4, util.DBValue(item("ClassKey"), 0))
            .AddParameter("@HourlyCost", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyCost"), Decimal.Zero, , 2))
            ' A blank Taxable or Taxable2 flag is sent as 0.
            .AddParameter("@Taxable", SqlDbType.TinyInt, 4, util.OverrideBlank(item("Taxable"), 0, ""))
            .AddParameter("@Taxable2", SqlDbType.TinyInt, 4, util.OverrideBlank(item("Taxable2"), 0, ""))

            .AddParameter("@AvalaraTaxCodeKey", util.DBValue(item("AvalaraTaxCodeKey")))
            ' A blank ServiceColor is sent as an empty string.
            .AddParameter("@ServiceColor", util.OverrideBlank(item("ServiceColor"), "", ""))
            .ExecNonQuery("sptServiceUpdate")

            ' A negative return value is an error code, which is passed to appendError as text. A
            ' zero or positive value is the service key, which is used below and returned to
            ' updateDM.
            Dim ret As Long = .ReturnValue
            If ret < 0 Then
                appendError(.ReturnValue.ToString, "row", item("ServiceKey"), "adminService")
            Else
                If Not tDataRow Is Nothing Then
                    ' Change logging runs only when the service existed before the update and its
                    ' Avalara code key differs from the incoming one. For example, old 3 and new 7
                    ' logs "changed from", old 3 and new 0 logs "was removed", and old 0 and new 7
                    ' logs "was updated to".
                    If util.OverrideBlank(tDataRow("AvalaraTaxCodeKey"), 0, "") <> util.OverrideBlank(item("AvalaraTaxCodeKey"), CLng(0), "") Then

                        ' This branch covers a service that already had a tax code. The inner test
                        ' decides between a replacement and a removal.
                        If util.OverrideNull(item("AvalaraTaxCodeKey"), CLng(0)) <> util.OverrideNull(tDataRow("AvalaraTaxCodeKey"), CLng(0)) And util.OverrideBlank(tDataRow("AvalaraTaxCodeKey"), 0, "") > 0 Then
                            If util.OverrideBlank(item("AvalaraTaxCodeKey"), CLng(0), "") > 0 Then
                                effect = "Avalara Tax Code was changed from '" & GetAvalaraTaxCode(util.OverrideBlank(tDataRow("AvalaraTaxCodeKey"), CLng(0), "")) & "' to '" & GetAvalaraTaxCode(util.OverrideBlank(item("AvalaraTaxCodeKey"), CLng(0), "")) & "'"
                            Else
                                effect = "Avalara Tax Code '" & GetAvalaraTaxCode(util.OverrideBlank(tDataRow("AvalaraTaxCodeKey"), CLng(0), "")) & "' was removed"
                            End If
                            ' The audit entry is written against the service key, and the service
                            ' Description is stored with it as the entity label.
                            LogEvent(companyKey, userKey, "Service", util.OverrideBlank(item("ServiceKey"), CLng(0), ""), "Avalara Tax Code Changed", 0, effect, CStr(util.DBValue(item("Description"))))
                        End If

                        ' This branch covers a service that had no tax code before, so only the
                        ' new code is named.
                        If util.OverrideNull(item("AvalaraTaxCodeKey"), CLng(0)) <> util.OverrideNull(tDataRow("AvalaraTaxCodeKey"), CLng(0)) And util.OverrideBlank(tDataRow("AvalaraTaxCodeKey"), 0, "") = 0 Then
                            effect = "Avalara Tax Code was updated to '" & GetAvalaraTaxCode(util.OverrideBlank(item("AvalaraTaxCodeKey"), CLng(0), "")) & "'"
                            LogEvent(companyKey, userKey, "Service", util.OverrideBlank(item("ServiceKey"), CLng(0), ""), "Avalara Tax Code Changed", 0, effect, CStr(util.DBValue(item("Description"))))
                        End If
                    End If
                End If
            End If
            ' GL company access rows are rewritten only after a successful save, and they use the
            ' returned key so that newly inserted services get their links too. GLCompanyKeys is
            ' passed as a string through CStr.
            If ret >= 0 Then
                updateChildEntityTable("tGLCompanyAccess", "tService", ret, "GLCompanyKey", CStr(item("GLCompanyKeys")))
            End If
            Return ret
        End With

    End Function

    ''' <summary>
    ''' Deletes one service for updateDM. A negative return code is reported as a row error, and on
    ''' success data gets the "deletedComplete" flag set.
    ''' </summary>
    Public Sub deleteServiceLine(ByVal item As ASObject)
        With Me.da
            .RemoveParameters()
            .AddParameter("@ServiceKey", item("ServiceKey"))
            .ExecNonQuery("sptServiceDelete")
            If .ReturnValue < 0 Then
                appendError(.ReturnValue.ToString, "row", item("ServiceKey"), "adminServiceDelete")
            Else
                data("deletedComplete") = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' Swaps one service for another through sptServiceReplace, after checking that both keys
    ''' belong to the current company.
    ''' </summary>
    Public Function serviceReplaceUpdate(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        If Not Me.hasRight("adminsetup_timeoptions") Then Return Me.setResponseAccessDenied()

        ' A blank key becomes 0, and such a request is denied by the ownership check unless the
        ' company list contains ServiceKey 0.
        Dim selectedServiceKey As Long = util.OverrideBlank(parms("SelectedServiceKey"), CLng(0), "")
        Dim newServiceKey As Long = util.OverrideBlank(parms("NewServiceKey"), CLng(0), "")
        With Me.da
            ' Both services must be listed for the current company.
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            ' Loads the company's full service list so it can be searched locally before anything
            ' is replaced.
            Dim owned As DataTable = .ExecuteDataset("sptServiceGetAllDetails").Tables(0)
            ' The filter is built from Long values, so only a number goes into each Select
            ' expression. Either key missing from the list ends the request as access denied.
            If owned.Select("ServiceKey = " & selectedServiceKey.ToString).Length = 0 OrElse owned.Select("ServiceKey = " & newServiceKey.ToString).Length = 0 Then Return setResponseAccessDenied()
            .RemoveParameters()
            .AddParameter("@ServiceKey", selectedServiceKey)
            .AddParameter("@ReplaceByServiceKey", newServiceKey)
            ' Receives the replaced key and the replacing key, and the response returns right
            ' after this call.
            .ExecNonQuery("sptServiceReplace")
        End With
        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a single service sent under parms("services"), using the same procedure as
    ''' updateServiceLine.
    ''' </summary>
    Public Function updateEDI(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return Response
        If Not Me.hasRight("adminsetup_timeoptions") Then Return Me.setResponseAccessDenied()

        Dim item As ASObject = CType(parms("services"), ASObject)

        With Me.da
            .RemoveParameters()
            .AddParameter("@ServiceKey", SqlDbType.Int, 16, util.OverrideBlank(item("ServiceKey"), CLng(0), ""))
            .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            .AddParameter("@ServiceCode", item("ServiceCode"))
            .AddParameter("@Description", item("Description"))
            .AddParameter("@HourlyRate1", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate1"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate2", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate2"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate3", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate3"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate4", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate4"), Decimal.Zero, , 5))
            .AddParameter("@HourlyRate5", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyRate5"), Decimal.Zero, , 5))
            .AddParameter("@Active", SqlDbType.TinyInt, 4, util.DBValue(item("Active")))
            .AddParameter("@Description1", util.DBValue(item("Description1")))
            .AddParameter("@Description2", util.DBValue(item("Description2")))
            .AddParameter("@Description3", util.DBValue(item("Description3")))
            .AddParameter("@Description4", util.DBValue(item("Description4")))
            .AddParameter("@Description5", util.DBValue(item("Description5")))
            .AddParameter("@WorkTypeKey", SqlDbType.Int, 4, util.DBValue(item("WorkTypeKey"), 0))
            .AddParameter("@DepartmentKey", SqlDbType.Int, 4, util.DBValue(item("DepartmentKey"), 0))
            ' The GL account is read from the SalesAccountKey field here, where updateServiceLine
            ' reads GLAccountKey.
            .AddParameter("@GLAccountKey", SqlDbType.Int, 4, util.DBValue(item("SalesAccountKey"), 0))
            .AddParameter("@ClassKey", SqlDbType.Int, 4, util.DBValue(item("ClassKey"), 0))
            .AddParameter("@HourlyCost", SqlDbType.Money, 8, util.OverrideBlank(item("HourlyCost"), Decimal.Zero, , 2))
            .AddParameter("@Taxable", SqlDbType.TinyInt, 4, util.OverrideBlank(item("Taxable"), 0, ""))
            .AddParameter("@Taxable2", SqlDbType.TinyInt, 4, util.OverrideBlank(item("Taxable2"), 0, ""))
            ' No Avalara tax code or ServiceColor is sent in this call, and no change log or GL
            ' company access update follows.
            .ExecNonQuery("sptServiceUpdate")

            Dim ret As Long = .ReturnValue
            If ret < 0 Then
                appendError(.ReturnValue.ToString, "row", item("ServiceKey"), "adminService")
            End If
            ' "serviceKey" is added to the response whatever the outcome, so on failure it carries
            ' the negative error code.
            response.Add("serviceKey", ret)
        End With

        Return Me.setResponse()

    End Function


    '************************ Service Rate Sheets **********************************************
    Public Function loadServiceRateSheets(ByVal request As ASObject) As ASObject
        ' Returns the company's rate sheet list together with the setup package for the rate sheet
        ' screen.
        If Not Me.initRequest(request) Then Return response

        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        packageSetup(data, , "adminsetup_timeoptions", , "adminServiceRateSheet")

        With Me.da
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            Dim dt As DataTable = .ExecuteDataTable("sptTimeRateSheetGetList")
            addTable(dt, "list")
        End With

        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Inserts or updates a rate sheet header, then returns the detail rates for the resulting key
    ''' in the same response.
    ''' </summary>
    Public Function updateServiceRateSheet(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        If Not Me.hasRight("adminsetup_timeoptions") Then Return Me.setResponseAccessDenied()
        Dim item As ASObject = CType(parms("rateSheet"), ASObject)

        Try
            With Me.da
                .RemoveParameters()
                .AddParameter("@TimeRateSheetKey", SqlDbType.Int, , util.OverrideBlank(item("TimeRateSheetKey"), CLng(0), ""))
                .AddParameter("@RateSheetName", SqlDbType.VarChar, 100, util.DBValue(item("RateSheetName")))
                .AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
                .AddParameter("@Active", SqlDbType.TinyInt, , util.DBValue(item("Active")))
                .ExecNonQuery("sptTimeRateSheetUpdate")
                ' A negative return value gives a fixed message instead of a coded one, and "key"
                ' is set only on success.
                If .ReturnValue < 0 Then
                    appendError("This Rate Sheet could not be updated", "row", "", "")
                Else
                    response("key") = .ReturnValue
                End If
                ' The return value is copied into data and used for the detail reload even when it
                ' is negative.
                Dim rateSheetKey As Long = .ReturnValue
                data("TimeRateSheetKey") = rateSheetKey
                data("CompanyKey") = companyKey

                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@TimeRateSheetKey", rateSheetKey)
                ' Reloads the detail lines for the sheet so the client gets them under "lines"
                ' right after saving.
                addTable(.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines")
            End With
        Catch e As Exception
            appendError(e.Message, "row", "", "")
        End Try

        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Returns one rate sheet, with its header from sptTimeRateSheetGet and its per-service rates
    ''' under "lines".
    ''' </summary>
    Public Function loadServiceRateSheetDetails(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response

        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()

        packageSetup(data, , "adminsetup_timeoptions", , "adminServiceRateSheetDetails")
        ' A blank key becomes 0.
        Dim rateSheetKey As Long = util.OverrideBlank(parms("TimeRateSheetKey"), CLng(0), "")
        With Me.da
            .RemoveParameters()
            .AddParameter("@TimeRateSheetKey", rateSheetKey)
            addTable(.ExecuteDataTable("sptTimeRateSheetGet"), "header")
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@TimeRateSheetKey", rateSheetKey)
            addTable(.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines")
        End With

        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Deletes a whole rate sheet and reports the outcome in data("results").
    ''' </summary>
    Public Function deleteServiceRateSheetDetails(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response

        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()
        Dim rateSheetKey As Long = util.OverrideBlank(parms("TimeRateSheetKey"), CLng(0), "")
        With Me.da
            .RemoveParameters()
            .AddParameter("@TimeRateSheetKey", util.OverrideBlank(parms("TimeRateSheetKey"), CLng(0), ""))
            .ExecNonQuery("sptTimeRateSheetDelete")
            ' A return of -1 sets results to False but adds no error message. Any other negative
            ' code is shifted down by one before it becomes the message code, so -3 is reported as
            ' "-4".
            If (.ReturnValue < 0) Then
                Select Case .ReturnValue
                    Case -1
                    Case Else
                        appendError((.ReturnValue - 1).ToString, "row", rateSheetKey, "adminServiceRateSheet")
                End Select
                data("results") = False
            Else
                data("results") = True
            End If
        End With
        Return Me.setResponse

    End Function


    ''' <summary>
    ''' Saves rate sheet detail lines through updateDM, keyed by ServiceKey, so each line's key map
    ''' entry is its service key.
    ''' </summary>
    Public Function updateServiceRateSheetDetails(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        If Not Me.checkAccess(, , "adminsetup_timeoptions") Then Return Me.setResponseAccessDenied
        response("keyMap") = updateDM(parms("lines"), "lines", "ServiceKey", New UpdateMethodCall(AddressOf updateServiceRateSheetDetailLine), New UpdateMethodCall(AddressOf Me.updateServiceRateSheetDetailLine), New DeleteMethodCall(AddressOf Me.deleteServiceRateSheetDetailLine))
        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Returns False after adding a row error whose code is the return value minus one, and returns
    ''' True otherwise.
    ''' </summary>
    Private Function deleteServiceRateSheetDetailLine(ByVal item As ASObject)
        With Me.da
            .RemoveParameters()
            .AddParameter("@TimeRateSheetKey", item("ActivityTypeKey"))
            .ExecNonQuery("sptTimeRateSheetDelete")
            If .ReturnValue < 0 Then
                appendError((.ReturnValue - 1).ToString, "row", item("ActivityTypeKey"), "adminActivityType")
                Return False
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Writes one service's rates for a rate sheet. Success means a return value of exactly 0, and
    ''' then the line's ServiceKey is returned as its key for the key map.
    ''' </summary>
    Private Function updateServiceRateSheetDetailLine(ByVal item As ASObject) As Long
        Try
            With Me.da
                .RemoveParameters()
                ' This AddParameter overload takes a name, a type and a value, with no size.
                .AddParameter("@TimeRateSheetKey", SqlDbType.Int, item("TimeRateSheetKey"))
                .AddParameter("@ServiceKey", SqlDbType.Int, item("ServiceKey"))
                ' Blank rates default to a zero Double here, not a Decimal.
                .AddParameter("@HourlyRate1", SqlDbType.Money, util.OverrideBlank(item("Rate1"), CDbl(0), , 5))
                .AddParameter("@HourlyRate2", SqlDbType.Money, util.OverrideBlank(item("Rate2"), CDbl(0), , 5))
                .AddParameter("@HourlyRate3", SqlDbType.Money, util.OverrideBlank(item("Rate3"), CDbl(0), , 5))
                .AddParameter("@HourlyRate4", SqlDbType.Money, util.OverrideBlank(item("Rate4"), CDbl(0), , 5))
                .AddParameter("@HourlyRate5", SqlDbType.Money, util.OverrideBlank(item("Rate5"), CDbl(0), , 5))
                .ExecNonQuery("sptTimeRateSheetDetailInsert")
                Dim ret As Long = .ReturnValue
                If ret = 0 Then
                    data("ServiceKey") = item("ServiceKey")
                    ' The ServiceKey of the last successful line is also copied into data.
                    Return CLng(item("ServiceKey"))
                Else
                    appendError("This Rate Sheet detail could not be updated", "row", "", "")
                    ' -1 tells updateDM that the line failed, both here and when an exception is
                    ' caught below.
                    Return -1
                End If
            End With
        Catch e As Exception
            appendError(e.Message, "row", "", "")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Applies bulk rate changes to one rate sheet, then returns the refreshed header and lines in
    ''' the same shape as loadServiceRateSheetDetails.
    ''' </summary>
    Public Function saveAdjustments(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        If Not checkAccess(, , "adminsetup_timeoptions") Then Return setResponseAccessDenied()
        ' This empty array is replaced at once by the lines cast from parms.
        Dim adjustments As Array = New Object() {}
        Dim rateSheetKey As Long = util.OverrideBlank(parms("rateSheetKey"), CLng(0), "")
        adjustments = CType(parms("lines"), Array)
        Dim i As Integer
        ' Each line is written with sptTimeRateSheetDetailInsert under the single rateSheetKey
        ' from parms, and the per-line return values are not inspected. An empty array skips
        ' straight to the reload.
        For i = 0 To adjustments.Length - 1
            With Me.da
                .RemoveParameters()
                .AddParameter("@TimeRateSheetKey", SqlDbType.Int, rateSheetKey)
                .AddParameter("@ServiceKey", SqlDbType.Int, adjustments(i)("ServiceKey"))
                .AddParameter("@HourlyRate1", SqlDbType.Money, util.OverrideBlank(adjustments(i)("Rate1"), CDbl(0), , 5))
                .AddParameter("@HourlyRate2", SqlDbType.Money, util.OverrideBlank(adjustments(i)("Rate2"), CDbl(0), , 5))
                .AddParameter("@HourlyRate3", SqlDbType.Money, util.OverrideBlank(adjustments(i)("Rate3"), CDbl(0), , 5))
                .AddParameter("@HourlyRate4", SqlDbType.Money, util.OverrideBlank(adjustments(i)("Rate4"), CDbl(0), , 5))
                .AddParameter("@HourlyRate5", SqlDbType.Money, util.OverrideBlank(adjustments(i)("Rate5"), CDbl(0), , 5))
                .ExecNonQuery("sptTimeRateSheetDetailInsert")
            End With
        Next
        ' The reload runs after the loop, so the returned rates include every adjustment just
        ' written.
        With Me.da
            .RemoveParameters()
            .AddParameter("@TimeRateSheetKey", rateSheetKey)
            addTable(.ExecuteDataTable("sptTimeRateSheetGet"), "header")
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@TimeRateSheetKey", rateSheetKey)
            addTable(.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines")
        End With
        Return Me.setResponse()
    End Function


    ''' <summary>
    ''' Checks each imported service row for field lengths, numeric values and booleans. It then
    ''' replaces the lookup fields with keys resolved for the company and returns True only when the
    ''' row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation
            .validLength("ServiceCode", 50)
            .validLength("Description", 100)
            .validNumber("HourlyRate1")
            .validNumber("HourlyRate2")
            .validNumber("HourlyRate3")
            .validNumber("HourlyRate4")
            .validNumber("HourlyRate5")
            .validBoolean("Active")
            .validLength("Description1", 100)
            .validLength("Description2", 100)
            .validLength("Description3", 100)
            .validLength("Description4", 100)
            .validLength("Description5", 100)
            ' ValidBillingItem takes the field value first and the company second, which is the
            ' opposite order from the other lookups below.
            .setEntityKey("WorkTypeKey", ValidBillingItem(.getFieldValue("WorkTypeKey"), .companyKey))
            .validLength("InvoiceDescription", 100)
            ' The imported SalesAccountKey is the field that updateEDI sends as the GL account.
            .setEntityKey("SalesAccountKey", ValidGLAccount(.companyKey, .getFieldValue("SalesAccountKey")))
            .setEntityKey("ClassKey", ValidClassID(.companyKey, .getFieldValue("ClassKey")))
            .validNumber("HourlyCost")
            .validBoolean("Taxable")
            .validBoolean("Taxable2")
            .setEntityKey("DepartmentKey", ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))
            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Runs after prepImport and requires only ServiceCode and Description. It returns True when
    ''' the row has no errors.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("ServiceCode")
            .required("Description")
            Return Not .rowErrorsExist
        End With
    End Function
End Class
End Namespace
