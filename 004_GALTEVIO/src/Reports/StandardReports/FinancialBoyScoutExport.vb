' Builds one of two comma-separated .dat export files for a date range and saves it into the
' current run's report folder. The "Type" parameter chooses the stored procedure, the header line
' and the row layout: 0 for a project list, 1 for financial totals. Both layouts number their rows
' with formatSeq, and the financial rows format amounts with formatMoney. The finished text is
' written to disk, and its relative path is put on the response.
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Namespace Reports.StandardReports
Public Class FinancialBoyScoutExport
    Inherits StandardReportBase
    ''' <summary>
    ''' Both data layouts run their stored procedure through this shared data-access object.
    ''' </summary>
    Private db As GALTEVIO.Framework.DAL = d
    ''' <summary>
    ''' The report object itself, used through its Utilities members for the blank and null
    ''' fallbacks.
    ''' </summary>
    Private Trap As GALTEVIO.Framework.Utilities = Me

    Public Overrides Function run(request As ASObject) As ASObject
        ' When initReport fails, the response it has already built is returned and nothing is
        ' written.
        If Not Me.initReport(request) Then Return response
        Dim destFileName As String = ""
        Dim fileType As Short = Trap.OverrideBlank(Me.parms("Type"), 0, "")
        ' Only data rows are numbered; the header line takes no sequence number.
        Dim seqNum As Long = 1
        Dim drv As DataView
        Dim sb As New System.Text.StringBuilder
        Dim row As String

        ' Clears any earlier parameters, so only the two dates, which both procedures share, are
        ' passed.
        db.RemoveParameters(False)
        db.AddParameter("@StartDate", Me.parms("StartDate"), 0, 0)
        db.AddParameter("@EndDate", Me.parms("EndDate"), 0, 0)

        Select Case fileType
            Case 0 'projects
                destFileName = "EPDPROJ.dat"
                drv = db.ExecuteDataView("spBoyScoutsProjectData")
                If drv IsNot Nothing Then
                    sb.Append("SEQNUM,JOBNUM,DESCRIP").Append(vbCrLf)
                    For Each dr As DataRowView In drv
                        row = formatSeq(seqNum) & "," & Trap.OverrideNull(dr("ProjectNumber")) & "," & Trap.OverrideNull(dr("CF_ItemNumber"))
                        sb.Append(row)
                        sb.Append(vbCrLf)
                        seqNum += 1
                    Next
                End If

            Case 1 'Financial data
                destFileName = "EPDUPLOAD.dat"
                drv = db.ExecuteDataView("spBoyScoutsProjectFinancialData")
                If drv IsNot Nothing Then
                    sb.Append("SEQNUM,BU,CENT___ACCT,JOBNUM,SUM_COSTS,C").Append(vbCrLf)
                    For Each dr As DataRowView In drv
                        Dim sumcosts As Double = Trap.OverrideNull(dr("Sum_Costs"), 0.0, 2)
                        row = formatSeq(seqNum) & "," & Trap.OverrideNull(dr("BU")) & "," & Trap.OverrideNull(dr("Cent_Acct")) & "," & Trap.OverrideNull(dr("JobNum")) & "," & formatMoney(sumcosts)
                        ' formatMoney drops the sign, so a negative amount is marked by an extra
                        ' ",*" field under the header's C column. Rows with a positive amount end
                        ' after SUM_COSTS.
                        If sumcosts < 0 Then row = row & ",*"
                        sb.Append(row)
                        sb.Append(vbCrLf)
                        seqNum += 1
                    Next
                End If
        End Select

        ' The file is written and its name is put on the response only when FolderExists reports
        ' the run folder.
        If FolderExists(EndsWith(runMgr.reportPath, "\") & runMgr.folderName, True) Then
            ' This is the path relative to reportPath, joined with "/". fileQS adds the
            ' report_files/ prefix for the client.
            response("fileName") = runMgr.folderName & "/" & destFileName
            response("fileQS") = "report_files/" & response("fileName")
            Dim objWriter As StreamWriter = File.CreateText(EndsWith(runMgr.reportPath, "\") & response("fileName"))
            objWriter.Write(sb.ToString)
            objWriter.Close()
        End If

        Return setResponse
    End Function

    ''' <summary>
    ''' Zero-pads the number to at least six digits, so 42 becomes "000042". Values of six or more
    ''' digits pass through unchanged.
    ''' </summary>
    Private Function formatSeq(ByVal value As Long) As String
        formatSeq = Trap.OverrideBlank(value, 0, "").ToString
        Dim intLen As Integer = formatSeq.Length
        If intLen < 6 Then formatSeq = New String("0"c, 6 - intLen) & formatSeq
    End Function

    ''' <summary>
    ''' Rounds to two places, removes any minus sign and forces two decimals, then zero-pads the
    ''' result to nine characters. For example, -12.5 becomes "12.5", then "12.50", then
    ''' "000012.50".
    ''' </summary>
    Private Function formatMoney(ByVal value As Double) As String
        formatMoney = Round(Trap.OverrideBlank(value, 0.0, "", 2), 2).ToString
        formatMoney = formatMoney.Replace("-", "")
        Dim intLen As Integer = formatMoney.Length
        Dim intPer As Integer = formatMoney.IndexOf(".")
        If intPer < 0 Then 'no decimal
            formatMoney = formatMoney & ".00"
        ElseIf intPer >= 0 And intPer < intLen Then
            If intPer = intLen - 1 Then
                formatMoney = formatMoney & "00"
            ElseIf intPer = intLen - 2 Then
                formatMoney = formatMoney & "0"
            End If
        End If
        intLen = formatMoney.Length
        If intLen < 9 Then formatMoney = New String("0"c, 9 - intLen) & formatMoney
    End Function

End Class
End Namespace
