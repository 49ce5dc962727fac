' Loads, saves and deletes a column set: a header with a SetName and its detail lines, each with
' display order, label, source, period offsets and calculation. getData returns the first table of
' sptColumnSetGet as "header" and the second as "lines". updateData saves the header and all line
' changes inside one transaction. The header goes first so its key is available to new lines; then
' updateDM sends each line to updateDetail or deleteDetail, and any appended error rolls the whole
' save back. deleteData removes a set by its key.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Modules.Admin

Namespace Admin
Public Class GLCorporatePLLayout
    Inherits TransactionEntryBase

    Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        ' A blank ColumnSetKey is replaced with 0.
        Dim setKey As Long = u.OverrideBlank(parms("ColumnSetKey"), 0, "")
        Dim ds As DataSet = getData(setKey)

        ' The dataset must hold at least two tables; header and lines are read by position.
        addTable(ds.Tables(0), "header")
        addTable(ds.Tables(1), "lines")

        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Private overload that only runs the query; the public getData handles the request and
    ''' response.
    ''' </summary>
    Private Overloads Function getData(ByVal columnSetKey As Long) As DataSet
        d.RemoveParameters(False)
        d.AddParameter("@ColumnSetKey", columnSetKey)

        Return d.ExecuteDataset("sptColumnSetGet")
    End Function

    Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' Update the request info with what was passed in from the client. If there is an error, then return
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        ' irt stays -1 if the header save throws, and -1 is never treated as a saved key.
        Dim irt As Long = -1 'Item result

        Try

            ' Auto-close is turned off so the connection stays open across the header and line
            ' calls that share the transaction.
            d.AutoCloseConnection = False
            d.BeginTransaction()

            irt = updateHeader(parms("header"))
            ' Lines are saved only when the header returned a positive key.
            If irt > 0 Then
                Dim dm As New DataManager(parms("lines"))
                ' For a new header (blank or 0 key), setParentKey passes the new key irt to the
                ' lines so they belong to the set just created.
                If u.OverrideBlank(parms("header")("ColumnSetKey"), 0, "") = 0 Then
                    dm.setParentKey("ColumnSetKey", 0, irt)
                End If
                ' updateDetail serves both inserted and updated lines. The resulting key map is
                ' returned to the client as keyMap.
                response("keyMap") = Me.updateDM(dm, "lines", "ColumnSetDetailKey", AddressOf updateDetail, AddressOf updateDetail, AddressOf deleteDetail, True)
            End If
        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

        ' errorsExist also catches errors appended by updateHeader and updateDetail without an
        ' exception, so any failed line rolls back the header as well.
        If Me.errorsExist = True Then
            d.RollbackTransaction()
        Else
            response.Add("key", irt)
            d.CommitTransaction()
        End If

        ' The connection is closed and auto-close restored on both the commit and rollback paths.
        d.CloseConnection()
        d.AutoCloseConnection = True

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Every negative code from sptColumnSetUpdate gives the same generic message. r's initial
    ''' -9999 is always overwritten by ReturnValue.
    ''' </summary>
    Private Function updateHeader(ByVal val As com.TheSilentGroup.Fluorine.ASObject) As Long
        Dim r As Long = -9999
        d.RemoveParameters(False)
        d.AddParameter("@ColumnSetKey", val("ColumnSetKey"))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@SetName", val("SetName"))
        d.ExecNonQuery("sptColumnSetUpdate")

        r = d.ReturnValue
        If r < 0 Then
            Select Case d.ReturnValue
                Case Else
                    appendError("There was a problem saving the record")
            End Select
        End If

        Return r
    End Function


    Private Function updateDetail(ByVal val As com.TheSilentGroup.Fluorine.ASObject) As Long
        Dim r As Long = -9999
        d.RemoveParameters(False)

        'Add the key if we are updating.
        If u.OverrideBlank(val("ColumnSetDetailKey"), 0, "") > 0 Then
            d.AddParameter("@ColumnSetDetailKey", u.DBValue(val("ColumnSetDetailKey")))
        End If

        d.AddParameter("@ColumnSetKey", val("ColumnSetKey"))
        d.AddParameter("@DisplayOrder", u.DBValue(val("DisplayOrder"), 0))
        d.AddParameter("@HeaderLabel", u.DBValue(val("HeaderLabel")))
        d.AddParameter("@Source", val("Source"))
        d.AddParameter("@Period", u.DBValue(val("Period")))
        d.AddParameter("@StartOffset", u.DBValue(val("StartOffset")))
        d.AddParameter("@EndOffset", u.DBValue(val("EndOffset")))
        d.AddParameter("@Calculation", u.DBValue(val("Calculation")))
        d.AddParameter("@YearOffset", u.DBValue(val("YearOffset")))
        d.ExecNonQuery("sptColumnSetDetailUpdate")

        r = d.ReturnValue
        If r < 0 Then
            Select Case d.ReturnValue
                Case Else
                    ' The error is tied to "lines" and to the line's key, which is 0 for a new
                    ' line.
                    appendError("There was a problem saving the record", "lines", u.OverrideBlank(val("ColumnSetDetailKey"), 0, ""))
            End Select
        End If

        Return r
    End Function


    ''' <summary>
    ''' The delete procedure's return value is not checked; only exceptions produce an error.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        Try
            d.RemoveParameters(False)
            d.AddParameter("@ColumnSetKey", u.OverrideBlank(parms("ColumnSetKey"), 0, ""))
            d.ExecNonQuery("sptColumnSetDelete")
        Catch ex As Exception
            Me.appendError(ex.Message)
        End Try

        Return Me.setResponse
    End Function

    ''' <summary>
    ''' No return value is checked here. An exception goes up through updateDM to updateData's Try,
    ''' which leads to a rollback.
    ''' </summary>
    Public Sub deleteDetail(ByVal val As com.TheSilentGroup.Fluorine.ASObject)
        d.RemoveParameters(False)
        d.AddParameter("@ColumnSetDetailKey", u.OverrideBlank(val("ColumnSetDetailKey"), 0, ""))
        d.ExecNonQuery("sptColumnSetDetailDelete")
    End Sub
End Class
End Namespace
