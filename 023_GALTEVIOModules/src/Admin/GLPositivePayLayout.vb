' Maintains positive pay flat-file layouts, each a header record with detail rows that describe
' fixed-width fields, and turns a stored layout plus payment rows into text. The request handlers
' rely on initRequest to fill parms and response, and they report problems through appendError.
' updateData saves the header first and then hands its key to new detail rows, all inside one
' transaction. createFlatFile reuses the private getData overload to load the field rows and gives
' them to a FixedWidthReport keyed by PosPay_RecordType.
Imports GALTEVIO.Framework
Imports GALTEVIO.Utility
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Imports System.Web
Namespace Admin
Public Class GLPositivePayLayout
    Inherits TransactionEntryBase

#Region "Positive Pay Layout Functions"
    ''' <summary>
    ''' Codes stored in each detail row's RecordType column; updateFlatFileDetail turns a blank
    ''' RecordType into 1, which is DETAIL.
    ''' </summary>
    Enum PosPay_RecordType
        DETAIL = 1
        HEADER = 2
        FOOTER = 3
    End Enum
#End Region

    Public Overrides Function getData(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim flatFileKey As Long = OverrideBlank(parms("FlatFileKey"), 0)

        ' Table 0 holds the layout header and table 1 holds its field rows; both are sent back to
        ' the client.
        Dim ds As DataSet = getData(flatFileKey)
        addTable(ds.Tables(0), "header")
        addTable(ds.Tables(1), "lines")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Shared by the request handler and createFlatFile, so both read the same procedure result.
    ''' </summary>
    Private Overloads Function getData(ByVal flatFileKey As Long) As DataSet
        db.RemoveParameters(False)
        db.AddParameter("@FlatFileKey", flatFileKey)
        Return db.ExecuteDataset("sptFlatFileGet")
    End Function


    Public Overrides Function updateData(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
        ' Stays -1 in the response key if an exception is thrown before the header is saved.
        Dim flatFileKey As Long = -1

        Try

            ' Keeps the connection open so the header and detail saves share one transaction; the
            ' flag is restored after the explicit close below.
            db.AutoCloseConnection = False
            db.BeginTransaction()

            flatFileKey = updateFlatFileHeader(parms("header"))

            ' A negative key from the header save skips every detail row.
            If flatFileKey > 0 Then
                Dim lineDm As New DataManager(parms("lines"))

                ' A new layout's rows carry FlatFileKey 0, and setParentKey swaps that 0 for the
                ' new key; if the header comes back as 42, rows holding 0 become 42.
                If OverrideBlank(parms("header")("FlatFileKey"), 0) = 0 Then
                    lineDm.setParentKey("FlatFileKey", 0, flatFileKey)
                End If
                ' One routine serves both insert and update, because updateFlatFileDetail sends
                ' key 0 for rows that have none.
                response("keyMap") = updateDM(lineDm, "lines", "FlatFileDetailKey", New DataManager.UpdateMethodCall(AddressOf updateFlatFileDetail), New DataManager.UpdateMethodCall(AddressOf updateFlatFileDetail), New DataManager.DeleteMethodCall(AddressOf deleteFlatFileDetail))
            End If

            ' Any error recorded during the saves, including a negative return code, undoes the
            ' header and every line together.
            If response.ContainsKey("errors") Then
                db.RollbackTransaction()
            Else
                db.CommitTransaction()
            End If


        Catch ex As Exception
            appendError(ex.Message)
            db.RollbackTransaction()
        End Try

        db.CloseConnection()
        db.AutoCloseConnection = True

        response.Add("key", flatFileKey)

        Return setResponse()

    End Function

    Function updateFlatFileHeader(val As ASObject) As Long

        Dim flatFileKey As Long = -9999

        db.RemoveParameters(False)
        db.AddParameter("@FlatFileKey", OverrideBlank(val("FlatFileKey"), 0))
        db.AddParameter("@Type", val("Type"))
        db.AddParameter("@LayoutName", val("LayoutName"))
        db.AddParameter("@CompanyKey", companyKey)
        db.ExecNonQuery("sptFlatFileUpdate")


        ' The procedure's return value is the saved key; a negative value is logged as an error
        ' but is still returned.
        flatFileKey = db.ReturnValue

        If flatFileKey < 0 Then
            Dim tmp As Long = db.ReturnValue
            appendError("There was a problem saving the record")
        End If

        Return flatFileKey
    End Function

    Private Function updateFlatFileDetail(val As ASObject) As Long
        Dim flatFileDetailKey As Long = -9999

        db.RemoveParameters(False)
        db.AddParameter("@FlatFileDetailKey", OverrideBlank(val("FlatFileDetailKey"), 0))
        db.AddParameter("@FlatFileKey", val("FlatFileKey"))
        db.AddParameter("@StartIndex", val("StartIndex"))
        db.AddParameter("@EndIndex", val("EndIndex"))
        db.AddParameter("@FieldCaption", val("FieldCaption"))
        db.AddParameter("@FieldValue", val("FieldValue"))
        db.AddParameter("@ValueIsFieldName", val("ValueIsFieldName"))
        ' VoidOverrideValue is stored only when VoidOverride is 1; otherwise NULL is saved.
        db.AddParameter("@VoidOverrideValue", IIf(OverrideBlank(val("VoidOverride"), 0) = 1, val("VoidOverrideValue"), DBNull.Value))
        ' Blank values get defaults: Alignment and RecordType become 1, while Required, Format and
        ' GroupingFunction become 0.
        db.AddParameter("@Alignment", OverrideBlank(val("Alignment"), 1))
        db.AddParameter("@Placeholder", val("Placeholder"))
        db.AddParameter("@RecordType", OverrideBlank(val("RecordType"), 1))
        db.AddParameter("@Required", OverrideBlank(val("Required"), 0))
        db.AddParameter("@Format", OverrideBlank(val("Format"), 0))
        db.AddParameter("@GroupingFunction", OverrideBlank(val("GroupingFunction"), 0))
        db.ExecNonQuery("sptFlatFileDetailUpdate")

        flatFileDetailKey = db.ReturnValue

        If flatFileDetailKey < 0 Then
            Dim tmp As Long = db.ReturnValue
            ' The error is tied to the "lines" table and the row's incoming key, which is 0 for a
            ' new row.
            appendError("There was a problem saving the record", "lines", OverrideBlank(val("FlatFileDetailKey"), 0))
        End If

        Return flatFileDetailKey
    End Function

    Public Overrides Function deleteData(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Try

            db.RemoveParameters(False)
            ' This runs without a transaction, and failures are returned as errors instead of
            ' being thrown.
            db.AddParameter("@FlatFileKey", OverrideBlank(parms("FlatFileKey"), 0))
            db.ExecNonQuery("sptFlatFileDelete")

        Catch ex As Exception
            appendError(ex.Message)
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Passed to updateDM as the delete callback for line rows.
    ''' </summary>
    Public Sub deleteFlatFileDetail(val As ASObject)
        db.RemoveParameters(False)
        db.AddParameter("@FlatFileDetailKey", OverrideBlank(val("FlatFileDetailKey"), 0))
        db.ExecNonQuery("sptFlatFileDetailDelete")
    End Sub

    Function createFlatFile(flatFileKey As Long, paymentData As DataTable, runMgr As GALTEVIO.Reports.Framework.ReportRunManager) As String
        Dim ds As DataSet = getData(flatFileKey)
        Dim frpt As GALTEVIO.Reports.Framework.FixedWidthReport = New GALTEVIO.Reports.Framework.FixedWidthReport(paymentData, runMgr, "positive_pay", response)
        ' Loads the inherited dt with the layout's field rows from table 1.
        dt = ds.Tables(1)
        frpt.addRecordType(GLPositivePayLayout.PosPay_RecordType.HEADER, "Header")
        frpt.addRecordType(GLPositivePayLayout.PosPay_RecordType.DETAIL, "Detail")
        frpt.addRecordType(GLPositivePayLayout.PosPay_RecordType.FOOTER, "Footer")
        frpt.loadFieldStructure(dt)
        ' When the field set is invalid, no payment data is loaded, but text is still produced
        ' unless an error has been recorded.
        If frpt.ValidFieldSet Then
            frpt.loadData()
        End If

        If Not errorsExist Then
            Return frpt.createTextFile()
        End If
        ' The empty string tells the caller that errors were recorded.
        Return ""
    End Function

    Sub New()
    End Sub
    ''' <summary>
    ''' Keeps the caller's response object, which createFlatFile also passes to FixedWidthReport.
    ''' </summary>
    Public Sub New(ByRef response As ASObject)
        Me.response = response
    End Sub
    
End Class
End Namespace
