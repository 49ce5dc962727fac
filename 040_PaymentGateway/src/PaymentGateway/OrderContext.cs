using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Order settings. The int setters each have a string overload that converts the text to an int
	/// through TextBuffer.W.
	/// </summary>
	internal sealed class OrderContext : System.ICloneable
	{
		public  System.Object Clone()
		{
			OrderContext copy = (OrderContext) MemberwiseClone();
			copy.currency = new TextBuffer(currency.N());
			copy.language = new TextBuffer(language.N());
			copy.locale = new TextBuffer(this.locale.N());
			copy.region = new TextBuffer(region.N());
			copy.host = new TextBuffer(this.host.N());
			copy.path = new TextBuffer(path.N());
			copy.token = new TextBuffer(token.N());
			copy.session = new TextBuffer(session.N());
			copy.Header = new TextBuffer(Header.N());
			copy.Footer = new TextBuffer(Footer.N());
			copy.Body = new TextBuffer(Body.N());
			return copy;
		}
		private int mode;
		private int status;
		private int index;
		private int mask;
		
		private TextBuffer currency = new TextBuffer();
		private TextBuffer language = new TextBuffer();
		private TextBuffer locale = new TextBuffer();
		private TextBuffer region = new TextBuffer();
		private TextBuffer host = new TextBuffer();
		private TextBuffer path = new TextBuffer();
		private TextBuffer token = new TextBuffer();
		private TextBuffer session = new TextBuffer();
		protected internal TextBuffer Header = new TextBuffer();
		protected internal TextBuffer Footer = new TextBuffer();
		protected internal TextBuffer Body = new TextBuffer();
		
		public OrderContext()
		{
			Reset();
		}
		
		public int SetMode(int iTransactionType)
		{
			mode = iTransactionType;
			return 0;
		}
		
		/// <summary>
		/// Text is stored in a temporary buffer and converted with W; the converted value replaces
		/// the mode completely.
		/// </summary>
		public int SetMode(string bstrTransactionType)
		{
			TextBuffer ret_code = new TextBuffer();
			ret_code.w(bstrTransactionType);
			mode = ret_code.W();
			return 0;
		}
		
		public int SetStatus(int iPaymentSource)
		{
			this.status = iPaymentSource;
			return 0;
		}
		
		public int SetStatus(string bstrPaymentSource)
		{
			TextBuffer ret_code = new TextBuffer();
			ret_code.w(bstrPaymentSource);
			this.status = ret_code.W();
			return 0;
		}
		
		public int SetCurrency(string bstrAccountNumber)
		{
			return currency.w(bstrAccountNumber);
		}
		
		public int SetLanguage(string bstrCCAccountNumber)
		{
			return language.w(bstrCCAccountNumber);
		}
		
		public int SetLocale(string bstrCVV2)
		{
			return this.locale.w(bstrCVV2);
		}
		
		public int SetRegion(string bstrCard)
		{
			return region.w(bstrCard);
		}
		
		public int SetHost(string bstrAddress)
		{
			return this.host.w(bstrAddress);
		}
		
		public int SetPath(string bstrSpecialFieldValue)
		{
			return path.w(bstrSpecialFieldValue);
		}
		
		public int SetToken(string bstrPONumber)
		{
			return token.w(bstrPONumber);
		}
		
		public int SetIndex(int iTransactionBatchType)
		{
			index = iTransactionBatchType;
			return 0;
		}
		
		public int SetIndex(string bstrTransactionBatchType)
		{
			TextBuffer ret_code = new TextBuffer();
			ret_code.w(bstrTransactionBatchType);
			index = ret_code.W();
			return 0;
		}
		
		public int SetSession(string bstrTransactionAmount)
		{
			return session.w(bstrTransactionAmount);
		}
		
		public int SetHeader(string bstrULExternalTrackingId)
		{
			return Header.w(bstrULExternalTrackingId);
		}
		
		public int SetFooter(string bstrULSiteTrackingID)
		{
			return Footer.w(bstrULSiteTrackingID);
		}
		
		public int SetBody(string bstrULCustomData)
		{
			return Body.w(bstrULCustomData);
		}
		
		public int SetMask(int iMessageNumber)
		{
			mask = iMessageNumber;
			return 0;
		}
		
		public int SetMask(string bstrMessageNumber)
		{
			TextBuffer ret_code = new TextBuffer();
			ret_code.w(bstrMessageNumber);
			mask = ret_code.W();
			return 0;
		}
		
		public  int GetMode()
		{
			return  this.mode;
		}
		
		public  int GetStatus()
		{
			return  this.status;
		}
		
		public  string GetCurrency()
		{
			return currency.N() ;
		}
		
		
		public  string GetLanguage()
		{
			return language.N() ;
		}
		
		
		public  string GetLocale()
		{
			return this.locale.N() ;
		}
		
		
		public  string GetRegion()
		{
			return region.N() ;
		}
		
		
		public  string GetHost()
		{
			return this.host.N() ;
		}
		
		
		public  string GetPath()
		{
			return path.N() ;
		}
		
		
		public  string GetToken()
		{
			return token.N() ;
		}
		
		public int GetIndex()
		{
			return  this.index;
		}
		
		
		public  string GetSession()
		{
			return session.N() ;
		}
		
		public  string GetHeader()
		{
			return Header.N() ;
		}
		
		public  string GetFooter()
		{
			return Footer.N() ;
		}
		
		public  string GetBody()
		{
			return Body.N() ;
		}
		
		public int GetMask()
		{
			return  this.mask;
		}
		/// <summary>
		/// Index resets to -1 rather than 0, unlike mode, status and mask.
		/// </summary>
		protected internal int Reset()
		{
			int ret_code = 0;
			this.SetMode(0);
			this.SetStatus(0);
			currency.s();
			language.s();
			this.locale.s();
			region.s();
			this.host.s();
			path.s();
			token.s();
			this.SetIndex(- 1);
			session.s();
			Header.s();
			Footer.s();
			Body.s();
			this.SetMask(0) ;
			return ret_code;
		}
	}
}
