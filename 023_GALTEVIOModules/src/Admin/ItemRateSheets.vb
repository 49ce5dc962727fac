' Loads and saves item rate sheets: a header row with a name and active flag, plus lines that give
' items a markup and a unit rate. For an existing sheet, getData first runs
' sptItemRateSheetNewItems, then returns the header and lines tables. updateData saves the header
' and, only if no error was recorded, saves each line under the key it returned. The Validation
' region checks header rows and line rows separately, chosen by the row's field scope.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Admin
    Public Class ItemRateSheets
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        Public Overrides Function getData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim key As Long = u.OverrideBlank(parms("ItemRateSheetKey"), 0)
            ' A key above 0 means an existing sheet. For a new sheet the key is 0, this step is
            ' skipped, and the two reads below run with key 0.
            If key > 0 Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ItemRateSheetKey", key)
                d.ExecNonQuery("sptItemRateSheetNewItems")
            End If
            d.RemoveParameters()
            d.AddParameter("@ItemRateSheetKey", key)
            Me.addTable(d.ExecuteDataTable("sptItemRateSheetGet"), "header")
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ItemRateSheetKey", key)
            Me.addTable(d.ExecuteDataTable("sptItemRateSheetDetailGetList"), "lines")
            Return setResponse()
        End Function

        Public Overrides Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Try
                Dim dataItem As ASObject = parms("header")
                d.RemoveParameters()
                d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem("ItemRateSheetKey"), 0))
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, u.DBValue(dataItem("RateSheetName")))
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem("Active")))
                d.ExecNonQuery("sptItemRateSheetUpdate")
                ' A negative return leaves response key unset and records an error, which makes
                ' errorsExist true so the lines loop is skipped.
                If d.ReturnValue < 0 Then
                    appendError("This Rate Sheet could not be updated")
                Else
                    response("key") = d.ReturnValue
                End If

                If Not errorsExist Then
                    Dim lines As Array
                    ' Lines may arrive as a plain array or as an object holding insertedItems; in
                    ' the second case only the insertedItems rows are saved.
                    If Not TypeOf parms("lines") Is Array Then
                        lines = parms("lines")("insertedItems")
                    Else
                        lines = parms("lines")
                    End If
                    For x As Integer = 0 To lines.Length - 1
                        d.RemoveParameters()
                        ' Each line uses the header key just returned, so the lines of a new sheet
                        ' attach to the key produced by sptItemRateSheetUpdate.
                        d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, response("key"))
                        d.AddParameter("@ItemKey", SqlDbType.Int, lines(x)("ItemKey"))
                        d.AddParameterDec("@Markup", u.OverrideBlank(lines(x)("Markup"), 0.0))
                        d.AddParameter("@UnitRate", SqlDbType.Money, u.OverrideBlank(lines(x)("UnitRate"), 0.0))
                        d.ExecNonQuery("sptItemRateSheetDetailUpdate")
                    Next
                End If

            Catch ex As Exception
                ' Exceptions are appended as errors rather than thrown, and the response is still
                ' built below.
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function
        Public Overrides Function deleteData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            d.RemoveParameters()
            d.AddParameter("@ItemRateSheetKey", u.OverrideBlank(parms("ItemRateSheetKey"), 0))
            d.ExecNonQuery("sptItemRateSheetDelete")

            ' Only -1 gets a message; other negative values still return a normal response.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("This value can not be deleted")

                End Select
            End If

            Return setResponse()

        End Function
#Region "Validation and Import"
        Public Overloads Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            With validation
                ' fieldScope tells a header row from a line row. The 100-character name limit
                ' matches the RateSheetName parameter size in updateData.
                If .fieldScope = Validation.ValidationFieldScope.HeaderRow Then
                    .validLength("RateSheetName", 100)
                    .validBoolean("Active", True)
                Else
                    Dim f As New GALTEVIO.Framework.Functions
                    ' A line's ItemKey value is resolved to an item key within the row's company.
                    .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey")))
                    .validNumber("Markup", 0.0)
                    .validNumber("UnitRate", 0.0)
                End If
                Return Not .rowErrorsExist
            End With
        End Function
        Public Overloads Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            With validation
                ' A header needs a name and a line needs an item; nothing else is required.
                If .fieldScope = Validation.ValidationFieldScope.HeaderRow Then
                    .required("RateSheetName")
                Else
                    .required("ItemKey")
                End If
                Return Not .rowErrorsExist
            End With
        End Function
#End Region

    End Class

End Namespace
