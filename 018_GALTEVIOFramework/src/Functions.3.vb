' Helpers on the partial Functions class for security settings, charge back codes, calendar
' attendance, entity links and purchase markup, each working through stored procedures called via
' d. Each database method resets the shared parameter list before adding its own parameters, so
' these calls must not be interleaved with another pending call on d. The two markup functions
' pick a source from the project's GetMarkupFrom setting and record it in MarkupMode before
' reading the rate. GetLinks builds HTML table markup from link rows and routes URL values through
' GetLinkHref before writing them into an href.
Imports System.IO
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports System.Text
Imports log4net
Imports WebsitesScreenshot.com.websitesscreenshot.service
Imports System.DirectoryServices
Imports GALTEVIO.Framework.Enums

Partial Public Class Functions


#Region " Security Functions "

    ''' <summary>
    ''' Builds a list of password rules for the company's preference row, one rule per line joined
    ''' with vbNewLine, or an empty string when no rule is on. Each flag turns its line on only when
    ''' it equals 1, and the minimum length line appears when PwdMinLength is above 0. For example,
    ''' with only PwdRequireNumbers = 1 and PwdMinLength = 8, the result is the numbers line, a line
    ''' break, then "The password should be at least 8 characters long."
    ''' </summary>
    Public Function getCompanyPwdOptions(ByVal companyKey As Long) As String

        Dim row As DataRow = GetPreferenceRow(companyKey)

        Dim result As String = ""

        If u.OverrideNull(row("PwdRequireNumbers"), 0L) = 1 Then
            result = "Passwords must include at least one number."
        End If

        If u.OverrideNull(row("PwdRequireLetters"), 0L) = 1 Then
            ' The length check puts a separator only between lines, so there is never a leading
            ' line break; each later rule repeats this pattern.
            If result.Length > 0 Then
                result &= vbNewLine & "Passwords must include at least one letter."
            Else
                result = "Passwords must include at least one letter."
            End If
        End If

        If u.OverrideNull(row("PwdRequireSpecialChars"), 0L) = 1 Then
            If result.Length > 0 Then
                result &= vbNewLine & "Passwords must include at least one special (non-alphanumeric) character (e.g. ""#"", ""@"", ""$"", etc.)."
            Else
                result = "Passwords must include at least one special (non-alphanumeric) character (e.g. ""#"", ""@"", ""$"", etc.)."
            End If
        End If

        If u.OverrideNull(row("PwdRequireCapital"), 0L) = 1 Then
            If result.Length > 0 Then
                result &= vbNewLine & "Password must include at least one capital letter."
            Else
                result = "Password must include at least one capital letter."
            End If
        End If

        If u.OverrideNull(row("PwdRequireLowerCase"), 0L) = 1 Then
            If result.Length > 0 Then
                result &= vbNewLine & "Passwords must include at least one lower case letter."
            Else
                result = "Passwords must include at least one lower case letter."
            End If
        End If

        If u.OverrideNull(row("PwdNotSimilarToUserID"), 0L) = 1 Then
            If result.Length > 0 Then
                result &= vbNewLine & "Passwords may not be similar to the User ID."
            Else
                result = "Passwords may not be similar to the User ID."
            End If
        End If

        ' The length is read once through OverrideNull for the test, but the raw column value is
        ' used in the text.
        If u.OverrideNull(row("PwdMinLength"), 0L) > 0 Then
            If result.Length > 0 Then
                result &= vbNewLine & "The password should be at least " & row("PwdMinLength").ToString & " characters long."
            Else
                result = "The password should be at least " & row("PwdMinLength").ToString & " characters long."
            End If
        End If

        Return result

    End Function
    ''' <summary>
    ''' Logs each mapped directory attribute, then passes the user ID, company key and attribute
    ''' values to sptUserGetBySSO and returns its row. Attribute names come from the SSO settings
    ''' row, and oLDAP is late bound, so GetAttribute is resolved at run time. An exception while
    ''' reading attributes or building parameters is logged with its stack trace and gives Nothing,
    ''' but the procedure call itself sits outside the Try.
    ''' </summary>
    Private Function updateSSOUser(ByVal userID As String, ByVal ssoSettings As DataRow, ByVal oLDAP As Object) As DataRow

        Try
            u.logDebug("[LDAP/SSO] @UserID '" & userID & "'")
            u.logDebug("[LDAP/SSO] @FirstName '" & ssoSettings("LDAPFirstNameAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPFirstNameAttr"))) & "'")
            u.logDebug("[LDAP/SSO] @LastName '" & ssoSettings("LDAPLastNameAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPLastNameAttr"))) & "'")
            u.logDebug("[LDAP/SSO] @Email '" & ssoSettings("LDAPEmailAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPEmailAttr"))) & "'")
            u.logDebug("[LDAP/SSO] @Phone '" & ssoSettings("LDAPPhoneAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPPhoneAttr"))) & "'")
            u.logDebug("[LDAP/SSO] @Country '" & ssoSettings("LDAPCountryAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPCountryAttr"))) & "'")
            u.logDebug("[LDAP/SSO] @SecurityGroupName '" & ssoSettings("LDAPSecurityGroupAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPSecurityGroupAttr"))) & "'")
            u.logDebug("[LDAP/SSO] @CompanyName '" & ssoSettings("LDAPClientAttr") & "' = '" & oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPClientAttr"))) & "'")
            ' The parameter list is reset here, after the logging, so only the seven values below
            ' are sent with the user ID.
            d.RemoveParameters()
            d.AddParameter("@UserID", userID)
            d.AddParameter("@CompanyKey", ssoSettings("CompanyKey"))
            d.AddParameter("@FirstName", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPFirstNameAttr")))))
            d.AddParameter("@LastName", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPLastNameAttr")))))
            d.AddParameter("@Email", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPEmailAttr")))))
            d.AddParameter("@Phone", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPPhoneAttr")))))
            d.AddParameter("@Country", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPCountryAttr")))))
            d.AddParameter("@SecurityGroupName", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPSecurityGroupAttr")))))
            d.AddParameter("@CompanyName", u.DBValue(oLDAP.GetAttribute(u.OverrideNull(ssoSettings("LDAPClientAttr")))))
        Catch ex As Exception
            u.logDebug("[LDAP/SSO] Calling updateSSOUser")
            u.logDebug(ex.StackTrace)
            Return Nothing
        End Try
        Return d.ExecuteDataRow("sptUserGetBySSO")
    End Function
    ''' <summary>
    ''' Returns the text before the first dot, or the whole string when it has no dot; for example
    ''' "abc.def.ghi" gives "abc".
    ''' </summary>
    Private Function getSSOURLPrefix(ByVal url As String) As String
        If url.IndexOf(".") < 0 Then
            Return url
        Else
            Return url.Substring(0, url.IndexOf("."))
        End If
    End Function

#End Region

#Region " Charge Back Functions "

    ''' <summary>
    ''' Returns 0 unless sptCBCodeValidateExternal reports 1 for the code. With a valid code and
    ''' Type "PRIVEBEX", it returns 1, or, when AddToDB is True, whatever ReturnValue
    ''' sptCBCodeValidate produces after the code is sent with Active = 1.
    ''' </summary>
    Public Function ValidateChargeBack(ByVal CompanyKey As Long, ByVal Type As String, ByVal Code As String, Optional ByVal AddToDB As Boolean = False) As Long
        Dim result As Long

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@CBCode", Code)
        d.ExecNonQuery("sptCBCodeValidateExternal")

        If d.ReturnValue <> 1 Then
            result = 0 'Not a PRIVEBEX code OR inactive
        Else
            ' Only "PRIVEBEX" sets a result. Any other Type leaves result at its default of 0 even
            ' for a valid code.
            Select Case Type
                Case "PRIVEBEX"

                    If AddToDB = True Then
                        d.RemoveParameters()
                        d.AddParameter("@CBCode", Code)
                        d.AddParameter("@CompanyKey", CompanyKey)
                        d.AddParameter("@Active", 1L)
                        d.ExecNonQuery("sptCBCodeValidate")
                        result = d.ReturnValue
                    Else
                        result = 1 'Valid PRIVEBEX code
                    End If
            End Select
        End If

        Return result

    End Function

#End Region

#Region " Calendar Functions "

    ''' <summary>
    ''' Decides whether an event counts for the user from its level, visibility and flags, where 1
    ''' means true for each Short flag. Company events (level 1) and private events depend only on
    ''' Attendee. Public personal events (level 2) also accept IsAssigned = 1, but only in the
    ''' calendar view; public events for all (level 3) are always true in the calendar view. Any
    ''' other level gives False.
    ''' </summary>
    Public Function IsAttendee(ByVal EventLevel As Short, ByVal Visibility As Short, ByVal IsAssigned As Short, ByVal Attendee As Short, Optional ByVal CalendarView As Boolean = True) As Boolean

        Dim result As Boolean = False

        If EventLevel = 1 Then    'COMPANY
            If Attendee = 1 Then
                result = True
            End If
        ElseIf EventLevel = 2 Then    'PERSONAL
            If Visibility = 1 Then  'PUBLIC
                ' Example: level 2, Visibility 1, Attendee 0, IsAssigned 1 gives True when
                ' CalendarView is True and False when it is False.
                If CalendarView = True Then
                    If Attendee = 1 Or IsAssigned = 1 Then
                        result = True
                    End If
                Else
                    If Attendee = 1 Then
                        result = True
                    Else
                        result = False
                    End If
                End If
            Else    'PRIVATE
                If Attendee = 1 Then
                    result = True
                End If
            End If
        ElseIf EventLevel = 3 Then    'ALL
            If Visibility = 1 Then  'PUBLIC
                If CalendarView = True Then
                    result = True
                Else
                    If Attendee = 1 Then
                        result = True
                    Else
                        result = False
                    End If
                End If
            Else    'PRIVATE
                If Attendee = 1 Then
                    result = True
                End If
            End If
        End If

        Return result

    End Function

#End Region

#Region " Link Functions "

    ''' <summary>
    ''' Loads links for the entity through sptLinkGetEntityLinks and returns an HTML table with one
    ''' row per link, or an empty string when none are found. A non-empty EditLinks adds a leading
    ''' delete icon per row that points back to the current page with EditLinks and the row's
    ''' LinkKey as its query. The Theme number picks the icon folder, and CSS is the class for every
    ''' cell.
    ''' </summary>
    Public Function GetLinks(ByVal Entity As String, ByVal EntityKey As Long, ByVal Theme As Long, Optional ByVal EditLinks As String = "", Optional ByVal CSS As String = "formlabel") As String

        Dim sb As New StringBuilder()
        Dim row As DataRowView
        Dim lnk As String = ""

        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", Entity)
        d.AddParameter("@EntityKey", EntityKey)

        Dim view As DataView = d.ExecuteDataView("sptLinkGetEntityLinks")

        If EditLinks.Length > 0 Then
            ' Only the path is kept, so the delete link carries no query string from the current
            ' request apart from what EditLinks supplies.
            lnk = Current.Request.Url.AbsolutePath
        End If

        If d.Populated Then

            sb.Append("<table cellpadding=0 cellspacing=0 border=0 width=""100%"">")

            For Each row In view

                sb.Append("<tr>")

                If EditLinks.Length > 0 Then
                    sb.Append("<td class=""" & CSS & """ width=""1%""><a href=""" & u.BuildLink(lnk, EditLinks & "&LinkKey=" & row("LinkKey"), False) & """><img src=""../images/" & Theme & "/icon_delete.gif"" border=0 align=absmiddle></a></td>")
                End If

                ' A null Type becomes 4, which matches no case, so such a row renders as an empty
                ' table row (apart from any delete cell).
                Select Case u.OverrideNull(row("Type"), 4L)
                    Case 1   'FILE
                        sb.Append("<td class=""" & CSS & """ width=""1%""><a target='_blank' href=""" & u.BuildLink("../da/file_download.aspx", "FileKey=" & row("FileKey"), False) & """><img src=""../images/" & Theme & "/icon_view.gif"" border=0 align=absmiddle></a></td>")
                        ' Display names are HTML encoded before being written into the cell text.
                        sb.Append("<td class=""" & CSS & """ width=""100%"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("FileName"))) & "</td>")
                    Case 2  'URL
                        sb.Append("<td class=""" & CSS & """ width=""1%""><a href=""")
                        ' The stored URL is not written directly; GetLinkHref normalises its
                        ' scheme and encodes it for use inside the href attribute.
                        sb.Append(GetLinkHref(Convert.ToString(row("URL"))))
                        sb.Append(""" target='_blank'><img src=""../images/" & Theme & "/icon_view.gif"" border=0 align=absmiddle></a></td>")
                        sb.Append("<td class=""" & CSS & """ width=""100%"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("URLName"))) & "</td>")
                    Case 3  'FORM
                        sb.Append("<td class=""" & CSS & """ width=""1%""><a href=""" & u.BuildLink("../forms/form_detail.aspx", "FormKey=" & row("FormKey") & "&FormDefKey=" & row("FormDefKey"), False) & """ target=_blank><img src=""../images/" & Theme & "/icon_view.gif"" border=0 align=absmiddle></a></td>")
                        sb.Append("<td class=""" & CSS & """ width=""100%"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(row("Subject"))) & "</td>")
                End Select

                sb.Append("</tr>")

            Next

            sb.Append("</table>")

            ' The view is disposed only when rows were found; the reference is cleared in both
            ' cases.
            view.Dispose()

        End If

        view = Nothing

        Return sb.ToString

    End Function

    Private Function GetLinkHref(ByVal url As String) As String
        Dim href As String = url
        Dim schemeEnd As Integer = href.IndexOf("://", StringComparison.Ordinal)
        If schemeEnd < 0 Then
            href = "http://" & href
        Else
            Dim scheme As String = href.Substring(0, schemeEnd).Trim().ToLowerInvariant()
            If Not Uri.CheckSchemeName(scheme) OrElse scheme = "javascript" OrElse scheme = "vbscript" OrElse scheme = "data" Then
                href = "http://" & href
            End If
        End If
        Return System.Web.HttpUtility.HtmlEncode(href)
    End Function

    ''' <summary>
    ''' Removes a single link by its key through sptLinkRemoveLink.
    ''' </summary>
    Public Sub DeleteLink(ByVal LinkKey As Long)

        d.RemoveParameters()
        d.AddParameter("@LinkKey", SqlDbType.Int, LinkKey)
        d.ExecNonQuery("sptLinkRemoveLink")

    End Sub

    ''' <summary>
    ''' Removes every link attached to the given entity and key through sptLinkDeleteEntity.
    ''' </summary>
    Public Sub DeleteLinks(ByVal Entity As String, ByVal EntityKey As Long)

        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, Entity)
        d.AddParameter("@EntityKey", SqlDbType.Int, EntityKey)
        d.ExecNonQuery("sptLinkDeleteEntity")

    End Sub

#End Region

#Region " Purchase Order Functions "

    ''' <summary>
    ''' Returns the markup for a purchase line, choosing the source from the project's GetMarkupFrom
    ''' value (1 client, 2 project, 3 item, 4 rate sheet, 5 task, with 5 used when it is null).
    ''' Without a project, the mode is 3, so the markup comes from the item. Because the return type
    ''' is Double, each Return Nothing gives 0, so empty IDs and failed lookups all yield 0, while
    ''' an unknown mode gives -1.
    ''' </summary>
    Public Function GetPurchaseMarkup(ByVal CompanyKey As Long, ByVal ProjectKey As Long, ByVal TaskID As String, ByVal ItemID As String, Optional ByVal itemType As ItemType = ItemType.Purchase) As Double

        Dim GetMarkupFrom As Short
        Dim row As DataRow = Nothing
        Dim row2 As DataRow
        Dim Key As Long

        If ProjectKey > 0 Then
            row = GetProjectRow(ProjectKey)
            GetMarkupFrom = u.OverrideNull(row("GetMarkupFrom"), 5L)
        Else
            GetMarkupFrom = 3
        End If

        ' The chosen mode is stored before any lookup, so MarkupMode is set even when the function
        ' then returns 0.
        MarkupMode = GetMarkupFrom

        Select Case GetMarkupFrom
            Case 1  'Get from Client
                ' Row is only filled when ProjectKey > 0, which is the only way to reach modes 1,
                ' 2, 4 and 5.
                If u.OverrideNull(row("ClientKey"), 0L) = 0 Then
                    Return Nothing

                Else
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", row("ClientKey"))
                    row2 = d.ExecuteDataRow("sptCompanyGet")
                    Return u.OverrideNull(row2("ItemMarkup"), 0.0, 4)

                End If

            Case 2  'Get from Project
                Return u.OverrideNull(row("ItemMarkup"), 0.0, 4)

            Case 3 ' Get from Item
                'return 0 when ItemID is empty or info is not found.
                If ItemID.Length = 0 Then Return Nothing

                Key = ValidItemID(CompanyKey, ItemID, itemType, 0L)

                If Key = 0 Then
                    Return Nothing
                End If

                d.RemoveParameters()
                d.AddParameter("@ItemKey", Key)

                row2 = d.ExecuteDataRow("sptItemGet")

                Return u.OverrideNull(row2("Markup"), 0.0, 4)

            Case 4 ' Get from RateSheet
                If ItemID.Length = 0 Then Return Nothing

                ' The rate sheet mode needs both an item ID and a rate sheet on the project;
                ' otherwise the result is 0.
                If u.OverrideNull(row("ItemRateSheetKey"), 0L) > 0 Then
                    Key = ValidItemID(CompanyKey, ItemID, itemType, 0L)

                    If Key = 0 Then
                        Return Nothing
                    End If

                    d.RemoveParameters()
                    d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, row("ItemRateSheetKey"))
                    d.AddParameter("@ItemKey", SqlDbType.Int, Key)

                    row2 = d.ExecuteDataRow("sptItemRateSheetDetailGetRate")
                    If row2 Is Nothing Then Return Nothing

                    ' When the rate sheet detail has UseUnitRate set, its UnitRate is returned in
                    ' place of the markup.
                    If u.OverrideNull(row2("UseUnitRate"), 0L) = 0 Then
                        Return u.OverrideNull(row2("Markup"), 0.0, 4)
                    Else
                        Return u.OverrideNull(row2("UnitRate"), 0.0, 4)
                    End If

                Else
                    Return Nothing
                End If


            Case 5  'Get from Task
                'Return 0 if taskId is empty or info not found
                If TaskID.Length = 0 Then Return Nothing

                ' The task is resolved within the project using the BudgetOnly restriction before
                ' its markup is read.
                Key = ValidTask(ProjectKey, TaskID, TaskRestriction.BudgetOnly, -1L)

                If Key = 0 Then
                    Return Nothing
                End If

                d.RemoveParameters()
                d.AddParameter("@TaskKey", Key)
                row2 = d.ExecuteDataRow("sptTaskGet")

                Return u.OverrideNull(row2("Markup"), 0.0, 4)

            Case Else
                Return -1D
        End Select

    End Function

    ''' <summary>
    ''' Returns the unit rate of a purchase item by ID, or 0 when the ID is empty or does not match
    ''' an item.
    ''' </summary>
    Public Function GetPurchaseUnitRate(ByVal CompanyKey As Long, ByVal ItemID As String) As Double

        Dim row2 As DataRow
        Dim Key As Long

        If ItemID.Length = 0 Then
            Return Nothing
        End If

        Key = ValidItemID(CompanyKey, ItemID, ItemType.Purchase, 0L)

        If Key = 0 Then
            Return Nothing
        End If

        d.RemoveParameters()
        d.AddParameter("@ItemKey", Key)
        row2 = d.ExecuteDataRow("sptItemGet")

        Return u.OverrideNull(row2("UnitRate"), 0.0, 4)

    End Function

    ''' <summary>
    ''' Loads one purchase order detail together with its order header columns through a
    ''' parameterised text query, so the key is never placed into the SQL text.
    ''' </summary>
    Public Function GetPurchaseOrderDetailRow(ByVal PurchaseOrderDetailKey As Long) As DataRow

        Dim PurchaseOrderStr As String = "SELECT * FROM tPurchaseOrder po (nolock) INNER JOIN tPurchaseOrderDetail pod (nolock) ON po.PurchaseOrderKey = pod.PurchaseOrderKey WHERE PurchaseOrderDetailKey = @PurchaseOrderDetailKey"

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderDetailKey", PurchaseOrderDetailKey)

        Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, PurchaseOrderStr)

        Return row

    End Function

    ''' <summary>
    ''' Maps a WOKind value to its display label; any unlisted value is shown as "Purchase Order".
    ''' </summary>
    Public Function getOrderType(ByVal pOKind As Integer) As String
        Select Case pOKind
            Case WOKind.PO
                Return "Purchase Order"
            Case WOKind.IO
                Return "Insertion Order"
            Case WOKind.BO
                Return "Broadcast Order"
            Case WOKind.BIO
                Return "Interactive Order"
            Case Else
                Return "Purchase Order"
        End Select
    End Function

    ''' <summary>
    ''' Same source selection as GetPurchaseMarkup, but for expense items given by key. Without a
    ''' project the mode is 3, and a project whose row is not found falls back to task mode 5. Item
    ''' and rate sheet modes both read the item's own markup, and an unknown mode returns 0 here
    ''' instead of -1.
    ''' </summary>
    Public Function GetExpenseItemMarkup(ByVal CompanyKey As Long, ByVal ProjectKey As Long, ByVal TaskID As String, ByVal ItemKey As Long) As Double

        Dim GetMarkupFrom As Short
        Dim row As DataRow
        Dim row2 As DataRow
        Dim Key As Long

        row = Nothing

        If ProjectKey = 0 Then
            GetMarkupFrom = 3
        Else
            row = GetProjectRow(ProjectKey)
            ' This null check lets a missing project row fall back to task mode instead of reading
            ' a column from Nothing.
            If Not IsNothing(row) Then
                GetMarkupFrom = u.OverrideNull(row("GetMarkupFrom"), 5L)
            Else
                GetMarkupFrom = 5
            End If
        End If
        MarkupMode = GetMarkupFrom

        Select Case GetMarkupFrom
            Case 1  'Get from Client
                If u.OverrideNull(row("ClientKey"), 0L) = 0 Then
                    Return 0

                Else
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", row("ClientKey"))
                    row2 = d.ExecuteDataRow("sptCompanyGet")
                    Return u.OverrideNull(row2("ItemMarkup"), 0.0, 4)

                End If

            Case 2  'Get from Project
                Return u.OverrideNull(row("ItemMarkup"), 0.0, 4)

            ' Rate sheet mode does not consult a rate sheet here; it shares the item lookup with
            ' mode 3.
            Case 3, 4 ' Get from Item, Get from RateSheet

                'return 0 when ItemID is empty or info is not found.
                If ItemKey = 0 Then Return 0

                If ItemKey = 0 Then
                    Return 0
                Else
                    d.RemoveParameters()
                    d.AddParameter("@ItemKey", ItemKey)
                    row2 = d.ExecuteDataRow("sptItemGet")
                    Return u.OverrideNull(row2("Markup"), 0.0, 4)

                End If
            Case 5  'Get from Task
                'Return 0 if taskId is empty or info not found
                If TaskID.Length = 0 Then Return 0

                ' Example: a project in task mode with an empty TaskID, or a TaskID that resolves
                ' to key 0, returns 0 without reading any task row.
                Key = ValidTask(ProjectKey, TaskID, TaskRestriction.BudgetOnly, -1L)

                If Key = 0 Then
                    Return 0
                End If

                d.RemoveParameters()
                d.AddParameter("@TaskKey", Key)
                row2 = d.ExecuteDataRow("sptTaskGet")
                Return u.OverrideNull(row2("Markup"), 0.0, 4)

            Case Else
                Return 0
        End Select

    End Function


#End Region


End Class
