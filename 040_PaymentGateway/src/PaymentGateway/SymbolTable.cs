/*
 * SymbolTable keeps a fixed set of named text slots, two integers, three booleans and two byte
 * collections, each written through an Add or Set method and read back through a matching Read
 * method. Text slots are TextBuffer instances written with Set and read with GetText, while the
 * byte collections are ByteArrayBuilder instances written with SetData, read with ToArray and
 * measured with GetLength. The constructor and ResetAll bring every slot to the same defaults.
 * Clone builds a copy whose buffers are rebuilt from current contents, so the two objects do not
 * share buffer instances.
 */
using System;

namespace PaymentGateway
{
	/// <summary>
	/// Clone comes from ICloneable and returns object, so callers must cast the result back to
	/// SymbolTable.
	/// </summary>
	internal sealed class SymbolTable : ICloneable
	{
		private TextBuffer tag = new TextBuffer();
		private TextBuffer title = new TextBuffer();
		private TextBuffer code = new TextBuffer();
		private TextBuffer alias = new TextBuffer();
		private TextBuffer note = new TextBuffer();
		private TextBuffer filter = new TextBuffer();
		private TextBuffer prefix = new TextBuffer();
		private TextBuffer suffix = new TextBuffer();
		private TextBuffer hint = new TextBuffer();
		private TextBuffer comment = new TextBuffer();
		/// <summary>
		/// Version is a plain int, not a buffer, so MemberwiseClone in Clone copies it directly;
		/// ResetAll sets it to 1.
		/// </summary>
		private int version;
		private TextBuffer valueText = new TextBuffer();
		/// <summary>
		/// Flags is reset to 0 by ResetAll and, like version, is copied by MemberwiseClone.
		/// </summary>
		private int flags;
		private TextBuffer range = new TextBuffer();
		private TextBuffer option = new TextBuffer();
		private TextBuffer mapping = new TextBuffer();
		private TextBuffer target = new TextBuffer();
		private TextBuffer format = new TextBuffer();
		private TextBuffer source = new TextBuffer();
		/// <summary>
		/// Defaults for the three booleans are true, true and false, set both here in the
		/// constructor and again in ResetAll.
		/// </summary>
		private bool flagOne;
		private bool flagTwo;
		private bool flagThree;
		/// <summary>
		/// Each Blob and Binary method routes into one of these two builders through SetData,
		/// whether it receives a whole array or a slice.
		/// </summary>
		private ByteArrayBuilder blobs = new ByteArrayBuilder();
		private ByteArrayBuilder binaries = new ByteArrayBuilder();
		private TextBuffer key = new TextBuffer();
		private TextBuffer label = new TextBuffer();
		/// <summary>
		/// The field initializers already create every buffer; ResetAll then sets their contents,
		/// so the real defaults live in ResetAll and changing them there changes new objects too.
		/// </summary>
		public SymbolTable()
		{
			this.flagOne = true;
			this.flagTwo = true;
			this.flagThree = false;
			this.ResetAll();
		}
		/// <summary>
		/// Each text Add method passes the int returned by TextBuffer.Set straight back to the
		/// caller without inspecting it.
		/// </summary>
		public int AddKey(string value)
		{
			return this.key.Set(value);
		}
		public int AddLabel(string value)
		{
			return this.label.Set(value);
		}
		public int AddTag(string value)
		{
			return this.tag.Set(value);
		}
		public int AddTitle(string value)
		{
			return this.title.Set(value);
		}
		public int AddCode(string value)
		{
			return this.code.Set(value);
		}
		public int AddAlias(string value)
		{
			return this.alias.Set(value);
		}
		public int AddNote(string value)
		{
			return this.note.Set(value);
		}
		public int AddFilter(string value)
		{
			return this.filter.Set(value);
		}
		public int AddPrefix(string value)
		{
			return this.prefix.Set(value);
		}
		public int AddSuffix(string value)
		{
			return this.suffix.Set(value);
		}
		public int AddHint(string value)
		{
			return this.hint.Set(value);
		}
		public int AddComment(string value)
		{
			return this.comment.Set(value);
		}
		/// <summary>
		/// The int setters always return 0, giving them the same return shape as the Add methods
		/// that forward a buffer's result.
		/// </summary>
		public int SetVersion(int value)
		{
			this.version = value;
			return 0;
		}
		public int AddValue(string value)
		{
			return this.valueText.Set(value);
		}
		public int SetFlags(int value)
		{
			this.flags = value;
			return 0;
		}
		public int AddRange(string value)
		{
			return this.range.Set(value);
		}
		public int AddOption(string value)
		{
			return this.option.Set(value);
		}
		public int AddMapping(string value)
		{
			return this.mapping.Set(value);
		}
		public int AddTarget(string value)
		{
			return this.target.Set(value);
		}
		public int AddFormat(string value)
		{
			return this.format.Set(value);
		}
		public int AddSource(string value)
		{
			return this.source.Set(value);
		}
		public int SetFlagOne(bool value)
		{
			this.flagOne = value;
			return 0;
		}
		public int SetFlagTwo(bool value)
		{
			this.flagTwo = value;
			return 0;
		}
		public int SetFlagThree(bool value)
		{
			this.flagThree = value;
			return 0;
		}
		public int AddBlob(byte[] value)
		{
			return this.blobs.SetData(value);
		}
		/// <summary>
		/// Only the range chosen by offset and count reaches SetData, copied out by
		/// BufferUtil.CopyRange; bounds handling depends on CopyRange.
		/// </summary>
		public int AddBlobSlice(byte[] value, int offset, int count)
		{
			return this.blobs.SetData(BufferUtil.CopyRange(value, offset, count));
		}
		public int AddBinary(byte[] value)
		{
			return this.binaries.SetData(value);
		}
		public int AddBinarySlice(byte[] value, int offset, int count)
		{
			return this.binaries.SetData(BufferUtil.CopyRange(value, offset, count));
		}
		public string ReadKey()
		{
			return this.key.GetText();
		}
		public string ReadLabel()
		{
			return this.label.GetText();
		}
		public string ReadTag()
		{
			return this.tag.GetText();
		}
		public string ReadTitle()
		{
			return this.title.GetText();
		}
		/// <summary>
		/// The bytes come from ByteArrayBuilder.ToArray rather than from a field the caller could
		/// hold on to.
		/// </summary>
		public byte[] ReadBlob()
		{
			return this.blobs.ToArray();
		}
		public string ReadCode()
		{
			return this.code.GetText();
		}
		public string ReadAlias()
		{
			return this.alias.GetText();
		}
		public string ReadNote()
		{
			return this.note.GetText();
		}
		public string ReadFilter()
		{
			return this.filter.GetText();
		}
		public string ReadPrefix()
		{
			return this.prefix.GetText();
		}
		public string ReadSuffix()
		{
			return this.suffix.GetText();
		}
		public string ReadHint()
		{
			return this.hint.GetText();
		}
		public byte[] ReadBinary()
		{
			return this.binaries.ToArray();
		}
		public string ReadComment()
		{
			return this.comment.GetText();
		}
		public int ReadVersion()
		{
			return this.version;
		}
		public string ReadValue()
		{
			return this.valueText.GetText();
		}
		public int ReadFlags()
		{
			return this.flags;
		}
		public string ReadRange()
		{
			return this.range.GetText();
		}
		public string ReadOption()
		{
			return this.option.GetText();
		}
		public string ReadMapping()
		{
			return this.mapping.GetText();
		}
		public string ReadTarget()
		{
			return this.target.GetText();
		}
		public string ReadFormat()
		{
			return this.format.GetText();
		}
		public string ReadSource()
		{
			return this.source.GetText();
		}
		public bool ReadFlagOne()
		{
			return this.flagOne;
		}
		public bool ReadFlagTwo()
		{
			return this.flagTwo;
		}
		public bool ReadFlagThree()
		{
			return this.flagThree;
		}
		/// <summary>
		/// The count is whatever GetLength reports for the blob builder.
		/// </summary>
		public int CountBlobs()
		{
			return this.blobs.GetLength();
		}
		public int CountBinaries()
		{
			return this.binaries.GetLength();
		}
		/// <summary>
		/// This always returns null, not an empty string, so callers must handle null.
		/// </summary>
		public string ReadEmpty()
		{
			return null;
		}
		/// <summary>
		/// Every text slot is cleared by setting it to an empty string, so a new text field needs
		/// its own line here or it keeps its value across resets.
		/// </summary>
		public int ResetAll()
		{
			this.AddKey("");
			this.AddLabel("");
			this.AddTag("");
			this.AddTitle("");
			this.AddCode("");
			this.AddAlias("");
			this.AddNote("");
			this.AddFilter("");
			this.AddPrefix("");
			this.AddSuffix("");
			this.AddHint("");
			this.AddComment("");
			this.SetVersion(1);
			this.AddValue("");
			this.SetFlags(0);
			this.AddRange("");
			this.AddOption("");
			this.AddMapping("");
			this.AddTarget("");
			this.AddFormat("");
			this.AddSource("");
			this.SetFlagOne(true);
			this.SetFlagTwo(true);
			this.SetFlagThree(false);
			// Only the two byte lists are cleared through Reset(). The text fields go through their
			// Add methods above.
			this.blobs.Reset();
			this.binaries.Reset();
			return 0;
		}
		public object Clone()
		{
			// MemberwiseClone copies version, flags and the booleans by value, but reference
			// fields would still point at the original's buffers, so each one is replaced below.
			SymbolTable copy = (SymbolTable) this.MemberwiseClone();
			// Rebuilding each TextBuffer from GetText means later writes to either object leave
			// the other unchanged; a new TextBuffer field that is not added to this list stays
			// shared.
			copy.tag = new TextBuffer(this.tag.GetText());
			copy.title = new TextBuffer(this.title.GetText());
			copy.code = new TextBuffer(this.code.GetText());
			copy.alias = new TextBuffer(this.alias.GetText());
			copy.note = new TextBuffer(this.note.GetText());
			copy.filter = new TextBuffer(this.filter.GetText());
			copy.prefix = new TextBuffer(this.prefix.GetText());
			copy.suffix = new TextBuffer(this.suffix.GetText());
			copy.hint = new TextBuffer(this.hint.GetText());
			copy.comment = new TextBuffer(this.comment.GetText());
			copy.valueText = new TextBuffer(this.valueText.GetText());
			copy.range = new TextBuffer(this.range.GetText());
			copy.option = new TextBuffer(this.option.GetText());
			copy.mapping = new TextBuffer(this.mapping.GetText());
			copy.target = new TextBuffer(this.target.GetText());
			copy.format = new TextBuffer(this.format.GetText());
			copy.source = new TextBuffer(this.source.GetText());
			copy.key = new TextBuffer(this.key.GetText());
			copy.label = new TextBuffer(this.label.GetText());
			// The byte builders are rebuilt from a ToArray snapshot, for the same reason as the
			// text buffers.
			copy.blobs = new ByteArrayBuilder(this.blobs.ToArray());
			copy.binaries = new ByteArrayBuilder(this.binaries.ToArray());
			return copy;
		}
	}
}
