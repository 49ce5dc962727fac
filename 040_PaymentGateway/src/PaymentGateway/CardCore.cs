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
      SetNumber(number);
      SetExpMonth(expMonth);
      SetExpYear(expYear);
    }

    public CardCore(string magneticStripe, int entryDataSource) {
      SetMagneticStripe(magneticStripe);
      SetEntryDataSource(entryDataSource);
    }

    public virtual object Clone() {
      return MemberwiseClone();
    }

    /// <summary>The card number.</summary>
    public string GetNumber() { return number; }
    public void SetNumber(string value) { number = value ?? ""; }

    /// <summary>Expiry month and year (-1 when not given).</summary>
    public int GetExpMonth() { return expMonth; }
    public void SetExpMonth(int value) { expMonth = value; }
    public int GetExpYear() { return expYear; }
    public void SetExpYear(int value) { expYear = value; }

    /// <summary>CVV data and whether it is present (CCCVVPresences).</summary>
    public string GetCvvData() { return cvvData; }
    public void SetCvvData(string value) { cvvData = value ?? ""; }
    public int GetCvvPresence() { return cvvPresence; }
    public void SetCvvPresence(int value) { cvvPresence = value; }

    /// <summary>Which track the magnetic stripe data holds (EntryDataSources).</summary>
    public int GetEntryDataSource() { return entryDataSource; }
    public void SetEntryDataSource(int value) { entryDataSource = value; }

    /// <summary>The swiped track data.</summary>
    public string GetMagneticStripe() { return magneticStripe; }
    public void SetMagneticStripe(string value) { magneticStripe = value ?? ""; }

    /// <summary>Whether the card was typed in (it has a number) rather than swiped.</summary>
    public bool IsKeyed() { return number.Length > 0; }

    /// <summary>Whether the card data is encrypted (reader-encrypted track or number).</summary>
    public bool IsEncrypted() { return encrypted; }
  }
}
