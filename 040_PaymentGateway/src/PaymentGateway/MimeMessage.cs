using System;
using System.IO;
using System.Threading;

namespace PaymentGateway {
	/// <summary>
	/// Builds a multipart MIME message from its parts, or splits raw input into a root part and
	/// child parts. Data modes follow the last action run: 1 file, 2 byte array, 6 input stream.
	/// </summary>
	internal sealed class MimeMessage: ITimeoutProvider {
		//Member Settings
		private LockedState transfer = new LockedState(null, new object());
		
		private int busyAction  = 0;							//Private Locking WorkAction variable
		
		private int dataMode  = 0;								//Current Set Data mode
		private string boundaryPrefix  = "boundary";				//MIME Message boundary string
		private int maxParts = 100;							//Max allowed parts
		//Local Settings
		private bool dontQuoteBoundary    = false;						//Whether or not to leave the boundary unquoted
		private bool includeHeaders  = false;						//Whether or not to include headers when writing
		private bool allowBlankLineBeforeHeaders  = false;						//Ignore RFC specification. Allow blank line before body headers.
		private byte[] headerBytes  = ChannelState.EmptyBytes;						//Holder for the header block to parse.
		private byte[] lastData  = ChannelState.EmptyBytes;						//Holder for last data set.
		private long totalSize = 0L;							//Holder for size of data to write
		private int progress = 0;								//Holder for the progress percentage reached so far.
		private bool dontFoldHeaders = false;							//Determines if Dont unfold/fold headers. [RFC] foldedheaders = !dontFoldHeaders
		private bool ignoreInvalidQPEncoding = false;							//Whether or not to ignore invalid QP encoding
		private bool leadingNewline = true;							//Whether or not to include newline at top of file. Some applications need it, some don't.
		private string tempFilePath = "";						//The temporary filepath
		//Storage objects
		private ObjectList parts = new ObjectList();						//The MIMEParts collection
		private MimePart rootPart    = null;						//The root MIMEPart
		private StreamBuffer inputStream = null;							//Input stream for MultiPart operations.
		private StreamBuffer outputStream = null;							//Output Stream for MultiPart operations.
		
		private IRecordWriter recordWriter = null;					//Pass-thru events object.
		private bool requireVersionHeader  = false;						//Whether or not a [RFC] MIME-Version header is required. This field also determines whether or not the version must be 1.0
		private bool autoJapaneseCharset  = false;						//Whether or not to pick a Japanese charset automatically.
		private bool allowMissingBoundary  = false;						//Whether or not to allow missing MIME-Boundary headers in raw input.
		private bool sanitizeFilename  = false;						//Whether or not to sanitize attachment filenames of illegal characters.
		//Constructor(s)

		// Create a MIME message passing an events object.
		public MimeMessage(object eventSink, object owner) : base(owner) {
	 		//Assign eventSink as the events object.
			if (eventSink is IRecordWriter) {
				recordWriter = (IRecordWriter)eventSink;
			}
			// The root part must exist before any boundary or header access, since Boundary and
			// ContentString read it directly.
			rootPart = this.CreateRootPart();
		} //MimeMessage

		public void SetDontFoldHeaders(bool value) {
			dontFoldHeaders = value;
		} //SetDontFoldHeaders

		public bool DontFoldHeaders() {
			return dontFoldHeaders;
		} //DontFoldHeaders

		public bool AutoJapaneseCharset() {
			return autoJapaneseCharset;
		} //AutoJapaneseCharset

		public void SetAutoJapaneseCharset(bool value) {
			autoJapaneseCharset = value;
		} //SetAutoJapaneseCharset

		public bool AllowMissingBoundary() {
			return allowMissingBoundary;
		} //AllowMissingBoundary

		public void SetAllowMissingBoundary(bool value) {
			allowMissingBoundary = value;
		} //SetAllowMissingBoundary

		public bool SanitizeFilename() {
			return sanitizeFilename;
		} //SanitizeFilename

		public void SetSanitizeFilename(bool value) {
			sanitizeFilename = value;
		} //SetSanitizeFilename

		internal protected override string ResolveField(IParameterSource setting) {
			// Each setting is read when the parameter source reports a get, and otherwise written;
			// unknown names fall through to the base class.
			if (setting.HasName("TempFilePath")) {
				if (setting.IsQuery()) {
					return this.GetTempFilePath();
				} else {
					this.SetTempFilePath(setting.GetValue());
				} //if
			} else {
				if (setting.HasName("MaxParts")) {
					if (setting.IsQuery()) {
						return "" + MaxParts();
					} else {
						SetMaxParts(setting.GetInt());
					} //if
				} else {
					if (setting.HasName("IncludeHeaders")) {
						if (setting.IsQuery()) {
							return "" + includeHeaders;
						} else {
							includeHeaders = setting.GetBool();
						} //if
					} else {
						if (setting.HasName("RequireVersionHeader")) {
							if (setting.IsQuery()) {
								return "" + requireVersionHeader;
							} else {
								requireVersionHeader = setting.GetBool();
							} //if
						} else {
							if (setting.HasName("DontFoldHeaders")) {
								if (setting.IsQuery()) {
									return "" + DontFoldHeaders();
								} else {
									SetDontFoldHeaders(setting.GetBool());
								} //if
							} else {
								// FoldHeaders is the inverse view of DontFoldHeaders and shares
								// its single field.
								if (setting.HasName("FoldHeaders")) {
									if (setting.IsQuery()) {
										return "" + (!DontFoldHeaders());
									} else {
										SetDontFoldHeaders(!setting.GetBool());
									} //if
								} else {
									if (setting.HasName("DontQuoteBoundary"))	{
										if (setting.IsQuery()) {
											return "" + this.DontQuoteBoundary();
										} else {
											this.SetDontQuoteBoundary(setting.GetBool());
										} //if
									} else {
										if (setting.HasName("AllowBlankLineBeforeHeaders")) {
											if (setting.IsQuery()) {
												return "" + this.AllowBlankLineBeforeHeaders();
											} else {
												this.SetAllowBlankLineBeforeHeaders(setting.GetBool());
											} //if
										} else {
											if (setting.HasName("IgnoreInvalidQPEncoding")) {
												if (setting.IsQuery()) {
													return "" + ignoreInvalidQPEncoding;
												} else {
													ignoreInvalidQPEncoding = setting.GetBool();
												} //if
											} else {
												if (setting.HasName("AutoJapaneseCharset")) {
													if (setting.IsQuery()) {
														return "" + AutoJapaneseCharset();
													} else {
														this.SetAutoJapaneseCharset(setting.GetBool());
													} //if
												} else {
													if (setting.HasName("AllowMissingBoundary")) {
														if (setting.IsQuery()) {
															return "" + this.AllowMissingBoundary();
														} else {
															SetAllowMissingBoundary(setting.GetBool());
														} //if
													} else {
													if (setting.HasName("SanitizeFilename")) {
															if (setting.IsQuery()) {
																return "" + this.SanitizeFilename();
															} else {
																SetSanitizeFilename(setting.GetBool());
															} //if
														} else {
														return base.ResolveField(setting);
														} //if
													} //if
												} //if
											} //if
										} //if
									} //if
								} //if
							} //if
						} //if
					} //if
				} //if
			} //if

			return "";
		} //ResolveField

 		//Set the maximum number of parts that can be stored in the PartCollection. Default = 100 set -1 for unlimited.
		public void SetMaxParts(int value) {
			maxParts = value;
			
			// Shrinks the collection only when it holds more parts than the new limit; -1 means
			// unlimited and never truncates.
			if (!((parts.Size() <= value) || (value == -1))) {
				parts.SetCount(value);
			} //if

		} //SetMaxParts

		//Return the max number of desired parts.
		public int MaxParts() {
			return maxParts;
		} //MaxParts

		//Ensure Builder is ready to generate a new message
		public void Reset() {
			parts.Clear();
			// A fresh root part drops the previous boundary, headers and content, so a new
			// boundary is generated on the next write.
			rootPart = this.CreateRootPart();
		} //Reset

		//Set the tempfile path.
		public void SetTempFilePath(string value) {
			tempFilePath = BufferUtil.NullToEmpty(value);
		} //SetTempFilePath

		//Return the tempfile path.
		public string GetTempFilePath() {
			return tempFilePath;
		} //GetTempFilePath

		//Return the boundary of the root part.
		public string Boundary() {
			return rootPart.GetBoundary();
		} //Boundary

 		//Set the boundary to be used for the generation of the payload. If no boundary is set a boundary string will be randomized.
		public void SetBoundary(string value) {
			rootPart.SetBoundary(value);
		} //SetBoundary

		//Return the built MIME structure in it's original encoding.
		public byte[] OutputBytes() {
			// Only after a parse from file or byte array is the root content re-extracted from the
			// source; otherwise the stored bytes are returned as is.
			if (!((dataMode == 2) || (dataMode == 1))) {
				return rootPart.contentBytes;
			} else {
				try {
					WriteTo(rootPart, false);
					return rootPart.contentBytes;
				}
				catch (CodedException) {
					// A failed re-extraction yields an empty array instead of throwing.
					return ChannelState.EmptyBytes;
				} //try
			} //if
		} //OutputBytes

		//Return the headers of the root part as text
		public string ContentString() {
			return rootPart.GetHeadersText();
		} //ContentString

		//Whether or not to leave the boundary unquoted.
		public bool DontQuoteBoundary() {
			return this.dontQuoteBoundary;
		} //DontQuoteBoundary

		public void SetDontQuoteBoundary(bool value) {
			this.dontQuoteBoundary = value;
		} //SetDontQuoteBoundary

		//Whether or not to allow a blank line to terminate the header block.
		public bool AllowBlankLineBeforeHeaders() {
			return allowBlankLineBeforeHeaders;
		} //AllowBlankLineBeforeHeaders

		public void SetAllowBlankLineBeforeHeaders(bool value) {
			allowBlankLineBeforeHeaders = value;
		} //SetAllowBlankLineBeforeHeaders

		//Return the PartCollection object
		public ObjectList Parts() {
			return parts;
		} //Parts

		//Return a part at the specified index (*WARN Returns the actual requested index*)
		public MimePart GetPart(int index) {
			if (!((index >= 0) && (index < parts.Size()))) {
				throw new CodedException(202, "MIMEPart index was outside the bounds of the array.");
			} //if
			
			return (MimePart)parts.ItemAt(index);
		} //GetPart

		/// <summary>
		/// Copies one part's byte range out of the last parsed source, decoding it by its encoding
		/// index, into a temporary file or into the part's content bytes.
		/// </summary>
		public void WriteTo(MimePart part, bool toFile) {
			StreamBuffer source   = null;	//Source file
			int startRemaining = 0; 			//Last position in source.
			bool closeSource;
			TempFile tempFile;
			int count;
			byte[] buffer;
			
			try {
				closeSource = true;
				switch (dataMode) {
					case 1:
						try {
							source = new ForwardingStream(new FileByteStream(BufferUtil.GetString(lastData)));
						} catch (IOException) {
							// The message shows the root part's content bytes as text, which in
							// file mode hold the file path.
							throw new CodedException(303, "Could not open file \"" + BufferUtil.GetString(rootPart.contentBytes) + "\".");
						} //try
						break;
					case 2:
						source = new ByteArrayStream(lastData); break;
					case 6:
						source = inputStream;
						try {
							// Records the stream position so the shared input stream can be wound
							// back afterwards.
							startRemaining = inputStream.RemainingLength();
						} catch (IOException) {
						} //try
						// The caller owns the input stream, so it must stay open after this copy.
						closeSource = false;
						break;
				} //switch
				// Skips to the part's start offset and limits reading to its byte count.
				transfer.input = new LimitedStream(source, part.sourceOffset, part.byteCount, closeSource);
				tempFile = null;
				if(toFile) {
					try {
						tempFile = TempFile.CreateTemp(tempFilePath);
						transfer.output = new DelegatingStream(new FileWriteStream(tempFile));
					} catch (IOException) {
						throw new CodedException(306, "Could not create temporary file.");
					} //try
				} else {
					transfer.output = new MemoryBuffer();
				} //if
				try {
					switch(part.GetEncodingIndex()) {
						case 1:
							transfer.DecodeQuotedPrintable(ignoreInvalidQPEncoding);
							break;
						case 2:
							transfer.DecodeBase64();
							break;
						default:
							buffer = new byte[65536];
							while((count = transfer.input.ReadInto(buffer)) > 0) {
								transfer.output.WriteRange(buffer, 0, count);
							} //while
							break;
					} //switch
				} catch (IOException) {
					throw new CodedException(304, "Could not write to file.");
				} //try
				if(toFile) {
					part.SetText(tempFile.GetPath());
				} else {
					part.contentBytes = ((MemoryBuffer)(transfer.output)).GetBytes();
				} //if
			} finally {
				// In stream mode the limited reader is not closed, since closing would close the
				// caller's input stream.
				if(transfer.input != null && 6 != dataMode) {
					try {
						transfer.input.CloseStream();
					} catch (IOException) {
					} //try
				} //if
   				if(transfer.output != null) {
					try {
						transfer.output.CloseStream();
					} catch (IOException) {
					} //try
				} //if
				if(6 == dataMode) {
					if(inputStream != null) {
						try {
							// Seeks back by the number of bytes consumed, leaving the input stream
							// where it was before the copy.
							inputStream.SeekRelative(inputStream.RemainingLength() - startRemaining);
						} catch (IOException) {
						} //try
					} //if
				} //if
				transfer.input = null;
				transfer.output = null;
			} //try
		} //WriteTo

		//Return the content length of the specified part at the specified index.
		public int GetPartLength(int index) {
			return GetPart(index).GetContentLength();
		} //GetPartLength

		/// <summary>
		/// Parses the header block, then splits the body on "--" plus the boundary, recording each
		/// part's offset and length rather than copying its data.
		/// </summary>
		internal void ReadParts(StreamBuffer input, long length) {
			ProgressStream progressStream = new ProgressStream(input, length, 0, 100, this, ((ChannelState)this).SyncObject);
			BoundaryReader reader = new BoundaryReader(progressStream, ChannelState.CrLfCrLf);
			ByteArrayBuilder builder;
			ObjectList headers;
			string version;
			int index;
			HeaderField header;
			string delimiter;
			int delimiterLength;
			byte[] line;
			ByteArrayBuilder lineBuilder;
			MimePart part;
			
			// When no header text was preset, headers are read up to the first blank line and
			// re-terminated with CRLF so the parser sees a complete block.
			if(headerBytes.Length == 0) {
				builder = new ByteArrayBuilder();
				builder.Append(reader.ReadAllBytes());
				builder.Append(ChannelState.CrLf);
				this.headerBytes = builder.ToArray();
			} //if
			
			this.LoadPartHeaders(rootPart); //Assign headers
			
			if (requireVersionHeader) {
				headers = rootPart.GetHeaders();
				version = "";
				for (index = 0; index < headers.Size(); index++) {
					header = (HeaderField)headers.ItemAt(index);
					if (header.IsNamed("MIME-Version")) {
						//Strip parenthesized comments from the version string.
						version = RegexUtil.Replace(header.GetValue(), "(\\([^\\)]*\\))", "").Trim();
						break;
					} //if
				} //for

				if (!version.Equals("1.0")) {
					throw new CodedException(281, "Unknown MIME Version.");
				} //if
			} //if
			
			rootPart.sourceOffset = reader.BytesConsumed();
			
			// Without a boundary the whole remaining body is a single part.
			if(this.Boundary().Length == 0) {
				rootPart.byteCount = length - rootPart.sourceOffset;
				parts.Add(rootPart);
			} else {
				reader.SetStrictBoundary(true);
				reader.SetDelimiter(BufferUtil.ToBytes("--" + this.Boundary()));
				reader.ReadToString(headerCodec);
				// The preamble length excludes the delimiter, which is the boundary plus two for
				// the leading "--".
				rootPart.byteCount = (reader.BytesConsumed() - rootPart.sourceOffset - (this.Boundary().Length + 2));
				delimiter = "--" + this.Boundary();
				// Two more than the delimiter accounts for the CRLF that precedes each delimiter
				// inside a part body.
				delimiterLength = delimiter.Length + 2;
				// Stops once maxParts parts are stored; -1 removes the limit.
				while (maxParts == -1 || parts.Size() < maxParts) {
					reader.SetStrictBoundary(false);
					reader.SetDelimiter(ChannelState.CrLfCrLf);
					line = reader.ReadAllBytes();
					// When allowed, one empty line after the delimiter is skipped and the next
					// line is treated as the first header line.
					if (line.Length == 0 && (this.AllowBlankLineBeforeHeaders())) {
						line = reader.ReadAllBytes();
						if ((line.Length > 0) && !ByteArrayBuilder.StartsWith(line, BufferUtil.ToBytes("--"))) {
							if (!ByteArrayBuilder.StartsWith(line, ChannelState.CrLf)) {
								lineBuilder = new ByteArrayBuilder(ChannelState.CrLf);
								lineBuilder.Append(line);
								line = lineBuilder.ToArray();
							} //if
						} //if
					} //if

					// A line starting with "--" right after a delimiter is the closing delimiter,
					// which ends parsing.
					if(ByteArrayBuilder.StartsWith(line, BufferUtil.ToBytes("--"))) {
						break;
					} else {
						part = this.CreateChildPart();
						// The line begins with the CRLF that ends the delimiter line; those two
						// bytes are dropped and a blank line appended so the header block is
						// terminated.
						if (ByteArrayBuilder.StartsWith(line, ChannelState.CrLf)) {
							builder = new ByteArrayBuilder();
							builder.Assign(line, 2, (line.Length - 2));
							builder.Append(ChannelState.CrLf);
							this.headerBytes = builder.ToArray();
						} else {
							this.headerBytes = ChannelState.EmptyBytes;
						} //if
						this.LoadPartHeaders(part);
						part.sourceOffset = reader.BytesConsumed();
						reader.SetStrictBoundary(true);
						reader.SetDelimiter(BufferUtil.ToLatin1Bytes(delimiter));
						if(!reader.ReadToBoundary()) {
							if(this.AllowMissingBoundary()) {
								part.byteCount = (reader.BytesConsumed() - part.sourceOffset);
								// With a missing closing boundary the part runs to the end of the
								// input and is kept before parsing stops.
								this.AddPart(part); //Ensure it is added before if we break.
								break;
							} else {
								throw new CodedException(282, "No MIME-boundary found.");
							} //if
						} else {
							part.byteCount = (reader.BytesConsumed() - part.sourceOffset - delimiterLength);
							this.AddPart(part);
						} //if
					} //if
				} //while
			} //if

			try {
				// Rewinds the input by everything the reader pulled, so callers find the stream at
				// its starting position.
				input.SeekRelative(-reader.TotalRead());
			} catch (IOException ex) {
				throw new CodedException(ex);
			} //try
		} //ReadParts

		internal protected MimePart CreateRootPart() {
			return new MimePart(false, this);
		} //CreateRootPart

		internal protected MimePart CreateChildPart() {
			return new MimePart(false, this);
		} //CreateChildPart

		private string BuildPartHeaders(MimePart part) {
			TextBuffer2 text;
			ObjectList headers, rootHeaders;
			int index;
			HeaderField header;
			string name;
			
			if(part == rootPart) {
				if(this.Boundary().Length == 0) {
					// A random boundary is created only when none has been set.
					SetBoundary(boundaryPrefix + BufferUtil.GetString(BufferUtil.EncodeBytes(1, BufferUtil.IntToBytes(random.Next()))));
				} //if
			} //if

			if(part == rootPart && (part.GetContentType().Equals(""))) {
				part.SetContentType("multipart/mixed");
			} //if

			text = new TextBuffer2();
			headers = part.GetHeaders();
			
			if(part == rootPart) {
				rootHeaders = part.GetHeaders();
				// MIME-Version is placed first only when the root headers lack it.
				if(!HeaderParser.ContainsHeader(rootHeaders, "MIME-Version")) {
					rootHeaders.InsertAt(new HeaderField("MIME-Version", "1.0"), 0);
				} //if
			} //if

			for(index = 0; index < headers.Size(); index++) {
				header = (HeaderField)headers.ItemAt(index);
				name = header.GetName() + ": ";
				if(!dontFoldHeaders) {
					// Folds long header values at 70 columns unless folding is turned off.
					text.AppendString(headerCodec.FoldHeader(name, header.GetValue(), 70));
				} else {
					text.AppendString(name + header.GetValue());
				} //if
				text.AppendString("\r\n");
			} //for
			return text.ToText();
		} //BuildPartHeaders

		private void LoadPartHeaders(MimePart part) {
			string text = headerCodec.DecodeBytes(this.headerBytes);
			ObjectList headers = new ObjectList();
			
			HeaderParser.ParseHeaders(headers, text);
			
			int index;
			HeaderField header;
			
			for(index = 0; index < headers.Size(); index++) {
				header = (HeaderField)headers.ItemAt(index);
				header.SetValue(headerCodec.DecodeWords(header.GetValue()));
			} //for
			
			// Headers are reported with the index the part takes once stored; the root part is
			// reported as -1.
			int partIndex = parts.Size();
			
			if(part == rootPart) {
				partIndex = -1;
			} //if
			
			for(index = 0; index < headers.Size(); index++) {
				header = (HeaderField)headers.ItemAt(index);
				NotifyPartData(partIndex, header.GetName(), BufferUtil.ToBytes(header.GetValue()));
			} //for
			part.ProcessHeaders(headers, true, (part == rootPart));
		} //LoadPartHeaders

		private void WritePart(StreamBuffer output, int index) {
			WritePartData(output, GetPart(index));
		} //WritePart

		private void WritePartData(StreamBuffer output, MimePart part) {
			StreamBuffer source = null;
			
			int length;
			int share;
			int count;
			byte[] buffer;
			
			try {
				if(part.GetDataSource() != null) {
					source = part.GetDataSource();
				} else {
					if (part.GetTextContent().Length > 0) {
						try {
							source = new ForwardingStream(new FileByteStream(part.GetTextContent()));
						} catch (IOException) {
							throw new CodedException(4, "Could not open file \"" + part.GetTextContent() + "\" for read.");
						} //try
					} else {
						source = new ByteArrayStream(part.contentBytes);
					} //if
				} //if
				
				length = part.GetContentLength();
				// Each part's share of the 0 to 100 range is its length over the total. With parts
				// of 300 and 699 bytes and a total of 1000, the shares are 30 and 69.
				share = (int)((length * 100L) / totalSize);
				transfer.input = new ProgressStream(source, length, progress, progress + share, this, ((ChannelState)this).SyncObject);
				transfer.output = output;
				progress = progress + share;
				
				try {
					switch(part.GetEncodingIndex()) {
						case 1:
							transfer.EncodeQuotedPrintable();
							break;
						case 2:
							transfer.EncodeBase64();
							break;
						default:
							buffer = new byte[20000];
							while((count = transfer.input.ReadInto(buffer)) > 0) {
								transfer.output.WriteRange(buffer, 0, count);
							} //while
							break;
					} //switch
				} catch (IOException) {
					throw new CodedException(304, "Could not write to file.");
				} //try
			} finally {
				if(transfer.input != null) {
					try {
						transfer.input.CloseStream();
					} catch (IOException) {
					} //try
				} //if
				transfer.input = null;
				transfer.output = null;
			} //try
		} //WritePartData

		private static void WriteBytes(StreamBuffer output, byte[] data) {
			WriteBytes(output, data, 0, data.Length);
		} //WriteBytes

		private static void WriteBytes(StreamBuffer output, byte[] data, int offset, int count) {
			try {
				output.WriteRange(data, offset, count);
			} catch (Exception ex) {
				throw new CodedException(ex, 304, "Could not write to file.");
			} //try
		} //WriteBytes

		private void WriteMessage(StreamBuffer output) {
			string headers = BuildPartHeaders(rootPart);
			byte[] delimiter;
			int index, partIndex;
			MimePart part;
			
			if(includeHeaders) {
				WriteBytes(output, BufferUtil.ToLatin1Bytes(headers));
			} //if

			if (parts.Size() > 0) {
				if(leadingNewline) {
					WriteBytes(output, ChannelState.CrLf);
				} //if
				
				delimiter = BufferUtil.ToLatin1Bytes("--" + this.Boundary());
				WriteBytes(output, delimiter);
				progress = 0;
				// Starts at 1 so the share division never divides by zero when every part is
				// empty.
				totalSize = 1L;

				for(index = 0; index < parts.Size(); index++) {
					totalSize = totalSize + GetPartLength(index);
				} //for

				for(partIndex = 0; partIndex < parts.Size(); partIndex++) {
					part = GetPart(partIndex);
					WriteBytes(output, ChannelState.CrLf);
					WriteBytes(output, BufferUtil.ToLatin1Bytes(BuildPartHeaders(part)));
					WriteBytes(output, ChannelState.CrLf);
					this.WritePart(output, partIndex);
					WriteBytes(output, ChannelState.CrLf);
					WriteBytes(output, delimiter);
				} //for

				// Appended to the last delimiter, this forms the closing "--boundary--" line.
				WriteBytes(output, BufferUtil.ToLatin1Bytes("--\r\n"));
			} //if
		} //WriteMessage

		public void Execute(int action) {
			RunAction(action);
		} //Execute

		/// <summary>
		/// Runs one action under a busy flag so a second action cannot start while one runs.
		/// Actions 1, 2 and 6 parse, 3, 4 and 7 write, 5 resets.
		/// </summary>
		private void RunAction(int action) {
			StreamBuffer source = null;        //Source
			StreamBuffer destination   = null;     //Output destination
			string path;       	//Argument string holder
			
			object syncRoot;
			System.Threading.Monitor.Enter(syncRoot = ((ChannelState)this).SyncObject);
			
			try {
				if(busyAction != 0) {
					throw new CodedException(284, "Busy performing current action.");
				} //if
				
				// The busy flag is claimed under the lock, but the action itself runs outside it.
				busyAction = action;
			} finally {
				System.Threading.Monitor.Exit(syncRoot);
			} //try
			
			try {
				switch(action) {
					case 1:
						lastData = rootPart.contentBytes;

						if(headerCodec.GetCharset().Length > 0) {
							// The current root headers are re-encoded and become the header block
							// that parsing reads first.
							this.headerBytes = BufferUtil.GetEncodedBytes(this.ContentString(), headerCodec.GetCharset());
						} else {
							this.headerBytes = BufferUtil.ToBytes(this.ContentString());
						} //if

						path = BufferUtil.GetString(lastData);
						source = new ForwardingStream(new FileByteStream(path));
						Reset();
						// Reset replaces the root part, so the source bytes are put back to allow
						// later part extraction.
						rootPart.contentBytes = lastData;
						ReadParts(source, new TempFile(path).Length());
						break;
					case 2:
						lastData = rootPart.contentBytes;
						if (headerCodec.GetCharset().Length > 0) {
							this.headerBytes = BufferUtil.GetEncodedBytes(this.ContentString(), headerCodec.GetCharset());
						} else {
							this.headerBytes = BufferUtil.ToBytes(this.ContentString());
						} //if

						source = new ByteArrayStream(rootPart.contentBytes);
						Reset();
						rootPart.contentBytes = lastData;
						ReadParts(source, lastData.Length);
						break;
					case 6:
						lastData = rootPart.contentBytes;

						if(headerCodec.GetCharset().Length > 0) {
							this.headerBytes = BufferUtil.GetEncodedBytes(this.ContentString(), headerCodec.GetCharset());
						} else {
							this.headerBytes = BufferUtil.ToBytes(this.ContentString());
						} //if

						source = inputStream;
						Reset();
						rootPart.contentBytes = lastData;
						
						ReadParts(source, source.RemainingLength());
						break;
					case 3:
						destination = new DelegatingStream(new FileWriteStream(BufferUtil.GetString(rootPart.contentBytes)));
						WriteMessage(destination);
						break;
					case 4:
						destination = new MemoryBuffer();
						WriteMessage(destination);
						rootPart.contentBytes = ((MemoryBuffer)(destination)).GetBytes();
						break;
					case 7:
						destination = outputStream;
						WriteMessage(destination);
						break;
					case 5:
						Reset();
						break;
				} //switch
			} catch (IOException) {
				throw new CodedException(303, "Could not open file.");
			} finally {
				// A parsed input stream belongs to the caller and is left open.
				if(source != null && 6 != action) {
					try{
						source.CloseStream();
					} catch (IOException) {
					} //try
				} //if
				
				if(destination != null) {
					try{
						destination.CloseStream();
					} catch (IOException) {
					} //try
				} //if
				
				source = null;
				destination = null;
				// Recording the action as the data mode lets WriteTo and OutputBytes know where
				// part data lives.
				dataMode = action;
				busyAction = 0;
			} //try
		} //RunAction

		//Unified event raiser.
		public void NotifyPartData(int partIndex, string name, byte[] value) {
			if(recordWriter != null) {
				recordWriter.WriteRecord(partIndex, name, value);
			} //if
		} //NotifyPartData

		public void NotifyProgress(int percent) {
			if(recordWriter != null) {
				recordWriter.WriteCode(percent);
			} //if
		} //NotifyProgress

		public void AddPart(MimePart part) {
			parts.Add(part);
		} //AddPart

		static private Random random = new Random();
	} //MimeMessage
} //PaymentGateway
