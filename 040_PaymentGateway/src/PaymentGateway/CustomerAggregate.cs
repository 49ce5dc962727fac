using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Customer record that can be written to and read from an EPCustomer XML element.
	/// </summary>
	internal sealed class CustomerAggregate : ChannelState, System.ICloneable
	{
		public  System.Object Clone()
		{
			CustomerAggregate copy = (CustomerAggregate) MemberwiseClone();
			copy.fullName = new TextBuffer(fullName.N());
			copy.firstName = new TextBuffer(firstName.N());
			copy.lastName = new TextBuffer(lastName.N());
			copy.address = new TextBuffer(address.N());
			copy.address2 = new TextBuffer(address2.N());
			copy.city = new TextBuffer(city.N());
			copy.state = new TextBuffer(state.N());
			copy.country = new TextBuffer(country.N());
			copy.zip = new TextBuffer(zip.N());
			copy.email = new TextBuffer(email.N());
			copy.fax = new TextBuffer(fax.N());
			copy.phone = new TextBuffer(phone.N());
			copy.id = new TextBuffer(id.N());
			return copy;
		}
		
		private TextBuffer fullName = new TextBuffer();
		private TextBuffer firstName = new TextBuffer();
		private TextBuffer lastName = new TextBuffer();
		private TextBuffer address = new TextBuffer();
		private TextBuffer address2 = new TextBuffer();
		private TextBuffer city = new TextBuffer();
		private TextBuffer state = new TextBuffer();
		private TextBuffer country = new TextBuffer();
		private TextBuffer zip = new TextBuffer();
		private TextBuffer email = new TextBuffer();
		private TextBuffer fax = new TextBuffer();
		private TextBuffer phone = new TextBuffer();
		private TextBuffer id = new TextBuffer();

		/// <summary>
		/// Reused by every ToXml call and cleared first, so the string returned by an earlier call
		/// is the only copy of that result.
		/// </summary>
		internal TextBuffer XmlBuffer = new TextBuffer();
		internal ColumnWriter XmlWriter = new ColumnWriter();
		
		public CustomerAggregate() : base(new System.Object())
		{
			ClearFields();
		}
		
		public int SetFullName(string bstrName)
		{
			return fullName.w(bstrName);
		}
		
		public int SetFirstName(string bstrFirstName)
		{
			return firstName.w(bstrFirstName);
		}
		
		public int SetLastName(string bstrLastName)
		{
			return lastName.w(bstrLastName);
		}
		
		public int SetAddress(string bstrAddress)
		{
			return address.w(bstrAddress);
		}
		
		public int SetAddress2(string bstrAddress2)
		{
			return this.address2.w(bstrAddress2);
		}
		
		public int SetCity(string bstrCity)
		{
			return this.city.w(bstrCity);
		}
		
		public int SetState(string bstrState)
		{
			return this.state.w(bstrState);
		}
		
		public int SetZip(string bstrZip)
		{
			return zip.w(bstrZip);
		}
		
		public int SetCountry(string bstrCountry)
		{
			return country.w(bstrCountry);
		}
		
		public int SetEmail(string bstrEmail)
		{
			return email.w(bstrEmail);
		}
		
		public int SetFax(string bstrFax)
		{
			return fax.w(bstrFax);
		}
		
		public int SetPhone(string bstrPhone)
		{
			return phone.w(bstrPhone);
		}
		
		public int SetId(string bstrId)
		{
			return id.w(bstrId);
		}
		
		public string GetFullName()
		{
			return fullName.N() ;
		}
		
		
		public string GetFirstName()
		{
			return firstName.N() ;
		}
		
		
		public string GetLastName()
		{
			return lastName.N() ;
		}
		
		
		public string GetAddress()
		{
			return address.N() ;
		}
		
		
		public  string GetAddress2()
		{
			return this.address2.N() ;
		}
		
		
		public  string GetCity()
		{
			return this.city.N() ;
		}
		
		
		public  string GetState()
		{
			return this.state.N() ;
		}
		
		
		public  string GetZip()
		{
			return zip.N() ;
		}
		
		
		public  string GetCountry()
		{
			return country.N() ;
		}
		
		
		public  string GetEmail()
		{
			return email.N() ;
		}
		
		
		public  string GetFax()
		{
			return fax.N() ;
		}
		
		
		public  string GetPhone()
		{
			return phone.N() ;
		}
		
		
		public  string GetId()
		{
			return id.N() ;
		}
		
		public int ClearFields()
		{
			int ret_code = 0;
			SetFullName("");
			SetFirstName("");
			this.SetLastName("");
			this.SetAddress("");
			this.SetAddress2("");
			this.SetCity("");
			this.SetState("") ;
			this.SetZip("");
			this.SetCountry("");
			SetEmail("");
			SetFax("");
			SetPhone("");
			SetId("");
			return ret_code;
		}
		
		/// <summary>
		/// Writes all thirteen fields in a fixed order, each as a child element of EPCustomer,
		/// including the empty ones.
		/// </summary>
		public string ToXml()
		{
			XmlBuffer.s();
			XmlWriter.o(true);
			XmlBuffer.E("<EPCustomer>");
			XmlWriter.s(XmlBuffer, "FullName", this.GetFullName());
			XmlWriter.s(XmlBuffer, "FirstName", this.GetFirstName());
			XmlWriter.s(XmlBuffer, "LastName", GetLastName());
			XmlWriter.s(XmlBuffer, "Address", this.GetAddress());
			XmlWriter.s(XmlBuffer, "Address2", this.GetAddress2());
			XmlWriter.s(XmlBuffer, "City", GetCity());
			XmlWriter.s(XmlBuffer, "State", GetState());
			XmlWriter.s(XmlBuffer, "Zip", this.GetZip());
			XmlWriter.s(XmlBuffer, "Country", this.GetCountry());
			XmlWriter.s(XmlBuffer, "Email", GetEmail());
			XmlWriter.s(XmlBuffer, "Fax", GetFax());
			XmlWriter.s(XmlBuffer, "Phone", GetPhone());
			XmlWriter.s(XmlBuffer, "Id", GetId());
			XmlBuffer.E("</EPCustomer>");
			return XmlBuffer.N();
		}
		
		/// <summary>
		/// A null or empty input returns 0 without changing any field, so the previous values are
		/// kept.
		/// </summary>
		public int ParseXml(string bstrValue)
		{
			if(bstrValue == null || this.x(bstrValue) == 0)
			{
				return 0;
			}
			MarkupParser parser = new MarkupParser(this, new System.Object());
			XPathValueReader reader = new XPathValueReader();
			
			// Fields are filled one by one, so a failure partway through leaves the earlier fields
			// updated and the later ones unchanged.
			try
			{
				parser.SetBuildTree(true);
				parser.WriteString(bstrValue);
				reader.V(parser, "/EPCustomer/FullName", fullName);
				reader.V(parser, "/EPCustomer/FirstName", firstName);
				reader.V(parser, "/EPCustomer/LastName", lastName);
				reader.V(parser, "/EPCustomer/Address", address);
				reader.V(parser, "/EPCustomer/Address2", this.address2);
				reader.V(parser, "/EPCustomer/City", this.city);
				reader.V(parser, "/EPCustomer/State", this.state);
				reader.V(parser, "/EPCustomer/Zip", zip);
				reader.V(parser, "/EPCustomer/Country", country);
				reader.V(parser, "/EPCustomer/Email", email);
				reader.V(parser, "/EPCustomer/Fax", fax);
				reader.V(parser, "/EPCustomer/Phone", phone);
				reader.V(parser, "/EPCustomer/Id", id);
			}
			catch (CodedException)
			{
				throw new CodedException(592, "Error parsing customer aggregate. Aggregate is empty or missing elements.");
			}
			return 0;
		}
	}
}
