using System;
namespace PaymentGateway
{
	/// <summary>
	/// Level-2 purchase fields plus named special fields. SpecialFields is the list callers edit;
	/// SpecialNames and SpecialValues are rebuilt from it on write or filled by ReadXml.
	/// </summary>
	internal sealed class Level2Data:ITimeoutProvider
	{
		private IFaultSink faultSink;
		internal int TaxExempt;
		internal TextBuffer DutyAmount = new TextBuffer();
		internal TextBuffer FreightAmount = new TextBuffer();
		internal TextBuffer PoNumber = new TextBuffer();
		internal TextBuffer ShipFromZip = new TextBuffer();
		internal TextBuffer ShipToZip = new TextBuffer();
		internal TextBuffer TaxAmount = new TextBuffer();
		internal ValueList SpecialNames = new ValueList();
		internal ValueList SpecialValues = new ValueList();
		protected internal ObjectList SpecialFields = new ObjectList();
		internal ColumnWriter XmlWriter = new ColumnWriter();
		
		public Level2Data(System.Object owner, System.Object target):base(target)
		{
			if (owner is IFaultSink)
			{
				faultSink = (IFaultSink)owner;
			}
		}
		/// <summary>
		/// The error is passed on only when the owner implements IFaultSink; otherwise it is
		/// dropped.
		/// </summary>
		public override void FireError(int ErrorCode, string Description)
		{
			if (faultSink != null)
				faultSink.FireError(ErrorCode, Description);
		}
		
		/*
		* Returns the duty amount.
		* @param None.
		* @return A string that contains the duty amount.
		*/
		public  string GetDutyAmount()
		{
			return DutyAmount.GetText() ;
		}
		
		/*
		* Returns the freight amount.
		* @param None.
		* @return A string that contains the freight amount.
		*/
		public  string GetFreightAmount()
		{
			return FreightAmount.GetText() ;
		}
		
		/*
		* Returns the tax exempt value.
		* @param None.
		* @return An int that represents the tax exemptly.
		*/
		public  int GetTaxExempt()
		{
			return  this.TaxExempt;
		}
		
		/*
		* Returns the purchase order number.
		* @param None.
		* @return A string that contains the purchase order number.
		*/
		public  string GetPoNumber()
		{
			return PoNumber.GetText() ;
		}
		
		/*
		* Returns the zipcode of the shipper.
		* @param None.
		* @return A string that contains the zipcode of the shipper.
		*/
		public  string GetShipFromZip()
		{
			return ShipFromZip.GetText() ;
		}
		
		/*
		* Returns the zipcode of the ship to.
		* @param None.
		* @return A string that contains the zipcode of the ship to.
		*/
		public  string GetShipToZip()
		{
			return ShipToZip.GetText() ;
		}
		
		/*
		* Returns the tax amount.
		* @param None.
		* @return A string that cointains the tax amount.
		*/
		public  string GetTaxAmount()
		{
			return TaxAmount.GetText() ;
		}
		
		/*
		* Returns the number of element in SpecialFields.
		* @param None.
		* @return An integer
		*/
		public  int GetSpecialCount()
		{
			return SpecialNames.GetCount();
		}
		
		/*
		* Returns the string contents of the element at the specified index in the Special Fields.
		* @param index This parameter represents the index of the Special Fields that the string contents should be taken from.
		* @return A string that cointains the element at the specified index in the Special Fields.
		*/
		public  string GetSpecialName(int index)
		{
			return SpecialNames.GetItemText(index) ;
		}
		
		/*
		* Returns an element in the Special Field value by the specified index.
		* @param index This parameter reperesent the index of the Special Field value.
		* @return A string that contain the element in the special field value.
		*/
		public  string GetSpecialValue(int index)
		{
			return SpecialValues.GetItemText(index) ;
		}
		
		/*
		* Returns the value that correspond to the specified Special Field name.
		* @param name Represent the name of the value.
		* @return A string that contain the value of the Special Field name that was passed.
		*/
		public  string FindSpecialValue(string name)
		{
			// Returns the first match in the name list, or an empty string when no name matches.
			// The list reflects the last write or read, not the current SpecialFields list.
			for (int i = 0; i < SpecialNames.GetCount(); i++)
			{
				if (CompareOrdinal(SpecialNames.GetItemText(i), name) == 0)
				{
					return SpecialValues.GetItemText(i);
				}
			}
			return "";
		}
		
		/*
		* Returns the SpecialField collection that contains both the special field
		* name and value.
		*/
		public  ObjectList GetSpecialFields()
		{
			return SpecialFields;
		}
		
		/*
		* Sets the duty amount.
		* @param bstrDutyAmount A string that represents the duty amount.
		*/
		public  int SetDutyAmount(string bstrDutyAmount)
		{
			return DutyAmount.Set(bstrDutyAmount);
		}
		
		/*
		* Sets the freight amount.
		* @param bstrFreightAmount A string that represents the freight amount.
		*/
		public  int SetFreightAmount(string bstrFreightAmount)
		{
			return FreightAmount.Set(bstrFreightAmount);
		}
		
		/*
		* Sets the tax exempt value.
		* @param iTaxExempt An int that represents the tax exempted.
		*/
		public  int SetTaxExempt(int iTaxExempt)
		{
			// Accepts 0, 1 or 2 only; anything else throws code 503 and leaves the previous value
			// in place.
			if ((iTaxExempt < 0) || (iTaxExempt >= 3))
			{
				throw new CodedException(503, "Invalid TaxExempt value (Please see help file for valid values).");
			}
			TaxExempt = iTaxExempt;
			return 0;
		}
		
		/*
		* Sets the purchase order number.
		* @param bstrPONumber A string that represents the purchase order number.
		*/
		public  int SetPoNumber(string bstrPONumber)
		{
			return PoNumber.Set(bstrPONumber);
		}
		
		/*
		* Sets the zipcode of the shipper.
		* @param bstrShipFromZip A string that represents the zipcode of the ship from.
		*/
		public  int SetShipFromZip(string bstrShipFromZip)
		{
			return ShipFromZip.Set(bstrShipFromZip);
		}
		
		/*
		* Sets the zipcode of the ship to.
		* @param bstrShipToZip A string that represents the zipcode of the ship to.
		*/
		public  int SetShipToZip(string bstrShipToZip)
		{
			return ShipToZip.Set(bstrShipToZip);
		}
		
		/*
		* Sets the tax amount.
		* @param bstrTaxAmount A string that represents the tax amount.
		*/
		public  int SetTaxAmount(string bstrTaxAmount)
		{
			return TaxAmount.Set(bstrTaxAmount);
		}
		
		/*
		* Clears all fields in this collection.
		* @param None.
		* @return 0.
		*/
		public  int Reset()
		{
			// Clears both the special-field lists and SpecialFields, so a later write produces no
			// SpecialFields element.
			int ret_code = 0;
			DutyAmount.Clear();
			FreightAmount.Clear();
			PoNumber.Clear();
			this.SetTaxExempt(0);
			ShipFromZip.Clear();
			ShipToZip.Clear();
			TaxAmount.Clear();
			SpecialNames.Clear();
			SpecialValues.Clear();
			SpecialFields.Clear();
			return ret_code;
		}
		
		/*
		* Sets the specified special field name and its corresponding
		* value, replacing the value of a field with the same name.
		* @param bstrName A string that represents the name of the special field.
		* @param bstrValue A string that represent the setting to the special field.
		*/
		public  int AddField(string bstrName, string bstrValue)
		{
			int ret_code = 0;
			int pos;
			// Recreates the list if it was set to null, because SpecialFields is reachable from outside
			// the class.
			if (SpecialFields == null)
			{
				SpecialFields = new ObjectList();
			}
			// The search matches on name only, through NameValuePair.Equals, so setting "A" twice
			// replaces the first value instead of adding a second pair.
			pos = SpecialFields.IndexOf((Object) new NameValuePair(bstrName, ""));
			if (pos >= 0)
			{
				SpecialFields.SetAt(new NameValuePair(bstrName, bstrValue), pos);
			}
			else
			{
				SpecialFields.AddItem(new NameValuePair(bstrName, bstrValue));
			}
			return ret_code;
		}
		
		/*
		* Returns an XML serialization of this object.
		* @param None.
		* @return A string containing the text of the resulting XML.
		*
		*/
		public  string ToXml()
		{
			TextBuffer xmlResult = new TextBuffer();
			WriteXml(xmlResult);
			return xmlResult.GetText();
		}
		
		/*
		* Writes an XML serialization of this object.
		* @param xmlResult Return the resultant XML string.
		*
		*/
		public  int WriteXml(TextBuffer xmlResult)
		{
			// Copies SpecialFields into the name and value lists before writing, so whatever ReadXml had
			// loaded into them is overwritten.
			int ret_code = 0;
			XmlWriter.SetWriteEmpty(false);
			LoadSpecialFields(SpecialFields);
			xmlResult.Append("<Level2Aggregate>");
			XmlWriter.WriteElement(xmlResult, "DutyAmount", GetDutyAmount());
			XmlWriter.WriteElement(xmlResult, "FreightAmount", GetFreightAmount());
			XmlWriter.WriteIntElement(xmlResult, "TaxExempt", this.GetTaxExempt());
			XmlWriter.WriteElement(xmlResult, "PONumber", this.GetPoNumber());
			XmlWriter.WriteElement(xmlResult, "ShipFromZip", this.GetShipFromZip());
			XmlWriter.WriteElement(xmlResult, "ShipToZip", GetShipToZip());
			XmlWriter.WriteElement(xmlResult, "TaxAmount", this.GetTaxAmount());
			// The SpecialFields element is left out entirely when there are no fields; each field
			// becomes an element named after the field.
			if (SpecialNames.GetCount() > 0)
			{
				xmlResult.Append("<SpecialFields>");
				for (int i = 0; i < SpecialNames.GetCount(); i++)
				{
					XmlWriter.WriteElement(xmlResult, SpecialNames.GetItemText(i), SpecialValues.GetItemText(i));
				}
				xmlResult.Append("</SpecialFields>");
			}
			xmlResult.Append("</Level2Aggregate>");
			
			return ret_code;
		}
		
		/*
		* Parses the provided Level2Aggregate XML string into the object.
		* @param bstrValue A string that represents the Level2Aggregate XML serialization.
		*
		*/
		public  int ReadXml(string bstrValue)
		{
			// Reads into SpecialNames and SpecialValues only, not into SpecialFields, so a later WriteXml
			// replaces what was read with the contents of SpecialFields.
			int ret_code = 0;
			MarkupParser readerProperty = new MarkupParser(this, new System.Object());
			readerProperty.SetBuildTree(true);
			readerProperty.FeedString(bstrValue);
			XPathValueReader readerXmlHelper = new XPathValueReader();
			SpecialNames.Clear();
			SpecialValues.Clear();
			SetDutyAmount(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/DutyAmount"));
			SetFreightAmount(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/FreightAmount"));
			// The text is converted to an int before validation, so a value outside 0 to 2 throws
			// partway through; the fields already set stay changed.
			this.SetTaxExempt(base.ParseNumber(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/TaxExempt")));
			SetPoNumber(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/PONumber"));
			this.SetShipFromZip(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/ShipFromZip"));
			SetShipToZip(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/ShipToZip"));
			SetTaxAmount(readerXmlHelper.ReadText(readerProperty, "/Level2Aggregate/TaxAmount"));
			if (readerProperty.HasNode("/Level2Aggregate/SpecialFields"))
			{
				readerProperty.ValidatePath("/Level2Aggregate/SpecialFields/");
				int cnt = readerProperty.GetCurrentLength();
				TextBuffer tmp = new TextBuffer();
				// Child positions in the path start at 1, so with three special fields the paths
				// run from [1] to [3].
				for (int i = 1; i <= cnt; i++)
				{
					// The path is rebuilt from the start on each pass, because w replaces the
					// buffer contents while E and p append.
					tmp.Set("/Level2Aggregate/SpecialFields/[");
					tmp.Append(i);
					tmp.Append("]");
					readerProperty.ValidatePath(tmp.GetText());
					SpecialNames.AddString(readerProperty.GetCurrentName());
					SpecialValues.AddString(readerProperty.GetCurrentValue());
				}
			}
			return ret_code;
		}
		
		/*
		* Copies the names and values of the given special fields into the name and value lists.
		* */
		private void  LoadSpecialFields(ObjectList sflst)
		{
			SpecialNames.Clear();
			SpecialValues.Clear();
			
			for (int i = 0; i < sflst.Size(); i++)
			{
				NameValuePair nv = (NameValuePair) sflst.ItemAt(i);
				SpecialNames.AddString(nv.GetName());
				SpecialValues.AddString(nv.GetValue());
			}
		}
	}
}
