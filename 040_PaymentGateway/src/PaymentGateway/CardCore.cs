using System;

namespace PaymentGateway {
  /// <summary>
  /// A card as the gateways take it: typed in (number, expiry, CVV) or swiped (magnetic stripe
  /// track data and which track it is). Engine of CCCard; CardData adds the gateway extras.
  /// </summary>
  internal class CardCore : ICloneable {
    protected string number = "";
    protected int expMonth = 1;
    protected int expYear = 2000;
    protected string cvvData = "";
    protected int cvvPresence;
    protected int entryDataSource;
    protected string magneticStripe = "";
    protected bool encrypted;

    public CardCore() {
    }

    public CardCore(string number, int expMonth, int expYear) {
      u(number);
      b(expMonth);
      F(expYear);
    }

    public CardCore(string magneticStripe, int entryDataSource) {
      p(magneticStripe);
      A(entryDataSource);
    }

    public virtual object Clone() {
      return MemberwiseClone();
    }

    /// <summary>The card number.</summary>
    public string b() { return number; }
    public void u(string value) { number = value ?? ""; }

    /// <summary>Expiry month and year (-1 when not given).</summary>
    public int s() { return expMonth; }
    public void b(int value) { expMonth = value; }
    public int y() { return expYear; }
    public void F(int value) { expYear = value; }

    /// <summary>CVV data and whether it is present (CCCVVPresences).</summary>
    public string E() { return cvvData; }
    public void x(string value) { cvvData = value ?? ""; }
    public int l() { return cvvPresence; }
    public void c(int value) { cvvPresence = value; }

    /// <summary>Which track the magnetic stripe data holds (EntryDataSources).</summary>
    public int W() { return entryDataSource; }
    public void A(int value) { entryDataSource = value; }

    /// <summary>The swiped track data.</summary>
    public string p() { return magneticStripe; }
    public void p(string value) { magneticStripe = value ?? ""; }

    /// <summary>Whether the card was typed in (it has a number) rather than swiped.</summary>
    public bool J() { return number.Length > 0; }
    public bool IsKeyed() { return J(); }
    public bool IsTrackParsed() { return J(); }

    /// <summary>Whether the card data is encrypted (reader-encrypted track or number).</summary>
    public bool r() { return encrypted; }
    public bool IsEncrypted() { return r(); }
  }
}
