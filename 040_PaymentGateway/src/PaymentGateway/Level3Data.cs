/*
 * Keeps Level 3 line-item data in three forms: a list of BillToAddress objects, a list of
 * NameValuePair special fields, and parallel ValueList columns in which index i of every column
 * belongs to line item i. WriteLevel3Xml copies the two lists into the columns and then writes a
 * Level3Aggregate element from the columns. LoadLevel3Xml goes the other way: it parses XML into
 * the columns and then rebuilds the BillToAddress list from them. ResizeLineItems holds the column
 * count to maxLineItems. The small writer classes append name/value elements, and FourPartBuffer
 * holds four text buffers that it copies deeply on Clone.
 */
using System;

namespace PaymentGateway
{
    internal sealed class Level3Data : ITimeoutProvider
    {
        /// <summary>
        /// Set only when the constructor's listener implements IFaultListener; otherwise it stays
        /// null and FireError drops every error.
        /// </summary>
        private IFaultListener faultListener;
        /// <summary>
        /// The upper bound that ResizeLineItems checks. Reset puts it back to 256, but
        /// SetMaxLineItems and ResolveField store any value, including one below the current
        /// line-item count.
        /// </summary>
        private int maxLineItems;
        /// <summary>
        /// One column per line-item field, each indexed by line item. GetLineItemCount reads only
        /// the totals column, so readers and the writer visit no index past the size of totals.
        /// </summary>
        private ValueList commodityCodes = new ValueList();
        private ValueList descriptions = new ValueList();
        private ValueList discountAmounts = new ValueList();
        private ValueList discountRates = new ValueList();
        private ValueList names = new ValueList();
        private ValueList productCodes = new ValueList();
        private ValueList taxAmounts = new ValueList();
        private ValueList taxRates = new ValueList();
        private ValueList taxTypes = new ValueList();
        private ValueList totals = new ValueList();
        private ValueList unitCosts = new ValueList();
        private ValueList units = new ValueList();
        /// <summary>
        /// Parallel lists: name i pairs with value i. They are filled from specialFields before
        /// writing or from XML while loading, and ResizeLineItems leaves them alone.
        /// </summary>
        private ValueList specialFieldNames = new ValueList();
        private ValueList specialFieldValues = new ValueList();
        /// <summary>
        /// Quantities are stored as ints through SetIntItem/GetInt. Taxable flags are stored as the
        /// words "true" or "false".
        /// </summary>
        private ValueList quantities = new ValueList();
        private ValueList taxableFlags = new ValueList();
        /// <summary>
        /// lineItems holds BillToAddress objects, one per line item. specialFields holds
        /// NameValuePair entries that become the special fields when the XML is written.
        /// </summary>
        private ObjectList lineItems = new ObjectList();
        protected internal ObjectList specialFields = new ObjectList();
        /// <summary>
        /// Shared by every string setter and by the XML writing. WriteLevel3Xml turns its
        /// write-empty setting off, and the writer keeps that setting after the call.
        /// </summary>
        internal ColumnWriter columnWriter = new ColumnWriter();

        /// <summary>
        /// Any CodedException from Reset is swallowed, so construction does not fail on one; the
        /// object is then left with whatever Reset managed to do.
        /// </summary>
        public Level3Data(object listener, object context) : base(context)
        {
            if (listener is IFaultListener)
            {
                this.faultListener = (IFaultListener)listener;
            }
            try
            {
                this.Reset();
            }
            catch (CodedException)
            {
            }
        }

        public override void FireError(int code, string description)
        {
            // Forwards to the listener when one was supplied and is otherwise a no-op.
            if (this.faultListener != null) this.faultListener.FireError(code, description);
        }

        public int GetLineItemCount()
        {
            // The line-item count is the size of the totals column alone, not of lineItems. The
            // two agree only after a load or a write has synced them.
            return totals.GetCount();
        }

        public string GetCommodityCode(int index)
        {
            return commodityCodes.GetItemText(index);
        }

        public string GetDescription(int index)
        {
            return descriptions.GetItemText(index);
        }

        public string GetDiscountAmount(int index)
        {
            return discountAmounts.GetItemText(index);
        }

        public string GetDiscountRate(int index)
        {
            return discountRates.GetItemText(index);
        }

        public string GetName(int index)
        {
            return names.GetItemText(index);
        }

        public string GetProductCode(int index)
        {
            return productCodes.GetItemText(index);
        }

        public int GetQuantity(int index)
        {
            return quantities.GetInt(index);
        }

        public bool IsTaxable(int index)
        {
            // Matches case-insensitively, so "true", "TRUE" and "True" all count as taxable. Any
            // other text gives false.
            if (CompareIgnoreCase(taxableFlags.GetItemText(index), "true") == 0)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public string GetTaxAmount(int index)
        {
            return taxAmounts.GetItemText(index);
        }

        public string GetTaxRate(int index)
        {
            return taxRates.GetItemText(index);
        }

        public string GetTaxType(int index)
        {
            return this.taxTypes.GetItemText(index);
        }

        public string GetTotal(int index)
        {
            return totals.GetItemText(index);
        }

        public string GetUnits(int index)
        {
            return this.units.GetItemText(index);
        }

        public string GetUnitCost(int index)
        {
            return unitCosts.GetItemText(index);
        }

        public int GetSpecialFieldCount()
        {
            return specialFieldNames.GetCount();
        }

        public string GetSpecialFieldName(int index)
        {
            return specialFieldNames.GetItemText(index);
        }

        public string GetSpecialFieldValue(int index)
        {
            return specialFieldValues.GetItemText(index);
        }

        public int GetMaxLineItems()
        {
            return maxLineItems;
        }

        public ObjectList GetLineItems()
        {
            // Returns the list itself, not a copy. Items a caller adds here are what
            // WriteLevel3Xml writes and what AddLineItemField checks indexes against.
            return lineItems;
        }

        public ObjectList GetSpecialFields()
        {
            return specialFields;
        }

        /// <summary>
        /// Every one of the 14 line-item columns gets the same count; lineItems and the
        /// special-field lists are not touched. Worked bound: with maxLineItems at 256, a count of
        /// 256 passes and 257 throws 503. A negative count is not rejected here.
        /// </summary>
        public int ResizeLineItems(int count)
        {
            bool withinLimit = count <= maxLineItems;
            if (!withinLimit) throw new CodedException(503, "Value exceeds maximum number of allowed line items.");
            quantities.RemoveAt(count);
            taxableFlags.RemoveAt(count);
            commodityCodes.RemoveAt(count);
            descriptions.RemoveAt(count);
            discountAmounts.RemoveAt(count);
            discountRates.RemoveAt(count);
            names.RemoveAt(count);
            productCodes.RemoveAt(count);
            taxAmounts.RemoveAt(count);
            taxRates.RemoveAt(count);
            this.taxTypes.RemoveAt(count);
            totals.RemoveAt(count);
            this.units.RemoveAt(count);
            unitCosts.RemoveAt(count);
            return 0;
        }

        public int SetCommodityCode(int index, string value)
        {
            // Each string setter passes the same 1000 argument to ColumnWriter and returns
            // whatever ColumnWriter returns.
            return columnWriter.SetColumnItem(commodityCodes, index, value, 1000);
        }

        public int SetDescription(int index, string value)
        {
            return columnWriter.SetColumnItem(descriptions, index, value, 1000);
        }

        public int SetDiscountAmount(int index, string value)
        {
            return columnWriter.SetColumnItem(discountAmounts, index, value, 1000);
        }

        public int SetDiscountRate(int index, string value)
        {
            return columnWriter.SetColumnItem(discountRates, index, value, 1000);
        }

        public int SetName(int index, string value)
        {
            return columnWriter.SetColumnItem(names, index, value, 1000);
        }

        public int SetProductCode(int index, string value)
        {
            return columnWriter.SetColumnItem(productCodes, index, value, 1000);
        }

        public int SetQuantity(int index, int value)
        {
            // Quantity bypasses ColumnWriter and writes the int straight into its column.
            return quantities.SetIntItem(index, value);
        }

        public int SetTaxable(int index, bool value)
        {
            // Stores lowercase words, which IsTaxable reads back case-insensitively.
            if (value)
            {
                return taxableFlags.SetItem(index, "true");
            }
            else
            {
                return taxableFlags.SetItem(index, "false");
            }
        }

        public int SetTaxAmount(int index, string value)
        {
            return columnWriter.SetColumnItem(taxAmounts, index, value, 1000);
        }

        public int SetTaxRate(int index, string value)
        {
            return columnWriter.SetColumnItem(taxRates, index, value, 1000);
        }

        public int SetTaxType(int index, string value)
        {
            return columnWriter.SetColumnItem(this.taxTypes, index, value, 1000);
        }

        public int SetTotal(int index, string value)
        {
            return columnWriter.SetColumnItem(totals, index, value, 1000);
        }

        public int SetUnits(int index, string value)
        {
            return columnWriter.SetColumnItem(this.units, index, value, 1000);
        }

        public int SetUnitCost(int index, string value)
        {
            return columnWriter.SetColumnItem(unitCosts, index, value, 1000);
        }

        public int SetMaxLineItems(int value)
        {
            // Not checked against the current count. A smaller limit only takes effect at the next
            // ResizeLineItems call.
            maxLineItems = value;
            return 0;
        }

        public int Reset()
        {
            int result = 0;
            // The limit must be restored before ResizeLineItems(0). If SetMaxLineItems(-1) had
            // been called earlier, the check 0 <= -1 would fail and Reset would throw 503.
            maxLineItems = 256;
            ResizeLineItems(0);
            specialFieldNames.Clear();
            specialFieldValues.Clear();
            lineItems.Clear();
            specialFields.Clear();
            return result;
        }

        /// <summary>
        /// Only the option named MaxLineItems is handled. A query returns the limit as text (for
        /// example "256"); any other use stores option.GetInt() as the new limit and returns "".
        /// Every other name returns "" and changes nothing.
        /// </summary>
        protected internal override string ResolveField(IParameterSource option)
        {
            bool notHandled = !option.HasName("MaxLineItems");
            if (!notHandled)
            {
                notHandled = !option.IsQuery();
                if (!notHandled) return string.Concat("", GetMaxLineItems());
                SetMaxLineItems(option.GetInt());
                return "";
            }
            else return "";
        }

        /// <summary>
        /// A name of the form "index:field" ties the value to one line item. The part before the
        /// first colon must be the index of an existing line item, or code 593 is thrown. A
        /// name with no colon is a general field. When a pair with the same name is already
        /// present, its value is replaced in place rather than added again.
        /// </summary>
        public int AddLineItemField(string name, string value)
        {
            int result = 0;
            if (specialFields == null) specialFields = new ObjectList();
            TextBuffer key = new TextBuffer();
            key.Set(name);
            // Only the text before the first colon is treated as the index. For example, "2:Color"
            // gives "2", which is valid when lineItems holds 3 or more items, while "5:Color" with
            // 3 items throws 593.
            int colon = key.IndexOf(":");
            if (colon >= 0)
            {
                key.Slice(0, colon);
                int index = key.ToInt();
                // The check is against lineItems, not the columns, so BillToAddress items must be
                // added to lineItems before their fields are attached.
                if (!(index >= 0 && index < lineItems.Size()))
                {
                    throw new CodedException(593, "Invalid LineItem Index specified.");
                }
            }
            // The full name, including any "index:" prefix, is what is stored and matched. A pair
            // with an empty value is built only to search by name.
            int position = specialFields.IndexOf(new NameValuePair(name, ""));
            if (position >= 0) specialFields.SetAt(new NameValuePair(name, value), position); else specialFields.AddItem(new NameValuePair(name, value));
            return result;
        }

        public string ToXml()
        {
            // Builds the XML in a fresh buffer and returns its text; the int status from
            // WriteLevel3Xml is dropped.
            TextBuffer output = new TextBuffer();
            WriteLevel3Xml(output);
            return output.GetText();
        }

        /// <summary>
        /// The line-item columns are rebuilt from lineItems and the special fields from
        /// specialFields on every call. Values set directly through the column setters are
        /// overwritten before anything is written.
        /// </summary>
        public int WriteLevel3Xml(TextBuffer output)
        {
            int result = 0;
            // With write-empty off, columnWriter skips empty string fields instead of writing
            // empty elements.
            columnWriter.SetWriteEmpty(false);
            LoadFromLineItems();
            LoadSpecialFields(specialFields);
            output.Append("<Level3Aggregate>");
            // Elements go out in a fixed order per line item, and LoadLevel3Xml reads them back by
            // name. Quantity is written as a number, and Taxable as capitalized "True"/"False",
            // which LoadLevel3Xml compares exactly.
            for (int i = 0; i < GetLineItemCount(); i++)
            {
                output.Append("<LineItem>");
                columnWriter.WriteElement(output, "CommodityCode", GetCommodityCode(i));
                columnWriter.WriteElement(output, "Description", GetDescription(i));
                columnWriter.WriteElement(output, "DiscountAmount", GetDiscountAmount(i));
                columnWriter.WriteElement(output, "DiscountRate", GetDiscountRate(i));
                columnWriter.WriteElement(output, "Name", GetName(i));
                columnWriter.WriteElement(output, "ProductCode", GetProductCode(i));
                columnWriter.WriteIntElement(output, "Quantity", GetQuantity(i));
                columnWriter.WriteElement(output, "Taxable", IsTaxable(i) ? "True" : "False");
                columnWriter.WriteElement(output, "TaxAmount", GetTaxAmount(i));
                columnWriter.WriteElement(output, "TaxRate", GetTaxRate(i));
                columnWriter.WriteElement(output, "TaxType", GetTaxType(i));
                columnWriter.WriteElement(output, "Total", GetTotal(i));
                columnWriter.WriteElement(output, "UnitCost", GetUnitCost(i));
                columnWriter.WriteElement(output, "Units", GetUnits(i));
                output.Append("</LineItem>");
            }
            // The SpecialFields element is left out entirely when there are no special fields.
            if (specialFieldNames.GetCount() > 0)
            {
                TextBuffer tag = new TextBuffer();
                output.Append("<SpecialFields>");
                for (int i = 0; i < specialFieldNames.GetCount(); i++)
                {
                    // Each name gets a leading underscore; for example "2:Color" becomes the
                    // element "_2:Color". LoadLevel3Xml strips one leading underscore to recover
                    // the name.
                    tag.Set("_");
                    tag.Append(specialFieldNames.GetItemText(i));
                    columnWriter.WriteElement(output, tag.GetText(), specialFieldValues.GetItemText(i));
                }
                output.Append("</SpecialFields>");
            }
            output.Append("</Level3Aggregate>");
            return result;
        }

        public int LoadLevel3Xml(string xml)
        {
            int result = 0;
            // Empty input returns at once and leaves all existing data in place; only non-empty
            // input clears and reloads.
            if (this.LengthOf(xml) == 0) return 0;
            MarkupParser parser = new MarkupParser(this, new object());
            ResizeLineItems(0);
            lineItems.Clear();
            parser.SetIgnoreBadElementPrefixes(true);
            parser.SetBuildTree(true);
            parser.FeedString(xml);
            XPathValueReader reader = new XPathValueReader();
            TextBuffer path = new TextBuffer();
            specialFieldNames.Clear();
            specialFieldValues.Clear();
            parser.ValidatePath("/Level3Aggregate/");
            // Counts the children of Level3Aggregate and subtracts one for a SpecialFields child.
            // For example, three LineItem elements plus SpecialFields give 4 children, so count is
            // 3. Any other child element would also be counted as a line item.
            int count = parser.GetCurrentLength();
            if (parser.HasNode("/Level3Aggregate/SpecialFields/")) count--;
            // Throws 503 when the XML holds more line items than maxLineItems allows.
            ResizeLineItems(count);
            for (int i = 0; i < count; i++)
            {
                SetCommodityCode(i, ReadLineItemValue(parser, reader, path, i, "CommodityCode"));
                SetDescription(i, ReadLineItemValue(parser, reader, path, i, "Description"));
                SetDiscountAmount(i, ReadLineItemValue(parser, reader, path, i, "DiscountAmount"));
                SetDiscountRate(i, ReadLineItemValue(parser, reader, path, i, "DiscountRate"));
                SetName(i, ReadLineItemValue(parser, reader, path, i, "Name"));
                SetProductCode(i, ReadLineItemValue(parser, reader, path, i, "ProductCode"));
                // Quantity text is turned into an int with ParseNumber before it is stored.
                SetQuantity(i, ((ChannelState)this).ParseNumber(ReadLineItemValue(parser, reader, path, i, "Quantity")));
                // Only the exact, case-sensitive text "True" marks an item taxable, matching what
                // WriteLevel3Xml writes.
                SetTaxable(i, CompareOrdinal(ReadLineItemValue(parser, reader, path, i, "Taxable"), "True") == 0);
                SetTaxAmount(i, ReadLineItemValue(parser, reader, path, i, "TaxAmount"));
                SetTaxRate(i, ReadLineItemValue(parser, reader, path, i, "TaxRate"));
                SetTaxType(i, ReadLineItemValue(parser, reader, path, i, "TaxType"));
                SetTotal(i, ReadLineItemValue(parser, reader, path, i, "Total"));
                SetUnitCost(i, ReadLineItemValue(parser, reader, path, i, "UnitCost"));
                SetUnits(i, ReadLineItemValue(parser, reader, path, i, "Units"));
            }
            // Rebuilds lineItems from the loaded columns so that a later WriteLevel3Xml, which
            // reloads the columns from lineItems, writes the same line items.
            BuildLineItems();
            if (parser.HasNode("/Level3Aggregate/SpecialFields"))
            {
                TextBuffer fieldName = new TextBuffer();
                parser.ValidatePath("/Level3Aggregate/SpecialFields/");
                int fieldCount = parser.GetCurrentLength();
                // Children are addressed with 1-based positions, so the loop runs from 1 through
                // fieldCount.
                for (int i = 1; i <= fieldCount; i++)
                {
                    path.Set("/Level3Aggregate/SpecialFields/[");
                    path.Append(i);
                    path.Append("]");
                    parser.ValidatePath(path.GetText());
                    fieldName.Set(parser.GetCurrentName());
                    // Removes the single underscore that WriteLevel3Xml adds; for example
                    // "_2:Color" becomes "2:Color".
                    if (fieldName.StartsWith("_")) fieldName.RemoveStart(1);
                    specialFieldNames.AddString(fieldName.GetText());
                    specialFieldValues.AddString(parser.GetCurrentValue());
                }
            }
            return result;
        }

        /// <summary>
        /// Converts the 0-based index to the 1-based path position; for example, index 0 and
        /// "Total" give "/Level3Aggregate/LineItem[1]/Total". The caller's path buffer is reused on
        /// each call.
        /// </summary>
        private string ReadLineItemValue(MarkupParser parser, XPathValueReader reader, TextBuffer path, int index, string field)
        {
            path.Set("/Level3Aggregate/LineItem[");
            path.Append(index + 1);
            path.Append("]/" + field);
            return reader.ReadText(parser, path.GetText());
        }

        /// <summary>
        /// Reads the special-field columns, so it reflects the last WriteLevel3Xml or
        /// LoadLevel3Xml, not later edits to specialFields. Both output lists are cleared first. A
        /// negative lineItem selects the names that have no colon. A lineItem of 0 or more selects
        /// names whose text before the first colon parses to that number, and returns them without
        /// the prefix: with lineItem 2, "2:Color" comes back as "Color".
        /// </summary>
        public int FilterSpecialFields(int lineItem, ValueList fieldNames, ValueList fieldValues)
        {
            int result = 0;
            fieldNames.Clear();
            fieldValues.Clear();
            for (int i = 0; i < specialFieldNames.GetCount(); i++)
            {
                TextBuffer key = new TextBuffer();
                key.Set(specialFieldNames.GetItemText(i));
                if (lineItem < 0)
                {
                    if (key.IndexOf(":") < 0)
                    {
                        fieldNames.AddString(specialFieldNames.GetItemText(i));
                        fieldValues.AddString(specialFieldValues.GetItemText(i));
                    }
                }
                else if (key.IndexOf(":") > 0)
                {
                    key.Slice(0, key.IndexOf(":"));
                    if (((ChannelState)this).ParseNumber(key.GetText()) == lineItem)
                    {
                        key.Set(specialFieldNames.GetItemText(i));
                        key.RemoveStart(key.IndexOf(":") + 1);
                        fieldNames.AddString(key.GetText());
                        fieldValues.AddString(specialFieldValues.GetItemText(i));
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Resizing to zero first empties every column before it is sized to the number of line
        /// items. Each BillToAddress accessor feeds the column of its name: GetCommodityCode goes to
        /// CommodityCode, GetQuantity to Quantity, IsTaxable to Taxable, and so on. BuildLineItems must use the same
        /// pairing in reverse, or a round trip will move values between fields.
        /// </summary>
        private void LoadFromLineItems()
        {
            ResizeLineItems(0);
            // Throws 503 when lineItems holds more items than maxLineItems.
            ResizeLineItems(lineItems.Size());
            for (int i = 0; i < lineItems.Size(); i++)
            {
                // Every entry must be a BillToAddress, or the cast throws InvalidCastException.
                BillToAddress item = (BillToAddress)lineItems.ItemAt(i);
                SetCommodityCode(i, item.GetCommodityCode());
                SetDescription(i, item.GetDescription());
                SetDiscountAmount(i, item.GetDiscountAmount());
                SetDiscountRate(i, item.GetDiscountRate());
                SetName(i, item.GetName());
                SetProductCode(i, item.GetProductCode());
                SetQuantity(i, item.GetQuantity());
                SetTaxable(i, item.IsTaxable());
                SetTaxAmount(i, item.GetTaxAmount());
                SetTaxRate(i, item.GetTaxRate());
                SetTaxType(i, item.GetTaxType());
                SetTotal(i, item.GetTotal());
                SetUnitCost(i, item.GetUnitCost());
                SetUnits(i, item.GetUnits());
            }
        }

        private void BuildLineItems()
        {
            lineItems.Clear();
            // The loop is bounded by the totals column count, so it builds exactly one
            // BillToAddress per column row.
            for (int i = 0; i < GetLineItemCount(); i++)
            {
                BillToAddress item = new BillToAddress();
                item.SetCommodityCode(GetCommodityCode(i));
                item.SetDescription(GetDescription(i));
                item.SetDiscountAmount(GetDiscountAmount(i));
                item.SetDiscountRate(GetDiscountRate(i));
                item.SetName(GetName(i));
                item.SetProductCode(GetProductCode(i));
                item.SetQuantity(GetQuantity(i));
                item.SetTaxable(IsTaxable(i));
                item.SetTaxAmount(GetTaxAmount(i));
                item.SetTaxRate(GetTaxRate(i));
                item.SetTaxType(GetTaxType(i));
                item.SetTotal(GetTotal(i));
                item.SetUnitCost(GetUnitCost(i));
                item.SetUnits(GetUnits(i));
                lineItems.Add(item);
            }
        }

        private void LoadSpecialFields(ObjectList fields)
        {
            specialFieldNames.Clear();
            specialFieldValues.Clear();
            // Every entry must be a NameValuePair. The order of the pairs carries over into the
            // parallel name and value columns.
            for (int i = 0; i < fields.Size(); i++)
            {
                NameValuePair pair = (NameValuePair)fields.ItemAt(i);
                specialFieldNames.AddString(pair.GetName());
                specialFieldValues.AddString(pair.GetValue());
            }
        }
    }
    /// <summary>
    /// Appends a single &lt;name&gt;value&lt;/name&gt; element. Unless force is set, a null or
    /// empty value writes nothing. For example, ("Total", "") adds nothing, and the same call with
    /// force set writes "&lt;Total&gt;&lt;/Total&gt;".
    /// </summary>
    internal class XmlElementWriter
    {
        public static int WriteElement(TextBuffer output, string name, string value, bool force)
        {
            bool write = force;
            if (!write)
            {
                if (value != null)
                {
                    write = (SafeLength(value) != 0);
                }
                if (!write)
                {
                    return 0;
                }
            }
            output.Append('<');
            output.Append(name);
            output.Append('>');
            // The value is appended as given, without XML escaping; XmlTextElementWriter is the
            // variant that escapes.
            output.Append(value);
            output.Append("</");
            output.Append(name);
            output.Append(">");
            return 0;
        }

        public static int WriteIntElement(TextBuffer output, string name, int value, bool force)
        {
            // Converting a number to text never gives an empty string, so the int and long
            // variants write an element even for 0.
            return WriteElement(output, name, "" + value, force);
        }

        public static int WriteStringElement(TextBuffer output, string name, string value)
        {
            return WriteElement(output, name, value, false);
        }

        public static int WriteIntValueElement(TextBuffer output, string name, int value)
        {
            return WriteIntElement(output, name, value, false);
        }

        /// <summary>
        /// Returns 0 for null, so callers can test for "nothing to write" without a separate null
        /// check.
        /// </summary>
        protected internal static int SafeLength(string value)
        {
            if (value == null)
            {
                return 0;
            }
            else
            {
                return value.Length;
            }
        }

        public static int WriteLongElement(TextBuffer output, string name, long value, bool force)
        {
            return WriteElement(output, name, "" + value, force);
        }

        public static int WriteLongValueElement(TextBuffer output, string name, long value)
        {
            return WriteLongElement(output, name, value, false);
        }
    }
    /// <summary>
    /// Follows the same skip-unless-forced rule as WriteElement, but passes the value through
    /// AppendXmlEscaped.
    /// </summary>
    internal sealed class XmlTextElementWriter : XmlElementWriter
    {
        public static int WriteTextElement(TextBuffer output, string name, string value)
        {
            return WriteTextElementForced(output, name, value, false);
        }

        public static int WriteTextElementForced(TextBuffer output, string name, string value, bool force)
        {
            bool write = force;
            if (!write)
            {
                if (value != null)
                {
                    write = (SafeLength(value) != 0);
                }
                if (!write)
                {
                    return 0;
                }
            }
            output.Append('<');
            output.Append(name);
            output.Append('>');
            output.AppendXmlEscaped(value);
            output.Append("</");
            output.Append(name);
            output.Append(">");
            return 0;
        }
    }
    internal sealed class FourPartBuffer : ICloneable
    {
        public object Clone()
        {
            // MemberwiseClone would leave the copy sharing the original's four buffers. Replacing
            // each with a new TextBuffer holding the same text keeps later edits to either object
            // from reaching the other.
            FourPartBuffer copy = (FourPartBuffer) MemberwiseClone();
            copy.first = new TextBuffer(first.GetText());
            copy.second = new TextBuffer(second.GetText());
            copy.third = new TextBuffer(third.GetText());
            copy.fourth = new TextBuffer(fourth.GetText());
            return copy;
        }

        public FourPartBuffer() : this("", "", "", "")
        {
        }

        private TextBuffer first = new TextBuffer();
        private TextBuffer second = new TextBuffer();
        private TextBuffer third = new TextBuffer();
        private TextBuffer fourth = new TextBuffer();

        /// <summary>
        /// Each value is stored by parameter name: the third argument goes to the fourth part and
        /// the fourth argument to the third. An exception partway through is swallowed, which keeps
        /// the parts already set and leaves the rest empty.
        /// </summary>
        public FourPartBuffer(string firstValue, string secondValue, string fourthValue, string thirdValue)
        {
            try
            {
                AppendFirst(firstValue);
                AppendSecond(secondValue);
                AppendFourth(fourthValue);
                AppendThird(thirdValue);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Despite the name, each of these methods replaces the part's text through Set rather than
        /// appending to it.
        /// </summary>
        public int AppendFirst(string value)
        {
            return first.Set(value);
        }

        public int AppendSecond(string value)
        {
            return second.Set(value);
        }

        public int AppendFourth(string value)
        {
            return fourth.Set(value);
        }

        public int AppendThird(string value)
        {
            return third.Set(value);
        }

        public string GetFirst()
        {
            return first.GetText();
        }

        public string GetSecond()
        {
            return second.GetText();
        }

        public string GetFourth()
        {
            return fourth.GetText();
        }

        public string GetThird()
        {
            return third.GetText();
        }

        /// <summary>
        /// Empties all four parts; it always returns 0.
        /// </summary>
        public int Clear()
        {
            first.Clear();
            second.Clear();
            third.Clear();
            fourth.Clear();
            return 0;
        }
    }
}
