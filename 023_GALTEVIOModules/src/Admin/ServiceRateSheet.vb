' Serves a time rate sheet made of a header plus one rate line per service. getData returns the
' sheet header and the company's service rates for that sheet as the "header" and "lines" tables.
' updateData saves the header first, then inserts each submitted line under the key that the
' header save returned. deleteData removes a sheet by key. Every request method returns response
' at once when initRequest fails. For imports, prepImport and validateData use the validation's
' fieldScope to tell header fields (fieldsInFile) apart from line fields.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Admin
Public Class ServiceRateSheet
  Inherits TransactionEntryBase
  Implements IValidation

  Public Overrides Function getData(ByVal request As ASObject) As ASObject

    ' Request Parms
    ' 1.  TimeRateSheetKey
    '
    If Not initRequest(request, True, False) Then Return response

    ' TimeRateSheetKey passes through OverrideBlank with a fallback of 0, and both procedures
    ' below receive the result.
    Dim timeRateSheetKey As Int64 = u.OverrideBlank(parms("TimeRateSheetKey"), 0, "")

    d.RemoveParameters(False)
    d.AddParameter("@TimeRateSheetKey", timeRateSheetKey, 0, 0)
    addTable(d.ExecuteDataTable("sptTimeRateSheetGet"), "header", "")

    ' The parameter list is rebuilt for the detail procedure, which, unlike the header call, also
    ' takes CompanyKey.
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@TimeRateSheetKey", timeRateSheetKey, 0, 0)
    addTable(d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines", "")

    Return setResponse()

  End Function

  Public Overrides Function updateData(ByVal request As ASObject) As ASObject

    Dim forecastItem As ASObject
    Dim forecastItemLines(-1)

    If Not initRequest(request, True, False) Then Return response
    Try
      forecastItem = parms("header")

      With d

        .RemoveParameters(False)
        .AddParameter("@TimeRateSheetKey", SqlDbType.Int, 16, u.OverrideBlank(forecastItem("TimeRateSheetKey"), 0, ""), 0, 0)
        .AddParameter("@RateSheetName", SqlDbType.VarChar, 100, u.DBValue(forecastItem("RateSheetName")), 0, 0)
        .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
        .AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(forecastItem("Active")), 0, 0)

        .ExecNonQuery("sptTimeRateSheetUpdate")
        ' A negative ReturnValue counts as a failed save. Otherwise ReturnValue is taken as the
        ' sheet's key and stored in response("key"), which every line insert below reads.
        If .ReturnValue < 0 Then
          appendError("This Rate Sheet could not be updated", "row", "", "")
        Else
          response("key") = .ReturnValue
        End If

      End With

      ' Lines are written only after the header saved without errors, so response("key") is
      ' already set when they use it.
      If Not errorsExist Then
        ' "lines" may arrive as a plain array or as an object whose insertedItems member holds the
        ' rows; in the second case only that member is read.
        If TypeOf parms("lines") Is Array Then
          forecastItemLines = parms("lines")
        Else
          forecastItemLines = parms("lines")("insertedItems")
        End If
        For i As Integer = 0 To forecastItemLines.Length - 1
          With d
            .RemoveParameters(False)
            .AddParameter("@TimeRateSheetKey", SqlDbType.Int, response("key"))
            .AddParameter("@ServiceKey", SqlDbType.Int, forecastItemLines(i)("ServiceKey"))
            ' Each line maps Rate1 to Rate5 onto @HourlyRate1 to @HourlyRate5, each passed through
            ' OverrideBlank with a 0.0 fallback.
            .AddParameter("@HourlyRate1", SqlDbType.Money, u.OverrideBlank(forecastItemLines(i)("Rate1"), 0.0, "", 5))
            .AddParameter("@HourlyRate2", SqlDbType.Money, u.OverrideBlank(forecastItemLines(i)("Rate2"), 0.0, "", 5))
            .AddParameter("@HourlyRate3", SqlDbType.Money, u.OverrideBlank(forecastItemLines(i)("Rate3"), 0.0, "", 5))
            .AddParameter("@HourlyRate4", SqlDbType.Money, u.OverrideBlank(forecastItemLines(i)("Rate4"), 0.0, "", 5))
            .AddParameter("@HourlyRate5", SqlDbType.Money, u.OverrideBlank(forecastItemLines(i)("Rate5"), 0.0, "", 5))

            .ExecNonQuery("sptTimeRateSheetDetailInsert")
          End With
        Next
      End If

    Catch ex As Exception
      ' Any exception, whether from the header save or from a line insert, becomes a single row
      ' error, and the method still returns through setResponse.
      appendError(ex.Message, "row", "", "")
    End Try

    Return setResponse()

  End Function

  Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

    If Not initRequest(request, True, False) Then Return response

    d.RemoveParameters(False)
    d.AddParameter("@TimeRateSheetKey", u.OverrideBlank(parms("TimeRateSheetKey"), 0, ""), 0, 0)

    d.ExecNonQuery("sptTimeRateSheetDelete")

    ' Only a ReturnValue of -1 has a message; the Select lists no other negative codes.
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -1
          appendError("This value can not be deleted", "row", "", "")
      End Select
    End If

    Return setResponse()

  End Function


#Region "Import"

  Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

    With validation
      ' fieldsInFile scope covers the sheet-level fields. The 100-character limit matches the
      ' VarChar(100) size of @RateSheetName in updateData.
      If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.fieldsInFile Then
        .validLength("RateSheetName", 100)
        .validBoolean("Active", True)
      Else
        Dim f As New Functions
        ' ServiceKey is resolved through Functions.validService for the validation's company, and
        ' the result is stored with setEntityKey.
        .setEntityKey("ServiceKey", f.validService(.companyKey, .getFieldValue("ServiceKey"), -1), False, "")
        .validNumber("Rate1", 0.0, False)
        .validNumber("Rate2", 0.0, False)
        .validNumber("Rate3", 0.0, False)
        .validNumber("Rate4", 0.0, False)
        .validNumber("Rate5", 0.0, False)
      End If

      Return Not .rowErrorsExist
    End With

  End Function

  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

    With validation
      If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.fieldsInFile Then
        .required("RateSheetName")
      Else
        ' Line rows need a service and Rate1; Rate2 to Rate5 are not required.
        .required("ServiceKey")
        .required("Rate1")
      End If

      Return Not .rowErrorsExist
    End With

  End Function

#End Region


End Class
End Namespace
