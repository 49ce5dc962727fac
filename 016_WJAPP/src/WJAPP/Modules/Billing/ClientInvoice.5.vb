' Inserts and copies client invoice lines through stored procedures and returns the results in the
' framework's response object. insertLine reads a nested "line" object, binds its fields as
' parameters with defaults for blank values, and runs sptInvoiceLineUpdate. It turns negative
' return codes into errors keyed by the line's key. Only when no error was recorded does it
' recalculate taxes through Avalara when enabled, log an event, run a credit cleanup procedure and
' return the new key. copyLine runs sptInvoiceLineCopy and returns the new key. Both return the
' unchanged response at once if initRequest fails.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing

Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region " Constants "

    ''' <summary>
    ''' Action name passed to f.LogEvent after a line is inserted.
    ''' </summary>
    Private Const ACTION_INSERTED As String = "Inserted"

#End Region

#Region " Public Functions "

#Region " Lines "

    Public Function insertLine(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        Dim i As ASObject = parms("line")
        Dim mapping As System.Collections.ArrayList = New System.Collections.ArrayList
        Dim newKey As Long
        ' A blank preference becomes 0. The later If treats the value as a Boolean, so any nonzero
        ' value triggers the Avalara call.
        Dim useAvalara As Long = Utilities.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

        ' Clears any parameters left on the shared Datacommand by earlier calls, so they are not
        ' sent with this procedure.
        Datacommand.RemoveParameters(False)
        Datacommand.addParameter("@InvoiceLineKey", SqlDbType.Int, 16, Utilities.OverrideBlank(i("InvoiceLineKey"), 0, ""), 0, 0)
        Datacommand.addParameter("@InvoiceKey", SqlDbType.Int, 16, Utilities.OverrideBlank(i("InvoiceKey"), 0, ""), 0, 0)
        Datacommand.addParameter("@ProjectKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("ProjectKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@TaskKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("TaskKey"), 0, ""), 0), 0, 0)
        ' Blank values take different defaults: LineType 2, BillFrom 1 and Quantity 1. The other
        ' numeric fields default to 0.
        Datacommand.addParameter("@LineType", SqlDbType.SmallInt, 16, Utilities.OverrideBlank(i("LineType"), 2, ""), 0, 0)
        Datacommand.addParameter("@LineSubject", Utilities.DBValue(i("LineSubject")), 0, 0)
        Datacommand.addParameter("@LineDescription", Utilities.DBValue(Utilities.OverrideBlank(i("LineDescription"), "")), 0, 0)
        Datacommand.addParameter("@BillFrom", SqlDbType.SmallInt, 16, Utilities.OverrideBlank(i("BillFrom"), 1, ""), 0, 0)
        Datacommand.addParameter("@PostSalesUsingDetail", SqlDbType.TinyInt, 16, Utilities.OverrideBlank(i("PostSalesUsingDetail"), 0, ""), 0, 0)
        ' Quantity and UnitAmount pass 4 as the last OverrideBlank argument, while TotalAmount and
        ' the tax amounts pass 2.
        Datacommand.addParameter("@Quantity", SqlDbType.Decimal, 16, Utilities.OverrideBlank(i("Quantity"), 1, "", 4), 0, 0)
        Datacommand.addParameter("@UnitAmount", SqlDbType.Money, 16, Utilities.OverrideBlank(i("UnitAmount"), 0, "", 4), 0, 0)
        Datacommand.addParameter("@TotalAmount", SqlDbType.Money, 16, Utilities.OverrideBlank(i("TotalAmount"), 0, "", 2), 0, 0)
        Datacommand.addParameter("@SalesAccountKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("SalesAccountKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@ClassKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("ClassKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@ParentLineKey", SqlDbType.Int, 16, Utilities.OverrideBlank(i("ParentLineKey"), 0, ""), 0, 0)
        Datacommand.addParameter("@Taxable", SqlDbType.TinyInt, 16, Utilities.OverrideBlank(i("Taxable"), 0, ""), 0, 0)
        Datacommand.addParameter("@Taxable2", SqlDbType.TinyInt, 16, Utilities.OverrideBlank(i("Taxable2"), 0, ""), 0, 0)
        Datacommand.addParameter("@WorkTypeKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("WorkTypeKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@Entity", SqlDbType.VarChar, 100, Utilities.DBValue(i("Entity")), 0, 0)

        ' The source of @EntityKey depends on Entity. "tItem" uses ItemKey, "tService" uses
        ' ServiceKey, and anything else, blank included, uses EntityKey. For example, Entity
        ' "tService" with ServiceKey 12 sends 12 and ignores any EntityKey field.
        Select Case Utilities.OverrideBlank(i("Entity"), "")
            Case "tItem"
                Datacommand.addParameter("@EntityKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("ItemKey"), 0, ""), 0), 0, 0)
            Case "tService"
                Datacommand.addParameter("@EntityKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("ServiceKey"), 0, ""), 0), 0, 0)
            Case Else
                Datacommand.addParameter("@EntityKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("EntityKey"), 0, ""), 0), 0, 0)
        End Select

        Datacommand.addParameter("@RetainerKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("RetainerKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@OfficeKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("OfficeKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@DepartmentKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(i("DepartmentKey"), 0, ""), 0), 0, 0)
        Datacommand.addParameter("@SalesTaxAmount", SqlDbType.Money, 16, Utilities.OverrideBlank(i("SalesTaxAmount"), 0, "", 2), 0, 0)
        Datacommand.addParameter("@SalesTax1Amount", SqlDbType.Money, 16, Utilities.OverrideBlank(i("SalesTax1Amount"), 0, "", 2), 0, 0)
        Datacommand.addParameter("@SalesTax2Amount", SqlDbType.Money, 16, Utilities.OverrideBlank(i("SalesTax2Amount"), 0, "", 2), 0, 0)
        Datacommand.addParameter("@DisplayOption", SqlDbType.SmallInt, 16, Utilities.DBValue(i("DisplayOption"), 0), 0, 0)

        Datacommand.addParameter("@CampaignSegmentKey", SqlDbType.Int, 16, Utilities.DBValue(i("CampaignSegmentKey"), 0), 0, 0)

        Datacommand.addParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, Utilities.DBValue(i("TargetGLCompanyKey"), 0), 0, 0)
        ' A blank exchange rate defaults to 1. It is the only parameter here whose last two
        ' arguments are 24 and 7 instead of 0 and 0.
        Datacommand.addParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, Utilities.OverrideBlank(i("GLCExchangeRate"), 1, "", 6), 24, 7)

        ' An exception is recorded as an error rather than rethrown, so execution still reaches
        ' the return value check below.
        Try
            Datacommand.execNonQuery("sptInvoiceLineUpdate")
        Catch e As Exception
            MyBase.appendError(e.Message, "row", "", "")
        End Try

        ' The four known codes -401, -402, -600 and -700 are passed to appendError as numbers. Any
        ' other negative code becomes a text message; for example, -5 gives "An unexpected error
        ' -5 occurred." Every error is tied to the sent line key under "invoiceLines".
        If Datacommand.returnValue < 0 Then
            Select Case Datacommand.returnValue
                Case Is = -401
                    MyBase.appendError(-401, "row", Utilities.OverrideBlank(i("InvoiceLineKey"), 0, ""), "invoiceLines")

                Case Is = -402
                    MyBase.appendError(-402, "row", Utilities.OverrideBlank(i("InvoiceLineKey"), 0, ""), "invoiceLines")

                Case Is = -600
                    MyBase.appendError(-600, "row", Utilities.OverrideBlank(i("InvoiceLineKey"), 0, ""), "invoiceLines")

                Case Is = -700
                    MyBase.appendError(-700, "row", Utilities.OverrideBlank(i("InvoiceLineKey"), 0, ""), "invoiceLines")

                Case Else
                    MyBase.appendError("An unexpected error " & Datacommand.returnValue & " occurred.", "row", Utilities.OverrideBlank(i("InvoiceLineKey"), 0, ""), "invoiceLines")
            End Select
        Else
            ' newKey is set only for a non-negative return value; otherwise it stays 0.
            newKey = Datacommand.returnValue
        End If

        ' The map entry is added even when the insert failed, and in that case NewKey is "0".
        mapping.Add(Me.createMapItem(Utilities.OverrideBlank(i("InvoiceLineKey")), CStr(newKey)))

        Dim cbRequest As RemoteObjectRequest

        ' errorsExist also covers an exception recorded in the Catch above, so a failed call skips
        ' tax recalculation, logging and cleanup.
        If Not MyBase.errorsExist Then

            If useAvalara Then

                ' The tax request copies the original request and adds the invoice key and a fixed
                ' adjustment reason and description. It runs before the event is logged and before
                ' credit cleanup.
                cbRequest = New RemoteObjectRequest(request)
                cbRequest.addParam("invoiceKey", Utilities.OverrideBlank(i("InvoiceKey"), 0, ""))
                cbRequest.addParam("adjustmentReason", "Other")
                cbRequest.addParam("adjustmentDescription", "A transaction line was added")
                calculateTaxesAvalara(cbRequest)

            End If

            ' The amount in the message uses the same TotalAmount expression that was sent to the
            ' database.
            Dim eventMessage As String = "An invoice line with a total amount of " & Utilities.OverrideBlank(i("TotalAmount"), 0, "", 2) & " was inserted"
            ' The invoice number comes from the top-level parms, not from the line object.
            f.LogEvent(companyKey, userKey, "Client Invoice", Utilities.OverrideBlank(i("InvoiceKey"), 0, ""), ACTION_INSERTED, Utilities.OverrideBlank(i("ProjectKey"), 0, ""), eventMessage, Me.parms("InvoiceNumber"), "", 0)

            Datacommand.RemoveParameters(False)
            Datacommand.addParameter("@InvoiceKey", SqlDbType.Int, 16, Utilities.OverrideBlank(i("InvoiceKey"), 0, ""), 0, 0)
            ' The parameters are cleared again so that only @InvoiceKey reaches the cleanup
            ' procedure. This call uses the overload that takes an explicit CommandType and True.
            Datacommand.execNonQuery(CommandType.StoredProcedure, "sptInvoiceCleanupCredits", True)

            Me.Data.Add("InvoiceLineKey", newKey)

        End If

        ' keyMap is set whether or not errors exist, so a caller always receives the mapping.
        response("keyMap") = mapping.ToArray
        Return Me.setResponse()

    End Function

    ''' <summary>
    ''' Unlike insertLine, the keys are read directly from parms rather than from a nested line
    ''' object, and the company key comes from this instance.
    ''' </summary>
    Public Function copyLine(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        Datacommand.RemoveParameters(False)
        Datacommand.addParameter("@InvoiceLineKey", SqlDbType.Int, 16, Utilities.OverrideBlank(parms("InvoiceLineKey"), 0, ""), 0, 0)
        Datacommand.addParameter("@InvoiceKey", SqlDbType.Int, 16, Utilities.OverrideBlank(parms("InvoiceKey"), 0, ""), 0, 0)
        Datacommand.addParameter("@CompanyKey", SqlDbType.Int, 16, Me.companyKey, 0, 0)

        Try
            Datacommand.execNonQuery("sptInvoiceLineCopy")
            ' Only a positive return value adds NewInvoiceLineKey. A zero or negative value
            ' produces a response without the key and without an error.
            If Datacommand.returnValue > 0 Then
                Me.Data.Add("NewInvoiceLineKey", Datacommand.returnValue)
            End If
        Catch e As Exception
            MyBase.appendError(e.Message, "row", "", "")
        End Try

        Return setResponse()

    End Function

#End Region

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Builds one key-map entry tagged with table "lines". Both keys are strings, so the numeric
    ''' new key is converted with CStr before it is passed in.
    ''' </summary>
    Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject

        Dim m As ASObject = New ASObject

        m("table") = "lines"
        m("NewKey") = newKey
        m("OldKey") = oldKey

        Return m

    End Function

#End Region

End Class

End Namespace
