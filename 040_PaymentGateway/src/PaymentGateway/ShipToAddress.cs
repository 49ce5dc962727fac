/*
 * Holds a shipping address as ten text buffers, from first name to phone. The constructor and
 * Reset empty every field by writing empty strings through the setters, and Clone gives the copy
 * its own buffers so the two can change independently. Nothing here checks the format of any
 * field, such as the zip or email.
 */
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
			// MemberwiseClone alone would leave the copy and the original sharing buffers, so each
			// of the ten is rebuilt from its current text.
			ShipToAddress copy = (ShipToAddress) MemberwiseClone();
			copy.firstName = new TextBuffer(firstName.GetText());
			copy.lastName = new TextBuffer(lastName.GetText());
			copy.address = new TextBuffer(address.GetText());
			copy.address2 = new TextBuffer(address2.GetText());
			copy.city = new TextBuffer(city.GetText());
			copy.state = new TextBuffer(state.GetText());
			copy.zip = new TextBuffer(zip.GetText());
			copy.country = new TextBuffer(country.GetText());
			copy.email = new TextBuffer(email.GetText());
			copy.phone = new TextBuffer(phone.GetText());
			return copy;
		}
		private TextBuffer firstName = new TextBuffer();
		private TextBuffer lastName = new TextBuffer();
		private TextBuffer address = new TextBuffer();
		private TextBuffer address2 = new TextBuffer();
		private TextBuffer city = new TextBuffer();
		private TextBuffer state = new TextBuffer();
		private TextBuffer zip = new TextBuffer();
		private TextBuffer country = new TextBuffer();
		private TextBuffer email = new TextBuffer();
		private TextBuffer phone = new TextBuffer();
		
		/// <summary>
		/// The base state gets a fresh object, then Reset writes empty strings into all ten fields.
		/// </summary>
		public ShipToAddress() : base(new System.Object())
		{
			Reset();
		}
		
		/// <summary>
		/// Each setter stores its argument in the buffer named by the method, whatever the
		/// parameter is called, and returns what TextBuffer.Set returns.
		/// </summary>
		public int SetFirstName(string bstrSellerEmail)
		{
			return this.firstName.Set(bstrSellerEmail);
		}
		
		public int SetLastName(string bstrSellerId)
		{
			return lastName.Set(bstrSellerId);
		}
		
		public int SetAddress(string bstrTxnAmount)
		{
			return address.Set(bstrTxnAmount);
		}
		
		public int SetAddress2(string bstrTxnCurrency)
		{
			return address2.Set(bstrTxnCurrency);
		}
		
		public int SetCity(string bstrItemName)
		{
			return city.Set(bstrItemName);
		}
		
		public int SetState(string bstrOption1)
		{
			return this.state.Set(bstrOption1);
		}
		
		public int SetZip(string bstrOption2)
		{
			return zip.Set(bstrOption2);
		}
		
		public int SetCountry(string bstrTokenRequest)
		{
			return country.Set(bstrTokenRequest);
		}
		
		public int SetEmail(string bstrNotifyUrl)
		{
			return email.Set(bstrNotifyUrl);
		}
		
		public int SetPhone(string bstrTokenResponse)
		{
			return phone.Set(bstrTokenResponse);
		}
		
		
		public  string GetFirstName()
		{
			return this.firstName.GetText() ;
		}
		
		
		public  string GetLastName()
		{
			return lastName.GetText() ;
		}
		
		
		public  string GetAddress()
		{
			return address.GetText() ;
		}
		
		
		public  string GetAddress2()
		{
			return address2.GetText() ;
		}
		
		
		public  string GetCity()
		{
			return city.GetText() ;
		}
		
		
		public  string GetState()
		{
			return this.state.GetText() ;
		}
		
		
		public  string GetZip()
		{
			return zip.GetText() ;
		}
		
		
		public  string GetCountry()
		{
			return country.GetText() ;
		}
		
		
		public  string GetEmail()
		{
			return email.GetText() ;
		}
		
		
		public  string GetPhone()
		{
			return phone.GetText() ;
		}
		
		/// <summary>
		/// Uses the setters with empty strings instead of Clear, always returns 0 and ignores the
		/// setters' return values.
		/// </summary>
		public int Reset()
		{
			int ret_code = 0;
			this.SetFirstName("");
			SetLastName("");
			this.SetAddress("");
			SetAddress2("");
			this.SetCity("") ;
			SetState("");
			this.SetZip("");
			SetCountry("") ;
			this.SetEmail("");
			SetPhone("");
			return ret_code;
		}
	}
}
