Imports GALTEVIO.Framework


Namespace Reports.StandardReports
Public Class MediaInsertionOrder
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private dal As GALTEVIO.Framework.DAL = d
#Region " Methods "

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        Dim bForceAspxParametersForDebugging As Boolean = Helper.OverrideBlank(request("aspxCaller"), False)
        Dim bEmailV2 As Boolean = Helper.OverrideBlank(request("EmailV2"), False)
        If Not initReport(request, bForceAspxParametersForDebugging, bEmailV2) Then Return response
        reportName = "InsertionOrder"

        rpt = New GrapeCity.ActiveReports.SectionReport

        Dim bPrintAll As Boolean = False
        Dim bGroupByPub As Boolean = True
        Dim msGLCompanyLogo As String = String.Empty
        Dim dv As DataView
        Dim dvRollup As DataView
        Dim dvPremiums As DataView
        Dim dvPremChanges As DataView
        Dim msForeignCurrencyID As String
        Dim restrictUserKey As Long = Helper.OverrideBlank(parms("NotificationUserKey"), 0)
        Dim msForeignCurrencyIDOrderLevel As String = ""
        Dim iOneBuyPerOrder As Integer
        Dim poFooterBelowSignature As Boolean
        Dim p As Object
        Dim sShowCurrencySymbols As Boolean
        Dim sStringSingular1 As String = ""
        Dim sStringSingular2 As String = ""
        Dim sStringSingularClient As String = ""
        Dim miIOHideApprovedBy As Integer
        Dim miIOHideAcceptedBy As Integer
        Dim miIOHideSpaceClose As Integer
        Dim miIOHideMaterialsDue As Integer
        Dim miIOShowVendorInvoices As Integer
        Dim mbHasAppliedVoucher As Boolean
        Dim drPreference As DataRow = GetPreferenceRow(companyKey)
        If Not IsNothing(drPreference) Then
            miIOHideApprovedBy = Helper.OverrideNull(drPreference("IOHideApprovedBy"), 0)
            miIOHideAcceptedBy = Helper.OverrideNull(drPreference("IOHideAcceptedBy"), 0)
            miIOHideSpaceClose = Helper.OverrideNull(drPreference("IOHideSpaceClose"), 0)
            miIOHideMaterialsDue = Helper.OverrideNull(drPreference("IOHideMaterialsDue"), 0)
            miIOShowVendorInvoices = Helper.OverrideNull(drPreference("IOShowVendorInvoices"), 0)
        End If

        dal.RemoveParameters()
        dal.AddParameter("@CompanyKey", companyKey)
        dal.AddParameter("@StringID", "MediaPrint1")
        Dim drString As DataRow
        drString = dal.ExecuteDataRow(CommandType.StoredProcedure, "sptStringCompanyGetByStringID")
        If dal.Populated Then sStringSingular1 = Helper.OverrideNull(drString("StringSingular"), "")

        dal.RemoveParameters()
        dal.AddParameter("@CompanyKey", companyKey)
        dal.AddParameter("@StringID", "MediaPrint2")
        drString = dal.ExecuteDataRow(CommandType.StoredProcedure, "sptStringCompanyGetByStringID")
        If dal.Populated Then sStringSingular2 = Helper.OverrideNull(drString("StringSingular"), "")

        dal.RemoveParameters()
        dal.AddParameter("@CompanyKey", companyKey)
        dal.AddParameter("@StringID", "Client")
        drString = dal.ExecuteDataRow(CommandType.StoredProcedure, "sptStringCompanyGetByStringID")
        If dal.Populated Then sStringSingularClient = Helper.OverrideNull(drString("StringSingular"), "")

        'Get show currency settings from user preferences.
        Dim sql As String = "Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock) where CompanyKey = " & companyKey
        Dim eShowCurrencySymbols As Short

        dal.RemoveParameters()
        eShowCurrencySymbols = If(dal.ExecScalar(CommandType.Text, sql), 1)
        If eShowCurrencySymbols = 0 Or culture = 14337 Then
            sShowCurrencySymbols = True
        End If

        bPrintAll = Helper.OverrideBlank(parms("PrintOption"), 1) = 2
        Dim sPrintAll As String = Helper.OverrideBlank(parms("NotificationUserKey"), "")
        bGroupByPub = Helper.OverrideBlank(parms("GroupByPub"), 1) = 1
        Dim iMediaWorksheet As Long = Helper.OverrideBlank(parms("MediaWorksheetKey"), 0)
        Dim sPurchaseOrderKeys As String = Helper.OverrideBlank(parms("PurchaseOrderKeys"), "0")
        Dim iEmail As Integer = Helper.OverrideBlank(parms("IsEmail"), 0)
        Dim deEntities As DataView = getEntities(sPurchaseOrderKeys, iMediaWorksheet)
        Dim sKeys() As String = Helper.OverrideBlank(parms("PurchaseOrderKeys"), "").Split(",")
        SetAllOrderKeys(sPurchaseOrderKeys, sKeys)
        'Does the buy have a voucher that is applied? If so we edit the engagement letter and note 'TOTAL GROSS' on the right hand side of note.
        For Each purchaseOrderKey In sKeys
            dal.RemoveParameters()
            dal.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, purchaseOrderKey)
            dt = dal.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetVoucherList")
            If dt.Rows.Count > 0 Then
                mbHasAppliedVoucher = True
            End If
        Next
        sql = "SELECT * FROM vPurchaseOrderDetail WHERE PurchaseOrderKey IN (" & sPurchaseOrderKeys & ")" &
              IIf(restrictUserKey > 0, " AND UserKey = " & restrictUserKey.ToString, "") &
              " ORDER BY PurchaseOrderNumber, UserKey, DetailOrderDate, LineNumber, AdjustmentNumber"
        dal.RemoveParameters()
        dv = dal.ExecuteDataView(CommandType.Text, sql)
        If dal.Populated And sKeys.Length > 0 Then

            'Keep only unclosed lines if calling from MW
            If bPrintAll Then
                AppendFilter(dv, "LineClosed = 0")
            End If
            If sPrintAll.Length > 0 Then
                AppendFilter(dv, "UserKey = " & sPrintAll)
            ElseIf deEntities.Table.Rows.Count < 2 Then
                ' if there is more than 1 entity, skip the UserKey filter since we want to view all buyer across all buys. ex 78379
                ' Get UserKey of first buy if single buy printed or of the first line in the view for MO printing
                Dim dvRowUserKey As DataView = dv.ToTable(True, "UserKey").DefaultView
                Dim sRowFilter As String
                dvRowUserKey.RowFilter = "UserKey is not null"
                If dvRowUserKey.Count > 0 Then
                    sRowFilter = Helper.OverrideNull(dvRowUserKey(0)("UserKey"), "")
                Else
                    sRowFilter = Helper.OverrideNull(dv(0)("UserKey"), "")
                End If
                If sRowFilter.Length > 0 Then AppendFilter(dv, "UserKey = '" & sRowFilter & "'")
            End If

            If dv.Count > 0 Then
                If Not IsNothing(dv(0)) Then
                    reportName = dv(0)("PurchaseOrderNumber").Trim.Replace("+", "_")
                End If
                For Each drv As DataRowView In deEntities
                    If deEntities.Table.Rows.Count > 1 Then
                        dv.RowFilter = ""
                        AppendFilter(dv, "PurchaseOrderKey = " & drv("EntityKey"))
                        Dim sRowFilter As String = Helper.OverrideNull(dv(0)("UserKey"), "")
                        If sRowFilter.Length > 0 Then AppendFilter(dv, "UserKey = " & sRowFilter)
                    End If
                    Dim sEntity As String = Helper.OverrideNull(drv("Entity"), "")
                    Dim lMediaWorksheet As Long = Helper.OverrideNull(drv("MediaWorksheetKey"), 0)
                    Dim sFooterBelowSignature = Helper.OverrideNull(dv(0)("BelowSignature"), 0)
                    If sFooterBelowSignature = 1 Then
                        poFooterBelowSignature = True
                    Else
                        poFooterBelowSignature = False
                    End If

                    '7.885 MO Print
                    If lMediaWorksheet = 0 Then
                        Dim lOrderKey As Long = Helper.OverrideNull(drv("EntityKey"), 0)
                        AppendFilter(dv, "PurchaseOrderKey = " & lOrderKey)
                        msGLCompanyLogo = dv.Table.Rows(0)("ReportLogo").ToString
                        msForeignCurrencyID = dv.Table.Rows(0)("CurrencyID").ToString

                        p = New rptInsertionOrder
                        If (Len(sStringSingular1) > 0) Then
                            p.lblDate1.Text = sStringSingular1
                            p.DetailOrderDate1.DataField = "UserDate1"
                        End If
                        If (Len(sStringSingular2) > 0) Then
                            p.lblDate2.Text = sStringSingular2
                            p.DetailOrderDate2.DataField = "UserDate2"
                        End If
                        If (Len(sStringSingularClient) > 0) Then
                            p.lblClientName.Text = sStringSingularClient
                        End If

                        p.msGLCompanyLogo = msGLCompanyLogo
                        p.poFooterBelowSignature = poFooterBelowSignature
                        p.restrictUserKey = sPrintAll
                        p.msForeignCurrencyID = msForeignCurrencyID

                        If msForeignCurrencyID.Length > 0 Or sShowCurrencySymbols Then p.mbRemoveCurrencyFormats = True

                        p.miIOHideApprovedBy = miIOHideApprovedBy
                        p.miIOHideAcceptedBy = miIOHideAcceptedBy
                        p.miIOHideSpaceClose = miIOHideSpaceClose
                        p.miIOHideMaterialsDue = miIOHideMaterialsDue
                        p.mbHasAppliedVoucher = mbHasAppliedVoucher
                        p.miIOShowVendorInvoices = miIOShowVendorInvoices
                        p.DataSource = dv
                        Me.runOnly(p)

                        rpt.Document.Pages.AddRange(p.Document.Pages)
                    Else '7.885 MW print
                        iOneBuyPerOrder = Helper.OverrideNull(drv("OneBuyPerOrder"), 0)
                        Dim lItemKey As Long = Helper.OverrideNull(drv("EntityKey"), 0)
                        Dim ds As DataSet
                        dal.RemoveParameters()
                        dal.AddParameter("@CompanyKey", companyKey)
                        dal.AddParameter("@PurchaseOrderKey", lItemKey)
                        ds = dal.ExecuteDataset("spRptMediaInsertionOrder")
                        dvRollup = ds.Tables(0).DefaultView
                        dvPremiums = ds.Tables(1).DefaultView
                        dvPremChanges = ds.Tables(2).DefaultView

                        formatOldValues(dvRollup, dvPremChanges)
                        If iOneBuyPerOrder = 0 Then
                            p = New rptMediaInsertionOrderByPub
                            p.dvPremiums = dvPremiums
                            p.DataSource = dvRollup
                            Me.runOnly(p)
                            rpt.Document.Pages.AddRange(p.Document.Pages)
                        Else
                            p = New rptMediaInsertionOrder
                            p.dvPremiums = dvPremiums
                            p.dvPremiumChanges = dvPremChanges
                            p.DataSource = dvRollup
                            p.miIOHideApprovedBy = miIOHideApprovedBy
                            p.miIOHideAcceptedBy = miIOHideAcceptedBy
                            p.miIOHideSpaceClose = miIOHideSpaceClose
                            p.miIOHideMaterialsDue = miIOHideMaterialsDue
                            Me.runOnly(p)
                            rpt.Document.Pages.AddRange(p.Document.Pages)
                        End If
                    End If
                Next
                If Not errorsExist Then
                    Call markBuysAsPrinted(companyKey, userKey, sPurchaseOrderKeys, iMediaWorksheet, iEmail)
                End If
            Else
                appendError("No Data Found", "row")
            End If
        Else
            appendError("No Data Found", "row")
        End If
        If Not errorsExist Then exportOnly()
        MyBase.setEndTime()

        Return response
    End Function

    Private Sub markBuysAsPrinted(ByVal companyKey As Long, ByVal userKey As Long, ByVal poKeys As String, ByVal mediaWorksheetKey As Long, Optional ByVal email As Long = 0)
        If Helper.OverrideBlank(poKeys).Length = 0 Then Exit Sub
        Dim arrKeys() As String = poKeys.Split(",")

        If email = 0 Then
            dal.RemoveParameters()
            dal.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set Printed = 1, DateSent = GETDATE() Where Status = 4 and PurchaseOrderKey in (" & poKeys & ")", True)
            If mediaWorksheetKey > 0 Then
                For Each pok As String In arrKeys
                    logBuyPrinted(companyKey, userKey, Helper.OverrideBlank(pok, 0, ""))
                Next
            End If
        Else
            dal.RemoveParameters()
            dal.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set Emailed = 1, DateSent = GETDATE() Where Status = 4 and PurchaseOrderKey in (" & poKeys & ")", True)
            If mediaWorksheetKey > 0 Then
                For Each pok As String In arrKeys
                    logBuyEmailed(companyKey, userKey, Helper.OverrideBlank(pok, 0, ""))
                Next
            End If
        End If
    End Sub

    Private Sub logBuyPrinted(ByVal companyKey As Long, ByVal userKey As Long, ByVal poKey As Long)
        logStatusChange(companyKey, userKey, poKey, "P")
    End Sub
    Private Sub logBuyEmailed(ByVal companyKey As Long, ByVal userKey As Long, ByVal poKey As Long)
        logStatusChange(companyKey, userKey, poKey, "E")
    End Sub
    Private Sub logStatusChange(ByVal companyKey As Long, ByVal userKey As Long, ByVal poKey As Long, ByVal action As String)
        'log the status change of the buy
        Try
            Dim dalLog As GALTEVIO.Framework.DAL = New GALTEVIO.Framework.DAL()
            dalLog.RemoveParameters()
            dalLog.AddParameter("@CompanyKey", companyKey)
            dalLog.AddParameter("@UserKey", userKey)
            dalLog.AddParameter("@PurchaseOrderKey", poKey)
            dalLog.AddParameter("@Action", action)
            dalLog.ExecNonQuery("sptBuyUpdateLogStatusChange")
        Catch ex As Exception

        End Try
    End Sub
    Private Function getEntities(ByVal keys As String, ByVal mediaWorksheetKey As Long) As DataView

        Dim arrKeys() As String = keys.Split(",")
        Dim i As Integer
        Dim currentBuy As Long
        Dim sql As String
        dal.AutoCloseConnection = False

        ' this temp table is created so we can pass a bunch of buy keys to the stored procedure later
        sql = "create table #io (PurchaseOrderKey int null, SortKey int identity(1,1) )"
        dal.RemoveParameters()
        dal.ExecNonQuery(CommandType.Text, sql, True)

        For i = 0 To arrKeys.Length - 1
            currentBuy = Helper.OverrideBlank(arrKeys(i))
            sql = "insert #io (PurchaseOrderKey) values (" & currentBuy & ")"
            dal.ExecNonQuery(CommandType.Text, sql, True)
        Next

        dal.RemoveParameters()
        dal.AddParameter("@MediaWorksheetKey", mediaWorksheetKey)
        'sp assumes temp table is already created with the buy key table in it
        Dim deBuys As DataView = dal.ExecuteDataView("spRptMediaInsertionOrderGetEntities")
        dal.AutoCloseConnection = True
        Return deBuys

    End Function

    Private Function getRevisionData(dtLines As DataTable) As DataView
        'Transpose the adjustment lines so that the original and revised content is on one line
        Dim drPrev As DataRow = Nothing
        Dim dtNew As New DataTable
        Dim hashOldNew As New Hashtable
        Dim drNew As DataRow = Nothing

        hashOldNew.Add("PremiumName", "PremiumNamePrev")
        hashOldNew.Add("GrossAmount", "GrossAmountPrev")
        hashOldNew.Add("TotalCost", "TotalCostPrev")

        'Add the new columns to the data table
        For Each dc As DataColumn In dtLines.Columns
            dtNew.Columns.Add(dc.ColumnName, dc.DataType)
            If hashOldNew.ContainsKey(dc.ColumnName) Then
                dtNew.Columns.Add(hashOldNew(dc.ColumnName), dc.DataType)
            End If
        Next

        For Each dr As DataRow In dtLines.Rows
            Dim bCreatedNewAdjustment As Boolean
            'If we are on a new line then flush the old line into the new table and create new row
            If drPrev IsNot Nothing Then
                If (dr("LineNumber") <> drPrev("LineNumber") Or Helper.OverrideBlank(dr("InternalID")) <> Helper.OverrideBlank(drPrev("InternalID"))) _
                And drNew IsNot Nothing Then
                    dtNew.Rows.Add(drNew)
                End If

                'Create a new row to hold the data
                drNew = dtNew.NewRow
                bCreatedNewAdjustment = dr("LineNumber") = drPrev("LineNumber") And dr("AdjustmentNumber") > 0
                If bCreatedNewAdjustment Then
                    'This prev record is a new adjustment. copy the new adj line to dtNew and then adjust string and column names as needed.
                    'this is being done as a work around to pass data to a rdl (see else for old adj) there should be a cleaner way of doing this.
                    For Each dc As DataColumn In dtLines.Columns
                        drNew(dc.ColumnName) = dr(dc.ColumnName)
                        If hashOldNew.ContainsKey(dc.ColumnName) Then
                            drNew(hashOldNew(dc.ColumnName)) = drPrev(dc.ColumnName)
                        End If
                    Next
                    'Format additional adj related columns.
                    drNew("LineType") = drPrev("LineType")
                    dr("LineType") = drPrev("LineType") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    drNew("UnitRate") = drPrev("UnitRate")
                    dr("UnitRate") = drPrev("UnitRate") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    drNew("UnitCost") = drPrev("UnitCost")
                    dr("UnitCost") = drPrev("UnitCost") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    drNew("ShortDescription") = drPrev("ShortDescription")
                    dr("ShortDescription") = drPrev("ShortDescription") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    drNew("DetailOrderDate") = drPrev("DetailOrderDate")
                    dr("DetailOrderDate") = drPrev("DetailOrderDate") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    If dr("AdjustmentNumber") = drPrev("AdjustmentNumber") Then
                        drNew("OldMediaPrintSpaceID") = drPrev("OldMediaPrintSpaceID")
                        dr("OldMediaPrintSpaceID") = drPrev("OldMediaPrintSpaceID") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                        drNew("OldShortDescription") = drPrev("OldShortDescription")
                        dr("OldShortDescription") = drPrev("OldShortDescription") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                        drNew("OldDetailOrderDate") = drPrev("OldDetailOrderDate")
                        dr("OldDetailOrderDate") = drPrev("OldDetailOrderDate") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    End If
                    drNew("GrossAmount") = dr("GrossAmount") + drPrev("GrossAmount")
                    dr("GrossAmount") = drNew("GrossAmount") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    drNew("TotalCost") = dr("TotalCost") + drPrev("TotalCost")
                    dr("TotalCost") = drNew("TotalCost") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                    drNew("Quantity") = dr("Quantity") + drPrev("Quantity")
                    dr("Quantity") = drNew("Quantity") 'If the current line is adjusted, this new value needs to be pulled into the existing record as it is actually the 'old' value
                Else
                    For Each dc As DataColumn In dtLines.Columns
                        drNew(dc.ColumnName) = dr(dc.ColumnName)
                        If hashOldNew.ContainsKey(dc.ColumnName) Then
                            drNew(hashOldNew(dc.ColumnName)) = dr(dc.ColumnName)
                        End If
                    Next
                End If
            End If
            drPrev = dr

            If drNew Is Nothing Then
                'This is the first line, create a new row
                drNew = dtNew.NewRow

                'Make sure that all columns which are not old/new columns have been copied to the new row
                Try
                    For Each dc As DataColumn In dtNew.Columns
                        If Not hashOldNew.ContainsValue(dc.ColumnName) Then
                            drNew(dc.ColumnName) = drPrev(dc.ColumnName)
                        End If
                    Next
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
            End If
        Next
        'Add the final row
        dtNew.Rows.Add(drNew)
        Return dtNew.DefaultView
    End Function

    Private Sub AppendFilter(ByRef dv As DataView, ByVal AndFilter As String)
        Dim exstListFilter As New ArrayList
        Dim newAndList As New ArrayList
        Dim exstFilter As String = dv.RowFilter
        Dim j As Integer = exstFilter.IndexOf(" AND ")
        While j > 0
            exstListFilter.Add(exstFilter.Substring(0, j))
            exstFilter = exstFilter.Substring(j + 5)
            j = exstFilter.IndexOf(" AND ")
        End While
        exstListFilter.Add(exstFilter)

        For Each v As String In exstListFilter
            If v.Split("=")(0).Trim.ToLower <> AndFilter.Split("=")(0).Trim.ToLower Then
                newAndList.Add(v)
            End If
        Next
        newAndList.Add(AndFilter)

        exstFilter = "" 'Use this to reuse it..
        For Each item As String In newAndList
            If exstFilter.Length > 0 Then exstFilter += " AND "
            exstFilter += item
        Next
        dv.RowFilter = exstFilter
    End Sub

    Private Sub SetAllOrderKeys(ByRef KeysForSQL As String, ByRef Keys As String())
        Dim ProcessedKeys As New ArrayList
        Dim ProcessedKeysForSQL As String = ""
        Dim sqlAllRelatives As String = ""
        For Each PurchaseOrderKey As String In Keys
            sqlAllRelatives = "SELECT PurchaseOrderKey FROM tPurchaseOrder (NOLOCK) " &
                "WHERE PurchaseOrderKey = @PurchaseOrderKey OR MediaOrderKey = (SELECT MediaOrderKey FROM tPurchaseOrder (NOLOCK) " &
                    "WHERE PurchaseOrderKey = @PurchaseOrderKey)"
            If Not ProcessedKeys.Contains(PurchaseOrderKey) Then
                dal.RemoveParameters()
                dal.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
                dt = dal.ExecuteDataTable(CommandType.Text, sqlAllRelatives)
                If dal.Populated Then
                    For Each dr As DataRow In dt.Rows
                        If Not ProcessedKeys.Contains(dr("PurchaseOrderKey")) Then ProcessedKeys.Add(Helper.OverrideBlank(dr("PurchaseOrderKey"), ""))
                    Next
                End If
            End If
        Next
        Keys = ProcessedKeys.ToArray(System.Type.GetType("System.String"))
        If Keys.Length = 0 Then
            KeysForSQL = "0"
        Else
            For Each CurrentPOKey As Long In ProcessedKeys
                If ProcessedKeysForSQL.Length > 0 Then ProcessedKeysForSQL += ","
                ProcessedKeysForSQL += CurrentPOKey.ToString
            Next
            KeysForSQL = ProcessedKeysForSQL
        End If
    End Sub
    Private Sub formatOldValues(ByRef dvRollup As DataView, ByRef dvPremChanges As DataView)
        Dim PurchaseOrderKey As Long
        Dim dateString As String
        Dim drs, drsPC As DataRowView
        Dim premID As String
        Dim oldRate As String
        Dim strValue As String
        Dim oldCost As String
        Dim newCost As String
        Dim newRate As String
        For Each drs In dvRollup
            PurchaseOrderKey = Helper.OverrideNull(drs("PurchaseOrderKey"), 0)
            'Start populating string fields that need to combine old and new values
            If Not IsDBNull(drs("DetailOrderDate")) Then
                dateString = Helper.FormatDate(drs("DetailOrderDate"), culture)
                drs("DetailOrderDateString") = dateString
            End If
            If Not IsDBNull(drs("OldDetailOrderDate")) Then
                dateString = Helper.FormatDate(drs("OldDetailOrderDate"), culture)
                dateString = "Issue Date changed from: " & dateString
                drs("OldDetailOrderDateString") = dateString
            End If
            If Not IsDBNull(drs("RateLabel")) Then
                newCost = FormatNumber(Helper.OverrideNull(drs("UnitCost"), 0.00R, 2), culture)
                newRate = FormatNumber(Helper.OverrideNull(drs("UnitRate"), 0.00R, 2), culture)
                dateString = "Gross: " & newRate & ", Net: " & newCost
                drs("RateString") = dateString
                oldCost = FormatNumber(Helper.OverrideNull(drs("OldUnitCost"), 0.00R, 2), culture)
                oldRate = FormatNumber(Helper.OverrideNull(drs("OldUnitRate"), 0.00R, 2), culture)
                dateString = ""
                If Helper.OverrideNull(drs("OldUnitRate"), 0.00R, 4) <> 0.00 And newRate <> oldRate Then
                    dateString = "Gross was: " & oldRate
                End If
                If Helper.OverrideNull(drs("OldUnitCost"), 0.00R, 4) <> 0.00 Then
                    If dateString.Length = 0 Then
                        dateString = "Net was: " & oldCost
                    Else
                        dateString = dateString & ", Net was: " & oldCost
                    End If
                End If
                If dateString.Length > 0 Then
                    drs("OldRateString") = dateString
                End If
            End If
            'End of populating string fields that need to combine old and new values
            dvPremChanges.RowFilter = "PurchaseOrderKey = " & PurchaseOrderKey
            'Get Premium Field data for this PO
            dateString = ""
            For Each drsPC In dvPremChanges
                premID = Helper.OverrideNull(drsPC("PremiumID"), "")
                If Helper.OverrideNull(drsPC("Action"), "") = "Premium" Then
                    If dateString.Length = 0 Then
                        dateString = Helper.OverrideNull(drsPC("Comments"), "")
                    Else
                        dateString = dateString & ". " & Helper.OverrideNull(drsPC("Comments"), "")
                    End If
                Else
                    strValue = FormatNumber(drsPC("OldValue"), culture)
                    If Helper.OverrideNull(drsPC("FieldName"), "") = "TotalCost" Then
                        strValue = "The net cost of premium " & premID & " was " & strValue
                    Else
                        strValue = "The gross cost of premium " & premID & " was " & strValue
                    End If
                    If dateString.Length = 0 Then
                        dateString = strValue
                    Else
                        dateString = dateString & ". " & strValue
                    End If
                End If
            Next
            If dateString.Length > 0 Then drs("PremiumChanges") = dateString
        Next
        dvPremChanges.RowFilter = ""
    End Sub
#End Region

End Class
End Namespace
