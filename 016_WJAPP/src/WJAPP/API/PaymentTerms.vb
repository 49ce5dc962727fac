' Serves the payment-terms endpoint by overriding the four HTTP verb handlers. GET and DELETE call
' the billing PaymentTerms module directly through a RemoteObjectRequest built from companyKey and
' userKey. POST and PUT send each submitted item through an EDI processor set for payment-terms
' imports. Keys travel encrypted: query-string keys are decrypted before use, and keys returned by
' the processor are encrypted before they reach the response. Outcomes are recorded through
' appendSuccess, appendError and the errors collection rather than returned.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports GALTEVIO.Framework
Imports MELVOTRO.Modules.Admin.Billing
Imports MELVOTRO.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public Class PaymentTerms
        Inherits APIBase

        Public Sub New(ByVal path As String)
            Me.path = path

        End Sub

        ''' <summary>
        ''' Deletion is refused through responseInvalid unless the AllowAPIDeletes setting converts
        ''' to True, with False as the fallback. No query keys, no paymentTermsKey or an empty one
        ''' each add -504. An exception is reported as an unknown error instead of propagating.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            Dim allowDelete As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)
            If Not allowDelete Then
                responseInvalid()
                Exit Sub
            End If

            Dim officeSupplies As New MELVOTRO.Modules.Admin.Billing.PaymentTerms
            Dim ro As New RemoteObjectRequest(companyKey, userKey)
            Dim _data As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    If Not request.QueryString("paymentTermsKey") Is Nothing Then

                        If request.QueryString("paymentTermsKey").Length > 0 Then
                            ' The delete is sent as an update: a DataManager whose deletedItems
                            ' holds one row, carrying only the decrypted key, goes to updateData
                            ' under the lines parameter.
                            Dim dm As New DataManager
                            Dim deleteItem As New ArrayList
                            Dim __item As New ASObject
                            __item("PaymentTermsKey") = Decrypt(request.QueryString("paymentTermsKey"))
                            deleteItem.Add(__item)
                            dm.deletedItems = deleteItem.ToArray
                            ro.clearParams()
                            ro.addParam("lines", dm.toASObject)
                            officeSupplies.updateData(ro)
                            _data.Add("message", "Payment Term Deleted.")
                            appendSuccess(_data)
                        Else
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Both branches leave a DataTable in paymentTermsTable, so the conversion below is shared.
        ''' If the key is present but empty, -504 is added and the empty table created above is
        ''' still returned as paymentTerms.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim ro As New RemoteObjectRequest(companyKey, userKey)

            Dim parts() As String = OverrideBlank(path).Split("/")
            Dim paymentTermsKey As Long = 0

            Dim paymentTermsModule As New MELVOTRO.Modules.Admin.Billing.PaymentTerms
            Dim paymentTermsTable As New DataTable

            Try


                ' With no paymentTermsKey, every payment term for the company is listed. A single
                ' record is fetched only when paymentTermsKey is present and non-empty.
                If Not request.QueryString("paymentTermsKey") Is Nothing Then
                    If Not request.QueryString("paymentTermsKey") Is Nothing Then

                        If request.QueryString("paymentTermsKey").Length > 0 Then
                            paymentTermsKey = Decrypt(request.QueryString("paymentTermsKey"))

                            ro.clearParams()
                            ' The single fetch is scoped by CompanyKey as well as the key and
                            ' reads rows from data.table, while the list call reads data.list.
                            ro.addParam("PaymentTermsKey", paymentTermsKey)
                            ro.addParam("CompanyKey", companyKey)
                            Dim _dataObj As ASObject = paymentTermsModule.getData(ro)
                            paymentTermsTable = _dataObj("data")("table")


                        Else
                            errors.Add("-504")
                        End If
                    End If
                Else
                    ' Doing a Get for all payment terms.
                    ro.clearParams()

                    ro.addParam("CompanyKey", companyKey)
                    ro.addParam("UserKey", userKey)
                    Dim _dataObj As ASObject = paymentTermsModule.loadPaymentTerms(ro)
                    paymentTermsTable = _dataObj("data")("list")
                End If

                ' With isZap equal to 1 the rows are wrapped in an extra ArrayList, so
                ' paymentTerms becomes a one-element list whose element is the list of rows.
                If OverrideBlank(request.QueryString("isZap"), 0) = 1 Then
                    Dim arrayListTable As New ArrayList
                    arrayListTable.Add(getArrayListFromDataTable(paymentTermsTable))
                    data.Add("paymentTerms", arrayListTable)
                Else
                    data.Add("paymentTerms", getArrayListFromDataTable(paymentTermsTable))
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' More than 100 items is rejected with -500 and TOO_MANY_REQUESTS, and an empty batch with
        ''' -501 and BAD_REQUEST. For example, 100 items are processed but 101 are refused before
        ''' any item runs. Otherwise each item is processed on its own, so one failing item adds an
        ''' error and the loop continues.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim ediProcessor As New EDI(EDI.ImportType.PaymentTerms, companyKey, userKey)
            Dim d As New ASObject
            Dim newItem As New ASObject
            Dim response As New ASObject

            Dim __type As String = "paymentTerms"
            Dim KeyString As String = "PaymentTermsKey"
            Dim keyParam As String = "paymentTermsKey"

            If parms("array").Length > 100 Then
                d.Clear()
                d.Add("error", responseErrors("-500", __type))
                appendError(d)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                d.Clear()
                d.Add("error", responseErrors("-501", __type))
                appendError(d)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each sourceItem As Object In parms("array")
                    d = New ASObject
                    response = New ASObject
                    newItem = New ASObject

                    addPaymentTermFields(newItem, sourceItem)
                    response = ediProcessor.ProcessData(newItem)

                    If response.ContainsKey(KeyString) Then
                        d.Add(keyParam, Encrypt(response(KeyString)))
                    End If


                    If response.ContainsKey("errors") Then
                        Dim e As New ASObject
                        ' gridKey is set before responseErrors runs. An item without one leaves
                        ' gridKey holding whatever an earlier item in the batch set.
                        If OverrideBlank(sourceItem("gridKey")).Length > 0 Then gridKey = sourceItem("gridKey")
                        e.Add("error", responseErrors(response, __type, StatusCodes.BAD_REQUEST))
                        appendError(e)
                    Else
                        d.Add("data", sourceItem)
                        appendSuccess(d)
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Uses the same batch limits, mapping and per-item reporting as postHandler; it differs
        ''' only by passing True as the second argument of ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim ediProcessor As New EDI(EDI.ImportType.PaymentTerms, companyKey, userKey)
            Dim d As New ASObject
            Dim newItem As New ASObject
            Dim response As New ASObject

            Dim __type As String = "paymentTerms"

            Dim KeyString As String = "PaymentTermsKey"
            Dim keyParam As String = "paymentTermsKey"

            If parms("array").Length > 100 Then
                d.Clear()
                d.Add("error", responseErrors("-500", __type))
                appendError(d)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                d.Clear()
                d.Add("error", responseErrors("-501", __type))
                appendError(d)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each sourceItem As Object In parms("array")
                    d = New ASObject
                    response = New ASObject
                    newItem = New ASObject


                    addPaymentTermFields(newItem, sourceItem)
                    response = ediProcessor.ProcessData(newItem, True)

                    If response.ContainsKey(KeyString) Then
                        d.Add(keyParam, Encrypt(response(KeyString)))
                    End If

                    If response.ContainsKey("errors") Then
                        Dim e As New ASObject
                        If OverrideBlank(sourceItem("gridKey")).Length > 0 Then gridKey = sourceItem("gridKey")
                        e.Add("error", responseErrors(response, __type, StatusCodes.BAD_REQUEST))
                        appendError(e)
                    Else
                        d.Add("data", sourceItem)
                        appendSuccess(d)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only termsDescription and dueDays are copied, under PascalCase names, plus the isImport
        ''' flag, so any other property on the request item is not passed to the processor.
        ''' </summary>
        Private Sub addPaymentTermFields(ByVal dest As ASObject, ByVal src As Object)
            dest("isImport") = isImport

            addField(dest, src, "TermsDescription", "termsDescription", False)
            addField(dest, src, "DueDays", "dueDays", False)

        End Sub
    End Class
End Namespace
