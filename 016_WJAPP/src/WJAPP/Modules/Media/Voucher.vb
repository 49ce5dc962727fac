' Serves remote requests for media plan vouchers, each a header plus detail lines, and validates
' imported header and detail rows. getData reads the header and then its details through stored
' procedures and returns them as one object. updateData saves the header and then the lines inside
' one transaction, passing the detail callbacks below to updateDM. For bottom-line invoices it
' builds the lines from a matching order first, and after the save it recalculates the linked
' voucher. Each database step begins with RemoveParameters on d, so no parameter carries over from
' an earlier step unless the code adds none.
#Region " Imports "
Imports com.TheSilentGroup.Fluorine
#End Region

Namespace WJAPP.Modules.Media

#Region " Voucher "
	Public Class Voucher : Inherits GALTEVIO.Framework.RemoteObjectHandler : Implements GALTEVIO.Framework.IValidation
#Region " Members "
        ''' <summary>
        ''' Set to True at the start of each updateData call.
        ''' </summary>
        Dim bImport As Boolean = False
#End Region

#Region " Constructor "
		Public Sub New()
			MyBase.New()
		End Sub
		''' <summary>
		''' Passes the company and user keys to the base handler; companyKey and userKey are later
		''' sent as stored procedure parameters.
		''' </summary>
		Public Sub New(ByVal companyKey As Int32, ByVal userKey As Int32)
			MyBase.New(companyKey, userKey)
		End Sub
#End Region

#Region " Retrieve Functions "
		''' <summary>
		''' Returns the voucher header under "mediaplanvoucher", with its detail table nested under
		''' that object's "details" entry.
		''' </summary>
		Public Function getData(ByVal request As ASObject) As ASObject
			' When initRequest reports failure, the base response is returned as is and no query
			' runs.
			If Not MyBase.initRequest(request, True) Then Return MyBase.response
			
            Dim mediaPlanVoucherKey As Long = u.OverrideBlank(Me.parms("MediaPlanVoucherKey"), 0)
			d.RemoveParameters()
            d.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
            Dim masterData As ASObject = d.ExecuteASObject("sptMediaPlanVoucherGet")
            Me.data("mediaplanvoucher") = masterData

            '' Retrieve Detail Information
            Dim dtDetails As DataTable = d.ExecuteDataTable("sptMediaPlanVoucherGetDetails")
            ' No RemoveParameters call comes before the details query, so it runs with the
            ' @MediaPlanVoucherKey parameter added for the header query above.
            Me.data("mediaplanvoucher")("details") = dtDetails


			Return Me.setResponse()
        End Function

        ''' <summary>
        ''' Header-only lookup for a caller that already has the key; it skips request setup and the
        ''' detail query.
        ''' </summary>
        Public Function getMediaPlanVoucher(ByVal mediaPlanVoucherKey As Long) As ASObject
            d.RemoveParameters()
            d.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
            Return d.ExecuteASObject("sptMediaPlanVoucherGet")
        End Function
#End Region

#Region " Modification Functions "
        ''' <summary>
        ''' Saves a header and its lines in one transaction and rolls back on any error, including
        ''' errors raised by the detail callbacks.
        ''' </summary>
        Public Function updateData(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True) Then Return MyBase.response

            Dim masterData As ASObject = Me.parms("MediaPlanVoucher")
            Dim lines As ASObject = Me.parms("lines")
            Dim key As Long
            bImport = True

            ' isImport marks an import upload; on failure it decides whether the errors are
            ' regrouped per detail row below.
            Dim bImportFileUpload As Boolean = u.OverrideBlank(masterData("isImport"), False)
            Dim bBottomLineInvoice As Long = u.OverrideBlank(masterData("BottomLineInvoice"), 0)
            ' For a bottom-line invoice, the inserted lines are replaced with rows from
            ' getBottomLineDetails, so the client's inserted lines are ignored. An empty result
            ' returns before the transaction opens, so nothing is written.
            If bBottomLineInvoice = 1 Then
                lines("insertedItems") = Me.getBottomLineDetails(masterData)
                If lines("insertedItems").length = 0 Then
                    Me.appendError("A Matching order can not be found for the BLI")
                    Return response
                End If
            End If
            ' bCommit records whether any path rolled back, so the commit after the Try block runs
            ' only when none did.
            d.BeginTransaction()
            Dim bCommit As Boolean = True
            Try

                ' The handler's companyKey replaces whatever company key the request carried.
                masterData("CompanyKey") = companyKey
                ' The returned value is the saved header key when it is positive; zero or a
                ' negative value counts as failure below.
                key = Me.updateVoucher(masterData)

                If Not (Me.errorsExist) And key > 0 Then
                    Dim dm As New GALTEVIO.Framework.DataManager(lines)
                    ' The new header key is set as the parent key of the lines, and
                    ' updateVoucherDetailLine reads it back from each item as MediaPlanVoucherKey.
                    dm.setParentKey("MediaPlanVoucherKey", 0, key)

                    ' The same callback handles inserted and updated lines. The key map from
                    ' updateDM goes back to the client in "keyMap".
                    response("keyMap") = Me.updateDM(dm, "lines", "MediaPlanVoucherDetailKey", AddressOf updateVoucherDetailLine, AddressOf updateVoucherDetailLine, AddressOf deleteVoucherDetailLine, True)
                Else
                    ' Lets the client tell a failed header apart from failed lines.
                    Me.response("headerFailed") = 1
                End If
                ' Any error appended during the header or line writes rolls back the whole save,
                ' even when the header key is positive.
                If Me.errorsExist Or key <= 0 Then
                    d.RollbackTransaction()
                    bCommit = False

                    ' Only the first error's type is checked. When it is a detail error, every
                    ' error becomes its own row object with ChildGridKey set from its rowIndex.
                    ' For example, failing lines with rowIndex 3 and 7 give two "details" entries,
                    ' with ChildGridKey 3 and 7, each holding its own error.
                    If CBool(Me.response("errors").count > 0 And bImportFileUpload) Then
                        If (u.OverrideNull(response("errors")(0)("errorType"), "") = "mediaplanVoucherDetail") = True Then
                            Dim details As New ArrayList
                            For i As Integer = 0 To Me.response("errors").Count - 1
                                Dim row As New ASObject
                                Dim detailRows As New ArrayList
                                Dim rowError As ASObject = DirectCast(Me.response("errors")(i), ASObject)
                                rowError("ChildGridKey") = Me.response("errors")(i)("rowIndex")
                                rowError("entity") = Me.response("errors")(i)("errorType")
                                detailRows.Add(rowError)
                                row.Add("errors", detailRows)
                                row("ChildGridKey") = Me.response("errors")(i)("rowIndex")
                                details.Add(row)

                            Next i

                            Me.response("details") = details.ToArray
                            ' The flat error list is then replaced by a single "not imported"
                            ' error, so the per-line errors reach the client only through
                            ' "details".
                            Me.response("errors") = New ArrayList
                            Me.appendError("not imported", "mediaplan", 0)
                        End If
                    End If
                Else
                    ' After a bottom-line invoice saves, the tVoucher row linked to this media
                    ' plan voucher is found. Its amounts are recalculated inside the same
                    ' transaction, and when the lookup returns 0 the recalculation is skipped.
                    If bBottomLineInvoice = 1 Then
                        d.RemoveParameters()
                        d.AddParameter("@mediaPlanVoucherKey", key)
                        Dim voucherkey As Long = d.ExecScalar(CommandType.Text, "SELECT ISNULL(VoucherKey, 0) FROM tVoucher (nolock) WHERE MediaPlanVoucherKey = @mediaPlanVoucherKey")
                        If voucherkey > 0 Then
                            d.RemoveParameters()
                            d.AddParameter("@VoucherKey", voucherkey)
                            d.ExecNonQuery("sptVoucherRecalcAmounts")
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An exception at any step rolls back and its message becomes a response error.
                d.RollbackTransaction()
                bCommit = False
                Me.appendError(ex.Message)
            End Try

            If bCommit Then
                d.CommitTransaction()
            End If
            ' The key is returned even on failure, so the client may receive 0 or a negative
            ' return code.
            Me.response("MediaPlanVoucherKey") = key
            Return Me.setResponse()
        End Function

        ''' <summary>
        ''' The procedure's return value of -1 means the voucher is linked to a vendor invoice; any
        ''' other value raises no error.
        ''' </summary>
        Public Function deleteData(ByVal request As ASObject) As ASObject
            If Not MyBase.initRequest(request, True) Then Return MyBase.response

            Dim voucherKey As Long = u.OverrideBlank(Me.parms("MediaPlanVoucherKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@MediaPlanVoucherKey", voucherKey)
            d.ExecNonQuery("sptMediaPlanVoucherDelete")

            Select Case d.ReturnValue
                Case -1
                    Me.appendError("This record cannot be deleted because it is linked to a vendor invoice", "row")
            End Select

            Return Me.setResponse()
        End Function
#End Region

#Region " Interface Implementations "
        ''' <summary>
        ''' With header scope, an existing MediaPlanVoucherKey forces BottomLineInvoice to 0 and
        ''' takes MediaPlanKey from the stored header row rather than from the input. A key with no
        ''' stored row is a row error.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim vendorKey As Long = 0
            Dim mediaPlanKey As Long = 0
            Dim mediaPlanDetailKey As Long = 0
            Dim mediaPlanVoucherKey As Long = 0
            Dim mediaPlanVoucherDetailKey As Long = 0
            Dim dr As DataRow
            Dim sSQL As String = ""
            Dim linkId = ""

            With validation
                If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.header Then
                    .setFieldValue("Import", True)
                    mediaPlanVoucherKey = .getFieldValue("MediaPlanVoucherKey", 0)
                    If mediaPlanVoucherKey > 0 Then
                        .setFieldValue("BottomLineInvoice", 0)
                        sSQL = "select * from tMediaPlanVoucher (nolock) where MediaPlanVoucherKey = @MediaPlanVoucherKey"
                        d.RemoveParameters()
                        d.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
                        dr = d.ExecuteDataRow(CommandType.Text, sSQL)
                        If d.Populated Then
                            mediaPlanKey = u.OverrideNull(dr("MediaPlanKey"), 0)
                            .setEntityKey("MediaPlanKey", mediaPlanKey, False, "")
                        Else
                            .addRowError("Invalid mediaPlanVoucherKey")
                        End If
                        ' The existing-header path passes False as the third argument to
                        ' setEntityKey for VendorKey, unlike the new-header path below.
                        vendorKey = f.ValidVendor(.companyKey, .getFieldValue("VendorKey"))
                        .setEntityKey("VendorKey", vendorKey, False)
                    Else

                        ' New header: a bottom-line invoice must carry an OrderLinkID and a
                        ' non-zero InvoiceTotal. These are the values that getBottomLineDetails
                        ' later sends to find the matching order.
                        Dim bBottomLineInvoice As Long = .getFieldValue("BottomLineInvoice", 0)
                        Dim POLinkID = .getFieldValue("OrderLinkID")
                        Dim InvoiceTotal = .getFieldValue("InvoiceTotal", 0.0)
                        If bBottomLineInvoice = 1 Then
                            If POLinkID.Length = 0 Then
                                .required("OrderLinkID")
                            End If
                            If InvoiceTotal = 0 Then
                                .addRowError("Invoice Total cannot be 0 with bottom line invoices")
                            End If
                        End If
                        ' MediaPlanKey and VendorKey are required, at most 50 characters long, and
                        ' stored as the values that f.ValidMediaPlan and f.ValidVendor return.
                        .required("MediaPlanKey")
                        .validLength("MediaPlanKey", 50)
                        mediaPlanKey = f.ValidMediaPlan(.companyKey, .getFieldValue("MediaPlanKey"))
                        .setEntityKey("MediaPlanKey", mediaPlanKey)

                        .required("VendorKey")
                        .validLength("VendorKey", 50)
                        vendorKey = f.ValidVendor(.companyKey, .getFieldValue("VendorKey"))
                        .setEntityKey("VendorKey", vendorKey)
                    End If

                    ' InvoiceDate is checked on both header paths.
                    .validDate("InvoiceDate")


                Else
                    ' Detail scope: an existing line takes MediaPlanDetailKey from its stored row.
                    ' When the stored key is not positive, the key is worked out from SpotLinkID,
                    ' and True is passed as the third argument to setEntityKey.
                    .setFieldValue("Import", True)
                    mediaPlanVoucherDetailKey = .getFieldValue("MediaPlanVoucherDetailKey", 0)
                    If mediaPlanVoucherDetailKey > 0 Then
                        sSQL = "select * from tMediaPlanVoucherDetail (nolock) where MediaPlanVoucherDetailKey = @MediaPlanVoucherDetailKey"
                        d.RemoveParameters()
                        d.AddParameter("@MediaPlanVoucherDetailKey", mediaPlanVoucherDetailKey)
                        dr = d.ExecuteDataRow(CommandType.Text, sSQL)
                        If d.Populated Then
                            mediaPlanDetailKey = u.OverrideBlank(dr("MediaPlanDetailKey"), 0)
                            If mediaPlanDetailKey > 0 Then
                                .setEntityKey("MediaPlanDetailKey", mediaPlanDetailKey, False)
                            Else
                                mediaPlanDetailKey = f.ValidMediaPlanDetail(.companyKey, .getFieldValue("SpotLinkID"))
                                .setEntityKey("MediaPlanDetailKey", mediaPlanDetailKey, True)
                            End If
                        Else
                            .addRowError("Invalid mediaPlanVoucherDetailKey")
                        End If
                    Else
                        ' A new line always gets its MediaPlanDetailKey from SpotLinkID.
                        mediaPlanDetailKey = f.ValidMediaPlanDetail(.companyKey, .getFieldValue("SpotLinkID"))
                        .setEntityKey("MediaPlanDetailKey", mediaPlanDetailKey, True)
                    End If
                    ' Cost and LastVoucher are checked as numbers against 0, the same way for new
                    ' and existing lines.
                    .validNumber("Cost", 0, False)
                    .validNumber("LastVoucher", 0, False)
                End If
            End With
            ' Returns True when neither branch added a row error.
            Return Not (validation.rowErrorsExist)
        End Function

        ''' <summary>
        ''' Checks the required fields for each scope. An exception is recorded on both the handler
        ''' and the row, and False is returned.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            Dim valid As Boolean
            Try
                With validation
                    If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.header Then
                        .required("InvoiceNumber")
                        .required("InvoiceDate")
                    Else
                        .required("LinkID")
                        .required("SpotLinkID")
                        .required("Cost")
                    End If
                    valid = Not (.rowErrorsExist)

                End With
            Catch ex As Exception
                Me.appendError(ex.Message)
                validation.addRowError(ex.Message)
                valid = False
            End Try
            Return valid
        End Function
#End Region

#Region " Support Functions "
        ''' <summary>
        ''' Maps the procedure's return codes -1 to -4 to invoice-specific messages and returns the
        ''' raw value. updateData treats a positive value as the header key, so a code with no
        ''' message here still rolls back the save and sets headerFailed.
        ''' </summary>
        Private Function updateVoucher(ByVal item As ASObject) As Long
            Dim mediaPlanVoucherKey As Long = u.OverrideBlank(item("MediaPlanVoucherKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@MediaPlanVoucherKey", mediaPlanVoucherKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@VendorKey", u.DBValue(item("VendorKey")))
            d.AddParameter("@MediaCompanyKey", u.DBValue(item("MediaCompanyKey")))
            d.AddParameter("@MediaPlanKey", u.DBValue(item("MediaPlanKey")))
            d.AddParameter("@InvoiceNumber", u.DBValue(item("InvoiceNumber")))
            d.AddParameter("@InvoiceDate", u.DBValue(item("InvoiceDate")))
            d.AddParameter("@PostingDate", u.DBValue(item("PostingDate")))
            d.AddParameter("@LinkID", u.DBValue(item("InvoiceLinkID")))
            d.AddParameter("@BottomLineInvoice", u.OverrideBlank(item("BottomLineInvoice"), 0))
            d.AddParameter("@CurrencyID", u.DBValue(item("CurrencyID")))

            d.ExecNonQuery("sptMediaPlanVoucherUpdate")

            Select Case d.ReturnValue
                Case -4
                    Me.appendError("A Media Plan Voucher already exists for Invoice " & u.OverrideBlank(item("InvoiceNumber")), "row")
                Case -3
                    Me.appendError("Updating a BLI is not currently supported " & u.OverrideBlank(item("InvoiceNumber")), "row")
                Case -2
                    Me.appendError("The invoice type (matched / bottom line) can not be changed for Invoice " & u.OverrideBlank(item("InvoiceNumber")), "row")
                Case -1
                    Me.appendError("The CurrencyID type can not be changed for Invoice " & u.OverrideBlank(item("InvoiceNumber")), "row")
            End Select
            Return d.ReturnValue
        End Function

        ''' <summary>
        ''' Sends the header's plan, vendor, link IDs and invoice total to the procedure and returns
        ''' the rows it finds. updateData uses these rows as inserted lines.
        ''' </summary>
        Private Function getBottomLineDetails(ByVal item As ASObject) As System.Array
            d.RemoveParameters()

            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@MediaPlanKey", u.DBValue(item("MediaPlanKey")))
            d.AddParameter("@VendorKey", u.DBValue(item("VendorKey")))
            d.AddParameter("@LinkID", u.DBValue(item("InvoiceLinkID")))
            d.AddParameter("@POLinkID", u.DBValue(item("OrderLinkID")))
            d.AddParameter("@InvoiceTotal", u.OverrideBlank(item("InvoiceTotal"), 0.0))

            Dim details As ArrayList = d.ExecuteArrayList("sptMediaPlanBottomLineInvoiceGetDetails")
            Return details.ToArray

        End Function
        ''' <summary>
        ''' Used for both inserts and updates. The returned key is the procedure's return value, or
        ''' 0 when an exception stops the call.
        ''' </summary>
        Private Function updateVoucherDetailLine(ByVal item As ASObject) As Long
            Dim key As Long
            Dim mediaPlanVoucherDetailKey As Long = u.OverrideBlank(item("MediaPlanVoucherDetailKey"), 0)
            Try
                d.RemoveParameters()
                d.AddParameter("@MediaPlanVoucherDetailKey", mediaPlanVoucherDetailKey)
                d.AddParameter("@MediaPlanVoucherKey", u.OverrideBlank(item("MediaPlanVoucherKey"), 0))
                d.AddParameter("@MediaPlanDetailKey", u.OverrideBlank(item("MediaPlanDetailKey"), 0))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)

                d.AddParameter("@SpotLinkID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(item("SpotLinkID"), "")))
                d.AddParameter("@LinkID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(item("LinkID"), "")))
                d.AddParameter("@Cost", u.OverrideBlank(item("Cost"), 0.0))
                d.AddParameter("@LastVoucher", u.OverrideBlank(item("LastVoucher"), 0))

                d.ExecNonQuery("sptMediaPlanVoucherDetailUpdate")

                key = d.ReturnValue
                If key < 0 Then
                    ' A negative result is recorded with the row's ChildGridKey and the
                    ' "mediaplanVoucherDetail" type, which is the type updateData looks for when
                    ' it regroups import errors.
                    Me.appendError("-1", "row", u.OverrideBlank(item("ChildGridKey"), ""), "mediaplanVoucherDetail")
                End If

            Catch ex As Exception
                ' The exception is caught here, so updateDM goes on to the next line, but the
                ' appended error still makes updateData roll back.
                Me.appendError(ex.Message, "row", u.OverrideBlank(item("ChildGridKey"), ""), "mediaplanVoucherDetail")
            End Try
            Return key
        End Function

        ''' <summary>
        ''' A return of -1 records error "-10" against the detail key. The raw return value goes
        ''' back to updateDM.
        ''' </summary>
        Private Function deleteVoucherDetailLine(ByVal item As ASObject) As Long
            Dim mediaPlanVoucherDetailKey As Long = u.OverrideBlank(item("MediaPlanVoucherDetailKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@MediaPlanVoucherDetailKey", mediaPlanVoucherDetailKey)
            d.ExecNonQuery("sptMediaPlanVoucherDetailDelete")

            Select Case d.ReturnValue
                Case -1
                    Me.appendError("-10", "row", mediaPlanVoucherDetailKey, "mediaplanVoucherDetail")
            End Select

            Return d.ReturnValue

        End Function
#End Region

    End Class
#End Region

End Namespace
