' Serves product maintenance requests. loadProducts returns the result of sptProductGetList as a
' table named list. updateData takes the edited rows from the lines parameter and hands them to
' updateDM with insertProduct, updateProduct and deleteProduct as callbacks. Both entry points run
' initRequest first, then require the sys_admin right before any database call. Each callback sets
' its own stored-procedure parameters and reports failures with appendError against the row.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.JaldeLio
Public Class ProductsX
    Inherits TransactionEntryBase

    Public Function loadProducts( _
            ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        If Not hasRight("sys_admin") Then Return setResponseAccessDenied()

        d.RemoveParameters()

        Me.addTable(d.ExecuteDataTable("sptProductGetList"), "list")

        Return setResponse()
    End Function

    Public Overrides Function updateData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        If Not hasRight("sys_admin") Then Return setResponseAccessDenied()

        Dim dmCases As New GALTEVIO.Framework.DataManager(parms("lines"))
        ' Whatever updateDM returns is stored in the response under keyMap. Rows are keyed by
        ' ProductKey, and the three handlers are passed in the order insert, update, delete.
        response("keyMap") = updateDM(dmCases, "lines", "ProductKey", AddressOf insertProduct, AddressOf updateProduct, AddressOf deleteProduct, True)

        Return setResponse()

    End Function

    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        Return setResponse()
    End Function

    Private Function updateProduct(ByVal item As ASObject) As Long

        Try
            d.RemoveParameters()

            ' Only the update sends ProductKey to identify the row; insertProduct sends no key.
            d.AddParameter("@ProductKey", u.OverrideBlank(item("ProductKey"), 0))
            d.AddParameter("@ProductCode", SqlDbType.VarChar, 10, u.DBValue(item("ProductCode")))
            ' The client's Description field feeds @ProductDesc, while the other fields keep
            ' matching names.
            d.AddParameter("@ProductDesc", SqlDbType.VarChar, 100, u.DBValue(item("Description")))
            d.AddParameter("@InvoiceLineText", SqlDbType.VarChar, 200, u.DBValue(item("InvoiceLineText")))
            d.AddParameter("@DefaultAmount", u.DBValue(item("DefaultAmount")))
            d.AddParameter("@CM_CommissionPercentage", u.DBValue(item("CM_CommissionPercentage")))
            d.AddParameter("@SL_CommissionPercentage", u.DBValue(item("SL_CommissionPercentage")))
            d.AddParameter("@ExternalProductCode", SqlDbType.VarChar, 8, u.DBValue(item("ExternalProductCode")))
            d.AddParameter("@ExternalDescription", SqlDbType.VarChar, 200, u.DBValue(item("ExternalDescription")))
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Active"), 0))
            d.AddParameter("@Comments", SqlDbType.VarChar, 500, u.DBValue(item("Comments")))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            ' Each method sends its own UpdatedByComponent label naming itself and the procedure
            ' it runs.
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.products.edit - updateProduct - sptProductUpdate")

            d.ExecNonQuery("sptProductUpdate")

            Dim result As Long = d.ReturnValue

            ' A negative return from sptProductUpdate becomes a row error but is still returned,
            ' so the caller receives the negative number.
            If result < 0 Then
                appendError("Error updating this record.", "row", , "adminUpdateProducts")
            End If

            Return result


        Catch e As Exception

            ' An exception from building parameters or running the procedure is turned into a row
            ' error and -1, matching the failure shape of a negative return.
            appendError(e.Message, "row", , "")
            Return -1

        End Try

    End Function

    Private Function insertProduct(ByVal item As ASObject) As Long
        d.RemoveParameters()

        d.AddParameter("@ProductCode", SqlDbType.VarChar, 10, u.DBValue(item("ProductCode")))
        d.AddParameter("@ProductDesc", SqlDbType.VarChar, 100, u.DBValue(item("Description")))
        d.AddParameter("@InvoiceLineText", SqlDbType.VarChar, 200, u.DBValue(item("InvoiceLineText")))
        d.AddParameter("@DefaultAmount", u.DBValue(item("DefaultAmount")))
        d.AddParameter("@CM_CommissionPercentage", u.DBValue(item("CM_CommissionPercentage")))
        d.AddParameter("@SL_CommissionPercentage", u.DBValue(item("SL_CommissionPercentage")))
        d.AddParameter("@ExternalProductCode", SqlDbType.VarChar, 8, u.DBValue(item("ExternalProductCode")))
        d.AddParameter("@ExternalDescription", SqlDbType.VarChar, 200, u.DBValue(item("ExternalDescription")))
        d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item("Active"), 0))
        d.AddParameter("@Comments", SqlDbType.VarChar, 500, u.DBValue(item("Comments")))

        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.products.edit - insertProduct - sptProductInsert")
        d.AddParameter("@CompanyKey", companyKey)

        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

        d.ExecNonQuery("sptProductInsert")

        Dim statusInsert As Long = d.ReturnValue

        ' Zero or more counts as success and is returned as-is. Exactly -1 records code -1000 with
        ' the product code as the row reference. The status is returned in every case. There is no
        ' Try block here, so unlike updateProduct an exception propagates to the caller.
        If statusInsert >= 0 Then
            ' success inserting, continue
        ElseIf statusInsert = -1 Then
            Me.appendError("-1000", "row", CStr(item("ProductCode")), "adminInsertProducts")
        End If

        Return statusInsert

    End Function

    Public Sub deleteProduct(ByVal item As ASObject)
        d.RemoveParameters()
        d.AddParameter("@ProductKey", item("ProductKey"))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.products.edit - deleteProduct - sptProductDelete")
        d.AddParameter("@ProductCode", SqlDbType.VarChar, 10, u.DBValue(item("ProductCode")))
        d.AddParameter("@CompanyKey", companyKey)

        d.ExecNonQuery("sptProductDelete")

        ' A negative return is reported as the product being tied to an existing invoice,
        ' referenced by ProductKey. The Sub returns nothing, so the failure reaches the client
        ' only through appendError.
        If d.ReturnValue < 0 Then
            Me.appendError("Product code cannot be deleted as it is currently tied to an existing invoice", "row", CStr(item("ProductKey")), "adminDeleteProducts")
        End If

    End Sub

End Class

End Namespace
