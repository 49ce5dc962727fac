using System;
using System.Security;
using System.Text;

namespace PaymentGateway
{
	internal partial class CreditCardGateway:GatewayFieldConfigurator
	{
		protected internal int BuildOrderFormXml()
		{
			int result = 0;
			TextBuffer xml = new TextBuffer();
			xml.E("<?xml version=\"1.0\" encoding=\"UTF-8\" ?> \n");
			xml.E("<EngineDocList>\n");
			xml.E("  <DocVersion DataType=\"String\">1.0</DocVersion>\n");
			xml.E("  <EngineDoc>\n");
			xml.E("    <ContentType DataType=\"String\">OrderFormDoc</ContentType>\n");
			xml.E("    <User>");

			AppendField(xml, "Alias", GetMerchantAlias(), "String");
			AppendField(xml, "ClientId", GetTerminalId(), "S32");
			AppendField(xml, GetFieldName(0), GetFieldValue(0), "String");
			AppendField(xml, GetFieldName(1), GetFieldValue(1), "String");
			xml.E("    </User>\n");

			xml.E("    <Instructions>\n");
			xml.E("      <Pipeline DataType=\"String\">Payment</Pipeline>\n");
			xml.E("    </Instructions>\n");

			xml.E("    <OrderFormDoc>\n");
			TextBuffer mode = new TextBuffer();
			mode.w(GetFieldValue(44));
			if (base.x(base.FindResponseValue("Mode")) > 0)
				mode.w(base.FindResponseValue("Mode"));

			AppendField(xml, GetFieldName(44), mode.N(), "String");
			if (ab() == 2 || ab() == 5 || ab() == 3)
			{
				AppendField(xml, GetFieldName(42), GetFieldValue(42), "String");
			}
			else
			{
				AppendField(xml, GetFieldName(38), GetFieldValue(38), "String");

				xml.E("      <Consumer>\n");
				AppendField(xml, GetFieldName(22), GetFieldValue(22), "String");
				xml.E("        <PaymentMech>\n");
				xml.E("          <Type DataType=\"String\">CreditCard</Type>\n");
				xml.E("          <CreditCard>\n");

				if (((CardCore)CardData).J())
				{
					AppendField(xml, GetFieldName(4), GetFieldValue(4), "String");
					AppendField(xml, GetFieldName(2), FormatExpirationDate(2), "ExpirationDate");
					AppendField(xml, GetFieldName(6), GetFieldValue(6), "String");
					AppendField(xml, GetFieldName(5), GetFieldValue(5), "String");
					AppendField(xml, GetFieldName(8), GetFieldValue(8), "S32");
					AppendField(xml, "IssueNum", Ns(), "String");
				}
				else
				{
					AppendField(xml, GetFieldName(9), GetFieldValue(9), "String");
					AppendField(xml, GetFieldName(10), GetFieldValue(10), "String");
				}

				if (base.x(Na()) > 0 && base.x(NF()) > 0)
				{
					TextBuffer startDate = new TextBuffer();
					startDate.w(Na());
					startDate.E("/");
					startDate.E(NF());
					AppendField(xml, "StartDate", startDate.N(), "StartDate");
				}

				xml.E("          </CreditCard>\n");
				xml.E("        </PaymentMech>\n");

				if (!IsBillToEmpty() || !IsAddressEmpty())
				{
					xml.E("        <BillTo>\n");
					xml.E("          <Location>\n");
					AppendField(xml, GetFieldName(22), GetFieldValue(22), "String");
					AppendField(xml, GetFieldName(13), GetFieldValue(13), "String");
					AppendField(xml, GetFieldName(24), GetFieldValue(24), "String");
					AppendField(xml, GetFieldName(23), GetFieldValue(23), "String");

					if (!IsAddressEmpty())
					{
						xml.E("            <Address>\n");
						AppendField(xml, GetFieldName(16), GetFieldValue(16), "String");
						AppendField(xml, GetFieldName(17), GetFieldValue(17), "String");
						AppendField(xml, GetFieldName(20), GetFieldValue(20), "String");
						AppendField(xml, GetFieldName(18), GetFieldValue(18), "String");
						AppendField(xml, GetFieldName(19), GetFieldValue(19), "String");
						AppendField(xml, GetFieldName(14), GetFieldValue(14), "String");
						AppendField(xml, GetFieldName(15), GetFieldValue(15), "String");
						AppendField(xml, GetFieldName(7), GetFieldValue(7), "String");
						AppendField(xml, GetFieldName(21), GetFieldValue(21), "String");
						xml.E("            </Address>\n");
					}

					xml.E("          </Location>\n");
					xml.E("        </BillTo>\n");
				}

				if (!IsShipToEmpty() || !IsShipToAddressEmpty())
				{
					xml.E("        <ShipTo>\n");
					xml.E("          <Location>\n");
					AppendField(xml, GetFieldName(33), GetFieldValue(33), "String");
					AppendField(xml, GetFieldName(34), GetFieldValue(34), "String");

					if (!IsShipToAddressEmpty())
					{
						xml.E("            <Address>\n");
						AppendField(xml, GetFieldName(27), GetFieldValue(27), "String");
						AppendField(xml, GetFieldName(28), GetFieldValue(28), "String");
						AppendField(xml, GetFieldName(31), GetFieldValue(31), "String");
						AppendField(xml, GetFieldName(29), GetFieldValue(29), "String");
						AppendField(xml, GetFieldName(30), GetFieldValue(30), "String");
						AppendField(xml, GetFieldName(25), GetFieldValue(25), "String");
						AppendField(xml, GetFieldName(26), GetFieldValue(26), "String");
						AppendField(xml, GetFieldName(32), GetFieldValue(32), "String");
						xml.E("            </Address>\n");
					}

					xml.E("          </Location>\n");
					xml.E("        </ShipTo>\n");
				}

				xml.E("      </Consumer>\n");
			}

			if (base.x(K()) > 0)
			{
				xml.E("      <OrderItemList>\n");
				lineItems.LoadLevel3Xml(K());

				for (int i = 0; i < lineItems.GetLineItemCount(); i++)
				{
					xml.E("        <OrderItem>\n");
					AppendField(xml, GetLevel3FieldName(1), GetLevel3FieldValue(i, 1), "String");
					AppendField(xml, GetLevel3FieldName(3), GetLevel3FieldValue(i, 3), "String");
					AppendField(xml, GetLevel3FieldName(7), GetLevel3FieldValue(i, 7), "Money");
					AppendField(xml, GetLevel3FieldName(8), GetLevel3FieldValue(i, 8), "Numeric");
					AppendField(xml, GetLevel3FieldName(2), GetLevel3FieldValue(i, 2), "String");
					AppendField(xml, GetLevel3FieldName(6), GetLevel3FieldValue(i, 6), "String");
					AppendField(xml, GetLevel3FieldName(0), GetLevel3FieldValue(i, 0), "S32");
					AppendField(xml, GetLevel3FieldName(10),
						lineItems.IsTaxable(i) ? "Y" : "N", "String");
					AppendField(xml, GetLevel3FieldName(11), GetLevel3FieldValue(i, 11), "Money");
					AppendField(xml, GetLevel3FieldName(12), GetLevel3FieldValue(i, 12), "Numeric");
					AppendField(xml, GetLevel3FieldName(13), GetLevel3FieldValue(i, 13), "String");
					AppendField(xml, GetLevel3FieldName(9), GetLevel3FieldValue(i, 9), "Money");
					AppendField(xml, GetLevel3FieldName(5), GetLevel3FieldValue(i, 5), "Money");
					AppendField(xml, GetLevel3FieldName(4), GetLevel3FieldValue(i, 4), "String");
					xml.E("        </OrderItem>\n");
				}

				xml.E("      </OrderItemList>\n");
			}

			xml.E("      <Transaction>\n");
			AppendField(xml, GetFieldName(40), GetFieldValue(40), "String");
			AppendField(xml, GetFieldName(35), GetFieldValue(35), "String");
			AppendField(xml, GetFieldName(39), GetFieldValue(39), "String");
			if (ab() == 6)
			{
				AppendField(xml, GetFieldName(41), GetFieldValue(41), "String");
			}

			if (cardPresent)
			{
				if (base.x(NM()) > 0)
				{
					AppendField(xml, "CardholderPresentCode", NM(), "S32");
				}
				else
				{
					if (((CardCore)CardData).J())
					{
						AppendField(xml, "CardholderPresentCode", "14", "S32");
					}
					else
					{
						AppendField(xml, "CardholderPresentCode", "1", "S32");
					}
				}
			}
			else
			{
				AppendField(xml, "CardholderPresentCode", NM(),
					"S32");
			}

			if (base.x(Q()) > 0)
			{
				xml.E("        <CurrentTotals>\n");
				xml.E("          <Totals>\n");
				AppendField(xml, GetFieldName(36), GetFieldValue(36), "Money");

				if (base.x(F()) > 0)
				{
					Level3Data.ReadXml(F());
					AppendField(xml, GetLevel2FieldName(5), GetLevel2FieldValue(5), "Money");
					AppendField(xml, GetLevel2FieldName(6), GetLevel2FieldValue(6), "Money");
					AppendField(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1), "Money");
				}

				xml.E("          </Totals>\n");
				xml.E("        </CurrentTotals>\n");
			}

			if (base.x(F()) > 0)
			{
				AppendField(xml, GetLevel2FieldName(0), GetLevel2FieldValue(0), "String");
				AppendField(xml, GetLevel2FieldName(2), ConvertBoolFlag(GetLevel2FieldValue(2)), "S32");
			}

			xml.E("      </Transaction>\n");
			xml.E("    </OrderFormDoc>\n");
			xml.E("  </EngineDoc>\n");
			xml.E("</EngineDocList>\n");

			xU(xml.M());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			if (response.Track2.K("1") && response.Pin.K("Approved."))
			{
				response.SetTrack2("");
				response.SetPin("");
			}

			return result;
		}

		private int AppendField(TextBuffer target, string name, string value, string dataType)
		{
			int result = 0;
			if (base.x(value) == 0)
				return 0;

			TextBuffer element = new TextBuffer();
			element.w("<");
			element.E(name);
			element.E(" DataType=\"");
			element.E(dataType);
			if (b(dataType, "Money") == 0)
			{
				element.E("\" Currency=\"");
				element.E(base.x(GetCurrencyCode()) == 0 ? "840" : GetCurrencyCode());
			}

			element.E("\">");
			element.E(SecurityElement.Escape(value));
			element.E("</");
			element.E(name);
			element.E(">\n");
			target.E(element.N());
			return result;
		}

		private bool IsAddressEmpty()
		{
			return base.x(GetFieldValue(16)) == 0 && base.x(GetFieldValue(17)) == 0 &&
				base.x(GetFieldValue(20)) == 0 && base.x(GetFieldValue(18)) == 0 &&
				base.x(GetFieldValue(19)) == 0 && base.x(GetFieldValue(14)) == 0 &&
				base.x(GetFieldValue(15)) == 0 && base.x(GetFieldValue(7)) == 0 &&
				base.x(GetFieldValue(21)) == 0;
		}

		private bool IsBillToEmpty()
		{
			return base.x(GetFieldValue(22)) == 0 && base.x(GetFieldValue(13)) == 0 &&
				base.x(GetFieldValue(24)) == 0 && base.x(GetFieldValue(23)) == 0;
		}

		private bool IsShipToAddressEmpty()
		{
			return base.x(GetFieldValue(27)) == 0 && base.x(GetFieldValue(28)) == 0 &&
				base.x(GetFieldValue(31)) == 0 && base.x(GetFieldValue(29)) == 0 &&
				base.x(GetFieldValue(30)) == 0 && base.x(GetFieldValue(25)) == 0 &&
				base.x(GetFieldValue(26)) == 0 && base.x(GetFieldValue(32)) == 0;
		}

		private bool IsShipToEmpty()
		{
			return base.x(GetFieldValue(33)) == 0 && base.x(GetFieldValue(34)) == 0;
		}

		private int ExecuteWithCallback()
		{
			int result = 0;
			AddRequestFields(false);
			if (base.x(base.FindResponseValue("Callback")) == 0)
				u("Callback", GetMerchantId());

			try
			{
				ExecuteOrSend();
			}
			catch (CodedException e)
			{
				AddPathSegment(response.GetData());
				throw e;
			}

			AddPathSegment(response.GetData());
			return result;
		}

		private int BuildSoapRequest()
		{
			int result = 0;
			TextBuffer buffer = new TextBuffer();
			if (ab() == 0 || ab() == 1 || ab() == 4)
			{
				if (base.x(Ns()) > 0)
					u("card_issueNumber", Ns());

				if (base.x(Na()) > 0)
					u("card_startMonth", Na());

				if (base.x(NF()) > 0)
					u("card_startYear", NF());

				if (base.x(Nt()) > 0)
				{
					CardData.J();
					u("recurringSubscriptionInfo_subscriptionID", Nt());
				}
			}
			else
			{
				CardData.J();
				if (ab() == 5)
				{
					BillingAddressData.ClearFields();
					Config.Reset();
				}
			}

			AddTransactionFields();
			if (cardPresent)
			{
				u("pos_cardPresent", "Y");
				u("pos_entryMode", !((CardCore)CardData).J() ? "swiped" : "keyed");
				if (base.x(aC()) > 0)
					u("pos_terminalCapability", aC());
				else
					u("pos_terminalCapability",
						CardData.W() == 4 ? "3" : "2");
			}

			buffer.s();
			if (b(ServiceNames.N(ab()), "NULL") != 0)
			{
				if (ab() == 5 && isReversal)
					buffer.w("ccAuthReversalService");
				else
					buffer.w(ServiceNames.N(ab()));
				buffer.E("_run");
				u(buffer.N(), BuildLevel2Flag(true));

				if (ab() == 0)
				{
					u("ccCaptureService_run", BuildLevel2Flag(true));
				}
				else if (ab() == 6)
				{
					u("ccAuthService_run", BuildLevel2Flag(true));
					u("ccAuthService_authType", "verbal");
					u("ccCaptureService_authType", "verbal");
				}
			}

			if (base.x(Nb()) > 0)
			{
				if (ab() == 2)
					u("ccCaptureService_authRequestToken", Nb());
				else if (ab() == 4)
					u("ccCreditService_captureRequestToken", Nb());
				else if (ab() == 5)
				{
					if (isReversal)
						u("ccAuthReversalService_authRequestToken", Nb());
					else
						u("voidService_voidRequestToken", Nb());
				}
			}

			if (ab() == 0 || ab() == 1 || ab() == 2 || ab() == 4)
			{
				if (base.x(F()) > 0 && (ab() == 2 || ab() == 4))
				{
					AddLevel2Fields(false);
					if (base.x(F()) > 0)
					{
						switch (Level3Data.GetTaxExempt())
						{
							case 0:
								{
									break;
								}

							case 1:
								{
									u("invoiceHeader_taxable", "false");
									break;
								}

							case 2:
								{
									u("invoiceHeader_taxable", "true");
									break;
								}
						}
					}
				}

				if (itemsBuffer.F() > 0)
				{
					if (ab() == 2 || ab() == 4)
					{
						u(ab() == 4 ?
							"ccCreditService_purchasingLevel" :
							"ccCaptureService_purchasingLevel", "3");
					}

					buffer.s();
					lineItems.LoadLevel3Xml(itemsBuffer.N());

					for (int item = 0; item < lineItems.GetLineItemCount(); item++)
					{
						for (int field = 0; field < base.History.o(); field++)
						{
							if (base.x(GetLevel3FieldValue(item, field)) > 0)
							{
								buffer.w("item_");
								buffer.p(item);
								buffer.E("_");
								buffer.E(GetLevel3FieldName(field));
								u(buffer.N(), GetLevel3FieldValue(item, field));
							}
						}
					}

					for (int i = 0; i < lineItems.GetSpecialFieldCount(); i++)
					{
						u(lineItems.GetSpecialFieldName(i), lineItems.GetSpecialFieldValue(i));
					}
				}
			}

			TextBuffer envelope = new TextBuffer();
			envelope.E("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			envelope.E("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
			envelope.E("  <soap:Header>\n");
			envelope.E("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n");
			envelope.E("");

			base.Encoder.s(envelope, "wsse:Username", GetSecretKey());
			envelope.E("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">");
			envelope.E(GetTerminalCode());
			envelope.E("</wsse:Password>\n");
			envelope.E("      </wsse:UsernameToken>\n");
			envelope.E("    </wsse:Security>\n");
			envelope.E("  </soap:Header>\n");
			envelope.E("  <soap:Body Id=\"MsgBody\">\n");
			envelope.E("    <nvpRequest xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");

			for (int i = 0; i < base.M(); i++)
			{
				FormDataPart part = b(i);
				envelope.E(part.GetDispositionName());
				envelope.E("=");
				if (Ne())
					envelope.tw(part.GetContentId());
				else
					envelope.E(part.GetContentId());

				if (i < base.M() - 1)
				{
					envelope.E("\n");
				}
			}

			envelope.E("</nvpRequest>");
			envelope.E("</soap:Body></soap:Envelope>");
			xU(envelope.M());
			try
			{
				ExecuteRequest();
			}
			catch (CodedException e)
			{
				AddPathSegment(response.GetData());
				throw e;
			}

			MarkupParser parser = new MarkupParser(null, new object());
			buffer.s();
			if (response.Data.tv("soap:Envelope"))
			{
				try
				{
					parser.SetBuildTree(true);
					parser.WriteString(response.GetData());
					parser.ValidatePath("/Envelope/Body/nvpReply");
					if (Ne())
						buffer.tw(parser.GetCurrentValue());
					else
						buffer.w(parser.GetCurrentValue());
				}
				catch (CodedException)
				{
					throw new CodedException(513,
						"Unable to parse response: Invalid XML");
				}
			}
			else
			{
				if (Ne())
					buffer.tw(response.GetData());
				else
					buffer.w(response.GetData());
			}

			AddNameValue(buffer.N());
			SetResponseMessage(response.RoutingNumber.W());
			return result;
		}

		private int AddTransactionFields()
		{
			int result = 0;
			for (int field = 0; field < base.Pending.o(); field++)
			{
				if (field == 2 || field == 3)
				{
					TextBuffer expiration = new TextBuffer();
					expiration.w(FormatExpirationDate(field));

					if (expiration.F() > 0)
					{
						u(GetFieldName(field), expiration.N());
					}
				}
				else if (field == 47)
				{
					if (base.x(GetFieldValue(field)) > 0 || cardPresent)
					{
						if (ab() == 0 || ab() == 1 || ab() == 4)
						{
							TextBuffer indicator = new TextBuffer();
							indicator.w(ServiceNames.N(ab()));
							indicator.E("_commerceIndicator");
							u(indicator.N(), cardPresent ?
								"retail" : GetFieldName(47));
						}
					}
				}
				else if (field != 8 || base.x(Nt()) <= 0)
				{
					if (base.x(GetFieldValue(field)) > 0 && b(GetFieldName(field), "NULL") != 0)
					{
						if (field == 41)
						{
							if (ab() == 6)
							{
								u("ccAuthService_verbalAuthCode"
									, GetFieldValue(field));
								u("ccCaptureService_verbalAuthCode"
										, GetFieldValue(field));
							}
						}
						else if (field == 42)
						{
							if (ab() == 2)
							{
								u("ccCaptureService_authRequestID",
									GetFieldValue(field));
							}
							else if (ab() == 5)
							{
								if (isReversal)
								{
									u("ccAuthReversalService_authRequestID",
										GetFieldValue(field));
								}
								else
								{
									u("voidService_voidRequestID",
											GetFieldValue(field));
								}
							}
							else if (ab() == 4 || ab() == 3)
							{
								u("ccCreditService_captureRequestID",
										GetFieldValue(field));
							}
						}
						else if (field == 45 || field == 46 || field == 43)
						{
							if (ab() == 0 || ab() == 1)
							{
								u(GetFieldName(field), GetFieldValue(field));
							}
						}
						else
						{
							u(GetFieldName(field), GetFieldValue(field));
						}
					}
				}
			}

			for (int i = 0; i < ResponseKeys.o(); i++)
			{
				if (base.x(GetResponseValue(i)) > 0)
				{
					u(GetResponseKey(i), GetResponseValue(i));
				}
			}

			return result;
		}

		private int SetResponseMessage(int code)
		{
			TextBuffer message = new TextBuffer();
			message.p(code);
			if (code != 0)
			{
				message.E(": ");
				switch (code)
				{
					case 100:
						{
							message.E("Successful transaction.");
							break;
						}

					case 101:
						{
							message.E("The request is missing one or more required fields.");
							break;
						}

					case 102:
						{
							message.E("One or more fields in the request contains invalid data.");
							break;
						}

					case 150:
						{
							message.E("Error - General system failure.");
							break;
						}

					case 151:
						{
							message.E("Error - The request was received but there was a server timeout. This error does not include timeouts between the client and the server.");
							break;
						}

					case 152:
						{
							message.E("Error - The request was received, but a service did not finish running in time.");
							break;
						}

					case 200:
						{
							message.E("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the Address Verification Service (AVS) check.");
							break;
						}

					case 201:
						{
							message.E("The issuing bank has questions about the request. You do not receive an authorization code programmatically, but you might receive one verbally by calling the processor.");
							break;
						}

					case 202:
						{
							message.E("Expired card. You might also receive this if the expiration date you provided does not match the date the issuing bank has on file.");
							break;
						}

					case 203:
						{
							message.E("General decline of the card. No other information provided by the issuing bank.");
							break;
						}

					case 204:
						{
							message.E("Insufficient funds in the account.");
							break;
						}

					case 205:
						{
							message.E("Stolen or lost card.");
							break;
						}

					case 207:
						{
							message.E("Issuing bank unavailable.");
							break;
						}

					case 208:
						{
							message.E("Inactive card or card not authorized for card-not-present transactions.");
							break;
						}

					case 209:
						{
							message.E("American Express Card Identification Digits (CID) did not match.");
							break;
						}

					case 210:
						{
							message.E("The card has reached the credit limit.");
							break;
						}

					case 211:
						{
							message.E("Invalid card verification number.");
							break;
						}

					case 221:
						{
							message.E("The customer matched an entry on the processor's negative file.");
							break;
						}

					case 230:
						{
							message.E("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the card verification (CV) check.");
							break;
						}

					case 231:
						{
							message.E("Invalid account number.");
							break;
						}

					case 232:
						{
							message.E("The card type is not accepted by the payment processor.");
							break;
						}

					case 233:
						{
							message.E("General decline by the processor.");
							break;
						}

					case 234:
						{
							message.E("There is a problem with your CyberSource merchant configuration.");
							break;
						}

					case 235:
						{
							message.E("The requested amount exceeds the originally authorized amount. Occurs, for example, if you try to capture an amount larger than the original authorization amount.");
							break;
						}

					case 236:
						{
							message.E("Processor failure.");
							break;
						}

					case 237:
						{
							message.E("The authorization has already been reversed.");
							break;
						}

					case 238:
						{
							message.E("The authorization has already been captured.");
							break;
						}

					case 239:
						{
							message.E("The requested transaction amount must match the previous transaction amount.");
							break;
						}

					case 240:
						{
							message.E("The card type sent is invalid or does not correlate with the credit card number.");
							break;
						}

					case 241:
						{
							message.E("The request ID is invalid.");
							break;
						}

					case 242:
						{
							message.E("You requested a capture, but there is no corresponding, unused authorization record. Occurs if there was not a previously successful authorization request or if the previously successful authorization has already been used by another capture request.");
							break;
						}

					case 243:
						{
							message.E("The transaction has already been settled or reversed.");
							break;
						}

					case 246:
						{
							message.E("The capture or credit is not voidable because the capture or credit information has already been submitted to your processor. Or, you requested a void for a type of transaction that cannot be voided.");
							break;
						}

					case 247:
						{
							message.E("You requested a credit for a capture that was previously voided.");
							break;
						}

					case 250:
						{
							message.E("Error - The request was received, but there was a timeout at the payment processor.");
							break;
						}

					default:
						{
							message.E("Unknown Reason Code.");
							break;
						}
				}
			}

			response.SetRoutingNumber(message.N());
			return 0;
		}

		protected internal int BuildXmlRequest2()
		{
			int result = 0;
			if (base.x(GetFieldValue(40)) < 6 || base.x(GetFieldValue(40)) > 30)
				throw new CodedException(593, "InvoiceNumber must be between 6 and 30 digits.");

			TextBuffer xml = new TextBuffer();
			xml.E("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
			xml.E("<Request>");
			xml.E("<Authentication>");
			base.Encoder.s(xml, GetFieldName(0), GetFieldValue(0));
			base.Encoder.s(xml, GetFieldName(1), GetFieldValue(1));
			xml.E("</Authentication>");
			xml.E("<Transaction>");

			if (ab() == 2 || ab() == 5 || ab() == 3)
			{
				xml.E("<HistoricTxn>");
				base.Encoder.s(xml, GetFieldName(42), GetFieldValue(42));
				base.Encoder.s(xml, GetFieldName(41), GetFieldValue(41));
				base.Encoder.s(xml, GetFieldName(35), GetFieldValue(35));
				xml.E("</HistoricTxn>");
			}
			else
			{
				xml.E("<CardTxn>");
				xml.E("<Card>");
				base.Encoder.s(xml, GetFieldName(4), GetFieldValue(4));
				base.Encoder.s(xml, GetFieldName(2), FormatExpirationDate(2));
				xml.E("<Cv2Avs>");
				base.Encoder.s(xml, GetFieldName(16), GetFieldValue(16));
				base.Encoder.s(xml, GetFieldName(17), GetFieldValue(17));
				base.Encoder.s(xml, GetFieldName(18), GetFieldValue(18));
				base.Encoder.s(xml, GetFieldName(19), GetFieldValue(19));
				base.Encoder.s(xml, GetFieldName(21), GetFieldValue(21));
				base.Encoder.s(xml, GetFieldName(20), GetFieldValue(20));
				base.Encoder.s(xml, GetFieldName(5), GetFieldValue(5));
				if (base.x(MN()) > 0)
				{
					base.Encoder.s(xml, "ExtendedPolicy", MN());
				}

				xml.E("</Cv2Avs>");
				xml.E("</Card>");
				base.Encoder.s(xml, GetFieldName(41), GetFieldValue(41));

				if (ab() == 1 && base.x(Mv()) > 0)
				{
					TextBuffer finalAttribute = new TextBuffer();
					finalAttribute.w("final=\"");
					finalAttribute.E(Mv());
					finalAttribute.E("\"");
					base.Encoder.s(xml, GetFieldName(35), GetFieldValue(35), false, finalAttribute.N());
				}
				else
				{
					base.Encoder.s(xml, GetFieldName(35), GetFieldValue(35));
				}

				TextBuffer secure = new TextBuffer();
				base.Encoder.s(secure, GetFieldName(45), GetFieldValue(45));
				base.Encoder.s(secure, "cardholder_registered", NZ());
				base.Encoder.s(secure, GetFieldName(47), GetFieldValue(47));
				base.Encoder.s(secure, GetFieldName(46), GetFieldValue(46));
				base.Encoder.s(xml, "Secure", secure.N());
				xml.E("</CardTxn>");
			}

			xml.E("<TxnDetails>");
			xml.E("<");
			xml.E(GetFieldName(36));
			if (base.x(GetCurrencyCode()) > 0)
			{
				xml.E(" currency=\"");
				xml.E(GetCurrencyCode());
				xml.E("\"");
			}

			xml.E(">");
			xml.E(GetFieldValue(36));
			xml.E("</");
			xml.E(GetFieldName(36));
			xml.E(">");
			if (ab() != 5 || base.x(GetFieldValue(42)) == 0)
			{
				base.Encoder.s(xml, GetFieldName(40), GetFieldValue(40));
			}

			TextBuffer details = new TextBuffer();
			base.Encoder.s(details, GetFieldName(14), GetFieldValue(14));
			base.Encoder.s(details, GetFieldName(15), GetFieldValue(15));
			base.Encoder.s(details, GetFieldName(23), GetFieldValue(23));
			base.Encoder.s(details, GetFieldName(25), GetFieldValue(25));
			base.Encoder.s(details, GetFieldName(26), GetFieldValue(26));
			base.Encoder.s(details, GetFieldName(27), GetFieldValue(27));
			base.Encoder.s(details, GetFieldName(31), GetFieldValue(31));
			base.Encoder.s(details, GetFieldName(32), GetFieldValue(32));
			base.Encoder.s(details, GetFieldName(34), GetFieldValue(34));

			if (details.F() > 0)
			{
				xml.E("<AdditionalDetails>");
				base.Encoder.s(xml, "AAV", details.N());
				xml.E("</AdditionalDetails>");
			}

			if (base.x(F()) > 0 || base.x(K()) > 0)
			{
				Level3Data.ReadXml(F());
				lineItems.LoadLevel3Xml(K());
				xml.E("<LineItemDetail>");
				base.Encoder.s(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1));
				base.Encoder.s(xml, "transactionVATstatus", "1");
				for (int i = 0; i < Level3Data.GetSpecialCount(); i++)
				{
					base.Encoder.s(xml, Level3Data.GetSpecialName(i), Level3Data.GetSpecialValue(i));
				}

				ValueList names = new ValueList();
				ValueList values = new ValueList();
				lineItems.FilterSpecialFields(-1, names, values);
				for (int i = 0; i < names.GetCount(); i++)
				{
					base.Encoder.s(xml, names.GetItemText(i), values.GetItemText(i));
				}

				if (lineItems.GetLineItemCount() > 0)
				{
					xml.E("<Items>");
					for (int item = 0; item < lineItems.GetLineItemCount(); item++)
					{
						xml.E("<Item>");
						for (int field = 0; field < base.History.o(); field++)
						{
							base.Encoder.s(xml, GetLevel3FieldName(field), GetLevel3FieldValue(item, field));
						}

						xml.E("</Item>");
					}

					xml.E("</Items>");
				}

				xml.E("</LineItemDetail>");
			}

			xml.E("</TxnDetails>");
			xml.E("</Transaction>");
			xml.E("</Request>");

			xU(xml.M());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}

		protected internal int SendOgoneRequest()
		{
			int result = 0;
			TextBuffer buffer = new TextBuffer();

			TextBuffer originalService = new TextBuffer();
			originalService.w(ServiceNames.N(ab()));
			if (NU())
			{
				if (ab() == 1)
				{
					ServiceNames.h(1, "REN");
				}
				else if (ab() == 2)
				{
					ServiceNames.h(2, "SAL");
				}
				else if (ab() == 5)
				{
					ServiceNames.h(5, "DEL");
				}
				else if (ab() == 3)
				{
					ServiceNames.h(3, "RFD");
				}
				else
					throw new CodedException(593, "Method does not support BarclayKeepTransactionOpen=True");
			}

			AddRequestFields(false);
			u("USERID", NH());

			if (itemsBuffer.F() > 0)
			{
				lineItems.LoadLevel3Xml(itemsBuffer.N());

				for (int item = 0; item < lineItems.GetLineItemCount(); item++)
				{
					for (int field = 0; field < base.History.o(); field++)
					{
						if (base.x(GetLevel3FieldValue(item, field)) > 0)
						{
							buffer.w(GetLevel3FieldName(field));
							buffer.p(item + 1);
							u(buffer.N(), GetLevel3FieldValue(item, field));
						}
					}
				}

				for (int i = 0; i < lineItems.GetSpecialFieldCount(); i++)
				{
					u(lineItems.GetSpecialFieldName(i), lineItems.GetSpecialFieldValue(i));
				}
			}

			if (base.x(GetHashSecret()) > 0)
			{
				ValueList pairs = new ValueList();
				HashBuilder hash = new HashBuilder();
				SortNameValues(pairs);
				for (int i = 0; i < pairs.GetCount(); i++)
				{
					hash.E(pairs.GetItemText(i));
					hash.E(GetHashSecret());
				}

				hash.b();
				hash.T();
				hash.Y();
				u("SHASIGN", hash.N());
			}

			buffer.s();
			buffer.w(GetMerchantId());

			if (buffer.N("/") || buffer.N("prod") || buffer.N("test") ||
				buffer.N("orderdirect.asp") || buffer.N("maintenancedirect.asp"))
			{
				if (!NU() && (ab() == 0 || ab() == 1 || ab() == 4))
				{
					buffer.E("orderdirect.asp");
				}
				else
				{
					buffer.E("maintenancedirect.asp");
				}
			}

			ServiceNames.h(ab(), originalService.N());
			base.SetMerchantId(buffer.N());
			ExecuteOrSend();

			MarkupParser parser = new MarkupParser(null, new object());
			try
			{
				parser.SetBuildTree(true);
				parser.WriteString(response.GetData());
				parser.ValidatePath("/ogone/ncresponse");
			}
			catch (CodedException)
			{
				throw new CodedException(513,
					"Unable to parse response: Invalid XML");
			}

			buffer.s();
			for (int i = 0; i < parser.GetAttributeCount(); i++)
			{
				buffer.E(parser.GetAttributeName(i));
				buffer.r('=');
				buffer.E(parser.GetAttributeValue(i));
				buffer.r('\n');
			}

			AddNameValue(buffer.N());
			return result;
		}
	}
}
