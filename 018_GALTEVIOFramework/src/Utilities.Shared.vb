''' <summary>
''' Members the other parts call on this Utilities: XML, HTML, HTTP and drop-down helpers and
''' their enums, notification types, the real-time queue and site-admin logins.
''' </summary>
Partial Public Class Utilities

#Region "Enums"

    ''' <summary>
    ''' Only two values exist and every later name is an alias: Down, Downstream and MinDate equal
    ''' Newest (1), and Up, Upstream and MaxDate equal Oldest (2). Code that compares values cannot
    ''' tell aliases apart, and ToString on 1 or 2 may return any of the names that share that
    ''' value.
    ''' </summary>
    Public Enum DateDirection
        Newest = 1
        Oldest = 2
        Down = Newest
        Up = Oldest
        Downstream = Newest
        Upstream = Oldest
        MinDate = Newest
        MaxDate = Oldest
    End Enum

    ''' <summary>
    ''' Numbered from 1, so a variable left at 0 matches none of the three members.
    ''' </summary>
    Public Enum ValidTypes
        Email = 1
        Number = 2
        DateValue = 3
    End Enum

    ''' <summary>
    ''' Numbered 1 to 9 with no zero member, so a default value of 0 is not a defined Range.
    ''' </summary>
    Public Enum Range
        ThisYear = 1
        ThisMonth = 2
        ThisWeek = 3
        Today = 4
        LastYear = 5
        LastMonth = 6
        LastWeek = 7
        YearToDate = 8
        MonthToDate = 9
    End Enum

    ''' <summary>
    ''' Entity of a notification. ToString() is the type name stored for the API and the value is
    ''' the type number; 1 to 20 are the pairs the API's NotificationEntities reads back. The
    ''' growl-only types follow.
    ''' </summary>
    Public Enum NotificationType
        ''' <summary>
        ''' The lowercase, underscored names are kept as written because ToString is the stored type
        ''' name. Renaming a member changes what is stored, and renumbering one changes the type
        ''' number.
        ''' </summary>
        estimate = 1
        timesheet = 2
        task_assignment = 3
        expense = 4
        po = 5
        io = 6
        bo = 7
        quote = 8
        voucher = 9
        credit_card = 10
        invoice = 11
        calendar = 12
        deliverable_approve = 13
        tracking = 14
        journalentry = 15
        meeting_approve = 16
        conversation = 17
        project_request = 18
        revenue_forecast = 19
        billing_worksheet = 20
        ''' <summary>
        ''' From 21 on the names use other casing. Several look like earlier members
        ''' (billing_worksheet 20 and BillingWorksheet 26, credit_card 10 and CreditCard 31), but
        ''' they are separate members with their own names and numbers.
        ''' </summary>
        Activity = 21
        Assignment = 22
        BankDeposit = 23
        BankWithdrawal = 24
        Billing = 25
        BillingWorksheet = 26
        BroadcastOrder = 27
        CGReminder = 28
        CLIENT_INVOICE = 29
        CalendarMeetings_Submitted = 30
        CreditCard = 31
        CreditCardStatusUpdate = 32
        Forecast = 33
        Form = 34
        Forms = 35
        InsertionOrder = 36
        Meeting = 37
        MeetingRequest = 38
        MediaBroadcastOrder = 39
        ProjectRequest = 40
        ProjectRequestApprovalAvail = 41
        ProjectRequestApprovalUserAvailable = 42
        PurchaseOrder = 43
        PurchaseOrderReceived = 44
        PurchaseOrderSent = 45
        PurchasingInvoice = 46
        Purchasing_Credit_Card = 47
        Request = 48
        ReviewRoundStarted = 49
        Rounds = 50
        Task = 51
        TimesheetSubmittal = 52
        User = 53
        VoucherApprovals = 54
        deliverable = 55
        eventsInvitation = 56
        requestForQuoteStatusChange = 57
    End Enum

#End Region

#Region "Site admin login"

    ''' <summary>
    ''' The signed site-admin login handoff, as VerifySiteAdminLoginHandoff reads it.
    ''' </summary>
    Public Class SiteAdminLogin
        ''' <summary>
        ''' The string fields start as "", so a handoff read with a missing part leaves empty text
        ''' rather than Nothing; the Long keys start at 0.
        ''' </summary>
        Public Host As String = ""
        Public UserKey As Long
        Public CompanyKey As Long
        Public Nonce As String = ""
        Public IssueKey As String = ""
        Public BrainUser As String = ""
    End Class

#End Region

#Region "Real-time notifications"

    ''' <summary>
    ''' Queues a real-time notification for the company in tRTNQueue, where the server-sent events
    ''' service reads it (CompanyKey, Message). The message is a JSON object whose "data" object
    ''' carries the caller's data with the event name (aid) and the acting user added.
    ''' </summary>
    Public Sub realTimeNotification(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal aid As String,
          Optional ByVal data As Object = Nothing, Optional ByVal userKeyToNotify As Long = 0,
          Optional ByVal rightsEntity As String = Nothing, Optional ByVal rightsEntityKey As Long = 0, Optional ByVal rightsLevel As Integer = 0)

        Try
            ' The payload is built as a copy. An IDictionary's entries are copied key by key, any
            ' other non-Nothing data is wrapped under "value", and Nothing adds nothing beyond aid
            ' and loggedUserKey. For example, data {id=5} with aid "saved" and user 7 yields data
            ' {id:5, aid:"saved", loggedUserKey:7}.
            Dim payload As New Hashtable
            If TypeOf data Is IDictionary Then
                For Each entry As DictionaryEntry In CType(data, IDictionary)
                    payload(entry.Key) = entry.Value
                Next
            ElseIf data IsNot Nothing Then
                payload("value") = data
            End If
            ' These are added only when missing, so an aid or loggedUserKey the caller put in data
            ' wins inside "data"; the outer message always carries the parameter values.
            If Not payload.ContainsKey("aid") Then payload("aid") = aid
            If Not payload.ContainsKey("loggedUserKey") Then payload("loggedUserKey") = loggedUserKey

            Dim message As New Hashtable
            message("aid") = aid
            message("companyKey") = companyKey
            message("loggedUserKey") = loggedUserKey
            message("userKeyToNotify") = userKeyToNotify
            ' The three rights fields go in together, and only when rightsEntity is non-blank
            ' after OverrideBlank; otherwise rightsEntityKey and rightsLevel are dropped even if
            ' set.
            If OverrideBlank(rightsEntity).Length > 0 Then
                message("rightsEntity") = rightsEntity
                message("rightsEntityKey") = rightsEntityKey
                message("rightsLevel") = rightsLevel
            End If
            message("data") = payload

            Dim d As New DAL
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            ' The Hashtables serialize as JSON objects with their key order left to the Hashtable,
            ' so readers must look fields up by name, not by position.
            d.AddParameter("@Message", Newtonsoft.Json.JsonConvert.SerializeObject(message), 0, 0)
            d.ExecNonQuery(CommandType.Text, "INSERT INTO tRTNQueue (CompanyKey, Message) VALUES (@CompanyKey, @Message)")
        Catch ex As Exception
            ' Every failure, from building the JSON to the insert, is only logged. The caller
            ' never sees an exception, and the notification is simply not queued.
            logDebug("[RTN] realTimeNotification failed. CompanyKey=" & companyKey & "; aid=" & aid & "; Error=" & ex.Message)
        End Try
    End Sub

#End Region

#Region "Strings and files"

    ''' <summary>
    ''' True when the text is a number: digits, an optional leading minus and at most one
    ''' decimal separator.
    ''' </summary>
    Public Function IsStringNumeric(ByVal value As Object, Optional ByVal decimalSeparator As String = ".") As Boolean
        ' Surrounding spaces are trimmed first, so " 12 " counts as numeric.
        Dim s As String = OverrideNull(value).Trim()
        If s.Length = 0 Then Return False
        ' The separator is escaped so "." matches only a literal dot. Traced: "-12.5", "12.", ".5"
        ' and "-.5" match; "1,000", "1e5", "+1" and "-" do not. There is no grouping and no range
        ' check, so a matching string may still overflow a numeric type.
        Return Regex.IsMatch(s, "^-?(\d+(" & Regex.Escape(decimalSeparator) & "\d*)?|" & Regex.Escape(decimalSeparator) & "\d+)$")
    End Function

    ''' <summary>
    ''' Quotes and defuses a free-text value put into SQL text. With allowDBColumns (report
    ''' formulas) "#" stays, as it marks date literals there.
    ''' </summary>
    Public Function scrubFreeSQLParameter(ByVal strValue As Object, Optional ByVal allowDBColumns As Boolean = False) As String
        If IsDBNull(strValue) = False Then

            Dim bPotentialSQLInjection As Boolean = False

            ' The flag is computed on the original text, before any replacement below. The keyword
            ' rewriting therefore runs only when that text held a quote, "--", ";" or, without
            ' allowDBColumns, "#".
            If strValue.ToString().Contains("'") Or strValue.ToString.Contains("--") Or strValue.ToString.Contains(";") Or (strValue.ToString.Contains("#") And Not allowDBColumns) Then
                bPotentialSQLInjection = True
            End If

            ' Order matters: backslash-quote pairs are removed before the remaining single quotes
            ' are doubled, so "\'" never turns into "\''". No enclosing quotes are added; the
            ' caller writes those around the result.
            strValue = Replace(strValue, "\''", "")
            strValue = Replace(strValue, "\'", "")
            strValue = Replace(strValue, "'", "''")
            ' Wrapping % in brackets makes it a literal percent sign inside a LIKE pattern instead
            ' of a wildcard.
            strValue = Replace(strValue, "%", "[%]")

            strValue = Replace(strValue, "--", "")
            strValue = Replace(strValue, ";", "")
            If Not allowDBColumns Then strValue = Replace(strValue, "#", "''")

            ' Each listed keyword followed by a space, in any case, is wrapped in &nbsp; entities.
            ' Trace for "O'Brien; drop table": doubling quotes gives "O''Brien; drop table", the
            ' semicolon is removed, then "drop " becomes "&nbsp;drop&nbsp;", giving "O''Brien
            ' &nbsp;drop&nbsp;table".
            If bPotentialSQLInjection = True Then
                strValue = Regex.Replace(strValue, "xp_ ", "&nbsp;xp_&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "update ", "&nbsp;update&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "insert ", "&nbsp;insert&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "drop ", "&nbsp;drop&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "alter ", "&nbsp;alter&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "create ", "&nbsp;create&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "rename ", "&nbsp;rename&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "delete ", "&nbsp;delete&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "replace ", "&nbsp;replace&nbsp;", RegexOptions.IgnoreCase)
                strValue = Regex.Replace(strValue, "declare ", "&nbsp;declare&nbsp;", RegexOptions.IgnoreCase)
            End If
            Return strValue

        Else
            Return strValue

        End If
    End Function

    ''' <summary>
    ''' The text escaped for use as one part of a URL path or query.
    ''' </summary>
    Public Function URLSafe(ByVal value As Object) As String
        ' Each reserved character is percent-encoded as UTF-8, including "/", "&" and "?", so the
        ' result fits one path segment or one query value; for example "a b&c" becomes
        ' "a%20b%26c".
        Return Uri.EscapeDataString(OverrideNull(value))
    End Function

    ''' <summary>
    ''' Values below 10 get one leading zero, so 5 gives "05" and 12 stays "12".
    ''' </summary>
    Public Function padZero(ByVal val As Short) As String
        If val < 10 Then
            Return "0" & val.ToString
        Else
            Return val.ToString
        End If
    End Function

    ''' <summary>
    ''' Replaces every character a file or folder name cannot hold with the replacement.
    ''' </summary>
    Public Function FileSystemSafe(ByVal name As Object, Optional ByVal replacement As String = "") As String
        Dim sb As New StringBuilder(OverrideNull(name))
        ' The platform's list of invalid characters is extended with the characters Windows
        ' reserves, so names stay usable on Windows even where the platform list is shorter. Trace
        ' with replacement "_": "a:b?.txt" gives "a_b_.txt"; with the default "" those characters
        ' are dropped.
        Dim invalid As New List(Of Char)(Path.GetInvalidFileNameChars())
        For Each c As Char In "\/:*?""<>|"
            If Not invalid.Contains(c) Then invalid.Add(c)
        Next
        Dim result As New StringBuilder
        For Each c As Char In sb.ToString
            If invalid.Contains(c) Then result.Append(replacement) Else result.Append(c)
        Next
        Return result.ToString
    End Function

    ''' <summary>
    ''' The request parameters as addParam lines on a RemoteObjectRequest variable, to replay a
    ''' call in a test.
    ''' </summary>
    Public Function getROParmsForTest(ByVal parms As ASObject, ByVal variableName As String) As String
        Dim sb As New StringBuilder
        If parms Is Nothing Then Return ""
        ' There is one line per key, in the order parms.Keys enumerates them, each ending in CR
        ' LF.
        For Each key As Object In parms.Keys
            Dim value As Object = parms(key)
            Dim literal As String
            If value Is Nothing OrElse IsDBNull(value) Then
                literal = "Nothing"
            ElseIf TypeOf value Is Boolean Then
                ' CStr of a Boolean gives "True" or "False", which are valid VB literals as they
                ' stand.
                literal = CStr(value)
            ElseIf IsNumeric(value) AndAlso Not TypeOf value Is String Then
                ' Non-string numbers use the invariant culture, so 1.5 stays "1.5" and compiles
                ' rather than becoming "1,5". A numeric String is still quoted below, which keeps
                ' its type.
                literal = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
            Else
                ' Everything else, dates included, becomes a VB string literal with inner quotes
                ' doubled; for example O"K gives "O""K".
                literal = """" & Convert.ToString(value).Replace("""", """""") & """"
            End If
            sb.Append(variableName & ".addParam(""" & CStr(key) & """, " & literal & ")" & vbCrLf)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' When decodeEntities is set, entities are decoded to their characters instead of dropped.
    ''' </summary>
    Public Function StripHTML(ByVal source As Object, Optional ByVal trimResult As Boolean = False, Optional ByVal decodeEntities As Boolean = False) As String
        ' Whitespace is collapsed first and tags are replaced afterwards, so the CR, LF and tab
        ' characters that the tag rules insert survive into the result.
        Try

            Dim result As String

            ' Remove HTML Development formatting
            ' Replace line breaks with space
            ' because browsers inserts space
            result = OverrideNull(source).Replace(vbCr, " ")
            ' Replace line breaks with space
            ' because browsers inserts space
            result = result.Replace(vbLf, " ")
            ' Remove step-formatting
            result = result.Replace(vbTab, String.Empty)
            ' Remove repeating spaces because browsers ignore them
            result = Regex.Replace(result, "( )+", " ")

            ' Remove the header (prepare first by clearing attributes)
            result = Regex.Replace(result, "<( )*head([^>])*>", "<head>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<( )*(/)( )*head( )*>)", "</head>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The .* here does not cross line breaks, which is why CR and LF were turned into
            ' spaces first: a head block spanning several source lines is still removed whole. The
            ' opening and closing tags were normalised just above so that this one pattern matches
            ' them.
            result = Regex.Replace(result, "(<head>).*(</head>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' remove all scripts (prepare first by clearing attributes)
            result = Regex.Replace(result, "<( )*script([^>])*>", "<script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<( )*(/)( )*script( )*>)", "</script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Script content is removed along with its tags, so code text never reaches the
            ' output.
            result = Regex.Replace(result, "(<script>).*(</script>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' remove all styles (prepare first by clearing attributes)
            result = Regex.Replace(result, "<( )*style([^>])*>", "<style>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "(<( )*(/)( )*style( )*>)", "</style>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Style rules are removed with their tags, so CSS text does not appear in the output.
            result = Regex.Replace(result, "(<style>).*(</style>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            'insert tabs in spaces of <td> tags
            result = Regex.Replace(result, "<( )*td([^>])*>", vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' insert line breaks in places of <BR> and <LI> tags
            result = Regex.Replace(result, "<( )*br( )*>", vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' List items start on a new line; no bullet character is added.
            result = Regex.Replace(result, "<( )*li( )*>", vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' insert line paragraphs (double line breaks) in place
            ' if <P>, <DIV> and <TR> tags
            result = Regex.Replace(result, "<( )*div([^>])*>", vbCr & vbLf & vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "<( )*tr([^>])*>", vbCr & vbLf & vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The starts of paragraphs, divs and table rows each give a blank line. Their closing
            ' tags add nothing and fall to the general tag removal below.
            result = Regex.Replace(result, "<( )*p([^>])*>", vbCr & vbLf & vbCr & vbLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Remove remaining tags like <a>, links, images,
            ' comments etc - anything that's enclosed inside < >
            result = Regex.Replace(result, "<[^>]*>", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Tags are removed before entities are decoded, so "&lt;b&gt;" ends up as the literal
            ' text "<b>" rather than being stripped as a tag. This path decodes every named and
            ' numeric entity and returns before the hand-written replacements below.
            If decodeEntities Then Return If(trimResult, HttpUtility.HtmlDecode(result).Trim(), HttpUtility.HtmlDecode(result))

            ' replace special characters:
            result = Regex.Replace(result, " ", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Without decodeEntities, only the entities listed here are mapped to plain text. The
            ' catch-all after them deletes any other entity of 2 to 6 characters, numeric ones
            ' included.
            result = Regex.Replace(result, "&bull;", " * ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&lsaquo;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&rsaquo;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&trade;", "(tm)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&frasl;", "/", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' &lt; and &gt; become angle brackets only after tag removal, so the brackets they
            ' produce stay in the text.
            result = Regex.Replace(result, "&lt;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&gt;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&copy;", "(c)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = Regex.Replace(result, "&reg;", "(r)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)


            ' Remove all others.
            result = Regex.Replace(result, "&(.{2,6});", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If trimResult = True Then
                result = result.Trim()
            End If

            Return result

        Catch ex As SystemException
            ' On a SystemException the exception message is returned in place of the stripped
            ' text, so callers receive it as ordinary output.
            Return ex.Message
        End Try
    End Function

#End Region

#Region "XML"

    ''' <summary>
    ''' NodeName is an XPath relative to Node. When nothing matches, a child element with that
    ''' literal name is appended, so creation works only for a plain element name. The node returned
    ''' must be an element, or the final CType fails.
    ''' </summary>
    Public Function XMLSetNodeValue(ByVal Doc As XmlDocument, ByVal Node As XmlNode, ByVal NodeName As String, ByVal Value As String, Optional ByVal CDATA As Boolean = False) As XmlElement
        Dim vNode As XmlNode
        Dim vCDATA As XmlCDataSection
        vNode = Node.SelectSingleNode(NodeName)
        If IsNothing(vNode) Then
            vNode = XMLAppendChild(Doc, Node, NodeName, Value, CDATA)
        Else
            If CDATA Then
                vCDATA = Doc.CreateCDataSection(Value)
                ' RemoveAll on an element clears its attributes as well as its children, so
                ' writing CDATA drops any attributes of the existing node; the InnerText branch
                ' keeps them.
                vNode.RemoveAll()
                vNode.AppendChild(vCDATA)
            Else
                vNode.InnerText = Value
            End If
        End If
        Return CType(vNode, XmlElement)
    End Function

    ''' <summary>
    ''' Value is parsed as XML markup and replaces the existing node's children; malformed markup
    ''' throws an XmlException out of this method.
    ''' </summary>
    Public Function XMLSetNodeXML(ByVal Doc As XmlDocument, ByVal Node As XmlNode, ByVal NodeName As String, ByVal Value As String) As XmlElement
        Dim vNode As XmlNode
        vNode = Node.SelectSingleNode(NodeName)
        If IsNothing(vNode) Then
            vNode = XMLAppendChildXML(Doc, Node, NodeName, Value)
        Else
            vNode.InnerXml = Value
        End If
        Return CType(vNode, XmlElement)
    End Function

    ''' <summary>
    ''' SetNamedItem replaces an attribute of the same name, so repeated calls leave one attribute
    ''' holding the last value. Node must be an element, because other node kinds have no Attributes
    ''' collection.
    ''' </summary>
    Public Sub XMLSetAttrValue(ByVal Doc As XmlDocument, ByVal Node As XmlNode, ByVal Attribute As String, ByVal Value As String)
        Dim v As XmlAttribute
        v = Doc.CreateAttribute(Attribute)
        v.Value = Value
        Node.Attributes.SetNamedItem(v)
    End Sub

    ''' <summary>
    ''' This always appends a new element, even when a child of that name already exists;
    ''' XMLSetNodeValue updates one in place instead. InnerText escapes markup characters, while
    ''' CDATA keeps them verbatim.
    ''' </summary>
    Public Function XMLAppendChild(ByVal doc As XmlDocument, ByVal Node As XmlNode, ByVal ChildName As String, Optional ByVal Value As String = "", Optional ByVal CDATA As Boolean = False) As XmlElement
        Dim xNode As XmlElement
        Dim vCDATA As XmlCDataSection
        xNode = doc.CreateElement(ChildName)
        If CDATA Then
            vCDATA = doc.CreateCDataSection(Value)
            xNode.AppendChild(vCDATA)
        Else
            xNode.InnerText = Value
        End If
        Node.AppendChild(xNode)
        Return xNode
    End Function

    ''' <summary>
    ''' Prefix and NamespaceURI go to CreateElement, so the child is named prefix:ChildName and
    ''' belongs to that namespace.
    ''' </summary>
    Public Function XMLAppendChild(ByVal doc As XmlDocument, ByVal Node As XmlNode, ByVal ChildName As String, ByVal Prefix As String, ByVal NamespaceURI As String, Optional ByVal Value As String = "", Optional ByVal CDATA As Boolean = False) As XmlElement
        Dim xNode As XmlElement
        Dim vCDATA As XmlCDataSection
        xNode = doc.CreateElement(Prefix, ChildName, NamespaceURI)
        If CDATA Then
            vCDATA = doc.CreateCDataSection(Value)
            xNode.AppendChild(vCDATA)
        Else
            xNode.InnerText = Value
        End If
        Node.AppendChild(xNode)
        Return xNode
    End Function

    ''' <summary>
    ''' There are three cases. An empty ChildName appends the parsed Value straight into Node and
    ''' returns Node. ForceNew always adds a new element. Otherwise Value is added after the content
    ''' of the first existing match, or put in a new element when none exists.
    ''' </summary>
    Public Function XMLAppendChildXML(ByVal doc As XmlDocument, ByVal Node As XmlNode, ByVal ChildName As String, ByVal Value As String, Optional ByVal ForceNew As Boolean = True) As XmlElement
        Dim xNode As XmlElement
        Dim xNodeRef As XmlNode
        Dim xFrag As XmlDocumentFragment
        If ChildName.Length > 0 Then
            If ForceNew Then
                xNode = doc.CreateElement(ChildName)
                xNode.InnerXml = Value
                Node.AppendChild(xNode)
                Return xNode
            Else
                xNodeRef = Node.SelectSingleNode(ChildName)
                If IsNothing(xNodeRef) Then
                    xNode = doc.CreateElement(ChildName)
                    xNode.InnerXml = Value
                    Node.AppendChild(xNode)
                    Return xNode
                Else
                    ' Appending a fragment keeps the existing content. Example: with
                    ' <Items><I>1</I></Items> present, ChildName "Items", Value "<I>2</I>" and
                    ' ForceNew False give <Items><I>1</I><I>2</I></Items>.
                    xFrag = doc.CreateDocumentFragment
                    xFrag.InnerXml = Value
                    xNodeRef.AppendChild(xFrag)
                    Return TryCast(xNodeRef, XmlElement)
                End If
            End If
        Else
            xFrag = doc.CreateDocumentFragment
            xFrag.InnerXml = Value
            Node.AppendChild(xFrag)
            ' TryCast gives Nothing when Node is not an element, such as a document node, even
            ' though the fragment has still been appended.
            Return TryCast(Node, XmlElement)
        End If
    End Function

    ''' <summary>
    ''' Inner text of the first node the XPath selects, or defaultValue ("" for Nothing) when there is none.
    ''' </summary>
    Public Function XMLGetNodeValue(ByVal xNode As XmlNode, ByVal sNodeName As String, Optional ByVal defaultValue As String = "") As String
        ' A Nothing node or a Nothing default both give "" here, so the result is never Nothing.
        If xNode Is Nothing Then Return If(defaultValue, "")
        Dim xValue As XmlNode = xNode.SelectSingleNode(sNodeName)
        If xValue Is Nothing Then
            Return If(defaultValue, "")
        Else
            ' InnerText joins the text of all descendants, so a node with child elements returns
            ' their texts run together.
            Return xValue.InnerText
        End If
    End Function

    ''' <summary>
    ''' A missing attribute and an attribute with an empty value both return "", so callers cannot
    ''' tell them apart here.
    ''' </summary>
    Public Function XMLGetAttrValue(ByVal xElement As XmlNode, ByVal AttributeValue As String) As String
        Dim xNVal As XmlNode
        xNVal = xElement.Attributes.GetNamedItem(AttributeValue)
        If xNVal Is Nothing Then
            Return ""
        Else
            Return xNVal.Value
        End If
    End Function

#End Region

#Region "HTTP"

    Public Function MS_HTTPPost(ByVal server As String, ByVal body As String, Optional ByVal page As String = "/services/utilities.aspx", Optional ByVal Port As Int16 = 80, Optional ByVal UseSSL As Boolean = False) As String
        Dim sReturn As String
        Dim strPort As String = ""
        Dim strProtocol As String
        If UseSSL Then
            strProtocol = "https://"
        Else
            strProtocol = "http://"
        End If
        If Port <> 80 Then
            strPort = ":" & Port.ToString
        End If

        ' The body goes out with httpPostXML's defaults: POST, the form content type and a
        ' 180-second timeout.
        sReturn = httpPostXML(strProtocol & server & strPort & page, body)
        Return sReturn
    End Function

    Public Function httpPostXML(ByVal endPoint As String, Optional ByVal postData As String = "", Optional ByVal timeout As Long = 180000, Optional ByVal postType As String = "POST", Optional ByVal contentType As String = "application/x-www-form-urlencoded|application/xml") As String
        Dim encoder As New System.Text.UTF8Encoding

        Try
            ' ServicePointManager settings are process-wide and stay in effect for later requests
            ' made anywhere in the application.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf certPolicy.CheckValidationResult)

            'Process the POST
            Dim request As HttpWebRequest = CType(WebRequest.Create(endPoint), HttpWebRequest)
            ' The body is UTF-8 encoded and ContentLength is the byte count, not the character
            ' count, so "é" counts as 2.
            Dim bytes() As Byte = encoder.GetBytes(postData)
            ' Only the part before the first "|" is sent, so the default sends
            ' application/x-www-form-urlencoded; the text after the bar is never used.
            request.ContentType = contentType.Split("|"c)(0)
            request.ContentLength = bytes.Length
            request.Method = postType
            ' timeout is in milliseconds (180000 is three minutes) and must fit in an Integer for
            ' CInt.
            request.Timeout = CInt(timeout)
            Using requestStream = request.GetRequestStream
                requestStream.Write(bytes, 0, bytes.Length)
            End Using

            Using response = request.GetResponse
                Using sr As New StreamReader(response.GetResponseStream(), System.Text.Encoding.UTF8)
                    Dim sline As String = sr.ReadToEnd()
                    Return sline.ToString
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including an HTTP error status that makes GetResponse throw, returns
            ' "", the same result as an empty response body.
            Return ""
        End Try
    End Function

#End Region

#Region "Drop-downs"

    ''' <summary>
    ''' Trace: list "A,B", delimiter "," and prompt "Pick" give &lt;option
    ''' value=''&gt;Pick&lt;/option&gt;&lt;option value='A'&gt;A&lt;/option&gt;&lt;option
    ''' value='B'&gt;B&lt;/option&gt;. Empty items are kept, so "A,,B" also yields an option with an
    ''' empty value.
    ''' </summary>
    Public Function DDBuildDropDown(ByVal sList As String, ByVal sDelimiter As String, ByVal sPromptText As String) As String
        Dim sBuilder As New StringBuilder
        Dim arr As Array
        Dim i As Long

        If sPromptText Is Nothing Then sPromptText = ""
        ' Nothing or empty input still gives the prompt option alone, so the select always has at
        ' least one entry.
        If sList Is Nothing Or sDelimiter Is Nothing Then
            Return "<option value=''>" & sPromptText & "</option>"
        End If
        If sList.Length = 0 Then
            Return "<option value=''>" & sPromptText & "</option>"
        End If

        ' sPromptText is written without encoding, so it must already be valid HTML text.
        sBuilder.Append("<option value=''>" & sPromptText & "</option>")
        arr = sList.Split(sDelimiter)
        For i = 0 To UBound(arr)
            sBuilder.Append("<option value='" & EncodeOption(arr(i)) & "'>" & EncodeOption(arr(i)) & "</option>")
        Next
        Return sBuilder.ToString

    End Function

    Public Function DDBuildDropDown(ByVal sList As String, ByVal sDelimiter As String, Optional ByVal OptionIfEmpty As Boolean = True) As String
        Dim sReturn As String
        Dim sBuilder As New StringBuilder
        Dim arr As Array
        Dim i As Long

        ' A Nothing list or delimiter with OptionIfEmpty False returns Nothing. An empty list
        ' returns one blank option whatever OptionIfEmpty says.
        If Not sList Is Nothing And Not sDelimiter Is Nothing Then
            If sList.Length = 0 Then
                sReturn = "<option value=''></option>"
            Else
                ' Unlike the prompt overload, no blank option comes before the items.
                arr = sList.Split(sDelimiter)
                For i = 0 To UBound(arr)
                    sBuilder.Append("<option value='" & EncodeOption(arr(i)) & "'>" & EncodeOption(arr(i)) & "</option>")
                Next
                sReturn = sBuilder.ToString
            End If
        ElseIf OptionIfEmpty Then
            sReturn = "<option value=''></option>"
        End If
        Return sReturn
    End Function

    Public Function DDBuildDropDown(ByVal dv As DataView, ByVal sDisplayText As String, ByVal sValueText As String, Optional ByVal OptionIfEmpty As Boolean = True) As String
        Dim sbuilder As New StringBuilder
        Dim row As DataRowView

        If dv Is Nothing Then
            If OptionIfEmpty Then Return "<option value=''></option>"
            Return ""
        End If
        ' A missing field yields a single warning option instead of an exception.
        If Not dv.Table.Columns.Contains(sDisplayText) Then Return "<option value=''>********** Display Field Does Not Exist *******************</option>"
        ' A missing value column gets the same warning text as a missing display column. Columns
        ' are checked before rows, so the warning appears even for an empty table.
        If Not dv.Table.Columns.Contains(sValueText) Then Return "<option value=''>********** Display Field Does Not Exist *******************</option>"
        ' This counts the table's rows, not the view's. A view filtered down to nothing over a
        ' non-empty table returns "" rather than the blank option, and an empty table with
        ' OptionIfEmpty False also returns "".
        If dv.Table.Rows.Count = 0 Then
            If OptionIfEmpty Then Return "<option value=''></option>"
        End If
        For Each row In dv
            sbuilder.Append("<option value='" & EncodeOption(row(sValueText)) & "'>" & EncodeOption(row(sDisplayText)) & "</option>")
        Next
        Return sbuilder.ToString
    End Function

    ''' <summary>
    ''' The prompt option comes first even when dv is Nothing. Unlike the overload above, columns
    ''' are not checked, so a missing column name makes the row indexer throw.
    ''' </summary>
    Public Function DDBuildDropDown(ByVal dv As DataView, ByVal sDisplayText As String, ByVal sValueText As String, ByVal sPromptText As String) As String
        Dim sbuilder As New StringBuilder
        Dim row As DataRowView

        sbuilder.Append("<option value=''>" & sPromptText & "</option>")

        If dv Is Nothing Then Return sbuilder.ToString
        For Each row In dv
            sbuilder.Append("<option value='" & EncodeOption(row(sValueText)) & "'>" & EncodeOption(row(sDisplayText)) & "</option>")
        Next

        Return sbuilder.ToString
    End Function

    ''' <summary>
    ''' This is the same as the previous overload, except that the prompt option carries the given
    ''' value instead of an empty one.
    ''' </summary>
    Public Function DDBuildDropDown(ByVal dv As DataView, ByVal sDisplayText As String, ByVal sValueText As String, ByVal sPromptText As String, ByVal sPromptValue As String) As String
        Dim sbuilder As New StringBuilder
        Dim row As DataRowView

        ' sPromptValue and sPromptText are written without encoding, so sPromptValue must not
        ' contain a single quote.
        sbuilder.Append("<option value='" & sPromptValue & "'>" & sPromptText & "</option>")

        If dv Is Nothing Then Return sbuilder.ToString
        For Each row In dv
            sbuilder.Append("<option value='" & EncodeOption(row(sValueText)) & "'>" & EncodeOption(row(sDisplayText)) & "</option>")
        Next

        Return sbuilder.ToString
    End Function

    Private Function EncodeOption(ByVal Value As Object) As String
        ' HttpUtility.HtmlEncode also turns an apostrophe into &#39;, which keeps a value inside
        ' the single-quoted value attributes built here. Nothing and DBNull become an empty
        ' string.
        Return HttpUtility.HtmlEncode(OverrideNull(Value))
    End Function

    ''' <summary>
    ''' Marks the option whose quoted, encoded value matches as Selected; only the first match.
    ''' </summary>
    Public Function DDSetSelected(ByVal sDropDown As String, ByVal sValue As String) As String
        Dim intPos As Integer

        If sDropDown Is Nothing Then Return "<option value=''></option>"
        If sValue Is Nothing Then Return sDropDown

        ' The value is encoded and wrapped in single quotes the same way the builders write value
        ' attributes. Because EncodeOption turns apostrophes into &#39;, the only single quotes in
        ' encoded options are the attribute delimiters. The search is case-sensitive.
        sValue = "'" & EncodeOption(sValue) & "'"
        intPos = sDropDown.IndexOf(sValue)
        If intPos > 1 Then
            intPos += sValue.Length
            ' The marker goes right after the closing quote. Trace: "<option value='A'>A</option>"
            ' with value "A" finds "'A'" at 14 and inserts at 17, giving "<option value='A'
            ' Selected >A</option>".
            sDropDown = sDropDown.Insert(intPos, " Selected ")
        End If
        Return sDropDown
    End Function

    ' Release.InstallWeb (005) calls it.
    Public Sub SetFolderReadonly(ByVal FolderPath As String, ByRef SetReadOnly As Boolean, Optional ByVal IncludeSubfolders As Boolean = True)
        Dim i As Integer
        Try
            FolderPath = EndsWith(FolderPath, "\")
            If IncludeSubfolders Then
                ' Subfolders are handled first, each by its own call with its own Try. A subfolder
                ' that cannot be listed is skipped, while its siblings and this folder's files are
                ' still processed.
                Dim sFolders() As String = IO.Directory.GetDirectories(FolderPath)
                If sFolders.Length > 0 Then
                    For i = 0 To sFolders.GetUpperBound(0)
                        SetFolderReadonly(sFolders(i), SetReadOnly, IncludeSubfolders)
                    Next
                End If
            End If
            ' If FolderPath itself cannot be listed, the outer Catch ends this call without
            ' changing any of its files and without reporting anything to the caller.
            Dim sFiles() As String = IO.Directory.GetFiles(FolderPath)
            For i = 0 To sFiles.GetUpperBound(0)
                Try
                    If SetReadOnly Then
                        ' SetAttributes replaces all attributes, so ReadOnly also clears Hidden,
                        ' Archive and the rest, and Normal clears them all. Only files change,
                        ' folders keep their attributes, and failures are ignored per file.
                        IO.File.SetAttributes(sFiles(i), IO.FileAttributes.ReadOnly)
                    Else
                        IO.File.SetAttributes(sFiles(i), IO.FileAttributes.Normal)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
