using System;

namespace PaymentGateway {
  internal partial class ChannelState {
    /// <summary>The length of the text (0 for null).</summary>
    public int LengthOf(string text) {
      return text == null ? 0 : text.Length;
    }

    /// <summary>Compares the first count characters of two strings ordinally: 0 when equal.</summary>
    public int CompareOrdinal(string first, string second, int count) {
      return string.CompareOrdinal(first ?? "", 0, second ?? "", 0, count);
    }

    /// <summary>Compares two strings ignoring case: 0 when equal.</summary>
    public int CompareIgnoreCase(string first, string second) {
      return string.Compare(first ?? "", second ?? "", StringComparison.OrdinalIgnoreCase);
    }

    // CompareText: the name the first-commit callers use (GatewayClient.Transactions/.SoapCalls, CreditCardGateway.NetbanxOrbital/.RequestSenders).
    public int CompareText(string first, string second) { return CompareOrdinal(first ?? "", second ?? ""); }
  }
}
