/*
 * Parses markup text one character at a time with a state machine and reports text, whitespace
 * runs, entity references, start and end tags, comments, processing instructions, directives and
 * CDATA sections through the On* methods. Those methods forward to the parent's ITransferEvents
 * listener when one was given. FeedString hands each character to ProcessChar, which caches it,
 * advances docOffset and calls handleEvent. The handlers keep partial tokens in the shared temp,
 * st_data and entity_buffer buffers until a delimiter completes them. Start tags push namespace
 * frames that end tags pop, optionally checking balance and building an XPathNode tree that
 * FindNode, SelectNode and the GetCurrent* methods query.
 */
using System;
using System.Collections;

namespace PaymentGateway
{
    /// <summary>
    /// One instance carries the state of a single document; feeding more input without ResetParser
    /// continues from whatever state, open elements and buffered text the earlier input left.
    /// </summary>
    internal class MarkupParser : ChannelState
    {
        //************
        //* parser states
        //************

        private const int TEXT = 0;
        /// <summary>
        /// Each state says what the next character means, for example AFTER_LT right after '&lt;'
        /// and IN_TAG between attributes; the values are only compared for equality in handleEvent,
        /// so their order carries no meaning.
        /// </summary>
        private const int TAG_NAME = 1;
        private const int AFTER_LT = 2;
        private const int IN_TAG = 3;
        private const int ATTR_NAME = 4;
        private const int AFTER_ATTR_NAME = 5;
        private const int BEFORE_VALUE = 6;
        private const int UNQUOTED_VALUE = 7;
        private const int AFTER_TAG = 8;
        private const int SINGLE_QUOTED_VALUE = 11;
        private const int DOUBLE_QUOTED_VALUE = 12;
        private const int END_TAG_NAME = 13;
        private const int TEXT_ENTITY = 14;
        private const int UNQUOTED_ENTITY = 15;
        private const int SINGLE_QUOTED_ENTITY = 16;
        private const int DOUBLE_QUOTED_ENTITY = 17;
        private const int AFTER_END_TAG = 18;
        private const int COMMENT_START = 19;
        private const int COMMENT = 20;
        private const int PROCESSING_INSTRUCTION = 21;
        private const int DECLARATION = 22;
        private const int DIRECTIVE = 23;
        private const int CDATA = 24;
        private const int CDATA_START = 25;
        private const int DIRECTIVE_SINGLE_QUOTE = 26;
        private const int DIRECTIVE_DOUBLE_QUOTE = 27;
        private const int DIRECTIVE_BRACKET = 28;
        private const int END_TAG_END = 29;
        private const int COMMENT_DASH = 30;
        private const int COMMENT_END = 31;

        //flush modes for buffered character data
        private const int FLUSH_TEXT = 0;
        /// <summary>
        /// Chosen by _flush: plain text goes out whole, whitespace after a tag goes out as a
        /// whitespace node, text before a tag is split from its trailing whitespace, and at a
        /// newline the trailing whitespace stays buffered.
        /// </summary>
        private const int FLUSH_WHITESPACE = 1;
        private const int FLUSH_BEFORE_TAG = 2;
        private const int FLUSH_LINE = 3;

        //************
        //* fields
        //************

        int state = 0;
        /// <summary>
        /// The previous two characters are updated after each character is handled, so
        /// multi-character delimiters such as '?&gt;', ']]&gt;', '/&gt;' and '&lt;/' can be
        /// recognised one character at a time.
        /// </summary>
        char last_char = '\0';
        char two_chars_back = '\0';
        /// <summary>
        /// Character data not yet sent to the listener; while inside a CDATA section it holds the
        /// section body instead.
        /// </summary>
        TextBuffer2 temp = null;
        /// <summary>
        /// Collects tag names, attribute names and values, and comment, instruction and directive
        /// bodies until their delimiter arrives.
        /// </summary>
        TextBuffer2 st_data = null;
        /// <summary>
        /// Replacement text for the last entity reference, built by _transform and possibly
        /// rewritten by the listener in OnEntity.
        /// </summary>
        TextBuffer2 delim = null;
        /// <summary>
        /// Name of the entity reference being read, without the leading '&amp;' or the terminating
        /// character.
        /// </summary>
        TextBuffer2 entity_buffer = null;
        /// <summary>
        /// When not null, ProcessChar copies every raw character here, and some entity states and
        /// the comment states change behaviour: references stay raw and the comment event waits for
        /// '&gt;'.
        /// </summary>
        TextBuffer2 capture = null;
        /// <summary>
        /// Copy of the characters fed since it was created or truncated by Reset; tree node offsets
        /// count from the same point, which GetCacheSlice relies on.
        /// </summary>
        protected internal TextBuffer2 CacheBuffer = null;  //content buffer (for cacheContent)
        /// <summary>
        /// Raw name of the start tag being parsed, set by _startDoc and cleared once _doBegStag has
        /// reported it.
        /// </summary>
        string st_element_name = null;
        /// <summary>
        /// Raw name of the attribute whose value is being read; _attributeValue and _startDoc reset
        /// it to empty.
        /// </summary>
        string attr_name = null;
        /// <summary>
        /// Turns on prefix resolution, xmlns handling, stricter markup errors and the end-tag
        /// balance check against ElementStack.
        /// </summary>
        bool do_namespaces = false;
        /// <summary>
        /// When set, each start tag creates an XPathNode, and text, decoded entities and CDATA
        /// bodies are appended to the current node's value.
        /// </summary>
        bool build_tree = false;
        /// <summary>
        /// Lets the end of a comment tolerate whitespace and extra dashes before '&gt;' instead of
        /// raising error 204.
        /// </summary>
        bool html_comments = false;
        /// <summary>
        /// Raw names of open elements, pushed only with do_namespaces on and compared with each end
        /// tag.
        /// </summary>
        protected internal ObjectList ElementStack = null;
        /// <summary>
        /// One entry per open element, null until that element declares a namespace, then a list of
        /// its NamespaceDeclaration objects; _findNamespace searches it from the innermost entry
        /// outward.
        /// </summary>
        protected internal ObjectList NamespaceStack = null;
        /// <summary>
        /// Declarations seen on the current tag; with a tree the new node takes this list and a
        /// fresh one replaces it.
        /// </summary>
        protected internal ObjectList NamespaceDecls = null;

        //element names keyed by raw name (and raw name:namespace)
        protected internal Hashtable elementNames = new Hashtable();
        /// <summary>
        /// Not changed anywhere in this class, so declarations are recorded in NamespaceDecls as
        /// well as in the scope stack.
        /// </summary>
        private bool trackNamespaceDecls = true;
        /// <summary>
        /// Path of the node chosen by the last successful SelectNode, replaced by the node's own
        /// path when resolveXPathOnSet is on; ResetParser clears it.
        /// </summary>
        private string currentPath = "";
        private bool resolveXPathOnSet = true;
        /// <summary>
        /// Attributes of the tag being parsed; _doBegStag hands the list to the tree node and
        /// starts a new one, and SelectNode rebinds it to the selected node's list.
        /// </summary>
        protected internal ObjectList attributes = null;
        /// <summary>
        /// Innermost open tree node while parsing; a node without a parent stays current after it
        /// closes, so the root remains reachable for absolute paths.
        /// </summary>
        protected internal XPathNode DomCurrent = null;
        /// <summary>
        /// Node chosen by SelectNode; while null, the accessors fall back to the live attribute
        /// list or return empty values.
        /// </summary>
        protected internal XPathNode DomRoot = null;

        //modifiers
        private string extraNameChars = "";
        /// <summary>
        /// Additional whitespace characters; like extraNameChars it is empty here, so only the
        /// built-in sets apply.
        /// </summary>
        private string extraWhitespaceChars = "";
        /// <summary>
        /// Bit 1 ignores unknown attribute prefixes and bit 2 unknown element prefixes; the
        /// starting value 3 sets both, so unresolved prefixes go to RaiseError instead of being
        /// thrown.
        /// </summary>
        private int mode = 3;
        /// <summary>
        /// With this on, text is flushed at each newline, so long text reaches the listener line by
        /// line.
        /// </summary>
        private bool flushLines = true;
        /// <summary>
        /// Set inside a SCRIPT element, where '&lt;' followed by a name stays text; end tags,
        /// comments, instructions and declarations are still recognised.
        /// </summary>
        private bool isScript = false;
        /// <summary>
        /// Keeps trailing whitespace as text before a tag, and keeps whitespace after a tag as part
        /// of following text rather than a whitespace node when no '&lt;' comes next.
        /// </summary>
        private bool preserveWhitespace = false;
        /// <summary>
        /// Makes GetAttributeValueByName throw error 107 for a missing attribute instead of
        /// returning an empty string.
        /// </summary>
        private bool errorOnEmptyAttr = false;
        /// <summary>
        /// Count of characters fed since reset, incremented before each character is handled, so
        /// during handling it is one past that character's zero-based index.
        /// </summary>
        private int docOffset = 0;
        /// <summary>
        /// Zero-based index of the '&lt;' that opened the most recent tag, recorded in AFTER_LT.
        /// </summary>
        private int startOffset = 0;
        /// <summary>
        /// Receives all events; null when the parent does not implement ITransferEvents, in which
        /// case events are dropped.
        /// </summary>
        private ITransferEvents fReq = null;
        /// <summary>
        /// Controls whether handleEvent calls ThrowPendingError after each character.
        /// </summary>
        private bool checkPendingException = true;
        /// <summary>
        /// Lets a digit start a tag or end-tag name, not just continue one.
        /// </summary>
        private bool allowLeadingDigit = false;

        /// <summary>
        /// Readable values for the empty flag passed to _doBegStag and _doEndStag.
        /// </summary>
        private static bool EmptyTag = true;
        private static bool OpenTag = false;
        /// <summary>
        /// Matches name=value pairs in a processing instruction; group 1 is the name and group 3
        /// the value, whether single-quoted, double-quoted or a run of word characters.
        /// </summary>
        private static RegexUtil AttributePattern = new RegexUtil("(\\w*)=(\"|')?((?:(?<=')[^']*)|(?:(?<=\")[^\"]*)|[\\w]*)\\2?");

        public MarkupParser(object vclParent, object nativeConn)
            : base(nativeConn)
        {
            // Only a parent that implements ITransferEvents becomes the listener.
            if (vclParent is ITransferEvents)
            {
                fReq = (ITransferEvents)vclParent;
            }
            // Created before Init so that Reset truncates it, which means caching is on from the
            // start.
            CacheBuffer = new TextBuffer2();
            Init();
        }

        /// <summary>
        /// Reads or writes one named setting: a query returns the current value as text, otherwise
        /// the value is applied and an empty string returned; names not handled here go to the base
        /// class.
        /// </summary>
        protected internal override string ResolveField(IParameterSource param)
        {
            if (param.HasName("IgnoreBadAttributePrefixes"))
            {
                if (param.IsQuery())
                {
                    // Concatenating a bool with a string gives "True" or "False", the form every
                    // boolean query here returns.
                    return "" + IgnoresBadAttributePrefixes();
                }
                SetIgnoreBadAttributePrefixes(param.GetBool());
            }
            else if (param.HasName("IgnoreBadElementPrefixes"))
            {
                if (param.IsQuery())
                {
                    return "" + IgnoresBadElementPrefixes();
                }
                SetIgnoreBadElementPrefixes(param.GetBool());
            }
            else if (param.HasName("CacheContent"))
            {
                if (param.IsQuery())
                {
                    return "" + IsCaching();
                }
                SetCache(param.GetBool());
            }
            else if (param.HasName("HTMLComments"))
            {
                if (param.IsQuery())
                {
                    return "" + html_comments;
                }
                html_comments = param.GetBool();
            }
            else if (param.HasName("ResolveXPathOnSet"))
            {
                if (param.IsQuery())
                {
                    return "" + resolveXPathOnSet;
                }
                resolveXPathOnSet = param.GetBool();
            }
            else if (param.HasName("CustomNamespace"))
            {
                // CustomNamespace can only be set; a query returns an empty string.
                if (param.IsQuery())
                    return "";
                AddNamespace(param.GetValue());
            }
            else if (param.HasName("PreserveWhitespace"))
            {
                if (param.IsQuery())
                {
                    return "" + preserveWhitespace;
                }
                preserveWhitespace = param.GetBool();
            }
            else if (param.HasName("ErrorOnEmptyAttr"))
            {
                if (param.IsQuery())
                {
                    return "" + errorOnEmptyAttr;
                }
                errorOnEmptyAttr = param.GetBool();
            }
            else if (param.HasName("HasXPath") && !param.IsQuery())
            {
                return "" + HasNode(param.GetValue());
            }
            else if (param.HasName("CheckPendingException"))
            {
                if (param.IsQuery())
                {
                    return "" + checkPendingException;
                }
                checkPendingException = param.GetBool();
            }
            else if (param.HasName("AllowLeadingDigit"))
            {
                if (param.IsQuery())
                {
                    return "" + allowLeadingDigit;
                }
                allowLeadingDigit = param.GetBool();
            }
            else if (param.HasName("XContents") && param.IsQuery())
            {
                return GetCurrentContent();
            }
            else
            {
                return base.ResolveField(param);
            }
            return "";
        }

        //---------------------------------------------
        //  Name: AddNamespace
        //  Purpose: registers a namespace given as prefix:uri
        //  Parameters:
        //    value - prefix and namespace separated by a colon
        //  Return: none

        public void AddNamespace(string value_Int)
        {
            // Splits at the first colon, so in 'p:urn:x' the prefix is 'p' and the namespace
            // 'urn:x'; a value without a colon is ignored.
            int index = value_Int.IndexOf(":");
            if (index > -1)
            {
                string prefix;
                string nameSpace;
                NamespaceDeclaration temp_nss;

                prefix = value_Int.Substring(0, index - 0);
                nameSpace = value_Int.Substring(index + 1);
                temp_nss = new NamespaceDeclaration(nameSpace, prefix);
                if (trackNamespaceDecls)
                {
                    NamespaceDecls.Add(temp_nss);
                }

                // When names are already cached, those with this prefix and no namespace take it
                // over, and the declaration is not put on the scope stack.
                if (RuntimeHelper.GetCount(elementNames) > 0)
                {
                    IEnumerator keys = RuntimeHelper.GetKeyEnumerator(elementNames);
                    while (keys.MoveNext())
                    {
                        string key = (string)keys.Current;
                        NameFilter preindex = (NameFilter)RuntimeHelper.GetValue(elementNames, key);
                        if (preindex.prefix.Equals(prefix) && preindex.namespaceUri.Equals(""))
                        {
                            preindex.namespaceUri = nameSpace;
                        }
                    }
                }
                else
                {
                    // Otherwise the declaration goes into the innermost frame, creating a base
                    // frame when nothing is open, so elements parsed later resolve the prefix
                    // through _findNamespace.
                    if (NamespaceStack.Size() == 0)
                    {
                        NamespaceStack.Add(null);
                    }
                    int prefixOffset = NamespaceStack.Size() - 1;
                    ObjectList ns = (ObjectList)NamespaceStack.ItemAt(prefixOffset);
                    if (ns == null)
                    {
                        ns = new ObjectList();
                        NamespaceStack.SetAt(ns, prefixOffset);
                    }
                    ns.Add(temp_nss);
                }
            }
        }

        public void SetIgnoreBadAttributePrefixes(bool value_Int)
        {
            // Sets or clears bit 1 of mode; e.g. from mode 3, false gives 3 & ~1 = 2.
            mode = value_Int ? (mode | 1) : (mode & ~1);
        }

        public bool IgnoresBadAttributePrefixes()
        {
            return ((mode & 1) != 0);
        }

        public void SetIgnoreBadElementPrefixes(bool value_Int)
        {
            // Sets or clears bit 2 of mode; e.g. from mode 3, false gives 3 & ~2 = 1.
            mode = value_Int ? (mode | 2) : (mode & ~2);
        }

        public bool IgnoresBadElementPrefixes()
        {
            return ((mode & 2) != 0);
        }

        public bool IsCapturing()
        {
            return capture != null;
        }

        //**************************
        //* methods
        //**************************
        //---------------------------------------------
        //  Name: Init
        //  Purpose: common initialization for constructors
        //  Parameters:
        //    none
        //  Return: none

        private void Init()
        {
            temp = new TextBuffer2();
            entity_buffer = new TextBuffer2(16);
            st_data = new TextBuffer2(16);
            delim = new TextBuffer2(16);
            ElementStack = new ObjectList();
            NamespaceStack = new ObjectList();
            attributes = new ObjectList();
            NamespaceDecls = new ObjectList();
            Reset();
        }

        //---------------------------------------------
        //  Name: Reset
        //  Purpose: resets all variables to their default values
        //  Parameters:
        //    none
        //  Return: none

        private void Reset()
        {
            state = TEXT;
            last_char = ' ';
            two_chars_back = ' ';
            isScript = false;
            temp.Truncate(0);
            entity_buffer.Truncate(0);
            st_data.Truncate(0);
            delim.Truncate(0);
            st_element_name = "";
            attr_name = "";
            docOffset = 0;
            startOffset = 0;
            ElementStack.Clear();
            NamespaceStack.Clear();
            DomCurrent = null;
            DomRoot = null;
            attributes.Clear();
            NamespaceDecls.Clear();
            if (CacheBuffer != null)
            {
                CacheBuffer.Truncate(0);
            }
            if (capture != null)
            {
                capture.Truncate(0);
            }
            SetCharset("utf-8");
        }

        //---------------------------------------
        //  Name: GetAttributeCount
        //  Purpose: Gets the count of attributes of the current element
        //  Parameters:
        //    none
        //  Returns: integer count of attributes
        internal int GetAttributeCount()
        {
            return attributes.Size();
        }

        //---------------------------------------
        //  Name: GetAttributeName
        //  Purpose: Gets the attribute name at the index requested
        //  Parameters:
        //    index - which attribute is requested
        //  Returns: attribute name at requested index
        internal string GetAttributeName(int index)
        {
            XmlAttribute ns = (XmlAttribute)attributes.ItemAt(index);
            return ns.Name();
        }

        //---------------------------------------
        //  Name: GetAttributeValue
        //  Purpose: Gets the attribute value at the index requested
        //  Parameters:
        //    index - which attribute is requested
        //  Returns: attribute value at requested index
        internal string GetAttributeValue(int index)
        {
            XmlAttribute ns = (XmlAttribute)attributes.ItemAt(index);
            return ns.Value();
        }

        //---------------------------------------
        //  Name: GetAttributeValueByName
        //  Purpose: Gets the value of the attribute with the given name
        //  Parameters:
        //    name - the attribute name to look for
        //  Returns: attribute value
        internal string GetAttributeValueByName(string name)
        {
            int i = 0;
            // Linear search by raw attribute name where the first match wins; with no match an
            // empty string is returned unless errorOnEmptyAttr asks for error 107.
            while (i < attributes.Size())
            {
                XmlAttribute ns = (XmlAttribute)attributes.ItemAt(i);
                if (ns.Name().Equals(name))
                {
                    return ns.Value();
                }
                i++;
            }
            if (errorOnEmptyAttr)
                throw new CodedException(107, "Attribute does not exist.");
            return "";
        }

        public string GetAttribute(string name)
        {
            return GetAttributeValueByName(name);
        }

        public void WriteString(string data)
        {
            FeedString(data);
        }

        public virtual void Restart()
        {
            ResetParser();
        }

        //---------------------------------------
        //  Name: SetCache
        //  Purpose: turns caching of the parsed content on or off
        //  Parameters:
        //    value - true to cache
        //  Returns: none

        public void SetCache(bool value)
        {
            // Turning caching on installs a new empty buffer, so offsets recorded before this call
            // no longer index into it; turning it off makes GetCurrentContent return an empty
            // string.
            if (value)
            {
                CacheBuffer = new TextBuffer2(64 * 1024);
            }
            else
            {
                CacheBuffer = null;
            }
        }

        public bool IsCaching()
        {
            return (CacheBuffer != null);
        }

        public ObjectList GetNodes()
        {
            // Selected node's attributes when there is a selection, otherwise the live list of the
            // latest tag.
            return (DomRoot != null ? DomRoot.Attributes : attributes);
        }

        internal void AddAttribute(string prefix, string ns, string element_prefix, string ns_id)
        {
            attributes.Add(new XmlAttribute(prefix, ns, element_prefix, ns_id));
        }

        public ObjectList GetChildren()
        {
            // Without a selection there are no children to report, so an empty list is returned.
            if (DomRoot == null)
            {
                return new ObjectList();
            }
            else
            {
                return DomRoot.GetChildren();
            }
        }

        public int GetNamespaceCount()
        {
            return NamespaceDecls.Size();
        }

        /// <summary>
        /// Enabling the tree also enables do_namespaces; disabling it leaves do_namespaces as it
        /// was.
        /// </summary>
        public void SetBuildTree(bool value)
        {
            build_tree = value;
            if (value)
            {
                do_namespaces = true;
            }
        }

        public void SetCheckBalance(bool fValue)
        {
            // Sets do_namespaces directly, which governs the balance check together with prefix
            // resolution and xmlns handling.
            do_namespaces = fValue;
        }

        //---------------------------------------
        //  Name: FeedString
        //  Purpose: passes every character of the string to the parser
        //  Parameters:
        //    data - the text to parse
        //  Returns: none

        public void FeedString(string data)
        {
            // Characters are processed in order; an exception from any of them stops the loop and
            // leaves the rest of data unprocessed.
            int len = data.Length;

            for (int pos = 0; pos < len; pos++)
            {
                ProcessChar(data[pos]);
            }
        }

        public virtual void ResetParser()
        {
            // Pending text reaches the listener before the buffers are cleared; afterwards
            // currentPath is cleared and null is passed to ReportError.
            _flush(FLUSH_TEXT);
            Reset();
            currentPath = "";
            ReportError(null);
        }

        //---------------------------------------
        //  Name: GetCurrentContent
        //  Purpose: gets the cached content of the selected node
        //  Parameters:
        //    none
        //  Return:  content string

        public string GetCurrentContent()
        {
            // Needs both a selected node and the cache; the slice runs from the node's Size to its
            // ContentEnd, which is the '<' of its end tag.
            if (DomRoot == null || CacheBuffer == null)
            {
                return "";
            }
            return GetCacheSlice(DomRoot.Size, DomRoot.ContentEnd);
        }

        public string GetCacheSlice(int startpos, int endpos)
        {
            return BufferUtil.BufferSubstring(CacheBuffer, startpos, endpos);
        }

        public string GetCurrentName()
        {
            if (DomRoot == null)
            {
                return "";
            }
            return DomRoot.GetLocalName();
        }

        public int GetCurrentLength()
        {
            if (DomRoot == null)
            {
                return 0;
            }
            return DomRoot.GetChildCount();
        }

        public string GetCurrentValue()
        {
            if (DomRoot == null)
            {
                return "";
            }
            return DomRoot.ValueBuilder.ToText();
        }

        public string GetCurrentPath()
        {
            return currentPath;
        }

        //---------------------------------------
        //  Name: HasNode
        //  Purpose: Return true if the XPath given matches a node
        //  Parameters:
        //    xpath
        //  Return: true or false

        public bool HasNode(string xpath)
        {
            // Unlike SelectNode, returns false rather than throwing when no tree exists, and an
            // empty or '.' path never matches.
            if (xpath == null || xpath.Equals("") || xpath.Equals("."))
            {
                return false;
            }
            else if (DomCurrent == null)
            {
                return false;
            }
            return FindNode(xpath) != null;
        }

        //---------------------------------------
        //  Name: FindNode
        //  Purpose: locates the node addressed by the xpath
        //  Parameters:
        //    xpath
        //  Return: null if not found

        public XPathNode FindNode(string xpath)
        {
            bool startOver = false;
            XPathNode node;
            StringTokenizer2 tk;
            // A leading '/' makes the path absolute: the search starts from DomCurrent, the root
            // after a full parse, and the node's SelectNode is told so through startOver.
            if (xpath.StartsWith("/"))
            {
                startOver = true;
                xpath = xpath.Substring(1);
            }
            node = null;
            // A relative path starts at the selected node, or at DomCurrent while nothing is
            // selected.
            if (startOver || DomRoot == null)
            {
                node = DomCurrent;
            }
            else
            {
                node = DomRoot;
            }
            tk = new StringTokenizer2(xpath, "/");
            // When the tokenizer reports no first segment, the start node itself is returned.
            if (tk.PrepareNext() && node != null)
            {
                node = node.SelectNode(tk, startOver);
            }
            return node;
        }

        public void ValidatePath(string xpath)
        {
            // Empty and '.' leave the selection unchanged without error; any other path that does
            // not match raises error 207, while a missing tree raises 210 from SelectNode.
            if (xpath == null || xpath.Equals("") || xpath.Equals("."))
            {
                return;
            }
            if (!SelectNode(xpath))
            {
                throw new CodedException(207, "Invalid XPath.");
            }
        }

        //---------------------------------------
        //  Name: SelectNode
        //  Purpose: makes the node addressed by the xpath the current one
        //  Parameters:
        //    xpath
        //  Return: false if not found

        public bool SelectNode(string xpath)
        {
            XPathNode node;
            if (xpath == null || xpath.Equals("") || xpath.Equals("."))
            {
                return false;
            }

            // Selection needs a tree, so without one this is an error rather than a false result.
            if (DomCurrent == null)
            {
                throw new CodedException(210, "DOM tree unavailable (set BuildDOM to true and reparse).");
            }
            node = FindNode(xpath);
            if (node != null)
            {
                // The selected node's attribute and declaration lists become the live lists, so
                // GetAttribute*, GetNodes and GetNamespaceCount report on it.
                DomRoot = node;
                attributes = DomRoot.Attributes;
                NamespaceDecls = DomRoot.NamespaceDeclarations;
                if (resolveXPathOnSet)
                {
                    xpath = node.GetPath();
                }
                currentPath = xpath;
            }
            return node != null;
        }

        //-------------------------------------------------------------
        //  runtime parsing functions
        //-------------------------------------------------------------

        protected internal bool IsWhitespace(char c)
        {
            // The five ASCII whitespace characters plus any in extraWhitespaceChars; other Unicode
            // spaces that char.IsWhiteSpace accepts are not included.
            return (c == ' ' || c == '\t' || c == '\n' || c == '\r' || c == '\f'
                || extraWhitespaceChars.IndexOf(c) != -1);
        }

        protected internal bool IsNameChar(char c)
        {
            // Name start characters plus '-', '.', digits, the middle dot and two combining
            // ranges, following the XML name character classes.
            return ((IsNameStartChar(c) || c == '-' || c == '.' || (c >= '0' && c <= '9') || c == 0xb7 || (c >= 0x300 && c <= 0x36f) || (c >= 0x203f && c <= 0x2040))
                    || extraNameChars.IndexOf(c) != -1);
        }

        protected internal bool IsNameStartChar(char c)
        {
            // Follows the XML name start ranges, including ':'; digits count only when
            // allowLeadingDigit is set.
            return (c == ':' || (c >= 'A' && c <= 'Z') || c == '_' || (c >= 'a' && c <= 'z')
                    || (c >= 0xc0 && c <= 0xd6) || (c >= 0xd8 && c <= 0xf6) || (c >= 0xf8 && c <= 0x02ff) || (c >= 0x0370 && c <= 0x037d)
                    || (c >= 0x037f && c <= 0x1fff) || (c >= 0x200c && c <= 0x200d) || (c >= 0x2070 && c <= 0x218f)
                    || (c >= 0x2c00 && c <= 0x2fef) || (c >= 0x3001 && c <= 0xd7ff) || (c >= 0xf900 && c <= 0xfdcf) || (c >= 0xfdf0 && c <= 0xfffd)
                    || (allowLeadingDigit && c >= '0' && c <= '9'));
        }

        //---------------------------------------
        //  Name: _receive
        //  Purpose: adds the char passed in to the temp string buffer
        //  Parameters:
        //    char c - character to buffer
        //  Returns: none

        private void _receive(char c)
        {
            temp.AppendChar(c);
        }

        //---------------------------------------
        //  Name: _receive
        //  Purpose: adds the string passed in to the temp string buffer
        //  Parameters:
        //    data - text to buffer
        //  Returns: none

        private void _receive(string data)
        {
            temp.AppendString(data);
        }

        //---------------------------------------
        //  Name: _trimmedLength
        //  Purpose: length of the buffered data without trailing whitespace
        //  Parameters:
        //    none
        //  Returns: the length

        private int _trimmedLength()
        {
            // Scans back for the last non-whitespace character; e.g. 'ab \n' gives 2, and empty or
            // all-whitespace data gives 0.
            int index = temp.GetLength();
            while (index > 0)
            {
                index--;
                if (!IsWhitespace(BufferUtil.BufferCharAt(temp, index)))
                {
                    return index + 1;
                }
            }
            return 0;
        }

        //---------------------------------------
        //  Name: _flush
        //  Purpose: sends the buffered character data to the listener
        //  Parameters:
        //    token_type - how the buffered data is to be split
        //  Returns: none

        private void _flush(int token_type)
        {
            // With nothing buffered no event fires, so extra flushes between tokens produce no
            // empty events.
            if (temp.GetLength() == 0)
            {
                return;
            }
            string cdata;
            int index;
            switch (token_type)
            {
                case FLUSH_TEXT:
                    // Sends the whole buffer as text and, when a tree is built, adds it to the
                    // current node's value.
                    cdata = temp.ToText();
                    OnText(cdata);
                    if (build_tree && DomCurrent != null)
                    {
                        DomCurrent.ValueBuilder.AppendString(cdata);
                    }
                    break;

                case FLUSH_WHITESPACE: // whitespace was read
                    OnTextNode(temp.ToText());
                    break;

                case FLUSH_BEFORE_TAG: // a tag follows: trailing whitespace goes out separately
                    // e.g. 'hi \n' before '<' sends 'hi' as text and ' \n' as a whitespace node;
                    // with preserveWhitespace all of it is text.
                    index = _trimmedLength();
                    if (preserveWhitespace)
                    {
                        index = temp.GetLength();
                    }
                    if (index > 0)
                    {
                        cdata = BufferUtil.BufferSubstring(temp, 0, index);
                        OnText(cdata);
                        if (build_tree && DomCurrent != null)
                        {
                            DomCurrent.ValueBuilder.AppendString(cdata);
                        }
                    }
                    if (index < temp.GetLength())
                    {
                        OnTextNode(BufferUtil.BufferSubstringFrom(temp, index));
                    }
                    break;

                // e.g. 'hi\n' sends 'hi' and keeps '\n' buffered, so the whitespace can still join
                // later text or be split off before a tag; all-whitespace data sends nothing.
                case FLUSH_LINE: // trailing whitespace stays buffered
                    index = _trimmedLength();
                    if (index > 0)
                    {
                        cdata = BufferUtil.BufferSubstring(temp, 0, index);
                        OnText(cdata);
                        if (build_tree && DomCurrent != null)
                        {
                            DomCurrent.ValueBuilder.AppendString(cdata);
                        }
                    }
                    // temp is replaced rather than truncated because it must keep the whitespace
                    // tail, and the early return skips the truncate below.
                    temp = new TextBuffer2(BufferUtil.BufferSubstringFrom(temp, index));
                    return;
            }
            temp.Truncate(0);
        }

        //---------------------------------------
        //  Name: _transform
        //  Purpose: translates the collected entity reference into its character
        //  Parameters:
        //    c - character that ended the reference
        //  Returns: none

        private void _transform(char c)
        {
            // Text gathered before the '&' must reach the listener first so events stay in source
            // order.
            _flush(FLUSH_TEXT); // send all unprocessed characters to the parser

            delim.Truncate(0);
            string predicate = entity_buffer.ToText();
            // References are decoded only when a tree is built: the five predefined names and
            // decimal or '#x' hex numbers, e.g. '#x41' and '#65' both give 'A'.
            if (build_tree)
            {
                if (predicate.Equals("lt"))
                {
                    delim.AppendChar('<');
                }
                else if (predicate.Equals("gt"))
                {
                    delim.AppendChar('>');
                }
                else if (predicate.Equals("amp"))
                {
                    delim.AppendChar('&');
                }
                else if (predicate.Equals("apos"))
                {
                    delim.AppendChar('\'');
                }
                else if (predicate.Equals("quot"))
                {
                    delim.AppendChar('\"');
                }
                else if (predicate.StartsWith("#"))
                {
                    // may be a numeric entity (i.e. &#37; )
                    try
                    {
                        char ch;
                        if (predicate.StartsWith("#x"))
                        {
                            ch = (char)BufferUtil.ParseHexInt(predicate.Substring(2));
                        }
                        else
                        {
                            ch = (char)int.Parse(predicate.Substring(1));
                        }
                        delim.AppendChar(ch);
                    }
                    catch (System.Exception)
                    {
                    }
                }
            }
            // Undecoded references, including unknown names and numbers that fail to parse, are
            // rebuilt as '&' plus the name, with ';' only if it ended the reference; e.g. '&nbsp;'
            // stays '&nbsp;'.
            if (delim.GetLength() == 0)
            {
                delim.AppendChar('&');
                delim.AppendString(predicate);
                if (c == ';')
                {
                    delim.AppendChar(c);
                }
            }
            // The listener may rewrite delim here; the callers read delim afterwards as the
            // replacement.
            OnEntity(predicate, delim);
            entity_buffer.Truncate(0);
        }

        //---------------------------------------
        //  Name: _startDoc
        //  Purpose: all pre startTag processing takes place here
        //  Parameters:
        //    none
        //  Returns: none

        private void _startDoc()
        {
            _flush(FLUSH_TEXT); // send all unprocessed characters to the parser

            // st_data holds the tag name; it is moved out and cleared so the buffer can collect
            // attribute names.
            st_element_name = st_data.ToText();
            st_data.Truncate(0);
            attr_name = "";
            // A frame is pushed for each start tag, empty or not, so _doEndStag can pop exactly
            // one.
            _pushElementNS();
            if (do_namespaces)
            {
                ElementStack.AddItem(st_element_name);
            }
        }

        //---------------------------------------
        //  Name: _attributeName
        //  Purpose: stores the attribute name
        //  Parameters:
        //    none
        //  Returns: none

        private void _attributeName()
        {
            attr_name = st_data.ToText();
            st_data.Truncate(0);
        }

        //---------------------------------------
        //  Name: _attributeValue
        //  Purpose: processes the attribute value
        //  Parameters:
        //    none
        //  Returns: none

        private void _attributeValue()
        {
            // 'xmlns' declares the default namespace with an empty prefix and 'xmlns:a' the prefix
            // a; e.g. xmlns:a="u" registers 'a' for 'u' in this element's frame, and the attribute
            // is not added to the attribute list.
            if (do_namespaces && attr_name.StartsWith("xmlns"))
            {
                string ns = "";

                int index = attr_name.IndexOf(":");
                if (index > 0)
                {
                    ns = attr_name.Substring(index + 1);
                }

                // add the new namespace to the list
                string uri = st_data.ToText();

                NamespaceDeclaration nsdef = new NamespaceDeclaration(uri, ns);

                if (trackNamespaceDecls)
                {
                    NamespaceDecls.Add(nsdef);
                }
                _addNamespace(nsdef);
                OnNamespace(ns, uri);
            }
            else
            {
                // A CodedException during resolution propagates unless bad attribute prefixes are
                // ignored, in which case a name built from the raw attribute name is used.
                NameFilter nsDef = null;
                try
                {
                    nsDef = _findAttrNamespace(attr_name);
                }
                catch (CodedException)
                {
                    if (!IgnoresBadAttributePrefixes())
                    {
                        throw;
                    }
                    nsDef = new NameFilter(attr_name);
                }

                // The values passed are local name, namespace, prefix and value text, in that
                // order.
                AddAttribute(nsDef.localName, nsDef.namespaceUri, nsDef.prefix, st_data.ToText());
            }
            // Cleared so the next attribute starts empty; an attribute without '=' arrives here
            // with an empty value.
            attr_name = "";
            st_data.Truncate(0);
        }

        //---------------------------------------
        //  Name: _endStartTag
        //  Purpose: closes a start tag, which may be an empty element
        //  Parameters:
        //    none
        //  Returns: none

        private void _endStartTag()
        {
            // A '/' right before '>' marks an empty element, e.g. '<br/>' or '<br />'; the '/'
            // itself was never stored.
            if (last_char == '/')
            {
                _doEmptyElement();
            }
            else
            {
                _doBegStag(OpenTag);
            }
            // AFTER_TAG lets whitespace right after the tag be reported separately as a whitespace
            // node.
            state = AFTER_TAG;
        }

        //---------------------------------------
        //  Name: _doEmptyElement
        //  Purpose: processes an element without content
        //  Parameters:
        //    none
        //  Returns: none

        private void _doEmptyElement()
        {
            // _doBegStag clears st_element_name and _doEndStag reads the name from st_data, so the
            // name is copied there first; the listener gets a start and an end event, both flagged
            // empty.
            st_data.Truncate(0);
            st_data.AppendString(st_element_name);
            _doBegStag(EmptyTag);
            _doEndStag(EmptyTag);
        }

        //---------------------------------------
        //  Name: _doBegStag
        //  Purpose: processes an XML start tag
        //  Parameters:
        //    empty - the element has no content
        //  Returns: none

        private void _doBegStag(bool empty)
        {
            NameFilter nsDef = null;
            if (do_namespaces)
            {
                nsDef = lookupElementNamespace(st_element_name);
            }
            else
            {
                nsDef = new NameFilter(st_element_name);
            }
            // A SCRIPT start tag in any case turns on script mode, where '<' followed by a name
            // stays text.
            if (st_element_name.Length == 6 && BufferUtil.EqualsIgnoreCase(st_element_name, "SCRIPT"))
            {
                isScript = true;
            }
            // The attribute list is not passed along; the listener reads it through GetAttribute*
            // during this call, before the list is replaced below.
            OnStartElement(nsDef.namespaceUri, nsDef.localName, st_element_name, empty);
            if (build_tree)
            {
                // The new node takes the attributes and declarations gathered for this tag, so the
                // lists are replaced next instead of cleared.
                DomCurrent = new XPathNode(DomCurrent, nsDef, attributes, NamespaceDecls, startOffset, docOffset);
                NamespaceDecls = new ObjectList();
            }
            // Without a tree the old list is dropped, so attributes only describe the latest start
            // tag.
            attributes = new ObjectList();
            st_element_name = "";
        }

        //---------------------------------------
        //  Name: _doEndStag
        //  Purpose: processes an XML end tag
        //  Parameters:
        //    empty - the element has no content
        //  Returns: none

        private void _doEndStag(bool empty)
        {
            _flush(FLUSH_TEXT);
            // For an end tag st_data holds the name read in END_TAG_NAME; for an empty element it
            // holds the copy made by _doEmptyElement.
            string rawName = st_data.ToText();
            NameFilter nsDef = null;
            if (do_namespaces)
            {
                nsDef = lookupElementNamespace(rawName);
            }
            else
            {
                nsDef = new NameFilter(rawName);
            }
            // Only an end tag named SCRIPT, in any case, ends script mode.
            if (isScript && BufferUtil.EqualsIgnoreCase(rawName, "SCRIPT"))
            {
                isScript = false;
            }
            OnEndElement(nsDef.namespaceUri, nsDef.localName, rawName, empty);
            if (build_tree && DomCurrent != null)
            {
                // Index records where the end tag finishes and ContentEnd where the content stops:
                // the '<' of the end tag, or Size for an empty element so its start and end
                // coincide.
                DomCurrent.Index = docOffset;
                if (empty)
                {
                    DomCurrent.ContentEnd = DomCurrent.Size;
                }
                else
                {
                    DomCurrent.ContentEnd = startOffset;
                }
                // The closed node is attached to its parent and the parent becomes current; a node
                // without a parent stays current.
                if (DomCurrent.GetParent() != null)
                {
                    DomCurrent.GetParent().AppendChild(DomCurrent);
                    DomCurrent = DomCurrent.GetParent();
                }
            }
            if (do_namespaces)
            {
                // The end tag must match the innermost open name exactly, prefix and case
                // included; e.g. '<a></A>' raises error 201, as does an end tag with nothing open,
                // after OnEndElement has already fired.
                if (ElementStack.IsEmpty() || !rawName.Equals(ElementStack.Last()))
                {
                    throw new CodedException(201, "Unbalanced element tag: " + rawName);
                }
                ElementStack.SetCount(ElementStack.Size() - 1);
                // Each declaration of the closing element is reported as leaving scope before its
                // frame is popped below.
                ObjectList prefixes = (ObjectList)NamespaceStack.ItemAt(NamespaceStack.Size() - 1);
                if (prefixes != null)
                {
                    int i = 0;
                    while (i < prefixes.Size())
                    {
                        NamespaceDeclaration ns = (NamespaceDeclaration)prefixes.ItemAt(i);
                        OnNamespaceEnd(ns.GetValue());
                        i++;
                    }
                }
            }
            // Popped even without namespace handling, matching the push in _startDoc.
            _popElementNamespaces();
            st_data.Truncate(0);
        }

        //---------------------------------------
        //  Name: _doComment
        //  Purpose: process the <!-- --> tags
        //  Parameters:
        //    none
        //  Returns: none

        private void _doComment()
        {
            _flush(FLUSH_TEXT);

            // st_data holds the comment body without the dashes that opened and closed it.
            OnComment(st_data.ToText());
            st_data.Truncate(0);
        }

        //---------------------------------------
        //  Name: _doProcessingInstruction
        //  Purpose: process the <? ?> tags
        //  Parameters:
        //    none
        //  Returns: none

        private void _doProcessingInstruction()
        {
            _flush(FLUSH_TEXT);

            string s = st_data.ToText();
            // Text before the first space is the target and the rest is scanned for
            // pseudo-attributes; e.g. 'xml version="1.0" encoding="utf-8"' adds version and
            // encoding and sets the charset to utf-8.
            int reader = s.IndexOf(" ");
            if (reader > -1)
            {
                string val = s.Substring(reader + 1);
                MatchReplacer bp = AttributePattern.Match(val);
                if (bp.HasMatch())
                {
                    // peel off the pseudo attributes and detect the encoding
                    do
                    {
                        string an = bp.GetGroup(1);
                        string av = bp.GetGroup(3);
                        if (BufferUtil.EqualsIgnoreCase(an, "encoding"))
                        {
                            SetCharset(av);
                        }
                        // Pseudo-attributes go into the shared list so the listener can read them
                        // during OnProcessingInstruction; the list is cleared right after.
                        attributes.Add(new XmlAttribute(an, "", "", av));
                    } while (bp.MoveNext());
                }
            }

            OnProcessingInstruction(s);
            attributes.Clear();
            st_data.Truncate(0);
        }

        //---------------------------------------
        //  Name: _doDirective
        //  Purpose: process the <! > tags
        //  Parameters:
        //    none
        //  Returns: none

        private void _doDirective()
        {
            _flush(FLUSH_TEXT);

            OnDirective(st_data.ToText());
            st_data.Truncate(0);
        }

        //---------------------------------------
        //  Name: _doCDATA
        //  Purpose: process the <![ ]]> tags
        //  Parameters:
        //    none
        //  Returns: none

        private void _doCDATA()
        {
            // st_data holds the keyword between '<![' and the second '[', e.g. 'CDATA', and temp
            // the section body; both go to the listener through OnAttribute.
            OnAttribute(st_data.ToText().Trim(), temp.ToText());
            // Only a section whose keyword is exactly CDATA adds its body to the tree, unescaped
            // and untrimmed.
            if (build_tree && st_data.ToText().Equals("CDATA") && DomCurrent != null)
            {
                DomCurrent.ValueBuilder.AppendBuilder(temp);
            }
            st_data.Truncate(0);
            temp.Truncate(0);
        }

        //---------------------------------------
        //  Name: lookupElementNamespace
        //  Purpose: resolves the namespace of an element name
        //  Parameters:
        //    raw - raw element name
        //  Returns: the name with its namespace

        private NameFilter lookupElementNamespace(string raw)
        {
            // A cached name is reused, but its prefix is resolved again against the current scopes
            // since a prefix can map to another namespace elsewhere; a changed namespace registers
            // a new entry.
            NameFilter nsDef = _findDupNS(raw);
            if (nsDef != null)
            {
                string updatedUri = _lookupElementPrefix(nsDef.prefix);
                if (updatedUri != nsDef.namespaceUri)
                {
                    nsDef = RegisterName(raw, nsDef.prefix, nsDef.localName, updatedUri);
                }
            }
            else
            {
                // Splits at the first colon; e.g. 'p:item' gives prefix 'p' and local name 'item',
                // while 'item' has colon -1 and keeps the whole name with an empty prefix.
                int colon = raw.IndexOf(':');
                string localName = raw.Substring(colon + 1);
                string prefix_continue = "";

                if (colon > 0)
                {
                    prefix_continue = raw.Substring(0, colon);
                }
                // An unprefixed name looks up the empty prefix, which exists only where a default
                // namespace is declared; otherwise the unknown-prefix handling below applies.
                string uri = _lookupElementPrefix(prefix_continue);
                nsDef = RegisterName(raw, prefix_continue, localName, uri);
            }
            return nsDef;
        }

        //---------------------------------------
        //  Name: _lookupElementPrefix
        //  Purpose: gets the namespace corresponding to an element prefix
        //  Parameters:
        //    prefix - the prefix to look up
        //  Returns: namespace

        private string _lookupElementPrefix(string prefix)
        {
            NamespaceDeclaration nsdef = _findNamespace(prefix);
            if (nsdef == null)
            {
                CodedException exception = new CodedException(202, "Unknown element prefix (can't find namespace).");
                // With bit 2 of mode set, the error goes to RaiseError instead of being thrown and
                // the element gets an empty namespace.
                if (!IgnoresBadElementPrefixes())
                {
                    throw exception;
                }
                RaiseError(exception);
                return "";
            }
            return nsdef.GetValue();
        }

        //---------------------------------------
        //  Name: _lookupAttributeNamespace
        //  Purpose: gets the namespace corresponding to an attribute prefix
        //  Parameters:
        //    prefix - the prefix to look up
        //  Returns: namespace

        string _lookupAttributeNamespace(string prefix)
        {
            // Unprefixed attributes have no namespace and skip the lookup, unlike unprefixed
            // elements.
            if (prefix == null || prefix.Length == 0)
            {
                return "";
            }

            NamespaceDeclaration nsdef = _findNamespace(prefix);

            if (nsdef == null)
            {
                CodedException exception = new CodedException(203, "Unknown attribute prefix (can't find namespace).");
                if (!IgnoresBadAttributePrefixes())
                {
                    throw exception;
                }
                RaiseError(exception);
                return "";
            }
            return nsdef.GetValue();
        }

        private NameFilter _findDupNS(string str)
        {
            // Looks up by raw name only; RegisterName keeps this key pointing at the most recent
            // entry that has a namespace.
            return (NameFilter)RuntimeHelper.GetValue(elementNames, str);
        }

        //---------------------------------------
        //  Name: RegisterName
        //  Purpose: store the names for quick lookup
        //  Parameters:
        //    rawString - raw name
        //    namespace__ - prefix
        //    localName - local name
        //    uri - namespace URI
        //  Returns: the stored name

        internal NameFilter RegisterName(string rawString, string namespace__, string localName, string uri)
        {
            string key = rawString;

            // The key is the raw name, or raw name plus ':' plus namespace; e.g. 'p:x' in 'u' is
            // stored under 'p:x:u' and also under 'p:x'.
            if (uri != null && uri.Length > 0)
            {
                key = key + ":" + uri;
            }
            NameFilter result = (NameFilter)RuntimeHelper.GetValue(elementNames, key);
            // An existing entry is reused only when its namespace matches; otherwise a new one
            // replaces it.
            if (result == null || !string.Equals(result.namespaceUri, uri))
            {
                result = new NameFilter(namespace__, localName, uri, rawString);
                RuntimeHelper.SetValue(elementNames, key, result);
                if (uri != null && uri.Length > 0)
                {
                    RuntimeHelper.SetValue(elementNames, rawString, result);
                }
            }
            return result;
        }

        private void _popElementNamespaces()
        {
            // A pop with no frame is ignored, so an end tag with nothing open does not fail here.
            if (NamespaceStack.Size() > 0)
            {
                NamespaceStack.SetCount(NamespaceStack.Size() - 1);
            }
        }

        private void _pushElementNS()
        {
            NamespaceStack.Add(null);
        }

        private void _addNamespace(NamespaceDeclaration ns)
        {
            // Adds to the innermost frame, created on first use; _startDoc has already pushed the
            // frame of the tag whose xmlns attribute is being read.
            int prefixOffset = NamespaceStack.Size() - 1;
            ObjectList prefixes = (ObjectList)NamespaceStack.ItemAt(prefixOffset);
            if (prefixes == null)
            {
                prefixes = new ObjectList();
                NamespaceStack.SetAt(prefixes, prefixOffset);
            }
            prefixes.Add(ns);
        }

        //---------------------------------------
        //  Name: _findNamespace
        //  Purpose: finds the innermost namespace declared for a prefix
        //  Parameters:
        //    prefix - the prefix to look up
        //  Returns: namespace declaration or null

        private NamespaceDeclaration _findNamespace(string prefix)
        {
            // Null means the empty prefix. Frames are searched innermost first, so a nested
            // redeclaration hides an outer one; within a frame the first matching declaration
            // wins.
            prefix = prefix == null ? "" : prefix;
            int prefixOffset = NamespaceStack.Size() - 1;
            while (prefixOffset >= 0)
            {
                ObjectList prefixes = (ObjectList)NamespaceStack.ItemAt(prefixOffset);
                if (prefixes != null)
                {
                    int i = 0;
                    while (i < prefixes.Size())
                    {
                        NamespaceDeclaration ns = (NamespaceDeclaration)prefixes.ItemAt(i);
                        if (prefix.Equals(ns.GetPrefix()))
                        {
                            return ns;
                        }
                        i++;
                    }
                }
                prefixOffset--;
            }
            return null;
        }

        //---------------------------------------
        //  Name: _findAttrNamespace
        //  Purpose: resolves the namespace of an attribute name
        //  Parameters:
        //    rawString - attribute raw string
        //  Returns: the name with its namespace

        NameFilter _findAttrNamespace(string rawString)
        {
            NameFilter nsdef = _findDupNS(rawString);

            if (nsdef != null)
            {
                string updatedUri = _lookupAttributeNamespace(nsdef.prefix);
                if (updatedUri != nsdef.namespaceUri)
                {
                    nsdef = RegisterName(rawString, nsdef.prefix, nsdef.localName, updatedUri);
                }
            }
            else
            {
                string localName = rawString;
                string prefix_continue = "";
                string uri = "";
                int colon = rawString.IndexOf(':');

                if (colon > 0)
                {
                    prefix_continue = rawString.Substring(0, colon);
                    // The reserved 'xml' prefix maps to its standard namespace without any
                    // declaration.
                    if (prefix_continue.Equals("xml"))
                    {
                        uri = "http://www.w3.org/XML/1998/namespace";
                    }
                    localName = rawString.Substring(colon + 1);
                }
                if (uri.Length == 0)
                {
                    uri = _lookupAttributeNamespace(prefix_continue);
                }
                nsdef = RegisterName(rawString, prefix_continue, localName, uri);
            }
            return nsdef;
        }

        //---------------------------------------
        //  Name: ProcessChar
        //  Purpose: caches the character and passes it to the state machine
        //  Parameters:
        //    c - character being parsed from the source
        //  Returns: none

        protected internal virtual void ProcessChar(char c)
        {
            // Characters are cached before parsing, so offsets recorded during handleEvent index
            // into CacheBuffer.
            if (CacheBuffer != null)
            {
                CacheBuffer.AppendChar(c);
            }
            if (capture != null)
            {
                capture.AppendChar(c);
            }
            docOffset++;
            handleEvent(c);
        }

        //---------------------------------------
        //  Name: _handleText
        //  Purpose: handles a character of element content
        //  Parameters:
        //    c - character being parsed
        //  Returns: none

        private void _handleText(char c)
        {
            switch (c)
            {
                // The '&' itself is not buffered; the reference name is gathered in TEXT_ENTITY.
                case '&':
                    entity_buffer.Truncate(0);
                    state = TEXT_ENTITY;
                    break;

                case '<':
                    // Text before a tag is split from its trailing whitespace before the tag is
                    // read.
                    _flush(FLUSH_BEFORE_TAG);
                    st_data.Truncate(0);
                    state = AFTER_LT;
                    break;

                // The newline is buffered first, so it counts as trailing whitespace and stays in
                // temp after the line flush.
                case '\n':
                    _receive(c);
                    if (flushLines)
                    {
                        _flush(FLUSH_LINE);
                    }
                    break;

                default:
                    _receive(c);
                    break;
            }
        }

        //---------------------------------------
        //  Name: _handleTagName
        //  Purpose: handles a character of a tag name
        //  Parameters:
        //    c - character being parsed
        //  Returns: false if the character was passed on to the parser again

        private bool _handleTagName(char c)
        {
            // Name characters extend the tag name; the first other character decides what kind of
            // markup this is.
            if (IsNameChar(c))
            {
                st_data.AppendChar(c); // continue to collect the tag data
                return true;
            }
            // '<!' starts a comment, CDATA section or directive and '<?' an instruction; pending
            // text is flushed so it precedes those events.
            if (c == '!')
            {
                st_data.Truncate(0);
                _flush(FLUSH_TEXT);
                state = DECLARATION;
                return true;
            }
            if (c == '?')
            {
                st_data.Truncate(0);
                _flush(FLUSH_TEXT);
                state = PROCESSING_INSTRUCTION;
                return true;
            }
            // '/' means an end tag only directly after '<'; after a name it ends the name and
            // leads to IN_TAG, where a later '>' closes an empty element.
            if (c == '/' && last_char == '<')
            {
                state = END_TAG_NAME;
                return true;
            }
            // In script mode the '<' and the name go back into the text and the current character
            // is handled again as text; returning false stops the caller from updating last_char a
            // second time.
            if (isScript)
            {
                // inside a script only end tags are markup
                _receive('<');
                _receive(st_data.ToText());
                state = TEXT;
                handleEvent(c);
                return false;
            }
            _startDoc();
            if (c == '>')
            {
                _endStartTag();
            }
            else
            {
                state = IN_TAG;
            }
            return true;
        }

        //---------------------------------------
        //  Name: handleEvent
        //  Purpose: the parser's state machine
        //  Parameters:
        //    c - character being parsed from the source
        //  Returns: none

        private void handleEvent(char c)
        {
            switch (state)
            {
                // Whitespace right after a tag is held; the first other character flushes it as a
                // whitespace node, except that with preserveWhitespace it stays part of following
                // text unless a '<' comes next.
                case AFTER_TAG:
                    if (IsWhitespace(c))
                    {
                        _receive(c);
                        break;
                    }
                    if (c == '<' || !preserveWhitespace)
                    {
                        _flush(FLUSH_WHITESPACE);
                    }
                    state = TEXT;
                    _handleText(c);
                    break;

                case TEXT:
                    _handleText(c);
                    break;

                case TEXT_ENTITY:
                    // Name characters and '#' extend the reference; any other character ends it,
                    // e.g. both '&amp;' and '&amp ' end the name 'amp'.
                    if (IsNameChar(c) || c == '#')
                    {
                        entity_buffer.AppendChar(c);
                        break;
                    }
                    if (!IsCapturing())
                    {
                        _transform(c);
                        _receive(delim.ToText());
                        // A decoded whitespace character such as '&#32;' is sent at once, so later
                        // flushes do not treat it as trailing whitespace.
                        if (delim.GetLength() > 0 && IsWhitespace(delim.GetChar(delim.GetLength() - 1)))
                        {
                            _flush(FLUSH_TEXT);
                        }
                    }
                    else
                    {
                        _receive(entity_buffer.ToText());
                        _receive(c);
                        entity_buffer.Truncate(0);
                    }
                    state = TEXT;
                    // A ';' belongs to the reference and is consumed; any other terminator is
                    // handled again as text, and the return stops this pass from updating
                    // last_char after the nested call already did.
                    if (c != ';')
                    {
                        handleEvent(c);
                        return;
                    }
                    break;

                case UNQUOTED_ENTITY:
                    if (IsNameChar(c) || c == '#')
                    {
                        entity_buffer.AppendChar(c);
                        break;
                    }
                    // Same scheme inside attribute values: the replacement goes into st_data and a
                    // terminator other than ';' is handled again in the value state.
                    _transform(c);
                    st_data.AppendString(delim.ToText());
                    state = UNQUOTED_VALUE;
                    if (c != ';')
                    {
                        handleEvent(c);
                        return;
                    }
                    break;

                case SINGLE_QUOTED_ENTITY:
                    if (IsNameChar(c) || c == '#')
                    {
                        entity_buffer.AppendChar(c);
                        break;
                    }
                    // While capturing, a reference in a single-quoted value is kept raw, '&' and
                    // terminator included.
                    if (!IsCapturing())
                    {
                        _transform(c);
                        st_data.AppendString(delim.ToText());
                    }
                    else
                    {
                        st_data.AppendString("&");
                        st_data.AppendString(entity_buffer.ToText());
                        st_data.AppendChar(c);
                        entity_buffer.Truncate(0);
                    }
                    state = SINGLE_QUOTED_VALUE;
                    if (c != ';')
                    {
                        handleEvent(c);
                        return;
                    }
                    break;

                case DOUBLE_QUOTED_ENTITY:
                    if (IsNameChar(c) || c == '#')
                    {
                        entity_buffer.AppendChar(c);
                        break;
                    }
                    _transform(c);
                    st_data.AppendString(delim.ToText());
                    state = DOUBLE_QUOTED_VALUE;
                    if (c != ';')
                    {
                        handleEvent(c);
                        return;
                    }
                    break;

                case PROCESSING_INSTRUCTION:
                    // '?>' ends the instruction; the '?' was already appended and is removed, e.g.
                    // '<?xml v?>' yields 'xml v'.
                    if (c == '>' && last_char == '?')
                    {
                        if (st_data.GetLength() > 0)
                        {
                            st_data.Truncate(st_data.GetLength() - 1);
                        }
                        _doProcessingInstruction();
                        state = AFTER_TAG;
                    }
                    else
                    {
                        st_data.AppendChar(c);
                    }
                    break;

                case COMMENT_START:
                    // One stored '-' follows '<!'; a second dash opens the comment and drops it,
                    // anything else makes a directive that keeps it, e.g. '<!-x>' gives '-x'.
                    if (c == '-')
                    {
                        st_data.Truncate(0);
                        state = COMMENT;
                    }
                    else
                    {
                        state = DIRECTIVE;
                        st_data.AppendChar(c);
                    }
                    break;

                case COMMENT:
                    // A dash may start the closing '--', so it is held as state rather than
                    // stored.
                    if (c == '-')
                    {
                        state = COMMENT_DASH;
                    }
                    else
                    {
                        st_data.AppendChar(c);
                    }
                    break;

                case COMMENT_DASH:
                    // A single dash is put back with the following character, e.g. 'a-b' stays
                    // 'a-b'; two dashes end the body, and without capturing the comment event
                    // fires right away.
                    if (c == '-')
                    {
                        if (!IsCapturing())
                        {
                            _doComment();
                        }
                        state = COMMENT_END;
                    }
                    else
                    {
                        st_data.AppendChar(last_char);
                        st_data.AppendChar(c);
                        state = COMMENT;
                    }
                    break;

                case COMMENT_END:
                    // Only '>' may follow '--'; with html_comments whitespace is skipped and
                    // another '-' returns to COMMENT_START, otherwise error 204 is thrown.
                    if (html_comments)
                    {
                        if (c == '-')
                        {
                            state = COMMENT_START;
                            break;
                        }
                        if (char.IsWhiteSpace(c))
                        {
                            break;
                        }
                    }
                    if (c != '>')
                    {
                        throw new CodedException(204, "Invalid XML: extra characters in comment declaration.");
                    }
                    if (IsCapturing())
                    {
                        _doComment();
                    }
                    state = AFTER_TAG;
                    break;

                case CDATA_START:
                    // Characters up to the next '[' form the keyword; ']>' closes a bracketed
                    // declaration without a body, e.g. '<![X]>' gives keyword 'X' and empty
                    // content.
                    if (c == '[')
                    {
                        state = CDATA;
                    }
                    else if (c == '>' && last_char == ']')
                    {
                        st_data.Truncate(st_data.GetLength() - 1);
                        _doCDATA();
                        state = TEXT;
                    }
                    else
                    {
                        st_data.AppendChar(c);
                    }
                    break;

                case CDATA:
                    // Both ']' of ']]>' were already appended and are cut off, e.g. 'x]]>' leaves
                    // 'x'; pending text was flushed when '<!' was read, so temp holds only the
                    // body.
                    if ((c == '>') && (last_char == ']') && (two_chars_back == ']'))
                    {
                        temp.Truncate(temp.GetLength() - 2);
                        _doCDATA();
                        state = TEXT;
                    }
                    else
                    {
                        temp.AppendChar(c);
                    }
                    break;

                case DECLARATION:
                    // '<![' leads to a CDATA section, '<!-' to a comment, '<!>' is skipped without
                    // an event, and anything else starts a directive.
                    if (c == '[')
                    {
                        state = CDATA_START;
                    }
                    else if (c == '-')
                    {
                        st_data.AppendChar(c);
                        state = COMMENT_START;
                    }
                    else if (c == '>')
                    {
                        state = AFTER_TAG;
                    }
                    else
                    {
                        state = DIRECTIVE;
                        st_data.AppendChar(c);
                    }
                    break;

                case DIRECTIVE:
                    // '>' ends the directive only outside brackets and quotes, so '<!DOCTYPE a
                    // [<!ENTITY e 'v'>]>' is read as one directive.
                    if (c == '>')
                    {
                        state = AFTER_TAG;
                        _doDirective();
                        break;
                    }
                    if (c == '[')
                    {
                        state = DIRECTIVE_BRACKET;
                    }
                    else if (c == '"')
                    {
                        state = DIRECTIVE_DOUBLE_QUOTE;
                    }
                    else if (c == '\'')
                    {
                        state = DIRECTIVE_SINGLE_QUOTE;
                    }
                    st_data.AppendChar(c);
                    break;

                case DIRECTIVE_BRACKET:
                    if (c == ']')
                    {
                        state = DIRECTIVE;
                    }
                    st_data.AppendChar(c);
                    break;

                case DIRECTIVE_SINGLE_QUOTE:
                    if (c == '\'')
                    {
                        state = DIRECTIVE;
                    }
                    st_data.AppendChar(c);
                    break;

                case DIRECTIVE_DOUBLE_QUOTE:
                    if (c == '"')
                    {
                        state = DIRECTIVE;
                    }
                    st_data.AppendChar(c);
                    break;

                case AFTER_LT:
                    // Every character after '<' sets startOffset back to the '<'; one that cannot
                    // start a name and is not '/', '?' or '!' means the '<' was text, e.g. 'a <
                    // b'.
                    startOffset = docOffset - 2;
                    if (!IsNameStartChar(c) && c != '/' && c != '?' && c != '!')
                    {
                        _receive('<'); // the '<' did not open a tag
                        state = TEXT;
                        handleEvent(c);
                        return;
                    }
                    state = TAG_NAME;
                    if (!_handleTagName(c))
                    {
                        return;
                    }
                    break;

                case TAG_NAME:
                    if (!_handleTagName(c))
                    {
                        return;
                    }
                    break;

                case IN_TAG:
                    // Whitespace and '/' between attributes are skipped; any other character
                    // begins an attribute name.
                    if (IsWhitespace(c) || c == '/')
                    {
                        break;
                    }
                    if (c == '>')
                    {
                        _endStartTag();
                        break;
                    }
                    st_data.AppendChar(c);
                    state = ATTR_NAME;
                    break;

                case ATTR_NAME:
                    // An attribute name ends at whitespace, '=', '/' or '>'; without '=' the
                    // attribute is stored at once with an empty value, e.g. '<input checked>'.
                    if (IsWhitespace(c) || c == '>' || c == '=' || c == '/')
                    {
                        _attributeName();
                        if (IsWhitespace(c))
                        {
                            state = AFTER_ATTR_NAME;
                            break;
                        }
                        if (c != '=')
                        {
                            _attributeValue();
                        }
                        if (c == '>')
                        {
                            _endStartTag();
                            break;
                        }
                        state = c == '=' ? BEFORE_VALUE : IN_TAG;
                    }
                    else
                    {
                        st_data.AppendChar(c); // collect the attribute name
                    }
                    break;

                case AFTER_ATTR_NAME:
                    // After whitespace, anything but '=' means the previous attribute had no
                    // value, and a name character starts the next one.
                    if (IsWhitespace(c))
                    {
                        break;
                    }
                    switch (c)
                    {
                        case '>':
                            _attributeValue();
                            _endStartTag();
                            break;

                        case '=':
                            state = BEFORE_VALUE;
                            break;

                        case '/':
                            _attributeValue();
                            state = IN_TAG;
                            break;

                        default:
                            _attributeValue();
                            st_data.AppendChar(c);
                            state = ATTR_NAME;
                            break;
                    }
                    break;

                case BEFORE_VALUE:
                    // '=' followed directly by '>' is an error with namespace handling on, and
                    // otherwise gives an empty value.
                    if (IsWhitespace(c))
                    {
                        break;
                    }
                    switch (c)
                    {
                        case '>':
                            if (do_namespaces)
                            {
                                throw new CodedException(204, "Invalid XML markup.");
                            }
                            _attributeValue();
                            _endStartTag();
                            break;

                        case '\'':
                            state = SINGLE_QUOTED_VALUE;
                            break;

                        case '"':
                            state = DOUBLE_QUOTED_VALUE;
                            break;

                        case '&':
                            entity_buffer.Truncate(0);
                            state = UNQUOTED_ENTITY;
                            break;

                        default:
                            st_data.AppendChar(c);
                            state = UNQUOTED_VALUE;
                            break;
                    }
                    break;

                case UNQUOTED_VALUE:
                    // A bare value ends at whitespace or '>'; in '<a b=c/>' the '/' before '>' is
                    // removed, so the value is 'c' and the element is empty.
                    if (c == '&')
                    {
                        entity_buffer.Truncate(0);
                        state = UNQUOTED_ENTITY;
                    }
                    else if (IsWhitespace(c) || c == '>')
                    {
                        if (c == '>' && last_char == '/')
                        {
                            st_data.Truncate(st_data.GetLength() - 1);
                        }
                        _attributeValue();
                        if (c == '>')
                        {
                            _endStartTag();
                            break;
                        }
                        state = IN_TAG;
                    }
                    else
                    {
                        st_data.AppendChar(c);
                    }
                    break;

                case SINGLE_QUOTED_VALUE:
                    // A quoted value ends only at its matching quote, so it may contain
                    // whitespace, '>' and the other quote character.
                    switch (c)
                    {
                        case '&':
                            entity_buffer.Truncate(0);
                            state = SINGLE_QUOTED_ENTITY;
                            break;

                        case '\'':
                            _attributeValue(); // this signifies the end of the value
                            state = IN_TAG;
                            break;

                        default:
                            st_data.AppendChar(c);
                            break;
                    }
                    break;

                case DOUBLE_QUOTED_VALUE:
                    // Same as the single-quoted case, except that references are decoded even
                    // while capturing.
                    switch (c)
                    {
                        case '&':
                            entity_buffer.Truncate(0);
                            state = DOUBLE_QUOTED_ENTITY;
                            break;

                        case '"':
                            _attributeValue(); // this signifies the end of the value
                            state = IN_TAG;
                            break;

                        default:
                            st_data.AppendChar(c);
                            break;
                    }
                    break;

                case END_TAG_NAME:
                    // '</' followed by a character that cannot start a name is text, e.g. '</ ';
                    // otherwise name characters are gathered and the first other character goes to
                    // END_TAG_END.
                    if (last_char == '/' && !IsNameStartChar(c))
                    {
                        _receive("</");
                        state = TEXT;
                        handleEvent(c);
                    }
                    else if (IsNameChar(c))
                    {
                        st_data.AppendChar(c);
                    }
                    else
                    {
                        state = END_TAG_END;
                        handleEvent(c);
                    }
                    break;

                case END_TAG_END:
                    // Whitespace before '>' is skipped; the first other character fires the end
                    // tag, and if it is not '>' the rest up to '>' is handled in AFTER_END_TAG.
                    if (!IsWhitespace(c))
                    {
                        _doEndStag(OpenTag);
                        state = c != '>' ? AFTER_END_TAG : AFTER_TAG;
                    }
                    break;

                case AFTER_END_TAG:
                    // Extra content in an end tag is an error with namespace handling on;
                    // otherwise characters are dropped until '>'.
                    if (do_namespaces)
                    {
                        throw new CodedException(204, "Invalid XML markup.");
                    }
                    if (c == '>')
                    {
                        state = TEXT;
                    }
                    break;
            }

            // Updated after the switch so each state compares against the previous character, not
            // the current one.
            two_chars_back = last_char;
            last_char = c;

            // With checkPendingException on, ThrowPendingError is called after each character
            // handled.
            if (checkPendingException)
            {
                ThrowPendingError();
            }
        }

        //---------------------------------------
        //  event dispatch to the listener
        //---------------------------------------

        public virtual void OnText(string data)
        {
            // Text is encoded with the current charset, which an encoding pseudo-attribute in an
            // instruction can change, before going to the listener's OnData.
            if (fReq != null)
            {
                fReq.OnData(BufferUtil.GetEncodedBytes(data, GetCharset()));
            }
        }

        public virtual void OnNamespace(string prefix, string uri)
        {
            // Passes the declared prefix and namespace to the listener's OnError callback.
            if (fReq != null)
            {
                fReq.OnError(prefix, uri);
            }
        }

        public virtual void OnNamespaceEnd(string value)
        {
            if (fReq != null)
            {
                fReq.OnRedirect(value);
            }
        }

        public virtual void OnTextNode(string data)
        {
            if (fReq != null)
            {
                fReq.OnStart(data);
            }
        }

        public virtual void OnEntity(string name, TextBuffer2 value)
        {
            if (fReq != null)
            {
                // The value travels in a one-element array so the listener can replace it; the
                // buffer is then refilled from the array, and _transform's callers read that as
                // the replacement.
                string[] valueRef = new string[1];
                valueRef[0] = value.ToText();
                fReq.OnCookies(name, valueRef);
                value.Truncate(0);
                value.AppendString(valueRef[0]);
            }
        }

        public virtual void OnStartElement(string name, string localName, string rawString, bool empty)
        {
            if (fReq != null)
            {
                fReq.OnResponse(name, localName, rawString, empty);
            }
        }

        public virtual void OnEndElement(string name, string localName, string rawString, bool empty)
        {
            if (fReq != null)
            {
                fReq.OnRequest(name, localName, rawString, empty);
            }
        }

        public virtual void OnProcessingInstruction(string data)
        {
            if (fReq != null)
            {
                fReq.OnStatus(data);
            }
        }

        public virtual void OnComment(string data)
        {
            if (fReq != null)
            {
                fReq.OnHeader(data);
            }
        }

        public virtual void OnAttribute(string name, string data)
        {
            if (fReq != null)
            {
                fReq.OnPair(name, data);
            }
        }

        public virtual void OnDirective(string data)
        {
            if (fReq != null)
            {
                fReq.OnEnd(data);
            }
        }

        public override void FireError(int errorCode, string errorString)
        {
            if (fReq != null)
            {
                fReq.FireError(errorCode, errorString);
            }
        }
    }
}
