Imports System.Text.RegularExpressions

Partial Public Class rptContactHistory

    Public arrData As System.Array ' array containing contact note information
    Public ReportName As String = "History" 'Name of the report
    Dim idx As Long = -1
    Dim threadLevel As Single

    ''' <summary>
    ''' Reads the row FetchData has just advanced idx to.
    ''' </summary>
    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        Dim htmlbody As String = ""

        'use index to point to row
        Dim row = arrData(idx)

        'replace with values (fields) in each row used in the template
        txtSubject.Value = row("printSubject")
        txtName.Value = row("printName")
        txtDate.Value = row("printDate")

        'Get the html formatted text
        htmlbody = "<FONT face='" & reportFont & "' style=""font-size:" & detailFontSize & "pt"">" & row("printBody") & "</FONT>"
        htmlbody = Regex.Replace(htmlbody, "<ol>", "", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "</ol>", "", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "<ul>", "", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "</ul>", "", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "<li>", "&nbsp;&nbsp;-&nbsp;&nbsp;&nbsp;", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "</li>", "<br>", RegexOptions.IgnoreCase)
        ' Paragraph and div openings are dropped and their closings become line breaks, so each
        ' block ends on its own line.
        htmlbody = Regex.Replace(htmlbody, "<( )*p([^>])*>", "", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "(<( )*(/)( )*p( )*>)", "<br>", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "<div>", "", RegexOptions.IgnoreCase)
        htmlbody = Regex.Replace(htmlbody, "</div>", "<br>", RegexOptions.IgnoreCase)
        htmlbody = htmlbody.Replace("&apos;", "'")
        Try
            txtDetail.Html = htmlbody
        Catch ex As Exception
            ' A body over 10000 characters is retried cut to 9999 characters; a shorter body has its
            ' tags stripped. If the cut body also throws, the tags are stripped.
            Try
                If htmlbody.Length > 10000 Then
                    txtDetail.Html = Left(htmlbody, 9999)
                Else
                    htmlbody = StripHTML(htmlbody, False, True)
                    txtDetail.Html = htmlbody
                End If
            Catch ex2 As Exception
                htmlbody = StripHTML(htmlbody, False, True)
                txtDetail.Html = htmlbody
            End Try
        End Try

        threadLevel = 0
        If row("threadLevel") IsNot Nothing Then
            ' Each thread level indents by 0.025 inch. Level 4 gives 0.1, so the subject width
            ' becomes 3.31 and the right edges stay fixed.
            threadLevel = OverrideNull(row("threadLevel"), 0L) * 0.025
        End If
        txtSubject.Left = threadLevel
        txtSubject.Width = 3.41 - threadLevel
        txtDetail.Left = threadLevel
        txtDetail.Width = 7.34 - threadLevel

    End Sub

    Private Sub rptContactHistory_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        ' idx starts at -1, so the first fetch points at row 0, and an empty array ends the report
        ' on the first fetch.
        idx += 1 'increment pointer to the record
        If idx = arrData.Length Then 'check for the end of records array
            eArgs.EOF = True
        Else
            eArgs.EOF = False
        End If
    End Sub

    Private Sub rptContactHistory_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

        Call setLayout(Me, ReportName, 1, "", 1, Nothing, "")

    End Sub

End Class
