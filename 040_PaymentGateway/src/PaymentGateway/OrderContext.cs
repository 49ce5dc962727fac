/*
 * Holds order settings as four integers and eleven text buffers, with no checks on any value. Each
 * integer setter also has a text form that parses the text through a temporary TextBuffer and
 * replaces the stored number. Reset, which the constructor runs, sets mode, status and mask to 0
 * but index to -1. Clone gives the copy its own buffers while copying the integers.
 */
using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Order settings. The int setters each have a string overload that converts the text to an int
	/// through TextBuffer.ToInt.
	/// </summary>
	internal sealed class OrderContext : System.ICloneable
	{
		public  System.Object Clone()
		{
			// MemberwiseClone copies mode, status, index and mask; every buffer, including the
			// three protected internal ones, is then rebuilt from its text.
			OrderContext copy = (OrderContext) MemberwiseClone();
			copy.currency = new TextBuffer(currency.GetText());
			copy.language = new TextBuffer(language.GetText());
			copy.locale = new TextBuffer(this.locale.GetText());
			copy.region = new TextBuffer(region.GetText());
			copy.host = new TextBuffer(this.host.GetText());
			copy.path = new TextBuffer(path.GetText());
			copy.token = new TextBuffer(token.GetText());
			copy.session = new TextBuffer(session.GetText());
			copy.Header = new TextBuffer(Header.GetText());
			copy.Footer = new TextBuffer(Footer.GetText());
			copy.Body = new TextBuffer(Body.GetText());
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
		/// <summary>
		/// Header, Footer and Body are protected internal, so other code in the assembly can read
		/// or write them without the setters.
		/// </summary>
		protected internal TextBuffer Header = new TextBuffer();
		protected internal TextBuffer Footer = new TextBuffer();
		protected internal TextBuffer Body = new TextBuffer();
		
		public OrderContext()
		{
			Reset();
		}
		
		/// <summary>
		/// Any int is stored and 0 is returned; 0 is also the mode that Reset sets.
		/// </summary>
		public int SetMode(int iTransactionType)
		{
			mode = iTransactionType;
			return 0;
		}
		
		/// <summary>
		/// Text is stored in a temporary buffer and converted with ToInt; the converted value replaces
		/// the mode completely.
		/// </summary>
		public int SetMode(string bstrTransactionType)
		{
			TextBuffer ret_code = new TextBuffer();
			ret_code.Set(bstrTransactionType);
			mode = ret_code.ToInt();
			return 0;
		}
		
		public int SetStatus(int iPaymentSource)
		{
			this.status = iPaymentSource;
			return 0;
		}
		
		public int SetStatus(string bstrPaymentSource)
		{
			// Works as the text form of SetMode: the text goes through a temporary buffer and
			// ToInt, and whatever ToInt yields becomes the status.
			TextBuffer ret_code = new TextBuffer();
			ret_code.Set(bstrPaymentSource);
			this.status = ret_code.ToInt();
			return 0;
		}
		
		/// <summary>
		/// String setters store the argument in the buffer named by the method, whatever the
		/// parameter is called, and return what TextBuffer.Set returns.
		/// </summary>
		public int SetCurrency(string bstrAccountNumber)
		{
			return currency.Set(bstrAccountNumber);
		}
		
		public int SetLanguage(string bstrCCAccountNumber)
		{
			return language.Set(bstrCCAccountNumber);
		}
		
		public int SetLocale(string bstrCVV2)
		{
			return this.locale.Set(bstrCVV2);
		}
		
		public int SetRegion(string bstrCard)
		{
			return region.Set(bstrCard);
		}
		
		public int SetHost(string bstrAddress)
		{
			return this.host.Set(bstrAddress);
		}
		
		public int SetPath(string bstrSpecialFieldValue)
		{
			return path.Set(bstrSpecialFieldValue);
		}
		
		public int SetToken(string bstrPONumber)
		{
			return token.Set(bstrPONumber);
		}
		
		/// <summary>
		/// Index has no bounds check; Reset uses -1, and any other int is stored as given.
		/// </summary>
		public int SetIndex(int iTransactionBatchType)
		{
			index = iTransactionBatchType;
			return 0;
		}
		
		public int SetIndex(string bstrTransactionBatchType)
		{
			// Follows the same path as the other text setters: a temporary buffer, then ToInt into
			// index.
			TextBuffer ret_code = new TextBuffer();
			ret_code.Set(bstrTransactionBatchType);
			index = ret_code.ToInt();
			return 0;
		}
		
		public int SetSession(string bstrTransactionAmount)
		{
			return session.Set(bstrTransactionAmount);
		}
		
		public int SetHeader(string bstrULExternalTrackingId)
		{
			return Header.Set(bstrULExternalTrackingId);
		}
		
		public int SetFooter(string bstrULSiteTrackingID)
		{
			return Footer.Set(bstrULSiteTrackingID);
		}
		
		public int SetBody(string bstrULCustomData)
		{
			return Body.Set(bstrULCustomData);
		}
		
		public int SetMask(int iMessageNumber)
		{
			mask = iMessageNumber;
			return 0;
		}
		
		public int SetMask(string bstrMessageNumber)
		{
			TextBuffer ret_code = new TextBuffer();
			ret_code.Set(bstrMessageNumber);
			mask = ret_code.ToInt();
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
			return currency.GetText() ;
		}
		
		
		public  string GetLanguage()
		{
			return language.GetText() ;
		}
		
		
		public  string GetLocale()
		{
			return this.locale.GetText() ;
		}
		
		
		public  string GetRegion()
		{
			return region.GetText() ;
		}
		
		
		public  string GetHost()
		{
			return this.host.GetText() ;
		}
		
		
		public  string GetPath()
		{
			return path.GetText() ;
		}
		
		
		public  string GetToken()
		{
			return token.GetText() ;
		}
		
		public int GetIndex()
		{
			return  this.index;
		}
		
		
		public  string GetSession()
		{
			return session.GetText() ;
		}
		
		public  string GetHeader()
		{
			return Header.GetText() ;
		}
		
		public  string GetFooter()
		{
			return Footer.GetText() ;
		}
		
		public  string GetBody()
		{
			return Body.GetText() ;
		}
		
		public int GetMask()
		{
			return  this.mask;
		}
		protected internal int Reset()
		{
			int ret_code = 0;
			this.SetMode(0);
			this.SetStatus(0);
			currency.Clear();
			language.Clear();
			this.locale.Clear();
			region.Clear();
			this.host.Clear();
			path.Clear();
			token.Clear();
			// Index is the only integer reset to -1; the other three go back to 0.
			this.SetIndex(- 1);
			session.Clear();
			Header.Clear();
			Footer.Clear();
			Body.Clear();
			// Mask is set last; the order of these steps does not matter because each one touches
			// a different field.
			this.SetMask(0) ;
			return ret_code;
		}
	}
}
