using System;
using nsoftware.InPay;
using Xunit;

namespace PaymentGateway.Tests {
  // Each component's actions run the licence check first; with no key none of them runs, and a
  // key given to the constructor is refused there.
  public class ComponentLicenseTests {
    [Fact]
    public void ComponentsRefuseWithoutLicence() {
      var charge = new Icharge();
      charge.TransactionAmount = "1.00";
      Assert.ThrowsAny<InPayException>(() => charge.Sale());
      Assert.ThrowsAny<InPayException>(() => charge.AuthOnly());
      Assert.ThrowsAny<InPayException>(() => new Retail().Sale());
      Assert.ThrowsAny<InPayException>(() => new Echeck().Authorize());
      Assert.ThrowsAny<InPayException>(() => new Recurringbilling().CreateSubscription());
      var card = new Cardvalidator();
      card.CardNumber = "4111111111111111";
      Assert.ThrowsAny<InPayException>(() => card.ValidateCard());
      Assert.ThrowsAny<InPayException>(() => new Achconverter().ConvertACH());
      Assert.ThrowsAny<InPayException>(() => new Level2().GetAggregate());
      Assert.ThrowsAny<InPayException>(() => new Level3().GetAggregate());
      Assert.ThrowsAny<InPayException>(() => new Check21().BuildFile());
      Assert.ThrowsAny<Exception>(() => new Level2("YOUR_INPAY_RUNTIME_LICENSE"));
    }
  }
}
