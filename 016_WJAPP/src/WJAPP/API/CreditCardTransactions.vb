' Handles API requests for credit card transactions. POST and PUT accept an array of 1 to 100
' records. Each record's fields are mapped onto a new entry by addEntityFields and passed to the
' EDI import handler, and a success or error item is appended for each record, so a single request
' can partly succeed. GET decrypts a key from the query string, loads entries through
' CreditCardEntry.getData and returns them under "creditCardTransaction". DELETE runs only when
' the AllowAPIDeletes setting is on, and it marks the given entry as processed. The constructor
' stores the path that GET later splits.
Namespace WJAPP.API

Public Class CreditCardTransactions
    Inherits APIBase

    'POST request handler
    Public Overrides Sub postHandler()
        ' One EDI handler, built with the credit card import type, is shared by every record in
        ' the loop below.
        Dim requestHandler As New Framework.EDI(Framework.EDI.ImportType.CreditCardTransactions, companyKey, userKey)
        Dim listObject As New com.TheSilentGroup.Fluorine.ASObject
        Dim detailObjects As New com.TheSilentGroup.Fluorine.ASObject
        Dim newEntry As New com.TheSilentGroup.Fluorine.ASObject
        Dim record As New Object

        ' The size check runs before any import, so an oversized batch is rejected as a whole. For
        ' example, 101 records return 429 with error -500 and none of them are processed.
        If parms("array").Length > 100 Then
            listObject.Clear()
            listObject.Add("error", responseErrors("-500", "creditCardTransactions", 0))
            appendError(listObject)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            Return
        End If
        ' An empty array returns 400 with error -501 instead of an empty success response.
        If parms("array").Length = 0 Then
            listObject.Clear()
            listObject.Add("error", responseErrors("-501", "creditCardTransactions", 0))
            appendError(listObject)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return
        End If

        For Each record In parms("array")
            ' Fresh objects are created for each record so that fields from the previous record
            ' cannot carry into this entry or its response item.
            listObject = New com.TheSilentGroup.Fluorine.ASObject
            detailObjects = New com.TheSilentGroup.Fluorine.ASObject
            newEntry = New com.TheSilentGroup.Fluorine.ASObject

            addEntityFields(newEntry, record)

            ' POST passes False as the second argument. PUT is otherwise identical and passes
            ' True.
            detailObjects = requestHandler.ProcessData(newEntry, False)
            If detailObjects.ContainsKey("errors") Then
                Dim appendData As New com.TheSilentGroup.Fluorine.ASObject
                ' The shared gridKey field is overwritten only when the record supplies a
                ' non-blank value, so a blank gridKey leaves the earlier value in place when this
                ' error is appended.
                If u.OverrideBlank(record("gridKey")).Length > 0 Then
                    gridKey = record("gridKey")
                End If
                appendData.Add("error", responseErrors(detailObjects, "creditCardTransactions", StatusCodes.BAD_REQUEST))
                appendError(appendData)
            Else
                ' When the import returns a CCEntryKey, it is sent back encrypted as
                ' creditCardTransactionKey. Without it, the success item holds only the echoed
                ' record.
                If detailObjects("data").ContainsKey("CCEntryKey") Then
                    listObject.Add("creditCardTransactionKey", Encrypt(detailObjects("data")("CCEntryKey")))
                End If
                listObject.Add("data", record)
                appendSuccess(listObject)
            End If
        Next
    End Sub

    'PUT request handler
    Public Overrides Sub putHandler()
        Dim requestHandler As New Framework.EDI(Framework.EDI.ImportType.CreditCardTransactions, companyKey, userKey)
        Dim listObject As New com.TheSilentGroup.Fluorine.ASObject
        Dim detailObjects As New com.TheSilentGroup.Fluorine.ASObject
        Dim newEntry As New com.TheSilentGroup.Fluorine.ASObject
        Dim record As New Object

        ' Same batch limits as POST: more than 100 records gives 429 and -500, and none gives 400
        ' and -501.
        If parms("array").Length > 100 Then
            listObject.Clear()
            listObject.Add("error", responseErrors("-500", "creditCardTransactions", 0))
            appendError(listObject)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            Return
        End If
        If parms("array").Length = 0 Then
            listObject.Clear()
            listObject.Add("error", responseErrors("-501", "creditCardTransactions", 0))
            appendError(listObject)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return
        End If

        For Each record In parms("array")
            listObject = New com.TheSilentGroup.Fluorine.ASObject
            detailObjects = New com.TheSilentGroup.Fluorine.ASObject
            newEntry = New com.TheSilentGroup.Fluorine.ASObject

            addEntityFields(newEntry, record)

            ' True is the only difference from the POST path. Error and success handling per
            ' record are the same.
            detailObjects = requestHandler.ProcessData(newEntry, True)
            If detailObjects.ContainsKey("errors") Then
                Dim appendData As New com.TheSilentGroup.Fluorine.ASObject
                If u.OverrideBlank(record("gridKey")).Length > 0 Then
                    gridKey = record("gridKey")
                End If
                appendData.Add("error", responseErrors(detailObjects, "creditCardTransactions", StatusCodes.BAD_REQUEST))
                appendError(appendData)
            Else
                If detailObjects("data").ContainsKey("CCEntryKey") Then
                    listObject.Add("creditCardTransactionKey", Encrypt(detailObjects("data")("CCEntryKey")))
                End If
                listObject.Add("data", record)
                appendSuccess(listObject)
            End If
        Next
    End Sub

    'GET request handler
    Public Overrides Sub getHandler()
        Dim rac As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim parms() As String
        ' This local parms shadows the inherited parms that POST and PUT read their record array
        ' from.
        parms = u.OverrideBlank(path).Split("/"c)       'get operation and arguments from path
        Dim listObject As New com.TheSilentGroup.Fluorine.ASObject
        Dim detailObject As New com.TheSilentGroup.Fluorine.ASObject
        Dim detailData As New DataTable
        Dim entryKey As Long = 0

        Dim SVR As New Modules.Purchasing.CreditCardEntry
        ' The caller sends the encrypted key as glAccountKey, and after decryption it is passed to
        ' getData as the GLAccountKey parameter.
        Dim paramName = "GLAccountKey"
        Dim requestName = "glAccountKey"
        Dim key = "creditCardTransaction"

        Try
            If request.QueryString.HasKeys() Then

                '-----------------------------
                'Credit Card Transaction Detail
                '-----------------------------
                If request.QueryString(requestName) IsNot Nothing Then
                    ' An empty value records -504 and leaves detailData as an empty table. A
                    ' missing key or an empty query string also leaves it empty, so an empty list
                    ' is returned.
                    If request.QueryString(requestName).Length > 0 Then

                        entryKey = Decrypt(request.QueryString(requestName))

                        rac.clearParams()
                        rac.addParam(paramName, entryKey)

                        detailObject = SVR.getData(rac)

                        ' A denied read appends -905 and exits before anything is added to data.
                        If detailObject("accessDenied") Then
                            listObject.Clear()
                            listObject.Add("error", responseErrors("-905", "creditCardTransactions", 0))
                            appendError(listObject)
                            Exit Sub
                        End If

                        detailData = detailObject("data")("entries")
                    Else
                        errors.Add("-504")
                    End If

                End If

            Else

            End If

            ' isZap equal to 1 adds an extra ArrayList around the rows. For example, two rows come
            ' back as [[row1,row2]] instead of [row1,row2].
            If u.OverrideBlank(request.QueryString("isZap"), 0L, "") = 1 Then
                Dim wrapper As New ArrayList
                wrapper.Add(getArrayListFromDataTable(detailData, Nothing, Nothing))
                data.Add(key, wrapper)
            Else
                data.Add(key, getArrayListFromDataTable(detailData, Nothing, Nothing))
            End If

        Catch ex As Exception
            'error occurred we need to return the error to the caller
            appendError("Unknown error: " + ex.Message, "", 500L, 0)
        Finally
        End Try
    End Sub


    'DELETE request handler
    Public Overrides Sub deleteHandler()
        ' False is passed as the fallback, and deletes stay rejected unless the setting converts
        ' to True.
        Dim allowAPIDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

        If Not allowAPIDeletes Then
            responseInvalid()
        Else

            Dim SVR As New Modules.Purchasing.CreditCardEntry
            Dim rac As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            Dim listObject As New com.TheSilentGroup.Fluorine.ASObject

            Try
                If request.QueryString.HasKeys() Then
                    If request.QueryString("creditCardTransactionKey") IsNot Nothing Then
                        If request.QueryString("creditCardTransactionKey").Length > 0 Then

                            Dim arList As New ArrayList
                            ' The single decrypted key is put in an array because the CCEntryKeys
                            ' parameter is passed as an array.
                            arList.Add(Decrypt(request.QueryString("creditCardTransactionKey")))
                            rac.clearParams()
                            rac.addParam("CCEntryKeys", arList.ToArray)
                            SVR.markAsProcessed(rac)
                            listObject.Add("message", "Credit Card Entry marked as processed ")
                            appendSuccess(listObject)
                        Else
                            ' An empty key, a missing key and an empty query string all record the
                            ' same -504 code, and nothing is marked.
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                'error occurred we need to return the error to the caller
                appendError("Unknown error: " + ex.Message, "", 500L, 0)
            Finally
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps API field names from a record onto the destination names that the EDI import reads.
    ''' GLAccountKey and GLCompanyKey are each written by two calls: first from the number or ID
    ''' field, then from the key field with True as the fourth argument. Their order matters to
    ''' whatever addField does when both sources are present.
    ''' </summary>
    Private Sub addEntityFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal src As Object)
        ' isImport is copied first, so every entry sent to ProcessData carries it whatever fields
        ' the record holds.
        dest("isImport") = Me.isImport 'Indicates that this object is coming in via the API

        '"GLAccountKey / glAccountKey", 
        Me.addField(dest, src, "GLAccountKey", "glAccountNumber", False, Nothing)
        Me.addField(dest, src, "GLAccountKey", "glAccountKey", True, Nothing)

        '"Amount / amount", 
        Me.addField(dest, src, "Amount", "amount", False, Nothing)

        '"ChargedBy / chargedBy", 
        Me.addField(dest, src, "ChargedBy", "chargedBy", False, Nothing)

        '"GLCompanyKey / glCompanyID", 
        Me.addField(dest, src, "GLCompanyKey", "glCompanyID", False, Nothing)
        Me.addField(dest, src, "GLCompanyKey", "glCompanyKey", True, Nothing)

        '"ExpenseAccountKey / expenseAccount", 
        Me.addField(dest, src, "ExpenseAccountKey", "expenseAccount", False, Nothing)

        '"FITID / fITID", 
        Me.addField(dest, src, "FITID", "fITID", False, Nothing)

        '"ItemKey / itemKey", 
        Me.addField(dest, src, "ItemKey", "itemKey", False, Nothing)

        '"Memo / memo", 
        Me.addField(dest, src, "Memo", "memo", False, Nothing)

        '"PayeeName / payeeName", 
        Me.addField(dest, src, "PayeeName", "payeeName", False, Nothing)

        '"TransactionPostedDate / transactionPostedDate", 
        Me.addField(dest, src, "TransactionPostedDate", "transactionPostedDate", False, Nothing)

        '"TransactionType / transactionType", 
        Me.addField(dest, src, "TransactionType", "transactionType", False, Nothing)
    End Sub

    'Constructor
    Sub New(ByVal path As String)
        ' The path is kept for getHandler, which splits it on "/".
        Me.path = path
    End Sub

End Class

End Namespace
