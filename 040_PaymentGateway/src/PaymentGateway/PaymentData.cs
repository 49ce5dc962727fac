using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Card, track and bank account data.
	/// </summary>
	internal sealed class PaymentData : System.ICloneable
	{
		public  System.Object Clone()
		{
			PaymentData copy = (PaymentData) MemberwiseClone();
			copy.CardNumber = new TextBuffer(CardNumber.N());
			copy.ExpirationDate = new TextBuffer(ExpirationDate.N());
			copy.CardholderName = new TextBuffer(CardholderName.N());
			copy.CardCode = new TextBuffer(CardCode.N());
			copy.ZipCode = new TextBuffer(ZipCode.N());
			copy.Data = new TextBuffer(Data.N());
			copy.Track2 = new TextBuffer(Track2.N());
			copy.Pin = new TextBuffer(Pin.N());
			copy.Cvv = new TextBuffer(Cvv.N());
			copy.Bank = new TextBuffer(Bank.N());
			copy.RoutingNumber = new TextBuffer(RoutingNumber.N());
			copy.AccountNumber = new TextBuffer(AccountNumber.N());
			return copy;
		}
		protected internal bool Swiped;
		protected internal TextBuffer CardNumber = new TextBuffer();
		protected internal TextBuffer ExpirationDate = new TextBuffer();
		protected internal TextBuffer CardholderName = new TextBuffer();
		protected internal TextBuffer CardCode = new TextBuffer();
		protected internal TextBuffer ZipCode = new TextBuffer();
		protected internal TextBuffer Data = new TextBuffer();
		protected internal TextBuffer Track2 = new TextBuffer();
		protected internal TextBuffer Pin = new TextBuffer();
		protected internal TextBuffer Cvv = new TextBuffer();
		protected internal TextBuffer Bank = new TextBuffer();
		protected internal TextBuffer RoutingNumber = new TextBuffer();
		protected internal TextBuffer AccountNumber = new TextBuffer();
		
		public PaymentData()
		{
			Reset();
		}
		
		
		
		public int SetSwiped(bool bPasswordAuth)
		{
			this.Swiped = bPasswordAuth;
			return 0;
		}
		
		public int SetCardNumber(string bstrLogin)
		{
			CardNumber.w(bstrLogin);
			return 0;
		}
		
		public int SetExpirationDate(string bstrPassword)
		{
			ExpirationDate.w(bstrPassword);
			return 0;
		}
		
		public int SetCardholderName(string bstrMerchantId)
		{
			CardholderName.w(bstrMerchantId);
			return 0;
		}
		
		public int SetCardCode(string bstrMerchantKey)
		{
			CardCode.w(bstrMerchantKey);
			return 0;
		}
		
		public int SetZipCode(string bstrAction)
		{
			ZipCode.w(bstrAction);
			return 0;
		}
		
		/// <summary>
		/// Data can be set from a string or from bytes; both forms write into the same buffer.
		/// </summary>
		public int SetData(string bstrPaymentType)
		{
			Data.w(bstrPaymentType);
			return 0;
		}
		
		public int SetData(byte[] bInputData)
		{
			Data.H(bInputData);
			return 0;
		}
		
		public int SetTrack2(string bstrCheck)
		{
			Track2.w(bstrCheck);
			return 0;
		}
		
		public int SetPin(string bstrAccount)
		{
			Pin.w(bstrAccount);
			return 0;
		}
		
		public int SetCvv(string bstrCreditCard)
		{
			this.Cvv.w(bstrCreditCard);
			return 0;
		}
		
		public int SetBank(string bstrCustomer)
		{
			Bank.w(bstrCustomer);
			return 0;
		}
		
		public int SetRoutingNumber(string bstrSuccessURL)
		{
			RoutingNumber.w(bstrSuccessURL);
			return 0;
		}
		
		public int SetAccountNumber(string bstrCallbackURL)
		{
			this.AccountNumber.w(bstrCallbackURL);
			return 0;
		}
		
		
		public  bool IsSwiped()
		{
			return  this.Swiped;
		}
		
		public  string GetCardNumber()
		{
			return CardNumber.N() ;
		}
		
		
		public  string GetExpirationDate()
		{
			return ExpirationDate.N() ;
		}
		
		
		public  string GetCardholderName()
		{
			return CardholderName.N() ;
		}
		
		
		public  string GetCardCode()
		{
			return CardCode.N() ;
		}
		
		
		public  string GetZipCode()
		{
			return ZipCode.N() ;
		}
		
		
		public  string GetData()
		{
			return Data.N() ;
		}
		
		
		public  string GetTrack2()
		{
			return Track2.N() ;
		}
		
		
		public  string GetPin()
		{
			return Pin.N() ;
		}
		
		
		public  string GetCvv()
		{
			return this.Cvv.N() ;
		}
		
		
		public  string GetBank()
		{
			return Bank.N() ;
		}
		
		
		public  string GetRoutingNumber()
		{
			return RoutingNumber.N() ;
		}
		
		
		public  string GetAccountNumber()
		{
			return this.AccountNumber.N() ;
		}
		/// <summary>
		/// Clears the swiped flag and every field, including the PIN, CVV and account data; the
		/// constructor relies on it.
		/// </summary>
		protected internal int Reset()
		{
			this.Swiped = false;
			CardNumber.s();
			ExpirationDate.s();
			CardholderName.s();
			CardCode.s();
			ZipCode.s();
			Data.s();
			Track2.s();
			Pin.s();
			this.Cvv.s();
			Bank.s();
			RoutingNumber.s();
			this.AccountNumber.s() ;
			return 0;
		}
		/// <summary>
		/// Data is not passed to the writer. The writer is local and its output is never returned,
		/// so the result is always 0.
		/// </summary>
		protected internal int WriteFields()
		{
			int ret_code = 0;
			ColumnWriter out1 = new ColumnWriter();
			out1.af(CardNumber);
			out1.af(ExpirationDate);
			out1.af(CardholderName);
			out1.af(CardCode);
			out1.af(ZipCode);
			out1.af(Track2);
			out1.af(Pin);
			out1.af(this.Cvv);
			out1.af(Bank);
			out1.af(RoutingNumber);
			out1.af(this.AccountNumber);
			return ret_code;
		}
	}
}
