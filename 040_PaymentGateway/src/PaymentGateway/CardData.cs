using System;

namespace PaymentGateway {
  /// <summary>
  /// The card of a gateway transaction (engine of EPCard): CardCore plus the card type, the
  /// aggregate string and the readable accessor names the gateway files use.
  /// </summary>
  internal class CardData : CardCore {
    private int cardType;
    private string aggregate = "";

    /// <summary>Set when the track data has been hashed into the request.</summary>
    public bool O;

    public CardData() {
    }

    public CardData(string number, int expMonth, int expYear) : base(number, expMonth, expYear) {
    }

    /// <summary>A new CardData holding a copy of the card's fields.</summary>
    public CardData(CardCore card) {
      number = card.b(); expMonth = card.s(); expYear = card.y(); cvvData = card.E(); cvvPresence = card.l();
      entryDataSource = card.W(); magneticStripe = card.p(); encrypted = card.r();
    }

    public CardData(string number, int expMonth, int expYear, string cvvData) : base(number, expMonth, expYear) {
      x(cvvData);
    }

    /// <summary>Clears every field back to its default.</summary>
    public new int J() {
      number = ""; expMonth = 1; expYear = 2000; cvvData = ""; cvvPresence = 0;
      entryDataSource = 0; magneticStripe = ""; encrypted = false; cardType = 0; aggregate = ""; O = false;
      return 0;
    }
    public int Clear() { return J(); }
    public int Reset() { return J(); }

    public object Duplicate() { return Clone(); }

    /// <summary>Whether the swiped data is track 1 or track 2.</summary>
    public bool lE() { return magneticStripe.Length > 0 && W() == 0; }
    public bool ll() { return magneticStripe.Length > 0 && W() == 1; }
    public bool HasTrack1() { return lE(); }
    public bool HasTrack2() { return ll(); }

    /// <summary>The card type set by the host (CardvalidatorCardTypes numbering, 0 unknown).</summary>
    public int i() { return cardType; }
    public void r(int value) { cardType = value; }
    public int GetCardType() { return cardType; }
    public void SetCardType(int value) { cardType = value; }

    public void N(bool value) { encrypted = value; }

    /// <summary>
    /// Takes the number and expiry out of the swiped track: track 1 "%B number ^ name ^ YYMM...",
    /// track 2 ";number=YYMM...".
    /// </summary>
    public void lD() {
      string track = magneticStripe.Trim().TrimStart('%', ';');
      if (track.StartsWith("B") || track.StartsWith("b")) track = track.Substring(1);
      int end = track.IndexOfAny(new char[] { '^', '=', 'D' });
      if (end <= 0) return;
      number = track.Substring(0, end);
      string rest = track.Substring(end + 1);
      if (track[end] == '^') {
        int sep = rest.IndexOf('^');
        rest = sep < 0 ? "" : rest.Substring(sep + 1);
      }
      int yy, mm;
      if (rest.Length >= 4 && int.TryParse(rest.Substring(0, 2), out yy) && int.TryParse(rest.Substring(2, 2), out mm)) {
        expYear = 2000 + yy;
        expMonth = mm;
      }
    }
    public void ParseTrack() { lD(); }

    /// <summary>The expiry date as MMYY.</summary>
    public string lX() { return s().ToString("00") + (y() % 100).ToString("00"); }
    public string GetExpDate() { return lX(); }

    public string GetNumber() { return b(); }
    public void SetNumber(string value) { u(value); }
    public int GetExpMonth() { return s(); }
    public void SetExpMonth(int value) { b(value); }
    public int GetExpYear() { return y(); }
    public void SetExpYear(int value) { F(value); }
    public string GetCvvData() { return E(); }
    public string GetCvv() { return E(); }
    public void SetCvvData(string value) { x(value); }
    public int GetCvvPresence() { return l(); }
    public int GetPresence() { return l(); }
    public void SetCvvPresence(int value) { c(value); }
    public int GetEntryType() { return W(); }
    public int GetEntryMode() { return W(); }
    public string GetMagData() { return p(); }
    public string GetSwipeData() { return p(); }
    public string GetTrackData() { return p(); }
    public bool IsPresent() { return ((CardCore)this).J(); }
    public string GetAggregate() { return aggregate; }
    public void SetAggregate(string value) { aggregate = value ?? ""; }
  }
}
