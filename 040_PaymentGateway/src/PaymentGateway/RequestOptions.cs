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
			copy.apiLogin = new TextBuffer(apiLogin.N());
			copy.transactionKey = new TextBuffer(transactionKey.N());
			copy.description = new TextBuffer(description.N());
			copy.invoiceNumber = new TextBuffer(invoiceNumber.N());
			copy.reference = new TextBuffer(reference.N());
			copy.comment = new TextBuffer(comment.N());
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
			return apiLogin.w(bstrSeed);
		}
		
		public int SetTransactionKey(string bstrChecksum)
		{
			return transactionKey.w(bstrChecksum);
		}
		
		public int SetDescription(string bstrKey)
		{
			return description.w(bstrKey);
		}
		
		public int SetInvoiceNumber(string bstrMd5Hash)
		{
			return this.invoiceNumber.w(bstrMd5Hash);
		}
		
		public int SetReference(string bstrResult)
		{
			return reference.w(bstrResult);
		}
		
		public int SetComment(string bstrExceptionInfo)
		{
			return comment.w(bstrExceptionInfo);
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
			return apiLogin.N() ;
		}
		
		
		public  string GetTransactionKey()
		{
			return transactionKey.N() ;
		}
		
		
		public  string GetDescription()
		{
			return description.N() ;
		}
		
		
		public  string GetInvoiceNumber()
		{
			return this.invoiceNumber.N() ;
		}
		
		
		public  string GetReference()
		{
			return reference.N() ;
		}
		
		
		public  string GetComment()
		{
			return comment.N() ;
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
			apiLogin.s();
			transactionKey.s();
			description.s();
			reference.s();
			comment.s();
			this.SetMode(0);
			this.invoiceNumber.s();
			this.SetRetries(0) ;
			return ret_code;
		}
	}
}
