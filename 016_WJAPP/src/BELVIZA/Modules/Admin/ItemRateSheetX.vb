' Remote handlers take ASObject requests and keep item rate sheets, their per-item lines and
' standard text entries in the database through stored procedures. Each public handler calls
' initRequest, checks access, clears the shared db parameters, binds values, runs a procedure and
' returns setResponse, with results placed in data or response. RemoveParameters comes before
' every call so that one procedure's parameters are not sent to the next. updateEDI chains the
' header save and the line save, passing the new sheet key through response "key". Both classes
' implement IValidation for imports: prepImport checks and resolves fields, and validateData
' enforces the required ones.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utility
Imports com.TheSilentGroup.Fluorine
Imports System.Text
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Admin

''' <summary>
''' Handlers for rate sheet headers, their item lines, export, lookup by name, and import
''' validation.
''' </summary>
Public Class ItemRateSheetX
  Inherits RemoteObjectHandler
  Implements IValidation


  'Item Rate Sheets
  Public Function deleteItemRateSheet(request As ASObject) As ASObject
    ' initRequest fills parms, data and companyKey, so it must succeed before anything below reads
    ' them.
    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_timeoptions") Then
      Return setResponseAccessDenied()
    End If

    ' A missing or blank key becomes 0 and is still passed to the delete procedure.
    Dim key As Integer = OverrideBlank(parms.Item("itemRateSheetKey"), 0)

    db.RemoveParameters()
    db.AddParameter("@ItemRateSheetKey", key)
    db.ExecNonQuery("sptItemRateSheetDelete")

    ' A negative return means the row was not deleted. Both known codes are reported as a row
    ' error coded ReturnValue - 1, so -2 gives -3 and -1 gives -2, tagged with the key. The
    ' results flag lets the client tell success from failure.
    If db.ReturnValue < 0 Then
      Select Case db.ReturnValue
        Case -2
          appendError(db.ReturnValue - 1, "row", key, "adminActivityType")
        Case -1
          appendError(db.ReturnValue - 1, "row", key, "adminActivityType")
      End Select
      data.Item("results") = False
    Else
      data.Item("results") = True
    End If

    Return setResponse()
  End Function

  Public Function loadItemRateSheets(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_timeoptions") Then
      Return setResponseAccessDenied()
    End If

    ' Setup information for the client screen is packaged into data before the list is added.
    packageSetup(data, , "adminsetup_timeoptions,adminsetup_glcompanyaccess", "ShowICTSetup", "adminItemRateSheet")

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@Active", DBNull.Value)
    addTable(db.ExecuteDataTable("sptItemRateSheetGetList"), "list")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Saves a sheet header, then reloads that sheet's lines so the client gets them in the same
  ''' response.
  ''' </summary>
  Public Function updateItemRateSheet(request As ASObject) As ASObject

    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_purchasing") Then Return setResponseAccessDenied()

    Dim rateSheet As ASObject = parms.Item("rateSheet")
    Try

      db.RemoveParameters()
      ' A blank ItemRateSheetKey is sent as 0.
      db.AddParameter("@ItemRateSheetKey", SqlDbType.Int, 16, OverrideBlank(rateSheet.Item("ItemRateSheetKey"), 0, ""))
      db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
      db.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, DBValue(rateSheet.Item("RateSheetName")))
      db.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(rateSheet.Item("Active")))
      db.ExecNonQuery("sptItemRateSheetUpdate")

      If db.ReturnValue < 0 Then
        appendError("This Rate Sheet could not be updated")
      Else
        ' The procedure's return value is read as the saved sheet's key, and it is exposed only on
        ' success; updateEDI reads it from here.
        response.Item("key") = db.ReturnValue
      End If

      ' The key is taken from ReturnValue whether or not an error was appended above, and the line
      ' list below uses it.
      Dim itemRateSheetKey As Long = db.ReturnValue

      data.Item("ItemRateSheetKey") = itemRateSheetKey

      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      db.AddParameter("@ItemRateSheetKey", itemRateSheetKey)
      addTable(db.ExecuteDataTable("sptItemRateSheetDetailGetList"), "lines")

    Catch ex As Exception
      appendError(ex.Message)
    End Try
    Return setResponse()

  End Function

  Public Function loadItemRateSheetDetails(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_timeoptions") Then
      Return setResponseAccessDenied()
    End If

    packageSetup(data, , "adminsetup_timeoptions", , "adminItemRateSheetDetails")
    ' An absent key becomes 0. The new-items procedure is then skipped, but header and lines are
    ' still queried with 0.
    Dim itemRateSheetKey As Long = OverrideBlank(parms.Item("ItemRateSheetKey"), 0, "")

    If itemRateSheetKey > 0 Then
      db.RemoveParameters()
      db.AddParameter("@CompanyKey", companyKey)
      db.AddParameter("@ItemRateSheetKey", itemRateSheetKey)
      ' Runs before the reads below, so the header and lines fetched afterwards include whatever
      ' it writes.
      db.ExecNonQuery("sptItemRateSheetNewItems")
    End If

    db.RemoveParameters()
    db.AddParameter("@ItemRateSheetKey", itemRateSheetKey)
    addTable(db.ExecuteDataTable("sptItemRateSheetGet"), "header")

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@ItemRateSheetKey", itemRateSheetKey)
    addTable(db.ExecuteDataTable("sptItemRateSheetDetailGetList"), "lines")

    Return setResponse()
  End Function

  Public Function updateItemRateSheetDetails(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_purchasing") Then Return setResponseAccessDenied()
    ' updateDM processes the "lines" collection keyed by ItemKey. It is given the same line method
    ' for both update delegates and the delete method for removals, and its result is returned to
    ' the client as keyMap.
    response.Item("keyMap") = updateDM(parms.Item("lines"), "lines", "ItemKey", New DataManager.UpdateMethodCall(AddressOf updateItemRateSheetDetailLine), New DataManager.UpdateMethodCall(AddressOf updateItemRateSheetDetailLine), New DataManager.DeleteMethodCall(AddressOf deleteItemRateSheetDetailLine))

    Return setResponse()

  End Function

  ''' <summary>
  ''' Appends a row error and returns False when the procedure returns a negative value; otherwise
  ''' returns True.
  ''' </summary>
  Private Function deleteItemRateSheetDetailLine(item As ASObject)

    db.RemoveParameters()
    db.AddParameter("@ActivityTypeKey", item.Item("ActivityTypeKey"))

    db.ExecNonQuery("sptActivityTypeDelete")

    If db.ReturnValue < 0 Then
      appendError(db.ReturnValue - 1, "row", item.Item("ActivityTypeKey"), "adminActivityType")
      Return False
    End If
    Return True

  End Function

  ''' <summary>
  ''' Writes one line and returns its ItemKey as the line's key, or -1 after appending an error.
  ''' </summary>
  Private Function updateItemRateSheetDetailLine(item As ASObject) As Long

    Try
      db.RemoveParameters()
      db.AddParameter("@ItemRateSheetKey", SqlDbType.Int, item.Item("ItemRateSheetKey"))
      db.AddParameter("@ItemKey", SqlDbType.Int, item.Item("ItemKey"))
      ' Blank Markup and UnitRate become 0.0.
      db.AddParameterDec("@Markup", OverrideBlank(item.Item("Markup"), 0.0, "", 4))
      db.AddParameter("@UnitRate", SqlDbType.Money, OverrideBlank(item.Item("UnitRate"), 0.0, "", 4))

      db.ExecNonQuery("sptItemRateSheetDetailUpdate")

      Dim result As Long = db.ReturnValue
      ' Only 0 counts as success; any other return value, positive included, is reported as a
      ' failed line.
      If result = 0 Then
        data.Item("ItemKey") = item.Item("ItemKey")
        Return item.Item("ItemKey")

      End If
      appendError("This Rate Sheet line could not be updated")
      Return -1
    Catch ex As Exception
      appendError(ex.Message)
      Return -1
    End Try

  End Function

  ''' <summary>
  ''' Builds the export query from the shared import/export generator, narrows it to one sheet and
  ''' returns the rows as CSV in fileData.
  ''' </summary>
  Public Function exportItemRateSheet(request As ASObject)
    If Not initRequest(request) Then Return response

    If Not hasRight("dataexchange") Then
      Return setResponseAccessDenied()
    End If

    Dim itemRateSheetKey As Long = OverrideBlank(parms.Item("ItemRateSheetKey"), 0, "")
    db.RemoveParameters()
    ' The sheet key is bound as a parameter and is not concatenated into the SQL text.
    db.AddParameter("@itemRateSheetKey", itemRateSheetKey.ToString)

    Dim imn As New WJAPP.Admin.ImportX
    Dim errors As New Text.StringBuilder
    Dim sql = imn.generateExportSQL(request, errors)

    ' Appended with AND, so this relies on the generated statement ending in a condition it can
    ' extend.
    sql &= " AND ItemRateSheetKey = @itemRateSheetKey"

    dt = db.ExecuteDataTable(CommandType.Text, sql)

    Dim csv = imn.generateExportCsv(dt, errors)

    data.Add("fileData", csv)
    Return setResponse()

  End Function

  ''' <summary>
  ''' Saves the header first so that its new key can be stamped on the inserted lines before the
  ''' lines are saved.
  ''' </summary>
  Public Function updateEDI(request As ASObject) As ASObject

    If Not initRequest(request) Then return response

    updateItemRateSheet(request)
    ' Set only when the header update succeeded; otherwise no key is there to copy onto the lines.
    Dim rateSheetKey = response.Item("key")

    ' Only lines under insertedItems receive the key; lines in other collections keep the key they
    ' already carry.
    For Each line As ASObject In parms.Item("lines")("insertedItems")
      line.Item("ItemRateSheetKey") = rateSheetKey
    Next

    ' Reuses the same request, so the details handler sees the same parms, including the lines
    ' stamped above.
    updateItemRateSheetDetails(request)

    data.Add("itemRateSheetKey", rateSheetKey)

    Return setResponse()
  End Function

  Public Function getRateSheetByName(request As ASObject)

    If Not initRequest(request) Then Return response

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    ' A blank name becomes an empty string and is cut to 100 characters, the same limit prepImport
    ' applies to RateSheetName.
    db.AddParameter("@RateSheetName", Left(OverrideBlank(parms.Item("rateSheetName"), String.Empty), 100))
    Dim dt As DataTable = db.ExecuteDataTable("sptItemRateSheetGetByRateSheetName")

    ' Only the first matching row is returned. An empty ASObject is sent when nothing matches, so
    ' the client always receives rateSheet.
    If dt.Rows.Count > 0 Then
      data.Add("rateSheet", getASObjectFromDataRow(dt.Rows(0)))
    Else
      data.Add("rateSheet", New ASObject)
    End If

    Return setResponse()
  End Function

  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
    With validation
      ' Header rows must have a name; line rows must have an ItemKey. The check passes only when
      ' no row errors were recorded, including any from prepImport.
      If .fieldScope = Validation.ValidationFieldScope.header Then
        .required("RateSheetName")
      Else
        .required("ItemKey")
      End If
      Return Not .rowErrorsExist
    End With

  End Function

  Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
    With validation
      ' Header rows get a length and boolean check. Line rows have their ItemKey resolved through
      ' ValidItem and stored as the entity key, and Markup and UnitRate must be numeric.
      Select Case .fieldScope

        Case Validation.ValidationFieldScope.header
          .validLength("RateSheetName", 100)
          .validBoolean("Active", True)
        Case Else
          Dim f As New Functions
          .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey"), ItemType.All, -1))
          .validNumber("Markup", 0, False)
          .validNumber("UnitRate", 0, False)
      End Select

      Return Not .rowErrorsExist
    End With
  End Function

End Class


''' <summary>
''' Handlers and import validation for named standard text blocks held per company.
''' </summary>
Public Class StandardTextX
  Inherits RemoteObjectHandler
  Implements IValidation


  Public Function getData(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_purchasing") Then
      Return setResponseAccessDenied()
    End If

    db.RemoveParameters()
    db.AddParameter("@StandardTextKey", OverrideBlank(parms.Item("standardTextKey"), 0, ""))
    Dim dt As DataTable = db.ExecuteDataTable("sptStandardTextGet")
    addTable(dt, "table")

    Return setResponse()
  End Function

  Public Function loadText(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_purchasing") Then
      Return setResponseAccessDenied()
    End If

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    addTable(db.ExecuteDataTable("sptStandardTextGetList"), "list")

    Return setResponse()
  End Function

  Public Function updateText(request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_purchasing") Then
      Return setResponseAccessDenied()
    End If

    db.RemoveParameters()
    db.AddParameter("@StandardTextKey", OverrideBlank(parms.Item("StandardTextKey"), 0, ""))
    db.AddParameter("@CompanyKey", companyKey)
    ' Blank fields take defaults: Type "PO Header", Active 1 and BelowSignature 0. TextName and
    ' StandardText are sent as received.
    db.AddParameter("@Type", OverrideBlank(parms.Item("Type"), "PO Header"))
    db.AddParameter("@TextName", parms.Item("TextName"))
    db.AddParameter("@StandardText", parms.Item("StandardText"))
    db.AddParameter("@Active", OverrideBlank(parms.Item("Active"), 1, ""))
    db.AddParameter("@BelowSignature", OverrideBlank(parms.Item("BelowSignature"), 0L))

    db.ExecNonQuery("sptStandardTextUpdate")
    ' The procedure's return value is placed both in data and in response as the saved key.
    data.Item("key") = db.ReturnValue
    response.Item("StandardTextKey") = db.ReturnValue

    Return setResponse()

  End Function


  Public Function deleteText(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    If Not checkAccess(, , "adminsetup_purchasing") Then
      Return setResponseAccessDenied()
    End If

    db.RemoveParameters()
    db.AddParameter("@StandardTextKey", OverrideBlank(parms.Item("StandardTextKey"), 0, ""))
    db.ExecNonQuery("sptStandardTextDelete")

    ' A negative return means the text was not deleted, and the client gets a message.
    If db.ReturnValue < 0 Then
      appendError("Can not delete this text")
    End If

    Return setResponse()
  End Function

  Public Function updateEDI(request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    ' updateText runs initRequest and its own access check again on the same request.
    Return updateText(request)
  End Function


  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
    With validation

      .required("TextName")
      .required("StandardText")

      Return Not .rowErrorsExist
    End With
  End Function

  Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
    With validation

      .validBoolean("Active", True)
      .validLength("Type", 20)
      .validLength("TextName", 100)
      ' 2147483647 is Int32.MaxValue, so the check puts no practical cap on the text's length.
      .validLength("StandardText", 2147483647)

      Return Not .rowErrorsExist
    End With
  End Function

End Class

End Namespace
