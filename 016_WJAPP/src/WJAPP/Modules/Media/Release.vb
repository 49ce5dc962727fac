' Releases media plan detail lines into orders and validates rows for importing media plan data.
' updateData opens a transaction on d and passes the inserted lines to createOrders. createOrders
' bulk-loads the detail keys into a worker table tagged with one Unix timestamp, then calls a
' stored procedure that finds the batch by company and that timestamp. The import pair fills in
' MediaPlanDetailKey from a row's SpotLinkID and then requires both fields.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Media
Public Class Release : Inherits RemoteObjectHandler : Implements IValidation
    Dim bImport As Boolean = False
    Sub New()
    End Sub
    Sub New(ByVal companyKey As Integer, ByVal userKey As Integer)
        MyBase.New(companyKey, userKey)
    End Sub
    Public Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Return setResponse()
    End Function

    Public Function updateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim data As ASObject
        data = parms("MediaPlanRelease")
        Dim lines As Array = parms("lines")("insertedItems")
        ' AutoCloseConnection is turned off so the connection holding the transaction stays open
        ' across createOrders' calls; it is turned back on afterwards.
        d.BeginTransaction()
        Dim bNoErrorsExist As Boolean = True
        d.AutoCloseConnection = False
        Try
            data("CompanyKey") = companyKey
            createOrders(lines)
            ' Errors appended during createOrders roll back the transaction even when nothing
            ' threw.
            If errorsExist Then
                d.RollbackTransaction()
                bNoErrorsExist = False
            End If
        Catch ex As Exception
            d.RollbackTransaction()
            bNoErrorsExist = False
            appendError(ex.Message)
        End Try
        If bNoErrorsExist Then
            d.CommitTransaction()
        End If
        d.AutoCloseConnection = True
        ' The response always reports MediaPlanReleaseKey as 0, whether the release committed or
        ' rolled back.
        response("MediaPlanReleaseKey") = 0


        Return setResponse()
    End Function
    Private Sub createOrders(ByVal details As Array)
        Dim poDate As Date = Today
        'insert items into temp table
        Dim details2 As New DataTable, detail As DataRow
        ' One whole-second Unix timestamp tags the batch; Convert.ToInt64 rounds, so 90.6 elapsed
        ' seconds gives 91.
        Dim ts As TimeSpan = (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, 0))
        Dim UnixTS As Int64 = Convert.ToInt64(ts.TotalSeconds)
        ' The columns are added in the worker table's order, because SqlBulkCopy without column
        ' mappings matches columns by position.
        details2.Columns.Add(New DataColumn("CompanyKey"))
        details2.Columns.Add(New DataColumn("MediaPlanDetailKey"))
        details2.Columns.Add(New DataColumn("TimeStamp"))
        For Each row In details
            detail = details2.NewRow
            detail("CompanyKey") = companyKey
            detail("MediaPlanDetailKey") = u.OverrideBlank(row("MediaPlanDetailKey"), 0L, "")
            detail("TimeStamp") = UnixTS
            details2.Rows.Add(detail)
        Next
        ' SqlBulkCopy built from a connection string opens its own connection, so these worker
        ' rows are written outside d's transaction and a rollback does not remove them.
        Using bulk As New Data.SqlClient.SqlBulkCopy(u.GetAppSetting("ConnectionString"))
            bulk.BulkCopyTimeout = 300
            bulk.DestinationTableName = "tMediaPlanReleaseOrderWorker"
            bulk.WriteToServer(details2)
        End Using
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@PODate", poDate)
        ' The procedure takes the batch's rows by CompanyKey and this same TimeStamp value.
        d.AddParameter("@TimeStamp", UnixTS)
        d.ExecNonQuery(CommandType.StoredProcedure, "sptMediaPlanDetailCreateOrders", True)
    End Sub
    Public Function deleteData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Return setResponse()
    End Function

#Region " Data Import Logic "
    ''' <summary>
    ''' For detail rows (not header scope), marks the row for import and resolves SpotLinkID to a
    ''' MediaPlanDetailKey; a blank SpotLinkID leaves the key unset.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim dataKey As Long = 0, project As String = "", spotLinkID As String = ""
        With validation
            If .fieldScope <> Validation.ValidationFieldScope.Header Then
                .setFieldValue("Import", True)
                spotLinkID = .getFieldValue("SpotLinkID")
                If spotLinkID.Length > 0 Then
                    dataKey = f.ValidMediaPlanDetail(.companyKey, .getFieldValue("SpotLinkID"))
                    .setEntityKey("MediaPlanDetailKey", dataKey)
                End If
            End If
            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Detail rows must have SpotLinkID and a resolved MediaPlanDetailKey; an exception is recorded
    ''' both as a handler error and as a row error, and the row fails.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        Try
            With validation
                If .fieldScope <> Validation.ValidationFieldScope.Header Then
                    .required("SpotLinkID")
                    .required("MediaPlanDetailKey")
                End If
                Return Not .rowErrorsExist
            End With

        Catch ex As Exception
            appendError(ex.Message)
            validation.addRowError(ex.Message)
            Return False
        End Try
    End Function
#End Region
End Class
End Namespace
