
Namespace Reports.StandardReports
''' <summary>
''' The order lines of the accrued order report (spRptAccruedOrderDetail) as a DataView, for the voucher
''' screen's accrued order list. The options are those of the APAccruedOrder report; a key of -1 or a blank
''' one is sent as NULL (no filter), and a blank date range leaves its dates out.
''' </summary>
Public Class APAccruedOrderDetail

    Public Function getData(ByVal options As com.TheSilentGroup.Fluorine.ASObject, ByVal companyKey As Long, ByVal userKey As Long) As DataView
        Dim d As New GALTEVIO.Framework.DAL
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@AsOfDate", Helper.OverrideBlank(options("AsOfDate")))
        For Each key As String In New String() {"ClientKey", "VendorKey", "GLCompanyKey", "OfficeKey", "PrebillAccrualAccountKey"}
            Dim value As Long = Helper.OverrideBlank(options(key), -1, "")
            d.AddParameter("@" & key, If(value = -1, CObj(DBNull.Value), CObj(value)))
        Next
        d.AddParameter("@ShowPurchaseOrders", Helper.OverrideBlank(options("ShowPurchaseOrders"), 0, ""))
        d.AddParameter("@ShowMedia", Helper.OverrideBlank(options("ShowMediaOrders"), 0, ""))
        d.AddParameter("@ShowOnlyPaidInFull", Helper.OverrideBlank(options("ShowOnlyPaidInFull"), 0, ""))
        d.AddParameter("@UserKey", userKey)
        For Each prefix As String In New String() {"IO", "BC"}
            If Helper.OverrideBlank(options(prefix & "DateRange"), 0, "") <> GALTEVIO.Reports.Framework.DateRangeValues.Blank Then
                For Each part As String In New String() {"BeginDate", "EndDate"}
                    Dim value As String = Helper.OverrideBlank(options(prefix & part))
                    If value.Length > 0 Then d.AddParameter("@" & prefix & part, value)
                Next
            End If
        Next
        Return d.ExecuteDataView(CommandType.StoredProcedure, "spRptAccruedOrderDetail")
    End Function

End Class
End Namespace
