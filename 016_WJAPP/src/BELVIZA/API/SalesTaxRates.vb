' Exposes sales tax rates through APIBase's handlers. GET returns one rate when an encrypted
' salesTaxKey is in the query, and the full list otherwise. In both cases the DataTable is
' converted into an array list under "salesTaxRates". POST and PUT share one flow: the batch is
' capped at 100 items, each item is mapped to import fields, and each is run through the
' SalesTaxRate EDI importer. The two differ only in the flag passed to ProcessData. DELETE is
' allowed only when AllowAPIDeletes is on, and it sends a DataManager holding one deleted item to
' updateData rather than calling a separate delete method.
Imports System.Web
Imports System.IO
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Framework.CommonObjects
Imports MELVOTRO.Modules

Namespace WJAPP.API
    Public Class SalesTaxRates
        Inherits APIBase
        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()

            ' convertBoolean is given False as its fallback, so deletes stay refused unless the
            ' setting is switched on.
            Dim config As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            If Not config Then
                responseInvalid()
                Return
            End If


            Dim salesTax As New MELVOTRO.Modules.Admin.Billing.SalesTaxRates
            Dim req As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            Dim ret As New ASObject


            Try
                ' No query keys, a missing salesTaxKey, and an empty salesTaxKey all record the
                ' same -504 code.
                If request.QueryString.HasKeys() Then
                    If request.QueryString("salesTaxKey") IsNot Nothing Then
                        If request.QueryString("salesTaxKey").Length > 0 Then

                            Dim dm As New DataManager
                            Dim deletedList As New ArrayList
                            Dim deletedItem As New ASObject

                            ' The decrypted key is stored under SalesTaxKey in a one-entry list,
                            ' and that list becomes deletedItems on the DataManager sent as
                            ' "lines".
                            deletedItem("SalesTaxKey") = APIBase.Decrypt(request.QueryString("salesTaxKey"))
                            deletedList.Add(deletedItem)
                            dm.deletedItems = deletedList.ToArray()

                            req.clearParams()
                            req.addParam("lines", dm.toASObject)

                            ' The deletion goes through updateData. The success message is added
                            ' once that call returns without throwing.
                            salesTax.updateData(req)

                            ret.Add("message", "Sales Tax Deleted.")
                            appendSuccess(ret)
                        Else
                            Me.errors.Add("-504")
                        End If
                    Else
                        Me.errors.Add("-504")
                    End If
                Else
                    Me.errors.Add("-504")
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' If salesTaxKey is present but empty, only -504 is recorded and nothing is added to data.
        ''' Any exception becomes one "Unknown error" entry.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim req As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            Dim pathArr As Array = u.OverrideBlank(path).Split("/")
            Dim salesTaxKey As Long = 0
            Dim salesTax As New MELVOTRO.Modules.Admin.Billing.SalesTaxRates
            Dim op As New Modules.CM.Opportunity

            Try

                ' When salesTaxKey is present in the query string, only that rate is fetched.
                ' Otherwise the full list is loaded, and isZap still applies to it.
                If request.QueryString("salesTaxKey") IsNot Nothing Then
                    If request.QueryString("salesTaxKey") IsNot Nothing Then
                        If request.QueryString("salesTaxKey").Length > 0 Then
                            salesTaxKey = Decrypt(request.QueryString("salesTaxKey"))
                            req.clearParams()
                            ' The decrypted key is the only parameter, because clearParams runs
                            ' first.
                            req.addParam("SalesTaxKey", salesTaxKey)

                            Dim res As ASObject = salesTax.getSalesTaxRatesbyKey(req)
                            ' Both branches read the rate rows from data/list of the returned
                            ' object.
                            Dim dt As DataTable = res("data")("list")


                            ' With isZap equal to 1, the rows are nested one level deeper. For
                            ' three rates, the result is a list with one element, and that element
                            ' is the list of three. Without isZap, the three rates form the list
                            ' directly.
                            If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                                Dim list As New ArrayList
                                list.Add(Me.getArrayListFromDataTable(dt))
                                data.Add("salesTaxRates", list)
                            Else
                                data.Add("salesTaxRates", Me.getArrayListFromDataTable(dt))
                            End If

                        Else
                            Me.errors.Add("-504")
                        End If
                    End If

                Else
                    req.clearParams()
                    ' The full list is loaded with an empty parameter set.
                    Dim res As ASObject = salesTax.loadSalesTaxRates(req)
                    Dim dt As DataTable = res("data")("list")

                    If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                        Dim list As New ArrayList
                        list.Add(Me.getArrayListFromDataTable(dt))
                        data.Add("salesTaxRates", list)
                    Else
                        data.Add("salesTaxRates", Me.getArrayListFromDataTable(dt))
                    End If

                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        Public Overrides Sub postHandler()
            ' One SalesTaxRate importer handles every item in order. POST passes False to
            ' ProcessData, while PUT passes True.
            Dim es As New EDI(EDI.ImportType.SalesTaxRate, companyKey, userKey)
            Dim err As New ASObject
            Dim ret As New ASObject
            Dim ri As New ASObject

            'too many records
            If parms("array").Length > 100 Then
                ' Up to 100 items are accepted. With 101 or more, the whole batch is refused with
                ' -500 and TOO_MANY_REQUESTS before any item is processed.
                err.Clear()
                err.Add("error", responseErrors("-500", "salesTaxRates"))
                appendError(err)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Return
            End If



            'no records
            If parms("array").Length = 0 Then
                ' An empty array gets -501 with BAD_REQUEST, and nothing is processed.
                err.Clear()
                err.Add("error", responseErrors("-501", "salesTaxRates"))
                appendError(err)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If

            For Each rate As Object In parms("array")
                ' New objects for each item keep keys and errors from one item out of the next.
                err = New ASObject
                ret = New ASObject
                ri = New ASObject

                addSalesTaxRateFields(ri, rate)
                ret = es.ProcessData(ri, False)

                ' The key is read as salesTaxKey from the importer result and returned in
                ' encrypted form.
                If ret.ContainsKey("salesTaxKey") Then err.Add("salesTaxKey", Encrypt(ret("salesTaxKey")))

                If ret.ContainsKey("errors") Then
                    ' On failure, a separate local object carries the error. The encrypted key
                    ' collected in err is therefore reported only on success. gridKey changes only
                    ' when the item has a non-blank one.
                    Dim data As New ASObject
                    If u.OverrideBlank(rate("gridKey")).Length > 0 Then gridKey = rate("gridKey")
                    data.Add("error", responseErrors(ret, "salesTaxRates", StatusCodes.BAD_REQUEST))
                    appendError(data)
                Else
                    ' On success, the data returned is the item as sent.
                    err.Add("data", rate)
                    appendSuccess(err)
                End If
            Next
        End Sub

        Public Overrides Sub putHandler()
            ' Same steps as postHandler, except that ProcessData receives True.
            Dim es As New EDI(EDI.ImportType.SalesTaxRate, companyKey, userKey)
            Dim err As New ASObject
            Dim ret As New ASObject
            Dim ri As New ASObject

            'too many records
            If parms("array").Length > 100 Then
                err.Clear()
                err.Add("error", responseErrors("-500", "salesTaxRates"))
                appendError(err)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Return
            End If


            'no records
            If parms("array").Length = 0 Then
                err.Clear()
                err.Add("error", responseErrors("-501", "salesTaxRates"))
                appendError(err)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If

            For Each rate As Object In parms("array")
                err = New ASObject
                ret = New ASObject
                ri = New ASObject

                addSalesTaxRateFields(ri, rate)
                ret = es.ProcessData(ri, True)

                If ret.ContainsKey("salesTaxKey") Then err.Add("salesTaxKey", Encrypt(ret("salesTaxKey")))

                If ret.ContainsKey("errors") Then
                    Dim data As New ASObject
                    If u.OverrideBlank(rate("gridKey")).Length > 0 Then gridKey = rate("gridKey")
                    data.Add("error", responseErrors(ret, "salesTaxRates", StatusCodes.BAD_REQUEST))
                    appendError(data)
                Else
                    err.Add("data", rate)
                    appendSuccess(err)
                End If
            Next
        End Sub

        Private Sub addSalesTaxRateFields(ByVal dest As ASObject, ByVal src As ASObject)
            ' isImport is set on every item before the fields are mapped. Only SalesTaxKey and
            ' CompanyKey pass the extra True argument to addField.
            dest("isImport") = Me.isImport
            Me.addField(dest, src, "SalesTaxKey", "salesTaxKey", True)
            Me.addField(dest, src, "CompanyKey", "companyKey", True)
            Me.addField(dest, src, "SalesTaxID", "salesTaxID")
            Me.addField(dest, src, "SalesTaxName", "salesTaxName")
            Me.addField(dest, src, "Description", "description")
            Me.addField(dest, src, "PayTo", "payTo")
            Me.addField(dest, src, "PayableGLAccountKey", "payableGLAccountKey")
            Me.addField(dest, src, "APPayableGLAccountKey", "aPPayableGLAccountKey")
            Me.addField(dest, src, "TaxRate", "taxRate")
            Me.addField(dest, src, "PiggyBackTax", "piggyBackTax")
            Me.addField(dest, src, "Active", "active")
        End Sub
    End Class

End Namespace
