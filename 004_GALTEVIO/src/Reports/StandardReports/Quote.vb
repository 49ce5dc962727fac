' Renders a quote from spvQuoteDetailGetReport. Display flags are read from the request and
' applied to rptQuote. If the first returned row has MultipleQty equal to 1, the report is
' replaced by rptQuoteMultiple and the flags are set again on the new object. The company image
' and data source are set after any swap, so they land on the layout actually rendered.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utils3
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Sales
Imports GALTEVIO.Modules.Reports.SourceFiles

Namespace Reports.StandardReports
    Public Class Quote
        Inherits Framework.StandardReportBase
        Private db As GALTEVIO.Framework.DAL = d
        Public Overrides Function run(ByVal request As ASObject) As ASObject
            If Me.initReport(request, False, False) Then
                reportName = "Quote"

                rpt = New rptQuote(companyKey)

                'Assign Report Display Parameters
                Dim session As New GALTEVIO.Framework.DBSession
                session.Load("user", userKey)

                Dim glCompanyKey As Long = OverrideBlank(parms.Item("GLCompanyKey"), -1, "")
                ' Blank flags take defaults: project number shown, no page break, print format on.
                Dim showProjectNumber As Boolean = OverrideBlank(parms.Item("ShowProjectNumber"), True, "")
                Dim pageBreak As Boolean = OverrideBlank(parms.Item("pageBreak"), False, "")
                Dim printFormat As Boolean = OverrideBlank(parms.Item("printFormat"), True, "")

                rpt.ShowProjectNumber = showProjectNumber
                rpt.specPageBreak = pageBreak
                rpt.printFormat = printFormat

                db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                db.AddParameter("@ProjectKey", SqlDbType.Int, DBValue(parms.Item("ProjectKey")))
                db.AddParameter("@QuoteKey", SqlDbType.Int, DBValue(parms.Item("QuoteKey")))
                db.AddParameter("@QuoteReplyKey", SqlDbType.Int, DBValue(parms.Item("QuoteReplyKey")))
                db.AddParameter("@Status", SqlDbType.SmallInt, DBValue(parms.Item("Status")))
                ' The request's VendorKey goes in as @ReplyVendorKey, narrowing the replies to one
                ' vendor.
                db.AddParameter("@ReplyVendorKey", SqlDbType.Int, DBValue(parms.Item("VendorKey")))
                dv = db.ExecuteDataView("spvQuoteDetailGetReport")

                If db.Populated Then

                    ' Only the first row decides the layout, so a view whose first row has
                    ' MultipleQty 1 is printed entirely as a multiple-quantity quote.
                    If OverrideNull(dv.Item(0).Item("MultipleQty"), 0) = 1 Then
                        rpt = New rptQuoteMultiple()
                        ' The new report object carries none of the settings made above, so they
                        ' are repeated here.
                        rpt.showProjectNumber = showProjectNumber
                        rpt.specPageBreak = pageBreak
                        rpt.printFormat = printFormat
                    End If

                    ' Done after the possible swap, so the image goes onto the report that is
                    ' rendered.
                    Common.SetImage(rpt.Image1, companyKey)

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
