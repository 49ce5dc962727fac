using System;
   
   namespace PaymentGateway
   {
		
		/// <summary>
		/// Billing address with an index and an active flag.
		/// </summary>
		internal sealed class BillToAddress : System.ICloneable
		{
			public  System.Object Clone()
			{
				BillToAddress copy = (BillToAddress) MemberwiseClone();
				copy.company = new TextBuffer(company.N());
				copy.street = new TextBuffer(street.N());
				copy.street2 = new TextBuffer(street2.N());
				copy.city = new TextBuffer(city.N());
				copy.state = new TextBuffer(state.N());
				copy.zip = new TextBuffer(zip.N());
				copy.country = new TextBuffer(country.N());
				copy.phone = new TextBuffer(phone.N());
				copy.email = new TextBuffer(email.N());
				copy.fax = new TextBuffer(fax.N());
				copy.website = new TextBuffer(website.N());
				copy.notes = new TextBuffer(notes.N());
				return copy;
			}
			private int index;
			private bool isActive;
			private TextBuffer company = new TextBuffer();
			private TextBuffer street = new TextBuffer();
			private TextBuffer street2 = new TextBuffer();
			private TextBuffer city = new TextBuffer();
			private TextBuffer state = new TextBuffer();
			private TextBuffer zip = new TextBuffer();
			private TextBuffer country = new TextBuffer();
			private TextBuffer phone = new TextBuffer();
			private TextBuffer email = new TextBuffer();
			private TextBuffer fax = new TextBuffer();
			private TextBuffer website = new TextBuffer();
			private TextBuffer notes = new TextBuffer();
			
			public BillToAddress()
			{
				Reset();
			}
			
			
			public  string GetCompany()
			{
				return company.N() ;
			}
			
			
			public  string GetStreet()
			{
				return street.N() ;
			}
			
			
			public  string GetStreet2()
			{
				return street2.N() ;
			}
			
			
			public  string GetCity()
			{
				return city.N() ;
			}
			
			
			public  string GetState()
			{
				return this.state.N() ;
			}
			
			
			public  string GetZip()
			{
				return zip.N() ;
			}
			
			
			public  int GetIndex()
			{
				return  this.index;
			}
			
			
			public  bool GetIsActive()
			{
				return  this.isActive;
			}
			
			
			public  string GetCountry()
			{
				return this.country.N() ;
			}
			
			
			public  string GetPhone()
			{
				return phone.N() ;
			}
			
			
			public  string GetEmail()
			{
				return email.N() ;
			}
			
			
			public  string GetFax()
			{
				return this.fax.N() ;
			}
			
			
			public  string GetWebsite()
			{
				return website.N() ;
			}
			
			
			public  string GetNotes()
			{
				return notes.N() ;
			}
			
			/// <summary>
			/// Several parameter names here do not match the field they set; the method name is
			/// what decides which field is written.
			/// </summary>
			public int SetCompany(string bstrFirstName)
			{
				return company.w(bstrFirstName);
			}
			
			public int SetStreet(string bstrLastName)
			{
				return street.w(bstrLastName);
			}
			
			public int SetStreet2(string bstrPStreet)
			{
				return street2.w(bstrPStreet);
			}
			
			public int SetCity(string bstrPCity)
			{
				return city.w(bstrPCity);
			}
			
			public int SetState(string bstrPState)
			{
				return this.state.w(bstrPState);
			}
			
			public int SetZip(string bstrPCountry)
			{
				return zip.w(bstrPCountry);
			}

			public int SetIndex(int iCardType)
			{
				this.index = iCardType;
				return 0;
			}
			
			public int SetIsActive(bool bUseSSL)
			{
				this.isActive = bUseSSL;
				return 0;
			}
			
			public int SetCountry(string bstrCardNumber)
			{
				return this.country.w(bstrCardNumber);
			}
			
			public int SetPhone(string bstrSecurityCode)
			{
				return phone.w(bstrSecurityCode);
			}
			
			public int SetEmail(string bstrExMonth)
			{
				return email.w(bstrExMonth);
			}
			
			public int SetFax(string bstrExYear)
			{
				return this.fax.w(bstrExYear);
			}
			
			public int SetWebsite(string bstrUserId)
			{
				return website.w(bstrUserId);
			}
			
			public int SetNotes(string bstrPassword)
			{
				return notes.w(bstrPassword);
			}

			/// <summary>
			/// Clears all text fields and sets index to 0 and the active flag to false; it is also
			/// what the constructor runs.
			/// </summary>
			public int Reset()
			{
				int ret_code = 0;
				company.s();
				street.s();
				street2.s();
				city.s();
				this.state.s();
				zip.s();
				this.country.s();
				phone.s();
				email.s();
				this.fax.s();
				website.s();
				notes.s();
				index = 0;
				isActive = false;
				return ret_code;
			}
		}
   }
