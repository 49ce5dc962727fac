namespace PaymentGateway {
    using System;

    internal class PaymentMessage : MessageBase {

        protected internal int GatewayNumber;
        private TextBuffer merchantId = new TextBuffer();
        private TextBuffer secretKey = new TextBuffer();
        private TextBuffer terminalCode = new TextBuffer();
        protected internal ValueList ResponseKeys = new ValueList();
        protected internal ValueList ResponseValues = new ValueList();
        protected internal ValueList app { get { return ResponseValues; } }
        protected internal ValueList ExtraFieldValues { get { return ResponseValues; } }
        protected internal ObjectList ParameterList = new ObjectList();
        protected internal TextBuffer RawRequest = new TextBuffer();
        protected internal TextBuffer UnencryptedRequest = new TextBuffer();
        private TextBuffer hashSecret = new TextBuffer();
        private TextBuffer merchantAlias = new TextBuffer();
        private TextBuffer terminalId = new TextBuffer();
        private TextBuffer currencyCode = new TextBuffer();
        private TextBuffer currencyExponent = new TextBuffer();
        protected internal ColumnWriter Encoder = new ColumnWriter();
        protected internal ValueList FormKeys = new ValueList();
        protected internal ValueList QueryKeys = new ValueList();
        protected internal ValueList QueryValues = new ValueList();
        protected internal MarkupParser XmlParser = new MarkupParser(null, new Object());
        protected internal JsonXmlReader JsonParser = new JsonXmlReader(null, new Object());
        protected internal TextBuffer ScratchBuffer = new TextBuffer();
        // The field lists a gateway's configuration fills (GatewayFieldConfigurator).
        protected internal TextBuffer Primary = new TextBuffer();
        protected internal ValueList Pending = new ValueList();
        protected internal ValueList Errors = new ValueList();
        protected internal ValueList History = new ValueList();
        protected internal ValueList Queue = new ValueList();
        protected internal ValueList Delayed = new ValueList();
        protected internal ValueList Retries = new ValueList();
        protected internal ValueList Modified = new ValueList();
        protected internal ValueList Input = new ValueList();
        protected internal ValueList Output = new ValueList();
        protected internal ValueList Backlog = new ValueList();
        public PaymentMessage(Object owner, Object context) : base(owner, context) {
            xM(false);
            xB(true);
        }
        public int GetGatewayNumber() { return GatewayNumber; }
        public String GetMerchantId() { return merchantId.N(); }
        public String GetSecretKey() { return secretKey.N(); }
        public String GetTerminalCode() { return terminalCode.N(); }
        public int GetResponseCount() { return ResponseKeys.GetCount(); }
        public String GetResponseKey(int index) { return ResponseKeys.GetItemText(index); }
        public String GetResponseValue(int index) { return ResponseValues.GetItemText(index); }
        public String FindResponseValue(String name) {
            for (int i = 0; i < ResponseKeys.GetCount(); i++) {
                if (b(ResponseKeys.GetItemText(i), name) == 0) return ResponseValues.GetItemText(i);
            }
            return "";
        }
        public String GetCurrencyCode() { return currencyCode.N(); }
        public String GetCurrencyExponent() { return currencyExponent.N(); }
        public String GetHashSecret() { return this.hashSecret.N(); }
        public String GetMerchantAlias() { return this.merchantAlias.N(); }
        public String GetTerminalId() { return terminalId.N(); }
        public ObjectList GetParameters() { return ParameterList; }
        public virtual int SetGatewayNumber(int value) {
            if (value < 0 || value >= 100) throw new CodedException(503, "Invalid Gateway (Please see help file for valid values).");
            GatewayNumber = value;
            return 0;
        }
        public int SetMerchantId(String value) { return merchantId.w(value); }
        public int SetSecretKey(String value) { return secretKey.w(value); }
        public int SetTerminalCode(String value) { return terminalCode.w(value); }
        public int SetCurrencyCode(String value) { return currencyCode.w(value); }
        public int SetCurrencyExponent(String value) { return currencyExponent.w(value); }
        public int SetHashSecret(String value) { return this.hashSecret.w(value); }
        public int SetMerchantAlias(String value) { return this.merchantAlias.w(value); }
        public int SetTerminalId(String value) { return terminalId.w(value); }
        public virtual void ResetState() {
            this.d(2);
            s(0);
            FormKeys.Clear();
            this.QueryKeys.Clear();
            QueryValues.Clear();
            XmlParser.Restart();
            JsonParser.Restart();
            RawRequest.s();
            this.UnencryptedRequest.s();
            currencyCode.s();
            currencyExponent.w("2");
            this.hashSecret.s();
            this.merchantAlias.s();
            terminalId.s();
        }
        protected internal override String ResolveField(IParameterSource field) {
            if (field.V("FullRequest")) {
                if (field.i()) return BufferUtil.nU(abf == null ? new byte[0] : abf) + nh();
            } else if (field.V("FullResponse")) {
                return mj() + "\r\n" + mC() + "\r\n" + BufferUtil.nU(mB());
            } else if (field.V("RawRequest")) {
                if (field.i()) return BufferUtil.nU(nL());
                RawRequest.w(field.E());
                return "";
            } else if (field.V("RawResponse")) {
                if (field.i()) return BufferUtil.nU(mB());
            } else if (field.V("UnencryptedRequest")) {
                if (field.i()) return this.UnencryptedRequest.N();
                return "";
            } else if (field.V("TransferredHeaders")) {
                if (field.i())  return mC();
            } else if (field.V("CurrencyCode")) {
                if (field.i())  return GetCurrencyCode();
                this.SetCurrencyCode(field.E());
                return "";
            } else if (field.V("CurrencyExponent")) {
                if (field.i()) return GetCurrencyExponent();
                SetCurrencyExponent(field.E());
                return "";
            } else if (field.V("HashSecret")) {
                if (field.i()) return GetHashSecret();
                this.SetHashSecret(field.E());
                return "";
            } else if (field.V("MerchantAlias")) {
                if (field.i()) return GetMerchantAlias();
                this.SetMerchantAlias(field.E());
                return "";
            } else if (field.V("TerminalID")) {
                if (field.i()) return GetTerminalId();
                SetTerminalId(field.E());
                return "";
            } else if (field.V("XPath")) {
                if (field.i())  return JsonParser.HasPath("/") ? JsonParser.ResultPath() : XmlParser.GetCurrentPath();
                if (JsonParser.HasPath("/")) JsonParser.ValidatePath(field.E()); else XmlParser.ValidatePath(field.E());
                return "";
            } else if (field.V("XText")) {
                if (field.i())  return JsonParser.HasPath("/") ? JsonParser.GetSelectedText() : XmlParser.GetCurrentValue();
            } else if (field.V("XElement")) {
                if (field.i())  return JsonParser.HasPath("/") ? JsonParser.CurrentName() : XmlParser.GetCurrentName();
            } else if (field.V("XChildrenCount")) {
                if (field.i())  return JsonParser.HasPath("/") ? "" + JsonParser.SelectedChildCount() : "" + XmlParser.GetCurrentLength();
            } else if (field.V("XChildrenName")) {
                if (field.i()) {
                    int index = field.W();
                    return JsonParser.HasPath("/") ? ((DomNode)JsonParser.SelectedChildren().ElementAt(index)).Name() : ((XPathNode)XmlParser.GetChildren().ElementAt(index)).GetLocalName();
                }
            } else if (field.V("XChildrenXText")) {
                if (field.i()) {
                    int index = field.W();
                    return JsonParser.HasPath("/") ? ((DomNode)JsonParser.SelectedChildren().ElementAt(index)).GetText() : ((XPathNode)XmlParser.GetChildren().ElementAt(index)).GetValue();
                }
            }
            return base.ResolveField(field);
        }
        public int SetParameter(String name, String value) {
            int result = 0;
            if (ParameterList == null) ParameterList = new ObjectList();
            int index = ParameterList.IndexOf(new NameValuePair(name, ""));
            if (index >= 0) ParameterList.SetAt(new NameValuePair(name, value), index); else ParameterList.AddItem(new NameValuePair(name, value));
            return result;
        }
        public String TryGetProperty(String name) { try { return GetProperty(name); }catch(Exception){ return "";} }
        public String GetProperty(String name) {
            if (this.QueryKeys != null && this.QueryKeys.GetCount() > 0) return QueryValues.GetItemText(this.QueryKeys.IndexOfItem(name));
            if (FormKeys != null && FormKeys.GetCount() > 0) return FormKeys.GetItemText(((ChannelState)this).H(name));
            if (!XmlParser.HasNode("/") && !JsonParser.HasPath("/")) throw new CodedException(593, "Empty response or this feature is has not available for this gateway.");
            if (XmlParser.HasNode("/")) {
                TextBuffer attribute = new TextBuffer();
                TextBuffer path = new TextBuffer();
                path.w(name);
                int at = path.z("@");
                if (at > 0) {
                    path.s(at+1);
                    attribute.w(path.N());
                    path.w(name);
                    path.a(0, at);
                }
                try {
                    XmlParser.ValidatePath(path.N());
                    if (attribute.F() > 0) return XmlParser.GetAttribute(attribute.N()); else return XmlParser.GetCurrentValue();
                } catch (Exception) {
                    throw new CodedException(599, "Invalid property name");
                }
            } else {
                try {
                    TextBuffer path = new TextBuffer();
                    if (b(name, "/json", 5) != 0) path.E("/json");
                    if (b(name, "/", 1) != 0) path.E("/");
                    path.E(name);
                    JsonParser.ValidatePath(path.N());
                    return JsonParser.GetSelectedText();
                } catch (Exception) {
                    throw new CodedException(599, "Invalid property name");
                }
            }
        }
        protected internal int WriteFixedFields(ValueList target, bool split, bool padded) {
            int result = 0;
            DateValue now = DateValue.Now();
            int month = now.GetMonth();
            int day = now.GetDay();
            int year = now.GetYear();
            int hour = now.GetHour();
            int minute = now.GetMinute();
            int second = now.GetSecond();
            if (!split) {
                String stamp = now.FormatUtc("");
                target.Clear();
                int pos = 0;
                target.AddString(BufferUtil.V(stamp, pos, pos + 4));
                pos += 4;
                for (; pos + 2 <= stamp.Length; pos += 2) {
                    target.AddString(BufferUtil.V(stamp, pos, pos + 2));
                }
                return 0;
            }
            target.Clear();
            if (padded) {
                TextBuffer digits = new TextBuffer();
                target.AddInt(year);
                digits.s();
                digits.p(month / 10);
                digits.p(month % 10);
                target.AddString(digits.N());
                digits.s();
                digits.p(day / 10);
                digits.p(day % 10);
                target.AddString(digits.N());
                digits.s();
                digits.p(hour / 10);
                digits.p(hour % 10);
                target.AddString(digits.N());
                digits.s();
                digits.p(minute / 10);
                digits.p(minute % 10);
                target.AddString(digits.N());
                digits.s();
                digits.p(second / 10);
                digits.p(second % 10);
                target.AddString(digits.N());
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
        public static void SetUnixTimestamp(TextBuffer target) {
            Int64 seconds = 0;
            seconds = (Int64)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalMilliseconds / 1000;
            target.u(seconds);
        }
        protected internal bool HasValidCheckDigit(String number) {
            TextBuffer digit = new TextBuffer();
            digit.w(number);
            if (digit.F() != 9) return false;
            int first = 0, second = 0, third = 0;
            for (int i = 0; i < 9; i++) {
                digit.w(number);
                digit.a(i, i + 1);
                if (i % 3 == 0) first += digit.W(); else if (i % 3 == 1) second += digit.W(); else if (i % 3 == 2) third += digit.W();
            }
            int check = (3 * first + 7 * second + third) % 10;
            if (check == 0) return true;
            return false;
        }
        protected internal String GetEncodedResponse() { return BufferUtil.nn(mB()); }
        protected internal int ReplaceTokens(TextBuffer output, String text, String token, String replacement) {
            int result = 0;
            TextBuffer source = new TextBuffer();
            source.w(text);
            int tokenLength = x(token);
            output.s();
            for (int i = 0; i < source.F(); i++) {
                if (b(source.tX(i), token, tokenLength) == 0) {
                    output.L(replacement, x(replacement));
                    i += (tokenLength - 1);
                } else output.r(source.ti(i));
            }

            return result;
        }
        protected internal virtual int ProcessBinary(byte[] data) { return 0; }
        protected internal virtual int OnFieldParsed(int index, String value) { return 0; }
        protected internal int OnCharField(int index, char value) {
            TextBuffer text = new TextBuffer();
            text.r(value);
            return this.OnFieldParsed(index, text.N());
        }
        protected internal int ParseFields(ValueList fields, String text) { return ParseFieldsWithOffset(fields, text, 0); }
        protected internal int ParseFieldsWithOffset(ValueList fields, String text, int offset) {
            int result = 0;
            TextBuffer input = new TextBuffer();
            input.w(text);
            int start, pos;
            bool inValue = false;
            TextBuffer field = new TextBuffer();
            for (pos = start = 0; pos < input.F(); pos++) {
                field.w(input.N());
                bool separator = false;
                switch (input.ti(pos)) {
                    case '=':
                        if (inValue) break;
                        inValue = true;
                        field.a(start, pos);
                        this.QueryKeys.AddString(field.N());
                        start = pos + 1;
                        break;
                    case '&':
                        separator = b(field.tX(pos), "&amp;", 5) != 0 && b(field.tX(pos), "&apos;", 6) != 0 && b(field.tX(pos), "&quot;", 6) != 0;
                        break;
                    case '\n':
                    case '\u001C':
                        separator = true;
                        break;
                    default: break;

                }
                if (separator) {
                    inValue = false;
                    field.a(start, pos);
                    this.QueryValues.AddString(field.N());
                    start = pos + 1;
                }
            }
            if (start != pos) {
                field.w(input.N());
                if (this.QueryKeys.GetCount() > this.QueryValues.GetCount()) {
                    field.a(start, pos);
                    this.QueryValues.AddString(field.N());
                } else {
                    field.a(start, pos);
                    this.QueryKeys.AddString(field.N());
                }
            }
            if (this.QueryValues.GetCount() < this.QueryKeys.GetCount()) this.QueryValues.RemoveAt(this.QueryKeys.GetCount());
            else if (this.QueryValues.GetCount() > this.QueryKeys.GetCount()) this.QueryKeys.RemoveAt(this.QueryValues.GetCount());
            for (pos = 0; pos < this.QueryKeys.GetCount(); pos++) {
                for (int index = 0; index < fields.GetCount(); index++) {
                    if (b(fields.GetItemText(index), this.QueryKeys.GetItemText(pos)) == 0) {
                        field.w(this.QueryValues.GetItemText(pos));
                        this.Encoder.af(field);
                        OnFieldParsed(index + offset, field.N());
                    }
                }
            }
            return result;
        }
        protected internal int SplitFields(ValueList fields, String text, char separator, bool quoted) { return SplitFieldsWithOffset(fields, text, separator, quoted, 0); }
        protected internal int SplitFieldsWithOffset(ValueList fields, String text, char separator, bool quoted, int offset) {
            int result = 0;
            TextBuffer input = new TextBuffer();
            input.w(text);
            int start = 0, pos = start;
            int length = 0;
            if (quoted && input.ti(start) == '"') { pos++; start++; }
            TextBuffer field = new TextBuffer();
            while (pos < input.F()) {
                if (input.ti(pos) == separator) {
                    length = pos - start;
                    if (quoted && pos > 0 && input.ti(pos - 1) == '"' && length > 0) length--;
                    field.w(input.N());
                    field.a(start, start + length);
                    FormKeys.AddString(field.N());
                    start = pos + 1;
                    if (quoted && start < input.F() && input.ti(start) == '"') { pos++; start++; }
                }
                pos++;
            }
            if (start != pos) {
                field.w(input.N());
                field.a(start, pos);
                FormKeys.AddString(field.N());
            }
            for (int i = 0; i < fields.GetCount(); i++) {
                pos = fields.GetInt(i);
                if (pos == -1 ) continue;
                if (pos > FormKeys.GetCount()) return 0;
                OnFieldParsed(i + offset, FormKeys.GetItemText(pos) );
            }
            return result;
        }
        protected internal int ParseXmlFields(ValueList fields, String text, String root) { return ParseXmlFieldsWithOffset(fields, text, root, 0); }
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
                    if (E("/[1]/", root) == 0) {
                        XmlParser.ValidatePath("/");
                        path.w("/");
                        path.E(XmlParser.GetCurrentName());
                        path.E("/");
                    } else if (b(fields.GetItemText(i), "/", 1) != 0) path.w(root);
                    path.E(fields.GetItemText(i));
                    TextBuffer attribute = new TextBuffer();
                    int at = path.z("@");
                    if (at != -1) {
                        TextBuffer temp = new TextBuffer();
                        temp.w(path.N());
                        temp.s(at+1);
                        attribute.w(temp.N());
                        temp.w(path.N());
                        temp.a(0, at);
                        path.w(temp.N());
                    }
                    XmlParser.ValidatePath(path.N());
                    if (attribute.F() > 0) this.OnFieldParsed(i + offset, XmlParser.GetAttributeValueByName(attribute.N())); else this.OnFieldParsed(i + offset, XmlParser.GetCurrentValue());
                } catch (CodedException) {
                }
            }
            XmlParser.ValidatePath("/");
            return result;
        }
        protected internal int ParseJsonFields(ValueList fields, String text, String root) { return ParseJsonFieldsWithOffset(fields, text, root, 0); }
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
                    if (E("/[1]/", root) == 0) {
                        JsonParser.ValidatePath("/");
                        path.w("/json/");
                        path.E(JsonParser.CurrentName());
                        path.E("/");
                    } else if (b(fields.GetItemText(i), "/", 1) != 0) path.w(root);
                    path.E(fields.GetItemText(i));
                    JsonParser.ValidatePath(path.N());
                    this.OnFieldParsed(i + offset, JsonParser.GetSelectedText());
                } catch (CodedException) {
                }
            }
            JsonParser.ValidatePath("/");
            return result;
        }
        protected internal void RebuildParameters() {
            ParameterList.Clear();
            for (int i = 0; i < ResponseKeys.GetCount(); i++){
                ParameterList.AddItem(new NameValuePair(ResponseKeys.GetItemText(i), ResponseValues.GetItemText(i)));
            }
        }
        protected internal void LoadParameters(ObjectList parameters) {
            ResponseKeys.Clear();
            ResponseValues.Clear();
            for (int i = 0; i < parameters.Size(); i++) {
                NameValuePair pair = (NameValuePair)parameters.ItemAt(i);
                ResponseKeys.AddString(pair.GetName());
                ResponseValues.AddString(pair.GetValue());
            }
        }

    }

}
