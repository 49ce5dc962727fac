using System.Collections.Generic;
using System.Linq;
using nsoftware.InPay;
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // Engine pieces that the components and the socket layer call: XML tag parsing, the SSL 3.0 key
  // block and the public item lists.
  public class EngineTests {
    sealed class TagRecorder : MarkupParser {
      internal readonly List<string> Seen = new List<string>();
      public TagRecorder() : base(null, new object()) {}
      public override void OnStartElement(string name, string localName, string rawString, bool empty) {
        Seen.Add(rawString + (empty ? "/" : "") + ":" + string.Join(",",
          Enumerable.Range(0, attributes.Size()).Select(i => ((XmlAttribute)attributes.ItemAt(i)).localName)));
      }
    }

    // A '/' closing an empty element after a bare attribute name is no attribute of its own.
    [Fact]
    public void EmptyElementSlashAddsNoAttribute() {
      var parser = new TagRecorder();
      parser.FeedString("<a b/><c d />");
      Assert.Equal(new[] { "a/:b", "c/:d" }, parser.Seen);
    }

    // SSL 3.0 asks for key blocks that are no multiple of the 16-byte MD5 block.
    [Fact]
    public void Ssl3KeyBlockOfAnyLength() {
      byte[] secret = new byte[48], seed = new byte[64];
      byte[] full = new TlsHandshakeContext().ComputeSsl3Prf(secret, seed, 32);
      byte[] part = new TlsHandshakeContext().ComputeSsl3Prf(secret, seed, 20);
      Assert.Equal(full.Take(20), part);
    }

    // A cloned list holds the same kind of entries as the original, so lookups find them.
    [Fact]
    public void ClonedListFindsAndRemovesItems() {
      var list = new EPLineItemList(new ObjectList(), false);
      list.Add(new EPLineItem());
      var copy = (EPLineItemList)list.Clone();
      EPLineItem item = copy[0];
      Assert.Equal(0, copy.IndexOf(item));
      Assert.True(copy.Remove(item));
      Assert.Empty(copy);
      Assert.Single(list);
    }
  }
}
