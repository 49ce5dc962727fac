/*
 * Converts between fixed-width ACH record text and an XML form in both directions, checking record
 * order and control totals along the way. ConvertToXml reads the input line by line. Each
 * ProcessNextLine call classifies one record through ParseLine, checks that it may follow the
 * record before it, and updates the batch and file counters. It then writes the record's XML
 * together with the tags that open and close the Batches, Batch, DetailRecords and AddendaRecords
 * elements around it. ConvertFromXml pushes XML lines into a MarkupParser whose callbacks drive
 * the reverse path: OnData collects element text, OnResponse marks which record an element belongs
 * to, and OnRequest stores field values and writes each formatted record line when it reaches the
 * record's own element. Both directions share the same counters, totals and entry-hash fields,
 * which every File Header resets, and both run under the SyncObject lock.
 */
using System;
using System.IO;
using System.Web;

namespace PaymentGateway {
/// <summary>
/// The instance passes itself to the MarkupParser it creates in ConvertFromXml. The parser's events
/// then arrive through OnData, OnResponse and OnRequest, which do the work; the remaining interface
/// methods here are empty.
/// </summary>
internal sealed class AchFileConverter : ConverterBase, ITransferEvents, IErrorSink {
  /// <summary>
  /// 0 selects the ACHFile layout and 1 the IATACHFile layout. SetSchemaType keeps namespaceUri and
  /// rootElementName in step with this value, and GetSchemaXml picks its schema text by it.
  /// </summary>
  private int schemaType = 0; // Schema type
  /// <summary>
  /// OpenReader uses inputStream first, then this file name when it is non-empty, and only then the
  /// inline inputData text.
  /// </summary>
  private string inputFile = ""; // Input file name, if file input is specified
  /// <summary>
  /// OpenReader turns this text into bytes with BufferUtil.ToBytes and reads it through a
  /// MemoryStream that supports seeking. ConvertToXml needs that to rewind after its look-ahead.
  /// </summary>
  private string inputData = ""; // Input data, used when neither stream nor file input is specified
  /// <summary>
  /// Written as the xmlns of every root element that ConvertToXml emits. SetSchemaType replaces it,
  /// so a value set through SetNamespaceUri lasts only until the next schema change, including the
  /// automatic one at the start of ConvertToXml.
  /// </summary>
  private string namespaceUri = "http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACH/ACHFile"; // Namespace to use for XML transformation
  private string rootElementName = "ACHFile"; // Element name to use for XML transformation
  /// <summary>
  /// OpenWriter uses outputStream first, then this file name when it is non-empty, and otherwise
  /// writes to a new MemoryStream.
  /// </summary>
  private string outputFile = ""; // Output file name, if file output is specified
  private string tempBuffer = ""; // Temporary buffer
  /// <summary>
  /// Detail and Addenda records both increment this in both directions. The Batch Control's entry
  /// count is compared with it in ConvertToXml and in verify mode 0, or overwritten with it in mode
  /// 1.
  /// </summary>
  private int batchEntryCount = 0; // Count of entries for current batch
  /// <summary>
  /// Loaded from a Detail Record's addenda count and decremented by each Addenda Record. In
  /// ConvertToXml it must be back at zero before another Detail Record or a Batch Control is
  /// accepted.
  /// </summary>
  private int remainingAddenda = 0; // Remaining number of Addenda records for current entry
  /// <summary>
  /// Receives batchEntryCount as each Batch Control is processed, so Addenda Records are included
  /// in it as well.
  /// </summary>
  private int fileEntryCount = 0; // File entry count
  /// <summary>
  /// Updated only after a record has passed its checks and its XML has been written, so a rejected
  /// record does not change which record the next one must follow. It holds the codes set by
  /// ParseLine: 1 for File Header through 6 for File Control, 7 for filler, and 0 before any
  /// record.
  /// </summary>
  private int lastRecordType = 0; // Record type of last Detail Record processed
  /// <summary>
  /// Set through SetRecordType only after the matching Read method has returned. If reading throws,
  /// it still holds the previous record's code.
  /// </summary>
  private int currentRecordType = 0; // Record type of current record
  /// <summary>
  /// 0 compares control records with the computed values, 1 overwrites their counts, totals and
  /// hash (and the block count) with computed values, and 2 writes them as read. Only
  /// ConvertFromXml consults it, and SetVerifyMode accepts no other values.
  /// </summary>
  private int verifyMode = 0; // Ach parser verification mode
  /// <summary>
  /// AddToTotals adds each Detail Record's amount either here or to batchDebitTotal, depending on
  /// its transaction type. Each Batch Header clears both totals.
  /// </summary>
  private long batchCreditTotal = 0; // Credit total for current batch
  private long batchDebitTotal = 0; // Debit total for current batch
  /// <summary>
  /// Sum of the first eight routing-number characters of each Detail Record in the batch. After
  /// every addition it is taken modulo 10000000000, so it never exceeds ten digits.
  /// </summary>
  private long batchEntryHash = 0; // Entry hash for current batch
  /// <summary>
  /// Incremented by every Batch Header and cleared by every File Header, in both conversion
  /// directions.
  /// </summary>
  private long batchCount = 0; // Batch count
  private long fileRecordCount = 0; // File record count
  private long fileCreditTotal = 0; // credit total for file
  private long fileDebitTotal = 0; // debit total for file
  /// <summary>
  /// The batch hashes are added here at each Batch Control and reduced the same way. For example,
  /// 9999999990 plus a batch hash of 25 gives 10000000015, which becomes 15.
  /// </summary>
  private long fileEntryHash = 0; // file entry hash
  /// <summary>
  /// Counts records for the block-count check. A File Header sets it to 1 and each later record
  /// adds one, so when the File Control is checked the count includes that record too.
  /// </summary>
  private long lineCount = 0; // Line count
  /// <summary>
  /// Set by OpenWriter to true for a file this object opened and to the close-streams setting for a
  /// caller's stream. It is not assigned for memory output, where it keeps the false value
  /// CloseStreams leaves after every conversion.
  /// </summary>
  private bool closeWriter = false; // True when the StreamWriter is to be closed afterward
  private IErrorSink errorSink = null; // Reference to parent error sink
  /// <summary>
  /// Replaced, with the old stream closed, each time OpenWriter falls back to memory output. It
  /// therefore holds only the most recent conversion's output.
  /// </summary>
  private System.IO.MemoryStream memoryOutput = null; // Used for containing result
  private System.IO.Stream inputStream = null; // Input stream, if stream input is specified
  private System.IO.Stream outputStream = null; // Output stream, if stream output is specified
  /// <summary>
  /// Created anew by every ConvertFromXml call and set to null when a CodedException ends its read
  /// loop.
  /// </summary>
  private MarkupParser parser = null; // Parser used for reading XML
  /// <summary>
  /// Target of ConvertFromXml. OnRequest and WriteDetailRecord write record lines to it, each ended
  /// with CR LF.
  /// </summary>
  private System.IO.StreamWriter achWriter = null; // StreamWriter used for writing ACH output
  /// <summary>
  /// OnData appends element text here, and OnRequest converts the text and clears the buffer on
  /// every call. A field's value is therefore whatever text arrived since the previous OnRequest.
  /// </summary>
  internal TextBuffer2 recordBuffer = new TextBuffer2(); // Temporary structure for holding parsed XML
  /// <summary>
  /// Record kind of the element being filled, using 1 to 6 as in ParseLine's codes. OnResponse sets
  /// it when a record element is reported. OnRequest resets it to 0 when the record's own element
  /// name comes through, so that record's own text is never stored as a field.
  /// </summary>
  internal int elementKind = 0; // What to make of temp structure
  /// <summary>
  /// True from the start of an AddendaRecords element until the next DetailRecord element is
  /// reported. It tells OnRequest that the enclosing Detail Record was already written when
  /// AddendaRecords began.
  /// </summary>
  private bool inAddendaRecords = false; // Last TAG is AddendaRecords
  // Constructors
  public AchFileConverter(object owner, object state) : base(owner, state) {
    // Constructor
    if (owner is IErrorSink) {
      // The owner is kept here only when it implements IErrorSink; otherwise the field stays null.
      // Both arguments are also passed on to the base constructor.
      errorSink = (IErrorSink)owner;
    }
  }



  // Methods
  protected internal override string RenderOutput(IParameterSource parameter) {
    // Four named settings are handled here, and every other name goes to base.RenderOutput, whose
    // result is returned unchanged. For example, after SetSchemaType(1) a query for SchemaType
    // returns "1", while a set request carrying 1 goes through SetSchemaType and returns an empty
    // string.
    if (parameter.HasName("IgnoreMerchantNumberFormatRestrictions")) {
      // When parameter.IsQuery() is true, the current value is returned as text. Otherwise the value is
      // applied and an empty string is returned.
      if (parameter.IsQuery()) {
        // Concatenating with an empty string gives the bool's text form, "True" or "False".
        return ("" + base.GetIgnoreMerchantFormat());
      }
      SetIgnoreMerchantFormat(parameter.GetBool());
    }
    else if (parameter.HasName("IgnoreRoutingNumberFormatRestrictions")) {
      if (parameter.IsQuery()) {
        return ("" + base.GetIgnoreRoutingFormat());
      }
      SetIgnoreRoutingFormat(parameter.GetBool());
    }
    else if (parameter.HasName("CloseStreamAfterConversion")) {
      if (parameter.IsQuery()) {
        return ("" + base.GetCloseStreams());
      }
      // This flag decides whether CloseStreams closes the reader and whether a caller-supplied
      // output stream is closed. Output files opened by this object are closed either way.
      SetCloseStreams(parameter.GetBool());
    }
    else if (parameter.HasName("SchemaType")) {
      if (parameter.IsQuery()) {
        return ("" + GetSchemaType());
      }
      // An int other than 0 or 1 makes SetSchemaType throw code 202. That exception reaches the
      // caller and leaves the schema type unchanged.
      SetSchemaType(parameter.GetInt());
    }
    else {
      return base.RenderOutput(parameter);
    }
    // Reached only after one of the setters ran, so applying a value yields an empty string.
    return "";
  }

  /* -- Public Properties -- */
  public void SetVerifyMode(int mode) {
    // Only 0, 1 and 2 pass. Any other value throws code -1 before the field is touched, so the
    // current mode stays in place.
    if (!(mode >= 0 && mode <= 2)) {
      throw new CodedException(-1,"Invalid verify mode.");
    }
    verifyMode = mode;
  }

  public void SetNamespaceUri(string uri) {
    namespaceUri = uri;
  }

  /// <summary>
  /// ProcessNextLine uses this name for both the opening and the closing root tag, and
  /// SetSchemaType overwrites it whenever the schema type is set.
  /// </summary>
  public void SetRootElementName(string name) {
    rootElementName = name;
  }

  /* -- Helper Methods -- */
  public int GetVerifyMode() {
    return verifyMode;
  }

  public string GetNamespaceUri() {
    return namespaceUri;
  }

  public string GetRootElementName() {
    return rootElementName;
  }

  // Public Getters for properties
  /* -- Public Getters -- */
  public string GetInputText() {
    // Returns the input file name, not file content. An empty name means OpenReader uses a stream
    // or the inline text instead.
    return inputFile;
  }

  /// <summary>
  /// Returns the inline input text that OpenReader reads when neither an input stream nor an input
  /// file name is set.
  /// </summary>
  public string GetEncodedInput() {
    return inputData;
  }

  public string GetOutputText() {
    return outputFile;
  }

  // Public Setters for properties
  /* -- Public Setters -- */
  public void SetInputText(string value) {
    // An empty name makes OpenReader fall back to the inline text, unless an input stream has been
    // set.
    inputFile = value;
  }

  public void SetEncodedInput(string value) {
    inputData = value;
  }

  /// <summary>
  /// With an empty name and no output stream, the output goes to memory and can be read afterwards
  /// through GetMemoryOutput.
  /// </summary>
  public void SetOutputText(string value) {
    outputFile = value;
  }

  /// <summary>
  /// Decimal text of the file credit total accumulated by the latest conversion, with no padding.
  /// If a conversion stops with an error, the value stays wherever the counting reached.
  /// </summary>
  public string GetFileCreditTotalText() {
    return "" + fileCreditTotal;
  }

  public string GetFileDebitTotalText() {
    return "" + fileDebitTotal;
  }

  /// <summary>
  /// Counts Batch Header records since the most recent File Header, in either conversion direction.
  /// </summary>
  public long GetBatchCount() {
    return batchCount;
  }

  public long GetFileRecordCount() {
    return fileRecordCount;
  }

  /// <summary>
  /// Includes Addenda Records, because they add to the batch entry count just as Detail Records do.
  /// </summary>
  public int GetFileEntryCount() {
    return fileEntryCount;
  }

  /// <summary>
  /// The accumulated file hash as plain decimal text. It is kept below 10000000000 and no leading
  /// zeros are added.
  /// </summary>
  public string GetFileEntryHashText() {
    return "" + fileEntryHash;
  }

  /// <summary>
  /// Returns XSD text for the XML that ConvertToXml writes and ConvertFromXml reads. Schema type 1
  /// gives the IATACHFile layout and any other value the ACHFile layout. The text is rebuilt by
  /// concatenation on every call.
  /// </summary>
  public string GetSchemaXml() {
    if (GetSchemaType() == 1) {
      // Type 1 schema. Compared with the type 0 text, it has different Batch Header fields, a
      // longer RecipientAccountNumber limit (35 instead of 17), AddendaType values 10 to 18, and
      // many optional name, address and routing fields in AddendaRecord.
      return "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
             "<xs:schema id=\"IATACHFile.xsd\" \n" +
             "           targetNamespace=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/IATACHFile\" \n" +
             "           elementFormDefault=\"qualified\" \n" +
             "           xmlns=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/IATACHFile\" \n" +
             "           xmlns:mstns=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/IATACHFile\" \n" +
             "           xmlns:xs=\"http://www.w3.org/2001/XMLSchema\">\n" +
             "\n" +
             "  <xs:simpleType name=\"MerchantNumber\">\n" +
             "    <xs:restriction base=\"xs:string\">\n" +
             "      <xs:length value=\"10\" />\n" +
             "      <xs:pattern value=\"([0-9]){10}\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"ServiceClass\">\n" +
             "    <xs:restriction base=\"xs:string\">\n" +
             "      <xs:pattern value=\"200|220|225\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"BatchNumber\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"9999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"EntryHash\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"9999999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"DebitTotal\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"999999999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"CreditTotal\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"999999999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:element name=\"IATACHFile\">\n" +
             "    <xs:complexType >\n" +
             "      <xs:sequence>\n" +
             "        <xs:element name=\"FileHeaderRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "          <xs:complexType>\n" +
             "            <xs:all>\n" +
             "              <xs:element name=\"BankRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:pattern value=\"([0-9]){9}\" />\n" +
             "                    <xs:length value=\"9\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"MerchantNumber\" type=\"MerchantNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "              <xs:element name=\"FileCreationDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:length value=\"6\" />\n" +
             "                    <xs:pattern value=\"[0-9][0-9][0-1][0-9][0-3][0-9]\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"FileCreationTime\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:length value=\"4\" />\n" +
             "                    <xs:pattern value=\"[0-2][0-9][0-5][0-9]\"/>\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"FileIdModifier\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:length value=\"1\" />\n" +
             "                    <xs:pattern value=\"[0-9A-Z]\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"BankName\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:maxLength value=\"23\" />\n" +
             "                    <xs:minLength value=\"0\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"MerchantName\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:maxLength value=\"23\" />\n" +
             "                    <xs:minLength value=\"0\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"ReferenceCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:maxLength value=\"8\" />\n" +
             "                    <xs:minLength value=\"0\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "            </xs:all>\n" +
             "          </xs:complexType>\n" +
             "        </xs:element>\n" +
             "        <xs:element name=\"Batches\" minOccurs=\"1\" maxOccurs=\"unbounded\">\n" +
             "          <xs:complexType>\n" +
             "            <xs:sequence>\n" +
             "              <xs:element name=\"Batch\" minOccurs=\"1\" maxOccurs=\"unbounded\">\n" +
             "                <xs:complexType>\n" +
             "                  <xs:sequence>\n" +
             "                    <xs:element name=\"BatchHeaderRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                      <xs:complexType>\n" +
             "                        <xs:all>\n" +
             "                          <xs:element name=\"ServiceClass\" type=\"ServiceClass\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"IATIndicator\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"16\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"ForeignExchangeIndicator\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"2\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"ForeignExchangeReferenceIndicator\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:pattern value=\"[0-9]\" />\n" +
             "                                <xs:length value=\"1\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"ForeignExchangeReference\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"15\" />\n" +
             "                                <xs:minLength value=\"1\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"DestinationCountryCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"2\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"OriginatorID\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"10\" />\n" +
             "                                <xs:pattern value=\"([0-9A-Z]){10}\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"StandardEntryClass\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"3\" />\n" +
             "                                <xs:pattern value=\"([A-Z]){3}\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"CompanyDesc\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"10\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"OriginatingCurrencyCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"3\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"DestinationCurrencyCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"3\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"EffectiveEntryDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:pattern value=\"[0-9][0-9][0-1][0-9][0-3][0-9]\" />\n" +
             "                                <xs:length value=\"6\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"SettlementDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                                <xs:maxLength value=\"3\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"OriginatorStatusCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:pattern value=\"[0-9A-Za-z]\" />\n" +
             "                                <xs:maxLength value=\"1\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BankRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"8\" />\n" +
             "                                <xs:pattern value=\"([0-9])*\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BatchNumber\" type=\"BatchNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                        </xs:all>\n" +
             "                      </xs:complexType>\n" +
             "                    </xs:element>\n" +
             "                    <xs:element name=\"DetailRecords\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                      <xs:complexType>\n" +
             "                        <xs:sequence>\n" +
             "                          <xs:element name=\"DetailRecord\" minOccurs=\"1\" maxOccurs=\"unbounded\">\n" +
             "                            <xs:complexType>\n" +
             "                              <xs:all>\n" +
             "                                <xs:element name=\"TransactionType\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:int\">\n" +
             "                                      <xs:maxInclusive value=\"99\" />\n" +
             "                                      <xs:minInclusive value=\"0\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecipientRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:length value=\"9\" />\n" +
             "                                      <xs:pattern value=\"([0-9]){9}\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecipientAccountNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:maxLength value=\"35\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"AddendaCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:int\">\n" +
             "                                      <xs:minInclusive value=\"0\" />\n" +
             "                                      <xs:maxInclusive value=\"9999\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"TraceNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:length value=\"15\" />\n" +
             "                                      <xs:pattern value=\"([0-9]){15}\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"TransactionAmount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:long\">\n" +
             "                                      <xs:maxInclusive value=\"9999999999\" />\n" +
             "                                      <xs:minInclusive value=\"0\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"GatewayScreeningIndicator\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:maxLength value=\"1\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"SecondaryScreeningIndicator\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:maxLength value=\"1\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"AddendaRecords\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                  <xs:complexType>\n" +
             "                                    <xs:sequence>\n" +
             "                                      <xs:element name=\"AddendaRecord\" minOccurs=\"1\" maxOccurs=\"9999\">\n" +
             "                                        <xs:complexType>\n" +
             "                                          <xs:all>\n" +
             "                                            <xs:element name=\"AddendaType\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:int\">\n" +
             "                                                  <xs:pattern value=\"10|11|12|13|14|15|16|17|18\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"SequenceNumber\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:int\">\n" +
             "                                                  <xs:minInclusive value=\"1\" />\n" +
             "                                                  <xs:maxInclusive value=\"9999\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"TransactionType\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"3\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"PaymentAmount\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:long\">\n" +
             "                                                  <xs:maxInclusive value=\"999999999999999999\" />\n" +
             "                                                  <xs:minInclusive value=\"0\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ForeignTrace\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"0\" />\n" +
             "                                                  <xs:maxLength value=\"22\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"RecipientName\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatorName\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatorStreetAddress\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatorCityState\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatorCountryZipCode\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatingName\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatingRoutingQualifier\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"2\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatingRouting\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginatingCountryCode\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"3\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceivingName\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceivingRoutingQualifier\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"2\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceivingRouting\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceivingCountryCode\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"3\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceiverID\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"15\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceiverStreetAddress\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceiverCityState\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReceiverCountryZipCode\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"PaymentInfo\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"0\" />\n" +
             "                                                  <xs:maxLength value=\"80\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ForeignBankName\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ForeignBankRoutingQualifier\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"2\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ForeignBankRouting\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"35\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ForeignBankCountryCode\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"1\" />\n" +
             "                                                  <xs:maxLength value=\"3\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                          </xs:all>\n" +
             "                                          <xs:attribute name=\"class\">\n" +
             "                                            <xs:simpleType>\n" +
             "                                              <xs:restriction base=\"xs:string\">\n" +
             "                                                <xs:length value=\"3\" />\n" +
             "                                                <xs:pattern value=\"([A-Z]){3}\" />\n" +
             "                                              </xs:restriction>\n" +
             "                                            </xs:simpleType>\n" +
             "                                          </xs:attribute>\n" +
             "                                        </xs:complexType>\n" +
             "                                      </xs:element>\n" +
             "                                    </xs:sequence>\n" +
             "                                  </xs:complexType>\n" +
             "                                </xs:element>\n" +
             "                              </xs:all>\n" +
             "                              <xs:attribute name=\"class\">\n" +
             "                                <xs:simpleType>\n" +
             "                                  <xs:restriction base=\"xs:string\">\n" +
             "                                    <xs:length value=\"3\" />\n" +
             "                                    <xs:pattern value=\"([A-Z]){3}\" />\n" +
             "                                  </xs:restriction>\n" +
             "                                </xs:simpleType>\n" +
             "                              </xs:attribute>\n" +
             "                            </xs:complexType>\n" +
             "                          </xs:element>\n" +
             "                        </xs:sequence>\n" +
             "                      </xs:complexType>\n" +
             "                    </xs:element>\n" +
             "                    <xs:element name=\"BatchControlRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                      <xs:complexType>\n" +
             "                        <xs:all>\n" +
             "                          <xs:element name=\"ServiceClass\" type=\"ServiceClass\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"EntryCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:long\">\n" +
             "                                <xs:maxInclusive value=\"999999\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"EntryHash\" type=\"EntryHash\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"DebitTotal\" type=\"DebitTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"CreditTotal\" type=\"CreditTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"MerchantNumber\" type=\"MerchantNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"MessageAuthCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"19\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BankRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:minLength value=\"8\" />\n" +
             "                                <xs:maxLength value=\"9\" />\n" +
             "                                <xs:pattern value=\"([0-9])*\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BatchNumber\" type=\"BatchNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                        </xs:all>\n" +
             "                      </xs:complexType>\n" +
             "                    </xs:element>\n" +
             "                  </xs:sequence>\n" +
             "                </xs:complexType>\n" +
             "              </xs:element>\n" +
             "            </xs:sequence>\n" +
             "          </xs:complexType>\n" +
             "        </xs:element>\n" +
             "        <xs:element name=\"FileControlRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "          <xs:complexType>\n" +
             "            <xs:all>\n" +
             "              <xs:element name=\"BatchCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:long\">\n" +
             "                    <xs:maxInclusive value=\"999999\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"BlockCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:long\">\n" +
             "                    <xs:maxInclusive value=\"999999\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"EntryCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:long\">\n" +
             "                    <xs:maxInclusive value=\"99999999\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"EntryHash\" type=\"EntryHash\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "              <xs:element name=\"DebitTotal\" type=\"DebitTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "              <xs:element name=\"CreditTotal\" type=\"CreditTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "            </xs:all>\n" +
             "          </xs:complexType>\n" +
             "        </xs:element>\n" +
             "      </xs:sequence>\n" +
             "    </xs:complexType>\n" +
             "  </xs:element>\n" +
             "</xs:schema>";
    }
    else {
      // Type 0 schema. Element names here, such as RecipientId, RecurringTrans, DiscretionaryData,
      // ReturnCode and OriginalTrace, are the names that OnRequest maps onto setters.
      return "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
             "<xs:schema id=\"ACHFile.xsd\" \n" +
             "           targetNamespace=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACHFile\" \n" +
             "           elementFormDefault=\"qualified\" \n" +
             "           xmlns=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACHFile\" \n" +
             "           xmlns:mstns=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACHFile\" \n" +
             "           xmlns:xs=\"http://www.w3.org/2001/XMLSchema\">\n" +
             "\n" +
             "  <xs:simpleType name=\"MerchantNumber\">\n" +
             "    <xs:restriction base=\"xs:string\">\n" +
             "      <xs:length value=\"10\" />\n" +
             "      <xs:pattern value=\"([0-9]){10}\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"ServiceClass\">\n" +
             "    <xs:restriction base=\"xs:string\">\n" +
             "      <xs:pattern value=\"200|220|225\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"BatchNumber\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"9999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"EntryHash\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"9999999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"DebitTotal\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"999999999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:simpleType name=\"CreditTotal\">\n" +
             "    <xs:restriction base=\"xs:long\">\n" +
             "      <xs:maxInclusive value=\"999999999999\" />\n" +
             "    </xs:restriction>\n" +
             "  </xs:simpleType>\n" +
             "\n" +
             "  <xs:element name=\"ACHFile\">\n" +
             "    <xs:complexType >\n" +
             "      <xs:sequence>\n" +
             "        <xs:element name=\"FileHeaderRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "          <xs:complexType>\n" +
             "            <xs:all>\n" +
             "              <xs:element name=\"BankRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:pattern value=\"([0-9]){9}\" />\n" +
             "                    <xs:length value=\"9\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"MerchantNumber\" type=\"MerchantNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "              <xs:element name=\"FileCreationDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:length value=\"6\" />\n" +
             "                    <xs:pattern value=\"[0-9][0-9][0-1][0-9][0-3][0-9]\" />                    \n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"FileCreationTime\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:length value=\"4\" />\n" +
             "                    <xs:pattern value=\"[0-2][0-9][0-5][0-9]\"/>                    \n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"FileIdModifier\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:length value=\"1\" />\n" +
             "                    <xs:pattern value=\"[0-9A-Z]\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"BankName\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:maxLength value=\"23\" />\n" +
             "                    <xs:minLength value=\"0\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"MerchantName\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:maxLength value=\"23\" />\n" +
             "                    <xs:minLength value=\"0\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"ReferenceCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:string\">\n" +
             "                    <xs:maxLength value=\"8\" />\n" +
             "                    <xs:minLength value=\"0\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "            </xs:all>\n" +
             "          </xs:complexType>\n" +
             "        </xs:element>\n" +
             "        <xs:element name=\"Batches\" minOccurs=\"1\" maxOccurs=\"unbounded\">\n" +
             "          <xs:complexType>\n" +
             "            <xs:sequence>\n" +
             "              <xs:element name=\"Batch\" minOccurs=\"1\" maxOccurs=\"unbounded\">\n" +
             "                <xs:complexType>\n" +
             "                  <xs:sequence>\n" +
             "                    <xs:element name=\"BatchHeaderRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                      <xs:complexType>\n" +
             "                        <xs:all>\n" +
             "                          <xs:element name=\"ServiceClass\" type=\"ServiceClass\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"MerchantName\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"16\" />\n" +
             "                                <xs:minLength value=\"1\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"DiscretionaryData\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"20\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"MerchantNumber\" type=\"MerchantNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"StandardEntryClass\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:length value=\"3\" />\n" +
             "                                <xs:pattern value=\"([A-Z]){3}\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"TransactionDesc\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"10\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"TransactionDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"6\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"EffectiveEntryDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">                                \n" +
             "                                <xs:pattern value=\"[0-9][0-9][0-1][0-9][0-3][0-9]\" />\n" +
             "                                <xs:length value=\"6\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"SettlementDate\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                                <xs:maxLength value=\"3\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"OriginatorStatusCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:pattern value=\"[0-9A-Za-z]\" />\n" +
             "                                <xs:maxLength value=\"1\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BankRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:minLength value=\"8\" />\n" +
             "                                <xs:maxLength value=\"9\" />\n" +
             "                                <xs:pattern value=\"([0-9])*\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BatchNumber\" type=\"BatchNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                        </xs:all>\n" +
             "                      </xs:complexType>\n" +
             "                    </xs:element>\n" +
             "                    <xs:element name=\"DetailRecords\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                      <xs:complexType>\n" +
             "                        <xs:sequence>\n" +
             "                          <xs:element name=\"DetailRecord\" minOccurs=\"1\" maxOccurs=\"unbounded\">\n" +
             "                            <xs:complexType>\n" +
             "                              <xs:all>\n" +
             "                                <xs:element name=\"TransactionType\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:int\">\n" +
             "                                      <xs:maxInclusive value=\"99\" />\n" +
             "                                      <xs:minInclusive value=\"0\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecipientRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:length value=\"9\" />\n" +
             "                                      <xs:pattern value=\"([0-9]){9}\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecipientAccountNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:maxLength value=\"17\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecipientId\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:maxLength value=\"15\" />\n" +
             "                                      <xs:minLength value=\"0\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecipientName\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:maxLength value=\"22\" />\n" +
             "                                      <xs:minLength value=\"1\" />\n" +
             "                                    </xs:restriction>\n" +
             "\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"RecurringTrans\" minOccurs=\"0\" maxOccurs=\"1\" type=\"xs:boolean\" />\n" +
             "                                <xs:element name=\"DiscretionaryData\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:minLength value=\"0\" />\n" +
             "                                      <xs:maxLength value=\"2\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"AddendaCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:int\">\n" +
             "                                      <xs:minInclusive value=\"0\" />\n" +
             "                                      <xs:maxInclusive value=\"9999\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"TraceNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:string\">\n" +
             "                                      <xs:length value=\"15\" />\n" +
             "                                      <xs:pattern value=\"([0-9]){15}\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"TransactionAmount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                  <xs:simpleType>\n" +
             "                                    <xs:restriction base=\"xs:long\">\n" +
             "                                      <xs:maxInclusive value=\"9999999999\" />\n" +
             "                                      <xs:minInclusive value=\"0\" />\n" +
             "                                    </xs:restriction>\n" +
             "                                  </xs:simpleType>\n" +
             "                                </xs:element>\n" +
             "                                <xs:element name=\"AddendaRecords\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                  <xs:complexType>\n" +
             "                                    <xs:sequence>\n" +
             "                                      <xs:element name=\"AddendaRecord\" minOccurs=\"1\" maxOccurs=\"9999\">\n" +
             "                                        <xs:complexType>\n" +
             "                                          <xs:all>\n" +
             "                                            <xs:element name=\"AddendaType\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:int\">\n" +
             "                                                  <xs:pattern value=\"2|5|98|99\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"SequenceNumber\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:int\">\n" +
             "                                                  <xs:minInclusive value=\"1\" />\n" +
             "                                                  <xs:maxInclusive value=\"9999\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"PaymentRelatedInfo\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:minLength value=\"0\" />\n" +
             "                                                  <xs:maxLength value=\"80\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"AddendaTrace\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:maxLength value=\"15\" />\n" +
             "                                                  <xs:minLength value=\"7\" />\n" +
             "                                                  <xs:pattern value=\"([0-9])*\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"ReturnCode\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"3\" />\n" +
             "                                                  <xs:pattern value=\"([0-9A-Z]){3}\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginalTrace\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"15\" />\n" +
             "                                                  <xs:pattern value=\"([0-9]){15}\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"DateOfDeath\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:maxLength value=\"6\" />\n" +
             "                                                  <xs:minLength value=\"0\" />\n" +
             "                                                  <xs:pattern value=\"([00-99][01-12][01-31])|( )*\">\n" +
             "                                                  </xs:pattern>\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                            <xs:element name=\"OriginalRoutingNumber\" minOccurs=\"0\" maxOccurs=\"1\">\n" +
             "                                              <xs:simpleType>\n" +
             "                                                <xs:restriction base=\"xs:string\">\n" +
             "                                                  <xs:length value=\"8\" />\n" +
             "                                                  <xs:pattern value=\"([0-9]){8}\" />\n" +
             "                                                </xs:restriction>\n" +
             "                                              </xs:simpleType>\n" +
             "                                            </xs:element>\n" +
             "                                          </xs:all>\n" +
             "                                          <xs:attribute name=\"class\">\n" +
             "                                            <xs:simpleType>\n" +
             "                                              <xs:restriction base=\"xs:string\">\n" +
             "                                                <xs:length value=\"3\" />\n" +
             "                                                <xs:pattern value=\"([A-Z]){3}\" />\n" +
             "                                              </xs:restriction>\n" +
             "                                            </xs:simpleType>\n" +
             "                                          </xs:attribute>\n" +
             "                                        </xs:complexType>\n" +
             "                                      </xs:element>\n" +
             "                                    </xs:sequence>\n" +
             "                                  </xs:complexType>\n" +
             "                                </xs:element>\n" +
             "                              </xs:all>\n" +
             "                              <xs:attribute name=\"class\">\n" +
             "                                <xs:simpleType>\n" +
             "                                  <xs:restriction base=\"xs:string\">\n" +
             "                                    <xs:length value=\"3\" />\n" +
             "                                    <xs:pattern value=\"([A-Z]){3}\" />\n" +
             "                                  </xs:restriction>\n" +
             "                                </xs:simpleType>\n" +
             "                              </xs:attribute>\n" +
             "                            </xs:complexType>\n" +
             "                          </xs:element>\n" +
             "                        </xs:sequence>\n" +
             "                      </xs:complexType>\n" +
             "                    </xs:element>\n" +
             "                    <xs:element name=\"BatchControlRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                      <xs:complexType>\n" +
             "                        <xs:all>\n" +
             "                          <xs:element name=\"ServiceClass\" type=\"ServiceClass\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"EntryCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:long\">\n" +
             "                                <xs:maxInclusive value=\"999999\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"EntryHash\" type=\"EntryHash\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"DebitTotal\" type=\"DebitTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"CreditTotal\" type=\"CreditTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"MerchantNumber\" type=\"MerchantNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                          <xs:element name=\"MessageAuthCode\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:maxLength value=\"19\" />\n" +
             "                                <xs:minLength value=\"0\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BankRoutingNumber\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                            <xs:simpleType>\n" +
             "                              <xs:restriction base=\"xs:string\">\n" +
             "                                <xs:minLength value=\"8\" />\n" +
             "                                <xs:maxLength value=\"9\" />\n" +
             "                                <xs:pattern value=\"([0-9])*\" />\n" +
             "                              </xs:restriction>\n" +
             "                            </xs:simpleType>\n" +
             "                          </xs:element>\n" +
             "                          <xs:element name=\"BatchNumber\" type=\"BatchNumber\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "                        </xs:all>\n" +
             "                      </xs:complexType>\n" +
             "                    </xs:element>\n" +
             "                  </xs:sequence>\n" +
             "                </xs:complexType>\n" +
             "              </xs:element>\n" +
             "            </xs:sequence>\n" +
             "          </xs:complexType>\n" +
             "        </xs:element>\n" +
             "        <xs:element name=\"FileControlRecord\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "          <xs:complexType>\n" +
             "            <xs:all>\n" +
             "              <xs:element name=\"BatchCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:long\">\n" +
             "                    <xs:maxInclusive value=\"999999\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"BlockCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:long\">\n" +
             "                    <xs:maxInclusive value=\"999999\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"EntryCount\" minOccurs=\"1\" maxOccurs=\"1\">\n" +
             "                <xs:simpleType>\n" +
             "                  <xs:restriction base=\"xs:long\">\n" +
             "                    <xs:maxInclusive value=\"99999999\" />\n" +
             "                  </xs:restriction>\n" +
             "                </xs:simpleType>\n" +
             "              </xs:element>\n" +
             "              <xs:element name=\"EntryHash\" type=\"EntryHash\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "              <xs:element name=\"DebitTotal\" type=\"DebitTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "              <xs:element name=\"CreditTotal\" type=\"CreditTotal\" minOccurs=\"1\" maxOccurs=\"1\" />\n" +
             "            </xs:all>\n" +
             "          </xs:complexType>\n" +
             "        </xs:element>\n" +
             "      </xs:sequence>\n" +
             "    </xs:complexType>\n" +
             "  </xs:element>\n" +
             "</xs:schema>";
    }
  }

  /// <summary>
  /// Decodes the latest memory output with BufferUtil.GetString, and returns an empty string when
  /// no conversion has written to memory yet. MemoryStream.ToArray also works on a closed stream,
  /// so the result can be read after the conversion has finished.
  /// </summary>
  public string GetMemoryOutput() {
    return (memoryOutput == null) ? "" : BufferUtil.GetString(memoryOutput.ToArray());
  }

  /// <summary>
  /// The value passes through CheckRange, given 8 and a label, before being stored. The codes used
  /// in this file are 0 to 7.
  /// </summary>
  private void SetRecordType(int recordType) {
    currentRecordType = CheckRange(recordType, 8, "Record Type");
  }

  private int GetRecordType() {
    return currentRecordType;
  }

  public int GetSchemaType() {
    return schemaType;
  }

  /// <summary>
  /// Each valid type first sets its namespace and root element name and only then updates
  /// schemaType. An invalid value throws code 202 before anything changes.
  /// </summary>
  public void SetSchemaType(int type) {
    if (type == 0) {
      SetNamespaceUri("http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACH/ACHFile");
      SetRootElementName("ACHFile");
    }
    else if (type == 1) {
      SetNamespaceUri("http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACH/IATACHFile");
      SetRootElementName("IATACHFile");
    }
    else {
      throw new CodedException(202, "Invalid SchemaType specified.");
    }
    schemaType = type;
  }

  /// <summary>
  /// Returns the converter to schema 0, verify mode 0, record type 0 and zeroed counters and
  /// totals. It drops the input and output stream references without closing them, keeps the input
  /// and output file names and the inline text, and calls base.ResetState last.
  /// </summary>
  public override void ResetState() {
    SetSchemaType(0);
    SetVerifyMode(0);
    SetRecordType(0);
    batchEntryCount = 0;
    batchEntryHash = 0;
    batchDebitTotal = 0;
    batchCreditTotal = 0;
    batchCount = 0;
    fileRecordCount = 0;
    fileEntryCount = 0;
    fileEntryHash = 0;
    fileDebitTotal = 0;
    fileCreditTotal = 0;
    lineCount = 0;
    lastRecordType = 0;
    remainingAddenda = 0;
    lineCount = 0;
    inputStream = null;
    outputStream = null;

    base.ResetState();
  }

  /// <summary>
  /// Builds the reader from inputStream when one is set, else from the named file through
  /// FileByteStream, else from inputData. An IOException raised while opening becomes
  /// CodedException -1 carrying its message; other exceptions pass through unchanged.
  /// </summary>
  private System.IO.StreamReader OpenReader(System.IO.StreamReader reader) {
    try {
      // Create StreamReader as necessary
      if (inputStream != null) {
        reader = new System.IO.StreamReader(inputStream);
      }
      else if (inputFile.Length > 0) {
        System.IO.Stream fileStream = new FileByteStream(inputFile);
        reader = new System.IO.StreamReader(fileStream);
      }
      else {
        // This MemoryStream is read-only but can seek. ConvertToXml relies on that when it rewinds
        // to the first line after its look-ahead.
        reader = new System.IO.StreamReader(new System.IO.MemoryStream(BufferUtil.ToBytes(inputData), false));
      }
      return reader;
    }
    catch (System.IO.IOException ex) {
      throw new CodedException(-1, CodedException.GetMessage(ex));
    }
  }

  /// <summary>
  /// Chooses the output target with the same order of precedence as OpenReader. It also records in
  /// closeWriter whether CloseStreams should close this writer afterward.
  /// </summary>
  private System.IO.StreamWriter OpenWriter(System.IO.StreamWriter writer) {
    try {
      // Create StreamWriter from file
      if (outputStream != null) {
        writer = new System.IO.StreamWriter(outputStream);
        // For a caller's stream, base.GetCloseStreams() decides whether the stream is closed afterward. A file
        // this object opened is always closed.
        closeWriter = base.GetCloseStreams();
      }
      else if (outputFile.Length > 0) {
        System.IO.Stream fileStream = new FileWriteStream(outputFile);
        writer = new System.IO.StreamWriter(fileStream);
        closeWriter = true;
      }
      else {
        // A previous memory result is closed and replaced here, so GetMemoryOutput only ever shows
        // the most recent run.
        if (memoryOutput != null) {
          memoryOutput.Close();
        }
        writer = new System.IO.StreamWriter(memoryOutput = new System.IO.MemoryStream());
      }
      return writer;
    }
    catch (System.IO.IOException ex) {
      throw new CodedException(-1, CodedException.GetMessage(ex));
    }
  }

  /// <summary>
  /// Called from the finally blocks of both conversion methods, so it runs after success, at end of
  /// input and on errors alike. Only an IOException from Close is swallowed; any other exception
  /// from Close propagates.
  /// </summary>
  private void CloseStreams(System.IO.StreamReader reader, System.IO.StreamWriter writer) {
    // Clean up
    if (base.GetCloseStreams()) {
      try {
        // The reader is closed whenever the close-streams setting is on, whether it wraps a
        // caller's stream, a file or the inline text.
        reader.Close();
      }
      catch (System.IO.IOException) {
      }
    }
    if (closeWriter) {
      try {
        writer.Close();
      }
      catch (System.IO.IOException) {
      }
    }
    // Reset so that a later conversion writing to memory does not inherit a true value left by a
    // file or stream run.
    closeWriter = false;
  }

  // Process a single line from the ACH input
  private void ParseLine(string line) {
    // Check if we have any text to process
    if (line == null || line.Length == 0) {
      // ProcessNextLine skips empty lines, but a line of only spaces becomes empty after Trim and
      // ends up here with code -1.
      throw new CodedException(-1, "No data to parse.");
    }
    // Only the first character selects the record kind. The stored codes differ from the leading
    // digits: a line starting with '5' becomes code 2, and one starting with '8' becomes code 5.
    switch (line[0]) {
      // File Header Record
      case '1':
        // The Read method runs before SetRecordType. If it throws, the current record type still
        // shows the previous record.
        ReadFileHeader(line);
        SetRecordType(1);
        break;
      // Batch Header Record
      case '5':
        ReadBatchHeader(line);
        SetRecordType(2);
        break;
      // Detail Entry Record
      case '6':
        ReadEntryDetail(line);
        SetRecordType(3);
        break;
      // Addenda Record
      case '7':
        ReadAddenda(line);
        SetRecordType(4);
        break;
      // Batch Control Record
      case '8':
        ReadBatchControl(line);
        SetRecordType(5);
        break;
      // File Control Record
      case '9':
        // Distinguising "filler record" from "File Control record":
        // The filler records are made up of exactly all '9's,
        // so parsing these records as File Control records yields
        // 0 for all numeric fields.
        // If the record consists entirely only of '9's then it is probably
        // a filler record.
        if (line.Equals("9999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999")) {
          // Code 7 marks a filler line. It produces no XML and ProcessNextLine accepts it only
          // after a File Control or another filler.
          SetRecordType(7);
        }
        else {
          ReadFileControl(line);
          SetRecordType(6);
        }
        break;
      default:
        // Any other first character, including '0' or a letter, throws code -1. ConvertToXml then
        // adds a line count to the message.
        throw new CodedException(-1, "Invalid or unsupported record format.");
    }
  }

  /// <summary>
  /// Maps the record codes used by ParseLine back to text; callers append CR LF themselves. For
  /// code 7 the filler line is returned directly rather than built from fields.
  /// </summary>
  private string FormatRecord(int recordType) {
    switch (recordType) {
      case 1:
        return WriteFileHeader();
      case 2:
        return WriteBatchHeader();
      case 3:
        return WriteEntryDetail();
      case 4:
        return WriteAddenda();
      case 5:
        return WriteBatchControl();
      case 6:
        return WriteFileControl();
      case 7:
        return "9999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999";
      default:
        throw new CodedException(-1, "Invalid or unsupported Record Type.");
    }
  }

  /// <summary>
  /// Uses the same code mapping for XML. Filler returns empty text, so a filler line adds nothing
  /// to the XML output.
  /// </summary>
  private string GetCurrentRecordXml() {
    switch (GetRecordType()) {
      case 1:
        return GetFileHeaderXml();
      case 2:
        return GetBatchHeaderXml();
      case 3:
        return GetDetailRecordXml();
      case 4:
        return GetAddendaXml();
      case 5:
        return GetBatchControlXml();
      case 6:
        return GetFileControlXml();
      case 7:
        return "";
      default:
        throw new CodedException(-1, "Invalid or unsupported Record Type.");
    }
  }

  /// <summary>
  /// A stream set here takes precedence over the input file name and the inline text. It stays set
  /// until ResetState clears the reference.
  /// </summary>
  public void SetInputStream(System.IO.Stream stream) {
    inputStream = stream;
  }

  /// <summary>
  /// A stream set here takes precedence over the output file name. Whether it is closed after
  /// conversion follows the close-streams setting.
  /// </summary>
  public void SetOutputStream(System.IO.Stream stream) {
    outputStream = stream;
  }

  /*
   * Reads the next record from the input stream, checks it and writes it to the output stream as XML.
   */
  private void ProcessNextLine(System.IO.StreamReader reader, System.IO.StreamWriter writer) {
    try {
      // Skip empty lines; the end of the input is reported with code 555
      string line = "";
      do {
        // ReadLine returns null only at end of input. That becomes code 555, which ConvertToXml
        // treats as normal completion rather than an error.
        line = reader.ReadLine();
        if (line == null) {
          throw new CodedException(555, "Reached the end of the input stream.");
        }
      }
      while (line.Length == 0);
      // Process the line we just read
      ParseLine(line.Trim());
      // Increment line counter
      lineCount++;
      // Perform some error checking and write to output.
      switch (GetRecordType()) {
        // File Header Record
        case 1:
          // A File Header may start the input or follow a File Control or filler line. Several
          // files may therefore appear in one input, and each produces its own root element in the
          // output.
          if (!(lastRecordType == 0 || lastRecordType == 6 || lastRecordType == 7)) {
            throw new CodedException(-1, "File Header Record out of sequence.");
          }
          // All batch and file counters restart here. lineCount is set to 1 so that it counts this
          // header itself, replacing the increment made just above.
          batchEntryCount = 0;
          batchEntryHash = 0;
          batchDebitTotal = 0;
          batchCreditTotal = 0;
          batchCount = 0;
          fileRecordCount = 0;
          fileEntryCount = 0;
          fileEntryHash = 0;
          fileDebitTotal = 0;
          fileCreditTotal = 0;
          lineCount = 1;
          remittanceIndex = 0;
          correspondentIndex = 0;
          // The root element, this header's XML and the Batches opening tag are written together.
          // Batches closes only at the File Control, and the root element right after it.
          writer.Write("<" + GetRootElementName() + " xmlns=\"" + GetNamespaceUri() + "\">\n");
          writer.Write(GetCurrentRecordXml() + "\n");
          writer.Write("<Batches>\n");
          break;
        // Batch Header Record
        case 2:
          // A Batch Header must follow the File Header or a Batch Control. A Batch Header straight
          // after a Detail or Addenda Record is rejected.
          if (lastRecordType != 1 && lastRecordType != 5) {
            throw new CodedException(-1, "Batch Header Record out of sequence.");
          }
          batchEntryCount = 0;
          batchEntryHash = 0;
          batchDebitTotal = 0;
          batchCreditTotal = 0;
          batchCount++;
          // Batch and DetailRecords open here and close when the matching Batch Control is
          // processed.
          writer.Write("<Batch>\n");
          writer.Write(GetCurrentRecordXml() + "\n");
          writer.Write("<DetailRecords>\n");
          break;
        // Detail Record
        case 3:
          // A Detail Record may directly follow a Batch Header, another Detail Record or an
          // Addenda Record.
          if (!(lastRecordType == 3 || lastRecordType == 4 || lastRecordType == 2)) {
            throw new CodedException(-1, "Detail Record out of sequence.");
          }
          // The previous Detail Record announced addenda through GetAddendaCount(). A new Detail Record before
          // all of them have arrived breaks the count.
          if (remainingAddenda != 0) {
            throw new CodedException(-1, "Detail Record out of sequence: Expecting Addenda Record.");
          }
          batchEntryCount++;
          // The value from GetAddendaCount() is the number of Addenda Records that must follow before the next
          // Detail or Batch Control Record.
          remainingAddenda = GetAddendaCount();
          AddToTotals();
          // The first eight characters of GetRecipientRoutingNumber() are parsed as a number and added to the batch hash.
          // Non-digit characters there make long.Parse throw a FormatException rather than a
          // CodedException.
          batchEntryHash += long.Parse(BufferUtil.Substring(GetRecipientRoutingNumber(), 0, 8));
          // Keeps the hash within ten digits. With batchEntryHash at 9999999999 and a routing
          // number starting 12345678, the sum 10012345677 becomes 12345677.
          batchEntryHash %= 10000000000L;
          // Detail XML is written without a trailing newline. The DetailRecord closing tag is
          // written right after it when no addenda follow, or after the last addenda otherwise, so
          // addenda nest inside their Detail Record.
          writer.Write(GetCurrentRecordXml());
          if (GetAddendaCount() > 0)
            writer.Write("\n<AddendaRecords>\n");
          else
            writer.Write("</DetailRecord>\n");
          break;
        // Addenda Record
        case 4:
          // An Addenda Record must come right after its Detail Record or after another Addenda
          // Record of the same detail.
          if (lastRecordType != 3 && lastRecordType != 4) {
            throw new CodedException(-1, "Addenda Record out of sequence.");
          }
          // After a Detail Record announcing 2 addenda, the first Addenda Record leaves
          // remainingAddenda at 1 and the second at 0. A third one is then rejected here.
          if (remainingAddenda == 0) {
            throw new CodedException(-1, "Addenda Record out of sequence: Previous Detail Record did not indicate Addenda record(s) would follow.");
          }
          // Addenda Records count as entries too, so a Detail Record with two Addenda Records adds
          // 3 to the batch entry count.
          batchEntryCount++;
          remainingAddenda--;
          // Check for proper trace number
          if (GetAddendaType() == 99 || GetAddendaType() == 98) {
            if (!GetTraceNumber().Equals(GetAddendaTrace())) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 10) {
            // The comparison uses the last seven characters of GetTraceNumber(). If GetTraceNumber() is shorter than seven
            // characters, the start index goes negative.
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 11) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 12) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 13) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 14) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 15) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 16) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 17) {
            // Types 17 and 18 compare against values built from remittanceIndex and correspondentIndex. Both are reset to 0
            // at each File Header, both here and in OnRequest.
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetRemittanceTrace(remittanceIndex)))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else if (GetAddendaType() == 18) {
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetCorrespondentTrace(correspondentIndex)))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          else {
            // For a trace number of 091000010000123, the last seven characters 0000123 must equal
            // GetAddendaTrace() for any addenda type not handled above.
            if (!(BufferUtil.Substring(GetTraceNumber(), GetTraceNumber().Length - 7, GetTraceNumber().Length).Equals(GetAddendaTrace()))) {
              throw new CodedException(-1, "Detail Record and Addenda Record trace numbers do not match.");
            }
          }
          writer.Write(GetCurrentRecordXml() + "\n");
          // The last expected Addenda Record closes both the AddendaRecords element and the
          // DetailRecord it belongs to.
          if (remainingAddenda == 0)
            writer.Write("</AddendaRecords>\n</DetailRecord>\n");
          break;
        // Batch Control Record
        case 5:
          // A batch needs at least one Detail Record, because a Batch Control directly after a
          // Batch Header is rejected here.
          if (lastRecordType != 3 && lastRecordType != 4) {
            throw new CodedException(-1, "Batch Control Record out of sequence.");
          }
          if (remainingAddenda != 0) {
            throw new CodedException(-1, "Batch Control Record out of sequence: Expecting Addenda Record.");
          }
          // Update file self checks
          fileEntryCount += batchEntryCount;
          fileCreditTotal += batchCreditTotal;
          fileDebitTotal += batchDebitTotal;
          fileEntryHash += batchEntryHash;
          // The file hash is reduced the same way as the batch hash, so it also stays within ten
          // digits.
          fileEntryHash %= 10000000000L;
          // Perform batch checks
          if (batchEntryCount != GetEntryCount()) {
            throw new CodedException(-1, "Batch Entry Count mismatch.");
          }
          if (batchCreditTotal != GetCreditTotal()) {
            throw new CodedException(-1, "Batch Credit Total mismatch.");
          }
          if (batchDebitTotal != GetDebitTotal()) {
            throw new CodedException(-1, "Batch Debit Total mismatch.");
          }
          // GetEntryHash() is parsed as a long, so leading zeros in the record's hash text do not affect the
          // comparison. Text that is not numeric throws a FormatException.
          if (batchEntryHash != long.Parse(GetEntryHash())) {
            throw new CodedException(-1, "Batch Entry Hash mismatch.");
          }
          // Write record
          writer.Write("</DetailRecords>\n");
          writer.Write(GetCurrentRecordXml() + "\n");
          writer.Write("</Batch>\n");
          break;
        // File Control Record
        case 6:
          // A File Control may follow a Batch Control, or follow the File Header directly. In that
          // second case every file figure is still zero and the record must carry zeros.
          if (!(lastRecordType == 5 || lastRecordType == 1)) {
            throw new CodedException(-1, "File Control Record out of sequence.");
          }
          if (fileEntryCount != GetEntryCount()) {
            throw new CodedException(-1, "File Entry Count mismatch.");
          }
          if (fileCreditTotal != GetCreditTotal()) {
            throw new CodedException(-1, "File Credit Total mismatch.");
          }
          if (fileDebitTotal != GetDebitTotal()) {
            throw new CodedException(-1, "File Debit Total mismatch.");
          }
          // The file hash text is parsed the same way as the batch hash, so it must be numeric or
          // a FormatException escapes.
          if (fileEntryHash != long.Parse(GetEntryHash())) {
            throw new CodedException(-1, "File Entry Hash mismatch.");
          }
          // lineCount includes the File Header, every record since and this File Control. A file
          // of 23 such records gives 2 full blocks plus a partial one, so the block count must be
          // 3.
          long blockCount = lineCount / 10;
          // Round up if we have a remainder.
          if (lineCount % 10 > 0)
            blockCount++;
          if (blockCount != GetBlockCount()) {
            throw new CodedException(-1, "File Block Count mismatch.");
          }
          // Batches and the root element close here. Filler lines after this point pass their
          // checks but write nothing.
          writer.Write("</Batches>\n");
          writer.Write(GetCurrentRecordXml() + "\n");
          writer.Write("</" + GetRootElementName() + ">\n");
          break;
        case 7:
          // Filler is accepted only after a File Control or another filler line, so it cannot
          // appear inside a file's records.
          if (lastRecordType != 7 && lastRecordType != 6) {
            throw new CodedException(-1, "Filler Record out of sequence (must only appear at end of file).");
          }
          break;
        default:
          throw new CodedException(-1, "Unknown record type.");
      } // Switch
      // Recorded only after all checks have passed and the XML has been written.
      lastRecordType = GetRecordType();
      // Flushed after every record, so output produced before a later error is not left sitting in
      // the writer's buffer.
      writer.Flush();
    }
    catch (System.IO.IOException ex) {
      // Only IOException is wrapped here. CodedExceptions from the checks, and parse errors,
      // propagate unchanged.
      throw new CodedException(-1, CodedException.GetMessage(ex));
    }
  }

  private void AddToTotals() {
    // Only the transaction types listed here are supported. The first group adds GetTransactionAmount() to the debit
    // total, the second adds it to the credit total, and any other type throws, on both the
    // reading and the writing side.
    switch (GetTransactionType()) {
      // Debit transaction types: 26 to 29 and 36 to 39.
      case 26:
      case 27:
      case 28:
      case 29:
      case 36:
      case 37:
      case 38:
      case 39:
        // Only the batch totals change here. File totals take them over when the Batch Control is
        // processed, in either direction.
        batchDebitTotal += GetTransactionAmount();
        break;
      // Credit transaction types: 21 to 24 and 31 to 34.
      case 21:
      case 22:
      case 23:
      case 24:
      case 31:
      case 32:
      case 33:
      case 34:
        batchCreditTotal += GetTransactionAmount();
        break;
      default:
        throw new CodedException(-1, "Unsupported Detail Record Transaction Type.");
    }
  }

  /// <summary>
  /// Runs the whole ACH-to-XML conversion under the SyncObject lock. A look-ahead picks the schema,
  /// the reader is rewound, the writer is opened, and ProcessNextLine is called until the
  /// end-of-input code 555. Any other CodedException is rethrown with the same code and its
  /// description extended by a line count.
  /// </summary>
  public void ConvertToXml() {
    // Setup writer and reader.  Autoclose when finished
    System.IO.StreamReader reader = null;
    System.IO.StreamWriter writer = null;
    string batchHeader, entryClass;
    long lineNumber = 0L;
    string message;

    lock (((ChannelState)this).SyncObject) {
      reader = OpenReader(reader);
      // Parse out Standard Class Entry
      batchHeader = "";
      entryClass = "";
      try {
        // The first line is skipped and the second is read as the Batch Header, so the look-ahead
        // expects the Batch Header to be the second line.
        reader.ReadLine();
        // Read Batch Header Record
        batchHeader = reader.ReadLine();
        // The three characters at positions 50 to 52, counted from zero, are taken as entryClass.
        entryClass = BufferUtil.Substring(batchHeader, 50, 53);
        // A match with GetEntryClassCode(10) selects the international layout (schema 1). Anything else selects
        // the standard one. SetSchemaType also switches the namespace and root element name.
        if (CompareOrdinal(entryClass, GetEntryClassCode(10)) == 0) {
          SetSchemaType(1);
        }
        else {
          SetSchemaType(0);
        }
        // Seeking back to the start and discarding the reader's buffer makes reading restart at
        // the first line. Any exception in this block, such as from seeking a stream that does not
        // support it, is reported as code 305.
        reader.BaseStream.Seek(0, System.IO.SeekOrigin.Begin);
        reader.DiscardBufferedData();
      }
      catch (Exception) {
        throw new CodedException(305, "File could not be parsed to determine the Standard Class Entry.");
      }
      // The writer opens only after the look-ahead succeeds, so a 305 failure creates no output
      // file and replaces no memory output.
      writer = OpenWriter(writer);
      try {
        while (true) {
          ProcessNextLine(reader, writer);
          lineNumber++;
        }
      }
      catch (CodedException ex) {
        // Pass exit status through unmodified
        if (ex.ErrorCode() == 555) {
          // Returning inside the try still runs the finally block, so the streams are handled on
          // normal completion too.
          return;
        }
        // Only CodedException gets the line suffix. A FormatException from long.Parse in the
        // checks leaves this method unchanged.
        message = ex.GetDescription() + " (line " + lineNumber + ").";
        throw new CodedException(ex.ErrorCode(), message);
      }
      finally {
        // This runs on success, on end of input and on error alike. Whether each stream is
        // actually closed depends on base.GetCloseStreams() and closeWriter.
        CloseStreams(reader, writer);
      }
    }
  }

  /// <summary>
  /// Converts XML to ACH text by pushing every input line into a MarkupParser that has this object
  /// as its callback target. All record output happens inside the callbacks while WriteString runs.
  /// The lock keeps conversions on this object from overlapping, and the same SyncObject is handed
  /// to the parser.
  /// </summary>
  public void ConvertFromXml() {
    System.IO.StreamReader reader = null;
    string line;

    lock (((ChannelState)this).SyncObject) {
      reader = OpenReader(reader);
      achWriter = OpenWriter(achWriter);
      parser = new MarkupParser(this, ((ChannelState)this).SyncObject);
      // Tree building is switched off; the converter takes values only through the callbacks as
      // they arrive.
      parser.SetBuildTree(false);
      // Force the xml parser to only one root element
      parser.SetCheckBalance(true);

      // Clears text left over from an earlier run, so it cannot be prefixed to the first field's
      // value.
      recordBuffer.Truncate(0);

      // Read until end of file
      line = "";
      try {
        line = reader.ReadLine();
        while (line != null) {
          // Lines are passed without their line breaks, so text split across lines reaches OnData
          // joined without a separator.
          parser.WriteString(line);
          line = reader.ReadLine();
        }
      }
      catch (System.IO.IOException ex) {
        // A FormatException from a parse in OnRequest is caught by neither handler. It skips the
        // flush below, although the finally block still runs CloseStreams.
        throw new CodedException(-1, CodedException.GetMessage(ex));
      }
      catch (CodedException ex) {
        try {
          // Flushes the records already formatted before the exception propagates, so output up to
          // the failing record is kept. A flush error is ignored so that the original exception is
          // the one rethrown.
          achWriter.Flush();
        }
        catch (Exception) {
        }
        parser = null;
        throw ex;
      }
      finally {
        CloseStreams(reader, achWriter);
      }
    }
  }

  /// <summary>
  /// Writes the current Detail Record and counts it the same way ConvertToXml does: one line, one
  /// entry, the first eight routing characters into the batch hash, and the amount into the batch
  /// totals. It is called either when AddendaRecords begins or when a DetailRecord without addenda
  /// ends, so each detail is written once and before its addenda.
  /// </summary>
  private void WriteDetailRecord() {
    lineCount++;
    batchEntryCount++;
    batchEntryHash += long.Parse(BufferUtil.Substring(GetRecipientRoutingNumber(), 0, 8));
    batchEntryHash %= 10000000000L;
    AddToTotals();
    // FormatRecord(3) reads the values OnRequest stored earlier. Every Detail field element must
    // therefore come before AddendaRecords, or before the end of DetailRecord when there are no
    // addenda.
    achWriter.Write(FormatRecord(3) + "\r\n");
  }

  /// <summary>
  /// Takes an element name from the parser and sets elementKind to the record kind whose fields
  /// follow. Only record element names change it, so field elements inherit the kind of the record
  /// around them.
  /// </summary>
  public void OnResponse(string elementNamespace, string elementName, string qualifiedName, bool isEmpty) {
    try {
      // Check for root Tags
      if (elementName.Equals("FileHeaderRecord")) {
        elementKind = 1;
      }
      else if (elementName.Equals("BatchHeaderRecord")) {
        elementKind = 2;
      }
      else if (elementName.Equals("DetailRecord")) {
        elementKind = 3;
        // A new Detail Record clears the addenda flag left by the previous one, so it is written
        // by OnRequest unless it has its own AddendaRecords.
        inAddendaRecords = false;
      }
      else if (elementName.Equals("AddendaRecord")) {
        elementKind = 4;
      }
      else if (elementName.Equals("BatchControlRecord")) {
        elementKind = 5;
      }
      else if (elementName.Equals("FileControlRecord")) {
        elementKind = 6;
      }
      else if (elementName.Equals("AddendaRecords")) {
        inAddendaRecords = true;
        // The Detail Record's own fields must be complete by this point, because it is written
        // before any of its addenda.
        WriteDetailRecord();
        // Don't write out this tag
      }
      // Check 'class' attribute of Detail/Addenda records
      if (elementName.Equals("DetailRecord") || elementName.Equals("AddendaRecord")) {
        // The "class" attribute must name one of the eleven entries of GetEntryClassCode(), and it must match the
        // class index GetEntryClass() set by the Batch Header.
        string classAttribute = parser.GetAttribute("class");
        // The index found here is compared with GetEntryClass(), the class index stored when the
        // Batch Header's StandardEntryClass was handled in OnRequest.
        int classIndex = 0;
        for (classIndex = 0; classIndex < 11; classIndex++) {
          if (GetEntryClassCode(classIndex).Equals(classAttribute)) {
            break;
          }
        }
        // The loop finishes with classIndex at 11 only when no entry of GetEntryClassCode() matched. This also
        // happens when the attribute is absent.
        if (classIndex == 11) {
          throw new CodedException(-1, "Missing \"class\" attribute in " + elementName + " element.");
        }
        // For example, if the Batch Header's StandardEntryClass matched entry 3 of
        // GetEntryClassCode(), every Detail and Addenda element in that batch must carry the text
        // of entry 3.
        if (classIndex != GetEntryClass()) {
          throw new CodedException(-1, "The \"class\" attribute in the " + elementName + " element must match the Standard entry class specified in the Batch header record.");
        }
      }
    }
    catch (System.Exception ex) {
      throw ex;
    }
  }

  /// <summary>
  /// Handles an element name in two steps. If the name is a record element, it updates the counters
  /// and writes that record from the field values stored earlier. It then converts the text
  /// collected since the previous call and, for a field element, passes it to the setter chosen by
  /// elementKind and the element name. Record elements reset elementKind to 0 first, so their own
  /// collected text is discarded.
  /// </summary>
  public void OnRequest(string elementNamespace, string elementName, string qualifiedName, bool isEmpty) {
    try {
      int blockCount, remainder, index;
      string value, entryClass;
      if (elementName.Equals("FileHeaderRecord")) {
        // Reset file level check values in case we're processing more than one file
        batchEntryCount = 0;
        batchEntryHash = 0;
        batchDebitTotal = 0;
        batchCreditTotal = 0;
        batchCount = 0;
        fileRecordCount = 0;
        fileEntryCount = 0;
        fileEntryHash = 0;
        fileDebitTotal = 0;
        fileCreditTotal = 0;
        // lineCount starts at 1 for the File Header itself, matching the count ConvertToXml keeps
        // for the same record.
        lineCount = 1;
        remittanceIndex = 0;
        correspondentIndex = 0;
        elementKind = 0;
        // The File Header is written when its element name reaches this method, after its field
        // elements have stored their values.
        achWriter.Write(FormatRecord(1) + "\r\n");
      }
      else if (elementName.Equals("BatchHeaderRecord")) {
        // Reset batch level check values in case we're processing mor than one batch
        batchEntryCount = 0;
        batchEntryHash = 0;
        batchDebitTotal = 0;
        batchCreditTotal = 0;
        batchCount++;
        lineCount++;
        elementKind = 0;
        // Batch Header fields must already be stored, since the header line is formatted now.
        // Later detail and addenda lines belong to it until the Batch Control.
        achWriter.Write(FormatRecord(2) + "\r\n");
      }
      else if (elementName.Equals("DetailRecord")) {
        elementKind = 0;
        // When the detail had an AddendaRecords element, it was already written at that point and
        // is not written again here.
        if (inAddendaRecords == false) {
          WriteDetailRecord();
        }
      }
      else if (elementName.Equals("AddendaRecord")) {
        lineCount++;
        // An Addenda Record counts as an entry, just as in ConvertToXml, so the Batch Control's
        // entry count includes addenda.
        batchEntryCount++;
        elementKind = 0;
        achWriter.Write(FormatRecord(4) + "\r\n");
      }
      else if (elementName.Equals("BatchControlRecord")) {
        elementKind = 0;
        lineCount++;
        // Batch figures fold into the file figures before the checks, in the same order as in
        // ConvertToXml.
        fileEntryCount += batchEntryCount;
        fileCreditTotal += batchCreditTotal;
        fileDebitTotal += batchDebitTotal;
        fileEntryHash += batchEntryHash;
        fileEntryHash %= 10000000000L;
        // verifyMode 2 skips both branches and writes the Batch Control with the values read from
        // the XML.
        if (verifyMode == 0) {
          // Do value verification
          if (batchEntryCount != GetEntryCount()) {
            throw new CodedException(-1, "Batch Entry Count mismatch.");
          }
          if (batchCreditTotal != GetCreditTotal()) {
            throw new CodedException(-1, "Batch Credit Total mismatch.");
          }
          if (batchDebitTotal != GetDebitTotal()) {
            throw new CodedException(-1, "Batch Debit Total mismatch.");
          }
          if (batchEntryHash != long.Parse(GetEntryHash())) {
            throw new CodedException(-1, "Batch Entry Hash mismatch.");
          }
        }
        else if (verifyMode == 1) {
          // Write values to batch control record
          SetEntryCount(batchEntryCount);
          SetCreditTotal(batchCreditTotal);
          SetDebitTotal(batchDebitTotal);
          SetEntryHash("" + batchEntryHash);
        }
        achWriter.Write(FormatRecord(5) + "\r\n");
      }
      else if (elementName.Equals("FileControlRecord")) {
        elementKind = 0;
        lineCount++;
        // lineCount now includes this File Control line. With 23 lines the block count is 3, and 7
        // filler lines are added below.
        blockCount = (int)(lineCount / 10);
        // Round up if we have a remainder.
        if (lineCount % 10 > 0)
          blockCount++;
        if (verifyMode == 0) {
          // Do value verification
          if (fileEntryCount != GetEntryCount()) {
            throw new CodedException(-1, "File Entry Count mismatch.");
          }
          if (fileCreditTotal != GetCreditTotal()) {
            throw new CodedException(-1, "File Credit Total mismatch.");
          }
          if (fileDebitTotal != GetDebitTotal()) {
            throw new CodedException(-1, "File Debit Total mismatch.");
          }
          if (fileEntryHash != long.Parse(GetEntryHash())) {
            throw new CodedException(-1, "File Entry Hash mismatch.");
          }
          if (blockCount != GetBlockCount()) {
            throw new CodedException(-1, "File Block Count mismatch.");
          }
        }
        else if (verifyMode == 1) {
          // Write values to file control record
          SetEntryCount(fileEntryCount);
          SetCreditTotal(fileCreditTotal);
          SetDebitTotal(fileDebitTotal);
          SetEntryHash("" + fileEntryHash);
          SetBlockCount(blockCount);
        }
        achWriter.Write(FormatRecord(6) + "\r\n");
        // Pad blocks
        remainder = (int)(lineCount % 10);
        // Filler lines pad the output to a multiple of ten lines. With lineCount at 30 the
        // remainder is 0 and nothing is added.
        if (remainder > 0) {
          index = 0;
          // Pad to the nearest 10 lines
          for (index = 0; index < (10 - remainder); index++) {
            achWriter.Write("9999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999999\r\n");
          }
        }
        // Flushes the finished file so that it reaches the target even when the writer is not
        // closed afterward.
        achWriter.Flush();
      }
      // Figure out directive to use
      value = BufferUtil.Convert(9, recordBuffer.ToText());
      recordBuffer.Truncate(0);
      // elementKind is 0 after a record element, so no case runs for it. For a field element it
      // holds the kind of the enclosing record.
      switch (elementKind) {
        // 1 File Header Record
        case 1:
          // Names are compared exactly and case-sensitively. A field name not listed for the
          // current record is ignored without error.
          if (elementName.Equals("BankRoutingNumber"))
            SetBankRoutingNumber(value);
          if (elementName.Equals("MerchantNumber"))
            SetMerchantNumber(value);
          if (elementName.Equals("FileCreationDate"))
            SetFileCreationDate(value);
          if (elementName.Equals("FileCreationTime"))
            SetFileCreationTime(value);
          if (elementName.Equals("FileIdModifier"))
            SetFileIdModifier(value);
          if (elementName.Equals("BankName"))
            base.SetBankName(value);
          if (elementName.Equals("MerchantName"))
            base.SetMerchantName(value);
          if (elementName.Equals("ReferenceCode"))
            base.SetReferenceCode(value);
          break;

        // 2 Batch Header Record
        case 2:
          if (elementName.Equals("ServiceClass"))
            SetServiceClass(int.Parse(value));
          // MerchantName and BankRoutingNumber share their setters across record kinds, so a Batch
          // Header value replaces the one stored from the File Header.
          if (elementName.Equals("MerchantName"))
            base.SetMerchantName(value);
          if (elementName.Equals("DiscretionaryData"))
            base.SetBatchDiscretionaryData(value);
          if (elementName.Equals("MerchantNumber"))
            SetMerchantNumber(value);
          if (elementName.Equals("TransactionDesc"))
            SetTransactionDesc(value);
          if (elementName.Equals("TransactionDate"))
            SetTransactionDate(value);
          if (elementName.Equals("EffectiveEntryDate"))
            SetEffectiveEntryDate(value);
          if (elementName.Equals("SettlementDate"))
            SetSettlementDate(value);
          if (elementName.Equals("OriginatorStatusCode"))
            SetOriginatorStatusCode(value);
          if (elementName.Equals("BankRoutingNumber"))
            SetBankRoutingNumber(value);
          if (elementName.Equals("BatchNumber"))
            SetBatchNumber(int.Parse(value));
          if (elementName.Equals("StandardEntryClass")) {
            entryClass = value;
            // The loop exits with index 11 only when the class is not one of the eleven entries of
            // GetEntryClassCode(). Any other value is stored as the class index through base.SetEntryClass.
            for (index = 0; index < 11; index++) {
              if (GetEntryClassCode(index).Equals(entryClass)) {
                base.SetEntryClass(index);
                break;
              }
            }
            if (index == 11) {
              throw new CodedException(-1, "Invalid or unsupported Standard Entry Class.");
            }
          }
          break;

        // 3 Detail Record
        case 3:
          if (elementName.Equals("TransactionType"))
            SetTransactionType(int.Parse(value));
          if (elementName.Equals("RecipientRoutingNumber"))
            SetRecipientRoutingNumber(value);
          if (elementName.Equals("RecipientAccountNumber"))
            SetRecipientAccountNumber(value);
          // The amount is parsed as a long, and WriteDetailRecord later adds it to the batch debit
          // or credit total through AddToTotals.
          if (elementName.Equals("TransactionAmount"))
            SetTransactionAmount(long.Parse(value));
          if (elementName.Equals("RecipientId"))
            SetRecipientId(value);
          if (elementName.Equals("RecipientName"))
            SetRecipientName(value);
          // RecurringTrans is true only when the text compares equal to "true" through
          // BufferUtil.EqualsIgnoreCase.
          if (elementName.Equals("RecurringTrans"))
            SetRecurringTrans(BufferUtil.EqualsIgnoreCase(value, "true"));
          if (elementName.Equals("DiscretionaryData"))
            SetDiscretionaryData(value);
          // Setters run in the order the field elements arrive. FormatRecord(3) reads their values
          // only when the Detail Record is written.
          if (elementName.Equals("AddendaCount"))
            SetAddendaCount(int.Parse(value));
          if (elementName.Equals("TraceNumber"))
            SetTraceNumber(value);
          break;

        // 4 Addenda Record
        case 4:
          // Addenda fields are replaced only when present, so a field missing from one
          // AddendaRecord keeps the value from the one before it. Detail fields behave the same
          // way.
          if (elementName.Equals("AddendaType"))
            SetAddendaType(int.Parse(value));
          if (elementName.Equals("ReturnCode"))
            SetReturnCode(value);
          if (elementName.Equals("OriginalTrace"))
            SetOriginalTrace(value);
          if (elementName.Equals("OriginalRoutingNumber"))
            SetOriginalRoutingNumber(value);
          if (elementName.Equals("DateOfDeath"))
            SetDateOfDeath(value);
          if (elementName.Equals("SequenceNumber"))
            SetSequenceNumber(int.Parse(value));
          if (elementName.Equals("PaymentRelatedInfo"))
            SetPaymentRelatedInfo(value);
          if (elementName.Equals("AddendaTrace"))
            SetAddendaTrace(value);
          break;

        // 5 Batch Control Record
        case 5:
          if (elementName.Equals("ServiceClass"))
            SetServiceClass(int.Parse(value));
          // In mode 1 these values are overwritten before the Batch Control is written. In mode 0
          // they are the figures the computed ones are compared with.
          if (elementName.Equals("EntryCount"))
            SetEntryCount(int.Parse(value));
          // The entry hash is kept as text and parsed only when it is compared in mode 0.
          if (elementName.Equals("EntryHash"))
            SetEntryHash(value);
          if (elementName.Equals("DebitTotal"))
            SetDebitTotal(long.Parse(value));
          if (elementName.Equals("CreditTotal"))
            SetCreditTotal(long.Parse(value));
          if (elementName.Equals("MerchantNumber"))
            SetMerchantNumber(value);
          if (elementName.Equals("MessageAuthCode"))
            SetMessageAuthCode(value);
          if (elementName.Equals("BankRoutingNumber"))
            SetBankRoutingNumber(value);
          if (elementName.Equals("BatchNumber"))
            SetBatchNumber(int.Parse(value));
          break;

        // 6 File Control Record
        case 6:
          if (elementName.Equals("BatchCount"))
            SetBatchCount(int.Parse(value));
          // The block count read here is compared with the computed one in mode 0 and replaced by
          // it in mode 1.
          if (elementName.Equals("BlockCount"))
            SetBlockCount(int.Parse(value));
          if (elementName.Equals("EntryCount"))
            SetEntryCount(int.Parse(value));
          if (elementName.Equals("EntryHash"))
            SetEntryHash(value);
          if (elementName.Equals("DebitTotal"))
            SetDebitTotal(long.Parse(value));
          if (elementName.Equals("CreditTotal"))
            SetCreditTotal(long.Parse(value));
          break;
      } // Switch
    }
    catch (System.Exception ex) {
      throw ex;
    }
  }

  public void OnData(byte[] data) {
    // Each data chunk is decoded with BufferUtil.GetString and appended, so a value delivered in
    // several chunks is joined before OnRequest reads it.
    recordBuffer.AppendString(BufferUtil.GetString(data));
  }

  public void OnHeader(string text) {
    // This and the following callbacks accept events and do nothing. Problems surface as
    // exceptions thrown from the callbacks and the conversion methods.
    ; /* dummy */
  }

  public void OnRedirect(string text) {
    ; /* dummy */
  }

  public void FireError(int code, string description) {
    // Error reports through this method are ignored. The conversions report problems by throwing
    // CodedException instead.
    ; /* dummy */
  }

  public void OnCookies(string text, string[] values) {
    ; /* dummy */
  }

  public void OnStart(string text) {
    ; /* dummy */
  }

  public void OnEnd(string text) {
    ; /* dummy */
  }

  public void OnStatus(string text) {
    ; /* dummy */
  }

  public void OnPair(string name, string value) {
    ; /* dummy */
  }

  public void OnError(string code, string description) {
    ; /* dummy */
  }
}
}
