using System.Collections.Generic;
using System.Text;
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // Check21.BuildFile runs ComponentEngine.BuildFile once the licence check passes (it never does
  // here), so the engine is driven directly.
  public class Check21Tests {
    static SymbolTable Check(string amount, string routing, byte[] front) {
      var check = new SymbolTable();
      check.AddTag(amount);
      check.AddTarget(routing);
      check.AddOption("12345678/");
      check.AddBinary(front);
      return check;
    }

    // The file is X9.37: EBCDIC records behind 4-byte lengths, 01/10/20 headers, 25/26 per check,
    // 50/52 per image, then 70/90/99 controls carrying the counts and the total in cents.
    [Fact]
    public void BuildsCashLetterWithImagesAndTotals() {
      var engine = new ComponentEngine(null, new object());
      engine.SetRecordType(2);
      engine.SetDestinationRoutingNumber("011000015");
      engine.SetBusinessDate("20261214");
      engine.GetOrigin().AppendSecond("091000019");
      engine.GetChecks().Add(Check("12.34", "021000021", new byte[] { 1, 2, 3 }));
      engine.GetChecks().Add(Check("100", "021000021", null));
      engine.BuildFile();

      byte[] data = engine.GetFileData();
      var types = new List<string>();
      var records = new List<string>();
      Encoding ebcdic = Encoding.GetEncoding(37);
      for (int at = 0; at < data.Length;) {
        int length = (data[at] << 24) | (data[at + 1] << 16) | (data[at + 2] << 8) | data[at + 3];
        string text = ebcdic.GetString(data, at + 4, 2);
        types.Add(text);
        records.Add(ebcdic.GetString(data, at + 4, length));
        if (text != "52") Assert.Equal(80, length);
        at += 4 + length;
      }
      Assert.Equal("01 10 20 25 26 50 52 25 26 70 90 99", string.Join(" ", types));
      Assert.Equal("0000001234", records[3].Substring(47, 10));
      Assert.Equal("700002000000011234000000011234", records[9].Substring(0, 30));
      Assert.Equal("00000012", records[11].Substring(8, 8));
      Assert.Equal(-1, Assert.Throws<CodedException>(() => new ComponentEngine(null, new object()).BuildFile()).ErrorCode());
    }
  }
}
