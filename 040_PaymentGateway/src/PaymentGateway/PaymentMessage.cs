/*
 * Builds and interprets payment gateway messages on top of MessageBase. It holds merchant and
 * gateway settings and exposes them, along with the last exchange, as named properties through
 * ResolveField. The parse helpers each read one response format: key=value pairs, separated
 * columns, XML or JSON. Each helper stores what it finds in QueryKeys/QueryValues, FormKeys or one
 * of the two parsers, and passes each wanted field to the OnFieldParsed hook, which subclasses
 * override. GetProperty later reads from whichever of those stores holds data, and ResetState
 * clears them between requests.
 */
namespace PaymentGateway {
    using System;

    internal class PaymentMessage : MessageBase {

        /// <summary>
        /// Kept within 0 to 99 by SetGatewayNumber; assigning the field directly skips that check.
        /// </summary>
        protected internal int GatewayNumber;
        private TextBuffer gatewayUrl = new TextBuffer();
        private TextBuffer merchantLogin = new TextBuffer();
        private TextBuffer merchantPassword = new TextBuffer();
        /// <summary>
        /// ExtraFieldNames and ExtraFieldValues are parallel lists: the value for the name at index
        /// i sits at index i of the other list. FindExtraFieldValue, CopyExtraFieldsToSpecialFields
        /// and LoadExtraFields all rely on that pairing.
        /// </summary>
        protected internal ValueList ExtraFieldNames = new ValueList();
        protected internal ValueList ExtraFieldValues = new ValueList();
        /// <summary>
        /// Name/value pairs set through AddSpecialField; CopyExtraFieldsToSpecialFields overwrites
        /// the whole list.
        /// </summary>
        protected internal ObjectList SpecialFields = new ObjectList();
        protected internal TextBuffer RawRequest = new TextBuffer();
        protected internal TextBuffer UnencryptedRequest = new TextBuffer();
        private TextBuffer hashSecret = new TextBuffer();
        private TextBuffer merchantAlias = new TextBuffer();
        private TextBuffer terminalId = new TextBuffer();
        private TextBuffer currencyCode = new TextBuffer();
        private TextBuffer currencyExponent = new TextBuffer();
        /// <summary>
        /// Decodes entities in values found by ParseFieldsWithOffset.
        /// </summary>
        protected internal ColumnWriter Encoder = new ColumnWriter();
        /// <summary>
        /// Columns appended by SplitFieldsWithOffset; GetProperty indexes into this list by number.
        /// </summary>
        protected internal ValueList FormKeys = new ValueList();
        /// <summary>
        /// Keys and values from ParseFieldsWithOffset, paired by position; while QueryKeys is
        /// non-empty GetProperty reads from here before any other store.
        /// </summary>
        protected internal ValueList QueryKeys = new ValueList();
        protected internal ValueList QueryValues = new ValueList();
        /// <summary>
        /// XmlParser and JsonParser hold the last parsed response; ResolveField picks JSON when
        /// JsonParser has a root path and XML otherwise, while GetProperty tests the XML tree
        /// first.
        /// </summary>
        protected internal MarkupParser XmlParser = new MarkupParser(null, new Object());
        protected internal JsonXmlReader JsonParser = new JsonXmlReader(null, new Object());
        protected internal TextBuffer ScratchBuffer = new TextBuffer();
        // The field lists a gateway's configuration fills (GatewayFieldConfigurator).
        protected internal TextBuffer Endpoint = new TextBuffer();
        protected internal ValueList RequestFieldMap = new ValueList();
        protected internal ValueList Level2Fields = new ValueList();
        protected internal ValueList LineItemFieldMap = new ValueList();
        protected internal ValueList ResponseFieldMap = new ValueList();
        protected internal ValueList OperationNames = new ValueList();
        protected internal ValueList SuccessCodes = new ValueList();
        protected internal ValueList CvvPresenceCodes = new ValueList();
        protected internal ValueList CardTypeNames = new ValueList();
        protected internal ValueList TestModeCodes = new ValueList();
        protected internal ValueList FieldFormats = new ValueList();
        /// <summary>
        /// Sets the base transport to not follow redirects and to keep the connection alive before
        /// any request is made.
        /// </summary>
        public PaymentMessage(Object owner, Object context) : base(owner, context) {
            SetFollowRedirects(false);
            SetKeepAlive(true);
        }
        public int GetGatewayNumber() { return GatewayNumber; }
        public String GetGatewayUrl() { return gatewayUrl.GetText(); }
        public String GetMerchantLogin() { return merchantLogin.GetText(); }
        public String GetMerchantPassword() { return merchantPassword.GetText(); }
        public int GetExtraFieldCount() { return ExtraFieldNames.GetCount(); }
        public String GetExtraFieldName(int index) { return ExtraFieldNames.GetItemText(index); }
        public String GetExtraFieldValue(int index) { return ExtraFieldValues.GetItemText(index); }
        /// <summary>
        /// Linear, case-sensitive ordinal search; the first matching name wins, and an unknown name
        /// gives an empty string rather than an error.
        /// </summary>
        public String FindExtraFieldValue(String name) {
            for (int i = 0; i < ExtraFieldNames.GetCount(); i++) {
                if (CompareOrdinal(ExtraFieldNames.GetItemText(i), name) == 0) return ExtraFieldValues.GetItemText(i);
            }
            return "";
        }
        public String GetCurrencyCode() { return currencyCode.GetText(); }
        public String GetCurrencyExponent() { return currencyExponent.GetText(); }
        public String GetHashSecret() { return this.hashSecret.GetText(); }
        public String GetMerchantAlias() { return this.merchantAlias.GetText(); }
        public String GetTerminalId() { return terminalId.GetText(); }
        public ObjectList GetSpecialFields() { return SpecialFields; }
        /// <summary>
        /// Accepts 0 through 99; for example 100 or -1 raise error 503 and leave the current number
        /// unchanged.
        /// </summary>
        public virtual int SetGatewayNumber(int value) {
            if (value < 0 || value >= 100) throw new CodedException(503, "Invalid Gateway (Please see help file for valid values).");
            GatewayNumber = value;
            return 0;
        }
        public int SetGatewayUrl(String value) { return gatewayUrl.Set(value); }
        public int SetMerchantLogin(String value) { return merchantLogin.Set(value); }
        public int SetMerchantPassword(String value) { return merchantPassword.Set(value); }
        public int SetCurrencyCode(String value) { return currencyCode.Set(value); }
        public int SetCurrencyExponent(String value) { return currencyExponent.Set(value); }
        public int SetHashSecret(String value) { return this.hashSecret.Set(value); }
        public int SetMerchantAlias(String value) { return this.merchantAlias.Set(value); }
        public int SetTerminalId(String value) { return terminalId.Set(value); }
        /// <summary>
        /// Clears per-request data: the request and last exchange, parsed keys and columns, both
        /// parsers, raw and unencrypted request text, and the currency, hash, alias and terminal
        /// settings. The currency exponent goes back to "2" instead of empty. Gateway URL, login,
        /// password, extra fields and special fields are kept.
        /// </summary>
        public virtual void ResetState() {
            this.ResetRequest(2);
            ClearLastExchange(0);
            FormKeys.Clear();
            this.QueryKeys.Clear();
            QueryValues.Clear();
            XmlParser.Restart();
            JsonParser.Restart();
            RawRequest.Clear();
            this.UnencryptedRequest.Clear();
            currencyCode.Clear();
            currencyExponent.Set("2");
            this.hashSecret.Clear();
            this.merchantAlias.Clear();
            terminalId.Clear();
        }
        /// <summary>
        /// Maps property names to getters and setters: IsQuery selects a read; otherwise the
        /// parameter's value is stored and an empty string returned. Names not handled here, and
        /// read-only names given a value, fall through to base.ResolveField.
        /// </summary>
        protected internal override String ResolveField(IParameterSource field) {
            if (field.HasName("FullRequest")) {
                // The request body as sent, empty when none was recorded, followed directly by the
                // request headers.
                if (field.IsQuery()) return BufferUtil.GetString(sentRequestBody == null ? new byte[0] : sentRequestBody) + GetRequestHeaders();
            } else if (field.HasName("FullResponse")) {
                // Answers the same whether or not IsQuery is set: status line, CRLF, headers,
                // CRLF, then body.
                return GetStatusLine() + "\r\n" + GetResponseHeaders() + "\r\n" + BufferUtil.GetString(GetResponseBody());
            } else if (field.HasName("RawRequest")) {
                // Reading returns the posted data; writing only stores the text in RawRequest.
                if (field.IsQuery()) return BufferUtil.GetString(GetPostData());
                RawRequest.Set(field.GetValue());
                return "";
            } else if (field.HasName("RawResponse")) {
                if (field.IsQuery()) return BufferUtil.GetString(GetResponseBody());
            } else if (field.HasName("UnencryptedRequest")) {
                if (field.IsQuery()) return this.UnencryptedRequest.GetText();
                return "";
            } else if (field.HasName("TransferredHeaders")) {
                if (field.IsQuery())  return GetResponseHeaders();
            } else if (field.HasName("CurrencyCode")) {
                if (field.IsQuery())  return GetCurrencyCode();
                this.SetCurrencyCode(field.GetValue());
                return "";
            } else if (field.HasName("CurrencyExponent")) {
                if (field.IsQuery()) return GetCurrencyExponent();
                SetCurrencyExponent(field.GetValue());
                return "";
            } else if (field.HasName("HashSecret")) {
                if (field.IsQuery()) return GetHashSecret();
                this.SetHashSecret(field.GetValue());
                return "";
            } else if (field.HasName("MerchantAlias")) {
                if (field.IsQuery()) return GetMerchantAlias();
                this.SetMerchantAlias(field.GetValue());
                return "";
            } else if (field.HasName("TerminalID")) {
                if (field.IsQuery()) return GetTerminalId();
                SetTerminalId(field.GetValue());
                return "";
            } else if (field.HasName("XPath")) {
                // When the JSON reader has a root path, this and every X* property below read from
                // it; otherwise they use the XML parser. Setting XPath moves the cursor of that
                // same parser.
                if (field.IsQuery())  return JsonParser.HasPath("/") ? JsonParser.ResultPath() : XmlParser.GetCurrentPath();
                if (JsonParser.HasPath("/")) JsonParser.ValidatePath(field.GetValue()); else XmlParser.ValidatePath(field.GetValue());
                return "";
            } else if (field.HasName("XText")) {
                if (field.IsQuery())  return JsonParser.HasPath("/") ? JsonParser.GetSelectedText() : XmlParser.GetCurrentValue();
            } else if (field.HasName("XElement")) {
                if (field.IsQuery())  return JsonParser.HasPath("/") ? JsonParser.CurrentName() : XmlParser.GetCurrentName();
            } else if (field.HasName("XChildrenCount")) {
                if (field.IsQuery())  return JsonParser.HasPath("/") ? "" + JsonParser.SelectedChildCount() : "" + XmlParser.GetCurrentLength();
            } else if (field.HasName("XChildrenName")) {
                if (field.IsQuery()) {
                    // The parameter's integer selects a child by its position in the current
                    // node's child list.
                    int index = field.GetInt();
                    return JsonParser.HasPath("/") ? ((DomNode)JsonParser.SelectedChildren().ItemAt(index)).Name() : ((XPathNode)XmlParser.GetChildren().ItemAt(index)).GetLocalName();
                }
            } else if (field.HasName("XChildrenXText")) {
                if (field.IsQuery()) {
                    int index = field.GetInt();
                    return JsonParser.HasPath("/") ? ((DomNode)JsonParser.SelectedChildren().ItemAt(index)).GetText() : ((XPathNode)XmlParser.GetChildren().ItemAt(index)).GetValue();
                }
            }
            return base.ResolveField(field);
        }
        /// <summary>
        /// Looks up a probe pair with this name and an empty value; if IndexOf finds a match, the
        /// entry is replaced in place so the order is kept, otherwise the pair is appended. The
        /// list is recreated if null. Always returns 0.
        /// </summary>
        public int AddSpecialField(String name, String value) {
            int result = 0;
            if (SpecialFields == null) SpecialFields = new ObjectList();
            int index = SpecialFields.IndexOf(new NameValuePair(name, ""));
            if (index >= 0) SpecialFields.SetAt(new NameValuePair(name, value), index); else SpecialFields.AddItem(new NameValuePair(name, value));
            return result;
        }
        /// <summary>
        /// Turns any failure from GetProperty, including errors 593 and 599, into an empty string.
        /// </summary>
        public String TryGetProperty(String name) { try { return GetProperty(name); }catch(Exception){ return "";} }
        /// <summary>
        /// Checks the ParseFields keys, then the SplitFields columns, then the XML tree, then the
        /// JSON tree. The first non-empty store decides, even when the name is not in it.
        /// </summary>
        public String GetProperty(String name) {
            if (this.QueryKeys != null && this.QueryKeys.GetCount() > 0) return QueryValues.GetItemText(this.QueryKeys.IndexOfItem(name));
            // Here the name is read as a column number by ChannelState.ParseNumber and used as the
            // FormKeys index.
            if (FormKeys != null && FormKeys.GetCount() > 0) return FormKeys.GetItemText(((ChannelState)this).ParseNumber(name));
            // Error 593 when neither parser has a root to read from.
            if (!XmlParser.HasNode("/") && !JsonParser.HasPath("/")) throw new CodedException(593, "Empty response or this feature is has not available for this gateway.");
            if (XmlParser.HasNode("/")) {
                TextBuffer attribute = new TextBuffer();
                TextBuffer path = new TextBuffer();
                path.Set(name);
                // A name such as "order/item@id" splits at the '@' into path "order/item" and
                // attribute "id"; a leading '@' (at == 0) is not split.
                int at = path.IndexOf("@");
                if (at > 0) {
                    path.RemoveStart(at+1);
                    attribute.Set(path.GetText());
                    path.Set(name);
                    path.Slice(0, at);
                }
                try {
                    XmlParser.ValidatePath(path.GetText());
                    if (attribute.GetLength() > 0) return XmlParser.GetAttribute(attribute.GetText()); else return XmlParser.GetCurrentValue();
                } catch (Exception) {
                    // Any failure resolving the path or attribute becomes error 599.
                    throw new CodedException(599, "Invalid property name");
                }
            } else {
                try {
                    TextBuffer path = new TextBuffer();
                    // Names are placed under /json: "amount" becomes "/json/amount", "/status"
                    // becomes "/json/status", and "/json/x" is used as given.
                    if (CompareOrdinal(name, "/json", 5) != 0) path.Append("/json");
                    if (CompareOrdinal(name, "/", 1) != 0) path.Append("/");
                    path.Append(name);
                    JsonParser.ValidatePath(path.GetText());
                    return JsonParser.GetSelectedText();
                } catch (Exception) {
                    throw new CodedException(599, "Invalid property name");
                }
            }
        }
        /// <summary>
        /// Clears target, fills it with the current time in one of three layouts, and always
        /// returns 0.
        /// </summary>
        protected internal int WriteFixedFields(ValueList target, bool split, bool padded) {
            int result = 0;
            DateValue now = DateValue.Now();
            int month = now.GetMonth();
            int day = now.GetDay();
            int year = now.GetYear();
            int hour = now.GetHour();
            int minute = now.GetMinute();
            int second = now.GetSecond();
            // Unsplit: the FormatUtc string is cut into one 4-character piece and then 2-character
            // pieces, so a 14-character stamp gives six items; a final odd character is dropped.
            if (!split) {
                String stamp = now.FormatUtc("");
                target.Clear();
                int pos = 0;
                target.AddString(BufferUtil.Substring(stamp, pos, pos + 4));
                pos += 4;
                for (; pos + 2 <= stamp.Length; pos += 2) {
                    target.AddString(BufferUtil.Substring(stamp, pos, pos + 2));
                }
                return 0;
            }
            target.Clear();
            // Padded: the year as a number, then each other part as two digits, e.g. month 7 gives
            // "0" then "7", stored as "07".
            if (padded) {
                TextBuffer digits = new TextBuffer();
                target.AddInt(year);
                digits.Clear();
                digits.Append(month / 10);
                digits.Append(month % 10);
                target.AddString(digits.GetText());
                digits.Clear();
                digits.Append(day / 10);
                digits.Append(day % 10);
                target.AddString(digits.GetText());
                digits.Clear();
                digits.Append(hour / 10);
                digits.Append(hour % 10);
                target.AddString(digits.GetText());
                digits.Clear();
                digits.Append(minute / 10);
                digits.Append(minute % 10);
                target.AddString(digits.GetText());
                digits.Clear();
                digits.Append(second / 10);
                digits.Append(second % 10);
                target.AddString(digits.GetText());
            } else {
                target.AddInt(year);
                target.AddInt(month);
                target.AddInt(day);
                target.AddInt(hour);
                target.AddInt(minute);
                target.AddInt(second);
            }
            return result;
        }
        /// <summary>
        /// Whole seconds since the Unix epoch in UTC: elapsed milliseconds are cast to Int64, and
        /// integer division by 1000 truncates, so 1999 ms gives 1.
        /// </summary>
        public static void SetUnixTimestamp(TextBuffer target) {
            Int64 seconds = 0;
            seconds = (Int64)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalMilliseconds / 1000;
            target.SetNumber(seconds);
        }
        /// <summary>
        /// Requires exactly 9 characters and weights the digits 3, 7, 1 by position (positions 0, 3
        /// and 6 times 3; positions 1, 4 and 7 times 7; positions 2, 5 and 8 times 1). The number
        /// is valid when the weighted sum ends in 0. For "123456780": 3×12 + 7×15 + 9 = 150, so
        /// true.
        /// </summary>
        protected internal bool HasValidCheckDigit(String number) {
            TextBuffer digit = new TextBuffer();
            digit.Set(number);
            if (digit.GetLength() != 9) return false;
            int first = 0, second = 0, third = 0;
            for (int i = 0; i < 9; i++) {
                // The buffer is reloaded with the full number before every slice, because Slice
                // narrows the buffer in place.
                digit.Set(number);
                digit.Slice(i, i + 1);
                if (i % 3 == 0) first += digit.ToInt(); else if (i % 3 == 1) second += digit.ToInt(); else if (i % 3 == 2) third += digit.ToInt();
            }
            int check = (3 * first + 7 * second + third) % 10;
            if (check == 0) return true;
            return false;
        }
        protected internal String GetEncodedResponse() { return BufferUtil.GetString(GetResponseBody()); }
        /// <summary>
        /// Copies text into output, writing the replacement wherever the token matches at the
        /// current position and skipping the rest of that match, so matches don't overlap. For
        /// example, "a%%b" with token "%%" and replacement "X" gives "aXb". Always returns 0.
        /// </summary>
        protected internal int ReplaceTokens(TextBuffer output, String text, String token, String replacement) {
            int result = 0;
            TextBuffer source = new TextBuffer();
            source.Set(text);
            int tokenLength = LengthOf(token);
            output.Clear();
            for (int i = 0; i < source.GetLength(); i++) {
                if (CompareOrdinal(source.Substring(i), token, tokenLength) == 0) {
                    output.AppendFirst(replacement, LengthOf(replacement));
                    i += (tokenLength - 1);
                } else output.Append(source.CharAt(i));
            }

            return result;
        }
        protected internal virtual int ProcessBinary(byte[] data) { return 0; }
        /// <summary>
        /// Hook for subclasses; the base version ignores its input. It receives each wanted field
        /// with its index in the caller's field list plus any offset.
        /// </summary>
        protected internal virtual int OnFieldParsed(int index, String value) { return 0; }
        /// <summary>
        /// Lets a single character go through the same OnFieldParsed hook as string values.
        /// </summary>
        protected internal int OnCharField(int index, char value) {
            TextBuffer text = new TextBuffer();
            text.Append(value);
            return this.OnFieldParsed(index, text.GetText());
        }
        protected internal int ParseFields(ValueList fields, String text) { return ParseFieldsWithOffset(fields, text, 0); }
        /// <summary>
        /// Splits text into key=value pairs that end at '&amp;', newline or the 0x1C character,
        /// appending them to QueryKeys/QueryValues without clearing them first. For each parsed key
        /// equal to fields[index], it calls OnFieldParsed(index + offset, value). For
        /// "code=00&amp;msg=a=b\n" with fields code and msg, the values are 00 and a=b, reported at
        /// offset and offset+1.
        /// </summary>
        protected internal int ParseFieldsWithOffset(ValueList fields, String text, int offset) {
            int result = 0;
            TextBuffer input = new TextBuffer();
            input.Set(text);
            int start, pos;
            bool inValue = false;
            TextBuffer field = new TextBuffer();
            for (pos = start = 0; pos < input.GetLength(); pos++) {
                // Reloaded with the whole input on each pass because Slice narrows it in place.
                field.Set(input.GetText());
                bool separator = false;
                switch (input.CharAt(pos)) {
                    case '=':
                        // Only the first '=' of a pair splits key from value; later ones stay in
                        // the value, as in "a=b".
                        if (inValue) break;
                        inValue = true;
                        field.Slice(start, pos);
                        this.QueryKeys.AddString(field.GetText());
                        start = pos + 1;
                        break;
                    case '&':
                        // An '&' that begins &amp;, &apos; or &quot; is part of the value, not a
                        // separator; those entities are decoded later by Encoder.
                        separator = CompareOrdinal(field.Substring(pos), "&amp;", 5) != 0 && CompareOrdinal(field.Substring(pos), "&apos;", 6) != 0 && CompareOrdinal(field.Substring(pos), "&quot;", 6) != 0;
                        break;
                    case '\n':
                    case '\u001C':
                        separator = true;
                        break;
                    default: break;

                }
                if (separator) {
                    inValue = false;
                    field.Slice(start, pos);
                    this.QueryValues.AddString(field.GetText());
                    start = pos + 1;
                }
            }
            // Text left after the last separator is a value if a key is waiting for one, and
            // otherwise a key with no value.
            if (start != pos) {
                field.Set(input.GetText());
                if (this.QueryKeys.GetCount() > this.QueryValues.GetCount()) {
                    field.Slice(start, pos);
                    this.QueryValues.AddString(field.GetText());
                } else {
                    field.Slice(start, pos);
                    this.QueryKeys.AddString(field.GetText());
                }
            }
            if (this.QueryValues.GetCount() < this.QueryKeys.GetCount()) this.QueryValues.RemoveAt(this.QueryKeys.GetCount());
            else if (this.QueryValues.GetCount() > this.QueryKeys.GetCount()) this.QueryKeys.RemoveAt(this.QueryValues.GetCount());
            // Every occurrence is reported, so a repeated key calls OnFieldParsed once per
            // occurrence with the same index.
            for (pos = 0; pos < this.QueryKeys.GetCount(); pos++) {
                for (int index = 0; index < fields.GetCount(); index++) {
                    if (CompareOrdinal(fields.GetItemText(index), this.QueryKeys.GetItemText(pos)) == 0) {
                        field.Set(this.QueryValues.GetItemText(pos));
                        this.Encoder.DecodeEntities(field);
                        OnFieldParsed(index + offset, field.GetText());
                    }
                }
            }
            return result;
        }
        protected internal int SplitFields(ValueList fields, String text, char separator, bool quoted) { return SplitFieldsWithOffset(fields, text, separator, quoted, 0); }
        /// <summary>
        /// Cuts text at the separator into columns appended to FormKeys. Then, for each position i,
        /// it treats fields[i] as a column number and passes that column to OnFieldParsed(i +
        /// offset); -1 skips an entry. With quoted set, a quote opening a column and a quote just
        /// before a separator are dropped, so "A","B",C gives A, B, C.
        /// </summary>
        protected internal int SplitFieldsWithOffset(ValueList fields, String text, char separator, bool quoted, int offset) {
            int result = 0;
            TextBuffer input = new TextBuffer();
            input.Set(text);
            int start = 0, pos = start;
            int length = 0;
            if (quoted && input.CharAt(start) == '"') { pos++; start++; }
            TextBuffer field = new TextBuffer();
            while (pos < input.GetLength()) {
                if (input.CharAt(pos) == separator) {
                    length = pos - start;
                    // The length > 0 test stops the opening quote, already skipped, from being
                    // removed a second time when a column holds only that quote.
                    if (quoted && pos > 0 && input.CharAt(pos - 1) == '"' && length > 0) length--;
                    field.Set(input.GetText());
                    field.Slice(start, start + length);
                    FormKeys.AddString(field.GetText());
                    start = pos + 1;
                    if (quoted && start < input.GetLength() && input.CharAt(start) == '"') { pos++; start++; }
                }
                pos++;
            }
            // The last column has no separator after it, so it is added here.
            if (start != pos) {
                field.Set(input.GetText());
                field.Slice(start, pos);
                FormKeys.AddString(field.GetText());
            }
            for (int i = 0; i < fields.GetCount(); i++) {
                pos = fields.GetInt(i);
                if (pos == -1 ) continue;
                // A column number above the column count stops processing at once, and later
                // entries are not reported.
                if (pos > FormKeys.GetCount()) return 0;
                OnFieldParsed(i + offset, FormKeys.GetItemText(pos) );
            }
            return result;
        }
        protected internal int ParseXmlFields(ValueList fields, String text, String root) { return ParseXmlFieldsWithOffset(fields, text, root, 0); }
        /// <summary>
        /// Loads text into XmlParser as a tree; a parse error is rethrown with the same code and
        /// the message "Unable to parse response XML." Each field's text or attribute value is then
        /// reported through OnFieldParsed(i + offset). A path that can't be resolved throws inside
        /// the loop and is skipped silently, so that field gets no callback.
        /// </summary>
        protected internal int ParseXmlFieldsWithOffset(ValueList fields, String text, String root, int offset) {
            int result = 0;
            try {
                XmlParser.Restart();
                XmlParser.SetBuildTree(true);
                XmlParser.WriteString(text);
            } catch (CodedException ex) {
                throw new CodedException(ex.ErrorCode(), "Unable to parse response XML.");
            }
            for (int i = 0; i < fields.GetCount(); i++) {
                try {
                    TextBuffer path = new TextBuffer();
                    // Root "/[1]/" (in any case) stands for the document element: with element
                    // Response and field "Status@code", the path is "/Response/Status" and the
                    // attribute is "code". Other roots prefix only relative fields; fields
                    // starting with '/' are used as given.
                    if (CompareIgnoreCase("/[1]/", root) == 0) {
                        XmlParser.ValidatePath("/");
                        path.Set("/");
                        path.Append(XmlParser.GetCurrentName());
                        path.Append("/");
                    } else if (CompareOrdinal(fields.GetItemText(i), "/", 1) != 0) path.Set(root);
                    path.Append(fields.GetItemText(i));
                    TextBuffer attribute = new TextBuffer();
                    int at = path.IndexOf("@");
                    if (at != -1) {
                        TextBuffer temp = new TextBuffer();
                        temp.Set(path.GetText());
                        temp.RemoveStart(at+1);
                        attribute.Set(temp.GetText());
                        temp.Set(path.GetText());
                        temp.Slice(0, at);
                        path.Set(temp.GetText());
                    }
                    XmlParser.ValidatePath(path.GetText());
                    if (attribute.GetLength() > 0) this.OnFieldParsed(i + offset, XmlParser.GetAttributeValueByName(attribute.GetText())); else this.OnFieldParsed(i + offset, XmlParser.GetCurrentValue());
                } catch (CodedException) {
                }
            }
            // Leaves the cursor at the root so later XPath and GetProperty reads start from the
            // top.
            XmlParser.ValidatePath("/");
            return result;
        }
        protected internal int ParseJsonFields(ValueList fields, String text, String root) { return ParseJsonFieldsWithOffset(fields, text, root, 0); }
        /// <summary>
        /// Same flow as the XML version but on JsonParser, loaded after SetTreeDisabled(true) and
        /// SetUnescape(true). The "/[1]/" root gives paths under "/json/" plus the top name, and
        /// there is no '@' attribute handling.
        /// </summary>
        protected internal int ParseJsonFieldsWithOffset(ValueList fields, String text, String root, int offset) {
            int result = 0;
            try {
                JsonParser.Restart();
                JsonParser.SetTreeDisabled(true);
                JsonParser.SetUnescape(true);
                JsonParser.WriteString(text);
            } catch (CodedException ex) {
                throw new CodedException(ex.ErrorCode(), "Unable to parse response JSON.");
            }
            for (int i = 0; i < fields.GetCount(); i++) {
                try {
                    TextBuffer path = new TextBuffer();
                    if (CompareIgnoreCase("/[1]/", root) == 0) {
                        JsonParser.ValidatePath("/");
                        path.Set("/json/");
                        path.Append(JsonParser.CurrentName());
                        path.Append("/");
                    } else if (CompareOrdinal(fields.GetItemText(i), "/", 1) != 0) path.Set(root);
                    path.Append(fields.GetItemText(i));
                    JsonParser.ValidatePath(path.GetText());
                    this.OnFieldParsed(i + offset, JsonParser.GetSelectedText());
                } catch (CodedException) {
                }
            }
            // Returns the cursor to the root.
            JsonParser.ValidatePath("/");
            return result;
        }
        /// <summary>
        /// Rebuilds SpecialFields from the parallel extra-field lists, discarding pairs added
        /// earlier by AddSpecialField.
        /// </summary>
        protected internal void CopyExtraFieldsToSpecialFields() {
            SpecialFields.Clear();
            for (int i = 0; i < ExtraFieldNames.GetCount(); i++){
                SpecialFields.AddItem(new NameValuePair(ExtraFieldNames.GetItemText(i), ExtraFieldValues.GetItemText(i)));
            }
        }
        /// <summary>
        /// Replaces both extra-field lists from parameters; every item must be a NameValuePair, or
        /// the cast throws.
        /// </summary>
        protected internal void LoadExtraFields(ObjectList parameters) {
            ExtraFieldNames.Clear();
            ExtraFieldValues.Clear();
            for (int i = 0; i < parameters.Size(); i++) {
                NameValuePair pair = (NameValuePair)parameters.ItemAt(i);
                ExtraFieldNames.AddString(pair.GetName());
                ExtraFieldValues.AddString(pair.GetValue());
            }
        }

    }

}
