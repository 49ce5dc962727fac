using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Shipping address fields.
	/// </summary>
	internal sealed class ShipToAddress : ChannelState, System.ICloneable
	{
		public  System.Object Clone()
		{
			ShipToAddress copy = (ShipToAddress) MemberwiseClone();
			copy.firstName = new TextBuffer(firstName.N());
			copy.lastName = new TextBuffer(lastName.N());
			copy.address = new TextBuffer(address.N());
			copy.city = new TextBuffer(city.N());
			copy.state = new TextBuffer(state.N());
			copy.zip = new TextBuffer(zip.N());
			copy.country = new TextBuffer(country.N());
			copy.phone = new TextBuffer(phone.N());
			copy.email = new TextBuffer(email.N());
			copy.notes = new TextBuffer(notes.N());
			return copy;
		}
		private TextBuffer firstName = new TextBuffer();
		private TextBuffer lastName = new TextBuffer();
		private TextBuffer address = new TextBuffer();
		private TextBuffer city = new TextBuffer();
		private TextBuffer state = new TextBuffer();
		private TextBuffer zip = new TextBuffer();
		private TextBuffer country = new TextBuffer();
		private TextBuffer phone = new TextBuffer();
		private TextBuffer email = new TextBuffer();
		private TextBuffer notes = new TextBuffer();
		
		public ShipToAddress() : base(new System.Object())
		{
			Reset();
		}
		
		/// <summary>
		/// Parameter names in this class do not match the fields; each setter writes only the field
		/// its method name gives.
		/// </summary>
		public int SetFirstName(string bstrSellerEmail)
		{
			return this.firstName.w(bstrSellerEmail);
		}
		
		public int SetLastName(string bstrSellerId)
		{
			return lastName.w(bstrSellerId);
		}
		
		public int SetAddress(string bstrTxnAmount)
		{
			return address.w(bstrTxnAmount);
		}
		
		public int SetCity(string bstrTxnCurrency)
		{
			return city.w(bstrTxnCurrency);
		}
		
		public int SetState(string bstrItemName)
		{
			return state.w(bstrItemName);
		}
		
		public int SetZip(string bstrOption1)
		{
			return this.zip.w(bstrOption1);
		}
		
		public int SetCountry(string bstrOption2)
		{
			return country.w(bstrOption2);
		}
		
		public int SetPhone(string bstrTokenRequest)
		{
			return phone.w(bstrTokenRequest);
		}
		
		public int SetEmail(string bstrNotifyUrl)
		{
			return email.w(bstrNotifyUrl);
		}
		
		public int SetNotes(string bstrTokenResponse)
		{
			return notes.w(bstrTokenResponse);
		}
		
		
		public  string GetFirstName()
		{
			return this.firstName.N() ;
		}
		
		
		public  string GetLastName()
		{
			return lastName.N() ;
		}
		
		
		public  string GetAddress()
		{
			return address.N() ;
		}
		
		
		public  string GetCity()
		{
			return city.N() ;
		}
		
		
		public  string GetState()
		{
			return state.N() ;
		}
		
		
		public  string GetZip()
		{
			return this.zip.N() ;
		}
		
		
		public  string GetCountry()
		{
			return country.N() ;
		}
		
		
		public  string GetPhone()
		{
			return phone.N() ;
		}
		
		
		public  string GetEmail()
		{
			return email.N() ;
		}
		
		
		public  string GetNotes()
		{
			return notes.N() ;
		}
		
		/// <summary>
		/// Empties all ten fields by passing empty strings through the setters; the constructor
		/// relies on this.
		/// </summary>
		public int Reset()
		{
			int ret_code = 0;
			this.SetFirstName("");
			SetLastName("");
			this.SetAddress("");
			SetCity("");
			this.SetState("") ;
			SetZip("");
			this.SetCountry("");
			SetPhone("") ;
			this.SetEmail("");
			SetNotes("");
			return ret_code;
		}
	}
}
