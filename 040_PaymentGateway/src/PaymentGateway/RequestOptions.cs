using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Holds login and request settings; the constructor calls Reset, so a new instance starts with
	/// empty strings and zero values.
	/// </summary>
	internal sealed class RequestOptions : ChannelState, System.ICloneable
	{
		public  System.Object Clone()
		{
			RequestOptions copy = (RequestOptions) MemberwiseClone();
			copy.apiLogin = new TextBuffer(apiLogin.GetText());
			copy.transactionKey = new TextBuffer(transactionKey.GetText());
			copy.description = new TextBuffer(description.GetText());
			copy.invoiceNumber = new TextBuffer(invoiceNumber.GetText());
			copy.reference = new TextBuffer(reference.GetText());
			copy.comment = new TextBuffer(comment.GetText());
			return copy;
		}
		private int mode;
		private int retries;
		
		private TextBuffer apiLogin = new TextBuffer();
		private TextBuffer transactionKey = new TextBuffer();
		private TextBuffer description = new TextBuffer();
		private TextBuffer invoiceNumber = new TextBuffer();
		private TextBuffer reference = new TextBuffer();
		private TextBuffer comment = new TextBuffer();

		internal ColumnWriter XmlWriter = new ColumnWriter();
		
		public RequestOptions() : base(new System.Object())
		{
			this.Reset();
		}
		
		/// <summary>
		/// Parameter names in this class do not match the fields; each setter writes only the field
		/// its method name gives.
		/// </summary>
		public int SetApiLogin(string bstrSeed)
		{
			return apiLogin.Set(bstrSeed);
		}
		
		public int SetTransactionKey(string bstrChecksum)
		{
			return transactionKey.Set(bstrChecksum);
		}
		
		public int SetDescription(string bstrKey)
		{
			return description.Set(bstrKey);
		}
		
		public int SetInvoiceNumber(string bstrMd5Hash)
		{
			return this.invoiceNumber.Set(bstrMd5Hash);
		}
		
		public int SetReference(string bstrResult)
		{
			return reference.Set(bstrResult);
		}
		
		public int SetComment(string bstrExceptionInfo)
		{
			return comment.Set(bstrExceptionInfo);
		}
		
		public int SetMode(int eHashMethod)
		{
			this.mode = eHashMethod;
			return 0;
		}
		
		public int SetRetries(int eExtendedHash)
		{
			retries = eExtendedHash;
			return 0;
		}
		
		
		public  string GetApiLogin()
		{
			return apiLogin.GetText() ;
		}
		
		
		public  string GetTransactionKey()
		{
			return transactionKey.GetText() ;
		}
		
		
		public  string GetDescription()
		{
			return description.GetText() ;
		}
		
		
		public  string GetInvoiceNumber()
		{
			return this.invoiceNumber.GetText() ;
		}
		
		
		public  string GetReference()
		{
			return reference.GetText() ;
		}
		
		
		public  string GetComment()
		{
			return comment.GetText() ;
		}
		
		public int GetMode()
		{
			return  this.mode;
		}
		
		public int GetRetries()
		{
			return  this.retries;
		}

		/// <summary>
		/// Mode and retries go back to 0; SetMode and SetRetries do no range checks, so any int is
		/// stored as given.
		/// </summary>
		public int Reset()
		{
			int ret_code = 0;
			apiLogin.Clear();
			transactionKey.Clear();
			description.Clear();
			reference.Clear();
			comment.Clear();
			this.SetMode(0);
			this.invoiceNumber.Clear();
			this.SetRetries(0) ;
			return ret_code;
		}
	}
}
