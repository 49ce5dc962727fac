/*
 * Keeps thirteen customer text fields and converts them to and from an EPCustomer XML element.
 * ToXml writes each field as a child element into a reused buffer, and ParseXml reads the same
 * element names back by path into the matching buffers, so both methods must list the same names
 * for a round trip to work. Clone copies the field buffers but not the XML buffer or writer.
 */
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
			// MemberwiseClone leaves XmlBuffer and XmlWriter referring to the same objects in both
			// instances; only the thirteen field buffers are rebuilt below.
			CustomerAggregate copy = (CustomerAggregate) MemberwiseClone();
			copy.fullName = new TextBuffer(fullName.GetText());
			copy.firstName = new TextBuffer(firstName.GetText());
			copy.lastName = new TextBuffer(lastName.GetText());
			copy.address = new TextBuffer(address.GetText());
			copy.address2 = new TextBuffer(address2.GetText());
			copy.city = new TextBuffer(city.GetText());
			copy.state = new TextBuffer(state.GetText());
			copy.country = new TextBuffer(country.GetText());
			copy.zip = new TextBuffer(zip.GetText());
			copy.email = new TextBuffer(email.GetText());
			copy.fax = new TextBuffer(fax.GetText());
			copy.phone = new TextBuffer(phone.GetText());
			copy.id = new TextBuffer(id.GetText());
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
		/// ToXml clears and refills this buffer on every call, so its contents after a call are the
		/// last XML produced.
		/// </summary>
		internal TextBuffer XmlBuffer = new TextBuffer();
		internal ColumnWriter XmlWriter = new ColumnWriter();
		
		/// <summary>
		/// The base state gets a fresh object, and ClearFields then writes an empty string into
		/// every field.
		/// </summary>
		public CustomerAggregate() : base(new System.Object())
		{
			ClearFields();
		}
		
		public int SetFullName(string bstrName)
		{
			return fullName.Set(bstrName);
		}
		
		public int SetFirstName(string bstrFirstName)
		{
			return firstName.Set(bstrFirstName);
		}
		
		public int SetLastName(string bstrLastName)
		{
			return lastName.Set(bstrLastName);
		}
		
		public int SetAddress(string bstrAddress)
		{
			return address.Set(bstrAddress);
		}
		
		public int SetAddress2(string bstrAddress2)
		{
			return this.address2.Set(bstrAddress2);
		}
		
		public int SetCity(string bstrCity)
		{
			return this.city.Set(bstrCity);
		}
		
		public int SetState(string bstrState)
		{
			return this.state.Set(bstrState);
		}
		
		public int SetZip(string bstrZip)
		{
			return zip.Set(bstrZip);
		}
		
		public int SetCountry(string bstrCountry)
		{
			return country.Set(bstrCountry);
		}
		
		public int SetEmail(string bstrEmail)
		{
			return email.Set(bstrEmail);
		}
		
		public int SetFax(string bstrFax)
		{
			return fax.Set(bstrFax);
		}
		
		public int SetPhone(string bstrPhone)
		{
			return phone.Set(bstrPhone);
		}
		
		public int SetId(string bstrId)
		{
			return id.Set(bstrId);
		}
		
		public string GetFullName()
		{
			return fullName.GetText() ;
		}
		
		
		public string GetFirstName()
		{
			return firstName.GetText() ;
		}
		
		
		public string GetLastName()
		{
			return lastName.GetText() ;
		}
		
		
		public string GetAddress()
		{
			return address.GetText() ;
		}
		
		
		public  string GetAddress2()
		{
			return this.address2.GetText() ;
		}
		
		
		public  string GetCity()
		{
			return this.city.GetText() ;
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
		
		
		public  string GetFax()
		{
			return fax.GetText() ;
		}
		
		
		public  string GetPhone()
		{
			return phone.GetText() ;
		}
		
		
		public  string GetId()
		{
			return id.GetText() ;
		}
		
		/// <summary>
		/// Every field is set to an empty string through its setter; the result is always 0.
		/// </summary>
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
		
		public string ToXml()
		{
			XmlBuffer.Clear();
			// The write-empty setting is applied on every call rather than once, so the writer's
			// setting is known before any element is written.
			XmlWriter.SetWriteEmpty(true);
			// The thirteen element names written here are the same ones ParseXml reads under
			// /EPCustomer, so renaming one side breaks the round trip.
			XmlBuffer.Append("<EPCustomer>");
			XmlWriter.WriteElement(XmlBuffer, "FullName", this.GetFullName());
			XmlWriter.WriteElement(XmlBuffer, "FirstName", this.GetFirstName());
			XmlWriter.WriteElement(XmlBuffer, "LastName", GetLastName());
			XmlWriter.WriteElement(XmlBuffer, "Address", this.GetAddress());
			XmlWriter.WriteElement(XmlBuffer, "Address2", this.GetAddress2());
			XmlWriter.WriteElement(XmlBuffer, "City", GetCity());
			XmlWriter.WriteElement(XmlBuffer, "State", GetState());
			XmlWriter.WriteElement(XmlBuffer, "Zip", this.GetZip());
			XmlWriter.WriteElement(XmlBuffer, "Country", this.GetCountry());
			XmlWriter.WriteElement(XmlBuffer, "Email", GetEmail());
			XmlWriter.WriteElement(XmlBuffer, "Fax", GetFax());
			XmlWriter.WriteElement(XmlBuffer, "Phone", GetPhone());
			XmlWriter.WriteElement(XmlBuffer, "Id", GetId());
			XmlBuffer.Append("</EPCustomer>");
			return XmlBuffer.GetText();
		}
		
		public int ParseXml(string bstrValue)
		{
			// Null or empty input returns 0 without touching any field, so existing values
			// survive.
			if(bstrValue == null || this.LengthOf(bstrValue) == 0)
			{
				return 0;
			}
			MarkupParser parser = new MarkupParser(this, new System.Object());
			XPathValueReader reader = new XPathValueReader();
			
			try
			{
				// Tree building is switched on before the text is fed in, so that the path reads
				// below can look nodes up in that tree.
				parser.SetBuildTree(true);
				parser.WriteString(bstrValue);
				// Fields are read one at a time into their own buffers, so if a later read throws,
				// the fields already read keep their new values and the rest keep their old ones.
				reader.ReadTextInto(parser, "/EPCustomer/FullName", fullName);
				reader.ReadTextInto(parser, "/EPCustomer/FirstName", firstName);
				reader.ReadTextInto(parser, "/EPCustomer/LastName", lastName);
				reader.ReadTextInto(parser, "/EPCustomer/Address", address);
				reader.ReadTextInto(parser, "/EPCustomer/Address2", this.address2);
				reader.ReadTextInto(parser, "/EPCustomer/City", this.city);
				reader.ReadTextInto(parser, "/EPCustomer/State", this.state);
				reader.ReadTextInto(parser, "/EPCustomer/Zip", zip);
				reader.ReadTextInto(parser, "/EPCustomer/Country", country);
				reader.ReadTextInto(parser, "/EPCustomer/Email", email);
				reader.ReadTextInto(parser, "/EPCustomer/Fax", fax);
				reader.ReadTextInto(parser, "/EPCustomer/Phone", phone);
				reader.ReadTextInto(parser, "/EPCustomer/Id", id);
			}
			catch (CodedException)
			{
				// Any coded failure from parsing or reading is replaced with code 592 and a fixed
				// message; the original exception is not attached.
				throw new CodedException(592, "Error parsing customer aggregate. Aggregate is empty or missing elements.");
			}
			// Success returns 0; failures surface only as the exception above.
			return 0;
		}
	}
}
