using System;
   
   namespace PaymentGateway
   {

		/// <summary>
		/// Holds bank account details.
		/// </summary>
		internal sealed class AccountInfo : ChannelState, System.ICloneable
		{
			public  System.Object Clone()
			{
				AccountInfo copy = (AccountInfo) MemberwiseClone();
				copy.nameText = new TextBuffer(nameText.N());
				copy.codeText = new TextBuffer(codeText.N());
				copy.referenceText = new TextBuffer(referenceText.N());
				copy.labelText = new TextBuffer(labelText.N());
				return copy;
			}
			private int accountClass;
			private int accountType;
			private TextBuffer nameText = new TextBuffer();
			private TextBuffer codeText = new TextBuffer();
			private TextBuffer referenceText = new TextBuffer();
			private TextBuffer labelText = new TextBuffer();
			
			public AccountInfo() : this("", "", 0, 0, "", "")
			{
			}
			
			public AccountInfo(string RoutingNumber, string AccountNumber, int AccountClass, int AccountType) : this(RoutingNumber, AccountNumber, AccountClass, AccountType, "", "")
			{
			}
			
			/// <summary>
			/// SetClass and SetType run inside the constructor, so an out-of-range class or type
			/// throws before the object is returned.
			/// </summary>
			public AccountInfo(string RoutingNumber, string AccountNumber, int AccountClass, int AccountType, string CheckNumber, string CompanyName) : base(new System.Object())
			{
				this.SetLabel(RoutingNumber);
				this.SetCode(AccountNumber);
				SetClass(AccountClass);
				this.SetType(AccountType) ;
				SetReference(CheckNumber);
				SetName(CompanyName);
			}
			
			
			public int SetName(string bstrCompanyName)
			{
				return this.nameText.w(bstrCompanyName) ;
			}
			
			public int SetCode(string bstrAccountNumber)
			{
				return this.codeText.w(bstrAccountNumber) ;
			}
			
			public int SetClass(int iAccountClass)
			{
				// Only 0 and 1 are accepted; any other value throws code 503 and leaves the
				// previous value in place.
				if ((iAccountClass < 0) || (iAccountClass >= 2))
				{
					throw new CodedException(503, "Invalid AccountClass.");
				}
				this.accountClass = iAccountClass;
				return 0;
			}
			
			public int SetType(int iAccountType)
			{
				// Only 0 and 1 are accepted; any other value throws code 503 and leaves the
				// previous value in place.
				if ((iAccountType < 0) || (iAccountType >= 2))
				{
					throw new CodedException(503, "Invalid AccountType.");
				}
				this.accountType = iAccountType;
				return 0;
			}
			
			public int SetReference(string bstrCheckNumber)
			{
				return this.referenceText.w(bstrCheckNumber) ;
			}
			
			public int SetLabel(string bstrRoutingNumber)
			{
				return this.labelText.w(bstrRoutingNumber) ;
			}
			
			public  string GetName()
			{
				return nameText.N() ;
			}
			
			public  string GetCode()
			{
				return codeText.N() ;
			}
			
			public  int GetClass()
			{
				return  this.accountClass;
			}
			
			public  int GetType()
			{
				return  this.accountType;
			}
			
			public  string GetReference()
			{
				return referenceText.N() ;
			}
			
			public  string GetLabel()
			{
				return this.labelText.N() ;
			}
			
			/// <summary>
			/// Resets every field to empty and class and type to 0, which are both inside the valid
			/// range.
			/// </summary>
			public  int Reset()
			{
				int ret_code = 0;
				SetName("");
				this.SetCode("");
				SetClass(0);
				this.SetType(0) ;
				SetReference("");
				this.SetLabel("");
				return ret_code;
			}
		}
   }
