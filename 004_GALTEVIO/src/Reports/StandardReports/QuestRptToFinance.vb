' Produces the finance transmission report from spRptQuestTransmissionToFinance, which returns
' three tables: the main rows, sorted by invoice number, then attachment headers, then attachment
' details. Before the data is bound, every attachment row gets a download link in URLLink from one
' WebDAV client built for the company. Filter conditions use pipe-separated string keys whose
' translations loadLanguage registers before initReport. The first row's TimeStamp adds an
' optional batch-date condition.
Imports GALTEVIO.Framework.Utils3
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO.Modules.Projects
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Modules.Reports.SourceFiles

Namespace Reports.StandardReports

    Public Class QuestRptToFinance
        Inherits Framework.StandardReportBase
        Private db As GALTEVIO.Framework.DAL = d

        Public Overrides Function run(ByVal request As ASObject) As ASObject
            ' Registers translated texts for string keys 35439 to 35442, which the addCondition
            ' strings below refer to by number, with the English text as a fallback.
            loadLanguage("{'S_35439':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35439,'ES':'Fecha de inicio: ','FR':'Date de début: '},'S_35441':{'text':'Approved and unposted ','DE':'Genehmigt und ungepostet ','stringKey':35441,'ES':'Aprobado y no publicado ','FR':'Approuvé et non publié '},'S_35440':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35440,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35442':{'text':'Batch Dated ','DE':'Batch Datiert ','stringKey':35442,'ES':'Lote fechado ','FR':'Batch daté '}}")
            Dim reportDS As DataSet
            If Me.initReport(request, False, False) Then
                reportName = "QuestRptToFinance"
                rpt = New rptQuestRptToFinance

                If ValueExists(parms.Item("StartDate")) Then
                    addCondition("|35439|Start Date: |" & FormatDate(parms.Item("StartDate"), culture), 100)
                End If
                If ValueExists(parms.Item("EndDate")) Then
                    addCondition("|35440|End Date: |" & FormatDate(parms.Item("EndDate"), culture), 100)
                End If
                ' Always added, whatever dates were given.
                addCondition("|35441|Approved and unposted |", 100)

                db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                db.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms.Item("StartDate")))
                db.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms.Item("EndDate")))
                ' A blank UpdateTimeStamp is sent as 0.
                db.AddParameter("@UpdateTimeStamp", SqlDbType.Int, OverrideBlank(parms.Item("UpdateTimeStamp"), 0, ""))
                reportDS = db.ExecuteDataset("spRptQuestTransmissionToFinance")
                dv = reportDS.Tables(0).DefaultView
                ' Sorting the view by InvoiceNumber fixes the report's row order whatever order
                ' the procedure returns.
                dv.Sort = "InvoiceNumber"
                ' Only export type 9 passes the requested column data to the report through
                ' UserData, with the other two slots left as Nothing.
                If OverrideBlank(parms.Item("exportType"), 0, "") = 9 Then
                    rpt.UserData = New Object() {parms.Item("columnData"), Nothing, Nothing}
                End If

                ' When the first table has no rows, Rows(0) throws. The empty Catch then just
                ' leaves out the batch-date condition, so rendering goes on.
                Try
                    ' The first row's TimeStamp dates the whole batch.
                    Dim timeStamp As String = OverrideNull(reportDS.Tables(0).Rows(0).Item("TimeStamp"), "")
                    If timeStamp.Length > 0 Then addCondition("|35442|Batch Dated |" & FormatDate(timeStamp, culture), 100)
                Catch ex As Exception

                End Try

                Dim dvAttHeaders As DataView = reportDS.Tables(1).DefaultView
                Dim dvAttDetails As DataView = reportDS.Tables(2).DefaultView

                ' One WebDAV client is created for the company and reused for every attachment
                ' link below.
                Dim options As GALTEVIO.Framework.WebDAVServerOptions = Helper.GetWebDAVServerOptions(companyKey, 0)
                Dim webAPI As GALTEVIO.Framework.AmazonWebDAV = GALTEVIO.Framework.AmazonWebDAV.getAmazonWD(userKey, companyKey, Nothing, options, Nothing)
                Dim linkPath As String
                Dim fileName As String
                Dim fileLink As String
                For Each dr In dvAttHeaders
                    linkPath = OverrideBlank(dr.Item("Path"), "")
                    fileName = OverrideBlank(dr.Item("FileName"), "")
                    ' The storage key is built from the attachments folder, the row's Path passed
                    ' through EndsWith with "/", and then the file name.
                    fileLink = webAPI.getDownloadLink("attachments/" & EndsWith(linkPath, "/") & fileName, False, False)
                    ' The link is written onto the row so the attachment sections can show it.
                    dr.Item("URLLink") = fileLink
                Next
                For Each dr In dvAttDetails
                    linkPath = OverrideBlank(dr.Item("Path"), "")
                    fileName = OverrideBlank(dr.Item("FileName"), "")
                    fileLink = webAPI.getDownloadLink("attachments/" & EndsWith(linkPath, "/") & fileName, False, False)
                    dr.Item("URLLink") = fileLink
                Next

                If db.Populated Then
                    ' The accumulated addCondition text gets a "Filter Criteria: " prefix.
                    rpt.conditions = "Filter Criteria: " & conditions
                    rpt.DataSource = dv
                    ' Both attachment views are handed over with their URLLink values already
                    ' filled in.
                    rpt.dvAttHeaders = dvAttHeaders
                    rpt.dvAttDetails = dvAttDetails
                Else
                    appendError("No Data Found", "row")
                End If

                If Not errorsExist Then runReport()
                setEndTime()
            End If
            Return response
        End Function


    End Class
End Namespace
