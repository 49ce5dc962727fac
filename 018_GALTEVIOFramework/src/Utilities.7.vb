' Rewrites HTML from a rich text editor into blocks wrapped in divs of class "flexText usr", with
' arial font tags of size 1, or 2 when largeFont is set. scrubForRichTextBox first records which
' divs, paragraphs, font tags, face and size attributes and line feeds the input contains, then
' picks a branch that wraps leading text, splits the text at line feeds, or turns paragraphs into
' divs. The small Match evaluators supply the wrapping for Regex.Replace. The fixHardReturn and
' setCurrentFont functions hand the last font tag seen from chunk to chunk through the shared
' fontWithSize member. Line breaks travel as SPACE and RETURN tokens and are expanded into br runs
' at the end. DBSafe cleans a value for SQL use, with a rule that depends on which class called
' it.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Fluorine
Imports System.Web
Imports System.Web.HttpContext
Imports System.Net.Mail
Imports System.Text

Partial Public Class Utilities


#Region "public functions"

    ''' <summary>
    ''' Returns the rewritten markup. The boolean flags describe the original input and are not
    ''' updated as the text changes, so later branches test what the input had, not what earlier
    ''' passes added.
    ''' </summary>
    Public Function scrubForRichTextBox(ByVal richTextBoxData As String, Optional ByVal largeFont As Boolean = False) As String

        ' Input that OverrideBlank turns into an empty string is returned exactly as passed,
        ' without any rewriting.
        If OverrideBlank(richTextBoxData, "").Length = 0 Then
            Return richTextBoxData
        End If

        ' noDivFound starts True and is cleared when a <div occurs. noPFound, as it stands,
        ' becomes True when a <p occurs. noHTFound becomes True when any of div, p or font is
        ' found.
        Dim noDivFound As Boolean = True
        Dim noPFound As Boolean = False
        Dim pClassFound As Boolean = False
        Dim divClassFound As Boolean = False

        Dim fontTagFound As Boolean = False

        Dim fontFaceFound As Boolean = False
        Dim fontSizeFound As Boolean = False
        Dim noHTFound As Boolean = False
        ' Left at its default of False unless the input contains a line feed.
        Dim replaceHardReturnFound As Boolean

        ' Positions of the first <div, <p and <font. -1 means absent, 0 means the tag opens the
        ' string, and anything larger means text comes before it, which decides whether that
        ' leading text gets wrapped.
        Dim divLoc As Long = -1
        Dim pLoc As Long = -1
        Dim fontLoc As Long = -1

        ' Set when a line-feed splitting branch has already wrapped the chunks in divs; it makes
        ' the finishing passes skip the attribute and paragraph rewrites and use only the
        ' empty-block and break cleanup.
        Dim htmlFromTemplateFound As Boolean = False

        ' Only line feeds are tested; text broken solely by carriage returns does not set the
        ' flag.
        If System.Text.RegularExpressions.Regex.IsMatch(richTextBoxData, "\n") Then
            replaceHardReturnFound = True
        End If

        ' IndexOf is case-sensitive here, so an upper-case <DIV is not detected, and the same
        ' holds for the <p and <font tests below.
        If richTextBoxData.IndexOf("<div") > -1 Then
            divLoc = richTextBoxData.IndexOf("<div")
            noDivFound = False

            If Not noHTFound Then
                noHTFound = True
            End If

            ' This looks for class=" anywhere in the input, not only inside a div tag.
            If richTextBoxData.IndexOf("class=" & Chr(34)) > -1 Then
                divClassFound = True
            End If

        End If

        ' noPFound is set True here, so from now on it means a paragraph tag was found.
        If richTextBoxData.IndexOf("<p") > -1 Then
            pLoc = richTextBoxData.IndexOf("<p")
            noPFound = True


            If Not noHTFound Then
                noHTFound = True
            End If

            ' Only the exact form <p class=" with one space counts; other spacings are left to the
            ' looser pattern used later.
            If richTextBoxData.IndexOf("<p class=" & Chr(34)) > -1 Then
                If Not pClassFound Then
                    pClassFound = True
                End If
            End If

        End If

        If richTextBoxData.IndexOf("<font") > -1 Then
            fontLoc = richTextBoxData.IndexOf("<font")
            fontTagFound = True


            If Not noHTFound Then
                noHTFound = True
            End If
        End If

        ' Attribute checks run only when a font tag exists, so face or size text elsewhere is
        ' ignored without one.
        If fontTagFound Then

            ' face= counts with or without a following quote, while size= must be followed by a
            ' double quote.
            If richTextBoxData.IndexOf("face=") > -1 Then
                fontFaceFound = True
            End If

            If richTextBoxData.IndexOf("size=" & Chr(34)) > -1 Then
                fontSizeFound = True
            End If
        End If

        ' Without any div, p or font tag the input falls through to the final Else and is returned
        ' untouched, line feeds included.
        If noHTFound Then

            ' divLoc above 0 means text precedes the first div. For "Hi<div>x</div>" the lazy
            ' pattern matches "Hi", and that run becomes a flexText div holding an arial font
            ' around "Hi", followed by the original div. A div at position 0 takes neither branch,
            ' so nothing is wrapped here.
            If divLoc > 0 Then

                Dim firstDiv As New System.Text.RegularExpressions.Regex(".+?(?=<div)")
                Dim addFirstDivEval As System.Text.RegularExpressions.MatchEvaluator

                If largeFont Then
                    addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFullLG)
                Else
                    addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFull)
                End If

                ' Count 1 limits the wrap to the leading run; the existing divs are left for the
                ' finishing passes.
                richTextBoxData = firstDiv.Replace(richTextBoxData, addFirstDivEval, 1)

            Else
                ' Reached with divLoc -1 or 0. Only a string with no div continues; a leading div
                ' goes straight to the finishing passes.
                If divLoc = -1 Then

                    If fontTagFound Then
                        If fontLoc > 0 Then

                            ' Text precedes the first font tag and there are line feeds, so each
                            ' line is split into a chunk and wrapped with the font seen so far.
                            If replaceHardReturnFound Then

                                ' Paragraphs holding only an empty font tag collapse to the same
                                ' empty <p></p> marker that the next line writes for each line
                                ' feed, so both kinds of break split the text alike.
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p><font[^>]*></font></p>", "<p></p>")
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "\n", "<p></p>")

                                ' The lazy pattern up to each <p cuts the text into chunks.
                                ' Replace calls the evaluator on them left to right, which lets
                                ' each evaluator read the font recorded by the chunk before it.
                                ' Text after the last marker is not followed by <p and is left as
                                ' it is.
                                Dim noHTCompare As New System.Text.RegularExpressions.Regex(".+?(?=<p)")
                                Dim matchEval As System.Text.RegularExpressions.MatchEvaluator

                                If fontFaceFound Then
                                    If fontSizeFound Then
                                        ' Seeds fontWithSize with a complete opening tag, so
                                        ' chunks before the first font tag still get arial at the
                                        ' chosen size. The face-only and size-only branches below
                                        ' do not seed it and use whatever value the member already
                                        ' holds.
                                        fontWithSize = "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & If(largeFont, "2", "1") & Chr(34) & ">"
                                        matchEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixHardReturnWthJustDiv)
                                        richTextBoxData = noHTCompare.Replace(richTextBoxData, matchEval)
                                        htmlFromTemplateFound = True
                                    Else
                                        matchEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixHardReturnWthFaceDiv)
                                        richTextBoxData = noHTCompare.Replace(richTextBoxData, matchEval)
                                        htmlFromTemplateFound = True
                                    End If

                                Else
                                    If fontSizeFound Then
                                        matchEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixHardReturnWthSizeDiv)
                                        richTextBoxData = noHTCompare.Replace(richTextBoxData, matchEval)
                                        htmlFromTemplateFound = True
                                    End If
                                End If

                                ' Removes the remaining <p></p> markers, which the chunk pattern
                                ' carries into the wrapped chunks, so only the div wrappers remain
                                ' as breaks.
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")
                            Else
                                ' No line feeds: only the text before the first font tag is
                                ' wrapped, with count 1, leaving the font tag and everything after
                                ' it as they are.
                                Dim firstDiv As New System.Text.RegularExpressions.Regex(".+?(?=<font)")
                                Dim addFirstDivEval As System.Text.RegularExpressions.MatchEvaluator

                                If largeFont Then
                                    addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFullLG)
                                Else
                                    addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFull)
                                End If

                                richTextBoxData = firstDiv.Replace(richTextBoxData, addFirstDivEval, 1)
                            End If
                        Else


                            ' A font tag that opens the string takes this path; fontLoc cannot be
                            ' -1 here because fontTagFound is True.
                            If fontLoc = 0 Then
                                If noPFound Then
                                    If replaceHardReturnFound Then

                                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p><font[^>]*></font></p>", "<p></p>")
                                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "\n", "<p></p>")

                                        Dim noHTCompare As New System.Text.RegularExpressions.Regex(".+?(?=<p)")
                                        Dim matchEval As System.Text.RegularExpressions.MatchEvaluator

                                        If fontFaceFound Then
                                            If fontSizeFound Then
                                                matchEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixHardReturnWthJustDiv)
                                                richTextBoxData = noHTCompare.Replace(richTextBoxData, matchEval)
                                                htmlFromTemplateFound = True
                                            Else
                                                matchEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixHardReturnWthFaceDiv)
                                                richTextBoxData = noHTCompare.Replace(richTextBoxData, matchEval)
                                                htmlFromTemplateFound = True
                                            End If
                                        Else
                                            If fontSizeFound Then
                                                matchEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixHardReturnWthSizeDiv)
                                                richTextBoxData = noHTCompare.Replace(richTextBoxData, matchEval)
                                                htmlFromTemplateFound = True
                                            End If
                                        End If

                                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")
                                    Else
                                        ' Without line feeds, the text before the first <p is
                                        ' wrapped in a plain div with no font tag, since that text
                                        ' starts with the input's own font tag.
                                        If pLoc > 0 Then
                                            Dim firstDiv As New System.Text.RegularExpressions.Regex(".+?(?=<p)")
                                            Dim addFirstDivEval As New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivPartial)
                                            richTextBoxData = firstDiv.Replace(richTextBoxData, addFirstDivEval, 1)
                                        End If
                                    End If
                                Else
                                    ' With no paragraphs, the first font element whose content has
                                    ' no nested tags is wrapped whole, tag included, in a plain
                                    ' div; later font elements stay as they are.
                                    Dim firstDiv As New System.Text.RegularExpressions.Regex("<font[^>]*>([^<]*)</font>")
                                    Dim addFirstDivEval As New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivPartial)
                                    richTextBoxData = firstDiv.Replace(richTextBoxData, addFirstDivEval, 1)
                                End If
                            End If
                        End If
                    Else
                        ' No div and no font tag. Each line becomes its own full div with an arial
                        ' font, and since Replace gets no count, every chunk is wrapped, not just
                        ' the first.
                        If replaceHardReturnFound Then

                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "\n", "<p></p>")

                            Dim firstDiv As New System.Text.RegularExpressions.Regex(".+?(?=<p)")
                            Dim addFirstDivEval As New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFull)
                            If largeFont Then
                                addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFullLG)
                            Else
                                addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFull)
                            End If

                            richTextBoxData = firstDiv.Replace(richTextBoxData, addFirstDivEval)

                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")
                            htmlFromTemplateFound = True
                        Else
                            ' Without line feeds only the text in front of the first <p is
                            ' wrapped. A <p at position 0, or no <p at all, leaves the string to
                            ' the finishing passes.
                            If pLoc > 0 Then
                                Dim firstDiv As New System.Text.RegularExpressions.Regex(".+?(?=<p)")
                                Dim addFirstDivEval As New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFull)
                                If largeFont Then
                                    addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFullLG)
                                Else
                                    addFirstDivEval = New System.Text.RegularExpressions.MatchEvaluator(AddressOf addFirstDivFull)
                                End If

                                richTextBoxData = firstDiv.Replace(richTextBoxData, addFirstDivEval, 1)
                            End If
                        End If
                    End If
                End If
            End If


            ' divReturnFind marks boundaries between adjacent divs, and fontDivFind marks the
            ' subset where a font closes right before the boundary; both feed the 1RETURN1 token.
            Dim divReturnFind As New System.Text.RegularExpressions.Regex("</div><div")
            Dim fontDivFind As New System.Text.RegularExpressions.Regex("</font></div><div")


            If Not htmlFromTemplateFound Then
                'We popped the first element, we need to put the commands back in the string and fill in the gaps.

                Dim fontFaceStr As New System.Text.RegularExpressions.Regex("<font face=([^>]*)")
                ' fontFaceMatch appends a size attribute after an existing face attribute.
                ' fontSizeMatch, built below from formatFontFace, inserts a face attribute after
                ' the font name when only a size exists.
                Dim fontFaceMatch As System.Text.RegularExpressions.MatchEvaluator

                ' Matches "<font" with optional spaces after the bracket. Replacing it with a
                ' literal inserts attributes while keeping the rest of the tag, so <font
                ' color="red"> becomes <font face="arial" size="1" color="red">.
                Dim fontStr As New System.Text.RegularExpressions.Regex("<( )*font")
                Dim fontSizeMatch As New System.Text.RegularExpressions.MatchEvaluator(AddressOf formatFontFace)

                If largeFont Then
                    fontFaceMatch = New System.Text.RegularExpressions.MatchEvaluator(AddressOf formatFontSizeLG)
                Else
                    fontFaceMatch = New System.Text.RegularExpressions.MatchEvaluator(AddressOf formatFontSize)
                End If

                ' noDivFound describes the original input; divs inserted by the branches above do
                ' not change it.
                If noDivFound Then

                    If fontTagFound Then

                        If fontFaceFound Then
                            If fontSizeFound Then
                                ' Face and size are already present, so the markup is only wrapped
                                ' in one flexText div.
                                richTextBoxData = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & richTextBoxData & "</div>"
                            Else
                                ' fontFaceStr stops before the closing bracket, so <font
                                ' face="verdana"> becomes <font face="verdana" size="1">, or size
                                ' 2 for largeFont, with the original > kept.
                                richTextBoxData = fontFaceStr.Replace(richTextBoxData, fontFaceMatch)
                                richTextBoxData = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & richTextBoxData & "</div>"
                            End If
                        Else
                            If fontSizeFound Then
                                richTextBoxData = fontStr.Replace(richTextBoxData, fontSizeMatch)
                                richTextBoxData = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & richTextBoxData & "</div>"
                            Else
                                If largeFont Then
                                    richTextBoxData = fontStr.Replace(richTextBoxData, "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34))
                                Else
                                    richTextBoxData = fontStr.Replace(richTextBoxData, "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34))
                                End If
                                richTextBoxData = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & richTextBoxData & "</div>"
                            End If
                        End If

                    Else
                        ' No font tag at all: the whole input goes inside a single div and an
                        ' arial font at the chosen size.
                        If largeFont Then
                            richTextBoxData = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">" & richTextBoxData & "</font></div>"
                        Else
                            richTextBoxData = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">" & richTextBoxData & "</font></div>"
                        End If
                    End If


                Else

                    If noPFound Then

                        ' fixFirstDiv appends </div> after the text before the first <p. The next
                        ' line then drops a </div> that ends the string, so the number of closing
                        ' tags stays the same while the leading part now closes ahead of the
                        ' paragraphs.
                        Dim divEnd As New System.Text.RegularExpressions.Regex(".+?(?=<p)")
                        Dim addDivEnd As New System.Text.RegularExpressions.MatchEvaluator(AddressOf fixFirstDiv)

                        richTextBoxData = divEnd.Replace(richTextBoxData, addDivEnd, 1)
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</div>(?!\s*</div>)$", "")


                    End If

                    ' With divs present, font tags are patched in place rather than wrapped again;
                    ' when face and size both exist nothing changes.
                    If fontTagFound Then

                        If fontFaceFound Then
                            If fontSizeFound Then
                                'Leave it alone
                            Else
                                richTextBoxData = fontFaceStr.Replace(richTextBoxData, fontFaceMatch)
                            End If
                        Else
                            If fontSizeFound Then
                                richTextBoxData = fontStr.Replace(richTextBoxData, fontSizeMatch)
                            Else
                                If largeFont Then
                                    richTextBoxData = fontStr.Replace(richTextBoxData, "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34))
                                Else
                                    richTextBoxData = fontStr.Replace(richTextBoxData, "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34))
                                End If
                            End If
                        End If

                    Else
                        ' The class pattern accepts letters, then at most one space or hyphen,
                        ' then letters. So class="abc def" and class="abc-def" are rewritten,
                        ' while names with digits or two spaces keep their original div.
                        If divClassFound Then
                            If largeFont Then
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & ">", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">")
                            Else
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & ">", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">")
                            End If
                        Else
                            If largeFont Then
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<( )*div([^>])*>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">")
                            Else
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<( )*div([^>])*>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & "<font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">")
                            End If
                        End If

                        ' Every closing div, allowing spaces inside the tag, now also closes the
                        ' font that the opening-tag rewrite above adds.
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "(<( )*(/)( )*div( )*>)", "</font></div>")

                    End If
                End If


                ' The paragraph rewrite depends on whether the exact <p class=" form was seen.
                ' Both branches end by turning break runs into tokens and stripping stray p tags.
                If noPFound Then
                    If pClassFound Then
                        ' Allows one space, one hyphen or nothing between p and class, so it also
                        ' catches <p-class= forms that the detection test at the top does not.
                        Dim pclassFind As New System.Text.RegularExpressions.Regex("<p(\s?|-?)class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & ">")
                        Dim pclassFindSpace As New System.Text.RegularExpressions.Regex("<p(\s?|-?)class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & ">")
                        Dim pReturnFind As New System.Text.RegularExpressions.Regex("</p>")
                        Dim fontPDivFind As New System.Text.RegularExpressions.Regex("</font><div")

                        ' Empty paragraphs are dropped first so they do not turn into empty divs.
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "></p>", "")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")

                        If fontTagFound Then
                            'We are rebuilding the group of <p> parts into divs.
                            richTextBoxData = pclassFind.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">")
                            ' Plain <p> tags and every closing p tag, with attributes or spaces,
                            ' are rewritten the same way; then divs left with no content are
                            ' removed.
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</( )*p([^>])*>", "</div>")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "></div>", "")  'empty divs
                        Else
                            ' Without font tags in the input, each paragraph also opens an arial
                            ' font, so its closing tag becomes </font></div>.
                            If largeFont Then
                                richTextBoxData = pclassFind.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">")
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">")
                            Else
                                richTextBoxData = pclassFind.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">")
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">")
                            End If
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</( )*p([^>])*>", "</font></div>")
                            ' Both size variants are removed, since only one of them can have been
                            ' written on this call.
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & "></font></div>", "") 'empty divs
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & "></font></div>", "") 'empty divs
                        End If

                        ' Whole blocks made only of br runs become tokens, longest run first;
                        ' replacing single breaks first would split "<br><br>" into two single
                        ' tokens. For example, a block holding three breaks becomes 3SPACE3 and
                        ' ends up as six br tags.
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br><br><br></font></div>", "4SPACE4")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br><br></font></div>", "3SPACE3")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br></font></div>", "2SPACE2")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br></font></div>", "1SPACE1")


                        ' Loose br runs elsewhere get the same tokens, again longest first, so
                        ' five breaks in a row become 4SPACE41SPACE1 and finally ten br tags.
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<br><br><br><br>", "4SPACE4")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<br><br><br>", "3SPACE3")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<br><br>", "2SPACE2")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<br>", "1SPACE1")

                        'If the string had text and newlines have been replaced we need to change the divs back to just the newline return
                        If divReturnFind.IsMatch(richTextBoxData) Then
                            ' When any font closes just before a div boundary, only those
                            ' boundaries get 1RETURN1; otherwise every </div><div boundary does.
                            ' For "<div>a</div><div>b</div>" the token lands once, just before the
                            ' first </div>.
                            If fontDivFind.IsMatch(richTextBoxData) Then
                                richTextBoxData = fontDivFind.Replace(richTextBoxData, "1RETURN1</font></div><div")
                            Else
                                richTextBoxData = divReturnFind.Replace(richTextBoxData, "1RETURN1</div><div")
                            End If

                        End If

                        ' Any p tags that survived, such as forms the rewrites did not match, are
                        ' stripped while their text stays.
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<( )*p([^>])*>", "")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</( )*p([^>])*>", "")


                    Else
                        ' These paragraphs have no class. Only whole-block br runs are tokenised
                        ' in this branch; loose br tags are left as they are.
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")

                        If fontTagFound Then
                            'We are rebuilding the group of <p> parts into divs.

                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</( )*p([^>])*>", "</div>")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "></div>", "") 'delete empty divs

                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br><br><br></font></div>", "4SPACE4")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br><br></font></div>", "3SPACE3")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br></font></div>", "2SPACE2")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br></font></div>", "1SPACE1")


                            ' Same boundary marking as in the classed branch, done separately in
                            ' each font case here.
                            If divReturnFind.IsMatch(richTextBoxData) Then
                                If fontDivFind.IsMatch(richTextBoxData) Then
                                    richTextBoxData = fontDivFind.Replace(richTextBoxData, "1RETURN1</font></div><div")
                                Else
                                    richTextBoxData = divReturnFind.Replace(richTextBoxData, "1RETURN1</div><div")
                                End If

                            End If
                        Else
                            If largeFont Then
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">")
                            Else
                                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p>", "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">")
                            End If
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</( )*p([^>])*>", "</font></div>")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & "></font></div>", "") 'empty divs
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & "></font></div>", "") 'empty divs

                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br><br><br></font></div>", "4SPACE4")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br><br></font></div>", "3SPACE3")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br><br></font></div>", "2SPACE2")
                            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div[^>]*><font[^>]*><br></font></div>", "1SPACE1")


                            If divReturnFind.IsMatch(richTextBoxData) Then
                                If fontDivFind.IsMatch(richTextBoxData) Then
                                    richTextBoxData = fontDivFind.Replace(richTextBoxData, "1RETURN1</font></div><div")
                                Else
                                    richTextBoxData = divReturnFind.Replace(richTextBoxData, "1RETURN1</div><div")
                                End If

                            End If

                        End If

                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<( )*p([^>])*>", "")
                        richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "</( )*p([^>])*>", "")

                    End If
                Else

                    ' No paragraphs: a classed div opening followed by br runs is replaced,
                    ' together with those breaks, by a token, while the div's closing tag stays in
                    ' place.
                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")


                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div></div>", "")
                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "></div>", "")

                    ' The class pattern also matches "flexText usr", so divs written by this
                    ' method are reduced in the same way.
                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br><br><br><br>", "4SPACE4")
                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br><br><br>", "3SPACE3")
                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br><br>", "2SPACE2")
                    richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br>", "1SPACE1")

                    If divReturnFind.IsMatch(richTextBoxData) Then
                        If fontDivFind.IsMatch(richTextBoxData) Then
                            richTextBoxData = fontDivFind.Replace(richTextBoxData, "1RETURN1</font></div><div")
                        Else
                            richTextBoxData = divReturnFind.Replace(richTextBoxData, "1RETURN1</div><div")
                        End If

                    End If

                End If

            Else
                ' After a line-feed split the chunks are already divs, so only empty blocks and
                ' leading br runs are reduced to tokens here.
                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<p></p>", "")
                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div></div>", "")
                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "></div>", "")

                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br><br><br><br>", "4SPACE4")
                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br><br><br>", "3SPACE3")
                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br><br>", "2SPACE2")
                richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "<div class=" & Chr(34) & "([a-z]|[A-Z])*(\s?|-?)([a-z]|[A-Z])*" & Chr(34) & "><br>", "1SPACE1")


                If divReturnFind.IsMatch(richTextBoxData) Then
                    If fontDivFind.IsMatch(richTextBoxData) Then
                        richTextBoxData = fontDivFind.Replace(richTextBoxData, "1RETURN1</font></div><div")
                    Else
                        richTextBoxData = divReturnFind.Replace(richTextBoxData, "1RETURN1</div><div")
                    End If

                End If
            End If

            ' Tokens are doubled on expansion, and a SPACE token directly followed by 1RETURN1
            ' absorbs that return: "2SPACE21RETURN1" gives four br, not five. These pairs must be
            ' replaced before the single tokens below, or the return would add an extra break.
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "4SPACE41RETURN1", "<br><br><br><br><br><br><br><br>")
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "3SPACE31RETURN1", "<br><br><br><br><br><br>")
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "2SPACE21RETURN1", "<br><br><br><br>")
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "1SPACE11RETURN1", "<br><br>")

            ' Leftover single tokens expand to twice their count of br tags, so 1SPACE1 gives two.
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "4SPACE4", "<br><br><br><br><br><br><br><br>")
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "3SPACE3", "<br><br><br><br><br><br>")
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "2SPACE2", "<br><br><br><br>")
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "1SPACE1", "<br><br>")
            ' A remaining return token marks a plain boundary between two blocks and becomes a
            ' single br.
            richTextBoxData = System.Text.RegularExpressions.Regex.Replace(richTextBoxData, "1RETURN1", "<br>")

            Return richTextBoxData
        Else

            Return richTextBoxData
        End If

    End Function

    ''' <summary>
    ''' Match evaluator for fontFaceStr matches, which end just before the closing bracket. It
    ''' appends size "1" whatever largeFont is passed; formatFontSizeLG supplies size 2.
    ''' </summary>
    Public Function formatFontSize(ByVal m As System.Text.RegularExpressions.Match, Optional ByVal largeFont As Boolean = False) As String
        If m.Index >= 0 Then
            Return m.ToString & " size=" & Chr(34) & "1" & Chr(34)
        Else
            Return m.ToString
        End If

    End Function

    Public Function formatFontSizeLG(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            Return m.ToString & " size=" & Chr(34) & "2" & Chr(34)
        Else
            Return m.ToString
        End If

    End Function


    ''' <summary>
    ''' Inserts face="arial" plus a space after "&lt;font", so &lt;font size="3"&gt; becomes
    ''' &lt;font face="arial"  size="3"&gt;.
    ''' </summary>
    Public Function formatFontFace(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            Return m.ToString & " face=" & Chr(34) & "arial" & Chr(34) & " "
        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Wraps the matched text, for example the run before the first tag, so "Hi" becomes a flexText
    ''' div holding &lt;font face="arial" size="1"&gt;Hi&lt;/font&gt;. addFirstDivFullLG does the
    ''' same with size 2.
    ''' </summary>
    Public Function addFirstDivFull(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            Return "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "1" & Chr(34) & ">" & m.ToString & "</font></div>"
        Else
            Return m.ToString
        End If

    End Function
    Public Function addFirstDivFullLG(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            Return "<div class=" & Chr(34) & "flexText usr" & Chr(34) & "><font face=" & Chr(34) & "arial" & Chr(34) & " size=" & Chr(34) & "2" & Chr(34) & ">" & m.ToString & "</font></div>"
        Else
            Return m.ToString
        End If

    End Function

    ''' <summary>
    ''' Wraps the match in a flexText div without a font tag, for text that already carries or
    ''' begins with its own font tag.
    ''' </summary>
    Public Function addFirstDivPartial(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            Return "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & m.ToString & "</div>"
        Else
            Return m.ToString
        End If

    End Function

    ''' <summary>
    ''' Closes the leading div; it pairs with the removal of the final &lt;/div&gt; in
    ''' scrubForRichTextBox.
    ''' </summary>
    Public Function fixFirstDiv(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            Return m.ToString & "</div>"
        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Evaluator for one line chunk when the input has both face and size. A chunk with its own
    ''' opening font tag stores that tag in fontWithSize and gets a closing font added. A chunk with
    ''' only &lt;/font&gt; continues a font opened in an earlier chunk, so the stored tag is
    ''' prefixed and the chunk's own close is reused. A chunk with neither gets the stored tag and
    ''' an added close.
    ''' </summary>
    Public Function fixHardReturnWthJustDiv(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then

            Dim outputStr As String

            If System.Text.RegularExpressions.Regex.IsMatch(m.ToString, "<font[^>]*>") Then

                'ok we have a match!
                Dim firstFont As New System.Text.RegularExpressions.Regex("<font[^>]*>")
                Dim addFirstFont As New System.Text.RegularExpressions.MatchEvaluator(AddressOf setCurrentFont)
                ' Count 1 means only the first opening tag is recorded and passed through
                ' unchanged; later tags in the same chunk do not update fontWithSize.
                outputStr = firstFont.Replace(m.ToString, addFirstFont, 1)

                outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & outputStr & "</font></div>"

                Return outputStr
            Else
                If System.Text.RegularExpressions.Regex.IsMatch(m.ToString, "</font>") Then
                    'there was no font with embedded size so we need to grab the current html size and start the string with it.
                    outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & fontWithSize & m.ToString & "</div>"

                    Return outputStr
                Else
                    'full break, set current font to missed one and add it.
                    outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & fontWithSize & m.ToString & "</font></div>"

                    Return outputStr
                End If
            End If

        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Same three cases as fixHardReturnWthJustDiv, but a tag is recognised only when size is its
    ''' first attribute, and setCurrentFontSize adds an arial face to it before storing it.
    ''' </summary>
    Public Function fixHardReturnWthSizeDiv(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then

            Dim outputStr As String

            If System.Text.RegularExpressions.Regex.IsMatch(m.ToString, "<font size=([^>]*)>") Then


                'ok we have a match!
                Dim firstFont As New System.Text.RegularExpressions.Regex("<font size=([^>]*)>")
                Dim addFirstFont As New System.Text.RegularExpressions.MatchEvaluator(AddressOf setCurrentFontSize)
                outputStr = firstFont.Replace(m.ToString, addFirstFont, 1)

                outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & outputStr & "</font></div>"

                Return outputStr
            Else
                If System.Text.RegularExpressions.Regex.IsMatch(m.ToString, "</font>") Then
                    'there was no font with embedded size so we need to grab the current html size and start the string with it.
                    outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & fontWithSize & m.ToString & "</div>"

                    Return outputStr
                Else
                    'full break, set current font to missed one and add it.
                    outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & fontWithSize & m.ToString & "</font></div>"

                    Return outputStr
                End If
            End If

        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Variant for inputs with face but no size. The face pattern stops before &gt;, so the tag
    ''' stored by setCurrentFontFace has no closing bracket, which is why the two fallback cases
    ''' append &gt; after fontWithSize. For &lt;font face="times"&gt; the chunk keeps its own &gt;,
    ''' and the stored value is &lt;font face="times" size="1".
    ''' </summary>
    Public Function fixHardReturnWthFaceDiv(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then

            Dim outputStr As String

            If System.Text.RegularExpressions.Regex.IsMatch(m.ToString, "<font face=([^>]*)") Then

                'ok we have a match!
                Dim firstFont As New System.Text.RegularExpressions.Regex("<font face=([^>]*)")
                Dim addFirstFont As New System.Text.RegularExpressions.MatchEvaluator(AddressOf setCurrentFontFace)
                outputStr = firstFont.Replace(m.ToString, addFirstFont, 1)

                outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & outputStr & "</font></div>"

                Return outputStr
            Else
                If System.Text.RegularExpressions.Regex.IsMatch(m.ToString, "</font>") Then
                    'there was no font with embedded size so we need to grab the current html size and start the string with it.
                    outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & fontWithSize & ">" & m.ToString & "</div>"

                    Return outputStr
                Else
                    'full break, set current font to missed one and add it.
                    outputStr = "<div class=" & Chr(34) & "flexText usr" & Chr(34) & ">" & fontWithSize & ">" & m.ToString & "</font></div>"

                    Return outputStr
                End If
            End If

        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Records the whole matched opening tag as the font for following chunks and returns it
    ''' unchanged.
    ''' </summary>
    Public Function setCurrentFont(ByVal m As System.Text.RegularExpressions.Match) As String
        If m.Index >= 0 Then
            fontWithSize = m.ToString
            Return m.ToString
        Else
            Return m.ToString
        End If
    End Function


    ''' <summary>
    ''' Turns a size-first tag such as &lt;font size="3"&gt; into &lt;font face="arial"
    ''' size="3"&gt;, stores that as the font for following chunks, and returns it as the
    ''' replacement.
    ''' </summary>
    Public Function setCurrentFontSize(ByVal m As System.Text.RegularExpressions.Match) As String
        Dim outputStr As String = ""

        If m.Index >= 0 Then


            'This is the face attribute is not always first so we switch it up to be first.
            Dim fontFaceStr As New System.Text.RegularExpressions.Regex("<( )*font")
            Dim fontFaceMatch As System.Text.RegularExpressions.MatchEvaluator
            fontFaceMatch = New System.Text.RegularExpressions.MatchEvaluator(AddressOf formatFontFace)

            outputStr = fontFaceStr.Replace(m.ToString, fontFaceMatch)

            fontWithSize = outputStr
            Return outputStr

        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Appends size "1" to a face-only tag fragment, regardless of largeFont, and stores it; the
    ''' fragment still lacks its closing bracket, which the text after the match supplies.
    ''' </summary>
    Public Function setCurrentFontFace(ByVal m As System.Text.RegularExpressions.Match) As String
        Dim outputStr As String = ""
        If m.Index >= 0 Then

            outputStr = m.ToString() & " size=" & Chr(34) & "1" & Chr(34)

            fontWithSize = outputStr
            Return outputStr

        Else
            Return m.ToString
        End If
    End Function

    ''' <summary>
    ''' Frame 1 of the stack trace is the method that called DBSafe, and its declaring class name,
    ''' lower-cased, is compared with "reportingmanager". Only that class gets bAllowDBColumns set
    ''' to True; a call made through a helper in another class is judged by the helper's class.
    ''' </summary>
    Public Function DBSafe(ByVal sParam As String) As String
        '' make a generic call to figure out what our session security should be.
        Dim t As New System.Diagnostics.StackTrace
        Dim sFunction As String = t.GetFrame(1).GetMethod().DeclaringType.Name.ToLower
        Dim bAllowDBColumns As Boolean = False

        Select Case sFunction
            Case "reportingmanager"
                bAllowDBColumns = True
        End Select

        ' OverrideBlank runs before the length check, and scrubFreeSQLParameter only sees
        ' non-empty values; an empty result is returned as OverrideBlank produced it.
        sParam = OverrideBlank(sParam)
        If sParam.Length > 0 Then
            sParam = scrubFreeSQLParameter(sParam, bAllowDBColumns)
        End If
        Return sParam
    End Function

#End Region

End Class
