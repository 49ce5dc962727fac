' Base page for reports that are built as HTML and then turned into PDFs. After a successful base
' request init, it reads a JSON "io" object and a language ID from the query string. Subclasses
' then build markup with the field helpers, which read from `row` or from a passed data item,
' HTML-encode the values and wrap them in label/value markup. Grouping objects and addGrandTotals
' track group breaks and running sums as a subclass walks its rows. On render, the whole page
' output is captured as one string, and each |number|text| marker in it is replaced by a
' translation or by its own text.
Imports WJFramework
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPI
Imports WJAPP
Imports WJRpt
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters

Namespace WJAPP.Framework
Public Class HTMLToPDFReportBase
Inherits MobilePage
    ''' <summary>
    ''' Any value other than "EN" makes language fetch a translation table before markers are
    ''' replaced.
    ''' </summary>
    Private langID As String = "EN"

    ''' <summary>
    ''' Default data item for field, idNameField, dateField, dateTimeField and addressField when no
    ''' dataItem is passed; if this is also Nothing those helpers return "".
    ''' </summary>
    Protected row As ASObject   'Data Row
    Protected io As ASObject
    Protected reportData As Array
    ''' <summary>
    ''' When non-empty, fieldHTML adds this as a CSS class in screen layout, or places it inside the
    ''' label's style attribute in print layout.
    ''' </summary>
    Protected additionalHTMLClass As String = "" 'reports that use aditional class 
    ''' <summary>
    ''' Created lazily by the first addGrandTotals call that gets a non-empty field list; grandTotal
    ''' returns 0 until then.
    ''' </summary>
    Private grandTotalObject As ASObject
    Private grandTotalFieldList As Array

    ''' <summary>
    ''' The query string is read only after the base init succeeds. A missing or empty "io"
    ''' parameter still leaves io as an empty ASObject, so subclasses can index it without a null
    ''' check.
    ''' </summary>
    Protected Overrides Function initRequest(Optional ByVal validateTicket As Boolean = True) As Boolean
        If MyBase.initRequest(validateTicket) Then
            Dim s As New WJsonSerializer
            io = s.DeserializeObject(QS("io", False))
            If io Is Nothing Then
                io = New ASObject
            End If
            ' "EN" is passed as the fallback here, and it is also the value that language treats
            ' as needing no translation fetch.
            langID = u.OverrideBlank(Me.QS("langID", False), "EN")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The base output goes to a StringWriter rather than to w so that the complete page can be
    ''' translated as one string. Writing straight to w would send the raw |id|text| markers to the
    ''' client.
    ''' </summary>
    Protected Overrides Sub Render(ByVal w As System.Web.UI.HtmlTextWriter)
        'Translation
        Dim sw As New System.IO.StringWriter
        MyBase.Render(New System.Web.UI.HtmlTextWriter(sw))
        Dim html As String = sw.ToString()
        html = language(html)
        w.Write(html)
    End Sub

    Protected Function checkAccess( _
  Optional ByVal entity As String = "", _
  Optional ByVal entityKey As Long = 0, _
  Optional ByVal rightList As String = "", _
  Optional ByVal anyRight As Boolean = True, _
  Optional ByVal allowGuest As Boolean = False, _
  Optional ByVal allowClient As Boolean = False, _
  Optional ByVal entityGuid As String = _
  "") As Boolean
        ' Access is checked by a RemoteObjectHandler built for the current company and user keys,
        ' with the arguments passed through unchanged.
        Dim robj As New RemoteObjectHandler(companyKey, userKey)
        Return robj.checkAccess(entity, entityKey, rightList, anyRight, allowGuest, allowClient, entityGuid)
    End Function

    Protected Sub loadRights(Optional ByVal rightIDs As String = "", Optional ByVal setGroup As String = "")
        permissions.loadRights(rightIDs, setGroup)
    End Sub
    Protected Function getRight(ByVal rightID) As Boolean
        Return permissions.getRight(rightID)
    End Function
    Protected Function hasRight(ByVal rightsList As String, Optional ByVal anyRight As Boolean = True) As Boolean
        Return permissions.hasRight(rightsList, anyRight)
    End Function
    Protected ReadOnly Property clientLogin As Boolean
        Get
        Return permissions.ClientLogin
        End Get
    End Property
    Protected Function hasCustomization(ByVal modName As String) As Boolean
        Return permissions.hasCustomization(modName)
    End Function

    ''' <summary>
    ''' Response.End stops the request, so nothing the caller would have rendered after this call
    ''' reaches the output.
    ''' </summary>
    Protected Sub setResponseAccessDenied()
        Response.Write("Access Denied")
        responseEnd()
    End Sub
    Protected Sub responseEnd()
        Response.End()
    End Sub
    Protected Function responseErrorsExist(ByVal resp As ASObject) As Boolean
        Return u.responseErrorsExist(resp)
    End Function

    Private _conditions As String = ""
    ''' <summary>
    ''' The limit is clamped to 10..500. For example, a 120-character value with the default 100 is
    ''' stored as its first 100 characters plus "...". Items are joined with ", ", so adding "A" and
    ''' then "B" gives "A, B".
    ''' </summary>
    Protected Sub addCondition(ByVal value As String, Optional ByVal characterLimit As Integer = 100)
        If characterLimit < 10 Then
            characterLimit = 10
        End If
        If characterLimit > 500 Then
            characterLimit = 500
        End If
        If conditions.Length > 0 Then
            _conditions &= ", "
        End If
        If value.Length > characterLimit Then
            value = value.Substring(0, characterLimit) & "..."
        End If
        _conditions &= value
    End Sub
    ''' <summary>
    ''' Replaces all accumulated conditions; passing "" clears them before new addCondition calls.
    ''' </summary>
    Protected Sub setCondition(ByVal value As String)
        _conditions = value
    End Sub
    Protected ReadOnly Property conditions As String
        Get
            Return _conditions
        End Get
    End Property

    ''' <summary>
    ''' The field list is fixed by the first call that passes a non-empty string, and the string in
    ''' later calls is ignored. Every call adds each listed field of dataItem, with a blank value
    ''' counting as 0. With "Qty,Amt" and rows whose Amt is 5 and 7, grandTotal("Amt") is 12. Split
    ''' does not trim, so "Qty, Amt" creates the key " Amt".
    ''' </summary>
    Protected Sub addGrandTotals(ByVal dataItem As ASObject, ByVal grandTotalFields As String)
        If grandTotalObject Is Nothing Then
            If grandTotalFields.Length > 0 Then
                grandTotalObject = New ASObject
                grandTotalFieldList = grandTotalFields.Split(",")
                For Each dataField As String In grandTotalFieldList
                    grandTotalObject(dataField) = 0
                Next
            End If
        End If
        If grandTotalFieldList Is Nothing Then Return
        For Each groupField As String In grandTotalFieldList
            grandTotalObject(groupField) += u.OverrideBlank(dataItem(groupField), 0#)
        Next
    End Sub
    ''' <summary>
    ''' Returns 0 before any totals exist and for any field that was not listed.
    ''' </summary>
    Public Function grandTotal(ByVal fieldName As String) As Double
        If grandTotalObject Is Nothing Then Return 0#
        Return u.OverrideBlank(grandTotalObject(fieldName), 0#)
    End Function

    ''' <summary>
    ''' Each call makes an independent Grouping, and the caller must keep it across the row loop so
    ''' that the group value and subtotals carry over.
    ''' </summary>
    Protected Function addGrouping(ByVal dataField As String, Optional ByVal subTotalFields As String = "") As Grouping
        Dim rv As New Grouping(dataField, subTotalFields)
        Return rv
    End Function

    ''' <summary>
    ''' Detects group breaks on one field of consecutive rows and sums the subtotal fields per
    ''' group. For each row, call groupHeader first, render the row, then call groupFooter. Read
    ''' subTotal inside the footer, because the next header resets it. With field values A, A, B:
    ''' the header is true at rows 0 and 2, and the footer is true at rows 1 and 2.
    ''' </summary>
    Protected Class Grouping
        Private u As New Utilities
        Private currentGroupValue
        Private currentGroupDataItem As ASObject
        Private subTotals As New ASObject
        Private subTotalFieldList As Array

        Public Sub New(ByVal dataField As String, Optional ByVal subTotalFields As String = "")
            Me.dataField = dataField
            If subTotalFields.Length > 0 Then
                subTotalFieldList = subTotalFields.Split(",")
                For Each groupField As String In subTotalFieldList
                    subTotals(groupField) = 0
                Next
            Else
                ' An empty array keeps the subtotal loops in groupHeader valid when no subtotal
                ' fields are given.
                subTotalFieldList = (New ArrayList).ToArray
            End If
        End Sub

        Public dataField As String
        Public Function subTotal(ByVal fieldName As String) As Double
            Return u.OverrideBlank(subTotals(fieldName), 0#)
        End Function
        Public ReadOnly Property groupDataItem As ASObject
            Get
                Return currentGroupDataItem
            End Get
        End Property
        ''' <summary>
        ''' Returns True on the first row or when the field value changes. Subtotals are zeroed
        ''' before the current row is added, so the first row of a new group counts toward that
        ''' group.
        ''' </summary>
        Public Function groupHeader(ByVal dataItem As ASObject) As Boolean
            Dim rv As Boolean = False
            If currentGroupDataItem Is Nothing OrElse dataItem(dataField) <> currentGroupValue Then
                rv = True
                currentGroupValue = dataItem(dataField)
                currentGroupDataItem = dataItem
                For Each subTotalField As String In subTotalFieldList
                    subTotals(subTotalField) = 0
                Next
            End If
            For Each groupField As String In subTotalFieldList
                subTotals(groupField) += u.OverrideBlank(dataItem(groupField), 0#)
            Next
            Return rv
        End Function
        ''' <summary>
        ''' The last index always closes a group. Otherwise the result depends on whether the next
        ''' row's field differs from the value recorded by groupHeader, so groupHeader must already
        ''' have been called for idx.
        ''' </summary>
        Public Function groupFooter(ByVal dataSet As Array, ByVal idx As Long) As Boolean
            If (idx + 1) >= dataSet.Length Then
                Return True
            Else
                Return (currentGroupDataItem IsNot Nothing) And (dataSet(idx + 1)(dataField) <> currentGroupValue)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Rewrites the CSS property text-decoration-line as text-decoration throughout stored
    ''' rich-text HTML.
    ''' </summary>
    Protected Function formatHTML(ByVal html As String) As String
        Return u.OverrideBlank(html).Replace("text-decoration-line", "text-decoration")
    End Function
    ''' <summary>
    ''' Four layouts, depending on additionalHTMLClass and printFormat. Print layout is an
    ''' inline-styled flex row with a 25% grey label column and a 75% value column. Screen layout
    ''' stacks a label div above a value div. Label and value are inserted as given, so callers must
    ''' encode them.
    ''' </summary>
    Protected Function fieldHTML(ByVal label, value, Optional ByVal printFormat = False) As String
        If additionalHTMLClass.Length > 0 Then
            If printFormat Then
                Return "<div style=""overflow: hidden; display: flex; flex-direction: row; padding-bottom: 10px;""><div style=""width: 25%!important; color: #7D7D7D !important;""><label style=""" & additionalHTMLClass & """>" & label & "</label>" & "</div>" & "<div style=""width: 75%!important;"">" & "<label>" & value & "</label>" & "</div></div>"
            Else
                Return "<div class=""pad-t-s mutedDark " & additionalHTMLClass & """>" & label & "</div>" & "<div class=""" & additionalHTMLClass & """>" & value & "</div>"
            End If
        Else
            If printFormat Then
                Return "<div style=""overflow: hidden; display: flex; flex-direction: row; padding-bottom: 10px;""><div style=""width: 25%!important; color: #7D7D7D !important;""><label>" & label & "</label>" & "</div>" & "<div style=""width: 75%!important;"">" & "<label>" & value & "</label>" & "</div></div>"
            Else
                Return "<div class=""pad-tb-m mutedDark"""">" & label & "</div>" & "<div>" & value & "</div>"
            End If
        End If
    End Function
    ''' <summary>
    ''' When the field is blank, override supplies the text. The value is HTML-encoded but the label
    ''' is not. supressIfBlank returns "" only when both the field and override give an empty
    ''' string.
    ''' </summary>
    Protected Function field(ByVal label As String, ByVal fieldName As String, Optional ByVal supressIfBlank As Boolean = False, Optional ByVal override As Object = "", Optional ByVal dataItem As ASObject = Nothing, Optional ByVal printFormat As Boolean = False) As String
        If dataItem Is Nothing Then
            dataItem = row
        End If
        If dataItem Is Nothing Then
            Return ""
        Else
            Dim s As String = u.OverrideBlank(dataItem(fieldName), override)
            If supressIfBlank And s.Length = 0 Then
                Return ""
            Else
                Return fieldHTML(label, HttpUtility.HtmlEncode(s), printFormat)
            End If
        End If
    End Function
    ''' <summary>
    ''' An id of 12 with name Main gives "12 - Main"; an id alone gives "12 - ".
    ''' </summary>
    Protected Function idNameField(ByVal label As String, ByVal idFieldName As String, ByVal nameFieldName As String, Optional ByVal supressIfBlank As Boolean = False, Optional ByVal idOverride As Object = "", Optional ByVal nameOverride As Object = "", Optional ByVal dataItem As ASObject = Nothing, Optional ByVal printFormat As Boolean = False) As String
        If dataItem Is Nothing Then
            dataItem = row
        End If
        If dataItem Is Nothing Then
            Return ""
        Else
            ' The " - " separator is present unless both parts are blank, which gives "".
            Dim s As String = u.OverrideBlank(dataItem(idFieldName), idOverride) & " - " & u.OverrideBlank(dataItem(nameFieldName), nameOverride)
            If s = " - " Then s = ""
            If supressIfBlank And s.Length = 0 Then
                Return ""
            Else
                Return fieldHTML(label, HttpUtility.HtmlEncode(s), printFormat)
            End If
        End If
    End Function

    Protected Enum DateFormat
        ShortFormat
        LongFormat
    End Enum


    ''' <summary>
    ''' A value that IsDate rejects gives "", which lets dateField's supressIfBlank drop the field.
    ''' </summary>
    Protected Function formatDate(ByVal dateValue As Object, Optional ByVal dateFormat As DateFormat = DateFormat.ShortFormat) As String
        Return IIf(IsDate(dateValue), u.FormatDate(dateValue, permissions.printCulture, dateFormat), "")
    End Function
    Protected Function formatDateTime(ByVal dateTimeValue) As String
        Return IIf(IsDate(dateTimeValue), u.FormatDateTime(dateTimeValue, permissions.printCulture), "")
    End Function
    ''' <summary>
    ''' Uses permissions.printCulture, the same culture that formatDate and formatDateTime use, with
    ''' two decimals unless told otherwise.
    ''' </summary>
    Protected Function formatNumber(ByVal numberValue As Object, Optional ByVal decimals As Short = 2) As String
        Return u.FormatNumber(numberValue, permissions.printCulture, decimals)
    End Function

    ''' <summary>
    ''' The formatted date is passed to fieldHTML without HTML encoding.
    ''' </summary>
    Protected Function dateField(ByVal label As String, ByVal fieldName As String, Optional ByVal supressIfBlank As Boolean = False, Optional ByVal dateFormat As DateFormat = DateFormat.ShortFormat, Optional ByVal dataItem As ASObject = Nothing, Optional ByVal printFormat As Boolean = False) As String
        If dataItem Is Nothing Then
            dataItem = row
        End If
        If dataItem Is Nothing Then
            Return ""
        Else
            Dim s As String = formatDate(dataItem(fieldName), dateFormat)
            If supressIfBlank And s.Length = 0 Then
                Return ""
            Else
                Return fieldHTML(label, s, printFormat)
            End If
        End If
    End Function
    ''' <summary>
    ''' Always uses fieldHTML's screen layout, because printFormat is not passed on.
    ''' </summary>
    Protected Function dateTimeField(ByVal label As String, ByVal fieldName As String, Optional ByVal supressIfBlank As Boolean = False, Optional ByVal dataItem As ASObject = Nothing) As String
        If dataItem Is Nothing Then
            dataItem = row
        End If
        If dataItem Is Nothing Then
            Return ""
        Else
            Dim s As String = formatDateTime(dataItem(fieldName))
            If supressIfBlank And s.Length = 0 Then
                Return ""
            Else
                Return fieldHTML(label, s)
            End If
        End If
    End Function

    ''' <summary>
    ''' Encoding happens before CRLF is swapped for &lt;br&gt;, so the address text is escaped while
    ''' the inserted line breaks stay as markup.
    ''' </summary>
    Protected Function addressField(ByVal label As String, ByVal addr1Field As String, ByVal addr2Field As String, ByVal addr3Field As String, ByVal cityField As String, ByVal stateField As String, ByVal zipField As String, Optional ByVal countryField As String = "", Optional ByVal supressIfBlank As Boolean = False, Optional ByVal dataItem As ASObject = Nothing) As String
        If dataItem Is Nothing Then
            dataItem = row
        End If
        If dataItem Is Nothing Then
            Return ""
        Else
            Return fieldHTML(label, HttpUtility.HtmlEncode(u.FormatAddress(u.OverrideBlank(dataItem(addr1Field)), u.OverrideBlank(dataItem(addr2Field)), u.OverrideBlank(dataItem(addr3Field)), u.OverrideBlank(dataItem(cityField)), u.OverrideBlank(dataItem(stateField)), u.OverrideBlank(dataItem(zipField)), u.OverrideBlank(dataItem(countryField)))).Replace(vbCrLf, "<br>"))
        End If
    End Function

    ''' <summary>
    ''' The file named by the company's ReportLogo preference, unless one is passed, is embedded as
    ''' a base64 PNG data URI. This way the output needs no separate image request. A height or
    ''' width of 0 or less leaves that attribute out, and a missing file gives "".
    ''' </summary>
    Protected Function logo(Optional ByVal height As Long = 150, Optional ByVal width As Long = 0, Optional ByVal reportLogo As String = "") As String
        If reportLogo.Length = 0 Then
            reportLogo = f.GetPreference(companyKey, "ReportLogo")
        End If
        Dim logoPath As String = ""
        ' InstallLocation DEVELOPMENT resolves the logo under the application root; QA and every
        ' other value use LogosFolder.
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            logoPath = u.LogoPath(HttpContext.Current.Server.MapPath("~/"), "", Nothing)
        ElseIf u.GetAppSetting("InstallLocation").ToUpper = "QA" Then
            logoPath = u.LogosFolder()
        Else
            logoPath = u.LogosFolder()
        End If
        logoPath = u.EndsWith(logoPath, "\") & reportLogo
        If u.FileExists(logoPath) Then
            Dim heightPC As String = ""
            If height > 0 Then
                heightPC = " height=""" & height & """"
            End If
            Dim widthPC As String = ""
            If width > 0 Then
                widthPC = " width=""" & width & """"
            End If

            Dim bytes() As Byte = System.IO.File.ReadAllBytes(logoPath)
            Return "<div class=""pad-b-m""><img" & heightPC & widthPC & " src=""data:image/png;base64," & Convert.ToBase64String(bytes) & """ /></div>"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Gives abbreviated weekday, abbreviated month, two-digit day and four-digit year; the value
    ''' passes through only when ValueExists accepts it, and otherwise the result is "".
    ''' </summary>
    Protected Function formatDayMonthDate(ByVal dte) As String
        If u.ValueExists(dte) Then
            Return Format(dte, "ddd, MMM dd, yyyy")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' A key of 0 or less returns "" without running spCF_GetFieldData. Separator rows always emit
    ''' a spaced caption block, even when supressIfBlank is set. HTMLArea values keep their markup
    ''' through formatHTML, while all other values and every caption are encoded.
    ''' </summary>
    Protected Function renderCF(ByVal customFieldKey As Long, Optional ByVal supressIfBlank As Boolean = False, Optional printFormat As Boolean = False) As String
        Dim rv As String = ""
        If customFieldKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@ObjectFieldSetKey", customFieldKey)
            d.AddParameter("@PrintMode", 1)
            Dim data As Array = d.ExecuteArrayList("spCF_GetFieldData").ToArray
            If data.Length > 0 Then
                ' This loop variable io hides the io field inside the loop.
                For Each io As ASObject In data
                    Dim fieldValue As String = u.OverrideBlank(io("FieldValue"))
                    If io("DisplayType") = CFManager.STCFDisplayType.HTMLArea Then
                        fieldValue = formatHTML(fieldValue)
                    Else
                        fieldValue = HttpUtility.HtmlEncode(fieldValue)
                    End If
                    Dim caption As String = HttpUtility.HtmlEncode(u.OverrideBlank(io("Caption")))
                    If io("DisplayType") = CFManager.STCFDisplayType.Separator Then
                        rv &= "<div class=""pad-t-m""></div>" &
                              "<div class=""pad-tb-s"""">" & caption & "</div>" &
                              "<div class=""pad-t-m""></div>"
                    Else
                        If (Not supressIfBlank) Or (fieldValue.Length > 0) Then
                            rv &= fieldHTML(caption, fieldValue, printFormat)
                        End If
                    End If
                Next
            End If
        End If
        Return rv
    End Function

    ''' <summary>
    ''' Builds a style block from the company's preference row, with null columns falling back to
    ''' Arial and the listed point sizes. h1 and h3 both take the title size. No row gives "".
    ''' </summary>
    Protected Function fontStyles() As String
        Dim row As DataRow = f.GetPreferenceRow(companyKey)
        If row Is Nothing Then
            Return ""
        Else
            Dim font As String = u.OverrideNull(row.Item("ReportFont"), "Arial")
            Dim detaiIFntSize As Integer = u.OverrideNull(row.Item("ReportDetailFontSize"), 8)
            Dim titleFntSize As Integer = u.OverrideNull(row.Item("ReportTitleFontSize"), 12)
            Dim conditionsFntSize As Integer = u.OverrideNull(row.Item("ReportConditionsFontSize"), 10)
            Dim groupFntSize As Integer = u.OverrideNull(row.Item("ReportGroupFontSize"), 8)
            Dim topLabelFntSize As Integer = u.OverrideNull(row.Item("ReportTopLabelsFontSize"), 8)
            Dim subTotalFntSize As Integer = u.OverrideNull(row.Item("ReportSubTotalFontSize"), 8)
            Dim totalFntSize As Integer = u.OverrideNull(row.Item("ReportGrandTotalFontSize"), 8)
            Dim footerFntSize As Integer = u.OverrideNull(row.Item("ReportPageFooterFontSize"), 8)

            Return "<style>html { font-family: """ & font & """, sans-serif; } body { font-size: " & detaiIFntSize & "pt; } h1 { font-size: " & titleFntSize & "pt; } h3 { font-size: " & titleFntSize & "pt; } .report-conditions { font-size: " & conditionsFntSize & "pt; } .report-group { font-size: " & groupFntSize & "pt; } .report-top-label { font-size: " & topLabelFntSize & "pt; } .report-subtotal { font-size: " & subTotalFntSize & "pt; } .report-grandtotal { font-size: " & totalFntSize & "pt; } .report-footer { font-size: " & footerFntSize & "pt; } </style>"
        End If
    End Function

#Region "Language Customization"
    ''' <summary>
    ''' EN skips the fetch but still runs processPage with no table, so markers are reduced to their
    ''' own text.
    ''' </summary>
    Private Function language(ByVal pageHTML As String) As String
        Dim rvx As String
        'DEFAULT LANG ID = EN
        If langID = "EN" Then
            rvx = processPage(pageHTML, Nothing)
        Else
            Try
                ' On a page compiled by ASP.NET, GetType() is the generated class, so BaseType
                ' names the report's code-behind class. That name, in lower case and followed by _
                ' and the language ID, selects the JSON file to fetch.
                Dim baseClassFileName As String = Me.GetType().BaseType.Name()
                If baseClassFileName.Length = 0 Then
                    rvx = processPage(pageHTML, Nothing)
                    Return rvx
                End If
                Dim sourceURL As String = "https://translations.example/htmltopdfreports." & baseClassFileName.ToLower & "_" & langID & ".json"
                Dim result As String = u.RenderPageFromDifferentDomain(sourceURL)
                Dim s As New WJsonSerializer
                Dim trans As ASObject = s.DeserializeObject(result)
                rvx = processPage(pageHTML, trans)
            Catch ex As Exception
                'No file use default language
                rvx = processPage(pageHTML, Nothing)
            End Try
        End If
        Return rvx
    End Function

    ''' <summary>
    ''' Copies the text between matches of |digits|text| unchanged and replaces each marker with its
    ''' translation. With {"S42":"Montant"}, "Total: |42|Amount|" becomes "Total: Montant"; without
    ''' a table it becomes "Total: Amount". A marker whose text is empty, such as |7||, is kept as
    ''' is when no translation applies.
    ''' </summary>
    Private Function processPage(ByVal text As String, Optional ByVal trans As ASObject = Nothing) As String
        Dim p As String = "\|(\d+)\|([^\|]*)\|"

        Dim rv As String = ""
        Dim startIdx As Integer
        Dim strLen As Integer
        Dim ProcessString As String = ""
        Dim translatedString As String = ""
        Dim prevPos As Integer = 0

        For Each mtch As Match In System.Text.RegularExpressions.Regex.Matches(text, p, RegexOptions.IgnoreCase)
            With mtch
                startIdx = .Index
                strLen = .Length
                ProcessString = .Value
            End With
            'Strings without translation
            If startIdx < text.Length Then
                rv &= text.Substring(prevPos, (startIdx - prevPos))
            End If
            translatedString = translate(ProcessString, trans)
            If translatedString = "" Then
                translatedString = ProcessString
            End If
            'Translated string
            rv &= translatedString
            prevPos = startIdx + strLen
        Next
        'leftovers
        If prevPos < text.Length Then
            rv &= text.Substring(prevPos)
        End If
        Return rv
    End Function

    ''' <summary>
    ''' Splitting "|42|Amount|" gives "", "42", "Amount", "", so ss(1) holds the id and ss(2) the
    ''' default text. An id of 0, a missing table or a missing "S" key all fall back to the default
    ''' text.
    ''' </summary>
    Private Function translate(ByVal processString As String, ByVal trans As ASObject) As String
        Dim ss() As String = processString.Split("|")
        If ss.Length >= 3 Then
            If trans IsNot Nothing Then
                Dim dbid As Long = u.OverrideBlank(ss(1), 0)
                If dbid > 0 Then
                    If trans("S" & dbid.ToString()) IsNot Nothing Then
                        Return trans("S" & dbid.ToString())
                    End If
                End If
            End If
        End If
        Return u.OverrideBlank(ss(2))
    End Function
#End Region

End Class

End Namespace
