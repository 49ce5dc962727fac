/*
 * Stores the fields of one line item: twelve text values such as codes, amounts, rates and totals,
 * plus an integer quantity and a taxable flag. Amounts and rates stay as text and are never parsed
 * or checked here. The constructor runs Reset so every instance starts empty, and Clone gives the
 * copy independent buffers so the two can be edited separately.
 */
using System;
   
   namespace PaymentGateway
   {
		
		/// <summary>
		/// One Level 3 line item (engine of EPLineItem).
		/// </summary>
		internal sealed class BillToAddress : System.ICloneable
		{
			/// <summary>
			/// MemberwiseClone carries over quantity and taxable; each of the twelve buffers is
			/// then replaced with a new one holding the same text, so the copy shares no buffer
			/// with the original.
			/// </summary>
			public  System.Object Clone()
			{
				BillToAddress copy = (BillToAddress) MemberwiseClone();
				copy.commodityCode = new TextBuffer(commodityCode.GetText());
				copy.description = new TextBuffer(description.GetText());
				copy.discountAmount = new TextBuffer(discountAmount.GetText());
				copy.discountRate = new TextBuffer(discountRate.GetText());
				copy.name = new TextBuffer(name.GetText());
				copy.productCode = new TextBuffer(productCode.GetText());
				copy.taxAmount = new TextBuffer(taxAmount.GetText());
				copy.taxRate = new TextBuffer(taxRate.GetText());
				copy.taxType = new TextBuffer(taxType.GetText());
				copy.total = new TextBuffer(total.GetText());
				copy.unitCost = new TextBuffer(unitCost.GetText());
				copy.units = new TextBuffer(units.GetText());
				return copy;
			}
			/// <summary>
			/// Quantity is not tied to the units or total text; nothing here keeps them consistent.
			/// </summary>
			private int quantity;
			private bool taxable;
			private TextBuffer commodityCode = new TextBuffer();
			private TextBuffer description = new TextBuffer();
			private TextBuffer discountAmount = new TextBuffer();
			private TextBuffer discountRate = new TextBuffer();
			private TextBuffer name = new TextBuffer();
			private TextBuffer productCode = new TextBuffer();
			private TextBuffer taxAmount = new TextBuffer();
			private TextBuffer taxRate = new TextBuffer();
			private TextBuffer taxType = new TextBuffer();
			private TextBuffer total = new TextBuffer();
			private TextBuffer unitCost = new TextBuffer();
			private TextBuffer units = new TextBuffer();
			
			public BillToAddress()
			{
				// Field initializers have already created the buffers, so Reset here only clears
				// them and sets the two plain values.
				Reset();
			}
			
			
			public  string GetCommodityCode()
			{
				return commodityCode.GetText() ;
			}
			
			
			public  string GetDescription()
			{
				return description.GetText() ;
			}
			
			
			public  string GetDiscountAmount()
			{
				return discountAmount.GetText() ;
			}
			
			
			public  string GetDiscountRate()
			{
				return discountRate.GetText() ;
			}
			
			
			public  string GetName()
			{
				return this.name.GetText() ;
			}
			
			
			public  string GetProductCode()
			{
				return productCode.GetText() ;
			}
			
			
			public  int GetQuantity()
			{
				return  this.quantity;
			}
			
			
			public  bool IsTaxable()
			{
				return  this.taxable;
			}
			
			
			public  string GetTaxAmount()
			{
				return this.taxAmount.GetText() ;
			}
			
			
			public  string GetTaxRate()
			{
				return taxRate.GetText() ;
			}
			
			
			public  string GetTaxType()
			{
				return taxType.GetText() ;
			}
			
			
			public  string GetTotal()
			{
				return this.total.GetText() ;
			}
			
			
			public  string GetUnitCost()
			{
				return unitCost.GetText() ;
			}
			
			
			public  string GetUnits()
			{
				return units.GetText() ;
			}
			
			/// <summary>
			/// Each string setter stores its argument in the buffer named by the method, whatever
			/// the parameter is called, and returns what TextBuffer.Set returns.
			/// </summary>
			public int SetCommodityCode(string bstrFirstName)
			{
				return commodityCode.Set(bstrFirstName);
			}
			
			public int SetDescription(string bstrLastName)
			{
				return description.Set(bstrLastName);
			}
			
			public int SetDiscountAmount(string bstrPStreet)
			{
				return discountAmount.Set(bstrPStreet);
			}
			
			public int SetDiscountRate(string bstrPCity)
			{
				return discountRate.Set(bstrPCity);
			}
			
			public int SetName(string bstrPState)
			{
				return this.name.Set(bstrPState);
			}
			
			public int SetProductCode(string bstrPCountry)
			{
				return productCode.Set(bstrPCountry);
			}

			/// <summary>
			/// Any int is accepted, including zero and negatives, and the call always returns 0.
			/// </summary>
			public int SetQuantity(int iCardType)
			{
				this.quantity = iCardType;
				return 0;
			}
			
			/// <summary>
			/// The flag is only stored; no tax field is cleared or computed when it changes.
			/// </summary>
			public int SetTaxable(bool bUseSSL)
			{
				this.taxable = bUseSSL;
				return 0;
			}
			
			public int SetTaxAmount(string bstrCardNumber)
			{
				return this.taxAmount.Set(bstrCardNumber);
			}
			
			public int SetTaxRate(string bstrSecurityCode)
			{
				return taxRate.Set(bstrSecurityCode);
			}
			
			public int SetTaxType(string bstrExMonth)
			{
				return taxType.Set(bstrExMonth);
			}
			
			/// <summary>
			/// Total is kept as the given text; it is not derived from unit cost, units or
			/// quantity.
			/// </summary>
			public int SetTotal(string bstrExYear)
			{
				return this.total.Set(bstrExYear);
			}
			
			public int SetUnitCost(string bstrUserId)
			{
				return unitCost.Set(bstrUserId);
			}
			
			public int SetUnits(string bstrPassword)
			{
				return units.Set(bstrPassword);
			}

			/// <summary>
			/// Clears all text fields and sets quantity to 0 and the taxable flag to false; it is also
			/// what the constructor runs.
			/// </summary>
			public int Reset()
			{
				int ret_code = 0;
				commodityCode.Clear();
				description.Clear();
				discountAmount.Clear();
				discountRate.Clear();
				this.name.Clear();
				productCode.Clear();
				this.taxAmount.Clear();
				taxRate.Clear();
				taxType.Clear();
				this.total.Clear();
				unitCost.Clear();
				units.Clear();
				quantity = 0;
				taxable = false;
				return ret_code;
			}
		}
   }
