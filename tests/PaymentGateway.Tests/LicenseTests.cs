using System;
using nsoftware.InPay;
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  public class LicenseTests {
    // Each component action runs LicenseHelper.O(id, type, rtk) first: Icharge 24, Retail 25,
    // Recurringbilling 27, Echeck 30, Cardvalidator 71; Level2/3, Check21 and Achconverter use the
    // other names. No key is valid, so every action refuses with the InPayException hosts catch.
    [Theory]
    [InlineData(24, null)]
    [InlineData(71, "")]
    [InlineData(24, "YOUR_INPAY_RUNTIME_LICENSE")]
    public void ComponentCheckRefusesWithoutValidKey(int componentId, string key) {
      Assert.Throws<InPayException>(() => LicenseHelper.O(componentId, typeof(object), key));
      Assert.Throws<InPayException>(() => LicenseHelper.ValidateKey(21, typeof(object), key));
      Assert.Throws<InPayException>(() => LicenseHelper.ValidateRuntimeKey(33, typeof(object), key));
      Assert.Throws<InPayException>(() => LicenseHelper.ValidateRuntimeLicense(73, typeof(object), key));
    }

    // RuntimeLicense and the licence providers derive a key when none is set; none is derived.
    [Fact]
    public void NoRuntimeKeyIsDerived() {
      int error = 0;
      Assert.Null(LicenseHelper.x(24, typeof(object), ref error));
      Assert.NotEqual(0, error);
      Assert.Null(LicenseHelper.GetRuntimeLicense(73, typeof(object), ref error));
    }

    // The providers hand LicenseManager a ByteLicense; with no saved key it holds no key.
    [Fact]
    public void ProviderLicenseWithoutKeyHoldsNone() {
      Assert.Null(new ByteLicense(null).LicenseKey);
      Assert.Null(new RuntimeLicenseContext().GetSavedLicenseKey(typeof(object), null));
    }
  }

  public class ErrorTests {
    // Components wrap engine errors (CodedException) into InPay*Exception; the code comes from
    // the engine error, a socket error's own code, or 700 for anything else.
    [Fact]
    public void EngineErrorCodesReachTheComponentException() {
      var coded = new CodedException(123, "Gateway refused");
      InPayException ex = new InPayIchargeException(coded);
      Assert.Equal(123, ex.Code);
      Assert.Equal("Gateway refused", ex.Message);
      Assert.Equal(10061, CodedException.GetErrorCode(new System.Net.Sockets.SocketException(10061)));
      Assert.Equal(700, CodedException.GetErrorCode(new InvalidOperationException()));
      Assert.Equal(123, new CodedException(coded).ErrorCode());
    }
  }
}
