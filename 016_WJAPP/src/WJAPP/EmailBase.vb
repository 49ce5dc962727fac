' Builds HTML email pages as strings on top of the mobile page base. Subclasses call beginEmail,
' then nested begin/end pairs for header, body, form, sections and custom layouts, emit field rows
' through labelAndValue and its wrappers, and finish with endEmail. initRequest must run first: it
' reads the record key "k" and the JSON "io" options from the query string, sets the language from
' the user, and loads a stored email data object. The link helpers build encrypted app and
' attachment links whose "k" and "io" parts use the same names initRequest reads. At output time
' Render captures the whole page and replaces each |number|text| marker with a translated string
' or its default text.
Imports System.IO
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.WebDAV
Imports nsoftware.InEBank
Imports GALTEVIO.Framework

Namespace WJAPP
Public Class EmailBase
   Inherits WJAPP.Framework.MobilePage

   ''' <summary>
   ''' Stays "EN" unless initRequest runs with ticket validation and finds a user; language() skips
   ''' the remote translation lookup only for this exact value.
   ''' </summary>
   Private langID As String = "EN"
   Protected deleteEmailData As Boolean = True
   ''' <summary>
   ''' row is the default record for dataField, idNameField, dateField, dateTimeField and
   ''' addressField when no dataItem is given. io holds the deserialized "io" query options and
   ''' emailData the stored email data; initRequest replaces both with empty ASObjects rather than
   ''' leaving them Nothing.
   ''' </summary>
   Protected row, io, emailData As ASObject
   Protected key As Long
   Protected reportData As Array
   ''' <summary>
   ''' Written as the &lt;h4&gt; by beginHeader when the standard header is used.
   ''' </summary>
   Protected emailHeading As String = ""
   ''' <summary>
   ''' Set by logo() from the logo position preference and used as the logo table's align attribute;
   ''' it keeps its previous value when the preference is not 0, 1 or 2.
   ''' </summary>
   Protected alignment As String = ""

   ''' <summary>
   ''' Depth counter used only to label the HTML comments around sections. beginSection raises it
   ''' and endSection lowers it, so it returns to its starting value only when every begin call has
   ''' a matching end.
   ''' </summary>
   Private sectionCounter As Integer = 0


   Protected Overrides Function initRequest(Optional validateTicket As Boolean = True) As Boolean
      ' Set before the base initialization runs, so it is already in place during
      ' MyBase.initRequest.
      fromEmailBase = True
      If MyBase.initRequest(validateTicket) Then
         'should have the primary key in here
         key = u.OverrideBlank(MyBase.QS("k"), 0, "")

         ' Query values here are read through MyBase.QS, because this class's own QS override
         ' always throws.
         Dim s As New GALTEVIO.Framework.Converters.WJsonSerializer
         io = s.DeserializeObject(MyBase.QS("io"))
         ' Defaulting to an empty object lets later code, such as the _emailKey lookup below, call
         ' io.Item without a Nothing check.
         If io Is Nothing Then io = New ASObject

         ' Without ticket validation langID keeps its field default of "EN"; with validation, a
         ' user key of zero or less also forces "EN".
         If validateTicket Then
            If userKey > 0 Then
               langID = u.OverrideNull(permissions.user.Item("LanguageID"), "EN")
            Else
               langID = "EN"
            End If
         End If

         'get the email data object
         Dim edk As Long = u.OverrideBlank(io.Item("_emailKey"), 0, "")
         ' A missing or non-positive _emailKey skips the lookup and leaves emailData to be
         ' defaulted below.
         If edk > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@EmailDataKey", edk, 0, 0)
            Dim dr As DataRow = d.ExecuteDataRow("sptEmailDataGet")
            If dr IsNot Nothing Then
               ' The EmailData column holds JSON, deserialized with the same serializer used for
               ' the "io" value.
               emailData = s.DeserializeObject(u.OverrideNull(dr("EmailData")))
            End If
         End If
         If emailData Is Nothing Then emailData = New ASObject

         Return True
      End If

      Return False
   End Function

   ''' <summary>
   ''' Renders the base page into a string writer instead of directly to the response, so the full
   ''' HTML can pass through language(), which swaps every |number|text| marker before anything is
   ''' written to w.
   ''' </summary>
   Protected Overrides Sub Render(ByVal w As System.Web.UI.HtmlTextWriter)
      'Send html to non mobile page renderer to create base page
      Dim s As New StringWriter
      Dim hw As New HtmlTextWriter(s)
      MyBase.Render(hw)
      Dim h As String = s.ToString
      h = language(h)

      w.Write(h)

   End Sub


   ''' <summary>
   ''' Any call to QS on an email page throws; code in this class uses MyBase.QS instead.
   ''' </summary>
   Protected Overrides Function QS(Key As String, Optional ForceQS As Boolean = False) As String
      Throw New Exception("QS is not implemented by EmailBase")
   End Function

   ''' <summary>
   ''' Builds a new RemoteObjectHandler for the current company and user on each call and passes
   ''' every argument through unchanged.
   ''' </summary>
   Protected Function checkAccess(Optional entity As String = "", Optional entityKey As Long = 0, Optional rightList As String = "", Optional anyRight As Boolean = True, Optional allowGuest As Boolean = False, Optional allowClient As Boolean = False, Optional entityGuid As String = "") As Boolean
      Dim rh As New RemoteObjectHandler(companyKey, userKey)
      Return rh.checkAccess(entity, entityKey, rightList, anyRight, allowGuest, allowClient, entityGuid)
   End Function
   ''' <summary>
   ''' These members only forward to the permissions object, so apart from their default arguments
   ''' they behave as permissions implements them.
   ''' </summary>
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
   Protected ReadOnly Property timeZoneIndex As Long
      Get
         Return permissions.TimeZoneIndex
      End Get
   End Property
   Protected ReadOnly Property Culture As Integer
      Get
         Return permissions.Culture
      End Get
   End Property
   Protected ReadOnly Property userName As String
      Get
         Return permissions.user("UserName")
      End Get
   End Property

   ''' <summary>
   ''' Writes the plain text and ends the response; because HttpResponse.End aborts the request
   ''' thread, code after a call to this never runs.
   ''' </summary>
   Protected Sub setResponseAccessDenied()
      Response.Write("Access Denied")
      responseEnd()
   End Sub
   Protected Sub responseEnd()
      Response.End()
   End Sub

   ''' <summary>
   ''' Opens the document: a head with the emailV2.css stylesheet and the mobile style block, a body
   ''' with the mobfont class, and two nested tables (a 600px wrapper and a container) left open at
   ''' a cell. endEmail closes exactly these two tables and the body, so each call here needs one
   ''' call there, and all other begin/end pairs must close before it.
   ''' </summary>
   Protected Function beginEmail() As String
      Dim s As String

      s = "<head><link rel=""stylesheet"" href=""emailV2.css"">" &
            mobileStyleTag &
            "</head>" &
           "<meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8""/>" &
            "<meta name=""viewport"" content=""width=device-width, initial-scale=1.0""/>" &
            "<body class=""mobfont"">" &
            "<br>" &
            "<table id=""emailWrapper"" width=""600px"" border=""0"" cellpadding=""0"" cellspacing=""0"">" &
            "<tr><td>" &
            "<table id=""emailContainer"" border=""0"" cellpadding=""0"" cellspacing=""0"">" &
            "<tr><td>"

      Return s
   End Function


   ' This function cannot be used in emailBase... while yes, email settings are not rendered in the same way as a browser.. if trying to access a
   ' mobile phone directly to the app... all it has is emailBase.... thus all email needs to be already setup to work with mobile devices as flexibily as possible
   Private ReadOnly Property mobileStyleTag As String
      Get
         ' Rules are cumulative and later ones win. A 375x812 screen at pixel ratio 3 also matches
         ' the max-width 600 rule, but the later 30px rule, with the same !important and
         ' specificity, overrides the 40px one.
         Dim s As String = "<style id=""mobileStyleTag"" type=""text/css"">"
         s &= "@media screen and (max-device-width:600px), screen and (max-width:600px) {.mobfont {font-size: 40px!important;}}"
         s &= "@media only screen and (device-width: 375px) and (device-height: 812px) and (-webkit-device-pixel-ratio: 3) {.mobfont {font-size: 30px !important;}}"
         s &= "@media only screen and (device-width: 390px) and (device-height: 844px) and (-webkit-device-pixel-ratio: 3) {.mobfont {font-size: 30px !important;}}"
         s &= "@media only screen and (device-width: 428px) and (device-height: 926px) and (-webkit-device-pixel-ratio: 3) {.mobfont {font-size: 30px !important;}}"
         'ipad
         s &= "@media only screen and (min-device-width: 1200px) and (-webkit-min-device-pixel-ratio: 2) and (min-resolution: 192dpi)  {.mobfont {font-size: 12px !important;}}"
         s &= "</style>"
         Return s
      End Get
   End Property


   ''' <summary>
   ''' Opens a header block: an outer table, then beginBody, beginForm and a section indented by 3
   ''' with medium text and spacing before it. endHeader closes these in reverse order, so the two
   ''' must be used as a pair with only balanced content between them.
   ''' </summary>
   Protected Function beginHeader(Optional useStandardHeader As Boolean = True) As String
      Dim s As String
      s = "<table border=""0"" cellpadding=""0"" cellspacing=""0"">" &
         "<tr><td>" &
          beginBody() &
          beginForm() &
          beginSection("", "", 3, EmailTextSize.Medium, True)
      ' With useStandardHeader False the caller supplies its own heading inside the opened
      ' section.
      If useStandardHeader Then
         s &= "<h4>" & emailHeading & "</h4>"
      End If
      Return s
   End Function

   Protected Function endHeader() As String
      Return endSection() & endForm() & endBody() & "</td></tr></table>"
   End Function


   ''' <summary>
   ''' A full-width table carrying mobfont, so text inside it takes the mobile font sizes.
   ''' </summary>
   Protected Function beginBody() As String
      Return "<table class=""mobfont full-width"" border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>"
   End Function
   Protected Function endBody() As String
      Return "</td></tr></table>"
   End Function


   Protected Function endEmail() As String
      Return "</td></tr></table>" &
             "</td></tr></table>" &
             "</body>"
   End Function

   Protected Function beginForm() As String
      Return "<table border=""0"" cellpadding=""0"" cellspacing=""0""><tr><td>"
   End Function
   Protected Function endForm() As String
      Return "</td></tr></table>"
   End Function

   ''' <summary>
   ''' Passes False for spacing-before; otherwise beginSection would call spacing again and recurse
   ''' without end. The result is an empty section whose indent equals padding, which acts as a
   ''' vertical gap.
   ''' </summary>
   Protected Function spacing(Optional padding As Integer = 3) As String
      Return beginSection("", "", padding, EmailTextSize.Medium, False) &
             endSection()
   End Function

   ''' <summary>
   ''' The inner two-column table puts a nonbreaking space in a left cell that is leftPadding pixels
   ''' wide. Content goes in the second cell, which endCustomLayout closes together with the
   ''' section.
   ''' </summary>
   Protected Function beginCustomLayout(Optional leftPadding As Integer = 3) As String
      Return beginSection("", "", 0, EmailTextSize.Medium, True) &
             "<table border=""0"" cellspacing=""0"" cellpadding=""0""><tr><td width=""" & leftPadding & """>&nbsp;</td><td>"

   End Function

   Protected Function endCustomLayout() As String
      Return "</td></tr></table>" &
             endSection()

   End Function

   ''' <summary>
   ''' Each section is a table row holding an indented table (cellpadding = sectionIndent) that
   ''' wraps an inner table. It must therefore sit where a &lt;tr&gt; is valid, and content added
   ''' inside must be rows. The heading row comes from labelAndValue with a bold label and a muted
   ''' subheading; when both are empty, only the empty wrapper tables are emitted.
   ''' </summary>
   Protected Function beginSection(Optional sectionHeading As String = "", Optional subHeading As String = "", Optional sectionIndent As Integer = 0, Optional textSize As EmailTextSize = EmailTextSize.Medium, Optional normalSpacingBefore As Boolean = True) As String
      Dim s As String = ""

      ' Spacing runs before the counter increments. From a counter of 0 it emits and closes a
      ' level 1 gap section, and this section is then labelled level 1 as well.
      If normalSpacingBefore Then
         s &= spacing()
      End If

      sectionCounter += 1
      s &= "<!-- Section level: " & sectionCounter & "-->" &
           "<tr><td class=""no-pad""><table border=""0"" cellspacing=""0"" cellpadding=""" & sectionIndent & """><tr><td>" &
           "<table border=""0"" cellpadding=""0"" cellspacing=""0"">" &
           labelAndValue(sectionHeading, subHeading, False, EmailTextColor.Bold, EmailTextColor.Muted, 0, textSize, False, HorizontalAlign.Left, False)
      Return s
   End Function
   Protected Function endSection() As String
      ' Uses the counter before decrementing it, so the end comment carries the same level as its
      ' begin comment.
      Dim s As String = "</table></td></tr></table></td></tr><!-- End Section level: " & sectionCounter & "-->"
      sectionCounter -= 1
      Return s
   End Function

   ''' <summary>
   ''' Wraps a section around a table with the yellowBox class; endColorBoxSection closes that table
   ''' before the section.
   ''' </summary>
   Protected Function beginColorBoxSection(Optional color As BoxColor = BoxColor.Yellow) As String
      Return beginSection() & "<br>" &
             "<table border=""0"" cellspacing=""0"" cellpadding=""0"" class=""yellowBox"">"
   End Function
   Protected Function endColorBoxSection() As String
      Return "</table>" & endSection()
   End Function


   Protected Function beginCell() As String
      Return "<tr><td>"
   End Function

   Protected Function endCell() As String
      Return "</td></tr>"
   End Function

   ''' <summary>
   ''' Emits a header row whose single cell spans colspan columns and holds a horizontal rule.
   ''' </summary>
   Protected Function tableHeaderLine(Optional colspan As Integer = 1) As String
      Return "<tr><th colspan=""" & colspan & """><hr /></th></tr>"
   End Function

   Protected Enum BoxColor
      Yellow
   End Enum

   Protected Enum DateFormat
      ShortFormat = 0
      LongFormat = 1
   End Enum

   ''' <summary>
   ''' In labelAndValue, Bold wraps text in &lt;b&gt;, Muted adds the mutedDark class, and Normal
   ''' adds neither.
   ''' </summary>
   Protected Enum EmailTextColor
      Normal = 1
      Bold = 2
      Muted = 3

   End Enum

   ''' <summary>
   ''' Normal maps to no size class in labelAndValue; Medium and Large map to mediumText and
   ''' largeText.
   ''' </summary>
   Protected Enum EmailTextSize
      Normal = 0
      Medium = 1
      Large = 2
   End Enum


   ''' <summary>
   ''' Passes an empty value, so only the label row is emitted.
   ''' </summary>
   Protected Function labelOnly(text As String,
                             Optional textColor As EmailTextColor = EmailTextColor.Bold,
                             Optional padding As Integer = 3,
                             Optional textSize As EmailTextSize = EmailTextSize.Normal,
                             Optional insideTableCell As Boolean = False,
                             Optional alignValue As HorizontalAlign = HorizontalAlign.Left,
                             Optional fullWidth As Boolean = False)
      Return labelAndValue(text, "", False, textColor, EmailTextColor.Normal, padding, textSize, insideTableCell, alignValue, fullWidth)
   End Function
   ''' <summary>
   ''' Passes an empty label, so only the value row is emitted, with alignment applied.
   ''' </summary>
   Protected Function valueOnly(text As String,
                                Optional textColor As EmailTextColor = EmailTextColor.Normal,
                                Optional padding As Integer = 3,
                                Optional textSize As EmailTextSize = EmailTextSize.Normal,
                                Optional insideTableCell As Boolean = False,
                                Optional alignValue As HorizontalAlign = HorizontalAlign.Left,
                                Optional fullWidth As Boolean = False) As String
      Return labelAndValue("", text, False, EmailTextColor.Muted, textColor, padding, textSize, insideTableCell, alignValue, fullWidth)
   End Function

   ''' <summary>
   ''' Core row builder: an outer table whose cellpadding is padding, containing a table with up to
   ''' two rows, label then value. Each row is emitted only when its text is non-empty, and
   ''' alignment applies only to the value cell. Unless insideTableCell is True, the whole thing is
   ''' wrapped in &lt;tr&gt;&lt;td&gt;…&lt;/td&gt;&lt;/tr&gt;, so by default it must be placed
   ''' inside a table.
   ''' </summary>
   Protected Function labelAndValue(label As String,
                       value As String,
                       Optional supressIfBlank As Boolean = False,
                       Optional labelColor As EmailTextColor = EmailTextColor.Muted,
                       Optional valueColor As EmailTextColor = EmailTextColor.Normal,
                       Optional padding As Integer = 3,
                       Optional textSize As EmailTextSize = EmailTextSize.Normal,
                       Optional insideTableCell As Boolean = False,
                       Optional alignValue As HorizontalAlign = HorizontalAlign.Left,
                       Optional fullWidth As Boolean = False) As String

      ' Because of Trim, a value made only of spaces is also suppressed; value must not be Nothing
      ' here or in the Length test below.
      If supressIfBlank And value.Trim.Length = 0 Then
         Return ""
      End If

      Dim textSizeClass As String = ""
      Select Case textSize
         Case EmailTextSize.Medium
            textSizeClass = "mediumText"
         Case EmailTextSize.Large
            textSizeClass = "largeText"
      End Select

      Dim alignClass As String = ""
      Select Case alignValue
         Case HorizontalAlign.Center
            alignClass = "text-center"
         Case HorizontalAlign.Right
            alignClass = "text-right"
      End Select

      Dim s As String = ""

      If Not insideTableCell Then s &= "<tr><td>"

      Dim fullWidthString As String = ""
      ' fullWidth sets width 100% on both the padding table and the inner table.
      If fullWidth Then fullWidthString = " width=""100%"""


      s &= "<table cellpadding=""" & padding & """" & fullWidthString & "><tr><td>" &
           "<table border=""0"" cellpadding=""0"" cellspacing=""0""" & fullWidthString & ">"

      If label.Length > 0 Then
         s &= "<tr>"

         Select Case labelColor
            Case EmailTextColor.Normal
               If textSizeClass.Length > 0 Then
                  s &= "<td class="" mobfont " & textSizeClass & """>" & label
               Else
                  s &= "<td class=""mobfont"">" & label
               End If
            Case EmailTextColor.Bold
               If textSizeClass.Length > 0 Then
                  s &= "<td class="" mobfont " & textSizeClass & """><b>" & label & "</b>"
               Else
                  s &= "<td class=""mobfont""><b>" & label & "</b>"
               End If
            Case EmailTextColor.Muted
               If textSizeClass.Length > 0 Then
                  s &= "<td class="" mobfont mutedDark " & textSizeClass & """>" & label
               Else
                  s &= "<td class="" mobfont mutedDark"">" & label
               End If
         End Select

         s &= "</td></tr>"
      End If

      If value.Length > 0 Then
         s &= "<tr>"

         Select Case valueColor
            Case EmailTextColor.Normal
               ' The value goes through formatValue, so plain-text line breaks become <br>, while
               ' the label is inserted as given.
               s &= "<td class="" mobfont " & textSizeClass & " " & alignClass & """>" & formatValue(value)
            Case EmailTextColor.Bold
               s &= "<td class="" mobfont " & textSizeClass & " " & alignClass & """><b>" & formatValue(value) & "</b>"
            Case EmailTextColor.Muted
               s &= "<td class="" mobfont mutedDark " & textSizeClass & " " & alignClass & """>" & formatValue(value)
         End Select

         s &= "</td></tr>"
      End If

      s &= "</table></td></tr></table>"

      If Not insideTableCell Then s &= "</td></tr>"

      Return s

   End Function

   ''' <summary>
   ''' Decides between markup and plain text. If the value contains anything matching an HTML tag
   ''' pattern (a &lt; followed by characters or quoted strings up to &gt;), it is returned
   ''' untouched; otherwise CRLF, CR and LF each become &lt;br&gt;. Text that was HTML-encoded first
   ''' has no literal &lt;, so it always takes the line-break path.
   ''' </summary>
   Private Function formatValue(value As String) As String
      Dim js As String = "<(?:""[^""]*""['""]*|'[^']*'['""]*|[^'"">])+>"

      If Regex.IsMatch(value, js) = True Then

         Return value

      Else

         ' CRLF is replaced before lone CR and LF, so one Windows line break gives one <br>, not
         ' two.
         Return (value.Replace(vbCrLf, "<br>").Replace(vbCr, "<br>").Replace(vbLf, "<br>"))

      End If
   End Function

   Protected Function dataField(label As String,
                                fieldName As String,
                                Optional supressIfBlank As Boolean = False,
                                Optional override As Object = "",
                                Optional dataItem As ASObject = Nothing,
                                Optional labelColor As EmailTextColor = EmailTextColor.Muted,
                                Optional valueColor As EmailTextColor = EmailTextColor.Normal,
                                Optional textSize As EmailTextSize = EmailTextSize.Normal,
                                Optional insideTableCell As Boolean = False,
                                Optional alignValue As HorizontalAlign = HorizontalAlign.Left) As String

      ' An explicit dataItem wins; otherwise the page-level row is used, and with neither the
      ' field renders as an empty string.
      If dataItem Is Nothing Then dataItem = row
      If dataItem Is Nothing Then Return ""
      ' The value is HTML-encoded before labelAndValue, so field text is shown literally and its
      ' line breaks become <br>. Padding is fixed at 3 and fullWidth at False.
      Return labelAndValue(label, HttpUtility.HtmlEncode(u.OverrideBlank(dataItem(fieldName), override)), supressIfBlank, labelColor, valueColor, 3, textSize, insideTableCell, alignValue, False)

   End Function

   Protected Function idNameField(label As String, idFieldName As String, nameFieldName As String, Optional supressIfBlank As Boolean = False, Optional idOverride As Object = "", Optional nameOverride As Object = "", Optional dataItem As ASObject = Nothing, Optional labelColor As EmailTextColor = EmailTextColor.Muted, Optional valueColor As EmailTextColor = EmailTextColor.Normal, Optional textSize As EmailTextSize = EmailTextSize.Normal, Optional insideTableCell As Boolean = False, Optional alignValue As HorizontalAlign = HorizontalAlign.Left, Optional fullWidth As Boolean = False) As String
      If dataItem Is Nothing Then dataItem = row
      If dataItem Is Nothing Then Return ""
      Dim id As String = u.OverrideBlank(dataItem(idFieldName), idOverride)
      Dim nm As String = u.OverrideBlank(dataItem(nameFieldName), nameOverride)
      ' Suppression needs both parts to be empty; with id "12" and an empty name the output is
      ' still "12 - ".
      If supressIfBlank Then
         If id.Length + nm.Length = 0 Then Return ""
      End If
      ' supressIfBlank is handled above, so False is passed on.
      Return labelAndValue(label, HttpUtility.HtmlEncode(id & " - " & nm), False, labelColor, valueColor, 3, textSize, insideTableCell, alignValue, fullWidth)

   End Function

   ''' <summary>
   ''' Non-dates, including Nothing, give an empty string, which dateField treats as blank.
   ''' </summary>
   Protected Function formatDate(dateValue As Object, Optional dateFormat As DateFormat = DateFormat.ShortFormat) As String
      Return IIf(IsDate(dateValue), u.FormatDate(dateValue, permissions.Culture, dateFormat), "")
   End Function
   Protected Function formatDateTime(dateTimeValue) As String
      Return IIf(IsDate(dateTimeValue), u.FormatDateTime(dateTimeValue, permissions.Culture), "")
   End Function
   Protected Function formatNumber(numberValue As Object, Optional decimals As Short = 2) As String
      Return u.FormatNumber(numberValue, permissions.Culture, decimals)
   End Function

   Protected Function dateField(label As String, fieldName As String, Optional supressIfBlank As Boolean = False, Optional dateFormat As DateFormat = DateFormat.ShortFormat, Optional dataItem As ASObject = Nothing, Optional labelColor As EmailTextColor = EmailTextColor.Muted, Optional valueColor As EmailTextColor = EmailTextColor.Normal, Optional textSize As EmailTextSize = EmailTextSize.Normal, Optional insideTableCell As Boolean = False, Optional alignValue As HorizontalAlign = HorizontalAlign.Left) As String
      If dataItem Is Nothing Then dataItem = row
      If dataItem Is Nothing Then Return ""
      Dim txt As String = formatDate(dataItem(fieldName), dateFormat)
      ' Suppression depends only on the formatted text, so an unparseable value counts as blank;
      ' without suppression the label is still shown, with no value row under it.
      If supressIfBlank And txt.Length = 0 Then
         Return ""
      Else
         Return labelAndValue(label, txt, supressIfBlank, labelColor, valueColor, 3, textSize, insideTableCell, alignValue)
      End If
   End Function


   Protected Function dateTimeField(label As String, fieldName As String, Optional supressIfBlank As Boolean = False, Optional dataItem As ASObject = Nothing, Optional labelColor As EmailTextColor = EmailTextColor.Muted, Optional valueColor As EmailTextColor = EmailTextColor.Normal, Optional textSize As EmailTextSize = EmailTextSize.Normal, Optional insideTableCell As Boolean = False, Optional alignValue As HorizontalAlign = HorizontalAlign.Left) As String
      If dataItem Is Nothing Then dataItem = row
      If dataItem Is Nothing Then Return ""
      Dim txt As String = formatDateTime(dataItem(fieldName))
      If supressIfBlank And txt.Length = 0 Then
         Return ""
      Else
         Return labelAndValue(label, txt, supressIfBlank, labelColor, valueColor, 3, textSize, insideTableCell, alignValue)
      End If
   End Function

   ''' <summary>
   ''' Passes each of the seven address parts to the address formatter, HTML-encodes the result, and
   ''' only then turns CRLF into &lt;br&gt;; encoding first keeps the inserted &lt;br&gt; tags as
   ''' markup.
   ''' </summary>
   Protected Function addressField(label As String, addr1Field As String, addr2Field As String, addr3Field As String, cityField As String, stateField As String, zipField As String, Optional countryField As String = "", Optional supressIfBlank As Boolean = False, Optional dataItem As ASObject = Nothing, Optional labelColor As EmailTextColor = EmailTextColor.Muted, Optional valueColor As EmailTextColor = EmailTextColor.Normal, Optional textSize As EmailTextSize = EmailTextSize.Normal, Optional insideTableCell As Boolean = False, Optional alignValue As HorizontalAlign = HorizontalAlign.Left) As String
      If dataItem Is Nothing Then dataItem = row
      If dataItem Is Nothing Then Return ""
      Dim addr As String = HttpUtility.HtmlEncode(u.FormatAddress(u.OverrideBlank(dataItem(addr1Field)),
                                u.OverrideBlank(dataItem(addr2Field)),
                                u.OverrideBlank(dataItem(addr3Field)),
                                u.OverrideBlank(dataItem(cityField)),
                                u.OverrideBlank(dataItem(stateField)),
                                u.OverrideBlank(dataItem(zipField)),
                                u.OverrideBlank(dataItem(countryField)))).Replace(vbCrLf, "<br>")
      Return labelAndValue(label, addr, supressIfBlank, labelColor, valueColor, 3, textSize, insideTableCell, alignValue)

   End Function

   ''' <summary>
   ''' Formats as abbreviated weekday, abbreviated month, two-digit day and four-digit year; values
   ''' that fail the existence check give "".
   ''' </summary>
   Protected Function formatDayMonthDate(dte) As String
      If u.ValueExists(dte) Then
         Return Format(dte, "ddd, MMM dd, yyyy")
      Else
         Return ""
      End If
   End Function

   ''' <summary>
   ''' Embeds the logo inline as a base64 data URI, so the email makes no separate image request. An
   ''' empty reportLogo falls back to the value fetched under "ReportLogo" for companyKey, and with
   ''' no name or no file on disk the result is "".
   ''' </summary>
   Protected Function logo(reportLogo As String) As String
      If reportLogo.Length = 0 Then
         reportLogo = f.GetPreference(companyKey, "ReportLogo")
         If reportLogo.Length = 0 Then Return ""
      End If
      Dim logoFolder As String
      ' A DEVELOPMENT install resolves the logo folder relative to the application root; other
      ' installs use the configured logos folder.
      If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
         logoFolder = u.LogoPath(HttpContext.Current.Server.MapPath("~/"), "", Nothing)
      Else
         logoFolder = u.LogosFolder
      End If

      Dim i As String = u.EndsWith(logoFolder, "\") & reportLogo

      If u.FileExists(i) Then
         Dim resize As Boolean
         Dim w, h As Integer
         Dim rs As Single
         Dim Img As System.Drawing.Image = System.Drawing.Image.FromFile(i)
         ' Resizes when either resolution exceeds 96 dpi, or when the image is taller than 2
         ' inches or wider than 4 inches at its own resolution. The targets of 192 and 384 pixels
         ' are 2 and 4 inches at 96 dpi.
         If Img.HorizontalResolution > 96 Or Img.VerticalResolution > 96 Or Img.Height / Img.VerticalResolution > 2 Or Img.Width / Img.HorizontalResolution > 4 Then
            resize = True
            '2:1 ratio
            rs = Img.Width / Img.Height
            ' rs is width divided by height. A 1000x500 image gives rs 2, so w=384 and h=192; a
            ' 400x800 image gives rs 0.5, so h=192 and w=96.
            If Img.Height > Img.Width Then
               h = 192
               w = h * rs
            Else
               w = 384
               h = w / rs
            End If
         End If

         Dim imgData As Byte()
         If resize Then
            ' Redraws the image at the new size on a 96 dpi bitmap and encodes it to PNG in
            ' memory; the file on disk is not changed.
            Using BMP As New Bitmap(w, h)
               Dim i2 As String = u.EndsWith(logoFolder, "\") & Path.GetFileNameWithoutExtension(i) & "_resized.png"
               BMP.SetResolution(96, 96)
               Using g As Graphics = Graphics.FromImage(BMP)
                  g.DrawImage(Img, 0, 0, w, h)
                  g.Dispose()
               End Using

               Using m As New MemoryStream()
                  BMP.Save(m, System.Drawing.Imaging.ImageFormat.Png)
                  imgData = m.ToArray()
                  m.Close()
                  m.Dispose()

               End Using
            End Using
         Else
            imgData = File.ReadAllBytes(i)
         End If
         Img.Dispose()
         ' The local alignment shadows the field, hence Me.alignment below. Preference values 0, 1
         ' and 2 map to left, center and right, and a missing preference defaults to 2 (right).
         Dim alignment As Long = u.OverrideBlank(f.GetPreference(companyKey, "ClientInvLogoPos"), 2, "")
         Select Case alignment
            Case 0 : Me.alignment = "left"
            Case 1 : Me.alignment = "center"
            Case 2 : Me.alignment = "right"
               'this is a left, center & right type of int to alignment value
         End Select

         ' The returned markup ends by opening a new row and cell, so content that follows the
         ' logo lands in that cell.
         Return "<table id=""logoContainer"" border=""0"" cellpadding=""0"" cellspacing=""0"" align=""" & Me.alignment & """><tr><td>" & vbCrLf &
         "                           <td><img src="" data:image/png;base64," & Convert.ToBase64String(imgData) & """ /></td>" & vbCrLf &
         "                        </table></td></tr><tr><td>"

      Else
         Return ""
      End If
   End Function

   ''' <summary>
   ''' Adds a leading slash when missing, so "inbox?x=1" and "/inbox?x=1" produce the same URL after
   ''' AppUrl.
   ''' </summary>
   Protected Function appLinkFullPath(pathAndQS As String) As String
      If Not pathAndQS.StartsWith("/") Then pathAndQS = "/" & pathAndQS
      Return u.AppUrl & pathAndQS
   End Function

   ''' <summary>
   ''' Private single-argument overload the public overloads use to place the encoded query after
   ''' "?QS=".
   ''' </summary>
   Private Function appLink(qs As String) As String
      Return u.AppUrl & "?QS=" & qs
   End Function

   ''' <summary>
   ''' The default loginUserKey of -1 fails the &gt;= 0 test in the string overload, so with default
   ''' arguments no login token is added and the insertUrl path is not taken.
   ''' </summary>
   Protected Function appLink(aid As String, key As Long, Optional io As String = "", Optional loginUserKey As Long = -1, Optional loginCompanyKey As Long = 0, Optional loginLinkExpires As String = "", Optional loginLastPositionText As String = "") As String
      Return appLink(aid, key.ToString, io, loginUserKey, loginCompanyKey, loginLinkExpires, loginLastPositionText)
   End Function

   ''' <summary>
   ''' Builds "aid=…&amp;k=…", plus "&amp;io=…" when io is non-empty, then passes the string through
   ''' Encrypt. With loginUserKey &gt;= 0 and loginCompanyKey &gt; 0, an "&amp;a=" auth token is
   ''' appended after the encrypted part and the result of insertUrl with an expiry date is
   ''' returned. Otherwise the plain app link is returned.
   ''' </summary>
   Protected Function appLink(aid As String, key As String, Optional io As String = "", Optional loginUserKey As Long = 0, Optional loginCompanyKey As Long = 0, Optional loginLinkExpires As String = "", Optional loginLastPositionText As String = "") As String
      Dim str As String = "aid=" & aid & "&k=" & key
      If io.Length > 0 Then str &= "&io=" & io
      str = u.Encrypt(str, True, False, False)
      If loginUserKey >= 0 And loginCompanyKey > 0 Then
         str &= "&a=" & u.getEncryptedAuthToken(loginUserKey, loginCompanyKey, loginLinkExpires, loginLastPositionText, "session")
         Dim expireDate As Date
         ' A non-empty loginLinkExpires is parsed with Convert.ToDateTime, which throws on text it
         ' cannot parse; an empty one uses the company's default email expiration.
         If u.OverrideBlank(loginLinkExpires, "").Length > 0 Then
            expireDate = Convert.ToDateTime(loginLinkExpires)
         Else
            expireDate = f.getCompanyEmailExpirationDaysDefault(companyKey)
         End If
         Return f.insertUrl(companyKey, userKey, appLink(str), expireDate)
      End If

      Return appLink(str)
   End Function


   ''' <summary>
   ''' Serializes io with a seconds-precision ISO-style date format, so initRequest can rebuild it
   ''' with the same serializer type, then delegates.
   ''' </summary>
   Protected Function appLink(aid As String, key As Long, io As ASObject, Optional loginUserKey As Long = -1, Optional loginCompanyKey As Long = 0, Optional loginLinkExpires As String = "", Optional loginLastPositionText As String = "") As String
      Dim ser As New GALTEVIO.Framework.Converters.WJsonSerializer
      Dim s As String = ser.SerializeASObject(io, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
      Return appLink(aid, key, s, loginUserKey, loginCompanyKey, loginLinkExpires, loginLastPositionText)
   End Function

   ''' <summary>
   ''' Returns "" for a key of zero or less or for an unhandled server type. Otherwise it builds a
   ''' download link for the attachment that depends on the company's storage server type.
   ''' </summary>
   Protected Function getAttachmentLink(key As Long) As String
      Dim str As String = ""
      Dim attachmentKey As Long = u.OverrideBlank(key)
      If attachmentKey > 0 Then
         Dim path, name, fileid As String
         path = Nothing
         name = Nothing
         fileid = Nothing
         Dim wd As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, 0)

         d.RemoveParameters(True)
         d.AddParameter("@AttachmentKey", attachmentKey, 0, 0)
         ' Path, FileName and FileID stay Nothing when no row is found.
         Dim dr As DataRow = d.ExecuteDataRow("sptAttachmentGet")
         If dr IsNot Nothing Then
            path = u.OverrideNull(dr("Path"))
            name = u.OverrideNull(dr("FileName"))
            fileid = u.OverrideNull(dr("FileID"))
         End If

         Select Case wd.type
            ' For WebDAV and SharePoint the link points into the server's attachments folder.
            ' EscapeDataString encodes "/" as %2F, and the Replace restores it so folders stay
            ' folders; for example, "docs/a b.pdf" becomes "docs/a%20b.pdf". The "a" parameter
            ' carries the encrypted "0|" plus the company key.
            Case ServerType.WebDAV, ServerType.SharePoint
               'Path eventually is something like 10xxx/CUSTOMERKEYXXX/, redirects you back to download file
               str = u.EndsWith(wd.serverURL, "/") & "attachments/" & Uri.EscapeDataString(u.EndsWith(path, "/") & name).Replace("%2F", "/") & "?a=" & u.Encrypt("0|" & companyKey, True)
            Case ServerType.Box
               Dim bwd As New BoxWebDav(userKey, companyKey, HttpContext.Current.Server, wd)
               ' Without a stored FileID the file is found by folder path and name, and the ID
               ' found is saved so later calls skip this lookup.
               If u.OverrideBlank(fileid) = "" Then
                  Dim fi As WebDAVListItem = bwd.getFolderByPath(bwd.pathEndsWith("attachments") & path)
                  If fi IsNot Nothing Then
                     fileid = bwd.getFileID(fi.id, name)
                     If u.OverrideBlank(fileid) <> "" Then
                        UpdateAttachmentFileID(attachmentKey, fileid)  'update the fileid so that a future call to download does not have to do this again
                     End If
                  End If
               End If
               str = bwd.getDownloadLink(fileid)
            ' Amazon and Wasabi use the object key "attachments/" plus the path and file name.
            Case ServerType.Amazon, ServerType.Wasabi
               Dim awd As AmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey, HttpContext.Current.Server, wd)
               str = awd.getDownloadLink("attachments/" & u.EndsWith(path, "/") & name)
            Case Else
               str = ""
         End Select
      Else
         str = ""

      End If
      Return str
   End Function
   ''' <summary>
   ''' Writes the file ID through its own DAL instance, with only the two parameters this procedure
   ''' needs.
   ''' </summary>
   Public Sub UpdateAttachmentFileID(AttachmentKey As Long, FileID As String)
      Dim dal1 As New DAL
      dal1.RemoveParameters(False)
      dal1.AddParameter("@AttachmentKey", AttachmentKey, 0, 0)
      dal1.AddParameter("@FileID", FileID, 0, 0)
      dal1.ExecNonQuery("sptAttachmentUpdateFileID")
   End Sub
   ''' <summary>
   ''' Renders each custom field of a field set as a label/value row, using spCF_GetFieldData in
   ''' print mode. DisplayType 8 gives a bold caption and other types a muted one; type 3 is
   ''' formatted as a short date. The HTMLArea type is inserted unencoded so its markup renders,
   ''' while all other values are HTML-encoded. A key of zero or less, or no rows, returns "".
   ''' </summary>
   Protected Function renderCF(customFieldKey As Long, Optional supressIfBlank As Boolean = False) As String
      Dim s As String = ""
      If customFieldKey > 0 Then
         d.RemoveParameters(False)
         d.AddParameter("@ObjectFieldSetKey", customFieldKey, 0, 0)
         d.AddParameter("@PrintMode", 1L, 0, 0)

         Dim cfGroups As Array = d.ExecuteArrayList("spCF_GetFieldData").ToArray
         If cfGroups.Length > 0 Then
            Dim displayType As Integer
            Dim item As ASObject
            Dim txt As String
            Dim txtColor As EmailTextColor
            For Each item In cfGroups
               txt = u.OverrideBlank(item("FieldValue"))
               displayType = u.OverrideBlank(item("DisplayType"), 0, "")
               ' With supressIfBlank False every field is rendered; with True, only fields with
               ' non-empty values.
               If Not supressIfBlank Or txt.Length > 0 Then
                  txtColor = IIf(displayType = 8, EmailTextColor.Bold, EmailTextColor.Muted)
                  If displayType = 3 Then
                     s &= labelAndValue(u.OverrideBlank(item("Caption")), formatDate(txt, DateFormat.ShortFormat), False, txtColor, EmailTextColor.Normal, 3, EmailTextSize.Normal, False, HorizontalAlign.Left, False)
                  Else
                     s &= labelAndValue(u.OverrideBlank(item("Caption")), IIf(displayType = CFManager.STCFDisplayType.HTMLArea, txt, HttpUtility.HtmlEncode(txt)), False, txtColor, EmailTextColor.Normal, 3, EmailTextSize.Normal, False, HorizontalAlign.Left, False)
                  End If
               End If
            Next
         End If
      End If
      Return s
   End Function


   ''' <summary>
   ''' For languages other than English, fetches a JSON string table from a remote strings host,
   ''' named after the page's base type and langID. Any failure, or an empty type name, falls back
   ''' to processPage with no table, which keeps the default texts.
   ''' </summary>
   Private Function language(pageHTML As String) As String
      Dim trans As ASObject

      If langID = "EN" Then
         trans = Nothing
         Return processPage(pageHTML, trans)

      Else

         Dim url As String
         Try
            Dim ClassName As String = Me.GetType.BaseType.Name
            If ClassName.Length = 0 Then
               'somehow we lost our classname, just return EN
               trans = Nothing
               Return processPage(pageHTML, trans)
            End If

            url = "https://strings.example/emailv2.emaildesigns." & ClassName.ToLower & "_" & langID & ".json"
            Dim s As String = u.RenderPageFromDifferentDomain(url)
            Dim ser As New GALTEVIO.Framework.Converters.WJsonSerializer
            trans = ser.DeserializeObject(s)

            Return processPage(pageHTML, trans)


         Catch ex As Exception
            'using Try - Catch in case the KB content for this language has not yet been completed
            'in this case, the Catch condition would occur
            trans = Nothing

            Return processPage(pageHTML, trans)
         End Try

      End If

   End Function


   ''' <summary>
   ''' Walks the |number|text| markers in order, copying the text between them and replacing each
   ''' marker with translate's result; p marks where the previous marker ended. For "Hi |5|Due| now"
   ''' with S5 = "Vence" the result is "Hi Vence now"; with no table it is "Hi Due now".
   ''' </summary>
   Private Function processPage(text As String, Optional trans As ASObject = Nothing) As String
      Dim RegPattern = "\|(\d+)\|([^\|]*)\|"
      Dim str As String = ""
      Dim idx, length As Integer
      Dim val, NewVal As String
      val = ""
      NewVal = ""

      Dim p As Integer = 0

      For Each mtch As Match In Regex.Matches(text, RegPattern, RegexOptions.IgnoreCase)
         With mtch
            idx = .Index
            length = .Length
            val = .Value
         End With

         If idx < text.Length Then str &= text.Substring(p, idx - p)
         NewVal = translate(val, trans)
         ' An empty translation keeps the whole marker, pipes included.
         If NewVal = "" Then NewVal = val
         str &= NewVal
         p = idx + length
      Next

      ' Copies whatever follows the last marker, or the whole text if nothing matched.
      If p < text.Length Then str &= text.Substring(p)

      Return str
   End Function

   ''' <summary>
   ''' Splitting "|5|Due|" on pipes gives "", "5", "Due", "", so split(1) is the string number and
   ''' split(2) the default text. A positive number with a matching "S5"-style entry in the table
   ''' returns that entry; otherwise the default text is returned.
   ''' </summary>
   Private Function translate(processString As String, trans As ASObject) As String
      Dim split = processString.Split("|"c)

      If split.Length >= 3 Then
         If trans IsNot Nothing Then
            Dim num As Long = u.OverrideBlank(split(1), 0, "")
            If num > 0 Then
               If trans.Item("S" & num.ToString) IsNot Nothing Then Return trans.Item("S" & num.ToString)
            End If
         End If
      End If

      Return u.OverrideBlank(split(2))
   End Function

End Class
End Namespace
