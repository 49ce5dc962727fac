using System;

namespace PaymentGateway
{
	internal partial class CreditCardGateway : GatewayFieldConfigurator
	{
		private int ParseResponse(string text)
		{
			int result = 0;
			TextBuffer data = new TextBuffer();
			data.w(text);
			if (data.F() <= 0 || data.tE('|') < 0 || data.tE('~') < 0)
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
			while (end < data.F())
			{
				start = end + 1;
				if (start == -1)
				{
					break;
				}
				end = data.R('|', start);
				if (end == -1)
				{
					break;
				}
				separator = data.R('~', start);
				part.w(data.N());
				part.a(start, separator);
				names.AddString(part.N());
				part.w(data.N());
				part.a(separator + 1, end);
				values.AddString(part.N());
			}
			int dot = -1;
			for (int index = 0; index < names.GetCount(); index++)
			{
				if (b("ERROR", names.GetItemText(index)) == 0)
				{
					part.w(values.GetItemText(index));
					dot = part.tE('.');
					if (dot > 0)
					{
						part.w(values.GetItemText(index));
						part.a(0, dot);
						OnFieldParsed(9, part.N());
						part.w(values.GetItemText(index));
						part.a(0, dot);
						OnFieldParsed(0, part.N());
						part.w(values.GetItemText(index));
						part.s(dot + 1);
						part.J();
						OnFieldParsed(10, part.N());
					}
					else
					{
						OnFieldParsed(9, values.GetItemText(index));
						OnFieldParsed(0, values.GetItemText(index));
					}
				}
				else if (b("RESPONSE", names.GetItemText(index)) == 0)
				{
					part.w(values.GetItemText(index));
					dot = part.tE('.');
					OnFieldParsed(0, "0");
					if (dot > 0)
					{
						part.w(values.GetItemText(index));
						part.a(0, dot);
						OnFieldParsed(8, part.N());
						part.w(values.GetItemText(index));
						part.s(dot + 1);
						part.J();
						OnFieldParsed(1, part.N());
					}
					else
					{
						OnFieldParsed(8, values.GetItemText(index));
					}
				}
				else if (b(base.Queue.GetItemText(2), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(2, values.GetItemText(index));
				}
				else if (b(base.Queue.GetItemText(5), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(5, values.GetItemText(index));
				}
				else if (b(base.Queue.GetItemText(3), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(3, values.GetItemText(index));
				}
				else if (b(base.Queue.GetItemText(4), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(4, values.GetItemText(index));
				}
				else if (b(base.Queue.GetItemText(7), names.GetItemText(index)) == 0)
				{
					OnFieldParsed(7, values.GetItemText(index));
				}
			}
			return result;
		}

		protected internal int BuildSoapEnvelope2()
		{
			int result = 0;
			if (x(GetFieldValue(40)) == 0)
			{
				throw new CodedException(511, "The InvoiceNumber property is required by the Payvision gateway.");
			}
			TextBuffer request = new TextBuffer();
			request.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>\r\n");
			request.E("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
			request.E("<soap:Body>\r\n");
			request.r('<');
			request.E(GetFieldValue(35));
			request.E(" xmlns=\"http://payvision.com/gatewayV2\">\r\n");
			Encoder.V(request, GetFieldName(0), GetFieldValue(0), true);
			Encoder.V(request, GetFieldName(1), GetFieldValue(1), true);
			if (ab() == 1 || ab() == 0 || ab() == 4)
			{
				Encoder.s(request, "countryId", FindResponseValue("CountryId"));
				Encoder.V(request, GetFieldName(36), GetFieldValue(36), true);
				Encoder.V(request, GetFieldName(37), GetFieldValue(37), true);
				Encoder.V(request, GetFieldName(40), GetFieldValue(40), true);
				Encoder.V(request, GetFieldName(4), GetFieldValue(4), true);
				Encoder.V(request, GetFieldName(7), GetFieldValue(7), true);
				Encoder.V(request, GetFieldName(2), GetFieldValue(2), true);
				Encoder.V(request, GetFieldName(3), FormatExpirationDate(3), true);
				Encoder.V(request, GetFieldName(5), GetFieldValue(5), true);
				Encoder.V(request, GetFieldName(47), x(GetFieldValue(47)) > 0 ? GetFieldValue(47) : "1", true);
				Encoder.V(request, "dbaName", FindResponseValue("dbaName"), true);
				Encoder.V(request, "dbaCity", FindResponseValue("dbaCity"), true);
				Encoder.V(request, GetFieldName(16), GetFieldValue(16), true);
				Encoder.V(request, GetFieldName(20), GetFieldValue(20), true);
			}
			else
			{
				if (x(GetFieldValue(38)) == 0)
				{
					throw new CodedException(511, "The TransactionId property is required by the Payvision gateway.");
				}
				if (x(aK()) == 0)
				{
					throw new CodedException(511, "PayvisionTransactionGuid is required by the Payvision gateway.");
				}
				if (ab() == 6)
				{
					Encoder.V(request, GetFieldName(38), GetFieldValue(38), true);
				}
				else
				{
					Encoder.V(request, GetFieldName(42), GetFieldValue(42), true);
				}
				Encoder.V(request, "transactionGuid", aK(), true);
				if (ab() != 5)
				{
					Encoder.V(request, GetFieldName(36), GetFieldValue(36), true);
					Encoder.V(request, GetFieldName(37), GetFieldValue(37), true);
				}
				Encoder.V(request, GetFieldName(40), GetFieldValue(40), true);
				if (ab() == 6)
				{
					Encoder.V(request, GetFieldName(41), GetFieldValue(41), true);
				}
			}
			TextBuffer header = new TextBuffer();
			Encoder.V(request, "additionalInfo", FindResponseValue("additionalInfo"), true);
			request.E("\r\n</");
			request.E(GetFieldValue(35));
			request.E(">\r\n");
			request.E("</soap:Body>\r\n");
			request.E("</soap:Envelope>");
			xU(request.M());
			xA("text/xml; charset=utf-8");
			header.w("SOAPAction: http://payvision.com/gatewayV2/BasicOperations/");
			header.E(GetFieldValue(35));
			RI(header.N());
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
			xZ(TryGetProperty("/Envelope/Body/[1]/[1]/TransactionGuid"));
			try
			{
				if (parser.HasNode("/Envelope/Body/[1]/[1]/Cdc"))
				{
					TextBuffer path = new TextBuffer();
					parser.ValidatePath("/Envelope/Body/[1]/[1]/Cdc");
					int cdcCount = parser.GetCurrentLength();
					for (int cdc = 1; cdc <= cdcCount; cdc++)
					{
						path.w("/Envelope/Body/[1]/[1]/Cdc/[");
						path.p(cdc);
						path.E("]/Items");
						if (parser.HasNode(path.N()))
						{
							parser.ValidatePath(path.N());
							TextBuffer itemsPath = new TextBuffer();
							itemsPath.w(path.N());
							int itemCount = parser.GetCurrentLength();
							for (int item = 1; item <= itemCount; item++)
							{
								TextBuffer itemPath = new TextBuffer();
								itemPath.w(itemsPath.N());
								itemPath.E("/[");
								itemPath.p(item);
								itemPath.E("]");
								path.w(itemPath.N());
								path.E("/Key");
								if (parser.HasNode(path.N()))
								{
									parser.ValidatePath(path.N());
									for (int field = 0; field < base.Queue.GetCount(); field++)
									{
										if (b(parser.GetCurrentValue(), base.Queue.GetItemText(field)) == 0)
										{
											path.w(itemPath.N());
											path.E("/Value");
											parser.ValidatePath(path.N());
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

		protected internal int BuildXmlRequest()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			request.E("<REQUEST KEY=\"");
			request.E(GetSecretKey());
			request.E("\" PROTOCOL=\"1\" FMT=\"1\" ENCODING=\"0\">\r\n");
			request.E("<TRANSACTION>\r\n");
			request.E("<FIELDS>\r\n");
			Encoder.s(request, "TERMINAL_ID", GetTerminalId());
			Encoder.s(request, "VERBOSE_RESPONSE", "1");
			Encoder.s(request, "SERVICE_TYPE", (ab() != 3 && ab() != 4) ? "DEBIT" : "CREDIT");
			Encoder.s(request, "SERVICE_FORMAT", cardPresent ? "1020" : "1010");
			Encoder.s(request, "SERVICE", "CC");
			TextBuffer entryMode = new TextBuffer();
			if (cardPresent)
			{
				if (((CardCore)CardData).J())
				{
					entryMode.w("2");
				}
				else
				{
					entryMode.w("1");
				}
			}
			else
			{
				entryMode.w("3");
			}
			switch (ab())
			{
			case 0:
			case 1:
				Encoder.s(request, "ENTRY_MODE", entryMode.N());
				break;
			case 2:
				CardData.J();
				BillingAddressData.ClearFields();
				x("");
				break;
			case 4:
				Encoder.s(request, "ENTRY_MODE", entryMode.N());
				break;
			case 3:
			case 5:
				CardData.J();
				BillingAddressData.ClearFields();
				x("");
				break;
			case 6:
				Encoder.s(request, "AUTH_SOURCE_CODE", "6");
				Encoder.s(request, "ENTRY_MODE", entryMode.N());
				break;
			}
			for (int field = 0; field < base.Pending.GetCount(); field++)
			{
				if (x(GetFieldValue(field)) != 0 && field != 0)
				{
					if (field == 2)
					{
						Encoder.s(request, GetFieldName(field), FormatExpirationDate(2));
					}
					else if (field == 9 || field == 10)
					{
						if (x(GetFieldValue(field)) > 0)
						{
							HashBuilder hash = new HashBuilder();
							CardData.O = true;
							CardData.p(GetFieldValue(field));
							hash.w(GetFieldValue(field));
							hash.d();
							Encoder.s(request, GetFieldName(field), hash.N());
							CardData.O = false;
						}
					}
					else if (b(GetFieldName(field), "NULL") != 0)
					{
						Encoder.s(request, GetFieldName(field), GetFieldValue(field));
					}
				}
			}
			if (ab() != 5)
			{
				for (int extra = 0; extra < ResponseKeys.GetCount(); extra++)
				{
					if (!cardPresent || (b(ResponseKeys.GetItemText(extra), "TRANSACTION_INDICATOR") != 0 && b(ResponseKeys.GetItemText(extra), "GOODS_INDICATOR") != 0))
					{
						Encoder.s(request, ResponseKeys.GetItemText(extra), ExtraFieldValues.GetItemText(extra));
					}
				}
			}
			request.E("</FIELDS>\r\n");
			request.E("</TRANSACTION>\r\n");
			request.E("</REQUEST>");
			xU(request.M());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}

		protected internal int BuildPlugNPayRequest()
		{
			int result = 0;
			if (ab() == 3)
			{
				CardData.J();
			}
			AddRequestFields(false);
			TextBuffer flags = new TextBuffer();
			if (cardPresent)
			{
				flags.w("retail");
			}
			if (x(Ns()) > 0)
			{
				u("cardissuenum", Ns());
			}
			if (x(Na()) > 0 && x(NF()) > 0)
			{
				TextBuffer startDate = new TextBuffer();
				startDate.w(Na());
				startDate.E("/");
				startDate.E(NF());
				u("cardstartdate", startDate.N());
			}
			if (ab() == 0)
			{
				u("authtype", "authpostauth");
			}
			else if (ab() == 1)
			{
				u("authtype", "authonly");
			}
			else if (ab() == 5)
			{
				u("txn-type", "auth");
			}
			AddLevel2Fields(false);
			if (itemsBuffer.F() > 0)
			{
				if (level2Data.F() == 0)
				{
					throw new CodedException(593, "Level2 data must be specified when performing a Level3 transaction using the PlugNPay gateway.");
				}
				TextBuffer fieldName = new TextBuffer();
				u("easycart", "1");
				if (flags.F() > 0)
				{
					flags.E(",");
				}
				flags.E("level3");
				if (Level3Data.GetTaxExempt() == 1)
				{
					flags.E(",exempt");
				}
				u("transflags", flags.N());
				lineItems.LoadLevel3Xml(itemsBuffer.N());
				for (int item = 0; item < lineItems.GetLineItemCount(); item++)
				{
					for (int field = 0; field < base.History.GetCount(); field++)
					{
						if (x(GetLevel3FieldValue(item, field)) > 0)
						{
							fieldName.w(GetLevel3FieldName(field));
							fieldName.p(item + 1);
							u(fieldName.N(), GetLevel3FieldValue(item, field));
						}
					}
				}
			}
			else if (flags.F() > 0)
			{
				u("transflags", flags.N());
			}
			ExecuteOrSend();
			TextBuffer reply = new TextBuffer();
			reply.w(response.GetData());
			Encoder.af(reply);
			AddNameValue(reply.N());
			return result;
		}

		protected internal int BuildWebServiceRequest()
		{
			int result = 0;
			TextBuffer url = new TextBuffer();
			TextBuffer extData = new TextBuffer();
			TextBuffer reply = new TextBuffer();
			url.w(GetMerchantId());
			if (!url.N("/"))
			{
				url.E("/");
			}
			if (x(GetFieldValue(0)) == 0)
			{
				throw new CodedException(511, "This Gateway requires the MerchantLogin property to be specified.");
			}
			if (x(GetFieldValue(1)) == 0)
			{
				throw new CodedException(511, "This Gateway requires the MerchantPassword property to be specified.");
			}
			if (aY() && (ab() == 2 || ab() == 3))
			{
				throw new CodedException(511, "This transaction type is not available when using a Token.");
			}
			if (DebitCardData.F() > 0 && ab() == 5)
			{
				throw new CodedException(511, "This transaction type is not available when using a Debit Card.");
			}
			if (cardPresent && !((CardCore)CardData).J())
			{
				CardData.lD();
			}
			u(GetFieldName(0), GetFieldValue(0));
			u(GetFieldName(1), GetFieldValue(1));
			u(GetFieldName(36), GetFieldValue(36));
			u(GetFieldName(40), GetFieldValue(40));
			if (!aJ())
			{
				u(GetFieldName(35), GetFieldValue(35));
				u(GetFieldName(42), GetFieldValue(42));
				if (!aY())
				{
					u(GetFieldName(4), CardData.b());
					u(GetFieldName(2), CardData.lX());
					u("MagData", CardData.p());
					u(GetFieldName(7), GetFieldValue(7));
					Encoder.V(extData, "TimeOut", ((ITimeoutProvider)this).W());
					Encoder.s(extData, GetFieldName(44), GetFieldValue(44));
					Encoder.s(extData, "Force", FindResponseValue("Force"));
					Encoder.s(extData, "ExternalIP", FindResponseValue("ExternalIP"));
					if (DebitCardData.F() == 0)
					{
						url.E("ws/transact.asmx/ProcessCreditCard?");
						u(GetFieldName(20), GetFieldValue(20));
						u(GetFieldName(16), GetFieldValue(16));
						u(GetFieldName(5), GetFieldValue(5));
						if (ab() == 6)
						{
							Encoder.s(extData, GetFieldName(41), GetFieldValue(41));
						}
						Encoder.s(extData, "CustCode", FindResponseValue("CustCode"));
						Encoder.s(extData, "ConvenienceAmt", NY());
						Encoder.s(extData, "TipAmt", FindResponseValue("TipAmt"));
						if (level2Data.F() > 0)
						{
							Level3Data.ReadXml(F());
							Encoder.s(extData, GetLevel2FieldName(1), GetLevel2FieldValue(1));
							Encoder.s(extData, GetLevel2FieldName(0), GetLevel2FieldValue(0));
						}
						Encoder.s(extData, GetFieldName(38), GetFieldValue(38));
						Encoder.s(extData, "Target", FindResponseValue("Target"));
						Encoder.s(extData, "RegisterNum", GetTerminalId());
						Encoder.s(extData, GetFieldName(18), GetFieldValue(18));
						Encoder.s(extData, GetFieldName(19), GetFieldValue(19));
						Encoder.s(extData, GetFieldName(13), GetFieldValue(13));
						Encoder.s(extData, "BillPayment", FindResponseValue("BillPayment"));
						if (cardPresent && ((CardCore)CardData).J() && E(GetFieldValue(6), "1") == 0)
						{
							Encoder.s(extData, GetFieldName(6), "2");
						}
						else
						{
							Encoder.s(extData, GetFieldName(6), GetFieldValue(6));
						}
						if (cardPresent && ((CardCore)CardData).J())
						{
							extData.E("<Presentation>");
							Encoder.s(extData, "CardPresent", CardPresent ? "True" : "False");
							extData.E("</Presentation>");
						}
						Encoder.s(extData, "EntryMode", FindResponseValue("EntryMode"));
						Encoder.s(extData, "Phase", FindResponseValue("Phase"));
						Encoder.s(extData, GetFieldName(43), GetFieldValue(43));
						if (itemsBuffer.F() > 0)
						{
							lineItems.LoadLevel3Xml(itemsBuffer.N());
							extData.E("<LineItemDetail>");
							for (int item = 0; item < lineItems.GetLineItemCount(); item++)
							{
								extData.E("<LineItem>");
								Encoder.s(extData, GetLevel3FieldName(0), GetLevel3FieldValue(item, 0));
								Encoder.s(extData, GetLevel3FieldName(5), GetLevel3FieldValue(item, 5));
								Encoder.s(extData, GetLevel3FieldName(1), GetLevel3FieldValue(item, 1));
								Encoder.s(extData, GetLevel3FieldName(3), GetLevel3FieldValue(item, 3));
								Encoder.s(extData, GetLevel3FieldName(7), GetLevel3FieldValue(item, 7));
								Encoder.s(extData, GetLevel3FieldName(6), GetLevel3FieldValue(item, 6));
								Encoder.s(extData, GetLevel3FieldName(11), GetLevel3FieldValue(item, 11));
								Encoder.s(extData, GetLevel3FieldName(12), GetLevel3FieldValue(item, 12));
								Encoder.s(extData, GetLevel3FieldName(9), GetLevel3FieldValue(item, 9));
								Encoder.s(extData, GetLevel3FieldName(4), GetLevel3FieldValue(item, 4));
								Encoder.s(extData, GetLevel3FieldName(13), GetLevel3FieldValue(item, 13));
								extData.E("</LineItem>");
							}
							extData.E("</LineItemDetail>");
						}
						Encoder.s(extData, "AltMerchName", FindResponseValue("AltMerchName"));
						Encoder.s(extData, "AltMerchAddr", FindResponseValue("AltMerchAddr"));
						Encoder.s(extData, "AltMerchCity", FindResponseValue("AltMerchCity"));
						Encoder.s(extData, "AltMerchState", FindResponseValue("AltMerchState"));
						Encoder.s(extData, "AltMerchZip", FindResponseValue("AltMerchZip"));
					}
					else
					{
						url.E("ws/transact.asmx/ProcessDebitCard?");
						u(GetFieldName(11), GetFieldValue(11));
						u("RegisterNum", GetTerminalId());
						u("SureChargeAmt", NY());
						u("CashBackAmt", FindResponseValue("CashBackAmt"));
						extData.E("<MAC>");
						Encoder.s(extData, "TID", FindResponseValue("TID"));
						Encoder.s(extData, "PSN", FindResponseValue("PSN"));
						Encoder.s(extData, "Value", FindResponseValue("Value"));
						Encoder.s(extData, "Language", FindResponseValue("Language"));
						extData.E("</MAC>");
						Encoder.s(extData, GetFieldName(12), GetFieldValue(12));
						Encoder.s(extData, "AccountType", FindResponseValue("AccountType"));
					}
				}
				else
				{
					url.E("ws/cardsafe.asmx/ProcessCreditCard?");
					u("CardToken", aQ());
					if (aI() == 0)
					{
						u("TokenMode", "DEFAULT");
					}
					else
					{
						u("TokenMode", "CARDFORMAT");
					}
				}
			}
			else
			{
				if (cardBuffer.F() == 0)
				{
					throw new CodedException(511, "This Gateway requires the MerchantCode configuration setting to be specified.");
				}
				if (GetGatewayNumber() == 98)
				{
					url.s();
					url.w("https://admin.repayonline.com/ws/recurring.asmx/ProcessCreditCard?");
				}
				else
				{
					url.E("vt/ws/recurring.asmx/ProcessCreditCard?");
				}
				u("Vendor", NP());
				u("CCInfoKey", aW());
			}
			u("ExtData", extData.N());
			base.SetMerchantId(url.N());
			ExecuteOrSend();
			reply.w(response.GetData());
			reply.w(BufferUtil.U(9, reply.N()));
			AddPathSegment(reply.N());
			MarkupParser parser = new MarkupParser(null, new object());
			parser.SetBuildTree(true);
			parser.WriteString(reply.N());
			try
			{
				if (aJ())
				{
					if (parser.HasNode("/RecurringResult/error"))
					{
						response.SetPin(GetProperty("/RecurringResult/error"));
					}
					if (parser.HasNode("/RecurringResult/code"))
					{
						response.SetTrack2(GetProperty("/RecurringResult/code"));
					}
					if (parser.HasNode("/RecurringResult/code"))
					{
						response.SetCardCode(GetProperty("/RecurringResult/code"));
					}
					if (parser.HasNode("/RecurringResult/Message"))
					{
						response.SetRoutingNumber(GetProperty("/RecurringResult/Message"));
					}
					if (parser.HasNode("/RecurringResult/PNRef"))
					{
						response.SetAccountNumber(GetProperty("/RecurringResult/PNRef"));
					}
					if (parser.HasNode("/RecurringResult/AuthCode"))
					{
						response.SetCardNumber(GetProperty("/RecurringResult/AuthCode"));
					}
					if (E(response.GetCardCode(), "OK") == 0)
					{
						response.SetSwiped(true);
					}
				}
				else if (DebitCardData.F() > 0)
				{
					if (parser.HasNode("/Response/Message"))
					{
						response.SetRoutingNumber(GetProperty("/Response/Message"));
					}
					if (parser.HasNode("/Response/Message"))
					{
						response.SetPin(GetProperty("/Response/Message"));
					}
				}
			}
			catch (Exception)
			{
			}
			return result;
		}

		protected internal int BuildXmlTransRequest()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			request.E("<?xml version='1.0'?>\r\n");
			request.E("<!DOCTYPE Request.dtd>\r\n");
			request.E("<XMLRequest>\r\n");
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			request.E("\r\n");
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			Encoder.s(request, "class", FindResponseValue("class"));
			request.E("<XMLTrans>\r\n");
			Encoder.s(request, "accountNum", FindResponseValue("accountNum"));
			for (int field = 0; field < base.Pending.GetCount(); field++)
			{
				if (x(GetFieldValue(field)) > 0 && E(GetFieldName(field), "NULL") != 0)
				{
					switch (field)
					{
					case 0:
					case 1:
						break;
					case 2:
						Encoder.s(request, GetFieldName(field), FormatExpirationDate(field));
						break;
					default:
						Encoder.s(request, GetFieldName(field), GetFieldValue(field));
						break;
					}
				}
			}
			request.E("</XMLTrans>\r\n");
			request.E("</XMLRequest>\r\n");
			xA("text/xml; charset=\"utf-8\"");
			xU(request.M());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}

		protected internal int ProcessRedirect()
		{
			int result = 0;
			if (ab() == 3 || ab() == 2)
			{
				CardData.J();
			}
			else if (ab() == 5)
			{
				CardData.J();
				SetCurrencyCode("");
			}
			AddRequestFields(false);
			AddLevel2Fields(false);
			if (itemsBuffer.F() > 0)
			{
				TextBuffer fieldName = new TextBuffer();
				lineItems.LoadLevel3Xml(itemsBuffer.N());
				for (int item = 0; item < lineItems.GetLineItemCount(); item++)
				{
					for (int field = 0; field < base.History.GetCount(); field++)
					{
						if (x(GetLevel3FieldValue(item, field)) > 0)
						{
							fieldName.w(GetLevel3FieldName(field));
							if (item + 1 < 10)
							{
								fieldName.p(0);
							}
							fieldName.p(item + 1);
							u(fieldName.N(), GetLevel3FieldValue(item, field));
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
				for (int index = 0; index < mv(); index++)
				{
					HeaderField header = (HeaderField)mO().ItemAt(index);
					if (header.G("Location"))
					{
						location.w(header.i());
					}
				}
				if (location.F() > 0)
				{
					int query = location.tE('?');
					if (query != -1)
					{
						location.tY(query + 1);
					}
					base.RawRequest.s();
					response.SetData(location.N());
					base.QueryKeys.Clear();
					base.QueryValues.Clear();
					FormKeys.Clear();
					XmlParser.Restart();
					AddNameValue(location.N());
					return 0;
				}
				throw ex;
			}
			AddPathSegment(response.GetData());
			try
			{
				StringTokenizer tokenizer = new StringTokenizer();
				tokenizer.SetSource(response.GetBank(), ":");
				tokenizer.ReadToken();
				response.SetCardNumber(tokenizer.NextToken());
				if (!response.IsSwiped())
				{
					response.SetTrack2(response.GetCardNumber());
				}
			}
			catch (Exception)
			{
			}
			return result;
		}

		protected internal int BuildOrderXml()
		{
			int result = 0;
			TextBuffer request = new TextBuffer();
			request.E("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
			request.E("<Order>");
			Encoder.s(request, GetFieldName(0), GetFieldValue(0));
			Encoder.s(request, GetFieldName(1), GetFieldValue(1));
			Encoder.s(request, "TestResult", FindResponseValue("TestResult"));
			Encoder.s(request, "PaymentType", FindResponseValue("PaymentType"));
			Encoder.s(request, GetFieldName(35), GetFieldValue(35));
			Encoder.s(request, GetFieldName(39), GetFieldValue(39));
			if (ab() == 2 || ab() == 5 || ab() == 3)
			{
				Encoder.s(request, GetFieldName(42), GetFieldValue(42));
				Encoder.s(request, GetFieldName(36), GetFieldValue(36));
				if (ab() == 5)
				{
					Encoder.s(request, GetFieldName(40), GetFieldValue(40));
				}
			}
			else
			{
				Level3Data.ReadXml(F());
				lineItems.LoadLevel3Xml(K());
				Encoder.s(request, GetFieldName(13), GetFieldValue(13));
				Encoder.s(request, GetFieldName(14), GetFieldValue(14));
				Encoder.s(request, GetFieldName(16), GetFieldValue(16));
				Encoder.s(request, GetFieldName(17), GetFieldValue(17));
				Encoder.s(request, GetFieldName(18), GetFieldValue(18));
				Encoder.s(request, GetFieldName(19), GetFieldValue(19));
				Encoder.s(request, GetFieldName(20), GetFieldValue(20));
				Encoder.s(request, GetFieldName(21), GetFieldValue(21));
				Encoder.s(request, GetFieldName(25), GetFieldValue(25));
				Encoder.s(request, GetFieldName(27), GetFieldValue(27));
				Encoder.s(request, GetFieldName(28), GetFieldValue(28));
				Encoder.s(request, GetFieldName(29), GetFieldValue(29));
				Encoder.s(request, GetFieldName(30), GetFieldValue(30));
				Encoder.s(request, GetFieldName(31), GetFieldValue(31));
				Encoder.s(request, GetFieldName(32), GetFieldValue(32));
				Encoder.s(request, GetFieldName(23), GetFieldValue(23));
				Encoder.s(request, GetFieldName(24), GetFieldValue(24));
				Encoder.s(request, GetFieldName(22), GetFieldValue(22));
				Encoder.s(request, GetFieldName(38), GetFieldValue(38));
				Encoder.s(request, GetFieldName(36), GetFieldValue(36));
				Encoder.s(request, GetFieldName(4), GetFieldValue(4));
				Encoder.s(request, GetFieldName(2), GetFieldValue(2));
				Encoder.s(request, GetFieldName(3), GetFieldValue(3));
				if (ab() != 6)
				{
					Encoder.s(request, GetFieldName(6), GetFieldValue(6));
					Encoder.s(request, GetFieldName(5), GetFieldValue(5));
					Encoder.s(request, GetFieldName(46), GetFieldValue(46));
					Encoder.s(request, GetFieldName(47), GetFieldValue(47));
					Encoder.s(request, GetFieldName(45), GetFieldValue(45));
					Encoder.s(request, "CardLevel2ComCardType", Level3Data.FindSpecialValue("CardLevel2ComCardType"));
					Encoder.s(request, GetLevel2FieldName(0), GetLevel2FieldValue(0));
					Encoder.s(request, GetLevel2FieldName(1), GetLevel2FieldValue(1));
					for (int item = 0; item < lineItems.GetLineItemCount(); item++)
					{
						request.E("<Item>");
						Encoder.s(request, GetLevel3FieldName(6), GetLevel3FieldValue(item, 6));
						Encoder.s(request, GetLevel3FieldName(3), GetLevel3FieldValue(item, 3));
						Encoder.s(request, GetLevel3FieldName(0), GetLevel3FieldValue(item, 0));
						Encoder.s(request, GetLevel3FieldName(5), GetLevel3FieldValue(item, 5));
						for (int option = 0; option < lineItems.GetSpecialFieldCount(); option++)
						{
							request.E("<Option>");
							Encoder.s(request, lineItems.GetSpecialFieldName(option), lineItems.GetSpecialFieldValue(option));
							request.E("</Option>");
						}
						request.E("</Item>");
					}
					Encoder.s(request, GetLevel2FieldName(6), GetLevel2FieldValue(6));
					Encoder.s(request, "Tax1", FindResponseValue("Tax1"));
					Encoder.s(request, "Tax2", FindResponseValue("Tax2"));
					Encoder.s(request, "Tax3", FindResponseValue("Tax3"));
				}
				else
				{
					Encoder.s(request, GetFieldName(41), GetFieldValue(41));
				}
			}
			request.E("</Order>");
			xA("text/xml; charset=utf-8");
			xU(request.M());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}
	}
}
