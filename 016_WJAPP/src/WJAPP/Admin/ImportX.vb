' Handles admin import and export requests: it lists import/export definitions and their fields,
' parses uploaded delimited files into column-mapped tables for the client to map, writes CSV
' exports, and runs a separate time-sync load. Uploaded files go through the nested Parse class.
' It reads the header line in setupTable and the data rows in addData. When header fields are
' given, it splits rows into header and detail tables keyed by a link column. Parse puts its
' tables and maps into this handler's response, and its own errors are copied back afterwards. The
' time-sync flow needs its calls in order: processLMTimeSyncFile empties and bulk-loads
' tLMTimeSync and creates a history record, then uploadLMTimeFileIntoWJ processes that table with
' the returned history key, records totals and archives the rows, while the status methods read
' the history or counts. Exports build a SELECT from the field definitions of one import/export
' key and format the rows through generateExportCsv.
Imports WJ = GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Data
Imports System.Math
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Net.Mail
Imports System
Namespace WJAPP.Admin
''' <summary>
''' Each public function takes the request object and returns response at once when initRequest
''' fails. Otherwise it ends with setResponse, so whatever was added to data or response reaches the
''' caller.
''' </summary>
Public Class ImportX
  Inherits WJ.RemoteObjectHandler

  Private fi
  Private columnMap As Array
  ''' <summary>
  ''' Mapping entries taken from the request's data.ImportMap, each an object with label, apiValue
  ''' and section. parseFile may append two hidden link-field entries before the array is handed to
  ''' Parse.
  ''' </summary>
  Private importMap As Array
  Private importParmsVal As String
  Private importParms As String()
  Private delimiter As String
  Private inclFieldNames As String
  Private importType As Integer
  Private fullPath As String

  ''' <summary>
  ''' Set by unpackImportParms to True whenever the request's headerFields array is non-empty. It
  ''' makes Parse build separate header and detail tables joined on linkField instead of one flat
  ''' table.
  ''' </summary>
  Private parentChildMode As Boolean
  Private linkField As String
  Private headerFields As Array


  ''' <summary>
  ''' Returns the module's setup data, the LMTimeSync customization flag and the rows of
  ''' sptImportExportGetList under the name list.
  ''' </summary>
  Public Function loadModule(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    ' Setup lists are packaged only while the module is not yet loaded. Later calls skip them but
    ' still refresh the customization flag and the list.
    If loaded("loaded") = False Then
      Dim setupTypes As String = "adminsetup_templates"
      Dim setupParameters As String = "MultiCurrency,UseGLCompany,RequireGLCompany,ShowProjectManager"
      packageSetup(data, "", setupTypes, setupParameters, "", "")
    End If
    data("hasLMTimeSyncCustomization") = hasCustomization("LMTimeSync")

    ' The location entry exists only for a development install; every other install omits the key
    ' entirely.
    If u.GetAppSetting("InstallLocation").ToLower = "development" Then
      data.Add("location", "wjapp")
    End If

    d.RemoveParameters(False)
    addTable(d.ExecuteDataTable("sptImportExportGetList"), "list", "")

    Return setResponse()
  End Function

  Public Function getImportExportDetailsByKey(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    d.RemoveParameters(False)
    ' A blank ImportExportKey becomes 0 instead of failing. This call also sends
    ' @ExcludeNullApiFieldName = 1, unlike generateExportSQL, which sends only the key.
    d.AddParameter("@ImportExportKey", u.OverrideBlank(parms("ImportExportKey"), 0, ""), WJ.DBType.BIGINT, 0)
    d.AddParameter("@ExcludeNullApiFieldName", 1, WJ.DBType.BIGINT, 0)
    addTable(d.ExecuteDataTable("sptImportExportDetailGet"), "detailFields", "")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Lists the fields of one import/export definition that are tied to a system setting and marks
  ''' each as required or not from the company's preference row.
  ''' </summary>
  Public Function getRequiredFieldsByPref(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim importExportKey As Long = u.OverrideBlank(parms("ImportExportKey"), 0, "")

    d.RemoveParameters(False)
    d.AddParameter("@ImportExportKey", importExportKey, 0, 0)
    Dim sql As String = "SELECT ApiFieldName,ImportExportFieldName, Section, SystemSettingFieldName"
    sql &= " FROM tImportExportDetail (nolock)"
    sql &= " WHERE ImportExportKey = @ImportExportKey"
    sql &= " AND SystemSettingFieldName IS NOT NULL"
    Dim dtList As DataTable = d.ExecuteDataTable(CommandType.Text, sql)

    Dim dr As DataRow = f.GetPreferenceRow(companyKey)
    dtList.columns.add("Required")
    For Each drr As DataRow In dtList.rows
      ' SystemSettingFieldName names a column of the preference row, so each such name must exist
      ' there. The field is required only when that column holds 1, and a null counts as 0.
      ' Example: a preference column holding 1 gives Required = 1, while a null or 0 gives
      ' Required = 0.
      If u.OverrideNull(dr.Item(drr.Item("SystemSettingFieldName")), 0) = 1 Then
        drr.Item("Required") = 1
      Else
        drr.Item("Required") = 0
      End If
    Next
    data.Add("requiredFieldsByPref", dtList)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Builds the list of custom-field choices for one or more entities, one object per field with a
  ''' label, an API value, an optional required flag and any extra properties given in the request.
  ''' </summary>
  Public Function getCustomFields(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim customFields As New ArrayList(300)
    Dim cf As ASObject
    Dim dr As DataRow
    Dim cfEntities As String = u.OverrideBlank(parms("cfEntities"))
    ' cfEntities is split on | into entity specs, and each spec on commas. For example,
    ' "Order,section:header|Client" asks for the fields of Order, each tagged with section =
    ' header, and the fields of Client with no extra properties.
    Dim cfeArray As String() = cfEntities.Split("|")
    Dim multiParm As String()
    Dim i, j As Integer
    Dim obj As New WJ.CustomFields

    For i = 0 To cfeArray.Length - 1
      d.RemoveParameters(False)
      multiParm = cfeArray(i).Split(",")

      dt = obj.getFieldDefinitions(companyKey, multiParm(0), -1)

      For Each dr In dt.Rows
        ' Fields with DisplayType 8 are left out of the list entirely.
        If dr("DisplayType") <> 8 Then
          cf = New ASObject
          cf.Add("label", "CF_" & multiParm(0) & "_" & dr("FieldName"))
          cf.Add("value", dr("APIFieldName"))
          If CBool(dr("Required")) Then cf.add("required", 1)

          For j = 1 To multiParm.Length - 1 'start at 1 b/c 0 is cfEntity type
            Dim subParm As String() = multiParm(j).Split(":")
            ' Only name:value pairs are copied onto the field object; a part without a colon is
            ' ignored.
            If subParm.Length > 1 Then
              cf.Add(subParm(0), subParm(1))
            End If
          Next

          ' Fields are de-duplicated by label, so the first object seen for a label is kept and a
          ' repeated entity in cfEntities adds nothing new.
          If getFieldIndex(customFields.ToArray, cf) = -1 Then
            customFields.Add(cf)
          End If
        End If
      Next
    Next
    response.Add("customFields", customFields)

    Return setResponse()
  End Function


  ''' <summary>
  ''' Returns the sync history rows, but only for companies that have the LMTimeSync customization;
  ''' others get the access-denied response.
  ''' </summary>
  Public Function loadLMTimeSyncHistory(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response
    If hasCustomization("LMTimeSync") = False Then Return setResponseAccessDenied()
    packageSetup(data, "", "", "", "oblania", "")

    d.RemoveParameters(False)
    Dim dt As DataTable = d.ExecuteDataTable("sptLMTimeSyncHistoryGet")

    data.Add("history", dt)
    Return setResponse()
  End Function

  ''' <summary>
  ''' Parses an uploaded time file and bulk-loads its first seven columns into tLMTimeSync. It then
  ''' records a history row and returns its key for uploadLMTimeFileIntoWJ.
  ''' </summary>
  Public Function processLMTimeSyncFile(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim parseResponseErrorMessage As String = ""
    Dim officeKey As Long = parms("officeKey")
    Dim year As Integer = parms("year")

    Try
      Dim fi As New Parse
      With fi
        .remoteObjectHandler = Me
        ' Delimiter 1 is a comma, and StringQualifier 1 turns quote handling off. A quote in the
        ' file is therefore kept as an ordinary character, and no record is continued onto the
        ' next line.
        .Delimiter = 1 'comma
        .StringQualifier = 1
        ' The first line is treated as field names, and the empty import map leaves every column
        ' unmapped. Columns are therefore named col_1, col_2 and so on in file order, which the
        ' bulk-copy mappings below depend on.
        .inclFieldNames = "true"
        .ImportFileName = resolveReportFile(Web.HttpContext.Current.Server.MapPath("../report_files"), parms("path"), parms("name"))
        ' Development and qa installs resolve the file under a fixed local report folder instead
        ' of the mapped site path; both go through the same folder check.
        If u.GetAppSetting("InstallLocation").ToLower = "development" Or
           u.GetAppSetting("InstallLocation").ToLower = "qa" Then
          .ImportFileName = resolveReportFile("C:\Evrebex\web\WJAPP\report_files", parms("path"), parms("name"))
        End If
        .importMap = New ArrayList().ToArray
        .parseFile()

        parseResponseErrorMessage = getResponseErrorMessage(.response)
      End With

    Catch ex As Exception
      parseResponseErrorMessage = "A problem was encountered when parsing this file."
    End Try

    ' The table is touched only when parsing produced no error message; otherwise that message is
    ' returned as the single error.
    If parseResponseErrorMessage.Length = 0 Then
      Try
        Dim query As String = "SELECT count(*) from tLMTimeSync"
        Dim startDate As DateTime = Date.Now
        ' This is the flat table Parse added to the response under the name table.
        Dim dt As DataTable = data("table")
        d.RemoveParameters(False)
        ' tLMTimeSync is emptied first, so the record count and the later run cover only this
        ' file's rows.
        d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE tLMTimeSync", True)

        d.Connection.Open()
        Dim bulkCopy As New SqlBulkCopy(d.Connection)
        bulkCopy.DestinationTableName = "dbo.tLMTimeSync"
        ' Columns are mapped by position in the file, so the file must list these seven fields in
        ' this order. col_0, which holds the parse status, and any column past col_7 are not
        ' copied.
        Dim colMap1 As New SqlBulkCopyColumnMapping("col_1", "PersNo")
        Dim colMap2 As New SqlBulkCopyColumnMapping("col_2", "EmployeeAppName")
        Dim colMap3 As New SqlBulkCopyColumnMapping("col_3", "OAN")
        Dim colMap4 As New SqlBulkCopyColumnMapping("col_4", "WorkDate")
        Dim colMap5 As New SqlBulkCopyColumnMapping("col_5", "Hours")
        Dim colMap6 As New SqlBulkCopyColumnMapping("col_6", "DateValidFrom")
        Dim colMap7 As New SqlBulkCopyColumnMapping("col_7", "DateValidThru")
        bulkCopy.ColumnMappings.Add(colMap1)
        bulkCopy.ColumnMappings.Add(colMap2)
        bulkCopy.ColumnMappings.Add(colMap3)
        bulkCopy.ColumnMappings.Add(colMap4)
        bulkCopy.ColumnMappings.Add(colMap5)
        bulkCopy.ColumnMappings.Add(colMap6)
        bulkCopy.ColumnMappings.Add(colMap7)
        bulkCopy.WriteToServer(data("table"))
        'sqlbulk copy http://www.dotnetjunkies.com/tutorial/48C16A6C-E84B-4521-B8C0-DC936FA5B600.dcik
        query = "SELECT COUNT(*) AS RecordsToProcess FROM tLMTimeSync"
        d.RemoveParameters(False)
        Dim drCount As DataRow = d.ExecuteDataRow(CommandType.Text, query)
        data.Add("RecordsToProcess", u.OverrideBlank(drCount.Item("RecordsToProcess")))
        'update history with file name, date and status
        d.RemoveParameters(False)

        ' A key of 0 with zero totals and a null end date is sent to sptLMTimeSyncHistoryUpdate.
        ' Its return value is passed back as syncHistoryKey, which uploadLMTimeFileIntoWJ and the
        ' status calls take as input.
        d.AddParameter("@LMTimeSyncHistoryKey", 0, 0, 0)
        d.AddParameter("@StartDate", startDate, 0, 0)
        d.AddParameter("@EndDate", u.DBValue(Nothing), 0, 0)
        d.AddParameter("@RecordsDeleted", 0, 0, 0)
        d.AddParameter("@RecordsProcessed", 0, 0, 0)
        d.AddParameter("@HoursImported", 0, 0, 0)
        d.AddParameter("@ErrorCount", 0, 0, 0)
        d.AddParameter("@OfficeKey", officeKey, 0, 0)
        d.AddParameter("@Year", year, 0, 0)
        d.ExecNonQuery("sptLMTimeSyncHistoryUpdate")
        Dim syncHistoryKey As Long = d.ReturnValue
        data.Add("syncHistoryKey", syncHistoryKey)

      Catch ex As Exception
        ' A failure in the truncate, the bulk copy or the history update gives one generic error,
        ' and Finally closes the connection in every case.
        appendError("A problem was encountered when loading this file.", "row", "", "")
      Finally
        d.Connection.Close()
      End Try
    Else
      appendError(parseResponseErrorMessage, "row", "", "")
    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Copies the loaded sync rows into tLMTimeSync_Archive, tagging each with the given history key,
  ''' and logs start, finish or error events. It returns False when a SystemException occurs.
  ''' </summary>
  Private Function archiveTable(key As Long) As Boolean


    'sqlbulk copy

    Try
      f.LogEvent(companyKey, userKey, "LMTimeSync", key, String.Empty, 0, "9.0 - Start Archive Table", "", "", 0)
      Dim bulkCopy As New SqlBulkCopy(d.Connection)
      bulkCopy.DestinationTableName = "dbo.tLMTimeSync_Archive"

      ' Only rows whose LMTimeSyncKey is not yet archived are read, so a second call for the same
      ' loaded table copies nothing again.
      Dim query As String = "SELECT * from tLMTimeSync WHERE LMTimeSyncKey not in (SELECT LMTimeSyncKey from tLMTimeSync_Archive)"
      Dim dt = d.ExecuteDataTable(CommandType.Text, query)
      'used to seestate tracking is happening
      dt.Columns.Add("LMTimeSyncHistoryKey", Type.GetType("System.Int64"))
      ' Stamping every row with the history key is what lets exportLMTArchiveRecord later select
      ' the archived rows of one run.
      For Each row As DataRow In dt.Rows
        row.Item("LMTimeSyncHistoryKey") = key
      Next
      ' Source and destination columns share names, and the added LMTimeSyncHistoryKey column is
      ' mapped like the rest.
      Dim colMap1 As New SqlBulkCopyColumnMapping("PersNo", "PersNo")
      Dim colMap2 As New SqlBulkCopyColumnMapping("EmployeeAppName", "EmployeeAppName")
      Dim colMap3 As New SqlBulkCopyColumnMapping("OAN", "OAN")
      Dim colMap4 As New SqlBulkCopyColumnMapping("WorkDate", "WorkDate")
      Dim colMap5 As New SqlBulkCopyColumnMapping("Hours", "Hours")
      Dim colMap6 As New SqlBulkCopyColumnMapping("DateValidFrom", "DateValidFrom")
      Dim colMap7 As New SqlBulkCopyColumnMapping("DateValidThru", "DateValidThru")
      Dim colMap8 As New SqlBulkCopyColumnMapping("LMTimeSyncKey", "LMTimeSyncKey")
      Dim colMap9 As New SqlBulkCopyColumnMapping("LMTimeSyncHistoryKey", "LMTimeSyncHistoryKey")
      Dim colMap10 As New SqlBulkCopyColumnMapping("TimeUpdated", "TimeUpdated")
      Dim colMap11 As New SqlBulkCopyColumnMapping("Comments", "Comments")
      Dim colMap12 As New SqlBulkCopyColumnMapping("Deleted", "Deleted")
      Dim colMap13 As New SqlBulkCopyColumnMapping("PassedValidation", "PassedValidation")
      bulkCopy.ColumnMappings.Add(colMap1)
      bulkCopy.ColumnMappings.Add(colMap2)
      bulkCopy.ColumnMappings.Add(colMap3)
      bulkCopy.ColumnMappings.Add(colMap4)
      bulkCopy.ColumnMappings.Add(colMap5)
      bulkCopy.ColumnMappings.Add(colMap6)
      bulkCopy.ColumnMappings.Add(colMap7)
      bulkCopy.ColumnMappings.Add(colMap8)
      bulkCopy.ColumnMappings.Add(colMap9)
      bulkCopy.ColumnMappings.Add(colMap10)
      bulkCopy.ColumnMappings.Add(colMap11)
      bulkCopy.ColumnMappings.Add(colMap12)
      bulkCopy.ColumnMappings.Add(colMap13)
      'increase timeout cause archive tables are getting big
      bulkCopy.BulkCopyTimeout = 3000
      ' The query above ran before this Open. The bulk copy uses the opened connection, and
      ' Finally closes it whether the copy succeeded or not.
      d.Connection.Open()
      bulkCopy.WriteToServer(dt)
      f.LogEvent(companyKey, userKey, "LMTimeSync", key, String.Empty, 0, "9.1 - Done archiving", "", "", 0)
    Catch e As SystemException
      f.LogEvent(companyKey, userKey, "LMTimeSync", key, String.Empty, 0, "9.X - Error Message: " & e.Message, "", "", 0)

      Dim msg As String = e.Message
      Return False
    Finally
      d.Connection.Close()
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Runs sptLMTimeSyncRun over the rows loaded by processLMTimeSyncFile. It then writes the final
  ''' totals into the history row named by syncHistoryKey and archives the processed rows.
  ''' </summary>
  Public Function uploadLMTimeFileIntoWJ(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim prefix As String = parms("prefix")
    Dim officeKey As Long = parms("officeKey")
    Dim year As Integer = parms("year")
    Dim syncHistoryKey As Long = parms("syncHistoryKey")

    'insert into WJ
    d.CommandTimeOut = 3000
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@UserKey", userKey, 0, 0)
    d.AddParameter("@Prefix", prefix, 0, 0)
    d.AddParameter("@OfficeKey", u.OverrideBlank(officeKey, 0, ""), 0, 0)
    d.AddParameter("@Year", u.OverrideBlank(year), 0, 0)
    d.AddParameter("@SyncHistoryKey", syncHistoryKey, 0, 0)

    ' The totals below are read only after this procedure returns, so they reflect the flags it
    ' leaves on tLMTimeSync.
    d.ExecNonQuery("sptLMTimeSyncRun")

    Dim sql As String = "SELECT * from tLMTimeSyncHistory (nolock) WHERE LMTimeSyncHistoryKey = " & syncHistoryKey.ToString
    d.RemoveParameters(False)
    Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
    sql = "SELECT count(*) From tLMTimeSync (nolock)"
    ' Example: 10 loaded rows, 8 with TimeUpdated = 1 at 4 hours each, and 1 with Deleted = 1 give
    ' RecordsProcessed 10, HoursImported 32, ErrorCount 2 and RecordsDeleted 1. ISNULL makes the
    ' hours 0 when no row was updated.
    Dim updatedRowsCount As Integer = d.ExecScalar(CommandType.Text, sql)
    sql = "SELECT count(*) From tLMTimeSync (nolock) WHERE Deleted = 1"
    Dim deletedRowsCount As Integer = d.ExecScalar(CommandType.Text, sql)
    sql = "SELECT ISNULL(SUM(Hours), 0) from tLMTimeSync (nolock) WHERE TimeUpdated = 1"
    Dim timeLinesUpdatedHoursCount As Decimal = d.ExecScalar(CommandType.Text, sql)
    sql = "SELECT count(*) from tLMTimeSync (nolock) WHERE TimeUpdated = 0"
    Dim errorCount As Integer = d.ExecScalar(CommandType.Text, sql)


    d.RemoveParameters(False)
    d.AddParameter("@LMTimeSyncHistoryKey", syncHistoryKey, 0, 0)
    ' The start date stored when the file was loaded is sent back unchanged, so the history row
    ' spans from load to this point.
    d.AddParameter("@StartDate", dr("StartDate"), 0, 0)
    d.AddParameter("@EndDate", Date.Now, 0, 0)
    d.AddParameter("@RecordsDeleted", deletedRowsCount, 0, 0)
    d.AddParameter("@RecordsProcessed", updatedRowsCount, 0, 0)
    d.AddParameter("@HoursImported", timeLinesUpdatedHoursCount, 0, 0)
    d.AddParameter("@ErrorCount", errorCount, 0, 0)
    d.AddParameter("@OfficeKey", officeKey, 0, 0)
    d.AddParameter("@Year", year, 0, 0)
    d.ExecNonQuery("sptLMTimeSyncHistoryUpdate")
    Dim syncHistoryKeyReturnValue As Long = d.ReturnValue
    ' The key returned by the update, not the one passed in, is what the archive rows are tagged
    ' with.
    data.Add("syncHistoryKey", syncHistoryKeyReturnValue)


    'archive table if it runs to complete
    archiveTable(syncHistoryKeyReturnValue)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Reports progress for one history row: StatusIndex as numberOfRows, plus Status and
  ''' DebugStatus.
  ''' </summary>
  Public Function getLMTimeStatusUpdate(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim syncHistoryKey As Long = parms("syncHistoryKey")

    Dim sql As String = "SELECT * from tLMTimeSyncHistory (nolock) WHERE LMTimeSyncHistoryKey = " & syncHistoryKey.ToString
    d.RemoveParameters(False)
    Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
    ' When no history row matches the key, none of the three entries is added and the response
    ' carries no status.
    If Not IsNothing(dr) Then
      data.Add("numberOfRows", dr("StatusIndex"))
      data.Add("statusString", dr("Status"))
      data.Add("debugStatus", dr("DebugStatus"))

    End If

    Return setResponse()
  End Function

  Public Function getLMTimeUploadStatus(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim prefix As String
    prefix = parms("prefix")

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@RowsOnly", 1, 0, 0)
    Dim numberOfRows As Integer = d.ExecScalar("sptLMTimeSyncGetCount")
    data.Add("numberOfRows", numberOfRows)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Builds a CSV of every archived row tagged with one history key, using the table's own column
  ''' names as the header line.
  ''' </summary>
  Public Function exportLMTArchiveRecord(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim delim As String = ","
    Dim doubleQuote As String = """"
    Dim singleQuote As String = "'"
    Dim crLf As String = Environment.NewLine
    Dim syncHistoryKey As Long = parms("syncHistoryKey")

    Dim sql As String = "SELECT * from tLMTimeSync_Archive WHERE LMTimeSyncHistoryKey = " & syncHistoryKey.ToString

    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
    Dim sb As New StringBuilder
    For Each column As DataColumn In dt.Columns
      sb.Append(column.ColumnName)
      sb.Append(delim)
    Next
    ' Drops the comma left after the last column name before the rows are appended.
    sb.Remove(sb.Length - 1, 1)

    Dim fileData As String = generateExportCsv(dt, sb)
    data.Add("fileData", fileData)
    Return setResponse()
  End Function

  ''' <summary>
  ''' Reads the import settings from the request, runs Parse over the uploaded file and returns its
  ''' column maps and tables for the client's mapping step.
  ''' </summary>
  Public Function parseFile(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response

    Dim parseResponseErrorMessage As String = ""
    Try
      unpackImportParms()

      fi = New Parse()
      With fi
        .remoteObjectHandler = Me

        ' With parent/child mode and a composite link field such as "Code|Region", two entries
        ' labelled with that whole string and apiValue _HIDDEN are added, one for detail and one
        ' for header. importMap is then replaced, so Parse receives the extended list.
        If parentChildMode = True And u.OverrideBlank(linkField).Split("|").Length > 1 Then
          Dim linkFieldObj As ASObject
          Dim arrImportMap As New ArrayList(importMap)
          linkFieldObj = New ASObject
          linkFieldObj("label") = linkField
          linkFieldObj("apiValue") = "_HIDDEN"
          linkFieldObj("section") = "detail"
          arrImportMap.Add(linkFieldObj)
          linkFieldObj = New ASObject
          linkFieldObj("label") = linkField
          linkFieldObj("apiValue") = "_HIDDEN"
          linkFieldObj("section") = "header"
          arrImportMap.Add(linkFieldObj)
          importMap = arrImportMap.ToArray
        End If

        .importMap = importMap
        .inclFieldNames = inclFieldNames
        ' The client's delimiter names map to Parse codes: comma 1, asterik 2, tab 3. Any other
        ' value falls back to comma.
        Select Case delimiter
          Case "comma"
            .Delimiter = 1
          Case "asterik"
            .Delimiter = 2
          Case "tab"
            .Delimiter = 3
          Case Else
            .Delimiter = 1
        End Select

        ' Code 2 turns on double-quote qualifiers here, unlike the time-sync parse, which turns
        ' them off.
        .StringQualifier = 2

        .ImportFileName = fullPath
        .parentChildMode = parentChildMode
        .linkField = linkField
        .headerFields = headerFields

        .importType = importType

        ' Import type 69 keeps rows in file order when splitting into header and detail. Every
        ' other type sorts by the link column first, so rows sharing a link value group under one
        ' header.
        If importType = 69 Then .sortFile = False Else .sortFile = True

        .parseFile()

        parseResponseErrorMessage = getResponseErrorMessage(.response)

      End With

    Catch ex As Exception
      ' An exception while setting up or running Parse is reported as one generic message.
      appendError("A problem was encountered when parsing this file.", "row", "", "")

    End Try
    ' Errors that Parse raised through its own appendError are read from its response and repeated
    ' here so the caller sees them.
    If parseResponseErrorMessage.Length > 0 Then
      appendError(parseResponseErrorMessage, "row", "", "")
    End If
    ' importParmsVal is echoed back as importParms whether or not parsing succeeded.
    response.Add("importParms", importParmsVal)

    Return setResponse()

  End Function

  ''' <summary>
  ''' Exports the rows of one import/export definition as CSV text. It requires the dataexchange
  ''' right, and the result is returned as fileData.
  ''' </summary>
  Public Function exportCsv(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then Return response
    If hasRight("dataexchange", True) = False Then Return setResponseAccessDenied()

    Dim sbColumnHeaders As New StringBuilder
    Dim sql As String = generateExportSQL(request, sbColumnHeaders)

    dt = d.ExecuteDataTable(CommandType.Text, sql)
    Dim fileData As String = generateExportCsv(dt, sbColumnHeaders)
    data.Add("fileData", fileData)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Builds the export SELECT from the definition's field rows and fills sbColumnHeaders with the
  ''' matching labels in the same order. Both builders must stay aligned column for column.
  ''' </summary>
  Protected Friend Function generateExportSQL(ByVal request As ASObject, ByRef sbColumnHeaders As StringBuilder) As String
    If initRequest(request, True, False) = False Then Return response.ToString

    Dim singleQuote As String = "'"
    Dim doubleQuote As String = """"
    Dim initialIndexImportExportKey As Integer = u.OverrideBlank(parms("importExportKey"), 0, "")

    d.RemoveParameters(False)
    d.AddParameter("@ImportExportKey", initialIndexImportExportKey, 0, 0)
    Dim dt As DataTable = d.ExecuteDataTable("sptImportExportDetailGet")

    Dim sbColumns As New StringBuilder
    sbColumns.Append("SELECT ")

    For Each row As DataRow In dt.Rows
      Select Case row.Item("DBFieldName").ToString.ToUpper
        ' Listed fields are written as Yes or No instead of 1 and other values. Example: Active =
        ' 1 becomes Yes, and Active = 0 or null becomes No.
        Case "ACTIVE", "AUTOROLLDATE", "DISPLAYONDASHBOARD", "EBITDAACCOUNT", "EXPENSEACTIVE", "INCLUDEINFORECAST", "LOCKED", "ISACTIVE",
             "ONHOLD", "POSITIVEOUTCOME", "TAXABLE", "TIMEACTIVE", "TAXABLE2", "USEDEFAULTPROBABILITY", "USEUNITRATE"

          sbColumns.Append("CASE WHEN " + row.Item("DBFieldName") + " = 1 then 'Yes' ELSE 'No' End as " + row.Item("DBFieldName") + ", ")


        Case Else
          sbColumns.Append(row.Item("DBFieldName") + ", ")

      End Select

      ' Only a label that is exactly ID is wrapped in double quotes in the header line; all other
      ' labels are written bare.
      If u.OverrideBlank(row.Item("label")) = "ID" Then
        sbColumnHeaders.Append(doubleQuote + row.Item("label") + doubleQuote + ",")
      Else
        sbColumnHeaders.Append(row.Item("label") + ",")
      End If
    Next
    ' Removes the trailing ", " from the column list and the trailing comma from the headers.
    sbColumns.Remove(sbColumns.Length - 2, 2)
    sbColumnHeaders.Remove(sbColumnHeaders.Length - 1, 1)
    sbColumns.Append(" FROM ")

    Dim drIE As DataRow
    ' No RemoveParameters call comes between the two procedure calls, so sptImportExportGet gets
    ' the same @ImportExportKey parameter as the detail query.
    drIE = d.ExecuteDataRow("sptImportExportGet")
    sbColumns.Append(drIE.Item("TableName"))
    sbColumns.Append(" WHERE CompanyKey = " & companyKey.ToString)

    ' The active flag in the request adds an Active = 1 filter; a blank value counts as False.
    If u.OverrideBlank(parms("active"), False, "") Then
      sbColumns.Append(" AND Active = 1 ")
    End If

    ' Only definition key 6 is ordered, by DisplayOrder; other exports have no ORDER BY.
    If initialIndexImportExportKey = 6 Then
      sbColumns.Append(" ORDER by DisplayOrder")
    End If
    Return sbColumns.ToString
  End Function

  ''' <summary>
  ''' Writes the header line, then one line per row, with values separated by commas and lines ended
  ''' by Environment.NewLine. An empty table yields only the header line.
  ''' </summary>
  Protected Friend Function generateExportCsv(ByVal dt As DataTable, ByRef sbColumnHeaders As StringBuilder) As String
    Dim delim As String = ","
    Dim doubleQuote As String = """"
    Dim singleQuote As String = "'"
    Dim crLf As String = Environment.NewLine

    Dim sb As New StringBuilder
    sb.Append(sbColumnHeaders.ToString & crLf)
    For Each row As DataRow In dt.Rows
      For Each column As DataColumn In dt.Columns
        ' Integer, byte and decimal columns are written bare. Every other type is quoted, with
        ' inner quotes doubled and null written as empty. Example: He said "hi" becomes "He said
        ' ""hi""".
        If isNumber(column.DataType.ToString) Then
          sb.Append(row.Item(column.ColumnName))
        Else
          sb.Append(doubleQuote + CStr(row.Item(column.ColumnName) & "").Replace(doubleQuote, doubleQuote & doubleQuote) + doubleQuote)
        End If

        sb.Append(delim)
      Next
      sb.Remove(sb.Length - 1, 1)
      sb.Append(crlf)
    Next
    Return sb.ToString
  End Function

  ''' <summary>
  ''' Takes a type name string and returns True only for Int64, Int32, Int16, Byte and Decimal;
  ''' Double, String, DateTime and all others give False.
  ''' </summary>
  Private Function isNumber(ByVal value As String) As Boolean
    Dim result As Boolean = False
    Select Case value
      Case "System.Int64", "System.Int32", "System.Int16", "System.Byte", "System.Decimal" : result = True
      Case "System.String", "System.DateTime" : result = False
      Case Else : result = False
    End Select

    Return result
  End Function

  ''' <summary>
  ''' Copies the import settings from the request's data object into fields, which parseFile then
  ''' passes to Parse.
  ''' </summary>
  Private Sub unpackImportParms()
    importMap = parms("data")("ImportMap")
    companyKey = companyKey
    userKey = userKey
    delimiter = parms("data")("Delimiter")
    ' A blank IncludeFieldNames is treated as 0 before conversion, and Parse later compares this
    ' value to "true" or "false" without regard to case.
    inclFieldNames = u.convertBoolean(u.OverrideBlank(parms("data")("IncludeFieldNames"), 0, ""), False)
    ' A blank ImportTypeKey becomes -1, which matches neither the charges type 57 nor the unsorted
    ' type 69.
    importType = Convert.ToInt32(u.OverrideBlank(parms("data")("ImportTypeKey"), -1, ""))
    fullPath = resolveReportFile(HttpContext.Current.Server.MapPath("../report_files"), parms("data")("FilePath"), parms("data")("FileName"))
    If u.GetAppSetting("InstallLocation").ToLower = "development" Or
       u.GetAppSetting("InstallLocation").ToLower = "qa" Then
      fullPath = resolveReportFile("C:\Evrebex\web\WJAPP\report_files", parms("data")("FilePath"), parms("data")("FileName"))
    End If
    linkField = parms("data")("LinkField")
    headerFields = parms("data")("headerFields")
    ' The request must supply headerFields, even as an empty array, because its Length is read
    ' here. Any non-empty array switches on parent/child mode.
    If headerFields.Length > 0 Then
      parentChildMode = True
    Else
      parentChildMode = False
    End If

  End Sub

  ''' <summary>
  ''' Joins the folder, sub-path and file name and throws UnauthorizedAccessException when the
  ''' normalized result lies outside the base folder. Otherwise it returns the joined string.
  ''' </summary>
  Private Function resolveReportFile(ByVal baseFolder As String, ByVal filePath As String, ByVal fileName As String) As String
    Dim combined As String = baseFolder & "/" & filePath & "/" & fileName
    Dim fullBase As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
    Dim resolved As String = Path.GetFullPath(combined)
    ' Example: base C:\rf with path a and name b.csv resolves to C:\rf\a\b.csv, which starts with
    ' C:\rf\ and passes. A path of .. resolves to C:\b.csv and throws.
    If Not resolved.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase) Then
      Throw New UnauthorizedAccessException("The file is not inside the report folder.")
    End If
    Return combined
  End Function

  ''' <summary>
  ''' Linear search returning the index of the first element whose attribute, label by default,
  ''' equals the field's value, or -1 when there is none.
  ''' </summary>
  Private Function getFieldIndex(ByVal fieldArray As Array, ByVal field As ASObject, Optional ByVal attribute As String = "label") As Long
    Dim result As Long = -1
    Dim obj As ASObject
    For iLoop As Long = 0 To fieldArray.Length - 1
      obj = fieldArray(iLoop)
      If obj(attribute) = field(attribute) Then
        result = iLoop
        Exit For
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Parses one delimited file into data tables. It writes its maps and tables to the
  ''' remoteObjectHandler it is given and its errors to its own response. Callers set the public
  ''' fields and properties before calling parseFile.
  ''' </summary>
  Private Class Parse
    Inherits WJ.RemoteObjectHandler

    '------------- Class Declarations -------------
    Private ccChargesKey As Integer = 57

    Public s As New WJ.DBSession
    Public remoteObjectHandler As WJ.RemoteObjectHandler

    Public importMap As Array
    Public inclFieldNames As String
    Public importColumnMap As Hashtable
    Public importColumnCount As Integer
    Public importDataArray As Array
    Private v As WJ.Validation
    Private importData As DataTable

    Public parentChildMode As Boolean
    Public linkField As String
    Public headerFields As Array
    Public sortFile As Boolean = True
    Public importType As Integer

    ''' <summary>
    ''' Maps each col_N key to the mapped label, to "click to map" for unmapped columns, or to a
    ''' fixed name for col_0 to col_2. MapSorter keeps the keys in numeric order.
    ''' </summary>
    Private columnMap As SortedList
    ''' <summary>
    ''' Only in flat mode, maps col_N to the original header text of each unmapped column so the
    ''' client can show it.
    ''' </summary>
    Private columnMapFileHeaders As ASObject
    ''' <summary>
    ''' In parent/child mode these two maps split the columns into header and detail sections. An
    ''' unmapped column goes to the detail map.
    ''' </summary>
    Private columnHeaderMap As SortedList
    Private columnDetailMap As SortedList

    ''' <summary>
    ''' Per-section label to col_N tables used to reject a mapped label that appears twice in the
    ''' file.
    ''' </summary>
    Private columnMapValidationHeader As Hashtable
    Private columnMapValidationDetail As Hashtable

    Private columnTranslation As Hashtable
    Private columnMapCnt As Integer
    ''' <summary>
    ''' Case-insensitive set of unmapped, non-blank header names. setupTable uses it to report
    ''' duplicate column names.
    ''' </summary>
    Private headerNames As New Hashtable(System.StringComparer.OrdinalIgnoreCase)
    Private validateRowMap As Hashtable
    Private entityKeys As New Hashtable
    Private entityKey As Long

    Private resp As ASObject

    Private req As WJ.RemoteObjectRequest
    Private reqExisting As WJ.RemoteObjectRequest

    Private itemAddress(100) As Object
    Private ds As DataSet
    Private dr As DataRow

    Private ksStringQualifier As String = """"
    Private ksDelimiter As String = ","
    Private ksLineDelimiter As String = Chr(13) & Chr(10)
    Private ksCrLf As String = "<BR>"
    Private ksOpenHTML As String = "<"
    Private ksCloseHTML As String = ">"
    ''' <summary>
    ''' Counts physical lines read so far, so error messages can name the line where an open quoted
    ''' field began.
    ''' </summary>
    Private kiLineNumber As Integer = 0
    Private dtData As DataTable
    Private dtHeader As DataTable
    Private dtDetail As DataTable
    Private numTitles As Integer

    Private fileName As String = ""
    Private conn As String

    ''' <summary>
    ''' When False, the qualifier character is treated as ordinary text in both header and data
    ''' parsing.
    ''' </summary>
    Private useTextQualifier As Boolean = True

    Private timeZoneIndex As Integer = 35

    Private hasCFHeader As Boolean = False
    Private hasCFHeader2 As Boolean = False
    Private hasCFHeader3 As Boolean = False
    Private hasCFDetail As Boolean = False
    Private newCustomFieldKey As Long

    ''' <summary>
    ''' Reads the header, then the data, then publishes the column maps and either one flat table or
    ''' header and detail tables with a detail count per header. An empty file name does nothing at
    ''' all.
    ''' </summary>
    Public Sub parseFile()

      Try
        If Len(fileName) > 0 Then
          Dim oText As StreamReader

          If IO.File.Exists(fileName) = False Then
            appendError("File Not Found", "row", "", "")
            Exit Sub
          End If

          oText = New StreamReader(fileName, System.Text.Encoding.Default, True)

          setupTable(oText)

          'if include field names is false, close oText and reopen it to start at the first row
          If inclFieldNames.ToLower = "false" Then
            oText.Close()
            oText = New StreamReader(fileName, System.Text.Encoding.Default, True)
          End If

          addData(oText)

          oText.Close()

          ' columnMapCnt is the next free column number, so columnCount is the highest col_N
          ' index. Example: col_0 plus three file columns gives 3.
          remoteObjectHandler.response.Add("columnCount", columnMapCnt - 1)
          remoteObjectHandler.response.Add("columnMap", columnMap)

          If parentChildMode Then
            'check for unmapped header fields
            Dim linkColumns As Hashtable = New Hashtable
            Dim itm As Collections.DictionaryEntry
            For Each itm In columnDetailMap
              ' Detail columns whose label is not also a header label are the ones that show
              ' whether a detail row holds any line data.
              If columnHeaderMap.ContainsValue(itm.Value) = False Then
                linkColumns.Add(itm.Key, itm.Value)
              End If
            Next
            'figure out which Header lines should be split on
            remoteObjectHandler.response.Add("columnHeaderMap", columnHeaderMap)
            remoteObjectHandler.response.Add("columnDetailMap", columnDetailMap)
            dtHeader = New DataTable
            dtDetail = New DataTable
            splitTable()
            Dim dr As Object
            For Each dr In dtHeader.Rows
              Dim linkFieldDtlDepth As Integer = 0
              ' The header row's link value is matched against the detail table with single quotes
              ' doubled for the filter. Column index and col_N suffix agree because columns are
              ' always added in numeric order.
              Dim filterStr As String = "col_" & remoteObjectHandler.response("linkFieldIndex") & "='" & dr(remoteObjectHandler.response("linkFieldIndex")).Replace("'", "''") & "'"
              Dim drDtlList() As DataRow = Me.dtDetail.Select(filterStr)
              ' A header with several matching details counts them all. A single match counts as 1
              ' only when a detail-only column has a value, so a header row with no line data gets
              ' 0.
              If drDtlList.Length = 1 Then
                'check for blank line
                Dim drDtl As DataRow = drDtlList(0)
                Dim hasValues As Boolean = False
                Dim col As DataColumn
                For Each col In drDtl.Table.Columns
                  If linkColumns.ContainsValue(columnMap.Item(col.ColumnName)) Then
                    If u.OverrideBlank(drDtl.Item(col.ColumnName)).Length > 0 Then
                      hasValues = True
                      Exit For
                    End If
                  End If
                Next
                If hasValues Then linkFieldDtlDepth = 1
              Else
                linkFieldDtlDepth = drDtlList.Length
              End If
              ' col_1, named Details in parent/child mode, carries this count to the client.
              dr.item("col_1") = linkFieldDtlDepth
            Next
            remoteObjectHandler.addTable(dtHeader, "header", "")
            remoteObjectHandler.addTable(dtDetail, "detail", "")
          Else
            remoteObjectHandler.addTable(dtData, "table", "")
            remoteObjectHandler.response.Add("columnMapFileHeaders", columnMapFileHeaders)
          End If
        End If

      Catch ex As Exception
        appendError("parseFile: " & ex.Message, "row", "", "")
      End Try

    End Sub

    ''' <summary>
    ''' Reads the first record as column names and creates one string column per name, after the
    ''' reserved status column and, in parent/child mode, the Details and composite-link columns.
    ''' </summary>
    Private Sub setupTable(ByVal oText As StreamReader)
      Try

        Dim sLine As String
        Dim curChar As Char
        Dim cLastChar As Char
        Dim iLoop As Long
        Dim colNum As Integer
        Dim nameChars As String = ""
        Dim inName As Boolean
        Dim quoteFirst As Boolean

        dtData = New DataTable
        dtData.Columns.Add("col_0", Type.GetType("System.String"))
        columnMap = New SortedList(New MapSorter)
        columnMap.Add("col_0", "")
        columnMapCnt = 1
        columnMapFileHeaders = New ASObject
        headerNames = New Hashtable(System.StringComparer.OrdinalIgnoreCase)

        If parentChildMode Then
          dtData.Columns.Add("col_1", Type.GetType("System.String"))
          columnMap.Add("col_1", "Details")
          columnMapCnt = 2
          columnHeaderMap = New SortedList(New MapSorter)
          columnHeaderMap.Add("col_0", "")
          columnHeaderMap.Add("col_1", "Details")
          columnDetailMap = New SortedList(New MapSorter)
          columnDetailMap.Add("col_0", "")
        End If


        sLine = oText.ReadLine
        kiLineNumber += 1
        ' A header whose quote is left open is joined with the next lines until quotes balance.
        ' The file ending first is an error.
        While isOpenLine(sLine)
          Dim aLine As String
          aLine = oText.ReadLine
          kiLineNumber += 1

          If aLine Is Nothing Then
            appendError("The file has an open field in the first line (field headers) and can not be imported", "row", "", "")
            Exit Sub
          End If

          sLine &= aLine

        End While
        ' The composite link column col_2 is added before the file's columns, so file columns
        ' start at col_3 in that mode.
        If parentChildMode And u.OverrideBlank(linkField).Split("|").Length > 1 Then
          dtData.Columns.Add("col_2", Type.GetType("System.String"))
          columnMap.Add("col_2", linkField)
          columnMapCnt = 3
        End If

        columnMapValidationDetail = New Hashtable
        columnMapValidationHeader = New Hashtable
        quoteFirst = True

        ' Walks the header one character at a time. Example: "Name","A,B",Qty gives columns Name,
        ' A,B and Qty, because a comma inside quotes stays part of the name.
        For iLoop = 0 To Len(sLine) - 1
          curChar = sLine.Chars(iLoop)


          If curChar.ToString = ksDelimiter Then
            If inName Then
              'ignores textqualifier instance in the value
              If cLastChar = ksStringQualifier Then
                ' A quoted name ends when a delimiter follows a closing qualifier. It is added
                ' untrimmed, while unquoted names are trimmed.
                If Not headerNames.Contains(nameChars.Trim) Then 'if name already used throw error
                  addColumn(nameChars)
                Else
                  appendError("There are duplicate columns specified", "row", "", "")
                  Exit Sub
                End If
                quoteFirst = True
                inName = False
                nameChars = ""
              Else
                nameChars &= curChar
                quoteFirst = False
              End If
              'this handles last column
              If iLoop = Len(sLine) - 1 And colNum <= dtData.Columns.Count Then
                If Not headerNames.Contains(nameChars.Trim) Then 'if name already used throw error
                  addColumn(nameChars)
                Else
                  appendError("There are duplicate columns specified", "row", "", "")
                  Exit Sub
                End If
                quoteFirst = True
                inName = False
                nameChars = ""
              End If
            Else
              ' An unquoted name ends at the delimiter. An empty name, as from a trailing comma,
              ' is allowed more than once because blank names are never recorded in headerNames.
              If Not headerNames.Contains(nameChars.Trim) Then 'if name already used throw error
                addColumn(nameChars.Trim)
              Else
                appendError("There are duplicate columns specified", "row", "", "")
                Exit Sub
              End If
              quoteFirst = True
              inName = False
              nameChars = ""
            End If
          Else
            If quoteFirst Then
              If CStr(curChar) = ksStringQualifier And useTextQualifier Then
                inName = True
              Else
                inName = False
                nameChars &= curChar
                If iLoop = Len(sLine) - 1 Then
                  If Not headerNames.Contains(nameChars.Trim) Then 'if name already used throw error
                    addColumn(nameChars.Trim)
                  Else
                    appendError("There are duplicate columns specified", "row", "", "")
                    Exit Sub
                  End If
                  quoteFirst = True
                  inName = False
                  nameChars = ""
                End If
              End If
            Else
              ' Qualifier characters inside a quoted name are dropped instead of kept.
              If CStr(curChar) = ksStringQualifier And inName Then

              Else
                nameChars &= curChar
              End If
              If iLoop = Len(sLine) - 1 Then
                If Not headerNames.Contains(nameChars.Trim) Then 'if name already used throw error
                  addColumn(nameChars.Trim)
                Else
                  appendError("There are duplicate columns specified", "row", "", "")
                  Exit Sub
                End If
                quoteFirst = True
                inName = False
                nameChars = ""
              End If
            End If
            quoteFirst = False
          End If
          cLastChar = curChar
        Next

        If Not IsNothing(columnHeaderMap) Then
          ' For the charges import type, a link column is added at the end when no header column
          ' already carries the link field's label.
          If importType = ccChargesKey And Not columnHeaderMap.ContainsValue(linkField) Then
            addColumn(linkField)
          End If
        End If

      Catch ex As Exception
        appendError("SetupTable: " & ex.Message, "row", "", "")
      End Try

    End Sub

    ''' <summary>
    ''' Appends column col_N and records what it maps to. With field names included, the name is
    ''' looked up in importMap; otherwise every column is unmapped.
    ''' </summary>
    Private Sub addColumn(ByVal colName As String)
      Dim iLoop As Integer
      Dim objTemp As ASObject = Nothing
      Dim colFound As Boolean
      Dim colIndex As String = "col_" & columnMapCnt.ToString
      dtData.Columns.Add(colIndex, Type.GetType("System.String"))
      If inclFieldNames.ToLower = "true" Then

        colFound = False
        For iLoop = 0 To importMap.Length - 1
          objTemp = importMap(iLoop)
          ' A match needs a non-blank apiValue and a label equal to the column name, ignoring
          ' case.
          If u.OverrideBlank(objTemp("apiValue")) <> "" And u.OverrideBlank(objTemp("label")).ToLower = colName.ToLower Then
            colFound = True
            Exit For
          End If
        Next

      End If

      If colFound Then
        columnMap.Add(colIndex, objTemp("label"))
        If u.OverrideBlank(objTemp("section")) = "header" Then
          ' A second column mapped to the same label in the same section is reported, but the
          ' column is still created and numbered.
          If columnMapValidationHeader.ContainsKey(objTemp("label")) Then
            appendError("This file contains two columns with the same name (" & objTemp("label") & "). All columns must have a unique name", "row", "", "")
          Else
            columnMapValidationHeader.Add(objTemp("label"), colIndex)
            If parentChildMode Then columnHeaderMap.Add(colIndex, objTemp("label"))
          End If
        Else
          If columnMapValidationDetail.ContainsKey(objTemp("label")) Then
            appendError("This file contains two columns with the same name (" & objTemp("label") & "). All columns must have a unique name", "row", "", "")
          Else
            columnMapValidationDetail.Add(objTemp("label"), colIndex)
            If parentChildMode Then columnDetailMap.Add(colIndex, objTemp("label"))
          End If
        End If
      Else
        ' Unmapped columns show "click to map". Their names go into headerNames and, depending on
        ' mode, the detail map or the file-header map.
        columnMap.Add(colIndex, "click to map")
        If colName.Trim.Length > 0 AndAlso Not headerNames.Contains(colName.Trim) Then headerNames.Add(colName.Trim, colIndex)
        If parentChildMode = True Then
          ' An unmapped column has no section, so it goes with the detail columns.
          columnDetailMap.Add(colIndex, colName)
        Else
          columnMapFileHeaders.Add(colIndex, colName)
        End If
      End If


      ' The counter always advances, so col_N numbers stay dense even when a column raised an
      ' error.
      columnMapCnt += 1

    End Sub

    ''' <summary>
    ''' Reads data records into dtData until end of file or the first blank line. Any lines after
    ''' that blank line are not read.
    ''' </summary>
    Private Sub addData(ByVal oText As StreamReader)
      Try

        Dim sLine As String
        Dim curChar As Char
        Dim cLastChar As Char
        Dim iLoop As Long
        Dim inQuotes As Boolean
        Dim inHTML As Boolean
        Dim colNum As Integer
        Dim nameChars As String
        Dim newRow As DataRow
        Dim populateOK As Boolean
        Dim openLineLookup As Hashtable = New Hashtable

        sLine = oText.ReadLine
        kiLineNumber += 1
        While isOpenLine(sLine)
          ' Every line that leaves a quote open is recorded, so that on a premature end of file
          ' the earliest such line number is the one reported.
          openLineLookup.Add(kiLineNumber, kiLineNumber)

          Dim aLine As String
          aLine = oText.ReadLine
          kiLineNumber += 1

          If aLine Is Nothing Then
            Dim itm As Collections.DictionaryEntry
            For Each itm In openLineLookup
              If itm.Value < kiLineNumber Then kiLineNumber = itm.Value
            Next
            appendError("The file has an open field and can not be imported. The first open line was found at line " & kiLineNumber.ToString & ".", "row", "", "")
            Exit Sub
          End If

          ' Continuation lines are trimmed and joined with ksLineDelimiter, so a quoted value
          ' spanning lines keeps its line breaks.
          sLine &= ksLineDelimiter & Trim(aLine)

        End While

        ' numTitles is the last column index. Fields beyond it on a line are ignored by the check
        ' at the end of the character loop.
        numTitles = dtData.Columns.Count - 1

        ' The loop stops at end of file or at a line that is empty or only delimiters.
        Do While sLine IsNot Nothing And Not isBlankLine(sLine, ksDelimiter)

          newRow = dtData.NewRow
          populateOK = True
          colNum = 1
          nameChars = ""
          ' col_0 starts as "not imported". In parent/child mode col_1 and the composite col_2 are
          ' reserved, so file values start after them.
          newRow.Item(0) = "not imported"
          If parentChildMode Then
            newRow.Item(1) = ""
            colNum += 1
          End If
          If parentChildMode And u.OverrideBlank(linkField).Split("|").Length > 1 Then
            newRow.Item(2) = "test"
            colNum += 1
          End If

          For iLoop = 0 To Len(sLine) - 1
            curChar = sLine.Chars(iLoop)


            ' A delimiter inside quotes is kept in the value. Outside quotes it closes the field,
            ' even when the field is empty.
            If curChar.ToString = ksDelimiter Then
              If inQuotes Then
                nameChars &= curChar
                populateOK = False
                If iLoop = Len(sLine) - 1 And colNum < dtData.Columns.Count Then
                  newRow.Item(colNum) = nameChars
                  colNum += 1
                  populateOK = True
                  inQuotes = False
                  nameChars = ""
                End If

              Else
                newRow.Item(colNum) = nameChars
                colNum += 1
                populateOK = True
                inQuotes = False
                nameChars = ""
              End If


            Else
              If populateOK Then

                ' inHTML is set only when a field starts with <, which later stops a literal quote
                ' from reopening quoting.
                inHTML = (CStr(curChar) = ksOpenHTML)

                If CStr(curChar) = ksStringQualifier And useTextQualifier Then
                  inQuotes = True
                Else
                  inQuotes = False
                  nameChars &= curChar
                  If iLoop = Len(sLine) - 1 Then
                    newRow.Item(colNum) = nameChars
                    colNum += 1
                    populateOK = True
                    inQuotes = False
                    nameChars = ""
                  End If
                End If
              Else
                If CStr(curChar) = ksStringQualifier Then
                  ' After a quoted field starts, a qualifier closes quoting, and a second
                  ' qualifier right after it is kept and reopens quoting. Example: "a""b" yields
                  ' a"b.
                  If inQuotes Then
                    inQuotes = False
                  Else
                    nameChars &= curChar
                    If useTextQualifier And Not inHTML Then inQuotes = True
                  End If
                ElseIf CStr(curChar) = ksOpenHTML Then
                  ' < outside quotes starts an HTML span and > ends it, so quotes inside a tag are
                  ' copied as text.
                  inHTML = Not inQuotes
                  nameChars &= curChar
                ElseIf CStr(curChar) = ksCloseHTML Then
                  inHTML = False
                  nameChars &= curChar
                Else
                  nameChars &= curChar
                End If
                If iLoop = Len(sLine) - 1 Then
                  newRow.Item(colNum) = nameChars
                  colNum += 1
                  populateOK = True
                  inQuotes = False
                  nameChars = ""
                End If
              End If
              populateOK = False
            End If
            ' Parsing the line stops once every column is filled, so extra fields on a long line
            ' are dropped.
            If colNum > numTitles Then
              Exit For
            End If
          Next
          'set column order for addcalendars
          If parentChildMode And u.OverrideBlank(linkField).Split("|").Length > 1 Then
            ' The composite link value joins the mapped columns' values in linkField order.
            ' Example: linkField Code|Region with values A12 and North gives A12|North in col_2.
            Dim linkFieldNames As String() = linkField.Split("|")
            Dim linkFieldValue As String = ""
            For iLoop2 As Integer = 0 To linkFieldNames.Length - 1
              For Each itm As Collections.DictionaryEntry In columnMap
                If itm.Value = linkFieldNames(iLoop2) Then
                  If linkFieldValue.Length > 0 Then linkFieldValue &= "|"
                  linkFieldValue &= newRow.Item(itm.Key)
                End If
              Next
            Next
            newRow.Item(2) = linkFieldValue
          End If

          dtData.Rows.Add(newRow)

          sLine = oText.ReadLine
          kiLineNumber += 1


          While isOpenLine(sLine)

            openLineLookup.Add(kiLineNumber, kiLineNumber)

            Dim aLine As String
            aLine = oText.ReadLine
            kiLineNumber += 1

            If aLine Is Nothing Then
              Dim itm As Collections.DictionaryEntry
              For Each itm In openLineLookup
                If itm.Value < kiLineNumber Then kiLineNumber = itm.Value
              Next
              appendError("The file has an open field and can not be imported. The first open line was found at line " & kiLineNumber.ToString & ".", "row", "", "")
              Exit Sub
            End If

            sLine &= ksLineDelimiter & Trim(aLine)
          End While

        Loop


      Catch ex As Exception
        appendError("addData: " & ex.Message, "row", "", "")
      End Try
    End Sub

    ''' <summary>
    ''' Returns True when the line has an odd number of qualifier characters, meaning a quoted field
    ''' continues on the next line. With an empty qualifier it always returns False.
    ''' </summary>
    Private Function isOpenLine(ByRef sLine As Object) As Boolean
      Try

        Dim iPosition As Integer
        Dim curChar As String = ""
        Dim iLineLen As Long
        Dim inQuotes As Boolean
        iLineLen = Len(sLine)
        inQuotes = False
        iPosition = 0

        For iPosition = 1 To iLineLen
          curChar = Mid(sLine, iPosition, 1)
          'Added to ignore textqualifier instance in the value
          If inQuotes Then
            If curChar = ksStringQualifier Then
              inQuotes = False
            End If
          Else
            If curChar = ksStringQualifier Then
              inQuotes = True
            End If
          End If
        Next
        Return inQuotes
      Catch ex As Exception
        appendError("IsOpenLine: " & ex.Message, "row", "", "")
        Exit Function
      End Try

    End Function

    ''' <summary>
    ''' Returns True for Nothing, an empty string or a line made only of the delimiter. Example:
    ''' ",,," is blank, while ", ," is not.
    ''' </summary>
    Private Function isBlankLine(ByVal Line As String, ByVal Delimiter As String) As Boolean
      Dim ret As Boolean = True

      If Not Line Is Nothing Then
        Dim iLoop As Integer
        For iLoop = 0 To Line.Length - 1
          If Line.Substring(iLoop, 1) <> Delimiter Then
            ret = False
            Exit For
          End If
        Next
      End If
      Return ret
    End Function
    ''' <summary>
    ''' Copies dtData's schema into the header and detail tables and finds the link column. Every
    ''' row goes to detail, and a header row is added each time the link value changes from the
    ''' previous row.
    ''' </summary>
    Private Sub splitTable()
      Dim view As DataView = dtData.DefaultView
      Dim previousValue As String = ""
      Dim value As String = ""
      Dim rowView As DataRowView
      Dim column As DataColumn
      Dim key As Object = Nothing
      Dim linkFieldIndex As Integer = -1
      Dim cntr As Integer

      For Each key In columnMap.Keys
        ' The first mapped column, other than col_0, whose label equals linkField is the link
        ' column. With no such column, the index stays -1 and both tables stay empty.
        If columnMap(key) = linkField And key <> "col_0" Then
          linkFieldIndex = CInt(key.replace("col_", ""))
          Exit For
        End If
      Next

      For Each column In dtData.Columns
        dtHeader.Columns.Add(column.Caption, column.DataType)
        dtDetail.Columns.Add(column.Caption, column.DataType)
      Next
      remoteObjectHandler.response.Add("linkFieldIndex", linkFieldIndex)
      If linkFieldIndex < 0 Then Exit Sub

      ' Sorting groups equal link values together, so each distinct value gives one header.
      ' Without sorting, only consecutive runs are grouped.
      If sortFile Then view.Sort = "col_" & linkFieldIndex.ToString
      cntr = 1
      For Each rowView In view
        value = u.OverrideBlank(rowView.Item(linkFieldIndex))
        ' Outside the charges type, one blank link value stops the split with an error, leaving
        ' only the rows already copied.
        If value.Length = 0 And importType <> ccChargesKey Then
          appendError("The " & columnMap(key) & " field must contain a value in all rows in order to pair header and line dtData.", "row", "", "")
          Exit Sub
        Else
          If importType <> ccChargesKey Then
            If value <> previousValue Then
              previousValue = value
              dtHeader.Rows.Add(rowView.Row.ItemArray)
            End If
            'ChargesImports use linkeFieldIndex to pair Charges details
            'Column 0 is forcebly unique to use as autonumber
          Else
            If value = "" Then
              ' For charges, a blank link value gets a timestamp key ending in a running count,
              ' such as -1 then -2, so each such row becomes its own header. The value is written
              ' back into the row, so the detail copy carries the same key.
              rowView.Item(linkFieldIndex) = DateTime.Now.ToString("yyyyMMddHHmm-" & cntr.ToString)
              dtHeader.Rows.Add(rowView.Row.ItemArray)
              cntr = cntr + 1
            Else
              If value <> previousValue Then
                previousValue = value
                dtHeader.Rows.Add(rowView.Row.ItemArray)
              End If
            End If
          End If
        End If
        dtDetail.Rows.Add(rowView.Row.ItemArray)
      Next

    End Sub


    '===========================================================================
    ' Properties
    '===========================================================================
    WriteOnly Property ImportCompanyKey() As Long
      Set(ByVal Value As Long)
        companyKey = Value
      End Set
    End Property

    WriteOnly Property ImportUserKey() As Long
      Set(ByVal Value As Long)
        userKey = Value
      End Set
    End Property

    WriteOnly Property ImportFileName() As String
      Set(ByVal Value As String)
        fileName = Value
      End Set
    End Property


    'Current TimeZoneIndex
    WriteOnly Property ImportTimeZoneIndex() As Integer
      Set(ByVal Value As Integer)
        timeZoneIndex = Value
      End Set
    End Property

    WriteOnly Property StringQualifier() As Short
      Set(ByVal Value As Short)
        ' Code 1 clears the qualifier and turns quoting off. Code 2 uses a double quote. Any other
        ' value leaves the current setting unchanged.
        Select Case Value
          Case 1 : useTextQualifier = False
            ksStringQualifier = ""
          Case 2 : useTextQualifier = True
            ksStringQualifier = """"
        End Select
      End Set
    End Property

    WriteOnly Property ImportUseTextQualifier() As Boolean
      Set(ByVal Value As Boolean)
        useTextQualifier = Value
      End Set
    End Property


    WriteOnly Property Delimiter() As Short
      Set(ByVal Value As Short)
        ' Codes 1, 2 and 3 select comma, asterisk and tab; any other value means comma.
        Select Case Value
          Case 1 : ksDelimiter = ","
          Case 2 : ksDelimiter = "*"
          Case 3 : ksDelimiter = vbTab
          Case Else : ksDelimiter = ","
        End Select
      End Set
    End Property

    'NOTE: For Outlook contacts datasource, lineDelimiter must be single space
    WriteOnly Property LineDelimiter() As String
      Set(ByVal Value As String)
        ' This is the text addData inserts between physical lines that it joins into one record.
        ksLineDelimiter = Value
      End Set
    End Property

  End Class


  ''' <summary>
  ''' Orders col_N keys by their numeric suffix so that col_10 sorts after col_2, which plain string
  ''' order would not do.
  ''' </summary>
  Public Class MapSorter
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
      Try

        ' Example: col_2 against col_10 compares 2 with 10 and returns -1.
        Dim xVal As Integer = x.replace("col_", "")
        Dim yVal As Integer = y.replace("col_", "")

        If yVal < xVal Then
          Return 1
        ElseIf xVal < yVal Then
          Return -1
        Else
          Return 0
        End If

      Catch
        ' A key without a numeric suffix makes the conversion fail and is reported as smaller.
        Return -1
      End Try
    End Function
  End Class

  ''' <summary>
  ''' Orders objects by their sortOrder value, lowest first. An object whose sortOrder cannot be
  ''' read makes the comparison return -1.
  ''' </summary>
  Private Class CalendarGroupComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
      Try
        Dim xSort As Integer = x("sortOrder")
        Dim ySort As Integer = y("sortOrder")

        If ySort < xSort Then
          Return 1
        ElseIf xSort < ySort Then
          Return -1
        Else
          Return 0
        End If
      Catch
        Return -1
      End Try
    End Function
  End Class

End Class
End Namespace
