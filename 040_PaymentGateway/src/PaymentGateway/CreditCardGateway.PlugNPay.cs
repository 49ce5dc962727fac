/*
 * Builds and sends requests for several card-processing protocols, then maps each reply onto
 * numbered response fields through OnFieldParsed or the shared response object. The request shapes
 * are a pipe-and-tilde reply parser, a SOAP envelope, three XML bodies, form posts and a
 * web-service call. Each builder reads numbered request fields and extra fields, writes a body or
 * form fields, sends it with ExecuteRequest or ExecuteOrSend, and then reads the shared response.
 * Transaction-type checks decide which fields go out, and some types clear card or billing data
 * before the fields are gathered. Every builder returns 0, so callers learn the outcome from the
 * parsed response fields or from thrown CodedExceptions.
 */
using System;

namespace PaymentGateway
{
	internal partial class CreditCardGateway : GatewayFieldConfigurator
	{
		/// <summary>
		/// Parses a reply of the form name~value|name~value| into parallel name and value lists,
		/// then routes each pair to a numbered response field. A reply that is empty, or that lacks
		/// either a '|' or a '~', reports code "-1" and a fixed message through fields 9 and 10 and
		/// returns early.
		/// </summary>
		private int ParseResponse(string text)
		{
			int result = 0;
			TextBuffer data = new TextBuffer();
			data.Set(text);
			if (data.GetLength() <= 0 || data.IndexOf('|') < 0 || data.IndexOf('~') < 0)
			{
				OnFieldParsed(9, "-1");
				OnFieldParsed(10, "The response from the PayTrace API was null.");
				return 0;
			}
			ValueList names = new ValueList();
			ValueList values = new ValueList();
			int start = -1;
			int end = -1;
			int separator = -1;
			TextBuffer part = new TextBuffer();
			// Each pass takes the name from just after the previous '|' up to the next '~', and
			// the value from after that '~' up to the next '|'. For "A~1|B~2|" this yields the
			// names A and B with the values 1 and 2. Any text after the last '|' is dropped,
			// because the loop stops once no further '|' is found.
			while (end < data.GetLength())
			{
				start = end + 1;
				if (start == -1)
				{
					break;
				}
				end = data.IndexOf('|', start);
				if (end == -1)
				{
					break;
				}
				separator = data.IndexOf('~', start);
				part.Set(data.GetText());
				part.Slice(start, separator);
				names.AddString(part.GetText());
				part.Set(data.GetText());
				part.Slice(separator + 1, end);
				values.AddString(part.GetText());
			}
			int dot = -1;
			for (int index = 0; index < names.GetCount(); index++)
			{
				// ERROR and RESPONSE are tested before the names taken from ResponseFieldMap, so
				// these two keywords win even if a map entry holds the same text.
				if (CompareOrdinal("ERROR", names.GetItemText(index)) == 0)
				{
					part.Set(values.GetItemText(index));
					dot = part.IndexOf('.');
					// A value such as "E12. Card declined" is split at its first dot: "E12" goes
					// to fields 9 and 0, and the trimmed "Card declined" goes to field 10. With no
					// dot, or a dot at position 0, the whole value goes to fields 9 and 0 and
					// field 10 is not set.
					if (dot > 0)
					{
						part.Set(values.GetItemText(index));
						part.Slice(0, dot);
						OnFieldParsed(9, part.GetText());
						part.Set(values.GetItemText(index));
						part.Slice(0, dot);
						OnFieldParsed(0, part.GetText());
						part.Set(values.GetItemText(index));
						part.RemoveStart(dot + 1);
						part.Trim();
						OnFieldParsed(10, part.GetText());
					}
					else
					{
						OnFieldParsed(9, values.GetItemText(index));
						OnFieldParsed(0, values.GetItemText(index));
					}
				}
				else if (CompareOrdinal("RESPONSE", names.GetItemText(index)) == 0)
				{
					part.Set(values.GetItemText(index));
					dot = part.IndexOf('.');
					// Field 0 is set to "0" for every RESPONSE pair before the split. The text
					// before the first dot goes to field 8 and the trimmed remainder goes to field
					// 1; with no dot, the whole value goes to field 8.
					OnFieldParsed(0, "0");
					if (dot > 0)
					{
						part.Set(values.GetItemText(index));
						part.Slice(0, dot);
						OnFieldParsed(8, part.GetText());
						part.Set(values.GetItemText(index));
						part.RemoveStart(dot + 1);
						part.Trim();
						OnFieldParsed(1, part.GetText());
					}
					else
					{
						OnFieldParsed(8, values.GetItemText(index));
					}
				}
				else if (CompareOrdinal(base.ResponseFieldMap.GetItemText(2), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(2, values.GetItemText(index));
				}
				else if (CompareOrdinal(base.ResponseFieldMap.GetItemText(5), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(5, values.GetItemText(index));
				}
				else if (CompareOrdinal(base.ResponseFieldMap.GetItemText(3), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(3, values.GetItemText(index));
				}
				else if (CompareOrdinal(base.ResponseFieldMap.GetItemText(4), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(4, values.GetItemText(index));
				}
				else if (CompareOrdinal(base.ResponseFieldMap.GetItemText(7), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(7, values.GetItemText(index));
				}
			}
			return result;
		}

		/// <summary>
		/// Builds a SOAP 1.1 envelope whose operation element, and whose SOAPAction suffix, both
		/// come from the value of field 35. It sends the envelope and then pulls a transaction GUID
		/// and any key/value items out of the reply. Field 40 must be non-empty for every
		/// transaction type.
		/// </summary>
		protected internal int BuildSoapEnvelope2()
		{
			int result = 0;
			if (LengthOf(GetFieldValue(40)) == 0)
			{
				throw new CodedException(511, "The InvoiceNumber property is required by the Payvision gateway.");
			}
			TextBuffer request = new TextBuffer();
			request.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>\r\n");
			request.Append("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
			request.Append("<soap:Body>\r\n");
			request.Append('<');
			request.Append(GetFieldValue(35));
			// The operation element opened here is closed with the same field 35 value after the
			// body, so that field must not change between the two writes.
			request.Append(" xmlns=\"http://payvision.com/gatewayV2\">\r\n");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0), true);
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1), true);
			// Types 0, 1 and 4 send the full payment data. Field 47 defaults to "1" when it is
			// empty.
			if (GetTransactionType() == 1 || GetTransactionType() == 0 || GetTransactionType() == 4)
			{
				Encoder.WriteElement(request, "countryId", FindExtraFieldValue("CountryId"));
				Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36), true);
				Encoder.WriteElement(request, GetFieldName(37), GetFieldValue(37), true);
				Encoder.WriteElement(request, GetFieldName(40), GetFieldValue(40), true);
				Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4), true);
				Encoder.WriteElement(request, GetFieldName(7), GetFieldValue(7), true);
				Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2), true);
				Encoder.WriteElement(request, GetFieldName(3), FormatExpirationDate(3), true);
				Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5), true);
				Encoder.WriteElement(request, GetFieldName(47), LengthOf(GetFieldValue(47)) > 0 ? GetFieldValue(47) : "1", true);
				Encoder.WriteElement(request, "dbaName", FindExtraFieldValue("dbaName"), true);
				Encoder.WriteElement(request, "dbaCity", FindExtraFieldValue("dbaCity"), true);
				Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16), true);
				Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20), true);
			}
			else
			{
				// Every other type acts on an earlier transaction, so it needs both field 38 and
				// the stored transaction GUID, and it throws code 511 when either is missing. Type
				// 6 references the earlier transaction through field 38, and every other type here
				// uses field 42. Type 5 leaves out fields 36 and 37, and only type 6 adds field
				// 41.
				if (LengthOf(GetFieldValue(38)) == 0)
				{
					throw new CodedException(511, "The TransactionId property is required by the Payvision gateway.");
				}
				if (LengthOf(GetPayvisionTransactionGuid()) == 0)
				{
					throw new CodedException(511, "PayvisionTransactionGuid is required by the Payvision gateway.");
				}
				if (GetTransactionType() == 6)
				{
					Encoder.WriteElement(request, GetFieldName(38), GetFieldValue(38), true);
				}
				else
				{
					Encoder.WriteElement(request, GetFieldName(42), GetFieldValue(42), true);
				}
				Encoder.WriteElement(request, "transactionGuid", GetPayvisionTransactionGuid(), true);
				if (GetTransactionType() != 5)
				{
					Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36), true);
					Encoder.WriteElement(request, GetFieldName(37), GetFieldValue(37), true);
				}
				Encoder.WriteElement(request, GetFieldName(40), GetFieldValue(40), true);
				if (GetTransactionType() == 6)
				{
					Encoder.WriteElement(request, GetFieldName(41), GetFieldValue(41), true);
				}
			}
			TextBuffer header = new TextBuffer();
			Encoder.WriteElement(request, "additionalInfo", FindExtraFieldValue("additionalInfo"), true);
			request.Append("\r\n</");
			request.Append(GetFieldValue(35));
			request.Append(">\r\n");
			request.Append("</soap:Body>\r\n");
			request.Append("</soap:Envelope>");
			SetRequestBody(request.GetText());
			SetRequestContentType("text/xml; charset=utf-8");
			// The SOAPAction header is a fixed prefix followed by the same operation name used for
			// the element, so all three must agree.
			header.Set("SOAPAction: http://payvision.com/gatewayV2/BasicOperations/");
			header.Append(GetFieldValue(35));
			SetExtraHeaders(header.GetText());
			MarkupParser parser = new MarkupParser(null, new object());
			try
			{
				ExecuteRequest();
				AddPathSegment(response.GetData());
			}
			catch (CodedException ex)
			{
				parser = new MarkupParser(null, new object());
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				if (parser.HasNode(""))
				{
					parser.ValidatePath("");
					throw new CodedException(ex.ErrorCode(), parser.GetCurrentValue());
				}
				throw ex;
			}
			parser = new MarkupParser(null, new object());
			parser.SetBuildTree(true);
			parser.WriteString(response.GetData());
			// The GUID read here is stored for later follow-up transactions, which require it in
			// the branch above.
			SetPayvisionTransactionGuid(TryGetProperty("/Envelope/Body/[1]/[1]/TransactionGuid"));
			// Walks every Cdc/[n]/Items/[m] entry, using 1-based indexes. When an item's Key
			// equals the text of a ResponseFieldMap entry, the sibling Value is reported under
			// that entry's index. For example, a Key that equals map entry 3 sends its Value to
			// OnFieldParsed(3, ...). A CodedException anywhere in the walk is swallowed, so fields
			// reported before the failure are kept.
			try
			{
				if (parser.HasNode("/Envelope/Body/[1]/[1]/Cdc"))
				{
					TextBuffer path = new TextBuffer();
					parser.ValidatePath("/Envelope/Body/[1]/[1]/Cdc");
					int cdcCount = parser.GetCurrentLength();
					for (int cdc = 1; cdc <= cdcCount; cdc++)
					{
						path.Set("/Envelope/Body/[1]/[1]/Cdc/[");
						path.Append(cdc);
						path.Append("]/Items");
						if (parser.HasNode(path.GetText()))
						{
							parser.ValidatePath(path.GetText());
							// The Items path is copied here because path is overwritten for each
							// Key and Value lookup inside the item loop.
							TextBuffer itemsPath = new TextBuffer();
							itemsPath.Set(path.GetText());
							int itemCount = parser.GetCurrentLength();
							for (int item = 1; item <= itemCount; item++)
							{
								TextBuffer itemPath = new TextBuffer();
								itemPath.Set(itemsPath.GetText());
								itemPath.Append("/[");
								itemPath.Append(item);
								itemPath.Append("]");
								path.Set(itemPath.GetText());
								path.Append("/Key");
								if (parser.HasNode(path.GetText()))
								{
									parser.ValidatePath(path.GetText());
									for (int field = 0; field < base.ResponseFieldMap.GetCount(); field++)
									{
										if (CompareOrdinal(parser.GetCurrentValue(), base.ResponseFieldMap.GetItemText(field)) == 0)
										{
											path.Set(itemPath.GetText());
											path.Append("/Value");
											parser.ValidatePath(path.GetText());
											OnFieldParsed(field, parser.GetCurrentValue());
										}
									}
								}
							}
						}
					}
				}
			}
			catch (CodedException)
			{
			}
			return result;
		}

		/// <summary>
		/// Builds an XML REQUEST body with the merchant login as the KEY attribute, fixed protocol
		/// attributes and a FIELDS list, then sends it and records the reply for path lookups.
		/// </summary>
		protected internal int BuildXmlRequest()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			request.Append("<REQUEST KEY=\"");
			request.Append(GetMerchantLogin());
			request.Append("\" PROTOCOL=\"1\" FMT=\"1\" ENCODING=\"0\">\r\n");
			request.Append("<TRANSACTION>\r\n");
			request.Append("<FIELDS>\r\n");
			Encoder.WriteElement(request, "TERMINAL_ID", GetTerminalId());
			Encoder.WriteElement(request, "VERBOSE_RESPONSE", "1");
			// Types 3 and 4 are sent as CREDIT and all other types as DEBIT. Retail mode selects
			// service format 1020, otherwise 1010.
			Encoder.WriteElement(request, "SERVICE_TYPE", (GetTransactionType() != 3 && GetTransactionType() != 4) ? "DEBIT" : "CREDIT");
			Encoder.WriteElement(request, "SERVICE_FORMAT", isRetail ? "1020" : "1010");
			Encoder.WriteElement(request, "SERVICE", "CC");
			TextBuffer entryMode = new TextBuffer();
			// Entry mode is "2" for keyed retail cards, "1" for other retail cards and "3" outside
			// retail mode.
			if (isRetail)
			{
				if (CardData.IsKeyed())
				{
					entryMode.Set("2");
				}
				else
				{
					entryMode.Set("1");
				}
			}
			else
			{
				entryMode.Set("3");
			}
			// Types 0, 1 and 4 send ENTRY_MODE, and type 6 also sends AUTH_SOURCE_CODE "6". Types
			// 2, 3 and 5 send no entry mode, and they clear card and billing address data before
			// the field loop below runs.
			switch (GetTransactionType())
			{
			case 0:
			case 1:
				Encoder.WriteElement(request, "ENTRY_MODE", entryMode.GetText());
				break;
			case 2:
				CardData.Clear();
				BillingAddressData.ClearFields();
				LengthOf("");
				break;
			case 4:
				Encoder.WriteElement(request, "ENTRY_MODE", entryMode.GetText());
				break;
			case 3:
			case 5:
				CardData.Clear();
				BillingAddressData.ClearFields();
				LengthOf("");
				break;
			case 6:
				Encoder.WriteElement(request, "AUTH_SOURCE_CODE", "6");
				Encoder.WriteElement(request, "ENTRY_MODE", entryMode.GetText());
				break;
			}
			// Copies each non-empty mapped field by its mapped name. Field 0 is skipped, and so is
			// any field whose name is "NULL". Field 2 is sent formatted as an expiration date.
			for (int field = 0; field < base.RequestFieldMap.GetCount(); field++)
			{
				if (LengthOf(GetFieldValue(field)) != 0 && field != 0)
				{
					if (field == 2)
					{
						Encoder.WriteElement(request, GetFieldName(field), FormatExpirationDate(2));
					}
					else if (field == 9 || field == 10)
					{
						if (LengthOf(GetFieldValue(field)) > 0)
						{
							HashBuilder hash = new HashBuilder();
							CardData.TrackHashed = true;
							CardData.SetMagneticStripe(GetFieldValue(field));
							hash.SetText(GetFieldValue(field));
							hash.EncodeBase64();
							Encoder.WriteElement(request, GetFieldName(field), hash.GetText());
							CardData.TrackHashed = false;
						}
					}
					else if (CompareOrdinal(GetFieldName(field), "NULL") != 0)
					{
						Encoder.WriteElement(request, GetFieldName(field), GetFieldValue(field));
					}
				}
			}
			// Extra fields are skipped entirely for type 5. In retail mode, TRANSACTION_INDICATOR
			// and GOODS_INDICATOR are left out while the other extras still go through.
			if (GetTransactionType() != 5)
			{
				for (int extra = 0; extra < ExtraFieldNames.GetCount(); extra++)
				{
					if (!isRetail || (CompareOrdinal(ExtraFieldNames.GetItemText(extra), "TRANSACTION_INDICATOR") != 0 && CompareOrdinal(ExtraFieldNames.GetItemText(extra), "GOODS_INDICATOR") != 0))
					{
						Encoder.WriteElement(request, ExtraFieldNames.GetItemText(extra), ExtraFieldValues.GetItemText(extra));
					}
				}
			}
			request.Append("</FIELDS>\r\n");
			request.Append("</TRANSACTION>\r\n");
			request.Append("</REQUEST>");
			SetRequestBody(request.GetText());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}

		/// <summary>
		/// Sends a form post built from the standard request and level 2 fields plus this
		/// protocol's extras, then decodes the reply and parses it as name/value pairs.
		/// </summary>
		protected internal int BuildPlugNPayRequest()
		{
			int result = 0;
			// Type 3 clears the card data before AddRequestFields runs, so no card details are
			// added for it.
			if (GetTransactionType() == 3)
			{
				CardData.Clear();
			}
			AddRequestFields(false);
			TextBuffer flags = new TextBuffer();
			if (isRetail)
			{
				flags.Set("retail");
			}
			if (LengthOf(GetCardIssueNumber()) > 0)
			{
				AddFormField("cardissuenum", GetCardIssueNumber());
			}
			// The card start date is sent only when both the month and the year are present,
			// joined as month/year.
			if (LengthOf(GetCardStartMonth()) > 0 && LengthOf(GetCardStartYear()) > 0)
			{
				TextBuffer startDate = new TextBuffer();
				startDate.Set(GetCardStartMonth());
				startDate.Append("/");
				startDate.Append(GetCardStartYear());
				AddFormField("cardstartdate", startDate.GetText());
			}
			// Type 0 maps to authtype authpostauth, type 1 to authonly and type 5 to txn-type
			// auth. Other types add none of these fields.
			if (GetTransactionType() == 0)
			{
				AddFormField("authtype", "authpostauth");
			}
			else if (GetTransactionType() == 1)
			{
				AddFormField("authtype", "authonly");
			}
			else if (GetTransactionType() == 5)
			{
				AddFormField("txn-type", "auth");
			}
			AddLevel2Fields(false);
			// Level 3 line items need level 2 data, and code 593 is thrown when it is missing. The
			// transflags value is a comma list: for example, a retail, tax-exempt level 3 sale
			// sends "retail,level3,exempt", while a non-retail one that is not exempt sends
			// "level3".
			if (level3Aggregate.GetLength() > 0)
			{
				if (level2Aggregate.GetLength() == 0)
				{
					throw new CodedException(593, "Level2 data must be specified when performing a Level3 transaction using the PlugNPay gateway.");
				}
				TextBuffer fieldName = new TextBuffer();
				AddFormField("easycart", "1");
				if (flags.GetLength() > 0)
				{
					flags.Append(",");
				}
				flags.Append("level3");
				if (level2Data.GetTaxExempt() == 1)
				{
					flags.Append(",exempt");
				}
				AddFormField("transflags", flags.GetText());
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());
				// Each line-item field name gets the 1-based item number with no padding, so the
				// first item's fields end in "1" and the twelfth item's in "12".
				for (int item = 0; item < lineItems.GetLineItemCount(); item++)
				{
					for (int field = 0; field < base.LineItemFieldMap.GetCount(); field++)
					{
						if (LengthOf(GetLevel3FieldValue(item, field)) > 0)
						{
							fieldName.Set(GetLevel3FieldName(field));
							fieldName.Append(item + 1);
							AddFormField(fieldName.GetText(), GetLevel3FieldValue(item, field));
						}
					}
				}
			}
			else if (flags.GetLength() > 0)
			{
				AddFormField("transflags", flags.GetText());
			}
			ExecuteOrSend();
			TextBuffer reply = new TextBuffer();
			reply.Set(response.GetData());
			// Entities in the reply are decoded before it is split into name/value pairs, so
			// encoded characters do not break the pair parsing.
			Encoder.DecodeEntities(reply);
			AddNameValue(reply.GetText());
			return result;
		}

		/// <summary>
		/// Builds a query-string call to one of several web-service endpoints: card, debit card,
		/// token or recurring. Extra data goes into an XML fragment that is posted as the ExtData
		/// field. The reply is then parsed for recurring and debit results.
		/// </summary>
		protected internal int BuildWebServiceRequest()
		{
			int result = 0;
			TextBuffer url = new TextBuffer();
			TextBuffer extData = new TextBuffer();
			TextBuffer reply = new TextBuffer();
			url.Set(GetCardIssueNumber());
			// The base URL must end with a slash so that the relative service paths appended below
			// join correctly.
			if (!url.EndsWith("/"))
			{
				url.Append("/");
			}
			if (LengthOf(GetFieldValue(0)) == 0)
			{
				throw new CodedException(511, "This Gateway requires the MerchantLogin property to be specified.");
			}
			if (LengthOf(GetFieldValue(1)) == 0)
			{
				throw new CodedException(511, "This Gateway requires the MerchantPassword property to be specified.");
			}
			// Token transactions reject types 2 and 3, and debit-PIN transactions reject type 5,
			// all with code 511, before any field is added.
			if (GetRepayProcessTokenCredit() && (GetTransactionType() == 2 || GetTransactionType() == 3))
			{
				throw new CodedException(511, "This transaction type is not available when using a Token.");
			}
			if (debitPIN.GetLength() > 0 && GetTransactionType() == 5)
			{
				throw new CodedException(511, "This transaction type is not available when using a Debit Card.");
			}
			// Swiped retail cards have their track parsed first, so that the card number and
			// expiry read later come from the track data.
			if (isRetail && !CardData.IsKeyed())
			{
				CardData.ParseTrack();
			}
			AddFormField(GetFieldName(0), GetFieldValue(0));
			AddFormField(GetFieldName(1), GetFieldValue(1));
			AddFormField(GetFieldName(36), GetFieldValue(36));
			AddFormField(GetFieldName(40), GetFieldValue(40));
			// Card, debit and token requests send fields 35 and 42. Recurring requests instead
			// need a merchant code and send only the vendor and card info key with ExtData. The
			// token and recurring branches leave ExtData empty.
			if (!GetRepayProcessRecurringCredit())
			{
				AddFormField(GetFieldName(35), GetFieldValue(35));
				AddFormField(GetFieldName(42), GetFieldValue(42));
				if (!GetRepayProcessTokenCredit())
				{
					AddFormField(GetFieldName(4), CardData.GetNumber());
					AddFormField(GetFieldName(2), CardData.GetExpDate());
					AddFormField("MagData", CardData.GetMagneticStripe());
					AddFormField(GetFieldName(7), GetFieldValue(7));
					Encoder.WriteIntElement(extData, "TimeOut", ((ITimeoutProvider)this).GetTimeout());
					Encoder.WriteElement(extData, GetFieldName(44), GetFieldValue(44));
					Encoder.WriteElement(extData, "Force", FindExtraFieldValue("Force"));
					Encoder.WriteElement(extData, "ExternalIP", FindExtraFieldValue("ExternalIP"));
					// A debit PIN switches the request to the debit-card endpoint and its own
					// fields. Without one, the credit-card endpoint is used with the richer
					// ExtData fragment.
					if (debitPIN.GetLength() == 0)
					{
						url.Append("ws/transact.asmx/ProcessCreditCard?");
						AddFormField(GetFieldName(20), GetFieldValue(20));
						AddFormField(GetFieldName(16), GetFieldValue(16));
						AddFormField(GetFieldName(5), GetFieldValue(5));
						if (GetTransactionType() == 6)
						{
							Encoder.WriteElement(extData, GetFieldName(41), GetFieldValue(41));
						}
						Encoder.WriteElement(extData, "CustCode", FindExtraFieldValue("CustCode"));
						Encoder.WriteElement(extData, "ConvenienceAmt", GetConvenienceFee());
						Encoder.WriteElement(extData, "TipAmt", FindExtraFieldValue("TipAmt"));
						if (level2Aggregate.GetLength() > 0)
						{
							level2Data.ReadXml(GetLevel2Aggregate());
							Encoder.WriteElement(extData, GetLevel2FieldName(1), GetLevel2FieldValue(1));
							Encoder.WriteElement(extData, GetLevel2FieldName(0), GetLevel2FieldValue(0));
						}
						Encoder.WriteElement(extData, GetFieldName(38), GetFieldValue(38));
						Encoder.WriteElement(extData, "Target", FindExtraFieldValue("Target"));
						Encoder.WriteElement(extData, "RegisterNum", GetTerminalId());
						Encoder.WriteElement(extData, GetFieldName(18), GetFieldValue(18));
						Encoder.WriteElement(extData, GetFieldName(19), GetFieldValue(19));
						Encoder.WriteElement(extData, GetFieldName(13), GetFieldValue(13));
						Encoder.WriteElement(extData, "BillPayment", FindExtraFieldValue("BillPayment"));
						// For a keyed retail card, a field 6 value of "1" is sent as "2", and any
						// other value is sent unchanged.
						if (isRetail && CardData.IsKeyed() && CompareIgnoreCase(GetFieldValue(6), "1") == 0)
						{
							Encoder.WriteElement(extData, GetFieldName(6), "2");
						}
						else
						{
							Encoder.WriteElement(extData, GetFieldName(6), GetFieldValue(6));
						}
						if (isRetail && CardData.IsKeyed())
						{
							extData.Append("<Presentation>");
							Encoder.WriteElement(extData, "CardPresent", CardPresent ? "True" : "False");
							extData.Append("</Presentation>");
						}
						Encoder.WriteElement(extData, "EntryMode", FindExtraFieldValue("EntryMode"));
						Encoder.WriteElement(extData, "Phase", FindExtraFieldValue("Phase"));
						Encoder.WriteElement(extData, GetFieldName(43), GetFieldValue(43));
						// Each line item writes a fixed subset of level 3 fields in a fixed order.
						if (level3Aggregate.GetLength() > 0)
						{
							lineItems.LoadLevel3Xml(level3Aggregate.GetText());
							extData.Append("<LineItemDetail>");
							for (int item = 0; item < lineItems.GetLineItemCount(); item++)
							{
								extData.Append("<LineItem>");
								Encoder.WriteElement(extData, GetLevel3FieldName(0), GetLevel3FieldValue(item, 0));
								Encoder.WriteElement(extData, GetLevel3FieldName(5), GetLevel3FieldValue(item, 5));
								Encoder.WriteElement(extData, GetLevel3FieldName(1), GetLevel3FieldValue(item, 1));
								Encoder.WriteElement(extData, GetLevel3FieldName(3), GetLevel3FieldValue(item, 3));
								Encoder.WriteElement(extData, GetLevel3FieldName(7), GetLevel3FieldValue(item, 7));
								Encoder.WriteElement(extData, GetLevel3FieldName(6), GetLevel3FieldValue(item, 6));
								Encoder.WriteElement(extData, GetLevel3FieldName(11), GetLevel3FieldValue(item, 11));
								Encoder.WriteElement(extData, GetLevel3FieldName(12), GetLevel3FieldValue(item, 12));
								Encoder.WriteElement(extData, GetLevel3FieldName(9), GetLevel3FieldValue(item, 9));
								Encoder.WriteElement(extData, GetLevel3FieldName(4), GetLevel3FieldValue(item, 4));
								Encoder.WriteElement(extData, GetLevel3FieldName(13), GetLevel3FieldValue(item, 13));
								extData.Append("</LineItem>");
							}
							extData.Append("</LineItemDetail>");
						}
						Encoder.WriteElement(extData, "AltMerchName", FindExtraFieldValue("AltMerchName"));
						Encoder.WriteElement(extData, "AltMerchAddr", FindExtraFieldValue("AltMerchAddr"));
						Encoder.WriteElement(extData, "AltMerchCity", FindExtraFieldValue("AltMerchCity"));
						Encoder.WriteElement(extData, "AltMerchState", FindExtraFieldValue("AltMerchState"));
						Encoder.WriteElement(extData, "AltMerchZip", FindExtraFieldValue("AltMerchZip"));
					}
					else
					{
						url.Append("ws/transact.asmx/ProcessDebitCard?");
						AddFormField(GetFieldName(11), GetFieldValue(11));
						AddFormField("RegisterNum", GetTerminalId());
						AddFormField("SureChargeAmt", GetConvenienceFee());
						AddFormField("CashBackAmt", FindExtraFieldValue("CashBackAmt"));
						extData.Append("<MAC>");
						Encoder.WriteElement(extData, "TID", FindExtraFieldValue("TID"));
						Encoder.WriteElement(extData, "PSN", FindExtraFieldValue("PSN"));
						Encoder.WriteElement(extData, "Value", FindExtraFieldValue("Value"));
						Encoder.WriteElement(extData, "Language", FindExtraFieldValue("Language"));
						extData.Append("</MAC>");
						Encoder.WriteElement(extData, GetFieldName(12), GetFieldValue(12));
						Encoder.WriteElement(extData, "AccountType", FindExtraFieldValue("AccountType"));
					}
				}
				else
				{
					url.Append("ws/cardsafe.asmx/ProcessCreditCard?");
					AddFormField("CardToken", GetRepayToken());
					// Token mode 0 is sent as DEFAULT and every other mode as CARDFORMAT.
					if (GetPhoenixGateTokenMode() == 0)
					{
						AddFormField("TokenMode", "DEFAULT");
					}
					else
					{
						AddFormField("TokenMode", "CARDFORMAT");
					}
				}
			}
			else
			{
				if (merchantCode.GetLength() == 0)
				{
					throw new CodedException(511, "This Gateway requires the MerchantCode configuration setting to be specified.");
				}
				// Gateway number 98 replaces the whole URL with a fixed recurring endpoint. Other
				// gateways append the recurring path to the configured base.
				if (GetGatewayNumber() == 98)
				{
					url.Clear();
					url.Set("https://admin.repayonline.com/ws/recurring.asmx/ProcessCreditCard?");
				}
				else
				{
					url.Append("vt/ws/recurring.asmx/ProcessCreditCard?");
				}
				AddFormField("Vendor", GetMerchantCode());
				AddFormField("CCInfoKey", GetRepayCardInfoKey());
			}
			AddFormField("ExtData", extData.GetText());
			// The URL is set only after every branch has finished adding to it, because the branch
			// decides the endpoint path.
			base.SetGatewayUrl(url.GetText());
			ExecuteOrSend();
			reply.Set(response.GetData());
			reply.Set(BufferUtil.Convert(9, reply.GetText()));
			AddPathSegment(reply.GetText());
			MarkupParser parser = new MarkupParser(null, new object());
			parser.SetBuildTree(true);
			parser.WriteString(reply.GetText());
			try
			{
				// For recurring calls, code is copied into both the error code and the code, and
				// the transaction counts as approved only when the code equals "OK", ignoring
				// case. Debit calls copy Message into both the text and the error text. Any
				// exception during this mapping is swallowed, so the fields set before it remain.
				if (GetRepayProcessRecurringCredit())
				{
					if (parser.HasNode("/RecurringResult/error"))
					{
						response.SetErrorText(GetProperty("/RecurringResult/error"));
					}
					if (parser.HasNode("/RecurringResult/code"))
					{
						response.SetErrorCode(GetProperty("/RecurringResult/code"));
					}
					if (parser.HasNode("/RecurringResult/code"))
					{
						response.SetCode(GetProperty("/RecurringResult/code"));
					}
					if (parser.HasNode("/RecurringResult/Message"))
					{
						response.SetText(GetProperty("/RecurringResult/Message"));
					}
					if (parser.HasNode("/RecurringResult/PNRef"))
					{
						response.SetTransactionId(GetProperty("/RecurringResult/PNRef"));
					}
					if (parser.HasNode("/RecurringResult/AuthCode"))
					{
						response.SetApprovalCode(GetProperty("/RecurringResult/AuthCode"));
					}
					if (CompareIgnoreCase(response.GetCode(), "OK") == 0)
					{
						response.SetApproved(true);
					}
				}
				else if (debitPIN.GetLength() > 0)
				{
					if (parser.HasNode("/Response/Message"))
					{
						response.SetText(GetProperty("/Response/Message"));
					}
					if (parser.HasNode("/Response/Message"))
					{
						response.SetErrorText(GetProperty("/Response/Message"));
					}
				}
			}
			catch (Exception)
			{
			}
			return result;
		}

		/// <summary>
		/// Builds an XMLRequest body with the first two fields and the class up front and the other
		/// non-empty mapped fields inside XMLTrans, then sends it as UTF-8 XML.
		/// </summary>
		protected internal int BuildXmlTransRequest()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			request.Append("<?xml version='1.0'?>\r\n");
			request.Append("<!DOCTYPE Request.dtd>\r\n");
			request.Append("<XMLRequest>\r\n");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			request.Append("\r\n");
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			Encoder.WriteElement(request, "class", FindExtraFieldValue("class"));
			request.Append("<XMLTrans>\r\n");
			Encoder.WriteElement(request, "accountNum", FindExtraFieldValue("accountNum"));
			for (int field = 0; field < base.RequestFieldMap.GetCount(); field++)
			{
				if (LengthOf(GetFieldValue(field)) > 0 && CompareIgnoreCase(GetFieldName(field), "NULL") != 0)
				{
					// Fields 0 and 1 are skipped here because they were already written above the
					// XMLTrans element. Field 2 is sent formatted as an expiration date.
					switch (field)
					{
					case 0:
					case 1:
						break;
					case 2:
						Encoder.WriteElement(request, GetFieldName(field), FormatExpirationDate(field));
						break;
					default:
						Encoder.WriteElement(request, GetFieldName(field), GetFieldValue(field));
						break;
					}
				}
			}
			request.Append("</XMLTrans>\r\n");
			request.Append("</XMLRequest>\r\n");
			SetRequestContentType("text/xml; charset=\"utf-8\"");
			SetRequestBody(request.GetText());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}

		/// <summary>
		/// Sends a form post and accepts the result either as a normal reply or from the query
		/// string of a redirect's Location header. It then splits the approval code out of the
		/// processor code.
		/// </summary>
		protected internal int ProcessRedirect()
		{
			int result = 0;
			// Types 2 and 3 clear card data before the request fields are gathered, and type 5
			// also clears the transaction amount.
			if (GetTransactionType() == 3 || GetTransactionType() == 2)
			{
				CardData.Clear();
			}
			else if (GetTransactionType() == 5)
			{
				CardData.Clear();
				SetTransactionAmount("");
			}
			AddRequestFields(false);
			AddLevel2Fields(false);
			if (level3Aggregate.GetLength() > 0)
			{
				TextBuffer fieldName = new TextBuffer();
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());
				for (int item = 0; item < lineItems.GetLineItemCount(); item++)
				{
					for (int field = 0; field < base.LineItemFieldMap.GetCount(); field++)
					{
						if (LengthOf(GetLevel3FieldValue(item, field)) > 0)
						{
							fieldName.Set(GetLevel3FieldName(field));
							// Item numbers are padded to at least two digits: item index 0 gives
							// "01", index 9 gives "10" and index 99 gives "100".
							if (item + 1 < 10)
							{
								fieldName.Append(0);
							}
							fieldName.Append(item + 1);
							AddFormField(fieldName.GetText(), GetLevel3FieldValue(item, field));
						}
					}
				}
			}
			try
			{
				ExecuteOrSend();
			}
			catch (CodedException ex)
			{
				TextBuffer location = new TextBuffer();
				for (int index = 0; index < GetResponseHeaderCount(); index++)
				{
					HeaderField header = (HeaderField)GetResponseHeaderList().ItemAt(index);
					if (header.IsNamed("Location"))
					{
						location.Set(header.GetValue());
					}
				}
				if (location.GetLength() > 0)
				{
					int query = location.IndexOf('?');
					if (query != -1)
					{
						location.RemoveStart(query + 1);
					}
					base.RawRequest.Clear();
					response.SetData(location.GetText());
					base.QueryKeys.Clear();
					base.QueryValues.Clear();
					FormKeys.Clear();
					XmlParser.Restart();
					AddNameValue(location.GetText());
					return 0;
				}
				throw ex;
			}
			AddPathSegment(response.GetData());
			try
			{
				// The processor code is split on ':'. The first token is skipped and the second
				// becomes the approval code, so "A:123" gives "123". For a transaction that is not
				// approved, that token is also used as the error code, and any parsing failure is
				// ignored.
				StringTokenizer tokenizer = new StringTokenizer();
				tokenizer.SetSource(response.GetProcessorCode(), ":");
				tokenizer.ReadToken();
				response.SetApprovalCode(tokenizer.NextToken());
				if (!response.IsApproved())
				{
					response.SetErrorCode(response.GetApprovalCode());
				}
			}
			catch (Exception)
			{
			}
			return result;
		}

		/// <summary>
		/// Builds an Order XML document with credentials, test and payment type, and fields 35 and
		/// 39, then sends it and records the reply for path lookups.
		/// </summary>
		protected internal int BuildOrderXml()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
			request.Append("<Order>");
			Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
			Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
			Encoder.WriteElement(request, "TestResult", FindExtraFieldValue("TestResult"));
			Encoder.WriteElement(request, "PaymentType", FindExtraFieldValue("PaymentType"));
			Encoder.WriteElement(request, GetFieldName(35), GetFieldValue(35));
			Encoder.WriteElement(request, GetFieldName(39), GetFieldValue(39));
			// Types 2, 3 and 5 refer to an earlier transaction through fields 42 and 36, and only
			// type 5 adds field 40.
			if (GetTransactionType() == 2 || GetTransactionType() == 5 || GetTransactionType() == 3)
			{
				Encoder.WriteElement(request, GetFieldName(42), GetFieldValue(42));
				Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36));
				if (GetTransactionType() == 5)
				{
					Encoder.WriteElement(request, GetFieldName(40), GetFieldValue(40));
				}
			}
			else
			{
				// Level 2 and level 3 data are loaded here, before the line items and level 2
				// values are written below.
				level2Data.ReadXml(GetLevel2Aggregate());
				lineItems.LoadLevel3Xml(GetLevel3Aggregate());
				Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
				Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
				Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
				Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
				Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
				Encoder.WriteElement(request, GetFieldName(19), GetFieldValue(19));
				Encoder.WriteElement(request, GetFieldName(20), GetFieldValue(20));
				Encoder.WriteElement(request, GetFieldName(21), GetFieldValue(21));
				Encoder.WriteElement(request, GetFieldName(25), GetFieldValue(25));
				Encoder.WriteElement(request, GetFieldName(27), GetFieldValue(27));
				Encoder.WriteElement(request, GetFieldName(28), GetFieldValue(28));
				Encoder.WriteElement(request, GetFieldName(29), GetFieldValue(29));
				Encoder.WriteElement(request, GetFieldName(30), GetFieldValue(30));
				Encoder.WriteElement(request, GetFieldName(31), GetFieldValue(31));
				Encoder.WriteElement(request, GetFieldName(32), GetFieldValue(32));
				Encoder.WriteElement(request, GetFieldName(23), GetFieldValue(23));
				Encoder.WriteElement(request, GetFieldName(24), GetFieldValue(24));
				Encoder.WriteElement(request, GetFieldName(22), GetFieldValue(22));
				Encoder.WriteElement(request, GetFieldName(38), GetFieldValue(38));
				Encoder.WriteElement(request, GetFieldName(36), GetFieldValue(36));
				Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
				Encoder.WriteElement(request, GetFieldName(2), GetFieldValue(2));
				Encoder.WriteElement(request, GetFieldName(3), GetFieldValue(3));
				// Type 6 sends field 41 in place of the card, level 2 and line-item data.
				if (GetTransactionType() != 6)
				{
					Encoder.WriteElement(request, GetFieldName(6), GetFieldValue(6));
					Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
					Encoder.WriteElement(request, GetFieldName(46), GetFieldValue(46));
					Encoder.WriteElement(request, GetFieldName(47), GetFieldValue(47));
					Encoder.WriteElement(request, GetFieldName(45), GetFieldValue(45));
					Encoder.WriteElement(request, "CardLevel2ComCardType", level2Data.FindSpecialValue("CardLevel2ComCardType"));
					Encoder.WriteElement(request, GetLevel2FieldName(0), GetLevel2FieldValue(0));
					Encoder.WriteElement(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					for (int item = 0; item < lineItems.GetLineItemCount(); item++)
					{
						request.Append("<Item>");
						Encoder.WriteElement(request, GetLevel3FieldName(6), GetLevel3FieldValue(item, 6));
						Encoder.WriteElement(request, GetLevel3FieldName(3), GetLevel3FieldValue(item, 3));
						Encoder.WriteElement(request, GetLevel3FieldName(0), GetLevel3FieldValue(item, 0));
						Encoder.WriteElement(request, GetLevel3FieldName(5), GetLevel3FieldValue(item, 5));
						// Every Item repeats the same Option elements, because the special fields
						// are read by option index only and not per item.
						for (int option = 0; option < lineItems.GetSpecialFieldCount(); option++)
						{
							request.Append("<Option>");
							Encoder.WriteElement(request, lineItems.GetSpecialFieldName(option), lineItems.GetSpecialFieldValue(option));
							request.Append("</Option>");
						}
						request.Append("</Item>");
					}
					Encoder.WriteElement(request, GetLevel2FieldName(6), GetLevel2FieldValue(6));
					Encoder.WriteElement(request, "Tax1", FindExtraFieldValue("Tax1"));
					Encoder.WriteElement(request, "Tax2", FindExtraFieldValue("Tax2"));
					Encoder.WriteElement(request, "Tax3", FindExtraFieldValue("Tax3"));
				}
				else
				{
					Encoder.WriteElement(request, GetFieldName(41), GetFieldValue(41));
				}
			}
			request.Append("</Order>");
			SetRequestContentType("text/xml; charset=utf-8");
			SetRequestBody(request.GetText());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}
	}
}
