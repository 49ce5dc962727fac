/*
 * Models one MIME body part and adds small helpers: a stream that puts a fixed header before
 * compressed output and a checksum footer after it, a list that stores its values as strings, and
 * a tokenizer that splits text on separator characters. MimePart holds the content type,
 * disposition, transfer encoding and content in separate fields. It parses these from header lists
 * and builds header fields back from them on demand. Content is held as text or bytes, or loaded
 * on first read from a parent MimeMessage, after which the part drops that message. Setting bytes
 * or text clears the other and, when no type and no encoding is set, infers them from the data or
 * from a file extension.
 */
using System;
using System.Collections;
using System.Text;

namespace PaymentGateway {
	/// <summary>
	/// Wraps StreamBuffer output so that the written data is also fed to a running checksum, which
	/// is emitted as the footer.
	/// </summary>
	internal sealed class ZlibStream : CompressionStreamBase {
		public ZlibStream(StreamBuffer tl) :
		base(tl){
		}
		
		/// <summary>
		/// The base write goes first, and the same range of uncompressed input then updates the
		/// checksum, so the footer covers exactly the bytes the caller passed in.
		/// </summary>
		public override void Write (byte[] b, int i, int j) {
			base.Write(b, i, j);
			_adler.Update(b, i, j);
		}
		
		/// <summary>
		/// Emits the two fixed bytes held in zlibHeader as the stream header.
		/// </summary>
		protected internal override void WriteHeader () {
			output.WriteRange(zlibHeader, 0, 2);
		}
		
		/// <summary>
		/// Writes every checksum byte that _adler returns, using that array's own length rather
		/// than a fixed count.
		/// </summary>
		protected internal override void WriteFooter () {
			byte[] i = _adler.GetChecksumBytes();
			output.WriteRange(i, 0, i.Length);
		}
		
		private static byte[] zlibHeader = new byte[] { 120, 156};

        /// <summary>
        /// Accumulates the checksum over all bytes given to Write and supplies the footer bytes.
        /// </summary>
        private Deflater _adler = new Deflater();
	}
}

namespace PaymentGateway {
	internal sealed partial class ValueList {
		/// <summary>
		/// Any index outside 0..count-1, and any null item, yields an empty string instead of
		/// throwing, and GetInt and GetLength depend on that.
		/// </summary>
		public string GetItemText(int a) {
			if (a < 0 || a >= _holder.Size()) {
				return "";
			}
			if (_holder.ItemAt(a) == null) {
				return "";
			}
			return _holder.ItemAt(a).ToString();
		}
		
		/// <summary>
		/// Numbers are kept as their decimal text, so AddInt(12) stores "12" and GetInt later
		/// parses it back.
		/// </summary>
		public int AddInt(int i) {
			_holder.AddItem("" + i);
			return 0;
		}
		
		public int AddString(string i) {
			_holder.AddItem(i);
			return 0;
		}
		
		/// <summary>
		/// Concatenates onto the text of the final item in place, so with items "ab" and "c",
		/// AppendToLast("d") leaves "ab" and "cd".
		/// </summary>
		public int AppendToLast(string i) {
			int i2 = (_holder.Size() - 1);
			string i3 = ((string)_holder.ItemAt(i2)) + i;
			_holder.SetAt(i3, i2);
			return 0;
		}
		
		public int RemoveAt(int i) {
			_holder.SetCount(i);
			return 0;
		}

		public int SetItem(int i, string i2) {
			_holder.SetAt(i2, i);
			return 0;
		}
		
		public int SetIntItem(int i, int i2) {
			_holder.SetAt("" + i2, i);
			return 0;
		}
		
		public int GetCount() {
			return _holder.Size();
        }

        public void Clear()
        {
            // Empties the list by setting its count to zero.
            _holder.SetCount(0);
        }
		
		/// <summary>
		/// Any parse failure, including an empty string from an out-of-range index, returns 0, so a
		/// 0 result cannot tell a stored "0" from a missing or non-numeric item. With items "12"
		/// and "x", GetInt(0) is 12 and GetInt(1) is 0.
		/// </summary>
		public int GetInt(int i) {
			int i2 = 0;
			try {
				i2 = int.Parse(GetItemText(i));
			} catch (Exception ) {
				return 0;
			}
			return i2;
		}
		
		/// <summary>The length of the item's text.</summary>
		public int GetLength(int i) {
			return GetItemText(i).Length;
		}
		
		public int IndexOfItem(string i) {
			return _holder.IndexOf(i);
		}
		
		/// <summary>
		/// Produces a bracketed, comma-joined form such as "[a,b]", and "[]" for an empty list.
		/// </summary>
		public override string ToString() {
			StringBuilder sb = new StringBuilder("[");
			int i;
			if (_holder.Size() > 0) {
				sb.Append(_holder.ItemAt(0).ToString());
				for( i = 1; i < _holder.Size(); i++) {
					sb.Append(",");
					sb.Append(_holder.ItemAt(i).ToString());
				}
			}
			sb.Append("]");
			return sb.ToString();
		}
		
        private ObjectList _holder = new ObjectList();
	}
}

namespace PaymentGateway {
	/// <summary>
	/// Splits a string into tokens separated by runs of any character in the separator set, working
	/// as a ForwardEnumerator through HasNext and Next.
	/// </summary>
	internal sealed class StringTokenizer : ForwardEnumerator {
		/// <summary>
		/// Restores the defaults: empty source, whitespace separators and no cached token start.
		/// </summary>
		public void Reset() {
			_val = "";
			_pos = 0;
			_throughSep = -1;
			_haveThroughSep = false;
			_length = 0;
			_separators = " \t\n\r\f";
			_caseSensitive = false;
			_useSep = true;
		}

		/// <summary>
		/// Must be called before tokens are read, because it sets the source, the separator set and
		/// the cached highest separator character.
		/// </summary>
		public void SetSource(string str, string separators) {
			_pos = 0;
			_throughSep = -1;
			_haveThroughSep = false;

			_val = str;
			_length = _val.Length;
			_separators = separators;
			_caseSensitive = false;
			FindLargestSepChar();
		}
		
		public string NextToken() {
			return ReadToken();
		}
		
		internal StringTokenizer() {
			Reset();
		}

		/// <summary>
		/// Stores the highest character code in the separator set. Any character above it cannot be
		/// a separator, so the scans can skip the IndexOf lookup. With null separators this is 0,
		/// which makes every character above code 0 part of a token.
		/// </summary>
		private void FindLargestSepChar() {
			if (_separators == null) {
				_sepChar = (char)0;
				return;
			}
			char c = (char)0;
			for( int i = 0; i < _separators.Length; i++) {
				char c2 = _separators[i];
				if (c < c2) {
					c = c2;
				}
			}
			_sepChar = c;
		}
		
		/// <summary>
		/// Returns the first position at or after pos that is not a separator. A null separator set
		/// is replaced by an empty string so that the IndexOf calls here and in Find do not fail.
		/// </summary>
		private int FindThroughSep(int pos) {
			if (_separators == null) {
				_separators = "";
			}
			if (!_useSep) {
				return pos;
			}
			int i = pos;
			for( ; !_caseSensitive && i < _length; i++) {
				char c = _val[i];
				if ((c > _sepChar) || (_separators.IndexOf(c) < 0)) {
					break;
				}
			}
			return i;
		}
		
		/// <summary>
		/// Scans forward from pos to the next separator character or to the end of the source, and
		/// returns that position as the token's end.
		/// </summary>
		private int Find(int pos) {
			int i = pos;
			for( ; i < _length; i++) {
				char c = _val[i];
				if ((c <= _sepChar) && !(_separators.IndexOf(c) < 0)) {
					break;
				}
			}
			if (!(_caseSensitive) || (pos != i)) {
				return i;
			}
			char c2 = _val[i];
			if (!((c2 > _sepChar) || (_separators.IndexOf(c2) < 0))) {
				i++;
			}
			return i;
		}
		
		/// <summary>
		/// Caches the skipped-to position in _throughSep, so that a following ReadToken starts from
		/// it without scanning the separators again.
		/// </summary>
		public bool HasMoreTokens() {
			_throughSep = FindThroughSep(_pos);
			return ((_throughSep < _length));
		}
		
		/// <summary>
		/// Uses the position cached by HasMoreTokens when there is one, otherwise skips separators
		/// itself. Clearing the cache afterwards makes the next call scan again. For "ab  cd" with
		/// separator " ", the first call returns "ab" and leaves _pos at 2, and the next call skips
		/// to 4 and returns "cd". Past the end it returns "".
		/// </summary>
		public string ReadToken() {
			_pos = ((_throughSep >= 0) && !_haveThroughSep) ? (_throughSep) : FindThroughSep(_pos);
			_haveThroughSep = false;
			_throughSep = -1;
			if (_pos >= _length) {
				return "";
			}
			int pos_ = _pos;
			_pos = Find(_pos);
			if (!(_useSep)) {
				_pos++;
				return (BufferUtil.Substring(_val, pos_, _pos - 1));
			}
			return (BufferUtil.Substring(_val, pos_, _pos));
		}
		
		public override bool HasNext() {
			return (HasMoreTokens());
		}
		
		public override object Next() {
			return ReadToken();
		}
		
		/// <summary>
		/// Current read position within _val.
		/// </summary>
		private int _pos;
		/// <summary>
		/// Start of the next token as found by HasMoreTokens, or -1 when nothing is cached.
		/// </summary>
		private int _throughSep;
		private int _length;
		private char _sepChar;
		private string _val;
		private string _separators;
		private bool _haveThroughSep;
		private bool _caseSensitive;
		private bool _useSep = true;
	}
}

namespace PaymentGateway {
	/// <summary>
	/// Holds one MIME part's headers and content, and rebuilds Content-Id, Content-Disposition,
	/// Content-Type and Content-Transfer-Encoding from its fields when no header list is present.
	/// </summary>
	internal class MimePart : DataRecord {
		/// <summary>
		/// Indexed by encodingIndex: 0 is 7bit, 1 quoted-printable, 2 base64, 3 8bit, 4 binary.
		/// </summary>
		private static string[] encodingStrings = new string[] { "7bit", "quoted-printable", "base64", "8bit", "binary"};
		/// <summary>
		/// Characters that SanitizeFileName replaces with an underscore, along with all control
		/// characters.
		/// </summary>
		private static char[] _filterChars = new char[] { 
			'\\', '/', '"', ':', '?', '*', '<', '>', '|'};
		/// <summary>
		/// Maps a lower-case file extension to a pair of content type and transfer encoding name,
		/// which ApplyFileName uses when no content type is set.
		/// </summary>
		private static Hashtable m_hashExtensions = new Hashtable();

		static MimePart() {
			RuntimeHelper.SetValue(m_hashExtensions, "avi", new string[] { "video/avi", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "bmp", new string[] { "image/bmp", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "com", new string[] { "application/octet-stream", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "css", new string[] { "text/css", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "doc", new string[] { "application/msword", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "exe", new string[] { "application/octet-stream", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "gif", new string[] { "image/gif", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "htm", new string[] { "text/html", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "html", new string[] { "text/html", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "jpg", new string[] { "image/jpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "jpeg", new string[] { "image/jpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mid", new string[] { "audio/midi", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "midi", new string[] { "audio/midi", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mjpg", new string[] { "video/x-motion-jpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mov", new string[] { "video/quicktime", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mp2", new string[] { "audio/mpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mp3", new string[] { "audio/mpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mpeg", new string[] { "video/mpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "mpg", new string[] { "video/mpeg", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "pdf", new string[] { "application/pdf", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "png", new string[] { "image/png", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "ppt", new string[] { "application/mspowerpoint", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "sgm", new string[] { "text/sgml", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "sgml", new string[] { "text/sgml", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "swf", new string[] { "application/x-shockwave-flash", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "tar", new string[] { "application/x-tar", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "tif", new string[] { "image/tiff", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "tiff", new string[] { "image/tiff", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "txt", new string[] { "text/plain", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "wav", new string[] { "audio/wav", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "wma", new string[] { "audio/x-ms-wma", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "wmv", new string[] { "video/x-ms-wmv", encodingStrings[2]});
			RuntimeHelper.SetValue(m_hashExtensions, "xml", new string[] { "text/xml", encodingStrings[1]});
			RuntimeHelper.SetValue(m_hashExtensions, "zip", new string[] { "application/x-compressed", encodingStrings[2]});
		}

		public MimePart() :
		this(true,null) {
		}

        /// <summary>
        /// Header fields as loaded or as last built, which GetHeaders returns unchanged whenever it
        /// is non-empty.
        /// </summary>
        protected internal ObjectList headers = new ObjectList();

        protected internal ObjectList extraHeaders = new ObjectList();

        protected internal string contentType = "";

        protected internal string contentTypeParams = "";

        protected internal string contentId = "";

        protected internal string dispositionType = "";

        protected internal string dispositionParams = "";

        protected internal string transferEncodingValue = "";

        protected internal string fileName = "";

        protected internal string dispositionName = "";

        protected internal string textContent = "";

        protected internal string boundary = "";

        protected internal string charset = "";

        protected internal StreamBuffer dataSource = null;

        protected internal StreamBuffer backupSource = null;

		public byte[] contentBytes = ChannelState.EmptyBytes;

		/// <summary>
		/// -1 means the transfer encoding is not one of encodingStrings, or not yet set.
		/// </summary>
		public int encodingIndex = -1;

		/// <summary>
		/// False while the body still has to be pulled from the parent message on first access.
		/// </summary>
		protected internal bool contentLoaded = true;
		private MimeMessage parent = null;
		/// <summary>
		/// Position and size of the body within the parent's data, -1 until known. LoadContent
		/// resets them to 0 and the loaded byte length.
		/// </summary>
		public long sourceOffset = -1L;
		public long byteCount = -1L;
		private bool useBoundary = false;

		/// <summary>
		/// Passing false with a message defers loading the body until GetContent or GetTextContent.
		/// The boundary flag and charset are copied from the message at construction.
		/// </summary>
		public MimePart(bool flag, MimeMessage message) {
			contentLoaded = flag;
			parent = message;
			if (message != null) {
				SetUseBoundary(message.AutoJapaneseCharset());
				charset = message.GetCharset();
			}
		}

		public bool GetUseBoundary() {
			return useBoundary;
		}
		
		public void SetUseBoundary(bool b) {
			useBoundary = b;
		}
		
		public string GetBoundary() {
			return boundary;
		}
		
		public void SetBoundary(string s) {
			boundary = ((s != null) ? s : "");
		}

		/// <summary>
		/// Parses a Content-Disposition value: the part before the first ';' becomes the
		/// disposition type and the rest goes to ParseDispositionParams. A value that starts with
		/// ';' is kept whole as the type.
		/// </summary>
		public void ParseContentType(string s) {
			int i = s.IndexOf(";");
			if (i > 0) {
				dispositionType = BufferUtil.Substring(s, 0, i);
				ParseDispositionParams(BufferUtil.SubstringFrom(s, i + 1));
			} else {
				dispositionType = s;
			}
		}

		public string GetDispositionType() {
			return dispositionType;
		}

		/// <summary>
		/// filename and name parameters are moved into their own fields and the rest are joined
		/// with "; ". fileName and dispositionName keep their earlier values when the parameter is
		/// absent.
		/// </summary>
		public void ParseDispositionParams(string s) {
			dispositionParams = "";
			ObjectList vector = CookiePair.ParseList(s);
			for( int i = 0; i < vector.Size(); i++) {
				CookiePair parameter = (CookiePair)vector.ItemAt(i);
				if (parameter.IsNamed("filename")) {
					fileName = HeaderParser.UnfoldLines(parameter.GetValue());
					fileName = FilterFileName(fileName);
				} else if (parameter.IsNamed("name")) {
					dispositionName = HeaderParser.UnfoldLines(parameter.GetValue());
				} else {
					if (dispositionParams.Length > 0) {
						dispositionParams += "; ";
					}
					dispositionParams += parameter.ToString();
				}
			}
		}

		/// <summary>
		/// Sanitizes only when a parent message exists and asks for it, so once LoadContent has
		/// dropped the parent, names pass through unchanged.
		/// </summary>
		private string FilterFileName(string s) {
			if (parent == null || !parent.SanitizeFilename()) {
				return s;
			}
			return SanitizeFileName(s);
		}

		/// <summary>
		/// Replaces each control character (code 31 or lower) and each character in _filterChars
		/// with '_', keeping the length: "a/b:c.txt" becomes "a_b_c.txt".
		/// </summary>
		public static string SanitizeFileName(string s) {
			TextBuffer2 tf = new TextBuffer2(s);
			for( int i = 0; i < tf.GetLength(); i++) {
				char c = tf.GetChar(i);
				bool replace = false;
				if (c <= 31) {
					replace = true;
				}
				if (!replace) {
					for( int j = 0; j < _filterChars.Length; j++) {
						if (_filterChars[j] == c) {
							replace = true;
							break;
						}
					}
				}
				if (replace) {
					tf.SetChar(i, '_');
				}
			}
			return tf.ToText();
		}

		public string GetDisposition() {
			return BuildDispositionHeader();
		}
		
		public void SetContentId(string s) {
			contentId = s;
		}
		
		public string GetContentId() {
			return contentId;
		}
		
		/// <summary>
		/// Splits at the first ';' as ParseContentType does. When there is no ';', the existing
		/// parameters and charset are left as they were.
		/// </summary>
		public void SetContentType(string s) {
			int i = s.IndexOf(";");
			if (i > 0) {
				contentType = BufferUtil.Substring(s, 0, i);
				ParseContentTypeParams(BufferUtil.SubstringFrom(s, i + 1));
			} else {
				contentType = s;
			}
		}
		
		public string GetContentType() {
			return contentType;
		}

		public string GetContentTypeValue() {
			return BuildContentType();
		}
		
		/// <summary>
		/// The name parameter goes to dispositionName and boundary to its own field. Every other
		/// parameter, charset included, is kept in contentTypeParams, and charset is also copied
		/// out. With "charset=utf-8; boundary=b1", contentTypeParams is "charset=utf-8" and
		/// boundary is "b1".
		/// </summary>
		public void ParseContentTypeParams(string s) {
			contentTypeParams = "";
			charset = "";
			ObjectList vector = CookiePair.ParseList(s);
			for( int i = 0; i < vector.Size(); i++) {
				CookiePair parameter = (CookiePair)vector.ItemAt(i);
				if (parameter.IsNamed("name")) {
					dispositionName = HeaderParser.UnfoldLines(parameter.GetValue());
				} else if (parameter.IsNamed("boundary")) {
					boundary = parameter.GetValue();
				} else {
					if (contentTypeParams.Length > 0) {
						contentTypeParams += "; ";
					}

					contentTypeParams += parameter.ToString();
					if (parameter.IsNamed("charset")) {
						charset = parameter.GetValue();
					}
				}
			}
		}
		
		/// <summary>
		/// Keeps the index and the name in step, and an index outside 0..4 clears the name.
		/// </summary>
		public void SetEncodingIndex(int i) {
			encodingIndex = i;
			transferEncodingValue = (i >= 0 && i < encodingStrings.Length) ? encodingStrings[i] : "";
		}

		public int GetEncodingIndex() {
			return encodingIndex;
		}
		
		/// <summary>
		/// Matches case-insensitively, so "BASE64" gives index 2. An unknown value is kept as
		/// given, with index -1.
		/// </summary>
		public void SetTransferEncoding(string s) {
			transferEncodingValue = s;
			encodingIndex = -1;
			for( int i = 0; i < encodingStrings.Length; i++) {
				if (BufferUtil.EqualsIgnoreCase(encodingStrings[i], s)) {
					encodingIndex = i;
					return;
				}
			}
		}
		
		public string GetTransferEncoding() {
			return transferEncodingValue;
		}
		
		public virtual void SetFileName(string s) {
			ApplyFileName(s);
		}
		
		/// <summary>
		/// The type is inferred only when none is set and the name has a dot: "report.PDF" looks up
		/// "pdf" and sets application/pdf with base64. An unknown extension sets
		/// application/octet-stream and leaves the encoding as it was. Disposition parameters are
		/// always cleared.
		/// </summary>
		private void ApplyFileName(string s) {
			fileName = s;
			string s2;
			int i = s.LastIndexOf('.');
			if (contentType.Length == 0 && i > -1) {
				try {
					s2 = BufferUtil.SubstringFrom(s, i + 1).ToLower();
					string[] strs = (string[])RuntimeHelper.GetValue(m_hashExtensions, s2);
					if (strs != null) {
						SetContentType(strs[0]);
						SetTransferEncoding(strs[1]);
					} else {
						SetContentType("application/octet-stream");
					}
				} catch (Exception ) {
				}
			}
			dispositionParams = "";
		}
		
		public virtual string GetFileName() {
			return fileName;
		}
		
		public virtual void SetDispositionName(string s) {
			dispositionName = s;
		}

		public string GetDispositionName() {
			return dispositionName;
		}
		
		public void SetHeaders(ObjectList list) {
			LoadHeaders(list, true);
		}
		
		public void LoadHeaders(ObjectList list, bool flag) {
			ProcessHeaders(list, flag, false);
		}
		
		/// <summary>
		/// When flag is false, the recognized Content-* headers are listed but do not update the
		/// fields. Both lists are cleared first, and headers receives every parsed field in order,
		/// so GetHeaders later returns them instead of rebuilding.
		/// </summary>
		public void ProcessHeaders(ObjectList list, bool flag, bool flag2) {
			extraHeaders.Clear();
			headers.Clear();
			int i = 0;
			for( ; i < list.Size(); i++) {
				HeaderField header = (HeaderField)list.ItemAt(i);
				bool flag3 = true;
				if (header.IsNamed("Content-Type")) {
					if (flag) {
						this.SetContentType(header.GetValue());
					}
				} else if (header.IsNamed("Content-ID")) {
					if (flag) {
						this.SetContentId(header.GetValue());
					}
				} else if (header.IsNamed("Content-Disposition")) {
					if (flag) {
						this.ParseContentType(header.GetValue());
					}
				} else if (header.IsNamed("Content-Transfer-Encoding")) {
					if (flag) {
						this.SetTransferEncoding(header.GetValue());
					}
				} else if (!(header.IsNamed("MIME-Version") && !flag2)) {
					flag3 = true;
				}
				if (flag3) {
					headers.Add(header);
				} else {
					extraHeaders.AddItem(header);
				}
			}
		}
		
		/// <summary>
		/// Builds headers from the fields only when the list is empty, so fields changed after
		/// headers were set or built do not appear until the list is empty again.
		/// </summary>
		public ObjectList GetHeaders() {
			if (headers.Size() == 0) {
				BuildHeaders();
			}
			return headers;
		}
		
		public void SetHeadersFromText(string s) {
			ObjectList list = new ObjectList();
			HeaderParser.ParseHeaders(list, s);
			SetHeaders(list);
		}
		
		public string GetHeadersText() {
			return HeaderParser.FormatHeaders(GetHeaders());
		}

		public void SetText(string s) {
			SetTextContent(s, false);
		}
		
		/// <summary>
		/// A null string only clears the text. Replacing byte content resets the encoding and type.
		/// The attachment setup runs when flag is true or no type and no encoding is set: base64,
		/// the "attachment" disposition, and the name that TempFile reports for the text as both
		/// name and file name.
		/// </summary>
		public void SetTextContent(string s, bool flag) {
			if (s == null) {
				textContent = "";
				return;
			}
			textContent = s;
			if (contentBytes.Length != 0) {
				contentBytes = ChannelState.EmptyBytes;
				transferEncodingValue = "";
				contentType = "";
			}
			if (flag || (transferEncodingValue.Length == 0 && contentType.Length == 0)) {
				string filename = new TempFile(s).GetName();
				SetEncodingIndex(2);
				SetDispositionName(filename);
				ParseContentType("attachment");
				ApplyFileName(filename);
			}
		}
		
		public string GetTextContent() {
			LoadContent(true);
			return textContent;
		}
		
		/// <summary>
		/// Switching from text clears the text-derived name, disposition, file name, encoding and
		/// type. The scan then runs from the last byte back: a control byte other than CR, LF or
		/// tab stops it with application/octet-stream and base64. Otherwise any byte above '~'
		/// picks quoted-printable with text/plain, and pure ASCII picks base64 with text/plain.
		/// </summary>
		public void SetContent(byte[] abyte0) {
			contentBytes = (abyte0 != null) ? abyte0 : ChannelState.EmptyBytes;
			if (textContent.Length != 0) {
				SetDispositionName("");
				ParseContentType("");
				SetFileName("");
				transferEncodingValue = "";
				contentType = "";
				textContent = "";
			}
			if (transferEncodingValue.Length == 0 && contentType.Length == 0) {
				bool flag = false;
				bool flag2 = false;
				for( int i = (contentBytes.Length - 1); i >= 0; i--) {
					char c = (char)contentBytes[i];
					if (c < ' ' && c != '\r' && c != '\n' && c != '\t') {
						flag = false;
						flag2 = true;
						break;
					}
					if (c > '~') {
						flag = true;
					}
				}
				SetEncodingIndex(flag ? 1 : 2);
				contentType = (flag2) ? "application/octet-stream" : "text/plain";
			}
			contentLoaded = true;
		}
		
		public byte[] GetContent() {
			LoadContent(false);
			return contentBytes;
		}
		
		/// <summary>
		/// Loads the body from the parent once, inheriting its charset when none is set, then drops
		/// the parent so later calls return the stored content directly.
		/// </summary>
		private void LoadContent(bool flag) {
			bool flag2 = contentLoaded || parent == null;
			if (!flag2) {
				parent.WriteTo(this, flag);
				contentLoaded = true;
				if (BufferUtil.IsEmpty(charset)) {
					charset = parent.GetCharset();
				}
				parent = null;
				sourceOffset = 0L;
				byteCount = contentBytes.Length;
			}
		}
		
		/// <summary>
		/// Priority: the recorded byte count before loading, then the data source's remaining
		/// length (0 if that throws), then the text's TempFile length, then the byte array, then a
		/// positive byteCount, else 0.
		/// </summary>
		public int GetContentLength() {
			if (!(contentLoaded)) {
				return (int)byteCount;
			}
			if (dataSource != null) {
				try {
					return dataSource.RemainingLength();
				} catch (Exception ) {
					return 0;
				}
			}
			if (textContent.Length > 0) {
				return (int)new TempFile(textContent).Length();
			}
			if (contentBytes != null && contentBytes.Length > 0) {
				return contentBytes.Length;
			}
			if (byteCount > 0L) {
				return (int)byteCount;
			}
			return 0;
		}
		
		/// <summary>
		/// Parameter order is boundary, name, then the other parameters. The boundary is quoted
		/// unless the parent says otherwise: boundary "b1" and name "x.txt" give boundary="b1";
		/// name="x.txt".
		/// </summary>
		protected internal virtual string BuildContentType() {
			TextBuffer2 stringbuffer = new TextBuffer2();
			if (boundary.Length > 0) {
				if (parent != null && parent.DontQuoteBoundary()) {
					stringbuffer.AppendString("boundary=" + boundary);
				} else {
					stringbuffer.AppendString("boundary=\"" + boundary + "\"");
				}
			}
			if (dispositionName.Length > 0) {
				if (stringbuffer.GetLength() > 0) {
					stringbuffer.AppendString("; ");
				}
				stringbuffer.AppendString("name=\"" + dispositionName + "\"");
			}
			if (contentTypeParams.Length > 0) {
				if (stringbuffer.GetLength() > 0) {
					stringbuffer.AppendString("; ");
				}
				stringbuffer.AppendString(contentTypeParams);
			}
			return stringbuffer.ToText();
		}
		
		/// <summary>
		/// Produces name, filename and then the other parameters, joined with "; " and each added
		/// only when non-empty.
		/// </summary>
		protected internal virtual string BuildDispositionHeader() {
			string s = dispositionName;
			string s2 = fileName;
			TextBuffer2 stringbuffer = new TextBuffer2();
			if (s.Length > 0) {
				stringbuffer.AppendString("name=\"" + s + "\"");
			}
			if (s2.Length > 0) {
				if (stringbuffer.GetLength() > 0) {
					stringbuffer.AppendString("; ");
				}
				stringbuffer.AppendString("filename=\"" + s2 + "\"");
			}
			if (dispositionParams.Length > 0) {
				if (stringbuffer.GetLength() > 0) {
					stringbuffer.AppendString("; ");
				}
				stringbuffer.AppendString(dispositionParams);
			}
			return stringbuffer.ToText();
		}
		
		/// <summary>
		/// Fixed order: Content-Id, Content-Disposition, Content-Type, Content-Transfer-Encoding,
		/// then extraHeaders. A header is skipped when its main value is empty, and parameters
		/// follow after "; ", as in "text/plain; charset=utf-8".
		/// </summary>
		protected internal virtual void BuildHeaders() {
			headers.Clear();
			string s = GetContentId();
			if (s.Length > 0) {
				headers.AddItem(new HeaderField("Content-Id", s));
			}

			string s2 = GetDispositionType();
			if (s2.Length > 0) {
				string s3 = GetDisposition();
				if (s3.Length > 0) {
					s2 = s2 + "; " + s3;
				}
				headers.AddItem(new HeaderField("Content-Disposition", s2));
			}
			string s4 = GetContentType();
			if (s4.Length > 0) {
				string s5 = GetContentTypeValue();
				if (s5.Length > 0) {
					s4 = s4 + "; " + s5;
				}
				headers.AddItem(new HeaderField("Content-Type", s4));
			}
			string s6 = GetTransferEncoding();
			if (s6.Length > 0) {
				headers.AddItem(new HeaderField("Content-Transfer-Encoding", s6));
			}
			for( int i = 0; i < extraHeaders.Size(); i++) {
				HeaderField header = (HeaderField)extraHeaders.ItemAt(i);
				headers.AddItem(header);
			}
		}
		
		public StreamBuffer GetDataSource() {
			return dataSource;
		}
		
		/// <summary>
		/// MemberwiseClone is a shallow copy, so the clone shares the header lists, the byte array
		/// and the data source with this part.
		/// </summary>
		public override object Clone() {
			return base.MemberwiseClone();
		}
		
		public override string GetDataAsString() {
			if (BufferUtil.IsEmpty(charset) && GetUseBoundary()) {
				byte[] abyte0 = GetContent();
				if (abyte0 != null && abyte0.Length > 0) {
					return BufferUtil.GetString(abyte0);
				}
			}
			return charset;
		}
	}
}

namespace PaymentGateway {
	/// <summary>
	/// A MimePart whose disposition type is set to "form-data" by its constructors.
	/// </summary>
	internal sealed class FormDataPart : MimePart {
		public FormDataPart() :
		this("","") {
		}
		
		/// <summary>
		/// s becomes the disposition name and s2 the value that GetContentId returns.
		/// </summary>
		public FormDataPart(string s, string s2) {
			SetDispositionName(s);
			SetFormName(s2);
			ParseContentType("form-data");
		}
		
		/// <summary>
		/// This hides rather than overrides the base method, so BuildHeaders, which calls it
		/// through MimePart, still uses the base contentId.
		/// </summary>
		public new string GetContentId() {
			return _formelementName;
		}
		
		public void SetFormName(string s) {
			_formelementName = s;
		}
		
		/// <summary>
		/// Returning an empty string leaves the Content-Type header without any boundary, name or
		/// other parameters.
		/// </summary>
		protected internal override string BuildContentType() {
			return "";
		}

		public override object Clone() {
			return base.MemberwiseClone();
		}

		private string _formelementName;
	}
}
