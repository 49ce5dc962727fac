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
    public bool TrackHashed;

    public CardData() {
    }

    public CardData(string number, int expMonth, int expYear) : base(number, expMonth, expYear) {
    }

    /// <summary>A new CardData holding a copy of the card's fields.</summary>
    public CardData(CardCore card) {
      number = card.GetNumber(); expMonth = card.GetExpMonth(); expYear = card.GetExpYear(); cvvData = card.GetCvvData(); cvvPresence = card.GetCvvPresence();
      entryDataSource = card.GetEntryDataSource(); magneticStripe = card.GetMagneticStripe(); encrypted = card.IsEncrypted();
    }

    public CardData(string number, int expMonth, int expYear, string cvvData) : base(number, expMonth, expYear) {
      SetCvvData(cvvData);
    }

    /// <summary>Clears every field back to its default.</summary>
    public int Clear() {
      number = ""; expMonth = 1; expYear = 2000; cvvData = ""; cvvPresence = 0;
      entryDataSource = 0; magneticStripe = ""; encrypted = false; cardType = 0; aggregate = ""; TrackHashed = false;
      return 0;
    }

    /// <summary>Whether the swiped data is track 1 or track 2.</summary>
    public bool HasTrack1() { return magneticStripe.Length > 0 && GetEntryDataSource() == 0; }
    public bool HasTrack2() { return magneticStripe.Length > 0 && GetEntryDataSource() == 1; }

    /// <summary>The card type set by the host (CardvalidatorCardTypes numbering, 0 unknown).</summary>
    public int GetCardType() { return cardType; }
    public void SetCardType(int value) { cardType = value; }

    public void SetEncrypted(bool value) { encrypted = value; }

    /// <summary>
    /// Takes the number and expiry out of the swiped track: track 1 "%B number ^ name ^ YYMM...",
    /// track 2 ";number=YYMM...".
    /// </summary>
    public void ParseTrack() {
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

    /// <summary>The expiry date as MMYY.</summary>
    public string GetExpDate() { return GetExpMonth().ToString("00") + (GetExpYear() % 100).ToString("00"); }

    public string GetAggregate() { return aggregate; }
    public void SetAggregate(string value) { aggregate = value ?? ""; }
  }
}
