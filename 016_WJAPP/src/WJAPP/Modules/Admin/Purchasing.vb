' Serves the admin setup screens for purchase order types and payment types to a Fluorine (AMF)
' client, with one load and one update entry point for each kind of type. Each load method runs
' initRequest, checks the adminsetup_purchasing right, packages the setup for its screen and
' returns the company's list as the table "list". Each update method passes the client's "lines"
' to updateDM together with the key field name and three private row handlers for insert, update
' and delete, and sends back updateDM's result as "keyMap". The row handlers run only inside that
' updateDM call and use the companyKey set for the current request. They report problems through
' appendError with a row reference and a screen key rather than by throwing.
Imports GALTEVIO.Framework.DataManager
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin
Public Class Purchasing : Inherits RemoteObjectHandler

    Public Function loadPurchaseOrderTypes(ByVal request As ASObject) As ASObject
        ' initRequest must succeed before anything else; on failure the response it prepared is
        ' returned unchanged, so no access check or query runs.
        If Not initRequest(request) Then Return response
        ' Loads use checkAccess on the adminsetup_purchasing right, while the update methods use
        ' hasRight on the same right.
        If Not checkAccess("", 0, "adminsetup_purchasing", True) Then Return setResponseAccessDenied()

        ' The purchaseOrderTypesSetup screen setup is packaged into the response before the list
        ' table is added.
        packageSetup(data, , "adminsetup_purchasing", , "purchaseOrderTypesSetup")

        d.RemoveParameters()

        d.AddParameter("@CompanyKey", companyKey)
        ' @Active is passed as DBNull rather than a flag value; the payment type list passes no
        ' @Active parameter at all.
        d.AddParameter("@Active", DBNull.Value)

        ' The client reads the rows from the response table named "list".
        Me.addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "list")

        Return setResponse()

    End Function

    Public Function updatePurchaseOrderType(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("adminsetup_purchasing", True) Then Return setResponseAccessDenied()

        ' updateDM receives the "lines" array, the key field PurchaseOrderTypeKey and the three
        ' handlers below, and its return value becomes the response's keyMap.
        response("keyMap") = updateDM(parms("lines"), "lines", "PurchaseOrderTypeKey", AddressOf insertPurchaseOrderTypeLine, AddressOf updatePurchaseOrderTypeLine, _
                                        AddressOf deletePurchaseOrderTypeLine)

        Return setResponse()

    End Function


    ''' <summary>
    ''' Inserts one new purchase order type row for the current company and returns the identity
    ''' read back after the insert procedure runs.
    ''' </summary>
    Private Function insertPurchaseOrderTypeLine(ByVal dataItem As ASObject) As Long
        d.RemoveParameters()

        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, u.DBValue(dataItem("PurchaseOrderTypeName")))
        d.AddParameter("@Description", SqlDbType.VarChar, u.DBValue(dataItem("Description")))
        d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, u.DBValue(dataItem("HeaderFieldSetKey")))
        d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, u.DBValue(dataItem("DetailFieldSetKey")))
        d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, u.DBValue(dataItem("StandardHeaderTextKey")))
        d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, u.DBValue(dataItem("StandardFooterTextKey")))

        ' Markup type 0 and blank subject, quantity, cost and user date labels are written on
        ' every insert and update, so these columns never take values from the client row.
        d.AddParameter("@MarkupType", SqlDbType.SmallInt, 0)

        d.AddParameter("@SubjectLabel", SqlDbType.VarChar, "")
        d.AddParameter("@QtyLabel", SqlDbType.VarChar, "")
        d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, "")

        d.AddParameter("@UserDate1Label", SqlDbType.VarChar, "")
        d.AddParameter("@UserDate2Label", SqlDbType.VarChar, "")
        d.AddParameter("@UserDate3Label", SqlDbType.VarChar, "")
        d.AddParameter("@UserDate4Label", SqlDbType.VarChar, "")
        d.AddParameter("@UserDate5Label", SqlDbType.VarChar, "")
        d.AddParameter("@UserDate6Label", SqlDbType.VarChar, "")
        ' Active is passed straight from the row, without the DBValue call used for the other
        ' client fields.
        d.AddParameter("@Active", SqlDbType.TinyInt, dataItem("Active"))
        ' AddIdentity is set up before the procedure call and GetIdentity is read after it; the
        ' key read is returned even when an error is appended below.
        d.AddIdentity()
        d.ExecNonQuery("sptPurchaseOrderTypeInsert")
        Dim oid As Long = d.GetIdentity()
        ' A negative return value is reported only when ErrorCount is 0; the error code is the
        ' value itself, so a return of -3 appends "-3" for the row's PurchaseOrderTypeKey.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue.ToString(), "row", dataItem("PurchaseOrderTypeKey"), "adminPurchaseOrderTypeUpdate")
            End If
        End If
        Return oid

    End Function

    ''' <summary>
    ''' Updates one existing purchase order type, using the key from the row both as the procedure
    ''' parameter and as the row reference in any error.
    ''' </summary>
    Private Function updatePurchaseOrderTypeLine(ByVal dataItem As ASObject) As Long
        Dim PurchaseOrderTypeKey As Long = u.OverrideBlank(dataItem("PurchaseOrderTypeKey"), 0)
        Try
            d.RemoveParameters()

            d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, PurchaseOrderTypeKey)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, u.DBValue(dataItem("PurchaseOrderTypeName")))
            d.AddParameter("@Description", SqlDbType.VarChar, u.DBValue(dataItem("Description")))
            d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, u.DBValue(dataItem("HeaderFieldSetKey")))
            d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, u.DBValue(dataItem("DetailFieldSetKey")))
            d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, u.DBValue(dataItem("StandardHeaderTextKey")))
            d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, u.DBValue(dataItem("StandardFooterTextKey")))

            d.AddParameter("@MarkupType", SqlDbType.SmallInt, 0)

            d.AddParameter("@SubjectLabel", SqlDbType.VarChar, "")
            d.AddParameter("@QtyLabel", SqlDbType.VarChar, "")
            d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, "")

            d.AddParameter("@UserDate1Label", SqlDbType.VarChar, "")
            d.AddParameter("@UserDate2Label", SqlDbType.VarChar, "")
            d.AddParameter("@UserDate3Label", SqlDbType.VarChar, "")
            d.AddParameter("@UserDate4Label", SqlDbType.VarChar, "")
            d.AddParameter("@UserDate5Label", SqlDbType.VarChar, "")
            d.AddParameter("@UserDate6Label", SqlDbType.VarChar, "")
            d.AddParameter("@Active", SqlDbType.TinyInt, dataItem("Active"))
            d.ExecNonQuery("sptPurchaseOrderTypeUpdate")
            Dim retval As Long = d.ReturnValue
            ' Any negative return is reported with the fixed code "-1" whatever its value, while
            ' the raw value is still returned: a return of -5 appends "-1" and the method returns
            ' -5.
            If d.ReturnValue < 0 Then
                appendError("-1", "row", PurchaseOrderTypeKey, "adminPurchaseOrderTypeUpdate")
            End If
            Return retval
        Catch ex As Exception
            appendError(ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Deletes one purchase order type by key; unlike the update handler there is no Try block, so
    ''' an exception here reaches the caller.
    ''' </summary>
    Private Sub deletePurchaseOrderTypeLine(ByVal dataItem As ASObject)
        Dim PurchaseOrderTypeKey As Long = u.OverrideBlank(dataItem("PurchaseOrderTypeKey"), 0)

        d.RemoveParameters()

        d.AddParameter("@PurchaseOrderTypeKey", PurchaseOrderTypeKey)

        d.ExecNonQuery("sptPurchaseOrderTypeDelete")
        If d.ReturnValue < 0 Then
            ' Return -2 becomes error code "-102" and -1 becomes "-101"; any other negative value
            ' appends no error.
            Select Case d.ReturnValue
                Case -2
                    appendError("-102", "row", dataItem("ItemKey"), "adminPurchaseOrderTypeUpdate")

                Case -1
                    appendError("-101", "row", dataItem("ItemKey"), "adminPurchaseOrderTypeUpdate")

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Follows the same order as loadPurchaseOrderTypes but packages the paymentTypesSetup screen
    ''' and passes only the company key to the list procedure.
    ''' </summary>
    Public Function loadPaymentTypes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not checkAccess("", 0, "adminsetup_purchasing", True) Then Return setResponseAccessDenied()

        packageSetup(data, , "adminsetup_purchasing", , "paymentTypesSetup")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        Me.addTable(d.ExecuteDataTable("sptPaymentTypeGetList"), "list")

        Return setResponse()

    End Function

    Public Function updatePaymentType(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("adminsetup_purchasing", True) Then Return setResponseAccessDenied()

        ' Same updateDM pattern as purchase order types, with PaymentTypeKey as the key field.
        response("keyMap") = updateDM(parms("lines"), "lines", "PaymentTypeKey", AddressOf insertPaymentTypeLine, AddressOf updatePaymentTypeLine, _
                                        AddressOf deletePaymentTypeLine)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Inserts one payment type for the current company and returns the identity read after the
    ''' insert, even when a negative return value appends an error.
    ''' </summary>
    Private Function insertPaymentTypeLine(ByVal dataItem As ASObject) As Long
        d.RemoveParameters()

        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@PaymentType", SqlDbType.Int, u.DBValue(dataItem("PaymentType")))
        d.AddParameter("@PaymentTypeName", SqlDbType.VarChar, u.DBValue(dataItem("PaymentTypeName")))
        d.AddParameter("@Prefix", SqlDbType.VarChar, u.DBValue(dataItem("Prefix")))
        d.AddParameter("@Active", SqlDbType.VarChar, u.DBValue(dataItem("Active")))

        d.AddIdentity()
        d.ExecNonQuery("sptPaymentTypeInsert")
        Dim oid As Long = d.GetIdentity()
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue.ToString(), "row", dataItem("PaymentKey"), "adminPurchaseOrderTypeUpdate")
            End If
        End If
        Return oid

    End Function

    Private Function updatePaymentTypeLine(ByVal dataItem As ASObject) As Long
        Dim PaymentTypeKey As Long = u.OverrideBlank(dataItem("PaymentTypeKey"), 0)
        Try
            d.RemoveParameters()

            d.AddParameter("@PaymentTypeKey", SqlDbType.Int, PaymentTypeKey)
            d.AddParameter("@PaymentType", SqlDbType.Int, u.DBValue(dataItem("PaymentType")))
            d.AddParameter("@PaymentTypeName", SqlDbType.VarChar, u.DBValue(dataItem("PaymentTypeName")))
            d.AddParameter("@Prefix", SqlDbType.VarChar, u.DBValue(dataItem("Prefix")))
            d.AddParameter("@Active", SqlDbType.VarChar, u.DBValue(dataItem("Active")))

            d.ExecNonQuery("sptPaymentTypeUpdate")
            Dim retval As Long = d.ReturnValue
            ' As in the purchase order type update, any negative return appends the fixed code
            ' "-1" and the raw value is returned.
            If d.ReturnValue < 0 Then
                appendError("-1", "row", PaymentTypeKey, "adminPaymentTypeUpdate")
            End If
            Return retval
        Catch ex As Exception
            appendError(ex.Message)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Deletes one payment type, passing both the company key and the type key.
    ''' </summary>
    Private Sub deletePaymentTypeLine(ByVal dataItem As ASObject)
        Dim PaymentTypeKey As Long = u.OverrideBlank(dataItem("PaymentTypeKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@PaymentTypeKey", PaymentTypeKey)

        d.ExecNonQuery("sptPaymentTypeDelete")
        If d.ReturnValue < 0 Then
            ' Only a return of -1 is mapped, to "-101"; other negative values, including -2,
            ' append no error.
            Select Case d.ReturnValue
                Case -1
                    appendError("-101", "row", dataItem("ItemKey"), "adminPaymentTypeUpdate")

            End Select
        End If
    End Sub

End Class
End Namespace
