/*
 * Tests the ACH engine in both directions: XML describing one PPD batch is built into fixed-width
 * ACH text, and that text is parsed back into XML. FromXml wraps the build direction. Verify mode
 * 1 fills in control counts, hash and totals, and mode 0 demands that they already match. A built
 * file is read back, checked field by field, and rebuilt in check mode so the two directions must
 * agree. The other tests corrupt input and expect a CodedException.
 */
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // Achconverter.ConvertFromXml/ConvertToXml run AchFileConverter once the licence check passes
  // (it never does here), so the engine is driven directly.
  public class AchTests {
    /// <summary>
    /// Two PPD entries: a 22 credit of 150075 with one addenda and a 27 debit of 150075 without
    /// one. Every count, hash and total in the control records is 0, so only fill mode accepts this
    /// text.
    /// </summary>
    const string Xml = "<ACHFile xmlns=\"http://schemas.nsoftware.com/BizTalk/Adapters/v4/ACH/ACHFile\">"
      + "<FileHeaderRecord><BankRoutingNumber>091000019</BankRoutingNumber><MerchantNumber>1234567890</MerchantNumber>"
      + "<FileCreationDate>261214</FileCreationDate><FileCreationTime>2359</FileCreationTime><FileIdModifier>A</FileIdModifier>"
      + "<BankName>FIRST BANK</BankName><MerchantName>ACME &amp; SONS</MerchantName><ReferenceCode></ReferenceCode></FileHeaderRecord>"
      + "<Batches><Batch><BatchHeaderRecord><ServiceClass>200</ServiceClass><MerchantName>ACME</MerchantName>"
      + "<DiscretionaryData></DiscretionaryData><MerchantNumber>1234567890</MerchantNumber><StandardEntryClass>PPD</StandardEntryClass>"
      + "<TransactionDesc>PAYROLL</TransactionDesc><TransactionDate>261215</TransactionDate><EffectiveEntryDate>261215</EffectiveEntryDate>"
      + "<SettlementDate></SettlementDate><OriginatorStatusCode>1</OriginatorStatusCode><BankRoutingNumber>09100001</BankRoutingNumber>"
      + "<BatchNumber>1</BatchNumber></BatchHeaderRecord><DetailRecords>"
      + "<DetailRecord class=\"PPD\"><TransactionType>22</TransactionType><RecipientRoutingNumber>021000021</RecipientRoutingNumber>"
      + "<RecipientAccountNumber>12345</RecipientAccountNumber><TransactionAmount>150075</TransactionAmount><RecipientId>E1</RecipientId>"
      + "<RecipientName>JANE DOE</RecipientName><DiscretionaryData></DiscretionaryData><AddendaCount>1</AddendaCount>"
      + "<TraceNumber>091000010000001</TraceNumber><AddendaRecords><AddendaRecord class=\"PPD\"><AddendaType>5</AddendaType>"
      + "<SequenceNumber>1</SequenceNumber><PaymentRelatedInfo>SALARY</PaymentRelatedInfo><AddendaTrace>0000001</AddendaTrace>"
      + "</AddendaRecord></AddendaRecords></DetailRecord>"
      + "<DetailRecord class=\"PPD\"><TransactionType>27</TransactionType><RecipientRoutingNumber>091000019</RecipientRoutingNumber>"
      + "<RecipientAccountNumber>999</RecipientAccountNumber><TransactionAmount>150075</TransactionAmount><RecipientId></RecipientId>"
      + "<RecipientName>ACME</RecipientName><AddendaCount>0</AddendaCount><TraceNumber>091000010000002</TraceNumber></DetailRecord>"
      + "</DetailRecords><BatchControlRecord><ServiceClass>200</ServiceClass><EntryCount>0</EntryCount><EntryHash>0</EntryHash>"
      + "<DebitTotal>0</DebitTotal><CreditTotal>0</CreditTotal><MerchantNumber>1234567890</MerchantNumber><MessageAuthCode></MessageAuthCode>"
      + "<BankRoutingNumber>09100001</BankRoutingNumber><BatchNumber>1</BatchNumber></BatchControlRecord></Batch></Batches>"
      + "<FileControlRecord><BatchCount>1</BatchCount><BlockCount>0</BlockCount><EntryCount>0</EntryCount><EntryHash>0</EntryHash>"
      + "<DebitTotal>0</DebitTotal><CreditTotal>0</CreditTotal></FileControlRecord></ACHFile>";

    /// <summary>
    /// A new converter is used per call; mode and input are set before converting, then the text
    /// output is read.
    /// </summary>
    static string FromXml(string xml, int verifyMode) {
      var converter = new AchFileConverter(null, new object());
      converter.SetVerifyMode(verifyMode);
      converter.SetEncodedInput(xml);
      converter.ConvertFromXml();
      return converter.GetMemoryOutput();
    }

    // Fill mode (1) writes the computed counts, hash and totals; the file reads back with every
    // self-check passing and the same fields.
    [Fact]
    public void BuiltFileReadsBackWithTotals() {
      string ach = FromXml(Xml, 1);
      string[] lines = ach.Split(new[] { "\r\n" }, System.StringSplitOptions.RemoveEmptyEntries);
      // Seven records sit at indexes 0 to 6 (file header, batch header, detail, addenda, detail,
      // batch control, file control), and the remaining lines bring the file to the asserted ten.
      Assert.Equal(10, lines.Length);
      Assert.All(lines, line => Assert.Equal(94, line.Length));
      // Batch control worked out: 3 entries and addenda; hash 02100002 + 09100001 = 11200003 from
      // the first eight routing digits; debit 150075 and credit 150075.
      Assert.Equal("82000000030011200003000000150075000000150075", lines[5].Substring(0, 44));
      Assert.StartsWith("622021000021", lines[2]);
      // Addenda type 5 is written as two digits after record type 7.
      Assert.Equal("705SALARY", lines[3].Substring(0, 9));

      var reader = new AchFileConverter(null, new object());
      reader.SetEncodedInput(ach);
      reader.ConvertToXml();
      string xml = reader.GetMemoryOutput();
      Assert.Equal(3, reader.GetFileEntryCount());
      Assert.Equal("150075", reader.GetFileCreditTotalText());
      Assert.Contains("<MerchantName>ACME &amp; SONS</MerchantName>", xml);
      Assert.Contains("<PaymentRelatedInfo>SALARY</PaymentRelatedInfo>", xml);
      // Rebuilding from the read-back XML in check mode must give identical text, so the filled
      // totals pass the checker.
      Assert.Equal(ach, FromXml(xml, 0));
    }

    // Check mode (0) refuses totals that do not match the entries.
    [Fact]
    public void WrongTotalsAreRefused() {
      // The batch EntryCount of 0 against three records is the mismatch the checker reports.
      var ex = Assert.Throws<CodedException>(() => FromXml(Xml, 0));
      Assert.Contains("Batch Entry Count mismatch", ex.GetDescription());
    }

    // Records must come in order, and an addenda's trace must match its entry's.
    [Fact]
    public void OutOfSequenceAndTraceMismatchAreRefused() {
      string ach = FromXml(Xml, 1);
      var reader = new AchFileConverter(null, new object());
      string[] lines = ach.Split(new[] { "\r\n" }, System.StringSplitOptions.None);
      // Replaces the last seven characters of the addenda and keeps its length at 94, so its trace
      // no longer matches the 0000001 that ends its detail record.
      lines[3] = lines[3].Substring(0, 87) + "0000009";
      reader.SetEncodedInput(string.Join("\r\n", lines));
      Assert.Contains("trace numbers do not match", Assert.Throws<CodedException>(() => reader.ConvertToXml()).GetDescription());
      // A file header followed directly by a detail record skips the batch header, and the reader
      // refuses that order.
      reader.SetEncodedInput(lines[0] + "\r\n" + lines[2] + "\r\n");
      Assert.Throws<CodedException>(() => reader.ConvertToXml());
    }
  }
}
