' Builds the content of an emailed summary for one activity. After the request and the caller's
' access to the activity are checked, it looks up an optional section heading and asks the Brain
' module to summarize the activity. It then splits the returned text into key themes, decisions
' made and open questions. parseSections must run after rawSummary is filled, and it uses
' extractSection to cut each block out between the positions of the other two markers.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Modules.JaldeLio

Namespace WJAPP.EmailTemplates
Public Class conversation_summary
    Inherits EmailBase

    Protected headingText As String = "Conversation Summary"
    Protected activityKey As Long = 0
    Protected metaLine As String = ""

    Protected rawSummary As String = ""
    Protected keyThemes As String = ""
    Protected decisionsMade As String = ""
    Protected openQuestions As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then
            setResponseAccessDenied()
            Exit Sub
        End If

        activityKey = u.OverrideBlank(Request.QueryString("activityKey"), 0L, "")
        ' An absent or zero activityKey, or one the user may not reach, ends the request before
        ' the summary call is made.
        If activityKey = 0 OrElse Not checkAccess("tActivity", activityKey, "", True, False, False, "") Then
            setResponseAccessDenied()
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
        d.AddParameter("@EmailTemplateSectionKey", u.OverrideBlank(Request.QueryString("k"), 0L, ""), 0S, 0S)
        Dim dr As DataRow = d.ExecuteDataRow("sptEmailTemplateSectionGet")
        ' When no section row comes back, the default heading is kept.
        If dr IsNot Nothing Then
            headingText = u.OverrideBlank(dr("SectionName"), headingText)
        End If

        Dim rom As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        rom.addParam("activityKey", activityKey)

        Dim brain As New MELVOTRO.Modules.JaldeLio.Brain
        Dim oResponse As ASObject = brain.geminiSummarizeActivity(rom, True)

        ' On an error response the summary fields stay at their defaults and the message is
        ' recorded instead.
        If responseErrorsExist(oResponse) Then
            appendError(getResponseErrorMessage(oResponse), "", 0L, "")
        Else
            Dim oData As ASObject = TryCast(oResponse.Item("data"), ASObject)
            If oData IsNot Nothing Then
                rawSummary = u.OverrideBlank(oData.Item("summary"))
            End If

            ' An empty summary skips both the meta line and the section parsing.
            If rawSummary.Length > 0 Then
                metaLine = "Activity #" & activityKey.ToString()
                parseSections(rawSummary)
            End If
        End If
    End Sub

    Private Sub parseSections(ByVal text As String)
        Dim mKeyThemes As String = "Key Themes"
        Dim mDecisionsMade As String = "Decisions Made"
        Dim mOpenQuestions As String = "Open Questions"

        Dim kIdx As Integer = text.IndexOf(mKeyThemes, StringComparison.OrdinalIgnoreCase)
        Dim dIdx As Integer = text.IndexOf(mDecisionsMade, StringComparison.OrdinalIgnoreCase)
        Dim oIdx As Integer = text.IndexOf(mOpenQuestions, StringComparison.OrdinalIgnoreCase)

        ' With none of the three markers present, the text stays whole in rawSummary.
        If kIdx < 0 AndAlso dIdx < 0 AndAlso oIdx < 0 Then
            Exit Sub
        End If

        ' Each section ends at whichever other marker comes after it, so the headings may appear
        ' in any order.
        keyThemes = extractSection(text, mKeyThemes, kIdx, New Integer() {dIdx, oIdx})
        decisionsMade = extractSection(text, mDecisionsMade, dIdx, New Integer() {kIdx, oIdx})
        openQuestions = extractSection(text, mOpenQuestions, oIdx, New Integer() {kIdx, dIdx})

        ' The raw text is kept only when no section yielded content.
        If keyThemes.Length > 0 OrElse decisionsMade.Length > 0 OrElse openQuestions.Length > 0 Then
            rawSummary = ""
        End If
    End Sub

    Private Function extractSection(ByVal text As String, ByVal marker As String, ByVal markerIdx As Integer, ByVal otherIdxs() As Integer) As String
        If markerIdx < 0 Then Return ""

        ' The loop skips the colon, spaces and line breaks after the marker. For "Key Themes: A" +
        ' LF + "Decisions Made: B", kIdx is 0 and startPos moves from 10 to 12. The Decisions
        ' marker at 14 becomes endPos, and the result is "A".
        Dim startPos As Integer = markerIdx + marker.Length
        While startPos < text.Length AndAlso (text(startPos) = ":"c OrElse text(startPos) = ControlChars.Lf OrElse text(startPos) = ControlChars.Cr OrElse text(startPos) = " "c)
            startPos = startPos + 1
        End While

        Dim endPos As Integer = text.Length
        Dim oi As Integer
        For Each oi In otherIdxs
            If oi > markerIdx AndAlso oi < endPos Then
                endPos = oi
            End If
        Next

        Return text.Substring(startPos, endPos - startPos).Trim()
    End Function

End Class
End Namespace
