/*
 * Exercises card validation on ProtocolEngine: the number's digit check, the expiry check, issuer
 * lookup by prefix and length, and parsing of magnetic track data that supplies number, expiry and
 * name when no number is given.
 */
using System;
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // Cardvalidator.ValidateCard runs PaymentSession.Execute -> ProtocolEngine.ValidateCard() once the licence
  // check passes (it never does here), so the engine is driven directly.
  public class CardCheckTests {
    static ProtocolEngine Engine(string number, int month, int year, string track) {
      var engine = new ProtocolEngine();
      engine.Reset();
      engine.SetCardNumber(number);
      engine.SetExpMonth(month);
      engine.SetExpYear(year);
      engine.SetTrackData(track);
      return engine;
    }

    [Fact]
    public void ValidCardPassesAndIsTyped() {
      // Spaces in the number are accepted, and the expiry is set a year ahead so the date check
      // passes.
      var engine = Engine("4111 1111 1111 1111", 12, DateTime.Now.Year + 1, "");
      engine.ValidateCard();
      Assert.True(engine.IsDigitCheckPassed());
      Assert.True(engine.IsDateCheckPassed());
      Assert.Equal(1, engine.GetCardType());
      Assert.Equal("Visa", engine.GetCardTypeDescription());
    }

    // Longest fitting prefix: Visa Electron before Visa, Amex by prefix and length 15.
    [Theory]
    [InlineData("4026000000000002", 7)]
    [InlineData("378282246310005", 3)]
    [InlineData("5555555555554444", 2)]
    [InlineData("41111111111111111", 0)]
    public void CardTypeFollowsPrefixAndLength(string number, int type) {
      // A null issuer counts as type 0; the 17-digit number starts like Visa yet finds no issuer.
      CardIssuerInfo issuer = ProtocolEngine.FindIssuer(number);
      Assert.Equal(type, issuer == null ? 0 : issuer.Id);
    }

    // Every result is set before the first failure is thrown.
    [Fact]
    public void BadDigitAndExpiredCardsRefuseAfterSettingResults() {
      // Both checks fail here and code 531 comes from the digit check; month 13 alone gives 532.
      var engine = Engine("4111111111111112", 1, 2001, "");
      var ex = Assert.Throws<CodedException>(() => engine.ValidateCard());
      Assert.Equal(531, ex.ErrorCode());
      Assert.False(engine.IsDigitCheckPassed());
      Assert.False(engine.IsDateCheckPassed());
      Assert.Equal(1, engine.GetCardType());
      engine = Engine("4111111111111111", 13, 2099, "");
      Assert.Equal(532, Assert.Throws<CodedException>(() => engine.ValidateCard()).ErrorCode());
    }

    [Fact]
    public void ExpiryRunsThroughTheLastMonth() {
      // On 31 May 2026, month 5 of two-digit year 26 is still valid, while April 2026 has passed.
      var now = new DateTime(2026, 5, 31);
      Assert.True(ProtocolEngine.IsDateValid(5, 26, now));
      Assert.False(ProtocolEngine.IsDateValid(4, 2026, now));
    }

    [Fact]
    public void TrackDataSuppliesNumberExpiryAndName() {
      // Track 1 expiry 9912 is read as year 2099, month 12, and replaces the empty number and the
      // given month and year.
      var engine = Engine("", 1, 0, "%B4111111111111111^DOE/JOHN^9912101?");
      engine.ValidateCard();
      Assert.Equal(1, engine.GetTrackType());
      Assert.Equal("4111111111111111", engine.GetCardNumber());
      Assert.Equal(12, engine.GetExpMonth());
      Assert.Equal(2099, engine.GetExpYear());
      Assert.Equal("DOE/JOHN", engine.GetNameOnCard());
      engine = Engine("", 1, 0, ";378282246310005=9901?");
      engine.ValidateCard();
      Assert.Equal(2, engine.GetTrackType());
      Assert.Equal(3, engine.GetCardType());
      // Text in neither track format gives 530.
      engine = Engine("", 1, 0, "garbage");
      Assert.Equal(530, Assert.Throws<CodedException>(() => engine.ValidateCard()).ErrorCode());
    }
  }
}
