' Handles admin requests for GL settings: copying positive-pay flat-file layouts, maintaining
' profit-and-loss column sets, and loading and saving GL company mappings. Each public handler
' follows the same order: initRequest, then an access check, then a read of request values and
' stored-procedure calls through the shared dm object, with results placed through addTable or
' data before setResponse builds the reply. Every stored-procedure call first clears dm's
' parameters with RemoveParameters and then adds its own. Batch saves go through updateDM, which
' receives per-row insert, update and delete callbacks; the key map it returns is sent back under
' keyMap.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Admin
    Partial Public Class GL
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Replaces every detail row of the target layout FlatFileKey. A positive FlatFileKeyCopy
        ''' copies the details of another saved layout, and -1 or -2 builds one of the built-in
        ''' layouts listed by getStandardLayoutList. Afterwards the target layout is read back and
        ''' its details are returned split by record type.
        ''' </summary>
        Public Function copyPositivePayLayout(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If
            Dim FlatFileKey As Long = OverrideBlank(parms("FlatFileKey"))
            Dim FlatFileKeyCopy As Long = OverrideBlank(parms("FlatFileKeyCopy"))
            ' Returns before the delete below. If a layout were copied onto itself, its details
            ' would be deleted first and the copy would then read an empty source.
            If FlatFileKey = FlatFileKeyCopy Then
                Return setResponse()
            End If
            ' Delete the current details
            dm.RemoveParameters()
            ' The delete runs before the source is checked. A FlatFileKeyCopy of 0, or a negative
            ' key other than -1 and -2, matches no branch below, so the target is left with no
            ' details.
            dm.ExecNonQuery(CommandType.Text, "DELETE FROM tFlatFileDetail WHERE FlatFileKey = " & FlatFileKey.ToString)
            Dim Fields As ArrayList
            Dim dsFlatFileFields As DataSet
            ' Positive keys are read from the saved layout. Table 1 of sptFlatFileGet holds its
            ' detail rows, and each row is written under the target key.
            If FlatFileKeyCopy > 0 Then
                dm.RemoveParameters()
                dm.AddParameter("@FlatFileKey", FlatFileKeyCopy)
                dsFlatFileFields = dm.ExecuteDataset("sptFlatFileGet")
                Fields = New ArrayList
                For Each row As DataRow In dsFlatFileFields.Tables(1).Rows
                    dm.RemoveParameters()
                    ' The key is always sent as 0, so no source detail key is carried over. Each
                    ' row is written under the target FlatFileKey.
                    dm.AddParameter("@FlatFileDetailKey", 0)
                    dm.AddParameter("@FlatFileKey", FlatFileKey)
                    dm.AddParameter("@StartIndex", row("StartIndex"))
                    dm.AddParameter("@EndIndex", row("EndIndex"))
                    dm.AddParameter("@FieldCaption", row("FieldCaption"))
                    dm.AddParameter("@FieldValue", row("FieldValue"))
                    dm.AddParameter("@ValueIsFieldName", row("ValueIsFieldName"))
                    ' The void override value is sent only when VoidOverride is 1. Otherwise the
                    ' parameter is DBNull, so a value stored on the source row is not copied when
                    ' its flag is off.
                    dm.AddParameter("@VoidOverrideValue", IIf(OverrideBlank(row("VoidOverride"), 0) = 1, row("VoidOverrideValue"), DBNull.Value))
                    ' Blank values fall back to defaults: alignment 1, record type 1, required 0,
                    ' format 0 and grouping function 0. The built-in branches below apply the same
                    ' defaults.
                    dm.AddParameter("@Alignment", OverrideBlank(row("Alignment"), 1))
                    dm.AddParameter("@Placeholder", row("Placeholder"))
                    dm.AddParameter("@RecordType", OverrideBlank(row("RecordType"), 1))
                    dm.AddParameter("@Required", OverrideBlank(row("Required"), 0))
                    dm.AddParameter("@Format", OverrideBlank(row("Format"), 0))
                    dm.AddParameter("@GroupingFunction", OverrideBlank(row("GroupingFunction"), 0))
                    dm.ExecNonQuery("sptFlatFileDetailUpdate")
                Next
            Else

                ' Copy fields from the standard layouts
                Select Case FlatFileKeyCopy
                    ' This built-in layout has one record type. Its nine fields cover columns 1 to
                    ' 80 with no gaps. For example, columns 1 to 12, then 13 alone, then 14 to 23,
                    ' and so on up to columns 79 to 80.
                    Case -2
                        Fields = New ArrayList
                        Fields.Add(New PositivePayField(FlatFileKey, "Bank Account Number", 1, 12, "BankAccountNumber", 1, 0, "", 2, "0", 1, 1, 3, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Void Indicator", 13, 13, " ", 0, 1, "V", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Number", 14, 23, "CheckNumber", 1, 0, "", 2, "0", 1, 1, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Amount", 24, 35, "PaymentAmount", 1, 0, "", 2, "0", 1, 1, 3, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Date (YYYYMMDD)", 36, 43, "PaymentDate", 1, 0, "", 1, "", 1, 1, 6, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Void Indicator", 44, 44, " ", 0, 0, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Payee #/Memo", 45, 54, "", 0, 0, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Company Name", 55, 78, "", 0, 0, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Blank Space", 79, 80, "", 0, 0, "", 1, "", 1, 0, 0, 0))

                        ' Each field is sent with the same parameter set and the same defaults as
                        ' the copy loop above. The target layout then reads the same way whichever
                        ' way it was built.
                        For Each field As PositivePayField In Fields
                            dm.RemoveParameters()
                            dm.AddParameter("@FlatFileDetailKey", 0)
                            dm.AddParameter("@FlatFileKey", FlatFileKey)
                            dm.AddParameter("@StartIndex", field.StartIndex)
                            dm.AddParameter("@EndIndex", field.EndIndex)
                            dm.AddParameter("@FieldCaption", field.FieldCaption)
                            dm.AddParameter("@FieldValue", field.FieldValue)
                            dm.AddParameter("@ValueIsFieldName", field.ValueIsFieldName)
                            dm.AddParameter("@VoidOverrideValue", IIf(OverrideBlank(field.VoidOverride, 0) = 1, field.VoidOverrideValue, DBNull.Value))
                            dm.AddParameter("@Alignment", OverrideBlank(field.Alignment, 1))
                            dm.AddParameter("@Placeholder", field.Placeholder)
                            dm.AddParameter("@RecordType", OverrideBlank(field.RecordType, 1))
                            dm.AddParameter("@Required", OverrideBlank(field.Required, 0))
                            dm.AddParameter("@Format", OverrideBlank(field.Format, 0))
                            dm.AddParameter("@GroupingFunction", OverrideBlank(field.GroupingFunction, 0))
                            dm.ExecNonQuery("sptFlatFileDetailUpdate")
                        Next
                    ' This built-in layout has two groups of fields. The first ten cover columns 1
                    ' to 240 with record type 1. The next eight restart at column 1 and again run
                    ' to 240, with record type 3, which is read back as footerFields.
                    Case -1
                        Fields = New ArrayList
                        Fields.Add(New PositivePayField(FlatFileKey, "00", 1, 2, "00", 0, 0, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Checking Account Number", 3, 9, "BankAccountNumber", 1, 0, "", 1, "", 1, 1, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Number", 10, 19, "CheckNumber", 1, 0, "", 1, "", 1, 1, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "20", 20, 21, "20", 0, 1, "21", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Amount", 22, 31, "PaymentAmount", 1, 0, "", 1, "", 1, 1, 3, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Date Issued (MMDDYY)", 32, 37, "PaymentDate", 1, 0, "", 1, "", 1, 1, 4, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "000", 38, 40, "000", 0, 0, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Payee Information Line 1", 41, 90, "PayToName", 1, 1, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Payee Information Line 2", 91, 140, "PayToAddress1", 1, 1, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Payee Information Line 3", 141, 190, "PayToAddress2", 1, 1, "", 1, "", 1, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Payee Information Line 4", 191, 240, "PayToAddress3", 1, 1, "", 1, "", 1, 0, 0, 0))
                        ' This group repeats the first group's column spans (1 to 2, 3 to 9, 10 to
                        ' 19, 20 to 21, 22 to 31, 32 to 37, 38 to 40). Columns 41 to 240 are a
                        ' single blank field instead of the four 50-column payee lines.
                        Fields.Add(New PositivePayField(FlatFileKey, "00", 1, 2, "00", 0, 0, "", 1, "", 3, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Checking Account Number", 3, 9, "BankAccountNumber", 1, 0, "", 1, "", 3, 1, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Number", 10, 19, "9999999999", 0, 0, "", 1, "", 3, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "40", 20, 21, "40", 0, 1, "43", 1, "", 3, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Check Amount", 22, 31, "PaymentAmount", 1, 0, "", 1, "", 3, 1, 3, 1))
                        Fields.Add(New PositivePayField(FlatFileKey, "Total Count", 32, 37, "CheckNumber", 1, 0, "", 1, "", 3, 1, 0, 2))
                        Fields.Add(New PositivePayField(FlatFileKey, "00", 38, 40, "000", 0, 0, "", 1, "", 3, 0, 0, 0))
                        Fields.Add(New PositivePayField(FlatFileKey, "Blank", 41, 240, "", 0, 0, "", 1, "", 3, 0, 0, 0))

                        ' The field list differs from case -2, but each field is written with the
                        ' same parameter set and defaults.
                        For Each field As PositivePayField In Fields
                            dm.RemoveParameters()
                            dm.AddParameter("@FlatFileDetailKey", 0)
                            dm.AddParameter("@FlatFileKey", FlatFileKey)
                            dm.AddParameter("@StartIndex", field.StartIndex)
                            dm.AddParameter("@EndIndex", field.EndIndex)
                            dm.AddParameter("@FieldCaption", field.FieldCaption)
                            dm.AddParameter("@FieldValue", field.FieldValue)
                            dm.AddParameter("@ValueIsFieldName", field.ValueIsFieldName)
                            dm.AddParameter("@VoidOverrideValue", IIf(OverrideBlank(field.VoidOverride, 0) = 1, field.VoidOverrideValue, DBNull.Value))
                            dm.AddParameter("@Alignment", OverrideBlank(field.Alignment, 1))
                            dm.AddParameter("@Placeholder", field.Placeholder)
                            dm.AddParameter("@RecordType", OverrideBlank(field.RecordType, 1))
                            dm.AddParameter("@Required", OverrideBlank(field.Required, 0))
                            dm.AddParameter("@Format", OverrideBlank(field.Format, 0))
                            dm.AddParameter("@GroupingFunction", OverrideBlank(field.GroupingFunction, 0))
                            dm.ExecNonQuery("sptFlatFileDetailUpdate")
                        Next
                End Select

            End If
            ' The layout is reread from the database, not built from the fields just written. The
            ' client then receives whatever defaults and keys the stored procedure stored.
            dm.RemoveParameters()
            dm.AddParameter("@FlatFileKey", FlatFileKey)
            dsFlatFileFields = dm.ExecuteDataset("sptFlatFileGet")
            addTable(dsFlatFileFields.Tables(0), "positivePayLayout")

            ' One DataView over the detail table is refiltered three times. ToTable copies each
            ' filtered result, so the three tables stay separate: record type 1 goes to
            ' detailFields, 2 to headerFields and 3 to footerFields.
            Dim dvFields As DataView = dsFlatFileFields.Tables(1).DefaultView
            dvFields.RowFilter = "RecordType = 1"
            addTable(dvFields.ToTable, "detailFields")
            dvFields.RowFilter = "RecordType = 2"
            addTable(dvFields.ToTable, "headerFields")
            dvFields.RowFilter = "RecordType = 3"
            addTable(dvFields.ToTable, "footerFields")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Builds the list of built-in positive-pay layouts as k/l pairs. Each k (-1 and -2) is a
        ''' key that copyPositivePayLayout handles in its Select Case, so adding a layout here also
        ''' needs a matching case there.
        ''' </summary>
        Private Function getStandardLayoutList() As Array
            Dim layouts As New ArrayList
            Dim layout As ASObject

            layout = New ASObject
            layout.Add("k", -1)
            layout.Add("l", "BMO Positive Pay")
            layouts.Add(layout)

            layout = New ASObject
            layout.Add("k", -2)
            layout.Add("l", "BofA Positive Pay")
            layouts.Add(layout)

            Return layouts.ToArray
        End Function

#Region "Profit And Loss Layout"

        ''' <summary>
        ''' Returns the company's profit-and-loss column sets. Before returning, the DateLastRun and
        ''' DateModified values in each row are shifted to the user's time zone with timeZoneIndex.
        ''' </summary>
        Public Function loadProfitAndLossLayoutList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If

            ' Setup data is packaged only when the request's "loaded" flag is not set. A client
            ' that already holds it can skip this work on repeat calls.
            If Not loaded("loaded") Then
                packageSetup(data, , "adminsetup_GLSettings", "")
            End If

            dm.RemoveParameters()
            dm.AddParameter("@CompanyKey", companyKey)

            Dim dt As DataTable = dm.ExecuteDataTable("sptColumnSetGetList")
            For Each row As DataRow In dt.Rows
                RowToLocalTime(row, "DateLastRun,DateModified", timeZoneIndex)
            Next
            addTable(dt, "list")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads one column set for editing. Table 0 of sptColumnSetGet is returned as a single
        ''' header object and table 1 as the columns. A missing ColumnSetKey is sent as 0.
        ''' </summary>
        Public Function loadProfitAndLossLayoutEdit(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If
            If Not loaded("loaded") Then
                ' Unlike the list call, this setup package also asks for FirstMonth.
                packageSetup(data, , "adminsetup_GLSettings", "FirstMonth")
            End If
            Dim keyReport As Long = OverrideBlank(parms("ColumnSetKey"), 0)
            dm.RemoveParameters()
            dm.AddParameter("@ColumnSetKey", keyReport)
            Dim ds As DataSet = dm.ExecuteDataset("sptColumnSetGet")
            data.Add("header", getASObjectFromDataRow(ds.Tables(0)))
            addTable(ds.Tables(1), "columns")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the batch of changed columns through updateDM. The same function handles both new
        ''' and existing rows, because its key parameter is 0 for a new row.
        ''' </summary>
        Public Function updateProfitAndLossLayoutColumn(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If
            response.Add("keyMap", updateDM(parms("columns"), "columns", "ColumnSetDetailKey", New DataManager.UpdateMethodCall(AddressOf updateProfitAndLossLayoutColumnDM), New DataManager.UpdateMethodCall(AddressOf updateProfitAndLossLayoutColumnDM), New DataManager.DeleteMethodCall(AddressOf deleteProfitAndLossLayoutColumnDM)))
            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes one column row and returns the stored procedure's return value, which updateDM
        ''' uses for its key map. A negative result is recorded as an error against the row's
        ''' ColumnSetDetailKey and is still returned.
        ''' </summary>
        Private Function updateProfitAndLossLayoutColumnDM(ByVal item As ASObject) As Long
            dm.RemoveParameters()
            dm.AddParameter("@ColumnSetDetailKey", OverrideBlank(item("ColumnSetDetailKey"), 0))
            dm.AddParameter("@ColumnSetKey", OverrideBlank(item("ColumnSetKey"), 0))
            dm.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0))
            ' HeaderLabel, Period and Calculation use OverrideBlank with no default, unlike the
            ' numeric fields, which default to 0.
            dm.AddParameter("@HeaderLabel", OverrideBlank(item("HeaderLabel")))
            dm.AddParameter("@Source", OverrideBlank(item("Source"), 0))
            dm.AddParameter("@Period", OverrideBlank(item("Period")))
            dm.AddParameter("@StartOffset", OverrideBlank(item("StartOffset"), 0))
            dm.AddParameter("@EndOffset", OverrideBlank(item("EndOffset"), 0))
            dm.AddParameter("@Calculation", OverrideBlank(item("Calculation")))
            dm.AddParameter("@YearOffset", OverrideBlank(item("YearOffset"), 0))
            ' userKey is sent with each write, and the procedure receives it alongside the row
            ' values.
            dm.AddParameter("@UserKey", userKey)
            dm.ExecNonQuery("sptColumnSetDetailUpdate")
            If dm.ReturnValue < 0 Then
                appendError(dm.ReturnValue.ToString, "row", item("ColumnSetDetailKey"), "adminProfitAndLossLayout")
            End If
            Return dm.ReturnValue
        End Function

        ''' <summary>
        ''' Deletes one column row. Its key is passed as received, without OverrideBlank. A negative
        ''' return value is recorded as an error against that key.
        ''' </summary>
        Private Sub deleteProfitAndLossLayoutColumnDM(ByVal item As ASObject)
            dm.RemoveParameters()
            dm.AddParameter("@ColumnSetDetailKey", item("ColumnSetDetailKey"))
            dm.ExecNonQuery("sptColumnSetDetailDelete")
            If dm.ReturnValue < 0 Then
                appendError(dm.ReturnValue.ToString, "row", item("ColumnSetDetailKey"), "adminProfitAndLossLayout")
            End If
        End Sub

        ''' <summary>
        ''' Moves the dragged column (dragKey) to displayOrder. The reordered column table returned
        ''' by the procedure is sent back, so the client can refresh without another load.
        ''' </summary>
        Public Function updateProfitAndLossLayoutOrder(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If
            Dim dragKey As Long = OverrideBlank(parms("dragKey"), 0)
            Dim displayOrder As Integer = OverrideBlank(parms("displayOrder"), 0)

            dm.RemoveParameters()
            dm.AddParameter("@InsertedKey", dragKey)

            dm.AddParameter("@InsertedDisplayOrder", displayOrder)
            addTable(dm.ExecuteDataTable("sptColumnSetDetailUpdateDisplayOrder"), "columns")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Inserts or updates the column-set header. A non-negative return value is sent back as
        ''' ColumnSetKey, so a new set gets its key here. A negative value is recorded as an error
        ''' instead.
        ''' </summary>
        Public Function updateProfitAndLossLayout(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If
            dm.RemoveParameters()

            ' ColumnSetKey and SetName are passed straight from the request, without
            ' OverrideBlank.
            dm.AddParameter("@ColumnSetKey", parms("ColumnSetKey"))
            dm.AddParameter("@CompanyKey", companyKey)
            dm.AddParameter("@SetName", parms("SetName"))
            dm.AddParameter("@UserKey", userKey)
            dm.ExecNonQuery("sptColumnSetUpdate")

            If dm.ReturnValue < 0 Then
                If dm.ReturnValue < 0 Then
                    appendError(dm.ReturnValue.ToString, "row", dm.ReturnValue, "adminProfitAndLossLayout")
                End If
            Else
                data.Add("ColumnSetKey", dm.ReturnValue)
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' This handler checks access with hasRight instead of checkAccess. The delete's return
        ''' value is not examined, so the response is the same whether or not a row was removed.
        ''' </summary>
        Public Function deleteProfitAndLossLayout(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not hasRight("adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If

            dm.RemoveParameters()
            dm.AddParameter("@ColumnSetKey", OverrideBlank(parms("ColumnSetKey"), 0))
            dm.ExecNonQuery("sptColumnSetDelete")

            Return setResponse()
        End Function

#End Region

#Region "GL Company Mapping"

        ''' <summary>
        ''' Returns the company's GL company mapping lines. The setup package requested here
        ''' includes UseGLCompany.
        ''' </summary>
        Public Function loadGLCompanyMapping(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If

            If Not loaded("loaded") Then
                packageSetup(data, , "adminsetup_GLSettings", "UseGLCompany")
            End If

            dm.RemoveParameters()
            dm.AddParameter("@CompanyKey", companyKey)

            Dim dt As DataTable = dm.ExecuteDataTable("sptGLCompanyMapGetList")
            addTable(dt, "list")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the batch of mapping lines through updateDM, keyed on GLCompanyMapKey. The same
        ''' line routine serves inserts and updates, and a separate one handles deletes.
        ''' </summary>
        Public Function updateGLCompanyMapping(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            End If
            If Not checkAccess("", 0, "adminsetup_GLSettings", True) Then
                Return setResponseAccessDenied()
            End If

            response.Add("keyMap", updateDM(parms("lines"), "lines", "GLCompanyMapKey", New DataManager.UpdateMethodCall(AddressOf updateGLCompanyMappingLine), New DataManager.UpdateMethodCall(AddressOf updateGLCompanyMappingLine), New DataManager.DeleteMethodCall(AddressOf deleteGLCompanyMappingLine)))
            Return setResponse()
        End Function

#End Region

    End Class
End Namespace
