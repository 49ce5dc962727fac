' Looks up invoice-line transactions for a client invoice and returns them to the caller as a
' table named "transactions". The invoice supplies the company, currency and client filters, and
' searchOptions supplies the type, project, task, estimate, item, service code and date-range
' filters.
Imports WJAPP.Modules.AP
Imports WJAPP.Modules.GL
Imports WJFramework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Functions.Accounting
Imports GALTEVIO
Imports WJAPP.Functions
Imports WJAPP.Functions.Orders
Imports WJAPP.Modules.Timer
Imports System.Math

Namespace WJAPP.Modules.Billing

Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "AMF Functions"

    Function searchTransactions(ByVal request As ASObject) As ASObject
        ' When initRequest reports failure, the current response is returned without running the
        ' query.
        If Not initRequest(request, True, False) Then Return response

        Dim searchOptions As ASObject = parms("searchOptions")
        Dim invObj As ASObject = parms("invoice")
        Dim GLCompanyKey As Long = OverrideBlank(invObj("GLCompanyKey"), 0L, "")
        Dim currencyID As String = OverrideBlank(invObj("CurrencyID"), "")
        Dim transType As Integer = CInt(OverrideBlank(searchOptions("Type")))

        ' Clears parameters left from an earlier command so they are not sent with this procedure
        ' call.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        ' The type is read as an Integer and then passed to the procedure as a Long.
        d.AddParameter("@Type", CLng(transType), 0, 0)
        d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
        d.AddParameter("@CurrencyID", CObj(currencyID), 0, 0)
        d.AddParameter("@ClientKey", OverrideBlank(invObj("ClientKey"), 0L, ""), 0, 0)
        d.AddParameter("@ProjectNumber", DBValue(OverrideBlank(searchOptions("ProjectNumber"), "")), 0, 0)
        d.AddParameter("@TaskID", DBValue(OverrideBlank(searchOptions("TaskID"), "")), 0, 0)
        d.AddParameter("@EstimateID", DBValue(OverrideBlank(searchOptions("EstimateID"), "")), 0, 0)
        d.AddParameter("@ItemID", DBValue(OverrideBlank(searchOptions("ItemID"), "")), 0, 0)
        d.AddParameter("@ServiceCode", DBValue(OverrideBlank(searchOptions("ServiceCode"), "")), 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)

        ' A blank StartDate is sent as DBNull, and any other value is passed through from
        ' searchOptions unchanged; ThruDate below follows the same rule.
        If OverrideBlank(searchOptions("StartDate")).Length = 0 Then
            d.AddParameter("@StartDate", CObj(DBNull.Value), 0, 0)
        Else
            d.AddParameter("@StartDate", searchOptions("StartDate"), 0, 0)
        End If

        If OverrideBlank(searchOptions("ThruDate")).Length = 0 Then
            d.AddParameter("@ThruDate", CObj(DBNull.Value), 0, 0)
        Else
            d.AddParameter("@ThruDate", searchOptions("ThruDate"), 0, 0)
        End If

        Dim dt As New DataTable
        Try
            dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptInvoiceLineGetTransactions")
        Catch ex As Exception
            ' On failure the message is recorded and dt stays the empty table created above, so
            ' "transactions" is still added and a response is still returned.
            appendError(ex.Message, "row", "", "")
        End Try
        addTable(dt, "transactions", "")


        ' The reply is built only after the table and any error have been added.
        Return setResponse()

    End Function


#End Region

End Class

End Namespace
