/*
 * Holds one bank account's details as four text buffers plus two integer codes, an account class
 * and an account type, each of which must be 0 or 1. Every constructor funnels into the
 * six-argument one, which writes each value through its setter, so the range checks also apply at
 * construction. Clone gives the copy its own buffers, and Reset restores the same values the
 * default constructor uses.
 */
using System;
   
   namespace PaymentGateway
   {

		/// <summary>
		/// Holds bank account details.
		/// </summary>
		internal sealed class AccountInfo : ChannelState, System.ICloneable
		{
			/// <summary>
			/// MemberwiseClone copies the two ints; each text buffer is then rebuilt from its text,
			/// so later Set calls on the copy leave the original unchanged.
			/// </summary>
			public  System.Object Clone()
			{
				AccountInfo copy = (AccountInfo) MemberwiseClone();
				copy.accountHolderName = new TextBuffer(accountHolderName.GetText());
				copy.accountNumber = new TextBuffer(accountNumber.GetText());
				copy.bankName = new TextBuffer(bankName.GetText());
				copy.routingNumber = new TextBuffer(routingNumber.GetText());
				return copy;
			}
			private int accountClass;
			private int accountType;
			private TextBuffer accountHolderName = new TextBuffer();
			private TextBuffer accountNumber = new TextBuffer();
			private TextBuffer bankName = new TextBuffer();
			private TextBuffer routingNumber = new TextBuffer();
			
			/// <summary>
			/// Empty strings and a class and type of 0 pass every check, so the default constructor
			/// cannot throw.
			/// </summary>
			public AccountInfo() : this("", "", 0, 0, "", "")
			{
			}
			
			public AccountInfo(string RoutingNumber, string AccountNumber, int AccountClass, int AccountType) : this(RoutingNumber, AccountNumber, AccountClass, AccountType, "", "")
			{
			}
			
			/// <summary>
			/// SetAccountClass and SetAccountType run inside the constructor, so an out-of-range class or type
			/// throws before the object is returned.
			/// </summary>
			public AccountInfo(string RoutingNumber, string AccountNumber, int AccountClass, int AccountType, string CheckNumber, string CompanyName) : base(new System.Object())
			{
				this.SetRoutingNumber(RoutingNumber);
				this.SetAccountNumber(AccountNumber);
				SetAccountClass(AccountClass);
				this.SetAccountType(AccountType) ;
				// The CheckNumber argument is stored as the bank name, and CompanyName is stored
				// as the account holder name.
				SetBankName(CheckNumber);
				SetAccountHolderName(CompanyName);
			}
			
			
			public int SetAccountHolderName(string bstrCompanyName)
			{
				return this.accountHolderName.Set(bstrCompanyName) ;
			}
			
			public int SetAccountNumber(string bstrAccountNumber)
			{
				return this.accountNumber.Set(bstrAccountNumber) ;
			}
			
			public int SetAccountClass(int iAccountClass)
			{
				// Only 0 and 1 pass; for example, 2 or -1 throws code 503 and leaves the previous
				// class in place.
				if ((iAccountClass < 0) || (iAccountClass >= 2))
				{
					throw new CodedException(503, "Invalid AccountClass.");
				}
				this.accountClass = iAccountClass;
				return 0;
			}
			
			public int SetAccountType(int iAccountType)
			{
				// Uses the same range as the account class: 0 or 1, otherwise code 503 is thrown
				// and the old type is kept.
				if ((iAccountType < 0) || (iAccountType >= 2))
				{
					throw new CodedException(503, "Invalid AccountType.");
				}
				this.accountType = iAccountType;
				return 0;
			}
			
			public int SetBankName(string bstrCheckNumber)
			{
				return this.bankName.Set(bstrCheckNumber) ;
			}
			
			public int SetRoutingNumber(string bstrRoutingNumber)
			{
				return this.routingNumber.Set(bstrRoutingNumber) ;
			}
			
			public  string GetAccountHolderName()
			{
				return accountHolderName.GetText() ;
			}
			
			public  string GetAccountNumber()
			{
				return accountNumber.GetText() ;
			}
			
			public  int GetAccountClass()
			{
				return  this.accountClass;
			}
			
			public  int GetAccountType()
			{
				return  this.accountType;
			}
			
			public  string GetBankName()
			{
				return bankName.GetText() ;
			}
			
			public  string GetRoutingNumber()
			{
				return this.routingNumber.GetText() ;
			}
			
			/// <summary>
			/// Class and type go back to 0, which is in range, so Reset does not throw; it always
			/// returns 0.
			/// </summary>
			public  int Reset()
			{
				int ret_code = 0;
				SetAccountHolderName("");
				this.SetAccountNumber("");
				SetAccountClass(0);
				this.SetAccountType(0) ;
				SetBankName("");
				this.SetRoutingNumber("");
				return ret_code;
			}
		}
   }
