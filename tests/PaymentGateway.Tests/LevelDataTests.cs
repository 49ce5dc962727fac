/*
 * Round-trips Level 2 and Level 3 addendum data through XML: fields are set on one engine, ToXml
 * writes them, and a second engine reads them back for comparison.
 */
using PaymentGateway;
using Xunit;

namespace PaymentGateway.Tests {
  // Level2/Level3 hand their addendum data to Icharge as XML (ToXml) and read it back
  // (ReadXml/LoadLevel3Xml); the engines are driven directly (the components refuse unlicensed).
  public class LevelDataTests {
    [Fact]
    public void Level2DataRoundTripsThroughXml() {
      var data = new Level2Data(null, new object());
      data.SetPoNumber("PO-7");
      data.SetTaxAmount("1.25");
      data.SetTaxExempt(1);
      data.SetShipToZip("27701");
      // The name is added twice and the first value needs XML escaping; reading back yields one
      // field holding the second value.
      data.AddField("CustomerCode", "A&B");
      data.AddField("CustomerCode", "C1");
      string xml = data.ToXml();
      Assert.Contains("<PONumber>PO-7</PONumber>", xml);

      var read = new Level2Data(null, new object());
      read.ReadXml(xml);
      Assert.Equal("PO-7", read.GetPoNumber());
      Assert.Equal("1.25", read.GetTaxAmount());
      Assert.Equal(1, read.GetTaxExempt());
      Assert.Equal("27701", read.GetShipToZip());
      Assert.Equal(1, read.GetSpecialCount());
      Assert.Equal("C1", read.FindSpecialValue("CustomerCode"));
    }

    [Fact]
    public void Level3LineItemsAndTheirFieldsRoundTrip() {
      var data = new Level3Data(null, new object());
      for (int i = 0; i < 2; i++) {
        var item = new BillToAddress();
        item.SetName("Item " + i);
        // Item 1 gets quantity 3 and is the only taxable item.
        item.SetQuantity(i + 2);
        item.SetTaxable(i == 1);
        item.SetTotal("9.99");
        data.GetLineItems().Add(item);
      }
      data.AddLineItemField("1:Color", "Red");
      data.AddLineItemField("Region", "East");
      // A number before the colon picks a line item; with only items 0 and 1, item 5 is refused
      // with 593.
      Assert.Equal(593, Assert.Throws<CodedException>(() => data.AddLineItemField("5:Size", "L")).ErrorCode());

      var read = new Level3Data(null, new object());
      read.LoadLevel3Xml(data.ToXml());
      Assert.Equal(2, read.GetLineItemCount());
      Assert.Equal("Item 1", read.GetName(1));
      Assert.Equal(3, read.GetQuantity(1));
      Assert.False(read.IsTaxable(0));
      Assert.True(read.IsTaxable(1));
      Assert.Equal("9.99", read.GetTotal(0));
      var names = new ValueList();
      var values = new ValueList();
      read.FilterSpecialFields(1, names, values);
      Assert.Equal("Color", names.GetItemText(0));
      Assert.Equal("Red", values.GetItemText(0));
      // Index -1 selects the fields with no item number; the count of 1 shows the lists are
      // refilled, not appended to.
      read.FilterSpecialFields(-1, names, values);
      Assert.Equal("Region", names.GetItemText(0));
      Assert.Equal(1, names.GetCount());
    }
  }
}
