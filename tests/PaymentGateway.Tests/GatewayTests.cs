using System;
using nsoftware.InPay;
using Xunit;

namespace PaymentGateway.Tests {
  // Choosing a gateway (no licence check) loads that gateway's settings, here seen through its URL.
  public class GatewayTests {
    [Fact]
    public void ChoosingAGatewayLoadsItsUrl() {
      var charge = new Icharge();
      charge.Gateway = IchargeGateways.chgwPayflowPro;
      Assert.Equal("https://payflowpro.paypal.com", charge.GatewayURL);
      charge.Gateway = IchargeGateways.chgwAuthorizeNet;
      Assert.Equal("https://secure.authorize.net/gateway/transact.dll", charge.GatewayURL);
      // Gateway 5 is configured by the other half of the configurator (GatewayFieldConfigurator.OtherGateways).
      charge.Gateway = (IchargeGateways)5;
      Assert.Equal("https://secure.netbilling.com:1402/gw/sas/direct3.2", charge.GatewayURL);
      Assert.ThrowsAny<InPayException>(() => charge.Gateway = (IchargeGateways)100);
    }

    // Config("QBXMLAggregate") reports the reply's one-letter AVS code as street and zip results.
    [Theory]
    [InlineData("Y", "Pass", "Pass")]
    [InlineData("Z", "Fail", "Pass")]
    public void AvsCodeGivesStreetAndZipResults(string code, string street, string zip) {
      var engine = new PaymentGateway.BrowserBridge(null, new object());
      engine.OnFieldParsed(5, code);
      string xml = engine.BuildCreditCardXml();
      Assert.Contains("<AVSStreet>" + street + "</AVSStreet>", xml);
      Assert.Contains("<AVSZip>" + zip + "</AVSZip>", xml);
    }
  }
}
