using System;

namespace PaymentGateway
{
	/// <summary>
	/// Line-item fields kept as text buffers.
	/// </summary>
	internal sealed class ItemDetails : System.ICloneable
	{
		public  System.Object Clone()
		{
			ItemDetails copy = (ItemDetails) MemberwiseClone();
			copy.Code = new TextBuffer(Code.N());
			copy.Name = new TextBuffer(Name.N());
			copy.Category = new TextBuffer(Category.N());
			copy.Unit = new TextBuffer(Unit.N());
			copy.Quantity = new TextBuffer(Quantity.N());
			copy.Price = new TextBuffer(Price.N());
			copy.TaxRate = new TextBuffer(TaxRate.N());
			copy.Discount = new TextBuffer(Discount.N());
			copy.Weight = new TextBuffer(Weight.N());
			copy.Url = new TextBuffer(Url.N());
			copy.Vendor = new TextBuffer(Vendor.N());
			copy.Commodity = new TextBuffer(Commodity.N());
			return copy;
		}
		protected internal bool Enabled;
		protected internal TextBuffer Code = new TextBuffer();
		protected internal TextBuffer Name = new TextBuffer();
		protected internal TextBuffer Category = new TextBuffer();
		protected internal TextBuffer Unit = new TextBuffer();
		protected internal TextBuffer Quantity = new TextBuffer();
		protected internal TextBuffer Price = new TextBuffer();
		protected internal TextBuffer TaxRate = new TextBuffer();
		protected internal TextBuffer Discount = new TextBuffer();
		protected internal TextBuffer Weight = new TextBuffer();
		protected internal TextBuffer Url = new TextBuffer();
		protected internal TextBuffer Vendor = new TextBuffer();
		protected internal TextBuffer Commodity = new TextBuffer();
		
		public ItemDetails()
		{
			Reset();
		}

		
		public int SetEnabled(bool bPasswordAuth)
		{
			Enabled = bPasswordAuth;
			return 0;
		}
		
		/// <summary>
		/// Unlike the other classes, these setters always return 0 and ignore the result of the
		/// buffer write.
		/// </summary>
		public int SetCode(string bstrLogin)
		{
			Code.w(bstrLogin);
			return 0;
		}
		
		public int SetName(string bstrPassword)
		{
			Name.w(bstrPassword);
			return 0;
		}
		
		public int SetCategory(string bstrMerchantId)
		{
			Category.w(bstrMerchantId);
			return 0;
		}
		
		public int SetUnit(string bstrMerchantKey)
		{
			Unit.w(bstrMerchantKey);
			return 0;
		}
		
		public int SetQuantity(string bstrMode)
		{
			Quantity.w(bstrMode);
			return 0;
		}
		
		public int SetPrice(string bstrAuthAction)
		{
			Price.w(bstrAuthAction);
			return 0;
		}
		
		public int SetTaxRate(string bstrTxnResultResponse)
		{
			TaxRate.w(bstrTxnResultResponse);
			return 0;
		}
		
		public int SetDiscount(string bstrAuthCode)
		{
			this.Discount.w(bstrAuthCode);
			return 0;
		}
		
		public int SetWeight(string bstrTxnId)
		{
			Weight.w(bstrTxnId);
			return 0;
		}
		
		public int SetUrl(string bstrError)
		{
			Url.w(bstrError);
			return 0;
		}
		
		public int SetVendor(string bstrExceptionInfo)
		{
			this.Vendor.w(bstrExceptionInfo);
			return 0;
		}
		
		public int SetCommodity(string bstrXmlPayload)
		{
			Commodity.w(bstrXmlPayload);
			return 0;
		}
		
		public  bool IsEnabled()
		{
			return  this.Enabled;
		}
		
		public  string GetCode()
		{
			return Code.N() ;
		}
		
		
		public  string GetName()
		{
			return Name.N() ;
		}
		
		
		public  string GetCategory()
		{
			return Category.N() ;
		}
		
		
		public  string GetUnit()
		{
			return Unit.N() ;
		}
		
		
		public  string GetQuantity()
		{
			return Quantity.N() ;
		}
		
		
		public  string GetPrice()
		{
			return Price.N() ;
		}
		
		
		public  string GetTaxRate()
		{
			return TaxRate.N() ;
		}
		
		
		public  string GetDiscount()
		{
			return this.Discount.N() ;
		}
		
		
		public  string GetWeight()
		{
			return Weight.N() ;
		}
		
		
		public  string GetUrl()
		{
			return Url.N() ;
		}
		
		
		public  string GetVendor()
		{
			return this.Vendor.N() ;
		}
		
		
		public  string GetCommodity()
		{
			return Commodity.N() ;
		}
		/// <summary>
		/// Sets Enabled to false and empties every field; the constructor relies on this to start
		/// from a known state.
		/// </summary>
		protected internal int Reset()
		{
			Enabled = false;
			Code.s();
			Name.s();
			Category.s();
			Unit.s();
			Quantity.s();
			Price.s();
			TaxRate.s();
			this.Discount.s();
			Weight.s();
			Url.s();
			this.Vendor.s();
			Commodity.s() ;
			return 0;
		}
		/// <summary>
		/// Quantity is not passed to the writer. The writer is local and its output is never
		/// returned, so the result is always 0.
		/// </summary>
		protected internal int WriteFields()
		{
			int ret_code = 0;
			ColumnWriter out1 = new ColumnWriter();
			out1.af(Code);
			out1.af(Name);
			out1.af(Category);
			out1.af(Unit);
			out1.af(Price);
			out1.af(TaxRate);
			out1.af(this.Discount);
			out1.af(Weight);
			out1.af(Url);
			out1.af(this.Vendor);
			out1.af(Commodity);
			return ret_code;
		}
	}
}
