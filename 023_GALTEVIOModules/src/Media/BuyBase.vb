Namespace Media
    ''' <summary>
    ''' Base of the media worksheet's buys (PrintBuy, IntBuy, RadioBuy, TVBuy). A buy is a purchase order of
    ''' one kind (poKind) on the worksheet. The worksheet shows each buy as its order header joined with its
    ''' order line, carrying its premium (prem) and other charge (oc) lines; the lines of buys spread over
    ''' months are stored as bucket rows and shown summed (rollupFields). Saving goes through
    ''' Purchasing.PurchaseOrder, as the worksheet's own bucket saves do.
    ''' </summary>
    Public MustInherit Class BuyBase
        Protected companyKey As Long
        Protected userKey As Long
        Protected worksheet As Worksheet
        Protected d As New DAL
        Protected u As New Utilities
        ''' <summary>Set when flight dates moved: the unbilled rows of the noted line numbers are deleted before the new buckets are written.</summary>
        Protected deleteUnbilledLines As Boolean = False
        Private unbilledLineNumbers As New List(Of String)

        Public Sub New(ByVal companyKey As Long, ByVal userKey As Long, ByVal ws As Worksheet)
            Me.companyKey = companyKey
            Me.userKey = userKey
            Me.worksheet = ws
        End Sub

        ''' <summary>The buy for an order kind: 1 print (IO), 2 TV (BC), 4 interactive, 6 radio; Nothing for any other.</summary>
        Public Shared Function newInstance(ByVal poKind As Short, ByVal companyKey As Long, ByVal userKey As Long, ByVal ws As Worksheet) As BuyBase
            Select Case poKind
                Case 1 : Return New PrintBuy(companyKey, userKey, ws)
                Case 2 : Return New TVBuy(companyKey, userKey, ws)
                Case PurchaseOrderKind.IONumbers : Return New IntBuy(companyKey, userKey, ws)
                Case 6 : Return New RadioBuy(companyKey, userKey, ws)
            End Select
            Return Nothing
        End Function

        Public MustOverride ReadOnly Property rollupFields As String
        Public MustOverride ReadOnly Property tranType As String
        Public MustOverride ReadOnly Property poKind As Integer
        Public MustOverride Function getData(ByVal mediaWorksheetKey As Long) As Array
        Public MustOverride Function updateLine(ByVal item As ASObject, ByVal ws As ASObject) As POUpdateResponse

        ''' <summary>Writes each bucket row as sent and gives back the buy.</summary>
        Public Overridable Function saveBuckets(ByVal buckets As Array) As POUpdateResponse
            Dim response As New POUpdateResponse
            Dim r As New RemoteObjectRequest(companyKey, userKey)
            Dim pur As New Purchasing.PurchaseOrder
            Dim poKey As Long = 0
            For Each bucket As ASObject In buckets
                If poKey = 0 Then poKey = u.OverrideBlank(bucket("PurchaseOrderKey"), 0, "")
                r.clearParams()
                r.addParam("line", bucket)
                Dim result As ASObject = pur.updateLineOnlyFromMediaWorksheet(r)
                If u.responseErrorsExist(result) Then
                    response.hasErrors = True
                    response.errorMsg = u.getResponseErrorMessage(result)
                End If
            Next
            If poKey > 0 Then response.data = getPO(poKey, False, True)
            Return response
        End Function

        ''' <summary>Adds a worksheet line to the save as it is; buys that spread or adjust lines override it.</summary>
        Protected Overridable Sub customUpdateLine(ByVal dataItem As POUpdateRequest, ByVal item As ASObject, Optional ByVal lineType As String = "order")
            dataItem.addUpdatedLine(item, lineType)
        End Sub

        Protected Sub addDeleteUnbilledLineNumber(ByVal lineNumber As Long)
            If Not unbilledLineNumbers.Contains(lineNumber.ToString) Then unbilledLineNumbers.Add(lineNumber.ToString)
        End Sub

        ''' <summary>
        ''' Adds the buy's prem or oc lines to the save (each through customUpdateLine, on the buy's order);
        ''' with deleteRemoved, the lines loaded (origItems) that are no longer there are deleted, with all their bucket rows.
        ''' </summary>
        Protected Sub addSpecialLine(ByVal dataItem As POUpdateRequest, ByVal items As Object, ByVal origItems As Object, ByVal lineType As String, ByVal deleteRemoved As Boolean)
            Dim kept As New List(Of Long)
            If items IsNot Nothing Then
                For Each item As ASObject In items
                    kept.Add(u.OverrideBlank(item("PurchaseOrderDetailKey"), 0, ""))
                    item("PurchaseOrderKey") = dataItem.header("PurchaseOrderKey")
                    customUpdateLine(dataItem, item, lineType)
                Next
            End If
            If deleteRemoved AndAlso origItems IsNot Nothing Then
                For Each orig As ASObject In origItems
                    Dim key As Long = u.OverrideBlank(orig("PurchaseOrderDetailKey"), 0, "")
                    If key > 0 AndAlso Not kept.Contains(key) Then
                        For Each rowKey As Long In CType(If(orig("BucketKeys"), New Long() {key}), Array)
                            Dim row As New ASObject
                            row("PurchaseOrderDetailKey") = rowKey
                            dataItem.addDeletedLine(row)
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Saves the buy: its header, the lines added (no key yet) and changed, and the lines deleted, through
        ''' PurchaseOrder.updateData; gives back the order's key, the key map of new lines, its number, revision and rows.
        ''' </summary>
        Protected Function updatePO(ByVal dataItem As POUpdateRequest) As POUpdateResponse
            Dim response As New POUpdateResponse
            Dim header As ASObject = dataItem.header
            header("POKind") = poKind
            If dataItem.ws IsNot Nothing AndAlso u.OverrideBlank(header("MediaWorksheetKey"), 0, "") = 0 Then header("MediaWorksheetKey") = dataItem.ws("MediaWorksheetKey")
            Dim inserted As New ArrayList, updated As New ArrayList
            For Each line As ASObject In dataItem.updatedLines
                line("MediaWorksheetKey") = header("MediaWorksheetKey")
                If u.OverrideBlank(line("PurchaseOrderDetailKey"), 0, "") > 0 Then updated.Add(line) Else inserted.Add(line)
            Next
            Dim lines As New ASObject
            lines("insertedItems") = inserted.ToArray
            lines("updatedItems") = updated.ToArray
            lines("deletedItems") = dataItem.deletedLines.ToArray
            Dim r As New RemoteObjectRequest(companyKey, userKey)
            r.addParam("header", header)
            r.addParam("lines", lines)
            r.addParam("fromMediaWorksheet", True)
            r.addParam("deleteUnbilledLines", deleteUnbilledLines)
            r.addParam("deleteUnbilledLineNumbers", String.Join(",", unbilledLineNumbers))
            Dim result As ASObject = New Purchasing.PurchaseOrder().updateData(r)
            If u.responseErrorsExist(result) Then
                response.hasErrors = True
                response.errorMsg = u.getResponseErrorMessage(result)
            Else
                response.key = u.OverrideBlank(result("key"), 0, "")
                response.keyMap = result("keyMap")
                response.data = getPO(response.key, False, True)
                If response.data IsNot Nothing Then
                    response.revision = u.OverrideBlank(response.data("Revision"), 0, "")
                    response.newPONumber = u.OverrideBlank(response.data("PurchaseOrderNumber"))
                End If
            End If
            Return response
        End Function

        ''' <summary>The buys of this kind on the worksheet, each as getPO gives it.</summary>
        Protected Function getPOData(ByVal mediaWorksheetKey As Long, ByVal rollupBuckets As Boolean) As Array
            d.RemoveParameters(False)
            d.AddParameter("@MediaWorksheetKey", mediaWorksheetKey, 0, 0)
            d.AddParameter("@POKind", poKind, 0, 0)
            Dim buys As New ArrayList
            For Each row As ASObject In d.ExecuteArrayList(CommandType.Text, "SELECT PurchaseOrderKey FROM tPurchaseOrder (nolock) WHERE MediaWorksheetKey = @MediaWorksheetKey AND POKind = @POKind ORDER BY PurchaseOrderKey")
                Dim buy As ASObject = getPO(u.OverrideBlank(row("PurchaseOrderKey"), 0, ""), False, rollupBuckets)
                If buy IsNot Nothing Then buys.Add(buy)
            Next
            Return buys.ToArray
        End Function

        ''' <summary>
        ''' One buy as the worksheet row shows it: the order header with the fields of its order line, and its
        ''' prem and oc lines (also as origPrem/origOC, the lines loaded, which a save compares). With rollupBuckets
        ''' the bucket rows of each line are summed over rollupFields into one line (BucketKeys lists the rows).
        ''' The revision history is not read (includeRevs): nothing names the procedure that gives it.
        ''' </summary>
        Public Function getPO(ByVal purchaseOrderKey As Long, ByVal includeRevs As Boolean, Optional ByVal rollupBuckets As Boolean = False) As ASObject
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
            Dim header As ASObject = d.ExecuteASObject(CommandType.StoredProcedure, "sptPurchaseOrderGet")
            If header Is Nothing Then Return Nothing
            Dim groups As New Dictionary(Of String, ArrayList)
            For Each lineType As String In New String() {"order", "prem", "oc"}
                groups(lineType) = New ArrayList
            Next
            For Each line As ASObject In getPOD(purchaseOrderKey)
                Dim lineType As String = u.OverrideBlank(line("LineType"), "order").ToLower
                If Not groups.ContainsKey(lineType) Then groups(lineType) = New ArrayList
                Dim target As ASObject = Nothing
                If rollupBuckets Then
                    For Each existing As ASObject In groups(lineType)
                        If u.OverrideBlank(existing("LineNumber"), 0, "") = u.OverrideBlank(line("LineNumber"), 0, "") Then target = existing
                    Next
                End If
                If target Is Nothing Then
                    line("BucketKeys") = New ArrayList From {line("PurchaseOrderDetailKey")}
                    groups(lineType).Add(line)
                Else
                    CType(target("BucketKeys"), ArrayList).Add(line("PurchaseOrderDetailKey"))
                    For Each field As String In rollupFields.Split("|"c)
                        target(field) = u.OverrideBlank(target(field), 0.0, "", 2) + u.OverrideBlank(line(field), 0.0, "", 2)
                    Next
                End If
            Next
            For Each group As ArrayList In groups.Values
                For Each line As ASObject In group
                    line("BucketKeys") = CType(line("BucketKeys"), ArrayList).ToArray(GetType(Long))
                Next
            Next
            If groups("order").Count > 0 Then
                Dim orderLine As ASObject = groups("order")(0)
                For Each key As Object In orderLine.Keys
                    If Not header.ContainsKey(key) Then header(key) = orderLine(key)
                Next
            End If
            header("prem") = groups("prem").ToArray
            header("origPrem") = groups("prem").ToArray
            header("oc") = groups("oc").ToArray
            header("origOC") = groups("oc").ToArray
            Return header
        End Function

        ''' <summary>The order's detail rows (sptPurchaseOrderDetailGetList).</summary>
        Public Function getPOD(ByVal purchaseOrderKey As Long) As Array
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
            Return d.ExecuteArrayList(CommandType.StoredProcedure, "sptPurchaseOrderDetailGetList").ToArray
        End Function

        ''' <summary>Deletes the buy (its order) through PurchaseOrder.deleteData.</summary>
        Public Function deleteLine(ByVal item As ASObject) As POUpdateResponse
            Dim r As New RemoteObjectRequest(companyKey, userKey)
            r.addParam("PurchaseOrderKey", u.OverrideBlank(item("PurchaseOrderKey"), 0, ""))
            Return toResponse(New Purchasing.PurchaseOrder().deleteData(r))
        End Function

        Public Function approve(ByVal purchaseOrderKey As Long) As POUpdateResponse
            Return toResponse(New Purchasing.PurchaseOrder().approve(headerRequest(getPO(purchaseOrderKey, False))))
        End Function

        Public Function unapprove(ByVal item As ASObject) As POUpdateResponse
            Return toResponse(New Purchasing.PurchaseOrder().unapprove(headerRequest(item)))
        End Function

        Public Function prebill(ByVal header As ASObject) As ASObject
            Return New Purchasing.PurchaseOrder().prebill(headerRequest(header))
        End Function

        ''' <summary>Marks the buy cancelled (tPurchaseOrder.Cancelled, which the buys colour) and notes it in the buy's history.</summary>
        Public Sub cancelBuy(ByVal item As ASObject)
            Dim poKey As Long = u.OverrideBlank(item("PurchaseOrderKey"), 0, "")
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", poKey, 0, 0)
            d.ExecNonQuery(CommandType.Text, "UPDATE tPurchaseOrder SET Cancelled = 1 WHERE PurchaseOrderKey = @PurchaseOrderKey", True)
            logBuyChange(companyKey, userKey, poKey, "Cancelled")
        End Sub

        ''' <summary>Closes the premium lines with the given keys (PurchaseOrder.closeLine).</summary>
        Public Sub cancelPremiums(ByVal keys As Array)
            Dim r As New RemoteObjectRequest(companyKey, userKey)
            For Each key As Object In keys
                r.clearParams()
                r.addParam("PurchaseOrderDetailKey", u.OverrideBlank(key, 0, ""))
                Call New Purchasing.PurchaseOrder().closeLine(r)
            Next
        End Sub

        Public Shared Sub logBuyPrinted(ByVal companyKey As Long, ByVal userKey As Long, ByVal purchaseOrderKey As Long)
            logBuyChange(companyKey, userKey, purchaseOrderKey, "Printed")
        End Sub

        Public Shared Sub logBuyEmailed(ByVal companyKey As Long, ByVal userKey As Long, ByVal purchaseOrderKey As Long)
            logBuyChange(companyKey, userKey, purchaseOrderKey, "Emailed")
        End Sub

        ''' <summary>Notes a change of the buy in the media buy history, as PurchaseOrder notes order changes.</summary>
        Private Shared Sub logBuyChange(ByVal companyKey As Long, ByVal userKey As Long, ByVal purchaseOrderKey As Long, ByVal action As String)
            If purchaseOrderKey <= 0 Then Return
            Dim db As New DAL
            db.RemoveParameters()
            db.AddParameter("@Entity", "tPurchaseOrder")
            db.AddParameter("@EntityKey", purchaseOrderKey)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Action", action)
            db.AddParameter("@Comments", action)
            db.AddParameter("@UserKey", userKey)
            db.ExecNonQuery("sptMediaBuyRevisionHistoryInsert")
        End Sub

        Private Function headerRequest(ByVal header As ASObject) As RemoteObjectRequest
            Dim r As New RemoteObjectRequest(companyKey, userKey)
            r.addParam("header", header)
            Return r
        End Function

        Private Function toResponse(ByVal result As ASObject) As POUpdateResponse
            Dim response As New POUpdateResponse
            If u.responseErrorsExist(result) Then
                response.hasErrors = True
                response.errorMsg = u.getResponseErrorMessage(result)
            End If
            Return response
        End Function

    End Class
End Namespace
