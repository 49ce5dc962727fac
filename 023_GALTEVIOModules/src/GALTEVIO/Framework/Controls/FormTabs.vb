' Renders a page header as HTML: a breadcrumb band with an optional project-number lookup, then a
' strip of tabs and an action bar. Callers set the public fields and call AddCrumb, AddTab,
' AddSelectedTab and AddAction before rendering, and Render writes each list in the order its
' items were added. Crumb links, unselected tabs and actions without their own script navigate by
' calling a page-level checkDirty function with their target. The GO button submits through a
' SubmitCheckDirty script written inline. With no tabs and no actions, a single line row replaces
' the strip.
Imports GALTEVIO.Modules
Namespace Global.GALTEVIO.Framework.Controls
Public Class FormTabs
    Inherits System.Web.UI.Control

    Private arrTabs As New ArrayList
    Private arrActions As New ArrayList
    ''' <summary>
    ''' The theme number is written into image folder paths such as "../images/0/list.gif".
    ''' </summary>
    Public Theme As Int16 = 0
    ''' <summary>
    ''' This value is appended to the "cookiecrumb" CSS class name in every band cell, so it selects
    ''' the band's style.
    ''' </summary>
    Public CCSection As CCSection
    ''' <summary>
    ''' Shows the project text box, the lookup icon and the GO button. On its own it also makes the
    ''' breadcrumb band render even when there are no crumbs.
    ''' </summary>
    Public ShowProjectLookup As Boolean
    ''' <summary>
    ''' Pixel width of the spacer images that set the header's minimum width.
    ''' </summary>
    Public TabSectionWidth As Long = 800
    Public ProjectNumber As String = ""

#Region "Cookie Crumb Section"
    ''' <summary>
    ''' Crumbs are kept in the order they were added; the last one always renders as bold plain
    ''' text, never as a link.
    ''' </summary>
    Private Items As New ArrayList
    Dim Views As New ArrayList
    ''' <summary>
    ''' An empty URL makes the crumb plain text instead of a link, unless it is the last crumb,
    ''' which is bold either way.
    ''' </summary>
    Public Sub AddCrumb(ByVal Caption As String, Optional ByVal URL As String = "")

        Dim CrumbNew As New CookieCrumbItem

        With CrumbNew
            .Caption = Caption
            .URL = URL
        End With
        Items.Add(CrumbNew)

    End Sub
#End Region

    Private Shared Function ScriptArgument(ByVal Value As String) As String
        Return System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(Value).Replace("%", "\u0025"))
    End Function

    ''' <summary>
    ''' A selected tab renders as plain text with the tab_selected class and no link, so its empty
    ''' HRef is never read.
    ''' </summary>
    Public Sub AddSelectedTab(ByVal Label As String, Optional ByVal Width As Integer = 80)

        Dim tabnew As New Tab

        With tabnew
            .Label = Label
            .Width = Width
            .Selected = True
            .HRef = ""
        End With

        arrTabs.Add(tabnew)

    End Sub

    ''' <summary>
    ''' HRef defaults to "#" and is passed to checkDirty only while the tab is unselected; passing
    ''' Selected=True gives the same output as AddSelectedTab.
    ''' </summary>
    Public Sub AddTab(ByVal Label As String, Optional ByVal HRef As String = "#", Optional ByVal Width As Integer = 80, Optional ByVal Selected As Boolean = False)

        Dim tabnew As New Tab

        With tabnew
            .Label = Label
            .Selected = Selected
            .Width = Width
            .HRef = HRef
        End With

        arrTabs.Add(tabnew)

    End Sub

    ''' <summary>
    ''' With no OnClick, the action calls checkDirty with HRef. With an OnClick, that script runs as
    ''' given and HRef becomes the anchor's href, or "#" when HRef is empty.
    ''' </summary>
    Public Sub AddAction(ByVal Label As String, Optional ByVal OnClick As String = "", Optional ByVal HRef As String = "#")

        Dim actnew As New Action

        actnew.Label = Label
        actnew.HRef = HRef
        actnew.OnClick = OnClick
        arrActions.Add(actnew)

    End Sub

    Protected Overrides Sub Render(ByVal oTextWriter As System.Web.UI.HtmlTextWriter)

        ' One Int16 index is shared by the crumb, tab and action loops, so each list's Count - 1
        ' must fit in Int16.
        Dim IteratorInt16 As Int16

        With oTextWriter

            ' Without a lookup and without crumbs, only a 10-pixel-high spacer row is written,
            ' which keeps the header's width.
            If ShowProjectLookup Or Items.Count > 0 Then

                .Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">")
                ' An 8-pixel-high spacer, TabSectionWidth wide, pads the top of the band; hovering
                ' it calls a page-level HoverOut function.
                .Write("<tr><td onmouseover=""HoverOut();"" class=""cookiecrumb" & CCSection & """><img src=""../images/blank.gif"" height=8 width=" & TabSectionWidth & "></td></tr>")
                .Write("<tr><td class=""cookiecrumb" & CCSection & """ width=""0%"">")

                .Write("<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr>")

                If ShowProjectLookup Then

                    ' SubmitCheckDirty sets PostAction to its argument and submits the first form.
                    ' When the page-level IsDirty is 1 and the form has no noprompt field, it asks
                    ' first, and answering yes submits without setting PostAction.
                    .Write("<script language=""JavaScript1.2"">")
                    .Write("function SubmitCheckDirty(Action){")
                    .Write("if (IsDirty==1 && document.forms[0].noprompt==undefined){")
                    .Write("    if (confirm(""Do you want to save your changes ?""))")
                    .Write("        { document.forms[0].submit(); }")
                    .Write("        else")
                    .Write("            {")
                    .Write("            document.forms[0].PostAction.value=Action;")
                    .Write("            document.forms[0].submit();")
                    .Write("            }")
                    .Write("    } else")
                    .Write("        {")
                    .Write("        document.forms[0].PostAction.value=Action;")
                    .Write("        document.forms[0].submit();")
                    .Write("        }")
                    .Write("    }")
                    .Write("</script>")
                    .Write("<td class=""cookiecrumb" & CCSection & """>&nbsp;&nbsp;Project&nbsp;:&nbsp;</td>")
                    ' The text box is named PN and shows ProjectNumber, trimmed and
                    ' attribute-encoded.
                    .Write("<td class=""cookiecrumb" & CCSection & """><input type=""text"" Size=30 name=PN class=""textbox"" value=""" & System.Web.HttpUtility.HtmlAttributeEncode(ProjectNumber.Trim()) & """></td>")
                    .Write("<td class=""cookiecrumb" & CCSection & """><a href=""javascript:PNLookup();""><img align=middle src=""../images/" & Theme & "/list.gif"" border=0></a> </td>")
                    ' GO runs SubmitCheckDirty('GO'), so the post carries PostAction=GO unless the
                    ' save prompt is accepted.
                    .Write("<td class=""cookiecrumb" & CCSection & """>&nbsp;<input type=button value=""GO"" onclick=""SubmitCheckDirty('GO');"" class=""button"" name=CommandButton src=""../images/" & Theme & "/find.gif""></td>")

                End If

                If Items.Count > 0 Then

                    ' After the lookup cells, crumbs follow with two spaces of padding. Without a
                    ' lookup, an 11-pixel spacer cell indents them to match the tab strip's
                    ' leading spacer.
                    If ShowProjectLookup Then
                        .Write("<td class=""cookiecrumb" & CCSection & """>&nbsp;&nbsp;")
                    Else
                        .Write("<td height=""20""><img src=""../images/blank.gif"" width=""11"" height=""1""></td><td class=""cookiecrumb" & CCSection & """>")
                    End If

                    For IteratorInt16 = 0 To Items.Count - 1
                        ' Every crumb but the last is followed by a slash; e.g. Home (with a URL),
                        ' Orders (no URL), Edit renders as a Home link / Orders / bold Edit.
                        If IteratorInt16 < Items.Count - 1 Then
                            ' Items is an untyped ArrayList, so url and caption are resolved on
                            ' CookieCrumbItem by late binding.
                            If Len(Items(IteratorInt16).url) > 0 Then
                                .Write("<a class=""cookiecrumb" & CCSection & """ href=""javascript:checkDirty('" & ScriptArgument(Items(IteratorInt16).url) & "');"">" & System.Web.HttpUtility.HtmlEncode(Items(IteratorInt16).caption) & "</a>")
                            Else
                                .Write(System.Web.HttpUtility.HtmlEncode(Items(IteratorInt16).caption))
                            End If
                            .Write("&nbsp;/&nbsp;")
                        Else
                            .Write("<b>" & System.Web.HttpUtility.HtmlEncode(Items(IteratorInt16).caption) & "</b>")
                        End If
                    Next IteratorInt16

                    .Write("</td>")
                End If

                .Write("</tr></table>")
                .WriteLine("</td></tr><tr><td class=""cookiecrumb" & CCSection & """><img src=""../images/blank.gif"" height=8 width=" & TabSectionWidth & "></td></tr></table>")

            Else

                .Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td class=""cookiecrumb" & CCSection & """>")
                .Write("<img src=""../images/blank.gif"" width=" & TabSectionWidth & " height=""10"">")
                .WriteLine("</td></tr></table>")

            End If

        End With

        ' Tabs and actions share one strip; if both lists are empty, a 1-pixel line row is written
        ' instead.
        If arrTabs.Count > 0 Or arrActions.Count > 0 Then
            With oTextWriter
                .Write("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td class=""cookiecrumb" & CCSection & """>")
                .Write("<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr>")
                If arrTabs.Count > 0 Then
                    .Write("<td height=""20"" class=bottomline><img src=""../images/blank.gif"" width=""11"" height=""1""></td>")
                    For IteratorInt16 = 0 To arrTabs.Count - 1
                        Dim tabnew As Tab = arrTabs.Item(IteratorInt16)
                        If tabnew.Selected Then
                            ' Tab labels are written as raw HTML, while hrefs pass through
                            ' ScriptArgument.
                            .Write("<td nowrap class=""tab_selected"">&nbsp;&nbsp;" & tabnew.Label & "&nbsp;&nbsp;</td>")
                        Else
                            ' Unselected tabs swap between the tab and tab_hover classes on mouse
                            ' over. They navigate only through checkDirty, because the anchor has
                            ' no href.
                            .Write("<td nowrap class=""tab"" onmouseover=""this.className='tab_hover';"" onmouseout=""this.className='tab';"">&nbsp;&nbsp;")
                            .Write("<a onclick=""checkDirty('" & ScriptArgument(tabnew.HRef) & "');"">" & tabnew.Label & "</a>&nbsp;&nbsp;</td>")
                        End If
                        ' A 2-pixel bottomline spacer goes between tabs, with none after the last
                        ' tab.
                        If IteratorInt16 < arrTabs.Count - 1 Then .Write("<td class=bottomline><img src=""../images/blank.gif"" width=""2"" height=""1""></td>")
                    Next IteratorInt16
                End If

                If arrActions.Count > 0 Then
                    ' A 14-pixel bottomline spacer leads the action bar, whether or not tabs come
                    ' before it.
                    .Write("<td height=""20"" class=bottomline><img src=""../images/blank.gif"" width=""14"" height=""1""></td>")
                    .Write("<td align=""left"" valign=""middle"" nowrap class=""actionbar"">&nbsp;&nbsp;Actions:&nbsp;&nbsp;")
                    For IteratorInt16 = 0 To arrActions.Count - 1
                        Dim actnew As Action = arrActions.Item(IteratorInt16)
                        ' Len treats a Nothing OnClick as empty, so such actions call checkDirty
                        ' with their HRef.
                        If Len(actnew.OnClick) = 0 Then
                            .Write("&nbsp;<a href=""#"" onclick=""checkDirty('" & ScriptArgument(actnew.HRef) & "');"" class=""action""")
                        Else
                            ' An empty HRef falls back to "#", so the anchor still has a target
                            ' while the custom script runs.
                            If actnew.HRef.Length > 0 Then
                                .Write("&nbsp;<a href=""" & actnew.HRef & """ class=""action""")
                            Else
                                .Write("&nbsp;<a href=""#"" class=""action""")
                            End If
                            .Write(" onclick=""" & actnew.OnClick & """ ")
                        End If
                        .Write(">" & actnew.Label & "</a>&nbsp;")
                        ' Actions are separated by "|", with none after the last action.
                        If IteratorInt16 < arrActions.Count - 1 Then .Write("|")
                    Next IteratorInt16
                    .Write("&nbsp;&nbsp;</td>")
                End If
                ' A final full-width bottomline cell carries the underline across the rest of the
                ' row.
                .Write("<td class=bottomline width=""100%""><img src=""../images/blank.gif"" width=""1"" height=""1""></td>")
                .WriteLine("</tr></table></td></tr></table>")
            End With

        Else
            oTextWriter.WriteLine("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td class=""line""><img src=""../images/blank.gif"" width=1 height=""1""></td></tr></table>")

        End If

    End Sub

End Class
End Namespace
