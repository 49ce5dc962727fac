/*
 * Parses JSON fed one character at a time through a state machine and reports each start, end,
 * value and whitespace run to an optional message handler. With treeMode on, it also builds a
 * DomNode tree under a root named json, with one node per key or array element holding value text
 * and character offsets. SelectPath then walks that tree with slash-separated steps and
 * predicates, and the selection feeds SelectedOutput, GetSelectedText and SelectedChildren.
 * IntStack tracks open objects and arrays, CharBuffer holds the current token and an optional copy
 * of the input, and XmlAttribute is a standalone attribute holder.
 */
using System;

namespace PaymentGateway
{
    /// <summary>
    /// A node in a doubly linked tree: it links to its parent, to its neighbours and to its first
    /// and last child, and it keeps a child count so Select can range-check positions without
    /// walking the list.
    /// </summary>
    internal sealed class DomNode : CertificateBase
    {
        private DomNode parent;
        private DomNode previous;
        private DomNode next;
        private DomNode firstChild;
        private DomNode lastChild;
        /// <summary>
        /// StartOffset and EndOffset are the reader's character counts when the node opens and when
        /// it closes; SelectedOutput uses them to cut the node's slice out of the kept copy of the
        /// input.
        /// </summary>
        internal int StartOffset;
        internal int EndOffset;
        internal TextBuffer2 Text = new TextBuffer2();
        private int childCount = 0;
        private string name = "";
        /// <summary>
        /// Set only by Select when a numeric or last() predicate picks this node, and shown by
        /// Segment for unnamed nodes; it stays 0 otherwise.
        /// </summary>
        private int index = 0;

        public DomNode()
        {
        }

        public DomNode(DomNode parent, int start)
            : this(parent, "", start)
        {
        }

        public DomNode(DomNode parent, string name, int start)
        {
            this.name = name;
            this.parent = parent;
            StartOffset = start;
        }

        public string Name()
        {
            return name;
        }

        public void SetName(string value)
        {
            name = value;
        }

        //
        // Path segment of this node: its name, or its index for unnamed nodes.
        //
        private string Segment()
        {
            // Example: an unnamed array element that Select reached with [2] gives "[2]", and one
            // never reached that way gives "[0]".
            if (name.Length > 0)
                return name;
            else
                return "[" + index + "]";
        }

        public string Path()
        {
            // Built by recursion up the parent chain, so the root gives "/json" and a key a under
            // it gives "/json/a"; the cost grows with depth.
            string path = "";
            if (parent != null)
                path = parent.Path();
            return path + "/" + Segment();
        }

        public DomNode Parent()
        {
            return parent;
        }

        public int ChildCount()
        {
            return childCount;
        }

        //
        // Returns detached copies of the child nodes with their names, offsets and text.
        //
        public ObjectList CopyChildren()
        {
            ObjectList list = new ObjectList(childCount);
            for (DomNode child = firstChild; child != null; child = child.next)
            {
                // Copies get no parent and no links, so Path on a copy is just its own segment,
                // and EndOffset is left at 0.
                DomNode copy = new DomNode(null, child.name, child.StartOffset);
                copy.SetText(child.GetText());
                list.Add(copy);
            }
            return list;
        }

        //
        // Resolves the remaining path steps of the tokenizer starting at this node.
        // A step may carry a numeric index or a last() / last()-n predicate.
        //
        public DomNode Select(StringTokenizer2 tokens, bool fromRoot, bool zeroBased)
        {
            // Consumes one step per call and recurses for the next step with fromRoot false, so
            // only the first step of an absolute path is compared with the node itself. Example:
            // with a root json holding key a, the steps json and then a first match the root at
            // the fromRoot check, then find child a.
            DomNode node = null;
            string step = tokens.NextToken();
            int open;
            int close;
            int position;
            int offset;
            int lastIndex;
            string predicate;
            string rest;

            // '.' stays on this node and '..' moves to the parent, which is null at the root and
            // ends the walk with null.
            if (step.Equals("."))
            {
                node = this;
            }
            else if (step.Equals(".."))
            {
                node = parent;
            }
            else
            {
                predicate = "";
                // A step such as item[3] is split into the name item and the predicate 3; the text
                // between '[' and the first ']' after it is trimmed.
                if ((open = step.IndexOf("[")) > -1)
                {
                    close = step.IndexOf("]", open);
                    predicate = BufferUtil.Substring(step, open + 1, close).Trim();
                    step = BufferUtil.Substring(step, 0, open).Trim();
                }
                if (predicate.Length > 0 && firstChild != null)
                {
                    if (IsNumeric(predicate))
                    {
                        // The number is one-based unless zeroBased is set, in which case it is
                        // shifted up by one first; positions outside 1..childCount fail at once.
                        // Example: [0] with zeroBased becomes 1.
                        position = ParseNumber(predicate);
                        if (zeroBased)
                            position++;
                        if (position < 1 || position > childCount)
                            return null;
                        // Counts down only over children whose name matches, so item[2] is the
                        // second child named item, not the second child overall; index then
                        // records the predicate as written.
                        if (!fromRoot)
                        {
                            for (node = firstChild; node != null; node = node.next)
                            {
                                if (node.MatchesName(step))
                                    position--;
                                if (position == 0)
                                    break;
                            }
                            if (node != null)
                                node.index = ParseNumber(predicate);
                        }
                        else if (position != 1)
                        {
                            // At the root only position 1 is accepted, because the root stands
                            // alone; node stays null here, and the name check below then supplies
                            // the root.
                            return null;
                        }
                    }
                    else if (predicate.StartsWith("last()"))
                    {
                        // last() picks the last matching child, and last()-n steps back n more
                        // matches; anything after '-' that is not all digits fails. Example: with
                        // children a, b, a, the step a[last()-1] walks back past the last a and
                        // stops on the first one.
                        offset = 0;
                        if ((open = predicate.IndexOf("-")) > -1)
                        {
                            rest = BufferUtil.SubstringFrom(predicate, open + 1).Trim();
                            if (IsNumeric(rest))
                                offset = ParseNumber(rest);
                            else
                                return null;
                        }
                        node = lastChild;
                        // lastIndex counts all children, matching or not; with the a, b, a example
                        // it is 3 - 1 = 2, and it becomes the index that Segment shows.
                        lastIndex = node.parent.childCount - offset;
                        for (; node != null; node = node.previous)
                        {
                            if (node.MatchesName(step))
                            {
                                if (offset == 0)
                                    break;
                                offset--;
                            }
                        }
                        if (node != null)
                            node.index = lastIndex;
                    }
                    else
                    {
                        // Any other predicate text makes the step fail.
                        return null;
                    }
                }
                else if (!fromRoot)
                {
                    // With no predicate, or with a predicate but no children, the first child
                    // whose name matches wins; '*' and an empty step match any child.
                    for (node = firstChild; node != null; node = node.next)
                    {
                        if (node.MatchesName(step))
                            break;
                    }
                }
            }
            // For the first step of an absolute path the node itself is tried, and a match here
            // overrides anything found among its children.
            if (fromRoot && this.MatchesName(step))
                node = this;
            // Recursion continues only while steps remain and the current step found something; a
            // miss at any step returns null for the whole path.
            if (tokens.PrepareNext() && node != null)
                return node.Select(tokens, false, zeroBased);
            return node;
        }

        public bool MatchesName(string value)
        {
            // An empty step and '*' match every node; other names compare without regard to case.
            if (value.Length == 0 || value.Equals("*"))
                return true;
            return BufferUtil.EqualsIgnoreCase(name, value);
        }

        private static bool IsNumeric(string value)
        {
            // An empty string passes, so a predicate of last()- acts like last().
            for (int i = 0; i < value.Length; i++)
            {
                if (!char.IsDigit(value[i]))
                    return false;
            }
            return true;
        }

        private static int ParseNumber(string value)
        {
            int result = 0;
            for (int i = 0; i < value.Length; i++)
            {
                // Accumulates decimal digits left to right, e.g. "42" gives 4 and then 42; there
                // is no sign, because IsNumeric admits digits only.
                result = result * 10 + (value[i] - '0');
            }
            return result;
        }

        public void AppendChild(DomNode child)
        {
            // AppendChild passes lastChild, which is null for the first child, so that case goes
            // through InsertFirst.
            child.parent = this;
            InsertAfter(lastChild, child);
        }

        private void InsertAfter(DomNode after, DomNode child)
        {
            DomNode following;
            // childCount is raised before linking on either path. When after is the last child,
            // lastChild moves to the new node; an insert after a middle child leaves lastChild
            // unchanged.
            childCount++;
            if (firstChild != null && lastChild != null && after != null)
            {
                following = after.next;
                after.next = child;
                child.previous = after;
                child.next = following;
                if (following == null)
                    lastChild = child;
            }
            else
            {
                InsertFirst(child);
            }
        }

        private void InsertFirst(DomNode child)
        {
            // In an empty list the child becomes both first and last; otherwise it goes in front
            // and lastChild is unchanged.
            if (firstChild == null)
            {
                firstChild = child;
                lastChild = child;
                child.next = null;
                child.previous = null;
            }
            else
            {
                child.next = firstChild;
                firstChild.previous = child;
                firstChild = child;
            }
        }

        public string GetText()
        {
            return Text.ToText();
        }

        public void SetText(string value)
        {
            // Truncating first replaces the text, whereas the reader appends each value to Text.
            Text.Truncate(0);
            Text.AppendString(value);
        }

        public override object Clone()
        {
            return MemberwiseClone();
        }
    }

    /// <summary>
    /// WriteChar advances the state machine one character at a time. contexts tracks open
    /// containers, token holds the current lexeme, and names is the stack of open start names used
    /// when treeMode is off.
    /// </summary>
    internal sealed class JsonXmlReader : ITimeoutProvider
    {
        internal static int[] StateTable;
        private int position = 0;
        /// <summary>
        /// Parser state: 0 and 1 look for the root, 4 expects a key or '}', 6 reads a key, 10
        /// expects ':', 5 expects a value, 7, 8 and 9 read string, number and word values, 11
        /// expects ',' or a closer, and 13 follows the document.
        /// </summary>
        private int state = 0;
        /// <summary>
        /// Holds 2 for each open object and 3 for each open array; every closer is checked against
        /// the top entry.
        /// </summary>
        private IntStack contexts = new IntStack();
        /// <summary>
        /// Start names pushed by PushIndex while treeMode is off; in the default mode PopIndex
        /// emits the name on top rather than its argument.
        /// </summary>
        private ObjectList names = new ObjectList();
        /// <summary>
        /// While parsing, this is the open node that keys and values are written to. After a
        /// complete document it is the root named json, which FindNode uses for absolute paths.
        /// </summary>
        protected internal DomNode CurrentNode = null;
        protected internal DomNode SelectedNode = null;
        private CharBuffer output = null;
        private CharBuffer token = null;
        /// <summary>
        /// Set by SetTreeDisabled; when true, the parser builds DomNode objects and skips the names
        /// stack.
        /// </summary>
        private bool treeMode = false;
        private bool fullPaths = true;
        private string whitespace = "";
        private string resultPath = "";
        /// <summary>
        /// The last character that reached the end of a dispatch. Whitespace consumed through the
        /// early returns does not update it, so '{ }' and '[ ]' still count as empty.
        /// </summary>
        private char lastChar = '\0';
        private bool decl = false;
        private int escapeCount = 0;
        private bool unescape = false;
        private bool lenient = false;
        private bool stackMode = false;
        private bool valueMode = false;
        private bool zeroBasedIndex = false;
        private string currentValue = "";
        private IMessageHandler handler = null;

        public JsonXmlReader(object owner, object container)
            : base(container)
        {
            // Only an owner that implements IMessageHandler receives events; any other owner
            // leaves the reader with only the tree and the output copy.
            if (owner is IMessageHandler)
                this.handler = (IMessageHandler)owner;
            Initialize();
        }

        private void Initialize()
        {
            // Resets the parse state but not the option flags. It always creates a new output
            // buffer, so a copy of the text is kept after construction or Restart until
            // SetOutputEnabled(false) is called.
            lastChar = '\0';
            escapeCount = 0;
            position = 0;
            state = 0;
            decl = false;
            contexts.Reset();
            names.Clear();
            output = new CharBuffer();
            token = new CharBuffer();
            CurrentNode = null;
            SelectedNode = null;
            SetCharset("utf-8");
        }

        public void Restart()
        {
            // Beyond Initialize, Restart also forgets the last result path and passes null to
            // ReportError.
            Initialize();
            resultPath = "";
            ReportError(null);
        }

        protected internal override string ResolveField(IParameterSource props)
        {
            // Only the CacheContent property is handled here; any other name goes to the base
            // class, and a set returns an empty string.
            if (props.HasName("CacheContent"))
            {
                if (props.IsQuery())
                {
                    // When IsQuery() is true this reports whether a copy of the text is being kept, as
                    // "True" or "False". Otherwise GetBool() sets that option.
                    return "" + HasOutput();
                }
                else
                {
                    SetOutputEnabled(props.GetBool());
                }
            }
            else
            {
                return base.ResolveField(props);
            }
            return "";
        }

        public void SetTreeDisabled(bool value)
        {
            // Stores value straight into treeMode; true turns DomNode building on.
            treeMode = value;
        }

        //
        // Enables/disables keeping a copy of the parsed text.
        //
        public void SetOutputEnabled(bool value)
        {
            // The kept copy starts with room for 65536 characters and grows from there; disabling
            // it drops any text kept so far.
            output = value ? new CharBuffer(65536) : null;
        }

        public void SetUnescape(bool value)
        {
            unescape = value;
        }

        public bool HasOutput()
        {
            return output != null;
        }

        public ObjectList SelectedChildren()
        {
            // Returns detached copies, so changes to the list do not touch the tree; with no
            // selection the list is empty.
            if (SelectedNode == null)
                return new ObjectList();
            else
                return SelectedNode.CopyChildren();
        }

        public string CurrentName()
        {
            if (SelectedNode == null)
                return "";
            else
                return SelectedNode.Name();
        }

        public int SelectedChildCount()
        {
            if (SelectedNode == null)
                return 0;
            else
                return SelectedNode.ChildCount();
        }

        public bool HasPath(string path)
        {
            // Tests a path without moving the selection; an empty path or '.' counts as absent.
            if (path == null || path.Equals("") || path.Equals("."))
                return false;
            if (CurrentNode == null)
                return false;
            return FindNode(path) != null;
        }

        public string ResultPath()
        {
            return resultPath;
        }

        public void ValidatePath(string path)
        {
            // Empty and '.' are accepted silently. Any other path is selected as a side effect,
            // and a miss throws 10233 and keeps the earlier selection.
            if (path == null || path.Equals("") || path.Equals("."))
                return;
            if (!SelectPath(path))
                throw new CodedException(10233, "Invalid XPath.");
        }

        //
        // Locates an element using the path. You can use relative
        // or fully qualified paths based on the selected element.
        //
        public bool SelectPath(string path)
        {
            DomNode node;

            // Returns false for empty or '.' without touching the selection; a missing tree throws
            // 10234 instead of returning false.
            if (path == null || path.Equals("") || path.Equals("."))
                return false;
            if (CurrentNode == null)
                throw new CodedException(10234, "DOM tree unavailable (set BuildDOM to true and reparse).");
            node = FindNode(path);
            if (node != null)
            {
                SelectedNode = node;
                // With fullPaths, the default, resultPath is rebuilt from the node, so selecting a
                // from the root gives /json/a even when a relative path was used.
                if (fullPaths)
                    resultPath = node.Path();
                else
                    resultPath = path;
            }
            return node != null;
        }

        public DomNode FindNode(string path)
        {
            StringTokenizer2 tokens = new StringTokenizer2(path, "/");
            // Paths that start with '/', or any path used with no selection, start at CurrentNode,
            // the root; others start at the selected node. Example: after selecting /json/a, the
            // path b looks for b under a.
            bool fromRoot = path.StartsWith("/") || SelectedNode == null;
            DomNode node = SelectedNode;
            if (fromRoot)
                node = CurrentNode;
            if (tokens.PrepareNext() && node != null)
                node = node.Select(tokens, fromRoot, zeroBasedIndex);
            return node;
        }

        public string SelectedOutput()
        {
            if (SelectedNode == null || output == null)
                return "";
            else
                return GetOutputRange(SelectedNode.StartOffset, SelectedNode.EndOffset);
        }

        public string GetOutputRange(int startpos, int endpos)
        {
            // Both offsets are clamped by CharBuffer.Substring, so a range past the kept text is
            // cut short.
            return output.Substring(startpos, endpos);
        }

        public string GetSelectedText()
        {
            // With no selection and valueMode on, this returns the value being reported during a
            // HandleBytes callback; outside that callback it is empty.
            if (SelectedNode == null)
                return valueMode ? currentValue : "";
            else
                return SelectedNode.Text.ToText();
        }

        public void WriteString(string text)
        {
            for (int i = 0; i < text.Length; i++)
                WriteChar(text[i]);
        }

        protected internal void WriteChar(char value)
        {
            // The copy is appended before position advances and before the character is
            // dispatched, so node offsets index straight into it. Example: in {"a":1} the first
            // member node spans offsets 1 to 8, the text "a":1}.
            if (output != null)
                output.Append(value);
            position++;
            OutputParseStreamCharNext(value);
        }

        private void OutputParseStreamCharNext(char value)
        {
            string str;
            int i;
            string tmp;

            switch (state)
            {
                case 0:
                    //
                    // Skip a byte order mark and an optional opening parenthesis.
                    //
                    if (value == 65279)
                        break;
                    // Any first real character moves the parser to state 1; '(' is recorded in
                    // decl so state 13 can accept one matching ')' after the document.
                    state = 1;
                    if (value == '(')
                    {
                        decl = true;
                        break;
                    }
                    // The root must be '{' or '['; a bare value at the top level throws 10232.
                    if (!OutputParseStreamRoot(value))
                        return;
                    break;
                case 1:
                    if (!OutputParseStreamRoot(value))
                        return;
                    break;
                case 4:
                    // Cleared so a new key starts with no pending escape.
                    escapeCount = 0;
                    if (WhitespaceChar(value))
                    {
                        Output(value);
                        return;
                    }
                    // Output(1) flushes any gathered whitespace as one run through HandleName
                    // before the token is reused.
                    Output(1);
                    if (value == '}')
                    {
                        // '}' is replayed through state 11, so the object context is popped and
                        // checked there; the end handling below then closes the node or name that
                        // owned the object.
                        state = 11;
                        OutputParseStreamCharNext(value);
                        if (stackMode)
                        {
                            PopIndex("}");
                            if (treeMode)
                                VerifyEndTag();
                            else
                            {
                                str = (string)names.ItemAt(names.Size() - 1);
                                if (!str.Equals("["))
                                    PopIndex(str);
                            }
                        }
                        else
                            VerifyEndTag();
                    }
                    else if (value == '"')
                        state = 6;
                    else
                        throw new CodedException(10232, "Invalid JSON markup.");
                    break;
                case 5:
                    escapeCount = 0;
                    if (WhitespaceChar(value))
                    {
                        Output(value);
                        return;
                    }
                    Output(1);
                    // '{' and '[' open nested containers, ']' is replayed in state 11 to close an
                    // empty array, and anything else starts a word such as true that is checked
                    // when it ends.
                    if (value == '"')
                    {
                        // String values keep their quotes in token; UnEscape strips them only when
                        // unescape is on.
                        Output(value);
                        state = 7;
                    }
                    else if (JSONTokenChar(value))
                    {
                        Output(value);
                        state = 8;
                    }
                    else if (value == '{')
                        OutputParseStreamStart(true, 2);
                    else if (value == '[')
                        OutputParseStreamStart(true, 3);
                    else if (value == ']')
                    {
                        state = 11;
                        OutputParseStreamCharNext(value);
                    }
                    else
                    {
                        Output(value);
                        state = 9;
                    }
                    break;
                case 10:
                    if (WhitespaceChar(value))
                    {
                        Output(value);
                        return;
                    }
                    Output(1);
                    // Only ':' may follow a key; any whitespace before it is collected first.
                    if (value == ':')
                        state = 5;
                    else
                        throw new CodedException(10232, "Invalid JSON markup.");
                    break;
                case 11:
                    if (WhitespaceChar(value))
                    {
                        Output(value);
                        return;
                    }
                    Output(1);
                    switch (value)
                    {
                        case ',':
                            // ',' opens the next member or element of the innermost container
                            // without pushing a new context.
                            OutputParseStreamStart(false, contexts.Peek());
                            break;
                        case '}':
                            i = contexts.Pop();
                            // The popped context must be 2, an object, so a mismatch such as [1}
                            // throws 10232.
                            if (i != 2)
                                throw new CodedException(10232, "Invalid JSON markup.");
                            // For an empty object, the node opened at '{' is dropped by stepping
                            // back to its parent instead of being closed.
                            if (lastChar == '{')
                            {
                                if (treeMode)
                                    CurrentNode = CurrentNode.Parent();
                            }
                            else
                            {
                                if (stackMode)
                                {
                                    PopIndex("}");
                                    if (treeMode)
                                        VerifyEndTag();
                                    else
                                    {
                                        str = (string)names.ItemAt(names.Size() - 1);
                                        if (str.Equals("json"))
                                            PopIndex(str);
                                        else if (!str.Equals("["))
                                            PopIndex(str);
                                    }
                                }
                                else
                                    VerifyEndTag();
                            }
                            if (contexts.Count() == 0)
                            {
                                // Once the outermost container closes, the parser accepts only
                                // trailing whitespace or the closing parenthesis.
                                state = 13;
                            }
                            break;
                        case ']':
                            i = contexts.Pop();
                            if (i != 3)
                            {
                                throw new CodedException(10232, "Invalid JSON markup.");
                            }
                            // For an empty array the opened element is dropped, and in the default
                            // mode the name pushed for it is popped.
                            if (lastChar == '[')
                            {
                                if (!stackMode)
                                    PopIndex("");
                                if (treeMode)
                                    CurrentNode = CurrentNode.Parent();
                            }
                            if (stackMode)
                            {
                                PopIndex("]");
                                if (treeMode)
                                    VerifyEndTag();
                                else
                                {
                                    str = (string)names.ItemAt(names.Size() - 1);
                                    if (!str.Equals("["))
                                        PopIndex(str);
                                }
                            }
                            else
                                VerifyEndTag();
                            if (contexts.Count() == 0)
                            {
                                state = 13;
                            }
                            break;
                        default:
                            throw new CodedException(10232, "Invalid JSON markup.");
                    }
                    break;
                case 6:
                    //
                    // Content: a JSON string used as a key.
                    //
                    if (escapeCount == 0)
                    {
                        if (value == '\\')
                        {
                            Output(value);
                            // In a key the backslash is stored too, so the raw escape reaches
                            // UnEscape and PushIndex.
                            escapeCount = 1;
                        }
                        else if (value == '"')
                        {
                            if (CurrentNode != null)
                            {
                                // The node receives the unescaped key, while Output(2) below
                                // pushes the raw token text as the start name.
                                CurrentNode.SetName(UnEscape(token.ToString()));
                            }
                            Output(2);
                            state = 10;
                        }
                        else
                        {
                            Output(value);
                        }
                    }
                    else
                    {
                        Output(value);
                        escapeCount--;
                        if (value == 'u')
                        {
                            escapeCount = 4;
                        }
                    }
                    break;
                case 7:
                    // Every character goes into token, closing quote included.
                    Output(value);
                    if (escapeCount == 0)
                    {
                        if (value == '\\')
                        {
                            escapeCount = 1;
                        }
                        else if (value == '"')
                        {
                            // Output(0) reports the value. In stack mode inside an array only the
                            // element marker is popped; otherwise the current key or element is
                            // closed.
                            Output(0);
                            if (stackMode && !treeMode && ((string)names.ItemAt(names.Size() - 1)).Equals("["))
                                PopIndex("");
                            else
                                VerifyEndTag();
                            state = 11;
                        }
                    }
                    else
                    {
                        escapeCount--;
                        if (value == 'u')
                        {
                            escapeCount = 4;
                        }
                    }
                    break;
                case 8:
                    // A number ends at whitespace or at ',', '}' or ']', and that character is
                    // then replayed in state 11 so a closer is not lost. Characters are checked
                    // only to be digits, signs, '.', 'e' or 'E'.
                    if (WhitespaceChar(value) || NextEndChar(value))
                    {
                        Output(0);
                        if (stackMode && !treeMode && ((string)names.ItemAt(names.Size() - 1)).Equals("["))
                            PopIndex("");
                        else
                            VerifyEndTag();
                        state = 11;
                        OutputParseStreamCharNext(value);
                    }
                    else if (JSONTokenChar(value))
                    {
                        Output(value);
                    }
                    else
                    {
                        throw new CodedException(10232, "Invalid JSON markup.");
                    }
                    break;
                case 9:
                    if (WhitespaceChar(value) || NextEndChar(value))
                    {
                        tmp = token.ToString();
                        // Words are compared through BufferUtil.EqualsIgnoreCase against true, false and null.
                        // The length limit below stops at five characters, the length of "false".
                        if (!BufferUtil.EqualsIgnoreCase(tmp, "true") && !BufferUtil.EqualsIgnoreCase(tmp, "false") && !BufferUtil.EqualsIgnoreCase(tmp, "null"))
                        {
                            throw new CodedException(10232, "Invalid JSON markup.");
                        }
                        // Example: nul followed by ',' throws, while NULL is accepted because the
                        // comparison ignores case.
                        Output(0);
                        if (stackMode && !treeMode && ((string)names.ItemAt(names.Size() - 1)).Equals("["))
                            PopIndex("");
                        else
                            VerifyEndTag();
                        state = 11;
                        OutputParseStreamCharNext(value);
                    }
                    else if (token.Length() < 5)
                    {
                        Output(value);
                    }
                    else
                    {
                        throw new CodedException(10232, "Invalid JSON markup.");
                    }
                    break;
                case 13:
                    //
                    // After the document: only whitespace or a closing parenthesis.
                    //
                    if (decl && value == ')')
                    {
                        decl = false;
                    }
                    else if (!lenient && !WhitespaceChar(value))
                    {
                        throw new CodedException(10232, "Invalid JSON markup.");
                    }
                    break;
            }
            lastChar = value;
        }

        //
        // Searches for the opening brace or bracket of the document.
        // Returns false when the character was whitespace.
        //
        private bool OutputParseStreamRoot(char value)
        {
            if (WhitespaceChar(value))
            {
                Output(value);
                return false;
            }
            // Leading whitespace was kept in token and is flushed here as one run before the root
            // opens.
            Output(1);
            switch (value)
            {
                case '{':
                    OutputParseStreamStart(true, 2);
                    break;
                case '[':
                    OutputParseStreamStart(true, 3);
                    break;
                default:
                    throw new CodedException(10232, "Invalid JSON markup.");
            }
            return true;
        }

        private string UnEscape(string value)
        {
            CharBuffer sb;
            char ch;
            int i;
            byte[] buffer;

            if (value == null || value.Length == 0)
                return value;
            // With unescape off the input is returned untouched, so values keep their escapes and
            // their string quotes.
            if (!unescape)
                return value;
            sb = new CharBuffer();
            for (i = 0; i < value.Length; i++)
            {
                ch = value[i];
                if (ch == '\\' && i < value.Length - 1)
                {
                    i++;
                    ch = value[i];
                    switch (ch)
                    {
                        case '"':
                        case '/':
                        case '\\':
                            sb.Append(ch);
                            break;
                        case 'b':
                            sb.Append((char)8);
                            break;
                        case 'f':
                            sb.Append((char)12);
                            break;
                        case 'n':
                            sb.Append((char)10);
                            break;
                        case 'r':
                            sb.Append((char)13);
                            break;
                        case 't':
                            sb.Append((char)9);
                            break;
                        case 'u':
                            if (i < value.Length - 4)
                            {
                                buffer = new byte[2];
                                buffer[0] = (byte)(int.Parse(BufferUtil.Substring(value, i + 1, i + 3), System.Globalization.NumberStyles.HexNumber) & 0xFF);
                                buffer[1] = (byte)(int.Parse(BufferUtil.Substring(value, i + 3, i + 5), System.Globalization.NumberStyles.HexNumber) & 0xFF);
                                sb.Append((char)(((buffer[0] & 0xFF) << 8) | (buffer[1] & 0xFF)));
                                i = i + 4;
                            }
                            else
                            {
                                sb.Append('\\');
                                sb.Append(ch);
                            }
                            break;
                        default:
                            // Unknown escapes such as \x keep both the backslash and the
                            // character.
                            sb.Append('\\');
                            sb.Append(ch);
                            break;
                    }
                }
                else
                {
                    // An unescaped quote is dropped only at the first or last position, which
                    // removes the quotes a string value carries in token.
                    if (ch != '"' || (i != 0 && i != value.Length - 1))
                    {
                        sb.Append(ch);
                    }
                }
            }
            return sb.ToString();
        }

        private void OutputParseStreamStart(bool beg, int etype)
        {
            // beg is true for '{' and '[' and false for ','; only openers push a context, and a
            // ',' reuses the innermost one through Peek.
            if (beg)
                contexts.Push(etype);
            // The first opener also creates the root node named json and emits its start, so the
            // root exists even when treeMode is off.
            if (CurrentNode == null)
            {
                CurrentNode = new DomNode(CurrentNode, "json", position);
                PushIndex("json");
            }
            if (etype == 2)
            {
                // Each object member and each array element gets its own node, linked to its
                // parent at once but added to the parent's child list only when it closes.
                if (treeMode)
                {
                    CurrentNode = new DomNode(CurrentNode, position);
                }
                if (beg && stackMode)
                    PushIndex("{");
                state = 4;
            }
            else
            {
                if (treeMode)
                {
                    CurrentNode = new DomNode(CurrentNode, "", position);
                }
                // In the default mode every array element pushes an empty name; stack mode pushes
                // one '[' marker for the whole array.
                if (stackMode)
                {
                    if (beg)
                        PushIndex("[");
                }
                else
                    PushIndex("");
                state = 5;
            }
        }

        private void VerifyEndTag()
        {
            // The end name is the current node's name, or empty when there is no node.
            VerifyEndTag(CurrentNode == null ? "" : CurrentNode.Name());
        }

        private void VerifyEndTag(string key)
        {
            PopIndex(key);
            if (treeMode)
            {
                // Closing stamps EndOffset, attaches the node to its parent and makes the parent
                // current, so children appear in the order they close; the root has no parent and
                // stays current.
                CurrentNode.EndOffset = position;
                if (CurrentNode.Parent() != null)
                {
                    CurrentNode.Parent().AppendChild(CurrentNode);
                    CurrentNode = CurrentNode.Parent();
                }
            }
        }

        private void Output(char value)
        {
            token.Append(value);
        }

        //
        //  0 - value
        //  1 - whitespace
        //  2 - start key
        //
        private void Output(int id)
        {
            string tmp;

            switch (id)
            {
                case 0:
                    // An empty token reports nothing.
                    if (token.Length() > 0)
                    {
                        tmp = UnEscape(token.ToString());
                        SetValue(tmp);
                        if (CurrentNode != null)
                        {
                            // Values are appended, not set, so text builds up on a node if more
                            // than one value is written to it.
                            CurrentNode.Text.AppendString(tmp);
                        }
                    }
                    break;

                case 1:

                    if (token.Length() > 0)
                    {
                        EmitString(token.ToString());
                    }
                    break;

                case 2:
                    PushIndex(token.ToString());
                    break;
            }
            // The token is cleared for every id, including the key push.
            token.Clear();
        }

        private bool WhitespaceChar(char value)
        {
            switch (value)
            {
                case ' ':
                case '\t':
                case '\n':
                case '\r':
                case (char)12:
                    return true;
            }
            // Besides space, tab, newline, carriage return and form feed, any character in the
            // whitespace string counts; that string is empty by default.
            return whitespace.IndexOf(value) != -1;
        }

        private bool JSONTokenChar(char value)
        {
            if ((value >= '0' && value <= '9') || value == '-' || value == '+' || value == '.' || value == 'e' || value == 'E')
                return true;
            return false;
        }

        private bool NextEndChar(char value)
        {

            switch (value)
            {
                case ',':
                case '}':
                case ']':
                    return true;
            }
            return false;
        }

        private void PushIndex(string idx)
        {
            // The names stack is kept only when treeMode is off; the start event goes to the
            // handler in both modes.
            if (!treeMode) names.Add(idx);
            EmitToken(idx);
        }

        private void PopIndex(string idx)
        {
            string item;
            if (!treeMode && names.Size() > 0)
            {
                if (stackMode)
                {
                    // In stack mode the top is removed only if it matches: ']' removes '[', '}'
                    // removes any entry other than '[', and any other key removes an equal entry.
                    // A non-match leaves the stack as it is.
                    item = (string)names.ItemAt(names.Size() - 1);
                    if (item.Equals(idx) || (idx.Equals("]") && item.Equals("[")) || (idx.Equals("}") && !item.Equals("[")))
                        names.RemoveAtIndex(names.Size() - 1);
                }
                else
                {
                    // In the default mode the top is always removed and its text replaces the
                    // argument, so the end event names what was pushed.
                    idx = (string)names.ItemAt(names.Size() - 1);
                    names.RemoveAtIndex(names.Size() - 1);
                }
            }
            // The end event is sent even when nothing was popped, as in tree mode.
            EmitName(idx);
        }

        public void SetValue(string value)
        {
            if (handler != null)
            {
                // In valueMode the handler receives ChannelState.EmptyBytes, and the value is
                // visible through GetSelectedText only during the callback. Otherwise the value is
                // encoded with GetCharset(), which Initialize sets through SetCharset("utf-8").
                if (valueMode)
                {
                    currentValue = value;
                    handler.HandleBytes(ChannelState.EmptyBytes);
                    currentValue = "";
                }
                else
                {
                    handler.HandleBytes(BufferUtil.GetEncodedBytes(value, GetCharset()));
                }
            }
        }

        public void EmitName(string value)
        {
            if (handler != null)
            {
                handler.HandleText(value);
            }
        }

        public override void FireError(int code, string message)
        {
            // Errors reach the handler's HandleCode; with no handler they go nowhere from here.
            if (handler != null)
            {
                handler.HandleCode(code, message);
            }

        }

        public void EmitString(string value)
        {
            if (handler != null)
            {
                handler.HandleName(value);
            }
        }

        public void EmitToken(string name)
        {
            if (handler != null)
            {
                handler.HandleTag(name);
            }
        }
    }

    /// <summary>
    /// Growable stack of ints that starts with 16 slots.
    /// </summary>
    internal sealed class IntStack
    {
        public void Reset() { count = 0; }
        public void Push(int value)
        {
            int[] tmp;
            // The array doubles as soon as it becomes full, so there is always a free slot for the
            // next Push; e.g. the 16th push grows it to 32.
            this.values[count++] = value;
            if (count == len)
            {
                len *= 2;
                tmp = new int[len];
                TimeHelper.SafeCopy(values, 0, tmp, 0, count);
                values = tmp;
            }
        }

        public int Pop()
        {
            // Pop and Peek expect at least one value on the stack.
            return values[--count];
        }
        public int Peek()
        {
            return values[count - 1];
        }
        public int Count()
        {
            return count;
        }
        private int[] values = new int[16];
        private int len = 16;
        private int count = 0;
    }

    /// <summary>
    /// Growable char array whose length is kept apart from its capacity, so Clear keeps the storage
    /// for reuse.
    /// </summary>
    internal sealed class CharBuffer
    {
        public CharBuffer() : this(16)
        {
        }

        public CharBuffer(int maxLen)
        {
            value = new char[maxLen];
            max = maxLen;
        }

        private void Grow()
        {
            max *= 2;
            // A doubling that overflows int turns negative and is clamped to Int32.MaxValue.
            if (max < 0)
            {
                max = Int32.MaxValue;
            }
            char[] tmp = new char[max];
            TimeHelper.SafeCopy(value, 0, tmp, 0, len);
            value = tmp;
        }

        public void Append(char value)
        {
            this.value[len++] = value;
            // As in IntStack, growth happens when the last slot fills, keeping room for the next
            // Append.
            if (len == max)
            {
                Grow();
            }
        }

        [System.Runtime.CompilerServices.SpecialName]
        public int Length()
        {
            return len;
        }

        public void Clear()
        {
            len = 0;
        }

        public override string ToString()
        {
            return new string(value, 0, len);
        }

        public string Substring(int start, int end)
        {
            // Both ends are clamped to the text, so Substring(-3, 100) on 10 characters returns
            // all 10, and an inverted range gives an empty string.
            if (start < 0) start = 0;
            if (end > len) end = len;
            if (end <= start) return "";
            return new string(value, start, end - start);
        }

        private char[] value = null;
        private int len = 0;
        private int max = 0;
    }

    /// <summary>
    /// Name, namespace URI, prefix and value of one attribute.
    /// </summary>
    internal sealed class XmlAttribute : CertificateBase
    {
        internal string localName;
        internal string nsUri;
        internal string prefixText;
        internal string valueText;

        public XmlAttribute(string name, string nsuri, string ns, string value)
        {
            localName = name;
            nsUri = nsuri;
            prefixText = ns;
            valueText = value;
        }

        public XmlAttribute()
        {
            localName = "";
            nsUri = "";
            prefixText = "";
            valueText = "";
        }

        public string Name()
        {
            return localName;
        }

        public string Prefix()
        {
            return prefixText;
        }

        public string Value()
        {
            return valueText;
        }

        public bool MatchesName(string key)
        {
            // A key with a colon after its first character is compared with prefix:name, and any
            // other key with the local name alone; e.g. x:id matches only prefix x with name id.
            if (key.IndexOf(":") > 0)
            {
                return key.Equals(prefixText + ":" + localName);
            }
            else
                return key.Equals(localName);
        }

        public override bool Equals(object obj)
        {
            XmlAttribute attr;

            // A string compares through MatchesName; another attribute compares namespace URI and
            // local name, and prefix and value are ignored.
            if (obj is string)
                return this.MatchesName((string)obj);
            if (obj is XmlAttribute)
            {
                attr = (XmlAttribute)obj;
                return (nsUri.Equals(attr.nsUri) && localName.Equals(attr.localName));
            }
            return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public override string ToString()
        {
            TextBuffer2 bfr = new TextBuffer2();
            if (prefixText.Length > 0)
            {
                bfr.AppendString(prefixText + ":");
            }
            // Uses single quotes when the value has a double quote after its first character, e.g.
            // a"b gives name='a"b'.
            char q = this.valueText.IndexOf("\"") > 0 ? '\'' : '"';
            bfr.AppendString(localName + "=" + q + valueText + q);
            return bfr.ToText();
        }

        public override object Clone()
        {
            return this.MemberwiseClone();
        }
    }
}
