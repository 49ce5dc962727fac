using System;
using nsoftware.InPay;
using Xunit;

namespace PaymentGateway.Tests {
  // The gateway components: every transaction runs the licence check first, while choosing a
  // gateway (no check) loads that gateway's settings, here seen through its URL.
  public class GatewayTests {
    [Fact]
    public void GatewayComponentsRefuseWithoutLicence() {
      var charge = new Icharge();
      charge.TransactionAmount = "1.00";
      Assert.ThrowsAny<InPayException>(() => charge.Sale());
      Assert.ThrowsAny<InPayException>(() => charge.AuthOnly());
      Assert.ThrowsAny<InPayException>(() => new Retail().Sale());
      Assert.ThrowsAny<InPayException>(() => new Echeck().Authorize());
      Assert.ThrowsAny<InPayException>(() => new Recurringbilling().CreateSubscription());
    }

    [Fact]
    public void ChoosingAGatewayLoadsItsUrl() {
      var charge = new Icharge();
      charge.Gateway = IchargeGateways.chgwPayflowPro;
      Assert.Equal("https://payflowpro.paypal.com", charge.GatewayURL);
      charge.Gateway = IchargeGateways.chgwAuthorizeNet;
      Assert.Equal("https://secure.authorize.net/gateway/transact.dll", charge.GatewayURL);
      // Gateway 5 is configured by the other half of the configurator (GatewayFieldConfigurator.2).
      charge.Gateway = (IchargeGateways)5;
      Assert.Equal("https://secure.netbilling.com:1402/gw/sas/direct3.2", charge.GatewayURL);
      Assert.ThrowsAny<InPayException>(() => charge.Gateway = (IchargeGateways)100);
    }
  }
}
