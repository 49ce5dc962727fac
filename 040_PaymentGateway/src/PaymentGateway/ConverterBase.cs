/*
 * Holds one record of each NACHA type at a time in plain fields, so every Read call overwrites
 * whatever the previous record of that type left behind. Readers cut fixed 1-based columns with
 * Field, Number and LongNumber. Writers rebuild 94-character lines with Alpha, which pads or
 * truncates text, and Digits, which zero-pads numbers. The XML getters pass each value through
 * SecurityElement.Escape. The entry class set by the Batch Header decides how Entry Detail lines
 * are read and written, so a batch's header must be read before its entries. The IAT 17/18 trace
 * lists build up across one entry's addenda and are cleared when the next entry is read.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The NACHA record model under AchFileConverter: the fields of the current File Header (1),
  /// Batch Header (5), Entry Detail (6), Addenda (7), Batch Control (8) and File Control (9)
  /// records, read from a 94-character line (ReadFileHeader, ReadBatchHeader, ReadEntryDetail,
  /// ReadAddenda, ReadBatchControl, ReadFileControl), written back to one (WriteFileHeader,
  /// WriteBatchHeader, WriteEntryDetail, WriteAddenda, WriteBatchControl, WriteFileControl) and
  /// shown as XML elements (GetFileHeaderXml, GetBatchHeaderXml, GetDetailRecordXml,
  /// GetAddendaXml, GetBatchControlXml, GetFileControlXml) under the names
  /// AchFileConverter.OnRequest reads. Entry/Batch Control and File Control share the count,
  /// hash and total fields.
  /// </summary>
  internal class ConverterBase : ChannelState {
    // Standard Entry Class codes; the index is the class the Batch Header sets (10 = IAT).
    private static readonly string[] EntryClasses = { "WEB", "PPD", "TEL", "CCD", "ARC", "BOC", "POP", "RCK", "CTX", "CIE", "IAT" };

    /// <summary>
    /// Checked only by SetMerchantNumber; ReadFileHeader, ReadBatchHeader and ReadBatchControl
    /// assign merchantNumber directly with no length check.
    /// </summary>
    private bool ignoreMerchantFormat = false;
    /// <summary>
    /// Consulted only by CheckRouting, which SetBankRoutingNumber and SetRecipientRoutingNumber
    /// use; ReadFileHeader is the only reader that goes through it.
    /// </summary>
    private bool ignoreRoutingFormat = false;
    private bool closeStreams = true;

    // File Header
    private string bankRoutingNumber = "";
    private string merchantNumber = "";
    private string fileCreationDate = "";
    private string fileCreationTime = "";
    private string fileIdModifier = "A";
    private string bankName = "";
    private string merchantName = "";
    private string referenceCode = "";
    // Batch Header
    private int serviceClass = 200;
    private string batchDiscretionaryData = "";
    /// <summary>
    /// Index 1 is PPD in EntryClasses.
    /// </summary>
    private int entryClass = 1;
    private string transactionDesc = "";
    private string transactionDate = "";
    private string effectiveEntryDate = "";
    private string settlementDate = "";
    private string originatorStatusCode = "1";
    private int batchNumber = 0;
    // Entry Detail
    private int transactionType = 0;
    private string recipientRoutingNumber = "";
    private string recipientAccountNumber = "";
    private long transactionAmount = 0;
    private string recipientId = "";
    private string recipientName = "";
    private bool recurringTrans = false;
    private string discretionaryData = "";
    private int addendaCount = 0;
    private string traceNumber = "";
    // Addenda
    private int addendaType = 5;
    private string returnCode = "";
    private string originalTrace = "";
    private string originalRoutingNumber = "";
    private string dateOfDeath = "";
    private int sequenceNumber = 0;
    private string paymentRelatedInfo = "";
    private string addendaTrace = "";
    // IAT remittance (17) and correspondent bank (18) addenda of the current entry.
    private List<string> remittanceTraces = new List<string>();
    private List<string> correspondentTraces = new List<string>();
    /// <summary>
    /// Points at the newest entry of remittanceTraces once ReadAddenda adds one.
    /// </summary>
    protected internal int remittanceIndex = 0;
    protected internal int correspondentIndex = 0;
    // Batch / File Control
    private int entryCount = 0;
    /// <summary>
    /// Kept as a string and parsed with long.Parse only when a control record is written.
    /// </summary>
    private string entryHash = "0";
    private long debitTotal = 0;
    private long creditTotal = 0;
    private string messageAuthCode = "";
    private int batchCount = 0;
    private int blockCount = 0;

    /// <summary>
    /// The owner argument is not used here.
    /// </summary>
    public ConverterBase(object owner, object state) : base(state) {
    }

    /// <summary>
    /// Routes every field lookup through RenderOutput so subclasses can answer their own settings
    /// before falling back to ChannelState.
    /// </summary>
    protected internal override string ResolveField(IParameterSource parameter) {
      return RenderOutput(parameter);
    }

    /// <summary>Settings a converter does not know end in ChannelState (unknown setting).</summary>
    protected internal virtual string RenderOutput(IParameterSource parameter) {
      return base.ResolveField(parameter);
    }

    /// <summary>
    /// Resets only the settings and the IAT trace lists; record fields keep their last values.
    /// </summary>
    public virtual void ResetState() {
      ignoreMerchantFormat = false;
      ignoreRoutingFormat = false;
      closeStreams = true;
      remittanceTraces.Clear();
      correspondentTraces.Clear();
      remittanceIndex = 0;
      correspondentIndex = 0;
    }

    // -- settings --
    public bool GetIgnoreMerchantFormat() { return ignoreMerchantFormat; }
    public void SetIgnoreMerchantFormat(bool value) { ignoreMerchantFormat = value; }
    public bool GetIgnoreRoutingFormat() { return ignoreRoutingFormat; }
    public void SetIgnoreRoutingFormat(bool value) { ignoreRoutingFormat = value; }
    /// <summary>CloseStreamAfterConversion: whether a caller's output stream (and the input reader) is closed.</summary>
    public bool GetCloseStreams() { return closeStreams; }
    public void SetCloseStreams(bool value) { closeStreams = value; }

    /// <summary>Checks 0 &lt;= value &lt; limit for the named property.</summary>
    public int CheckRange(int value, int limit, string name) {
      // For example, SetTransactionType(99) passes and SetTransactionType(100) throws, because the
      // limit is exclusive.
      if (value < 0 || value >= limit) {
        throw new CodedException(-1, "Invalid " + name + ".");
      }
      return value;
    }

    /// <summary>The Standard Entry Class code with this index.</summary>
    public string GetEntryClassCode(int index) {
      // Not range-checked, so an index outside 0 to 10 throws IndexOutOfRangeException.
      return EntryClasses[index];
    }

    // -- File Header --
    public void SetBankRoutingNumber(string value) { bankRoutingNumber = CheckRouting(value, 8, 9); }
    public void SetMerchantNumber(string value) {
      // Skipping the length check with ignoreMerchantFormat lets a value of any length through;
      // Alpha then pads or truncates it to 10 on output.
      if (!ignoreMerchantFormat && value.Length != 10) {
        throw new CodedException(-1, "Invalid Merchant Number: must be 10 characters.");
      }
      merchantNumber = value;
    }
    public void SetFileCreationDate(string value) { fileCreationDate = value; }
    public void SetFileCreationTime(string value) { fileCreationTime = value; }
    public void SetFileIdModifier(string value) { fileIdModifier = value; }
    public void SetBankName(string value) { bankName = value; }
    public void SetMerchantName(string value) { merchantName = value; }
    public void SetReferenceCode(string value) { referenceCode = value; }

    // -- Batch Header --
    public void SetServiceClass(int value) { serviceClass = value; }
    public void SetBatchDiscretionaryData(string value) { batchDiscretionaryData = value; }
    public void SetEntryClass(int index) { entryClass = CheckRange(index, EntryClasses.Length, "Standard Entry Class"); }
    public int GetEntryClass() { return entryClass; }
    public void SetTransactionDesc(string value) { transactionDesc = value; }
    public void SetTransactionDate(string value) { transactionDate = value; }
    public void SetEffectiveEntryDate(string value) { effectiveEntryDate = value; }
    public void SetSettlementDate(string value) { settlementDate = value; }
    public void SetOriginatorStatusCode(string value) { originatorStatusCode = value; }
    public void SetBatchNumber(int value) { batchNumber = value; }

    // -- Entry Detail --
    public void SetTransactionType(int value) { transactionType = CheckRange(value, 100, "Transaction Type"); }
    public int GetTransactionType() { return transactionType; }
    /// <summary>
    /// Recipient routing must be exactly 9 digits, while the bank routing number accepts 8 or 9.
    /// </summary>
    public void SetRecipientRoutingNumber(string value) { recipientRoutingNumber = CheckRouting(value, 9, 9); }
    public string GetRecipientRoutingNumber() { return recipientRoutingNumber; }
    public void SetRecipientAccountNumber(string value) { recipientAccountNumber = value; }
    public void SetTransactionAmount(long value) { transactionAmount = value; }
    public long GetTransactionAmount() { return transactionAmount; }
    public void SetRecipientId(string value) { recipientId = value; }
    public void SetRecipientName(string value) { recipientName = value; }
    public void SetRecurringTrans(bool value) { recurringTrans = value; }
    public void SetDiscretionaryData(string value) { discretionaryData = value; }
    public void SetAddendaCount(int value) { addendaCount = value; }
    public int GetAddendaCount() { return addendaCount; }
    public void SetTraceNumber(string value) { traceNumber = value; }
    public string GetTraceNumber() { return traceNumber; }

    // -- Addenda --
    public void SetAddendaType(int value) { addendaType = CheckRange(value, 100, "Addenda Type"); }
    public int GetAddendaType() { return addendaType; }
    public void SetReturnCode(string value) { returnCode = value; }
    public void SetOriginalTrace(string value) { originalTrace = value; }
    public void SetOriginalRoutingNumber(string value) { originalRoutingNumber = value; }
    public void SetDateOfDeath(string value) { dateOfDeath = value; }
    public void SetSequenceNumber(int value) { sequenceNumber = value; }
    public void SetPaymentRelatedInfo(string value) { paymentRelatedInfo = value; }
    public void SetAddendaTrace(string value) { addendaTrace = value; }
    /// <summary>The addenda's trace: the entry detail sequence number (IAT addenda 10 to 16 carry it where type 05 does), or the full trace for 98/99.</summary>
    public string GetAddendaTrace() { return addendaTrace; }
    /// <summary>The sequence number of the entry's index-th remittance (17) addenda.</summary>
    public string GetRemittanceTrace(int index) { return index < remittanceTraces.Count ? remittanceTraces[index] : ""; }
    /// <summary>The sequence number of the entry's index-th correspondent bank (18) addenda.</summary>
    public string GetCorrespondentTrace(int index) { return index < correspondentTraces.Count ? correspondentTraces[index] : ""; }

    // -- Batch / File Control --
    public void SetEntryCount(int value) { entryCount = value; }
    public int GetEntryCount() { return entryCount; }
    public void SetEntryHash(string value) { entryHash = value; }
    public string GetEntryHash() { return entryHash; }
    public void SetDebitTotal(long value) { debitTotal = value; }
    public long GetDebitTotal() { return debitTotal; }
    public void SetCreditTotal(long value) { creditTotal = value; }
    public long GetCreditTotal() { return creditTotal; }
    public void SetMessageAuthCode(string value) { messageAuthCode = value; }
    public void SetBatchCount(int value) { batchCount = value; }
    public void SetBlockCount(int value) { blockCount = value; }
    public long GetBlockCount() { return blockCount; }

    // -- reading records --
    public void ReadFileHeader(string line) {
      // Columns 4 to 13 hold the destination with a leading blank, so reading from column 5 drops
      // that blank. The value is then routing-checked.
      SetBankRoutingNumber(Field(line, 5, 9));
      merchantNumber = Field(line, 14, 10);
      fileCreationDate = Field(line, 24, 6);
      fileCreationTime = Field(line, 30, 4);
      fileIdModifier = Field(line, 34, 1);
      bankName = Field(line, 41, 23);
      merchantName = Field(line, 64, 23);
      referenceCode = Field(line, 87, 8);
    }

    public void ReadBatchHeader(string line) {
      serviceClass = Number(line, 2, 3);
      merchantName = Field(line, 5, 16);
      batchDiscretionaryData = Field(line, 21, 20);
      merchantNumber = Field(line, 41, 10);
      // Needs an exact match with a table code after trailing blanks are trimmed, so a lowercase
      // or unknown class throws.
      entryClass = Array.IndexOf(EntryClasses, Field(line, 51, 3));
      if (entryClass < 0) {
        throw new CodedException(-1, "Invalid or unsupported Standard Entry Class.");
      }
      transactionDesc = Field(line, 54, 10);
      transactionDate = Field(line, 64, 6);
      effectiveEntryDate = Field(line, 70, 6);
      settlementDate = Field(line, 76, 3);
      originatorStatusCode = Field(line, 79, 1);
      bankRoutingNumber = Field(line, 80, 8);
      batchNumber = Number(line, 88, 7);
    }

    public void ReadEntryDetail(string line) {
      transactionType = Number(line, 2, 2);
      recipientRoutingNumber = Field(line, 4, 9);
      recipientAccountNumber = Field(line, 13, 17);
      transactionAmount = LongNumber(line, 30, 10);
      recipientId = Field(line, 40, 15);
      // In CTX, columns 55 to 58 hold the addenda count and 59 to 74 the name. In other classes
      // the name fills 55 to 76 and column 79 is a one-digit addenda indicator, so addendaCount is
      // only 0 or 1 there.
      if (IsCtx()) {
        // CTX carries the number of addenda and a 16-character company name instead.
        addendaCount = Number(line, 55, 4);
        recipientName = Field(line, 59, 16);
      }
      else {
        recipientName = Field(line, 55, 22);
        addendaCount = Number(line, 79, 1);
      }
      string data = Field(line, 77, 2);
      // For WEB and TEL, columns 77 and 78 hold the payment type. "R " trims to "R" and marks the
      // entry recurring; any other value reads as single.
      recurringTrans = IsPaymentTypeClass() && data.Equals("R");
      discretionaryData = IsPaymentTypeClass() ? "" : data;
      traceNumber = Field(line, 80, 15);
      // A new entry starts empty IAT trace lists, so traces from the previous entry's addenda
      // cannot carry over.
      remittanceTraces.Clear();
      correspondentTraces.Clear();
    }

    public void ReadAddenda(string line) {
      addendaType = Number(line, 2, 2);
      // Clears the type-specific fields first, so that fields one layout lacks do not keep values
      // from an earlier addenda of another type.
      returnCode = "";
      originalTrace = "";
      originalRoutingNumber = "";
      dateOfDeath = "";
      sequenceNumber = 0;
      if (addendaType == 98 || addendaType == 99) {
        returnCode = Field(line, 4, 3);
        originalTrace = Field(line, 7, 15);
        if (addendaType == 99) dateOfDeath = Field(line, 22, 6);
        originalRoutingNumber = Field(line, 28, 8);
        // A 99 return keeps 44 characters of information; a 98 keeps 29, because its columns 65 to
        // 79 are not part of this field.
        paymentRelatedInfo = addendaType == 99 ? Field(line, 36, 44) : Field(line, 36, 29);
        addendaTrace = Field(line, 80, 15);
      }
      else if (addendaType == 5) {
        // Type 05: columns 4 to 83 hold the text, 84 to 87 the addenda sequence number and 88 to
        // 94 the entry detail sequence number.
        paymentRelatedInfo = Field(line, 4, 80);
        sequenceNumber = Number(line, 84, 4);
        addendaTrace = Field(line, 88, 7);
      }
      else {
        // IAT addenda (10 to 18): the body is kept whole, the sequence number is the last seven.
        paymentRelatedInfo = Field(line, 4, 84);
        addendaTrace = Field(line, 88, 7);
        // Each 17 or 18 addenda is appended, and its index is set to the newly added position.
        if (addendaType == 17) {
          remittanceTraces.Add(addendaTrace);
          remittanceIndex = remittanceTraces.Count - 1;
        }
        else if (addendaType == 18) {
          correspondentTraces.Add(addendaTrace);
          correspondentIndex = correspondentTraces.Count - 1;
        }
      }
    }

    public void ReadBatchControl(string line) {
      serviceClass = Number(line, 2, 3);
      // Columns 74 to 79 are skipped on reading; WriteBatchControl writes them as six blanks.
      entryCount = Number(line, 5, 6);
      entryHash = Field(line, 11, 10);
      debitTotal = LongNumber(line, 21, 12);
      creditTotal = LongNumber(line, 33, 12);
      merchantNumber = Field(line, 45, 10);
      messageAuthCode = Field(line, 55, 19);
      bankRoutingNumber = Field(line, 80, 8);
      batchNumber = Number(line, 88, 7);
    }

    public void ReadFileControl(string line) {
      batchCount = Number(line, 2, 6);
      blockCount = Number(line, 8, 6);
      entryCount = Number(line, 14, 8);
      entryHash = Field(line, 22, 10);
      debitTotal = LongNumber(line, 32, 12);
      creditTotal = LongNumber(line, 44, 12);
    }

    // -- writing records --
    public string WriteFileHeader() {
      // Widths add up to 94: "101" is the record type and priority, and " "+routing fills the
      // 10-character destination. "094101" is the record size 094, blocking factor 10 and format
      // code 1.
      return "101" + Alpha(" " + bankRoutingNumber, 10) + Alpha(merchantNumber, 10) + Alpha(fileCreationDate, 6)
        + Alpha(fileCreationTime, 4) + Alpha(fileIdModifier, 1) + "094101" + Alpha(bankName, 23)
        + Alpha(merchantName, 23) + Alpha(referenceCode, 8);
    }

    public string WriteBatchHeader() {
      return "5" + Digits(serviceClass, 3) + Alpha(merchantName, 16) + Alpha(batchDiscretionaryData, 20)
        + Alpha(merchantNumber, 10) + EntryClasses[entryClass] + Alpha(transactionDesc, 10)
        + Alpha(transactionDate, 6) + Alpha(effectiveEntryDate, 6) + Alpha(settlementDate, 3)
        + Alpha(originatorStatusCode, 1) + Alpha(bankRoutingNumber, 8) + Digits(batchNumber, 7);
    }

    public string WriteEntryDetail() {
      // WEB and TEL write "R" or "S" from the recurring flag, and other classes write their
      // discretionary data. The last middle character is "1" whenever addendaCount is above 0,
      // even in CTX, where the count itself is also written.
      string data = IsPaymentTypeClass() ? (recurringTrans ? "R" : "S") : discretionaryData;
      // Both layouts give a 25-character middle (4+16+2+2+1 or 22+2+1), which keeps the line at 94
      // characters.
      string middle = IsCtx()
        ? Digits(addendaCount, 4) + Alpha(recipientName, 16) + "  " + Alpha(data, 2) + (addendaCount > 0 ? "1" : "0")
        : Alpha(recipientName, 22) + Alpha(data, 2) + (addendaCount > 0 ? "1" : "0");
      return "6" + Digits(transactionType, 2) + Alpha(recipientRoutingNumber, 9) + Alpha(recipientAccountNumber, 17)
        + Digits(transactionAmount, 10) + Alpha(recipientId, 15) + middle + Alpha(traceNumber, 15);
    }

    public string WriteAddenda() {
      string body;
      if (addendaType == 98 || addendaType == 99) {
        // The 98 and 99 layouts are written alike; a 98 has an empty dateOfDeath, so 6 blanks
        // stand in columns 22 to 27.
        body = Alpha(returnCode, 3) + Alpha(originalTrace, 15) + Alpha(dateOfDeath, 6) + Alpha(originalRoutingNumber, 8)
          + Alpha(paymentRelatedInfo, 44) + Alpha(addendaTrace, 15);
      }
      else if (addendaType == 5) {
        body = Alpha(paymentRelatedInfo, 80) + Digits(sequenceNumber, 4) + Alpha(addendaTrace, 7);
      }
      else {
        body = Alpha(paymentRelatedInfo, 84) + Alpha(addendaTrace, 7);
      }
      return "7" + Digits(addendaType, 2) + body;
    }

    public string WriteBatchControl() {
      // A stored hash of "123" is parsed and written as "0000000123"; a value longer than 10
      // digits throws in Digits.
      return "8" + Digits(serviceClass, 3) + Digits(entryCount, 6) + Digits(long.Parse(entryHash), 10)
        + Digits(debitTotal, 12) + Digits(creditTotal, 12) + Alpha(merchantNumber, 10) + Alpha(messageAuthCode, 19)
        + "      " + Alpha(bankRoutingNumber, 8) + Digits(batchNumber, 7);
    }

    public string WriteFileControl() {
      // Column widths add up to 55, and the 39 trailing blanks bring the line to 94.
      return "9" + Digits(batchCount, 6) + Digits(blockCount, 6) + Digits(entryCount, 8) + Digits(long.Parse(entryHash), 10)
        + Digits(debitTotal, 12) + Digits(creditTotal, 12) + new string(' ', 39);
    }

    // -- records as XML --
    public string GetFileHeaderXml() {
      return "<FileHeaderRecord>" + Element("BankRoutingNumber", bankRoutingNumber) + Element("MerchantNumber", merchantNumber)
        + Element("FileCreationDate", fileCreationDate) + Element("FileCreationTime", fileCreationTime)
        + Element("FileIdModifier", fileIdModifier) + Element("BankName", bankName) + Element("MerchantName", merchantName)
        + Element("ReferenceCode", referenceCode) + "</FileHeaderRecord>";
    }

    public string GetBatchHeaderXml() {
      return "<BatchHeaderRecord>" + Element("ServiceClass", "" + serviceClass) + Element("MerchantName", merchantName)
        + Element("DiscretionaryData", batchDiscretionaryData) + Element("MerchantNumber", merchantNumber)
        + Element("StandardEntryClass", EntryClasses[entryClass]) + Element("TransactionDesc", transactionDesc)
        + Element("TransactionDate", transactionDate) + Element("EffectiveEntryDate", effectiveEntryDate)
        + Element("SettlementDate", settlementDate) + Element("OriginatorStatusCode", originatorStatusCode)
        + Element("BankRoutingNumber", bankRoutingNumber) + Element("BatchNumber", "" + batchNumber) + "</BatchHeaderRecord>";
    }

    /// <summary>The Detail Record's start tag and fields; the converter closes it after any addenda.</summary>
    public string GetDetailRecordXml() {
      // Only the start tag and fields are returned; no closing tag is added here.
      return "<DetailRecord class=\"" + EntryClasses[entryClass] + "\">" + Element("TransactionType", "" + transactionType)
        + Element("RecipientRoutingNumber", recipientRoutingNumber) + Element("RecipientAccountNumber", recipientAccountNumber)
        + Element("TransactionAmount", "" + transactionAmount) + Element("RecipientId", recipientId)
        + Element("RecipientName", recipientName)
        + (IsPaymentTypeClass() ? Element("RecurringTrans", recurringTrans ? "true" : "false") : Element("DiscretionaryData", discretionaryData))
        + Element("AddendaCount", "" + addendaCount) + Element("TraceNumber", traceNumber);
    }

    public string GetAddendaXml() {
      StringBuilder xml = new StringBuilder("<AddendaRecord class=\"" + EntryClasses[entryClass] + "\">");
      xml.Append(Element("AddendaType", "" + addendaType));
      // Only 98 and 99 get the return fields and only 05 gets SequenceNumber. Every type, IAT
      // types included, gets PaymentRelatedInfo and AddendaTrace.
      if (addendaType == 98 || addendaType == 99) {
        xml.Append(Element("ReturnCode", returnCode)).Append(Element("OriginalTrace", originalTrace));
        if (addendaType == 99) xml.Append(Element("DateOfDeath", dateOfDeath));
        xml.Append(Element("OriginalRoutingNumber", originalRoutingNumber));
      }
      else if (addendaType == 5) {
        xml.Append(Element("SequenceNumber", "" + sequenceNumber));
      }
      xml.Append(Element("PaymentRelatedInfo", paymentRelatedInfo)).Append(Element("AddendaTrace", addendaTrace));
      return xml.Append("</AddendaRecord>").ToString();
    }

    public string GetBatchControlXml() {
      return "<BatchControlRecord>" + Element("ServiceClass", "" + serviceClass) + Element("EntryCount", "" + entryCount)
        + Element("EntryHash", entryHash) + Element("DebitTotal", "" + debitTotal) + Element("CreditTotal", "" + creditTotal)
        + Element("MerchantNumber", merchantNumber) + Element("MessageAuthCode", messageAuthCode)
        + Element("BankRoutingNumber", bankRoutingNumber) + Element("BatchNumber", "" + batchNumber) + "</BatchControlRecord>";
    }

    public string GetFileControlXml() {
      return "<FileControlRecord>" + Element("BatchCount", "" + batchCount) + Element("BlockCount", "" + blockCount)
        + Element("EntryCount", "" + entryCount) + Element("EntryHash", entryHash) + Element("DebitTotal", "" + debitTotal)
        + Element("CreditTotal", "" + creditTotal) + "</FileControlRecord>";
    }

    // -- helpers --
    private bool IsPaymentTypeClass() {
      // Entry class indices 0 and 2 are WEB and TEL.
      return entryClass == 0 || entryClass == 2;
    }

    private bool IsCtx() {
      // Index 8 is CTX.
      return entryClass == 8;
    }

    private string CheckRouting(string value, int minLength, int maxLength) {
      if (!ignoreRoutingFormat) {
        // The length must be between minLength and maxLength and every character a digit. For
        // example, "12345678" passes for the bank (8 to 9) but fails for a recipient (9 to 9).
        bool digits = value.Length >= minLength && value.Length <= maxLength;
        for (int i = 0; digits && i < value.Length; i++) digits = char.IsDigit(value[i]);
        if (!digits) {
          throw new CodedException(-1, "Invalid routing number: " + value + ".");
        }
      }
      return value;
    }

    /// <summary>The field at 1-based position start, trailing blanks removed.</summary>
    private static string Field(string line, int start, int length) {
      // Lines arrive trimmed, so trailing blank fields may be missing.
      if (line.Length < start - 1 + length) {
        // Example: the line "5200" asked for column 2, length 10 is first padded to 11 characters,
        // then yields "200".
        line = line.PadRight(start - 1 + length);
      }
      return line.Substring(start - 1, length).TrimEnd();
    }

    private static int Number(string line, int start, int length) {
      return (int)LongNumber(line, start, length);
    }

    private static long LongNumber(string line, int start, int length) {
      // Trim also drops leading blanks, which Field keeps. NumberStyles.None then accepts only
      // digits, so a sign, inner space or letter throws, while an all-blank field reads as 0.
      string text = Field(line, start, length).Trim();
      long value;
      if (text.Length == 0) return 0;
      if (!long.TryParse(text, NumberStyles.None, CultureInfo.InvariantCulture, out value)) {
        throw new CodedException(-1, "Invalid numeric field: " + text + ".");
      }
      return value;
    }

    private static string Alpha(string value, int length) {
      value = value ?? "";
      // Null becomes blanks; for example, Alpha("ACME", 6) gives "ACME  " and Alpha("ACMECORP", 4)
      // gives "ACME".
      return value.Length >= length ? value.Substring(0, length) : value.PadRight(length);
    }

    private static string Digits(long value, int length) {
      // Example: Digits(42, 5) gives "00042", and Digits(123456, 5) throws because the text is 6
      // long.
      string text = value.ToString(CultureInfo.InvariantCulture).PadLeft(length, '0');
      if (text.Length > length) {
        throw new CodedException(-1, "Value " + value + " does not fit in " + length + " digits.");
      }
      return text;
    }

    private static string Element(string name, string value) {
      // SecurityElement.Escape replaces <, >, &, " and ' with entities so that field text cannot
      // break the XML.
      return "<" + name + ">" + System.Security.SecurityElement.Escape(value) + "</" + name + ">";
    }
  }
}
