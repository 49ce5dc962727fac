' Carries out voucher actions that arrive as ASObject requests: voiding, copying, marking single
' detail lines billed or unbilled, clearing a download flag, and rolling project totals up. Each
' public entry point first calls initRequest and returns the shared response at once if that
' fails. It then reads inputs from parms, drives stored procedures or parameterised SQL through
' the shared db object, and turns negative return codes into row errors with appendError.
' Successful actions are recorded through LogEvent, and every path ends in setResponse. After a
' successful void, void also hands a credit entry to insertCredits.
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports GALTEVIO.Framework
Imports WJAPI
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Integrations.Workday
Imports WJAPP.Modules.Purchasing.Model

Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' A non-negative return from sptVoucherVoid is the key of the new void voucher, and that key
    ''' drives the credit step below. A negative return is reported as an error and skips the credit
    ''' step.
    ''' </summary>
    Public Function void(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim f As New Functions()

        ' Unlike the other methods, these reads use no OverrideBlank default, so all four fields
        ' are taken straight from parms("voucher").
        Dim voucherKey As Long = parms("voucher")("VoucherKey")
        Dim invoiceNumber As String = parms("voucher")("InvoiceNumber")
        Dim vendorID As String = parms("voucher")("VendorID")
        Dim amount As Decimal = parms("voucher")("VoucherTotal")

        Try
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@VoucherKey", voucherKey)
            ' ToShortDateString formats with the current culture, so the date text sent to the
            ' procedure follows the server's regional settings.
            db.AddParameter("@VoidDate", Today.ToShortDateString())
            db.AddParameter("@CreatedByKey", userKey)
            db.ExecNonQuery("sptVoucherVoid")

            ' The return value is stored before its sign is checked, so on failure data also
            ' carries the negative code.
            response("data")("VoidVoucherKey") = db.ReturnValue
            ' The known codes are passed on as bare numeric text. Any other negative value gets a
            ' message that includes the number.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -99
                        appendError("-99", "row")
                    Case -3
                        appendError("-3", "row")
                    Case -2
                        appendError("-2", "row")
                    Case -1
                        appendError("-1", "row")
                    Case Else
                        appendError("An unexpected error occurred, error number " & db.ReturnValue, "row")
                End Select
            Else
                ' The event is logged only when the procedure returned a non-negative key.
                f.LogEvent(companyKey, userKey, "Vendor Invoice", voucherKey, "Voided", 0, "Vendor Invoice " & invoiceNumber & " was voided", invoiceNumber, vendorID, 0)
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        ' The response is saved here and restored after insertCredits, so the caller receives the
        ' void result built above whatever the credit step does to the shared response.
        Dim savedResponse As ASObject = response

        If Not errorsExist Then
            ' The credit refers to the new void voucher's key, not to the voucher being voided.
            Dim voidVoucherKey As Long = response("data")("VoidVoucherKey")
            Dim unappliedCredits As New List(Of ASObject)

            Dim freq As New RemoteObjectRequest(companyKey, userKey)
            freq.clearParams()
            freq.addParam("VoucherKey", voucherKey)

            '' update cash this is what we use to determine unapplied credits
            Dim c As New ASObject
            c("VoucherKey") = voidVoucherKey
            c("Description") = "Void Voucher"
            ' The original VoucherTotal is passed with its sign unchanged, so a total of 250.00
            ' becomes a credit Amount of 250.00.
            c("Amount") = amount
            unappliedCredits.Add(c)

            freq.addParam("unappliedCredits", unappliedCredits.ToArray)

            Dim resp As ASObject = insertCredits(freq)

        End If

        response = savedResponse

        Return setResponse()
    End Function

    ''' <summary>
    ''' Sends a "voucherUpdated" real-time notification for this company and loggedUserKey, with
    ''' only the voucher key as payload.
    ''' </summary>
    Private Sub voucherUpdatedRTN(ByVal voucherKey As Long)
        Dim realTimeData As New ASObject
        realTimeData("voucherKey") = voucherKey
        realTimeNotification(companyKey, loggedUserKey, "voucherUpdated", realTimeData)
    End Sub

    ''' <summary>
    ''' Recalculates the project rollup for one voucher entity, then logs an update. Logging
    ''' defaults to 1 when blank, and any other value suppresses the log entry.
    ''' </summary>
    Public Function projectRollupAndLog(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' A blank VoucherKey becomes 0, and the rollup procedure is still called with EntityKey 0.
        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")
        Dim header As ASObject = parms("voucher")
        Dim logging As Long = OverrideBlank(parms("Logging"), 1, "")
        db.RemoveParameters()
        db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tVoucher")
        db.AddParameter("@EntityKey", SqlDbType.Int, 16, voucherKey)
        db.AddParameter("@RecalcAll", SqlDbType.Int, 16, 0)
        db.AddParameter("@ApprovedOnly", SqlDbType.Int, 16, 0)
        db.ExecNonQuery("sptProjectRollupUpdateEntity")


        Dim invoiceNumber As String = OverrideBlank(header("InvoiceNumber"), "")
        Dim vendorID As String = OverrideBlank(header("VendorID"), "")

        Dim log As String = "Vendor Invoice " & invoiceNumber & " was updated"
        Dim projectKey As Long = OverrideBlank(header("ProjectKey"), 0, "")

        'temp fix when updating transactions from API (add row and update row)
        If logging = 1 Then
            ' This uses the class-level f rather than a local instance, and an overload that takes
            ' no companyKey.
            f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, projectKey, log, invoiceNumber, vendorID, 0)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Joins the keys of htProjectKeys into one "|"-separated list for a single rollup call. For
    ''' example, keys 12 and 40 give "12|40", and an empty table gives "". Hashtable order is
    ''' unspecified, so the list order is too.
    ''' </summary>
    Private Sub projectRollup()
        Dim projectKeyList As String = ""

        For Each projectKeyPair As DictionaryEntry In htProjectKeys
            ' The separator goes before every key except the first, so there is no leading or
            ' trailing "|".
            If projectKeyList.Length > 0 Then projectKeyList += "|"
            projectKeyList &= projectKeyPair.Key
        Next

        Dim objFunctions As New GALTEVIO.Framework.Functions
        objFunctions.ProjectRollup(0, projectKeyList, ProjectRollupTranType.voucher)
    End Sub

    Public Function copyVoucher(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim copyVoucherKey As Long = OverrideBlank(parms("voucher")("VoucherKey"), 0, "")

        db.RemoveParameters()

        db.AddParameter("@CopyVoucherKey", SqlDbType.Int, 16, copyVoucherKey)
        db.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, DBValue(OverrideBlank(parms("voucher")("NewInvoiceNumber"))))
        db.AddParameter("@CreatedByKey", userKey)
        db.AddIdentity("@oIdentity")

        db.ExecNonQuery("sptVoucherCopy")

        ' When db reports errors, this method adds no error of its own and returns no new key.
        If db.ErrorCount = 0 Then
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -10
                        appendError("-10", "row")
                    Case -9
                        appendError("-9", "row")
                    Case -29
                        appendError("-29", "row")
                    Case -28
                        appendError("-28", "row")
                    Case -25
                        appendError("-25", "row")
                    Case -21
                        appendError("-21", "row")
                    Case -18
                        appendError("-18", "row")
                    Case -17
                        appendError("-17", "row")
                    Case Else
                        appendError("There was a problem copying the vendor invoice (" & db.ReturnValue & ")", "row")
                End Select
            Else
                ' The new key is returned only when there was no db error and the return value is
                ' non-negative.
                data("NewVoucherKey") = db.GetIdentity("@oIdentity")
            End If
        End If
        Return setResponse()
    End Function


    ''' <summary>
    ''' Sets QuestDownloaded to NULL for one voucher with parameterised SQL text. A blank VoucherKey
    ''' is sent as 0.
    ''' </summary>
    Public Function removeQuestDownloaded(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim voucherKey As Long = OverrideBlank(parms("VoucherKey"), 0, "")

        db.RemoveParameters()
        db.AddParameter("@voucherKey", voucherKey)
        Dim sSQL As String = "update tVoucher Set QuestDownloaded = null where VoucherKey = @voucherKey"
        db.ExecNonQuery(CommandType.Text, sSQL, True)
        Return setResponse()

    End Function

    ''' <summary>
    ''' Marks one detail line billed: it sets AmountBilled and DateBilled, resets WriteOff and
    ''' InvoiceLineKey to 0, rolls up the project, and logs. ProjectKey is read from the top-level
    ''' parms here, whereas markUnbilled reads it from the header.
    ''' </summary>
    Public Function markBilled(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
        Dim voucherKey As Long = OverrideBlank(parms("header")("VoucherKey"), 0, "")
        Dim lineNumber As String = OverrideBlank(parms("LineNumber"))
        Dim invoiceNumber As String = OverrideBlank(parms("header")("InvoiceNumber"))
        Dim vendorID As String = OverrideBlank(parms("header")("VendorID"))
        Dim voucherDetailKey As Long = OverrideBlank(parms("VoucherDetailKey"), 0, "")
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
        Dim postingDate As String = OverrideBlank(parms("PostingDate"), "")
        ' The cost is rounded to two decimal places before it is stored, so 19.999 becomes 20.
        Dim billableCost As Double = OverrideBlank(parms("BillableCost"), 0.0, "", 2)
        billableCost = Round(billableCost, 2)

        Dim sSQL As String = ""
        db.RemoveParameters()
        db.AddParameter("billableCost", billableCost)
        db.AddParameter("postingDate", postingDate)
        db.AddParameter("voucherDetailKey", voucherDetailKey)

        sSQL = "update tVoucherDetail Set WriteOff = 0, InvoiceLineKey = 0, "

        sSQL &= "AmountBilled = @billableCost"
        sSQL &= ", DateBilled = @postingDate"
        sSQL &= " where VoucherDetailKey = @voucherDetailKey"
        db.ExecNonQuery(CommandType.Text, sSQL, True)


        Dim f As New GALTEVIO.Framework.Functions()
        ' The rollup runs only for a positive project key. A blank key becomes 0 and skips it.
        If projectKey > 0 Then
            f.ProjectRollup(0, projectKey, ProjectRollupTranType.voucher)
        End If

        Dim log As String = "Vendor Invoice " & invoiceNumber & ", Line " & lineNumber & " was marked billed"
        ' The log entry is written after the update, whatever the update's outcome.
        f.LogEvent(companyKey, userKey, "Vendor Invoice", voucherKey, "Billed", projectKey, log, invoiceNumber, vendorID, 0)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Undoes a detail line's billed state through spProcessWIPUndoMarkBilled, with WOType VOUCHER
    ''' and Rollup 1 passed to the procedure.
    ''' </summary>
    Public Function markUnbilled(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim voucherKey As Long = OverrideBlank(parms("header")("VoucherKey"), 0, "")
        Dim lineNumber As String = OverrideBlank(parms("LineNumber"))
        Dim invoiceNumber As String = OverrideBlank(parms("header")("InvoiceNumber"))
        Dim vendorID As String = OverrideBlank(parms("header")("VendorID"))
        Dim projectKey As Long = OverrideBlank(parms("header")("ProjectKey"), 0, "")
        Dim voucherDetailKey As Long = OverrideBlank(parms("VoucherDetailKey"), 0, "")

        db.RemoveParameters()
        db.AddParameter("@EntityKey", voucherDetailKey)
        db.AddParameter("@WOType", "VOUCHER")
        db.AddParameter("@Rollup", 1L)
        db.ExecNonQuery("spProcessWIPUndoMarkBilled")
        ' Only -2 is treated as a failure (the project is closed). Every other return value,
        ' including other negatives, leads to logging.
        If db.ReturnValue = -2 Then
            appendError("The transaction can Not be reopened because the project Is closed", "row")
        Else
            'log it
            Dim log As String = "Vendor Invoice " & invoiceNumber & ", Line " & lineNumber & " was unbilled"

            Dim f As New GALTEVIO.Framework.Functions()
            f.LogEvent(companyKey, userKey, "Vendor Invoice", voucherKey, "Unbilled", projectKey, log, invoiceNumber, vendorID, 0)

        End If

        Return setResponse()
    End Function


End Class
End Namespace
