' Prints quote replies from the same spvQuoteDetailGetReport procedure as the quote report. Here
' the layout is chosen before the populated check. An empty view, or a first row with MultipleQty
' 0, gives rptQuoteReply with the user's unit-cost decimal preference. Any other first-row value
' gives rptQuoteReplyMultiple. Data is bound only when rows came back.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utils3
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
    Public Class QuoteReply
        Inherits Framework.StandardReportBase
        Private preferences As New GALTEVIO.Framework.Functions
        Private db As GALTEVIO.Framework.DAL = d
        Public Overrides Function run(ByVal request As ASObject) As ASObject
            If Me.initReport(request, False, False) Then
                reportName = "QuoteReply"
                Dim userSession As New GALTEVIO.Framework.DBSession()
                userSession.Load("user", userKey)
                ' Looks up the POUnitCostDecimalPlaces preference for the session user's company,
                ' using 2 when it is null.
                Dim unitCostDecimal As Integer = OverrideNull(preferences.GetPreference(userSession.CompanyKey, "POUnitCostDecimalPlaces"), 2)

                db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                db.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms.Item("ProjectKey")))
                db.AddParameter("@QuoteKey", SqlDbType.Int, DBValue(parms.Item("QuoteKey")))
                db.AddParameter("@QuoteReplyKey", SqlDbType.Int, DBValue(parms.Item("QuoteReplyKey")))
                db.AddParameter("@Status", SqlDbType.SmallInt, DBValue(parms.Item("Status")))
                ' The vendor parameter is filled from an empty string rather than the request.
                db.AddParameter("@ReplyVendorKey", SqlDbType.Int, DBValue(""))
                dv = db.ExecuteDataView("spvQuoteDetailGetReport")

                ' OrElse keeps dv.Item(0) from being read on an empty view. In that case the
                ' single-quantity layout is still created, so rpt exists for the no-data path.
                If dv.Count = 0 OrElse OverrideNull(dv.Item(0).Item("MultipleQty"), 0) = 0 Then
                    rpt = New rptQuoteReply(companyKey)
                    ' Only the single-quantity layout receives the decimal setting.
                    rpt.UnitCostDecimalPlaces = unitCostDecimal
                Else
                    rpt = New rptQuoteReplyMultiple()
                End If

                ' An empty result is reported as an error and is not rendered.
                If db.Populated Then
                    rpt.DataSource = dv
                Else
                    appendError("No Data Found", "row")
                End If
                If Not errorsExist Then
                    runReport()
                End If
                setEndTime()
            End If
            Return response
        End Function

    End Class
End Namespace
