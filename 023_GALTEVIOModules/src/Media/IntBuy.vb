' Spreads each purchase order line of transaction type INT over date buckets and saves the buckets
' through the BuyBase update flow. getData loads the worksheet's PO lines, records their original
' flight dates and sets a status colour. updateLine builds one POUpdateRequest: customUpdateLine
' chooses calcBuckets or calcUnbilledBuckets to fill dataItem.bucketItems, then turns each bucket
' into a detail line with a stored key or a temporary negative key from counter. saveBuckets
' writes user-edited bucket amounts straight onto existing detail rows. counter and
' deleteUnbilledLines carry state between these calls within one request, and each query resets
' the shared d parameters first.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Purchasing
Imports GALTEVIO.Modules.Photos

Namespace Media
    ''' <summary>
    ''' Supplies the INT-specific bucket logic behind the BuyBase overrides below.
    ''' </summary>
    Public Class IntBuy
        Inherits GALTEVIO.Modules.Media.BuyBase

        ''' <summary>
        ''' Passes company, user and worksheet straight to BuyBase; nothing INT-specific is set up
        ''' here.
        ''' </summary>
        Sub New(ByVal companyKey As Long, ByVal userKey As Long, ByVal ws As Worksheet)
            MyBase.New(companyKey, userKey, ws)
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Pipe-separated field names reported to BuyBase as the roll-up fields for this buy type.
        ''' </summary>
        Public Overrides ReadOnly Property rollupFields As String
            Get
                Return "Quantity|GrossAmount|TotalCost|BillableCost|SalesTax1Amount|SalesTax2Amount"
            End Get
        End Property

        ''' <summary>
        ''' Transaction type code for this buy kind.
        ''' </summary>
        Public Overrides ReadOnly Property tranType As String
            Get
                Return "INT"
            End Get
        End Property

        ''' <summary>
        ''' Purchase order kind used for this buy type.
        ''' </summary>
        Public Overrides ReadOnly Property poKind As Integer
            Get
                Return PurchaseOrderKind.IONumbers
            End Get
        End Property

#End Region

#Region "Functions"

#Region "Public Functions"

        ''' <summary>
        ''' Loads the worksheet's PO lines and, for each one, copies the flight dates into
        ''' OrigStartDate and OrigEndDate and sets StatusColor. Cancelled and unreleased lines are
        ''' red. Released lines are yellow once printed or emailed, purple when only revised, and
        ''' red otherwise. A status other than unreleased or released gets no StatusColor.
        ''' </summary>
        Public Overrides Function getData(ByVal mediaWorksheetKey As Long) As Array
            Dim poData As Array = getPOData(mediaWorksheetKey, True)
            Dim item As ASObject
            Dim status As Short
            For Each item In poData
                ' The copy has to be taken here, on load: dateChanged compares it with the flight
                ' dates later, and a line without it is treated as having new dates.
                item("OrigStartDate") = item("FlightStartDate")
                item("OrigEndDate") = item("FlightEndDate")
                ' Cancelled goes through OverrideBlank with a default of 0, and Status with a
                ' default of unreleased.
                If u.OverrideBlank(item("Cancelled"), 0, "") = 0 Then
                    status = u.OverrideBlank(item("Status"), POStatus.unreleased, "")
                    Select Case status
                        Case POStatus.unreleased
                            item("StatusColor") = RecordStatusColor.Red
                        Case POStatus.released
                            ' Printed and Emailed are added together, so either one being nonzero
                            ' is enough; for example, Printed 0 and Emailed 1 sum to 1, which
                            ' gives yellow.
                            If u.OverrideBlank(item("Printed"), 0, "") + u.OverrideBlank(item("Emailed"), 0, "") > 0 Then
                                item("StatusColor") = RecordStatusColor.Yellow
                            Else
                                ' Revision is checked only when the order has been neither printed
                                ' nor emailed.
                                If u.OverrideBlank(item("Revision"), 0, "") > 0 Then
                                    item("StatusColor") = RecordStatusColor.Purple
                                Else
                                    item("StatusColor") = RecordStatusColor.Red
                                End If

                            End If
                    End Select
                Else
                    item("StatusColor") = RecordStatusColor.Red
                End If
            Next
            Return poData

        End Function

        ''' <summary>
        ''' Writes edited amounts for individual buckets back onto their stored tPurchaseOrderDetail
        ''' rows, with one updateLineOnlyFromMediaWorksheet call per bucket, then returns the
        ''' refreshed PO. A bucket whose key finds no row is skipped.
        ''' </summary>
        Public Overrides Function saveBuckets(ByVal buckets As Array) As POUpdateResponse
            ' Holds the PO key of the first bucket found; only that PO is reloaded at the end.
            Dim pok As Long = 0
            Dim dataItem As ASObject
            Dim response As New POUpdateResponse
            ' One request object serves every bucket; clearParams before each call keeps the
            ' previous bucket's parameters out.
            Dim r As New RemoteObjectRequest(companyKey, userKey)
            Dim pur As New Purchasing.PurchaseOrder
            Dim newItem As ASObject
            For Each dataItem In buckets
                'get bucket record from DB
                Dim podk As Long = u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0, "")
                ' The shared parameter list is cleared before each query so earlier parameters
                ' don't carry over.
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderDetailKey", podk, 0, 0)
                ' Starting from the stored row keeps every column not overwritten below at its
                ' database value; only the eleven amount fields come from the worksheet.
                Dim bucket As ASObject = d.ExecuteASObject(CommandType.Text, "SELECT * FROM tPurchaseOrderDetail (nolock) WHERE PurchaseOrderDetailKey = @PurchaseOrderDetailKey", "")
                If bucket IsNot Nothing Then
                    If pok = 0 Then
                        pok = u.OverrideBlank(bucket("PurchaseOrderKey"), 0, "")
                    End If
                    ' A blank worksheet value is replaced by the 0.0 default rather than by the
                    ' stored value.
                    bucket("Quantity") = u.OverrideBlank(dataItem("Quantity"), 0.0, "", 2)
                    bucket("UnitCost") = u.OverrideBlank(dataItem("UnitCost"), 0.0, "", 2)
                    bucket("TotalCost") = u.OverrideBlank(dataItem("TotalCost"), 0.0, "", 2)
                    bucket("Markup") = u.OverrideBlank(dataItem("Markup"), 0.0, "", 2)
                    bucket("UnitRate") = u.OverrideBlank(dataItem("UnitRate"), 0.0, "", 2)
                    bucket("BillableCost") = u.OverrideBlank(dataItem("BillableCost"), 0.0, "", 2)
                    bucket("Commission") = u.OverrideBlank(dataItem("Commission"), 0.0, "", 2)
                    bucket("GrossAmount") = u.OverrideBlank(dataItem("GrossAmount"), 0.0, "", 2)
                    bucket("SalesTaxAmount") = u.OverrideBlank(dataItem("SalesTaxAmount"), 0.0, "", 2)
                    bucket("SalesTax1Amount") = u.OverrideBlank(dataItem("SalesTax1Amount"), 0.0, "", 2)
                    bucket("SalesTax2Amount") = u.OverrideBlank(dataItem("SalesTax2Amount"), 0.0, "", 2)
                    r.clearParams()
                    r.addParam("line", bucket)
                    r.addParam("bucketOnly", True)
                    newItem = pur.updateLineOnlyFromMediaWorksheet(r)
                    With response
                        ' An error doesn't stop the loop: hasErrors stays True once set, and
                        ' errorMsg holds the message from the last failing bucket.
                        If u.responseErrorsExist(newItem) Then
                            .hasErrors = True
                            .errorMsg = u.getResponseErrorMessage(newItem)
                        End If
                    End With

                End If

            Next

            ' If no bucket was found, pok stays 0 and response.data is left unset.
            If pok > 0 Then
                response.data = getPO(pok, False, True)
            End If

            Return response
        End Function

        ''' <summary>
        ''' Rebuilds the detail lines for one worksheet line and its prem and oc parts in a single
        ''' POUpdateRequest, then saves them with updatePO.
        ''' </summary>
        Public Overrides Function updateLine(ByVal item As ASObject, ByVal ws As ASObject) As POUpdateResponse
            ' Resetting counter makes the temporary keys for new detail rows start at -1 for each
            ' request; customUpdateLine decrements it per bucket, so order, prem and oc rows get
            ' distinct keys such as -1, -2, -3.
            counter = -1
            'media type custom line update
            Dim dataItem As New POUpdateRequest(ws)
            With dataItem
                ' header must be set first, because calcBuckets copies the flight dates and
                ' PurchaseOrderKey from it for any line type other than order.
                .header = item
                ' The order line is bucketed before the prem and oc lines, which addSpecialLine
                ' receives as current and original values from the same worksheet item.
                customUpdateLine(dataItem, item, "order")
                addSpecialLine(dataItem, item("prem"), item("origPrem"), "prem", True)
                addSpecialLine(dataItem, item("oc"), item("origOC"), "oc", True)
            End With
            Return updatePO(dataItem)
        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Sets custom fields and rolls up buckets from worksheet line items. Each media buy type has its own unique implementation of this abstract function (BuyBase method).
        ''' </summary>
        ''' <param name="dataItem"></param>
        ''' <param name="item">ASObject line item</param>
        Protected Overrides Sub customUpdateLine(ByVal dataItem As POUpdateRequest, ByVal item As ASObject, Optional ByVal lineType As String = "order")
            ' A Billed value of 1 sends the line to calcUnbilledBuckets, which keeps invoiced
            ' buckets' amounts; any other value, including a blank defaulted to 0, goes to
            ' calcBuckets. Both leave their results in dataItem.bucketItems.
            If u.OverrideBlank(item("Billed"), 0, "") = 1 Then
                calcUnbilledBuckets(dataItem, item, lineType)
            Else
                calcBuckets(dataItem, item, lineType)
            End If
            Dim bucketItem As Object
            Dim bucketData As ASObject

            ' Each bucket becomes a full detail line: the line item's fields are merged in first,
            ' then the bucket's dates and amounts override them.
            For Each bucketItem In dataItem.bucketItems
                bucketData = New ASObject
                u.mergeASObjects(item, bucketData)
                ' Once calcBuckets has found changed dates, every bucket gets a fresh negative
                ' key, so it is sent as a new row and doesn't update an existing one.
                If deleteUnbilledLines Then
                    bucketData("PurchaseOrderDetailKey") = counter
                Else
                    ' A bucket without a stored key, such as a newly generated month, also falls
                    ' back to the counter.
                    bucketData("PurchaseOrderDetailKey") = u.OverrideBlank(bucketItem("PurchaseOrderDetailKey"), counter, "")
                End If

                ' Order lines always get LineNumber 1; prem and oc lines keep whatever LineNumber
                ' the merged item carried.
                If lineType = "order" Then
                    bucketData("LineNumber") = 1
                End If
                bucketData("Quantity") = bucketItem("Quantity")
                ' The bucket's start date fills both DetailOrderDate and UserDate1, and its end
                ' date fills UserDate2.
                bucketData("DetailOrderDate") = bucketItem("StartDate")
                bucketData("UserDate1") = bucketItem("StartDate")
                bucketData("UserDate2") = bucketItem("EndDate")
                bucketData("GrossAmount") = bucketItem("GrossAmount")
                bucketData("TotalCost") = bucketItem("TotalCost")
                bucketData("UnitRate") = bucketItem("UnitRate")
                bucketData("UnitCost") = bucketItem("UnitCost")
                bucketData("Commission") = bucketItem("Commission")
                bucketData("SalesTax1Amount") = bucketItem("SalesTax1Amount")
                bucketData("SalesTax2Amount") = bucketItem("SalesTax2Amount")

                dataItem.addUpdatedLine(bucketData, lineType)

                ' The counter is decremented after every bucket, even one that kept a stored key,
                ' so keys taken from it never repeat within one request.
                counter -= 1
            Next
            ' Clearing here stops this line's buckets from being added again when the next line
            ' type is processed.
            dataItem.clearBucketItems()
        End Sub

        ''' <summary>
        ''' Treats a missing or non-date original value as a change, so a line that never came
        ''' through getData is bucketed from scratch; otherwise the original dates are compared with
        ''' the current flight dates.
        ''' </summary>
        Private Function dateChanged(ByVal item As ASObject) As Boolean
            If IsDate(item("OrigStartDate")) = False Then Return True
            If IsDate(item("OrigEndDate")) = False Then Return True
            If item("OrigStartDate") <> item("FlightStartDate") Then Return True
            If item("OrigEndDate") <> item("FlightEndDate") Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Spreads a line's totals over its buckets in proportion to each bucket's day count. The
        ''' buckets are the stored ones when the dates are unchanged, or new month slices of the
        ''' flight when they changed. The last bucket takes the remainder, so the bucket sums match
        ''' the line totals.
        ''' </summary>
        Private Sub calcBuckets(ByVal dataItem As POUpdateRequest, ByVal item As ASObject, Optional ByVal lineType As String = "order")

            ' prem and oc lines take the order header's flight dates, original dates and PO key,
            ' so they are bucketed over the same period.
            If lineType <> "order" Then
                item("FlightStartDate") = dataItem.header("FlightStartDate")
                item("FlightEndDate") = dataItem.header("FlightEndDate")
                item("OrigStartDate") = dataItem.header("OrigStartDate")
                item("OrigEndDate") = dataItem.header("OrigEndDate")
                item("PurchaseOrderKey") = u.OverrideBlank(dataItem.header("PurchaseOrderKey"), 0, "")
            End If

            Dim flightStartDate As DateTime = item("FlightStartDate")
            Dim flightEndDate As DateTime = item("FlightEndDate")

            ' Counts the days from start to end without the end day; for example, Jan 15 to Mar 10
            ' in a non-leap year gives 54.
            Dim daysDiff As Integer = DateDiff(DateInterval.Day, flightStartDate, flightEndDate)

            Dim buckets As Array
            ' With unchanged dates, the stored buckets and their keys are reused, so the amounts
            ' are spread again without moving any bucket dates.
            If dateChanged(item) = False Then
                'get existing buckets
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(item("PurchaseOrderKey"), 0, ""), 0, 0)
                d.AddParameter("@LineType", lineType, 0, 0)
                d.AddParameter("@LineNumber", u.DBValue(u.OverrideBlank(item("LineNumber"), 0, "")), 0, 0)
                buckets = d.ExecuteArrayList(CommandType.StoredProcedure, "sptPurchaseOrderDetailGetByLineType").ToArray
                ' For prem and oc, an empty result becomes Nothing so that new month buckets are
                ' generated; for an order line, an empty array gives monthsLength -1 and a single
                ' bucket.
                If lineType <> "order" Then
                    If buckets.Length = 0 Then
                        buckets = Nothing
                    End If
                End If
            Else
                ' Changed dates mark the unbilled detail rows of this line number for deletion,
                ' and customUpdateLine then gives every new bucket a fresh key.
                deleteUnbilledLines = True
                addDeleteUnbilledLineNumber(u.OverrideBlank(item("LineNumber"), 0, ""))
            End If

            Dim monthsLength As Integer
            If Not buckets Is Nothing Then
                ' With stored buckets this is the last index; without them it is the number of
                ' month boundaries crossed, so Jan 15 to Mar 10 gives 2 and three buckets (indices
                ' 0 to 2).
                monthsLength = buckets.Length - 1
            Else
                monthsLength = DateDiff(DateInterval.Month, flightStartDate, flightEndDate)
            End If

            Dim quantity As Double = u.OverrideBlank(item("Quantity"), 0.0, "", 2)
            Dim grossAmount As Double = u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)
            Dim totalCost As Double = u.OverrideBlank(item("TotalCost"), 0.0, "", 2)
            Dim salesTax1 As Double = u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2)
            Dim salesTax2 As Double = u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)

            If monthsLength < 1 Then
                ' Produces one bucket holding the full quantity, gross and total cost; this path
                ' sets no taxes, commission or unit rates.
                dataItem.addBucketItems(createBucketItem(flightStartDate, flightEndDate, quantity, grossAmount, totalCost))
            Else
                '*******************************************************************************************
                'This piece right here will fix very small peice of code instead of recalculating all of it.
                Dim addBucket As Boolean = False

                If buckets IsNot Nothing Then
                    If buckets.Length = 1 Then
                        dataItem.addBucketItems(createBucketItem(buckets(0), quantity, grossAmount, totalCost))
                        addBucket = True
                    End If
                End If
                ' --------------------------------------------------
                'checks if addbucket is = to False before it runs the code.
                If addBucket = False Then
                    ' Running sums of the amounts already assigned; the last bucket gets each
                    ' total minus these.
                    Dim lastMonth As Boolean
                    Dim qtyRounded As Double = 0.0
                    Dim grossRounded As Double = 0.0
                    Dim totalCostRounded As Double = 0.0
                    Dim salesTaxRounded As Double = 0.0
                    Dim salesTax2Rounded As Double = 0.0
                    Dim bucketItem As ASObject
                    ' Generated buckets run from the flight start to the end of that month, then
                    ' whole months, and the last one runs from the start of its month to the
                    ' flight end.
                    For i As Integer = 0 To monthsLength
                        If buckets Is Nothing Then
                            If i = 0 Then
                                'create first month
                                If monthsLength > 0 Then bucketItem = createBucketItem(flightStartDate, DFA.LastDayOfTheMonth(flightStartDate))
                            Else
                                If i = monthsLength Then
                                    lastMonth = True
                                    'last month
                                    Dim nextMonth As Date = DFA.FirstDayOfNextMonth(flightStartDate, i)
                                    bucketItem = createBucketItem(nextMonth, flightEndDate)
                                Else
                                    Dim nextMonth As Date = DFA.FirstDayOfNextMonth(flightStartDate, i)
                                    bucketItem = createBucketItem(nextMonth, DFA.LastDayOfTheMonth(nextMonth))
                                End If
                            End If
                        Else
                            bucketItem = buckets(i)
                            If i = monthsLength Then
                                lastMonth = True
                            End If
                        End If

                        Dim dayLength As Integer = 0.0
                        Dim percentOfMonth As Double
                        ' Counts both end days, so Jan 15 to Jan 31 is 17 days.
                        dayLength = DateDiff(DateInterval.Day, bucketItem("StartDate"), bucketItem("EndDate")) + 1
                        ' Example: a flight from Jan 15 to Mar 10 (daysDiff 54) with gross 1000.
                        ' Jan 15–31 gets 17/54, rounded with u.Round to 2 places, which is 314.81.
                        ' Feb 1–28 gets 28/54, which is 518.52. The March bucket receives 1000 -
                        ' 314.81 - 518.52 = 166.67.
                        percentOfMonth = dayLength / daysDiff
                        If lastMonth Then
                            ' The last bucket absorbs every rounding difference, so the buckets
                            ' add up to exactly the line totals.
                            bucketItem("Quantity") = quantity - qtyRounded
                            bucketItem("GrossAmount") = grossAmount - grossRounded
                            bucketItem("TotalCost") = totalCost - totalCostRounded
                            bucketItem("SalesTax1Amount") = salesTax1 - salesTaxRounded
                            bucketItem("SalesTax2Amount") = salesTax2 - salesTax2Rounded
                        Else
                            ' Each bucket before the last is computed from the line item's own
                            ' total, not from what remains.
                            bucketItem("Quantity") = u.Round(u.OverrideBlank(item("Quantity"), 0.0, "", 2) * percentOfMonth, 2)
                            bucketItem("GrossAmount") = u.Round(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2) * percentOfMonth, 2)
                            bucketItem("TotalCost") = u.Round(u.OverrideBlank(item("TotalCost"), 0.0, "", 2) * percentOfMonth, 2)
                            bucketItem("SalesTax1Amount") = u.Round(u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2) * percentOfMonth, 2)
                            bucketItem("SalesTax2Amount") = u.Round(u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2) * percentOfMonth, 2)
                        End If

                        qtyRounded += bucketItem("Quantity")
                        grossRounded += bucketItem("GrossAmount")
                        totalCostRounded += bucketItem("TotalCost")
                        salesTaxRounded += bucketItem("SalesTax1Amount")
                        salesTax2Rounded += bucketItem("SalesTax2Amount")
                        ' Commission is the line's percentage, copied unchanged to each bucket
                        ' rather than split.
                        Dim commPct As Double = u.OverrideBlank(item("Commission"), 0.0, "", 2)
                        bucketItem("Commission") = commPct


                        Dim qty As Double = u.OverrideBlank(bucketItem("Quantity"), 0.0, "", 2)
                        Dim unitRate As Double
                        ' UnitRate is written only for a nonzero quantity, which avoids dividing
                        ' by zero.
                        If qty <> 0 Then
                            Dim gross As Double = u.OverrideBlank(bucketItem("GrossAmount"), 0.0, "", 2)
                            unitRate = gross / qty
                            bucketItem("UnitRate") = unitRate
                        End If

                        ' UnitCost is the rate net of the commission percentage; for example, a
                        ' rate of 31.481 with 15 gives 26.75885.
                        bucketItem("UnitCost") = unitRate * (1.0 - commPct / 100)
                        dataItem.addBucketItems(bucketItem)

                    Next

                End If
            End If

        End Sub
        Private Sub calcUnbilledBuckets(ByVal dataItem As POUpdateRequest, ByVal item As ASObject, Optional ByVal lineType As String = "order")
            Dim quantity As Double = u.OverrideBlank(item("Quantity"), 0.0, "", 2)
            Dim grossAmount As Double = u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)
            Dim totalCost As Double = u.OverrideBlank(item("TotalCost"), 0.0, "", 2)
            Dim salesTax1 As Double = u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2)
            Dim salesTax2 As Double = u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(item("PurchaseOrderKey"), 0, ""), 0, 0)
            d.AddParameter("@LineType", lineType, 0, 0)
            Dim buckets As Array = d.ExecuteArrayList(CommandType.StoredProcedure, "sptPurchaseOrderDetailGetByLineType").ToArray
            Dim qtyRollup As Double = 0
            Dim grossAmountRollup As Double = 0
            Dim totalCostRollup As Double = 0
            Dim salesTax1Rollup As Double = 0
            Dim salesTax2Rollup As Double = 0
            ' Here daysDiff is the sum of each unbilled bucket's start-to-end difference without
            ' its end day; for example, Feb 1–28 and Mar 1–31 give 27 + 30 = 57.
            Dim daysDiff As Integer = 0
            'loop thru the buckets.  any billed lines should have quantity total added to the bucket rollupas well as the days diff
            Dim bItem As ASObject
            Dim bucketList As New ArrayList
            For i As Integer = 0 To buckets.Length - 1
                bItem = buckets(i)
                ' InvoiceLineKey goes through OverrideBlank with a default of 0, and 0 counts as
                ' unbilled.
                If u.OverrideBlank(bItem("InvoiceLineKey"), 0, "") = 0 Then
                    bucketList.Add(bItem)
                    daysDiff += DateDiff(DateInterval.Day, bItem("StartDate"), bItem("EndDate"))
                Else
                    qtyRollup += u.OverrideBlank(bItem("Quantity"), 0.0, "", 2)
                    grossAmountRollup += u.OverrideBlank(bItem("GrossAmount"), 0.0, "", 2)
                    totalCostRollup += u.OverrideBlank(bItem("TotalCost"), 0.0, "", 2)
                    salesTax1Rollup += u.OverrideBlank(bItem("SalesTax1Amount"), 0.0, "", 2)
                    salesTax2Rollup += u.OverrideBlank(bItem("SalesTax2Amount"), 0.0, "", 2)
                End If

            Next
            ' When every bucket is invoiced, the last stored bucket receives the full line totals;
            ' at least one stored bucket is needed here, because Length - 1 would otherwise be -1.
            If bucketList.Count = 0 Then
                Dim lastBucket As ASObject = buckets(buckets.Length - 1)
                lastBucket("Quantity") = quantity
                lastBucket("GrossAmount") = grossAmount
                lastBucket("TotalCost") = totalCost
                lastBucket("SalesTax1Amount") = salesTax1
                lastBucket("SalesTax2Amount") = salesTax2

                Dim commPct As Double = u.OverrideBlank(item("Commission"), 0.0, "", 2)
                lastBucket("Commission") = commPct


                Dim qty As Double = u.OverrideBlank(lastBucket("Quantity"), 0.0, "", 2)
                Dim unitRate As Double
                If qty <> 0 Then
                    Dim gross As Double = u.OverrideBlank(lastBucket("GrossAmount"), 0.0, "", 2)
                    unitRate = gross / qty
                    lastBucket("UnitRate") = unitRate
                End If

                lastBucket("UnitCost") = unitRate * (1.0 - commPct / 100)
                dataItem.addBucketItems(lastBucket)
            Else
                ' Leaves only the amounts not yet invoiced; for example, a line gross of 1000 with
                ' invoiced buckets holding 400 leaves 600 to spread.
                quantity -= qtyRollup
                grossAmount -= grossAmountRollup
                totalCost -= totalCostRollup
                salesTax1 -= salesTax1Rollup
                salesTax2 -= salesTax2Rollup
                Dim lastBucket As Boolean = False
                Dim qtyRounded As Double = 0.0
                Dim grossRounded As Double = 0.0
                Dim totalCostRounded As Double = 0.0
                Dim salesTaxRounded As Double = 0.0
                Dim salesTax2Rounded As Double = 0.0
                For i As Integer = 0 To bucketList.Count - 1
                    bItem = bucketList(i)
                    If i = bucketList.Count - 1 Then
                        lastBucket = True
                    End If

                    Dim dayLength As Integer = 0.0
                    Dim percentOfMonth As Double
                    dayLength = DateDiff(DateInterval.Day, bItem("StartDate"), bItem("EndDate")) + 1
                    ' Example: 600 spread over Feb 1–28 and Mar 1–31 with daysDiff 57 gives
                    ' February 28/57 of 600 = 294.74, and March the remainder of 305.26.
                    percentOfMonth = dayLength / daysDiff
                    If lastBucket Then
                        bItem("Quantity") = quantity - qtyRounded
                        bItem("GrossAmount") = grossAmount - grossRounded
                        bItem("TotalCost") = totalCost - totalCostRounded
                        bItem("SalesTax1Amount") = salesTax1 - salesTaxRounded
                        bItem("SalesTax2Amount") = salesTax2 - salesTax2Rounded
                    Else
                        ' Shares here scale the remaining amounts after invoiced buckets, not the
                        ' line item's values as in calcBuckets.
                        bItem("Quantity") = u.Round(quantity * percentOfMonth, 2)
                        bItem("GrossAmount") = u.Round(grossAmount * percentOfMonth, 2)
                        bItem("TotalCost") = u.Round(totalCost * percentOfMonth, 2)
                        bItem("SalesTax1Amount") = u.Round(salesTax1 * percentOfMonth, 2)
                        bItem("SalesTax2Amount") = u.Round(salesTax2 * percentOfMonth, 2)
                    End If

                    qtyRounded += bItem("Quantity")
                    grossRounded += bItem("GrossAmount")
                    totalCostRounded += bItem("TotalCost")
                    salesTaxRounded += bItem("SalesTax1Amount")
                    salesTax2Rounded += bItem("SalesTax2Amount")
                    Dim commPct As Double = u.OverrideBlank(item("Commission"), 0.0, "", 2)
                    bItem("Commission") = commPct


                    Dim qty As Double = u.OverrideBlank(bItem("Quantity"), 0.0, "", 2)
                    Dim unitRate As Double
                    If qty <> 0 Then
                        Dim gross As Double = u.OverrideBlank(bItem("GrossAmount"), 0.0, "", 2)
                        unitRate = gross / qty
                        bItem("UnitRate") = unitRate
                    End If

                    bItem("UnitCost") = unitRate * (1.0 - commPct / 100)
                    dataItem.addBucketItems(bItem)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Creates a line item for purchase order bucket detail
        ''' </summary>
        ''' <param name="startDate">Bucket Start Date</param>
        ''' <param name="endDate">Bucket Ending Date</param>
        ''' <param name="quantity">Qty Units</param>
        ''' <param name="grossAmount">Gross Total</param>
        ''' <param name="totalCost">Total Cost</param>
        ''' <returns>Returns a bucket object for update</returns>
        Private Function createBucketItem(startDate As DateTime, endDate As DateTime, quantity As Double, grossAmount As Double, totalCost As Double) As ASObject
            ' Builds a new bucket carrying only its dates and three totals; calcBuckets uses it
            ' for the single-bucket case.
            Dim bucketItem As New ASObject
            bucketItem("StartDate") = startDate
            bucketItem("EndDate") = endDate
            bucketItem("Quantity") = quantity
            bucketItem("GrossAmount") = grossAmount
            bucketItem("TotalCost") = totalCost

            Return bucketItem
        End Function
        Private Function createBucketItem(startDate As DateTime, endDate As DateTime) As ASObject
            ' Builds a new bucket with dates only; the calcBuckets loop fills in its amounts,
            ' commission and rates.
            Dim bucketItem As New ASObject
            bucketItem("StartDate") = startDate
            bucketItem("EndDate") = endDate


            Return bucketItem
        End Function
        Private Function createBucketItem(ByVal existingBucket As ASObject, ByVal quantity As Double, ByVal grossAmount As Double, ByVal totalCost As Double) As ASObject
            ' Writes the three totals onto the given stored bucket in place, keeping its key and
            ' dates.
            existingBucket("Quantity") = quantity
            existingBucket("GrossAmount") = grossAmount
            existingBucket("TotalCost") = totalCost
        End Function
        ''' <summary>
        ''' Source of temporary negative PurchaseOrderDetailKey values for new detail rows;
        ''' updateLine resets it and customUpdateLine decrements it.
        ''' </summary>
        Dim counter As Integer = -1

#End Region

#End Region

    End Class
End Namespace
