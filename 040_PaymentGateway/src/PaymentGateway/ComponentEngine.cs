/*
 * Builds an X9.37 image cash letter file in memory from the check list, the origin and the letter
 * properties, then optionally uploads it over FTP. BuildFile writes fixed records in a set order:
 * file header (01), cash letter header (10), one bundle header (20), then per check a detail (25),
 * an addendum (26) and up to two image view pairs (50/52), then bundle (70), cash letter (90) and
 * file (99) controls. The control records carry the check count, cent total and image count
 * gathered by the check loop. BuildAndUploadFile calls BuildFile and then sends FileData.
 * Interrupt can abort that send through the shared upload field.
 */
using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;

namespace PaymentGateway {
  /// <summary>
  /// The engine behind Check21: builds an X9.37 image cash letter file (EBCDIC records, each
  /// with a 4-byte big-endian length) from the checks (SymbolTable, see CheckDetail for which
  /// field holds what), the origin (FourPartBuffer) and the cash letter properties, into
  /// Filename or FileData, and uploads it to the FTP connection's host (TimeoutSettings: host,
  /// user, password, path = remote file, realm = remote path, retry count = port).
  /// </summary>
  internal class ComponentEngine : ChannelBase {
    /// <summary>
    /// Code page 37 is single-byte, so each character becomes exactly one byte and text lengths
    /// equal record lengths.
    /// </summary>
    private static readonly Encoding Ebcdic = Encoding.GetEncoding(37);

    private string businessDate = "";
    private string cashLetterId = "";
    private int collectionType = 1;
    private string cycleNumber = "";
    private string destinationName = "";
    private string destinationRoutingNumber = "";
    private string documentationType = "";
    private string filename = "";
    private int recordType = 0;
    private string returnRoutingNumber = "";
    private string settlementDate = "";
    private byte[] fileData = new byte[0];
    private ObjectList checks = new ObjectList();
    private TimeoutSettings ftp = new TimeoutSettings();
    private FourPartBuffer origin = new FourPartBuffer();
    private Certificate2 sslAcceptServerCert = null;
    private Certificate2 sslCert = null;
    private Certificate2 sslServerCert = null;
    /// <summary>
    /// Set only while BuildAndUploadFile runs, so Interrupt has a request to abort.
    /// </summary>
    private FtpWebRequest upload = null;
    private ISslEvents events = null;

    public ComponentEngine(object owner, object syncRoot) : base(owner, null, syncRoot) {
      // Null when the owner does not implement ISslEvents, and then no status events are raised.
      events = owner as ISslEvents;
    }

    public string GetBusinessDate() { return businessDate; }
    public void SetBusinessDate(string value) { businessDate = value; }
    public string GetCashLetterId() { return cashLetterId; }
    public void SetCashLetterId(string value) { cashLetterId = value; }
    public int GetCollectionType() { return collectionType; }
    public void SetCollectionType(int value) { collectionType = value; }
    public string GetCycleNumber() { return cycleNumber; }
    public void SetCycleNumber(string value) { cycleNumber = value; }
    public string GetDestinationName() { return destinationName; }
    public void SetDestinationName(string value) { destinationName = value; }
    public string GetDestinationRoutingNumber() { return destinationRoutingNumber; }
    public void SetDestinationRoutingNumber(string value) { destinationRoutingNumber = value; }
    public string GetDocumentationType() { return documentationType; }
    public void SetDocumentationType(string value) { documentationType = value; }
    public string GetFilename() { return filename; }
    public void SetFilename(string value) { filename = value; }
    public int GetRecordType() { return recordType; }
    public void SetRecordType(int value) { recordType = value; }
    public string GetReturnRoutingNumber() { return returnRoutingNumber; }
    public void SetReturnRoutingNumber(string value) { returnRoutingNumber = value; }
    public string GetSettlementDate() { return settlementDate; }
    public void SetSettlementDate(string value) { settlementDate = value; }
    public byte[] GetFileData() { return fileData; }
    public ObjectList GetChecks() { return checks; }
    public TimeoutSettings GetFtp() { return ftp; }
    public void SetFtp(TimeoutSettings value) { ftp = value; }
    public FourPartBuffer GetOrigin() { return origin; }
    public void SetOrigin(FourPartBuffer value) { origin = value; }
    public Certificate2 GetSslAcceptServerCert() { return sslAcceptServerCert; }
    public void SetSslAcceptServerCert(Certificate2 value) { sslAcceptServerCert = value; }
    public Certificate2 GetSslCert() { return sslCert; }
    public void SetSslCert(Certificate2 value) { sslCert = value; }
    public Certificate2 GetSslServerCert() { return sslServerCert; }

    /// <summary>
    /// Restores the same defaults as the field initializers. The check list is cleared in place, so
    /// a list obtained from GetChecks is emptied rather than replaced. Certificates are not
    /// touched.
    /// </summary>
    public void Reset() {
      businessDate = cashLetterId = cycleNumber = destinationName = destinationRoutingNumber = "";
      documentationType = filename = returnRoutingNumber = settlementDate = "";
      collectionType = 1;
      recordType = 0;
      fileData = new byte[0];
      checks.Clear();
      ftp = new TimeoutSettings();
      origin = new FourPartBuffer();
    }

    /// <summary>Stops an upload in progress.</summary>
    public void Interrupt() {
      // Copied to a local first because the upload's finally block can null the field between the
      // check and the Abort call.
      FtpWebRequest request = upload;
      if (request != null) request.Abort();
    }

    /// <summary>Builds the X9.37 file: written to Filename when set, else kept in FileData.</summary>
    public void BuildFile() {
      if (checks.Count == 0) {
        throw new CodedException(-1, "No checks specified.");
      }
      // The first 8 characters are the creation date and the last 4 are the HHmm time, both in
      // local time.
      string now = DateTime.Now.ToString("yyyyMMddHHmm", CultureInfo.InvariantCulture);
      string date = businessDate.Length > 0 ? businessDate : now.Substring(0, 8);
      string originRouting = origin.GetSecond();
      string contactName = origin.GetFourth();
      string contactPhone = origin.GetThird();
      // Image view records are written only for record types 2 and 3.
      bool images = recordType == 2 || recordType == 3;
      MemoryStream file = new MemoryStream();
      long total = 0;
      int imageCount = 0;

      Record(file, "01" + "03" + "P" + Numeric(destinationRoutingNumber, 9) + Numeric(originRouting, 9) + now.Substring(0, 8)
        + now.Substring(8, 4) + "N" + Alphanumeric(destinationName, 18) + Alphanumeric(origin.GetFirst(), 18) + "A" + "US" + Alphanumeric("", 4) + " ");
      Record(file, "10" + Numeric("" + collectionType, 2) + Numeric(destinationRoutingNumber, 9) + Numeric(originRouting, 9) + Numeric(date, 8)
        + now.Substring(0, 8) + now.Substring(8, 4) + "NEIF"[Math.Max(0, Math.Min(recordType, 3))]
        + Alphanumeric(documentationType.Length > 0 ? documentationType : "G", 1) + Alphanumeric(cashLetterId, 8) + Alphanumeric(contactName, 14)
        + Alphanumeric(contactPhone, 10) + " " + Alphanumeric("", 2) + " ");
      // All checks go into one bundle, so the bundle sequence is the fixed 1 (written 0001) and
      // the 90 record counts one bundle.
      Record(file, "20" + Numeric("" + collectionType, 2) + Numeric(destinationRoutingNumber, 9) + Numeric(originRouting, 9) + Numeric(date, 8)
        + now.Substring(0, 8) + Alphanumeric(cashLetterId, 10) + Numeric("1", 4) + Numeric(cycleNumber, 2) + Numeric(returnRoutingNumber, 9)
        + Alphanumeric("", 5) + Alphanumeric("", 12));
      for (int i = 0; i < checks.Count; i++) {
        SymbolTable check = (SymbolTable)checks[i];
        // The total is kept in cents; Numeric later throws if the check amount exceeds 10 digits.
        long amount = ParseAmount(check.ReadTag());
        total += amount;
        // Without a source value the 1-based position is used, so the third check gets 3, written
        // as 000000000000003.
        string sequence = check.ReadSource().Length > 0 ? check.ReadSource() : "" + (i + 1);
        string routing = check.ReadTarget();
        // The routing number is split into its first 8 characters and its ninth. For 123456789
        // that gives 12345678 and 9; a 4-character value 1234 becomes 00001234 and 0.
        Record(file, "25" + Alphanumeric(check.ReadRange(), 15) + Alphanumeric(check.ReadMapping(), 1) + Numeric(Left(routing, 8), 8)
          + Numeric(routing.Length > 8 ? routing.Substring(8, 1) : "", 1) + Alphanumeric(check.ReadOption(), 20) + Numeric("" + amount, 10)
          + Numeric(sequence, 15) + Alphanumeric(documentationType.Length > 0 ? documentationType : "G", 1) + " " + "1" + "Y"
          + "01" + "0" + "B");
        Record(file, "26" + "1" + Numeric(check.ReadSuffix(), 9) + Numeric(date, 8) + Numeric(sequence, 15) + Alphanumeric(check.ReadAlias(), 18)
          + Alphanumeric(check.ReadNote(), 5) + Alphanumeric(check.ReadFormat(), 15) + (check.ReadFlagOne() ? "Y" : "N")
          + Alphanumeric(check.ReadFilter(), 1) + "0" + " " + Alphanumeric("", 3));
        if (images) {
          // Side 0 is the front and side 1 the back. Each call adds 1 only when it actually wrote
          // records, so imageCount ends between 0 and twice the check count.
          imageCount += ImageView(file, check, 0, check.ReadBinary(), check.ReadKey(), check.ReadHint(), check.ReadComment(), originRouting, date, sequence);
          imageCount += ImageView(file, check, 1, check.ReadBlob(), check.ReadLabel(), check.ReadTitle(), check.ReadCode(), originRouting, date, sequence);
        }
      }
      Record(file, "70" + Numeric("" + checks.Count, 4) + Numeric("" + total, 12) + Numeric("" + total, 12) + Numeric("" + imageCount, 5)
        + Alphanumeric("", 20) + Alphanumeric("", 25));
      Record(file, "90" + Numeric("1", 6) + Numeric("" + checks.Count, 8) + Numeric("" + total, 14) + Numeric("" + imageCount, 9)
        + Alphanumeric(origin.GetFirst(), 18) + Numeric(settlementDate, 8) + Alphanumeric("", 15));
      // Counts every record including this 99 record: 6 fixed ones, 2 per check (25, 26) and 2 per
      // image (50, 52). Three checks with two images give 6 + 6 + 4 = 16.
      int records = 6 + checks.Count * 2 + imageCount * 2;
      Record(file, "99" + Numeric("1", 6) + Numeric("" + records, 8) + Numeric("" + checks.Count, 8) + Numeric("" + total, 16)
        + Alphanumeric(contactName, 14) + Alphanumeric(contactPhone, 10) + Alphanumeric("", 16));

      // FileData is always refreshed. When Filename is set the same bytes also replace that file's
      // contents.
      fileData = file.ToArray();
      if (filename.Length > 0) {
        File.WriteAllBytes(filename, fileData);
      }
    }

    /// <summary>Builds the file and sends it to the FTP connection's host.</summary>
    public void BuildAndUploadFile() {
      // The file is built first, so a missing check list fails before the FTP settings are
      // checked.
      BuildFile();
      if (ftp == null || ftp.GetHost().Length == 0) {
        throw new CodedException(-1, "No FTP host specified.");
      }
      string remotePath = ftp.GetRealm().Trim('/');
      string remoteFile = ftp.GetPath().Length > 0 ? ftp.GetPath() : Path.GetFileName(filename);
      // The retry count field carries the port. Zero or less falls back to 21.
      int port = ftp.GetRetryCount() > 0 ? ftp.GetRetryCount() : 21;
      string url = "ftp://" + ftp.GetHost() + ":" + port + "/" + (remotePath.Length > 0 ? remotePath + "/" : "") + remoteFile;
      try {
        upload = (FtpWebRequest)WebRequest.Create(url);
        upload.Method = WebRequestMethods.Ftp.UploadFile;
        upload.Credentials = new NetworkCredential(ftp.GetUsername(), ftp.GetPassword());
        // SSL start modes 1 and 2 both turn on the TLS of FtpWebRequest; other modes send in the
        // clear.
        upload.EnableSsl = GetSslStartMode() == 1 || GetSslStartMode() == 2;
        // Converts seconds to the milliseconds that FtpWebRequest expects. Zero or less keeps its
        // default timeout.
        if (ftp.GetTimeoutSeconds() > 0) upload.Timeout = ftp.GetTimeoutSeconds() * 1000;
        upload.ContentLength = fileData.Length;
        if (events != null) events.FireStatus("STOR " + remoteFile);
        using (Stream stream = upload.GetRequestStream()) {
          stream.Write(fileData, 0, fileData.Length);
        }
        // The upload completes only when the response is read, and the server's status line is
        // then passed to the status event.
        using (FtpWebResponse response = (FtpWebResponse)upload.GetResponse()) {
          if (events != null) events.FireStatus(response.StatusDescription.Trim());
        }
      }
      catch (WebException ex) {
        // Only WebException is wrapped, which includes the failure caused by Interrupt's Abort.
        // Other exceptions, such as IO errors, pass through unchanged.
        throw new CodedException(-1, "FTP upload failed: " + ex.Message);
      }
      finally {
        // Cleared on every exit so a later Interrupt does nothing.
        upload = null;
      }
    }

    /// <summary>Writes the Image View Detail (50) and Data (52) records of one side; 1 when written.</summary>
    private int ImageView(MemoryStream file, SymbolTable check, int side, byte[] image, string imageFile, string created, string referenceKey,
        string originRouting, string date, string sequence) {
      // Image bytes take precedence. The image file is read only when no bytes are given and a
      // path is set.
      if ((image == null || image.Length == 0) && imageFile.Length > 0) {
        image = File.ReadAllBytes(imageFile);
      }
      // A side with no image writes no records and returns 0, keeping imageCount and the record
      // count in step.
      if (image == null || image.Length == 0) {
        return 0;
      }
      // The image creator defaults to the origin routing number.
      string creator = check.ReadValue().Length > 0 ? check.ReadValue() : originRouting;
      Record(file, "50" + "1" + Numeric(creator, 9) + Numeric(created.Length > 0 ? created : date, 8) + Numeric("" + check.ReadFlags(), 2)
        + Numeric("" + check.ReadVersion(), 2) + Numeric("" + image.Length, 7) + side + "00" + "0" + Alphanumeric("", 2) + Alphanumeric("", 5) + Alphanumeric("", 7)
        + Alphanumeric("", 7) + (check.ReadFlagTwo() ? "1" : "0") + Alphanumeric("", 8) + Alphanumeric("", 15));
      // Holds the reference key's length in 4 digits followed by the key itself, so this header
      // varies in length. An image larger than 9999999 bytes makes Numeric throw.
      byte[] head = Ebcdic.GetBytes("52" + Numeric(originRouting, 9) + Numeric(date, 8) + Numeric(cycleNumber, 2) + Numeric(sequence, 15)
        + Alphanumeric("", 16) + Alphanumeric("", 16) + Alphanumeric("", 16) + "0" + Alphanumeric("", 16) + Numeric("" + referenceKey.Length, 4) + referenceKey
        + Numeric("0", 5) + Numeric("" + image.Length, 7));
      // The raw image bytes are appended unencoded after the EBCDIC header, so one length prefix
      // covers both.
      byte[] record = new byte[head.Length + image.Length];
      Array.Copy(head, record, head.Length);
      Array.Copy(image, 0, record, head.Length, image.Length);
      Record(file, record);
      return 1;
    }

    private static void Record(MemoryStream file, string text) {
      Record(file, Ebcdic.GetBytes(text));
    }

    /// <summary>
    /// Each record is prefixed by its length as 4 big-endian bytes that do not count themselves; an
    /// 80-byte record gets 00 00 00 50.
    /// </summary>
    private static void Record(MemoryStream file, byte[] record) {
      int length = record.Length;
      file.WriteByte((byte)(length >> 24));
      file.WriteByte((byte)(length >> 16));
      file.WriteByte((byte)(length >> 8));
      file.WriteByte((byte)length);
      file.Write(record, 0, length);
    }

    /// <summary>Amounts are given in dollars ("12.34") and written in cents.</summary>
    private static long ParseAmount(string text) {
      decimal amount;
      if (!decimal.TryParse(text.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out amount)) {
        throw new CodedException(-1, "Invalid check amount: " + text + ".");
      }
      // NumberStyles.Number accepts thousands separators, so 1,234.50 gives 123450. Math.Round
      // rounds halves to even, so 0.125 gives 12.
      return (long)Math.Round(amount * 100);
    }

    private static string Left(string text, int length) {
      return text.Length > length ? text.Substring(0, length) : text;
    }

    private static string Alphanumeric(string text, int length) {
      text = text ?? "";
      // Text fields are cut to the width or right-padded with spaces; null becomes all spaces.
      return text.Length >= length ? text.Substring(0, length) : text.PadRight(length);
    }

    private static string Numeric(string text, int length) {
      text = (text ?? "").Trim();
      // Numeric fields never truncate: a value longer than its width throws, and shorter ones are
      // left-padded with 0.
      if (text.Length > length) {
        throw new CodedException(-1, "Value " + text + " does not fit in " + length + " digits.");
      }
      return text.PadLeft(length, '0');
    }
  }
}
