using System;

namespace PaymentGateway {
  internal partial class ChannelState {
    /// <summary>The length of the text (0 for null).</summary>
    public int x(string text) {
      return text == null ? 0 : text.Length;
    }

    // One thing under the names the first-commit callers use: LengthOf (GatewayClient.Transactions/.SoapCalls),
    // StringLength (CreditCardGateway.NetbanxOrbital), TextLength (CreditCardGateway.RequestSenders); ParseNumber
    // (GatewayClient.Transactions), CompareText (GatewayClient.Transactions/.SoapCalls, CreditCardGateway.NetbanxOrbital/.RequestSenders),
    // CompareIgnoreCase (GatewayClient.SoapCalls).
    public int LengthOf(string text) { return x(text); }
    public int StringLength(string text) { return x(text); }
    public int TextLength(string text) { return x(text); }

    /// <summary>Compares the first count characters of two strings ordinally: 0 when equal.</summary>
    public int b(string first, string second, int count) {
      return string.CompareOrdinal(first ?? "", 0, second ?? "", 0, count);
    }

    /// <summary>Compares two strings ignoring case: 0 when equal.</summary>
    public int E(string first, string second) {
      return string.Compare(first ?? "", second ?? "", StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>Parses a whole number from text (as H).</summary>
    public int ParseNumber(string text) { return H(text); }

    public int CompareText(string first, string second) { return b(first ?? "", second ?? ""); }
    public int CompareIgnoreCase(string first, string second) { return E(first, second); }
  }
}
