/*
 * Builds and sends card-payment requests in four wire formats: an XML order-form document, a SOAP
 * envelope carrying name=value pairs, a second XML request with card and historic-transaction
 * branches, and a form post signed with an SHA-1 hash. Each builder reads indexed request fields
 * through GetFieldName and GetFieldValue, and picks which fields to emit from the transaction
 * type. It then hands the body to SetRequestBody, runs the request and stores the reply in the
 * shared response state through AddPathSegment or AddNameValue. AppendField and the four
 * Is...Empty predicates serve the order-form builder, while AddTransactionFields and
 * SetResponseMessage serve the SOAP builder. Level-2 and level-3 aggregates are parsed into the
 * shared level2Data and lineItems objects right before each builder uses them.
 */
using System;
using System.Security;
using System.Text;

namespace PaymentGateway
{
	internal partial class CreditCardGateway:GatewayFieldConfigurator
	{
		/// <summary>
		/// Writes the document top-down in a fixed element order: a User block, a Payment pipeline
		/// instruction, an OrderFormDoc, optional line items and the Transaction block. It sends
		/// the body synchronously and stores the raw reply with AddPathSegment. The result stays 0
		/// on every path that returns, so failures surface only as exceptions thrown by the calls
		/// it makes.
		/// </summary>
		protected internal int BuildOrderFormXml()
		{
			int result = 0;
			TextBuffer xml = new TextBuffer();
			xml.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?> \n");
			xml.Append("<EngineDocList>\n");
			xml.Append("  <DocVersion DataType=\"String\">1.0</DocVersion>\n");
			xml.Append("  <EngineDoc>\n");
			xml.Append("    <ContentType DataType=\"String\">OrderFormDoc</ContentType>\n");
			xml.Append("    <User>");

			// AppendField writes nothing for an empty value, so any of these four User entries can
			// be absent without breaking the element structure.
			AppendField(xml, "Alias", GetMerchantAlias(), "String");
			AppendField(xml, "ClientId", GetTerminalId(), "S32");
			AppendField(xml, GetFieldName(0), GetFieldValue(0), "String");
			AppendField(xml, GetFieldName(1), GetFieldValue(1), "String");
			xml.Append("    </User>\n");

			xml.Append("    <Instructions>\n");
			xml.Append("      <Pipeline DataType=\"String\">Payment</Pipeline>\n");
			xml.Append("    </Instructions>\n");

			xml.Append("    <OrderFormDoc>\n");
			TextBuffer mode = new TextBuffer();
			// Field 44 supplies the default mode, and a non-empty "Mode" extra field overrides it.
			// For example, field 44 holding "A" and extra Mode holding "B" emit "B" under field
			// 44's element name.
			mode.Set(GetFieldValue(44));
			if (base.LengthOf(base.FindExtraFieldValue("Mode")) > 0)
				mode.Set(base.FindExtraFieldValue("Mode"));

			AppendField(xml, GetFieldName(44), mode.GetText(), "String");
			// Types 2, 5 and 3 send only the reference in field 42 and skip the whole Consumer
			// block, so no card, billing or shipping data goes out for them.
			if (GetTransactionType() == 2 || GetTransactionType() == 5 || GetTransactionType() == 3)
			{
				AppendField(xml, GetFieldName(42), GetFieldValue(42), "String");
			}
			else
			{
				// Only the non-reference types reach this branch; field 38 is sent first, and then
				// the Consumer block wraps the payment and address data.
				AppendField(xml, GetFieldName(38), GetFieldValue(38), "String");

				xml.Append("      <Consumer>\n");
				// Field 22 is written here inside Consumer and, when the BillTo block is emitted,
				// a second time inside its Location.
				AppendField(xml, GetFieldName(22), GetFieldValue(22), "String");
				xml.Append("        <PaymentMech>\n");
				xml.Append("          <Type DataType=\"String\">CreditCard</Type>\n");
				xml.Append("          <CreditCard>\n");

				// Keyed card data sends the number, the formatted expiry, fields 6, 5 and 8, and
				// the issue number. Non-keyed data sends only fields 9 and 10.
				if (CardData.IsKeyed())
				{
					AppendField(xml, GetFieldName(4), GetFieldValue(4), "String");
					AppendField(xml, GetFieldName(2), FormatExpirationDate(2), "ExpirationDate");
					AppendField(xml, GetFieldName(6), GetFieldValue(6), "String");
					AppendField(xml, GetFieldName(5), GetFieldValue(5), "String");
					AppendField(xml, GetFieldName(8), GetFieldValue(8), "S32");
					AppendField(xml, "IssueNum", GetCardIssueNumber(), "String");
				}
				else
				{
					AppendField(xml, GetFieldName(9), GetFieldValue(9), "String");
					AppendField(xml, GetFieldName(10), GetFieldValue(10), "String");
				}

				// A start date goes out only when both month and year are non-empty; they are
				// joined with a slash, so month "4" and year "9" give "4/9".
				if (base.LengthOf(GetCardStartMonth()) > 0 && base.LengthOf(GetCardStartYear()) > 0)
				{
					TextBuffer startDate = new TextBuffer();
					startDate.Set(GetCardStartMonth());
					startDate.Append("/");
					startDate.Append(GetCardStartYear());
					AppendField(xml, "StartDate", startDate.GetText(), "StartDate");
				}

				xml.Append("          </CreditCard>\n");
				xml.Append("        </PaymentMech>\n");

				// BillTo is emitted when either the contact fields or the address fields hold any
				// value. Its Address child is added only when an address field is set, so
				// contact-only data yields a Location without an Address.
				if (!IsBillToEmpty() || !IsAddressEmpty())
				{
					xml.Append("        <BillTo>\n");
					xml.Append("          <Location>\n");
					AppendField(xml, GetFieldName(22), GetFieldValue(22), "String");
					AppendField(xml, GetFieldName(13), GetFieldValue(13), "String");
					AppendField(xml, GetFieldName(24), GetFieldValue(24), "String");
					AppendField(xml, GetFieldName(23), GetFieldValue(23), "String");

					// This second check reuses IsAddressEmpty, so the nine address fields written
					// below match exactly the nine that predicate tests.
					if (!IsAddressEmpty())
					{
						xml.Append("            <Address>\n");
						AppendField(xml, GetFieldName(16), GetFieldValue(16), "String");
						AppendField(xml, GetFieldName(17), GetFieldValue(17), "String");
						AppendField(xml, GetFieldName(20), GetFieldValue(20), "String");
						AppendField(xml, GetFieldName(18), GetFieldValue(18), "String");
						AppendField(xml, GetFieldName(19), GetFieldValue(19), "String");
						AppendField(xml, GetFieldName(14), GetFieldValue(14), "String");
						AppendField(xml, GetFieldName(15), GetFieldValue(15), "String");
						AppendField(xml, GetFieldName(7), GetFieldValue(7), "String");
						AppendField(xml, GetFieldName(21), GetFieldValue(21), "String");
						xml.Append("            </Address>\n");
					}

					xml.Append("          </Location>\n");
					xml.Append("        </BillTo>\n");
				}

				// ShipTo follows the same two-level rule as BillTo: fields 33 and 34 alone produce
				// a Location, and any of the eight ship-to address fields adds the Address child.
				if (!IsShipToEmpty() || !IsShipToAddressEmpty())
				{
					xml.Append("        <ShipTo>\n");
					xml.Append("          <Location>\n");
					AppendField(xml, GetFieldName(33), GetFieldValue(33), "String");
					AppendField(xml, GetFieldName(34), GetFieldValue(34), "String");

					if (!IsShipToAddressEmpty())
					{
						xml.Append("            <Address>\n");
						AppendField(xml, GetFieldName(27), GetFieldValue(27), "String");
						AppendField(xml, GetFieldName(28), GetFieldValue(28), "String");
						AppendField(xml, GetFieldName(31), GetFieldValue(31), "String");
						AppendField(xml, GetFieldName(29), GetFieldValue(29), "String");
						AppendField(xml, GetFieldName(30), GetFieldValue(30), "String");
						AppendField(xml, GetFieldName(25), GetFieldValue(25), "String");
						AppendField(xml, GetFieldName(26), GetFieldValue(26), "String");
						AppendField(xml, GetFieldName(32), GetFieldValue(32), "String");
						xml.Append("            </Address>\n");
					}

					xml.Append("          </Location>\n");
					xml.Append("        </ShipTo>\n");
				}

				xml.Append("      </Consumer>\n");
			}

			// lineItems is reloaded from the level-3 aggregate on every call, so items from an
			// earlier request cannot leak in. Each OrderItem writes the same fixed field order,
			// and AppendField drops empty values per item.
			if (base.LengthOf(GetLevel3Aggregate()) > 0)
			{
				xml.Append("      <OrderItemList>\n");
				lineItems.LoadLevel3Xml(GetLevel3Aggregate());

				for (int i = 0; i < lineItems.GetLineItemCount(); i++)
				{
					xml.Append("        <OrderItem>\n");
					AppendField(xml, GetLevel3FieldName(1), GetLevel3FieldValue(i, 1), "String");
					AppendField(xml, GetLevel3FieldName(3), GetLevel3FieldValue(i, 3), "String");
					AppendField(xml, GetLevel3FieldName(7), GetLevel3FieldValue(i, 7), "Money");
					AppendField(xml, GetLevel3FieldName(8), GetLevel3FieldValue(i, 8), "Numeric");
					AppendField(xml, GetLevel3FieldName(2), GetLevel3FieldValue(i, 2), "String");
					AppendField(xml, GetLevel3FieldName(6), GetLevel3FieldValue(i, 6), "String");
					AppendField(xml, GetLevel3FieldName(0), GetLevel3FieldValue(i, 0), "S32");
					// Field 10 is not copied from the item data; IsTaxable is mapped to "Y" or
					// "N", so this element is written for every item.
					AppendField(xml, GetLevel3FieldName(10),
						lineItems.IsTaxable(i) ? "Y" : "N", "String");
					AppendField(xml, GetLevel3FieldName(11), GetLevel3FieldValue(i, 11), "Money");
					AppendField(xml, GetLevel3FieldName(12), GetLevel3FieldValue(i, 12), "Numeric");
					AppendField(xml, GetLevel3FieldName(13), GetLevel3FieldValue(i, 13), "String");
					AppendField(xml, GetLevel3FieldName(9), GetLevel3FieldValue(i, 9), "Money");
					AppendField(xml, GetLevel3FieldName(5), GetLevel3FieldValue(i, 5), "Money");
					AppendField(xml, GetLevel3FieldName(4), GetLevel3FieldValue(i, 4), "String");
					xml.Append("        </OrderItem>\n");
				}

				xml.Append("      </OrderItemList>\n");
			}

			xml.Append("      <Transaction>\n");
			AppendField(xml, GetFieldName(40), GetFieldValue(40), "String");
			AppendField(xml, GetFieldName(35), GetFieldValue(35), "String");
			AppendField(xml, GetFieldName(39), GetFieldValue(39), "String");
			// Field 41 is added to the Transaction block only for type 6; the other types never
			// send it here.
			if (GetTransactionType() == 6)
			{
				AppendField(xml, GetFieldName(41), GetFieldValue(41), "String");
			}

			// In retail mode an explicit cardholder-present code wins. Without one, keyed data
			// sends "14" and non-keyed data sends "1", so retail requests always carry a code.
			// Outside retail the code passes through unchanged and is dropped when empty.
			if (isRetail)
			{
				if (base.LengthOf(GetCardholderPresentCode()) > 0)
				{
					AppendField(xml, "CardholderPresentCode", GetCardholderPresentCode(), "S32");
				}
				else
				{
					if (CardData.IsKeyed())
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
				AppendField(xml, "CardholderPresentCode", GetCardholderPresentCode(),
					"S32");
			}

			// CurrentTotals is written only when an amount is present, and level2Data is read from
			// the aggregate inside this block before its three Money fields are added.
			if (base.LengthOf(GetTransactionAmount()) > 0)
			{
				xml.Append("        <CurrentTotals>\n");
				xml.Append("          <Totals>\n");
				AppendField(xml, GetFieldName(36), GetFieldValue(36), "Money");

				if (base.LengthOf(GetLevel2Aggregate()) > 0)
				{
					level2Data.ReadXml(GetLevel2Aggregate());
					AppendField(xml, GetLevel2FieldName(5), GetLevel2FieldValue(5), "Money");
					AppendField(xml, GetLevel2FieldName(6), GetLevel2FieldValue(6), "Money");
					AppendField(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1), "Money");
				}

				xml.Append("          </Totals>\n");
				xml.Append("        </CurrentTotals>\n");
			}

			// This check is separate from the totals block, so the level-2 reference and flag
			// fields can appear even without an amount. Field 2 goes through ConvertBoolFlag
			// before it is sent as an S32.
			if (base.LengthOf(GetLevel2Aggregate()) > 0)
			{
				AppendField(xml, GetLevel2FieldName(0), GetLevel2FieldValue(0), "String");
				AppendField(xml, GetLevel2FieldName(2), ConvertBoolFlag(GetLevel2FieldValue(2)), "S32");
			}

			xml.Append("      </Transaction>\n");
			xml.Append("    </OrderFormDoc>\n");
			xml.Append("  </EngineDoc>\n");
			xml.Append("</EngineDocList>\n");

			SetRequestBody(xml.GetText());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			// An approval reply, with code "1" and text "Approved.", clears both values, so
			// callers see an empty error code and text on success. Any other pair is left as
			// received.
			if (response.ErrorCode.EqualsText("1") && response.ErrorText.EqualsText("Approved."))
			{
				response.SetErrorCode("");
				response.SetErrorText("");
			}

			return result;
		}

		/// <summary>
		/// Returns without writing anything when the value is empty. Money elements get a Currency
		/// attribute from the currency code, or "840" when that code is empty. The value is escaped
		/// with SecurityElement.Escape, but the name and data type are written as given. For
		/// example, ("Total", "12.50", "Money") with no currency code gives &lt;Total
		/// DataType="Money" Currency="840"&gt;12.50&lt;/Total&gt;.
		/// </summary>
		private int AppendField(TextBuffer target, string name, string value, string dataType)
		{
			int result = 0;
			if (base.LengthOf(value) == 0)
				return 0;

			TextBuffer element = new TextBuffer();
			element.Set("<");
			element.Append(name);
			element.Append(" DataType=\"");
			element.Append(dataType);
			if (CompareOrdinal(dataType, "Money") == 0)
			{
				element.Append("\" Currency=\"");
				element.Append(base.LengthOf(GetCurrencyCode()) == 0 ? "840" : GetCurrencyCode());
			}

			element.Append("\">");
			element.Append(SecurityElement.Escape(value));
			element.Append("</");
			element.Append(name);
			element.Append(">\n");
			target.Append(element.GetText());
			return result;
		}

		/// <summary>
		/// True only when all nine billing-address fields are empty. The order-form builder uses it
		/// both to decide on BillTo and to gate its Address child.
		/// </summary>
		private bool IsAddressEmpty()
		{
			return base.LengthOf(GetFieldValue(16)) == 0 && base.LengthOf(GetFieldValue(17)) == 0 &&
				base.LengthOf(GetFieldValue(20)) == 0 && base.LengthOf(GetFieldValue(18)) == 0 &&
				base.LengthOf(GetFieldValue(19)) == 0 && base.LengthOf(GetFieldValue(14)) == 0 &&
				base.LengthOf(GetFieldValue(15)) == 0 && base.LengthOf(GetFieldValue(7)) == 0 &&
				base.LengthOf(GetFieldValue(21)) == 0;
		}

		/// <summary>
		/// True only when all four billing contact fields (22, 13, 24, 23) are empty; the BillTo
		/// block is skipped only when this and IsAddressEmpty are both true.
		/// </summary>
		private bool IsBillToEmpty()
		{
			return base.LengthOf(GetFieldValue(22)) == 0 && base.LengthOf(GetFieldValue(13)) == 0 &&
				base.LengthOf(GetFieldValue(24)) == 0 && base.LengthOf(GetFieldValue(23)) == 0;
		}

		/// <summary>
		/// True only when all eight ship-to address fields are empty; it gates the Address child
		/// inside ShipTo.
		/// </summary>
		private bool IsShipToAddressEmpty()
		{
			return base.LengthOf(GetFieldValue(27)) == 0 && base.LengthOf(GetFieldValue(28)) == 0 &&
				base.LengthOf(GetFieldValue(31)) == 0 && base.LengthOf(GetFieldValue(29)) == 0 &&
				base.LengthOf(GetFieldValue(30)) == 0 && base.LengthOf(GetFieldValue(25)) == 0 &&
				base.LengthOf(GetFieldValue(26)) == 0 && base.LengthOf(GetFieldValue(32)) == 0;
		}

		/// <summary>
		/// True only when both ship-to contact fields, 33 and 34, are empty.
		/// </summary>
		private bool IsShipToEmpty()
		{
			return base.LengthOf(GetFieldValue(33)) == 0 && base.LengthOf(GetFieldValue(34)) == 0;
		}

		/// <summary>
		/// Adds the mapped request fields, then adds "Callback" from the issue-number getter unless
		/// an extra field already supplies one. The reply is stored with AddPathSegment both on
		/// success and when a CodedException escapes ExecuteOrSend, so a partial reply stays
		/// available before the exception propagates.
		/// </summary>
		private int ExecuteWithCallback()
		{
			int result = 0;
			AddRequestFields(false);
			if (base.LengthOf(base.FindExtraFieldValue("Callback")) == 0)
				AddFormField("Callback", GetCardIssueNumber());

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

		/// <summary>
		/// Collects everything as form fields through AddFormField and then serialises them as
		/// newline-separated name=value text inside a SOAP body with a WS-Security header. The
		/// reply is unwrapped and loaded with AddNameValue, and its code is turned into a readable
		/// message. Steps that clear card, billing or shipping data run before AddTransactionFields
		/// gathers the fields.
		/// </summary>
		private int BuildSoapRequest()
		{
			int result = 0;
			TextBuffer buffer = new TextBuffer();
			// Types 0, 1 and 4 carry card data, and the optional issue number and start month and
			// year are sent only when set. A non-empty profile ID clears CardData and sends the
			// subscription ID instead.
			if (GetTransactionType() == 0 || GetTransactionType() == 1 || GetTransactionType() == 4)
			{
				if (base.LengthOf(GetCardIssueNumber()) > 0)
					AddFormField("card_issueNumber", GetCardIssueNumber());

				if (base.LengthOf(GetCardStartMonth()) > 0)
					AddFormField("card_startMonth", GetCardStartMonth());

				if (base.LengthOf(GetCardStartYear()) > 0)
					AddFormField("card_startYear", GetCardStartYear());

				if (base.LengthOf(GetCyberSourceProfileID()) > 0)
				{
					CardData.Clear();
					AddFormField("recurringSubscriptionInfo_subscriptionID", GetCyberSourceProfileID());
				}
			}
			else
			{
				// All other types drop card data. Type 5 also clears billing and shipping data, so
				// only reference fields remain for it.
				CardData.Clear();
				if (GetTransactionType() == 5)
				{
					BillingAddressData.ClearFields();
					shippingInfo.Reset();
				}
			}

			AddTransactionFields();
			// Retail requests mark the card as present and set the entry mode from IsKeyed.
			// Terminal capability is the configured value if one exists; otherwise it is "3" when
			// the entry data source is 4 and "2" for any other source.
			if (isRetail)
			{
				AddFormField("pos_cardPresent", "Y");
				AddFormField("pos_entryMode", !CardData.IsKeyed() ? "swiped" : "keyed");
				if (base.LengthOf(GetTerminalCapability()) > 0)
					AddFormField("pos_terminalCapability", GetTerminalCapability());
				else
					AddFormField("pos_terminalCapability",
						CardData.GetEntryDataSource() == 4 ? "3" : "2");
			}

			buffer.Clear();
			// The service flag name is the operation name for the type plus "_run", and a "NULL"
			// entry means no service flag at all. Type 5 with isReversal uses the reversal service
			// instead. For example, type 0 whose entry is X sends X_run and also
			// ccCaptureService_run. Type 6 adds the auth run flag and marks both auth and capture
			// as verbal.
			if (CompareOrdinal(OperationNames.GetItemText(GetTransactionType()), "NULL") != 0)
			{
				if (GetTransactionType() == 5 && isReversal)
					buffer.Set("ccAuthReversalService");
				else
					buffer.Set(OperationNames.GetItemText(GetTransactionType()));
				buffer.Append("_run");
				AddFormField(buffer.GetText(), BuildLevel2Flag(true));

				if (GetTransactionType() == 0)
				{
					AddFormField("ccCaptureService_run", BuildLevel2Flag(true));
				}
				else if (GetTransactionType() == 6)
				{
					AddFormField("ccAuthService_run", BuildLevel2Flag(true));
					AddFormField("ccAuthService_authType", "verbal");
					AddFormField("ccCaptureService_authType", "verbal");
				}
			}

			// The stored auth token goes to a different field depending on the type: capture for
			// 2, credit for 4, and reversal or void for 5 depending on isReversal. Other types
			// ignore it.
			if (base.LengthOf(GetCyberSourceAuthToken()) > 0)
			{
				if (GetTransactionType() == 2)
					AddFormField("ccCaptureService_authRequestToken", GetCyberSourceAuthToken());
				else if (GetTransactionType() == 4)
					AddFormField("ccCreditService_captureRequestToken", GetCyberSourceAuthToken());
				else if (GetTransactionType() == 5)
				{
					if (isReversal)
						AddFormField("ccAuthReversalService_authRequestToken", GetCyberSourceAuthToken());
					else
						AddFormField("voidService_voidRequestToken", GetCyberSourceAuthToken());
				}
			}

			if (GetTransactionType() == 0 || GetTransactionType() == 1 || GetTransactionType() == 2 || GetTransactionType() == 4)
			{
				// Level-2 fields are added only for types 2 and 4. The tax-exempt code then maps 1
				// to taxable "false" and 2 to "true"; 0 or any other value adds nothing.
				if (base.LengthOf(GetLevel2Aggregate()) > 0 && (GetTransactionType() == 2 || GetTransactionType() == 4))
				{
					AddLevel2Fields(false);
					if (base.LengthOf(GetLevel2Aggregate()) > 0)
					{
						switch (level2Data.GetTaxExempt())
						{
							case 0:
								{
									break;
								}

							case 1:
								{
									AddFormField("invoiceHeader_taxable", "false");
									break;
								}

							case 2:
								{
									AddFormField("invoiceHeader_taxable", "true");
									break;
								}
						}
					}
				}

				// With level-3 data, types 2 and 4 set purchasing level 3 on their service. Every
				// non-empty line field becomes item_<index>_<name> with a zero-based index, so
				// field "sku" of the first item is sent as item_0_sku. Special fields follow under
				// their own names.
				if (level3Aggregate.GetLength() > 0)
				{
					if (GetTransactionType() == 2 || GetTransactionType() == 4)
					{
						AddFormField(GetTransactionType() == 4 ?
							"ccCreditService_purchasingLevel" :
							"ccCaptureService_purchasingLevel", "3");
					}

					buffer.Clear();
					lineItems.LoadLevel3Xml(level3Aggregate.GetText());

					for (int item = 0; item < lineItems.GetLineItemCount(); item++)
					{
						for (int field = 0; field < base.LineItemFieldMap.GetCount(); field++)
						{
							if (base.LengthOf(GetLevel3FieldValue(item, field)) > 0)
							{
								buffer.Set("item_");
								buffer.Append(item);
								buffer.Append("_");
								buffer.Append(GetLevel3FieldName(field));
								AddFormField(buffer.GetText(), GetLevel3FieldValue(item, field));
							}
						}
					}

					for (int i = 0; i < lineItems.GetSpecialFieldCount(); i++)
					{
						AddFormField(lineItems.GetSpecialFieldName(i), lineItems.GetSpecialFieldValue(i));
					}
				}
			}

			// The body is plain name=value lines rather than XML elements, one line per form part
			// in the order they were added, with no newline after the last line.
			TextBuffer envelope = new TextBuffer();
			envelope.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
			envelope.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
			envelope.Append("  <soap:Header>\n");
			envelope.Append("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n");
			envelope.Append("");

			// The username comes from the merchant login, and the password element's content is
			// appended without escaping.
			base.Encoder.WriteElement(envelope, "wsse:Username", GetMerchantLogin());
			envelope.Append("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">");
			envelope.Append(GetApplePayData());
			envelope.Append("</wsse:Password>\n");
			envelope.Append("      </wsse:UsernameToken>\n");
			envelope.Append("    </wsse:Security>\n");
			envelope.Append("  </soap:Header>\n");
			envelope.Append("  <soap:Body Id=\"MsgBody\">\n");
			envelope.Append("    <nvpRequest xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");

			for (int i = 0; i < base.GetFormPartCount(); i++)
			{
				FormDataPart part = GetFormPart(i);
				envelope.Append(part.GetDispositionName());
				envelope.Append("=");
				// When the escape option is on, only values are XML-escaped; part names are always
				// written as they are.
				if (GetCyberSourceXMLEscape())
					envelope.AppendXmlEscaped(part.GetContentId());
				else
					envelope.Append(part.GetContentId());

				if (i < base.GetFormPartCount() - 1)
				{
					envelope.Append("\n");
				}
			}

			envelope.Append("</nvpRequest>");
			envelope.Append("</soap:Body></soap:Envelope>");
			SetRequestBody(envelope.GetText());
			// On a CodedException the raw reply is saved with AddPathSegment before the exception
			// propagates, matching ExecuteWithCallback.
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
			buffer.Clear();
			// A SOAP-wrapped reply is parsed into a tree and its text is taken from
			// /Envelope/Body/nvpReply, and any parse failure becomes CodedException 513. A reply
			// without an envelope is treated as name=value text as a whole.
			if (response.Data.Contains("soap:Envelope"))
			{
				try
				{
					parser.SetBuildTree(true);
					parser.WriteString(response.GetData());
					parser.ValidatePath("/Envelope/Body/nvpReply");
					if (GetCyberSourceXMLEscape())
						buffer.AppendXmlEscaped(parser.GetCurrentValue());
					else
						buffer.Set(parser.GetCurrentValue());
				}
				catch (CodedException)
				{
					throw new CodedException(513,
						"Unable to parse response: Invalid XML");
				}
			}
			else
			{
				if (GetCyberSourceXMLEscape())
					buffer.AppendXmlEscaped(response.GetData());
				else
					buffer.Set(response.GetData());
			}

			// The reply pairs are loaded first, and then the integer value of response.Text is
			// passed to SetResponseMessage, which overwrites that text with a
			// code-plus-description message.
			AddNameValue(buffer.GetText());
			SetResponseMessage(response.Text.ToInt());
			return result;
		}

		/// <summary>
		/// Walks every mapped request field by index and turns the non-empty ones into form fields,
		/// with per-index exceptions for expiry, commerce indicator, profile and reference fields.
		/// Extra fields are appended afterwards. The result is always 0.
		/// </summary>
		private int AddTransactionFields()
		{
			int result = 0;
			for (int field = 0; field < base.RequestFieldMap.GetCount(); field++)
			{
				// Indexes 2 and 3 are sent in their formatted expiry form and skipped when
				// formatting yields an empty string.
				if (field == 2 || field == 3)
				{
					TextBuffer expiration = new TextBuffer();
					expiration.Set(FormatExpirationDate(field));

					if (expiration.GetLength() > 0)
					{
						AddFormField(GetFieldName(field), expiration.GetText());
					}
				}
				else if (field == 47)
				{
					if (base.LengthOf(GetFieldValue(field)) > 0 || isRetail)
					{
						if (GetTransactionType() == 0 || GetTransactionType() == 1 || GetTransactionType() == 4)
						{
							TextBuffer indicator = new TextBuffer();
							indicator.Set(OperationNames.GetItemText(GetTransactionType()));
							indicator.Append("_commerceIndicator");
							AddFormField(indicator.GetText(), isRetail ?
								"retail" : GetFieldName(47));
						}
					}
				}
				else if (field != 8 || base.LengthOf(GetCyberSourceProfileID()) <= 0)
				{
					if (base.LengthOf(GetFieldValue(field)) > 0 && CompareOrdinal(GetFieldName(field), "NULL") != 0)
					{
						// Field 41 becomes verbal auth codes only for type 6. Field 42 becomes the
						// reference ID for capture (type 2), reversal or void (type 5), or credit
						// (types 4 and 3). Fields 45, 46 and 43 are sent only for types 0 and 1.
						if (field == 41)
						{
							if (GetTransactionType() == 6)
							{
								AddFormField("ccAuthService_verbalAuthCode"
									, GetFieldValue(field));
								AddFormField("ccCaptureService_verbalAuthCode"
										, GetFieldValue(field));
							}
						}
						else if (field == 42)
						{
							if (GetTransactionType() == 2)
							{
								AddFormField("ccCaptureService_authRequestID",
									GetFieldValue(field));
							}
							else if (GetTransactionType() == 5)
							{
								if (isReversal)
								{
									AddFormField("ccAuthReversalService_authRequestID",
										GetFieldValue(field));
								}
								else
								{
									AddFormField("voidService_voidRequestID",
											GetFieldValue(field));
								}
							}
							else if (GetTransactionType() == 4 || GetTransactionType() == 3)
							{
								AddFormField("ccCreditService_captureRequestID",
										GetFieldValue(field));
							}
						}
						else if (field == 45 || field == 46 || field == 43)
						{
							if (GetTransactionType() == 0 || GetTransactionType() == 1)
							{
								AddFormField(GetFieldName(field), GetFieldValue(field));
							}
						}
						else
						{
							AddFormField(GetFieldName(field), GetFieldValue(field));
						}
					}
				}
			}

			// Extra fields come after all mapped fields and are skipped when empty, so they add
			// name=value pairs but cannot remove mapped ones.
			for (int i = 0; i < ExtraFieldNames.GetCount(); i++)
			{
				if (base.LengthOf(GetExtraFieldValue(i)) > 0)
				{
					AddFormField(GetExtraFieldName(i), GetExtraFieldValue(i));
				}
			}

			return result;
		}

		/// <summary>
		/// Code 0 yields just "0". Any other code yields "&lt;code&gt;: &lt;description&gt;", and
		/// codes missing from the table get "Unknown Reason Code.". For example, 204 becomes "204:
		/// Insufficient funds in the account." The message replaces response.Text, and the method
		/// always returns 0.
		/// </summary>
		private int SetResponseMessage(int code)
		{
			TextBuffer message = new TextBuffer();
			message.Append(code);
			if (code != 0)
			{
				message.Append(": ");
				switch (code)
				{
					case 100:
						{
							message.Append("Successful transaction.");
							break;
						}

					case 101:
						{
							message.Append("The request is missing one or more required fields.");
							break;
						}

					case 102:
						{
							message.Append("One or more fields in the request contains invalid data.");
							break;
						}

					case 150:
						{
							message.Append("Error - General system failure.");
							break;
						}

					case 151:
						{
							message.Append("Error - The request was received but there was a server timeout. This error does not include timeouts between the client and the server.");
							break;
						}

					case 152:
						{
							message.Append("Error - The request was received, but a service did not finish running in time.");
							break;
						}

					case 200:
						{
							message.Append("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the Address Verification Service (AVS) check.");
							break;
						}

					case 201:
						{
							message.Append("The issuing bank has questions about the request. You do not receive an authorization code programmatically, but you might receive one verbally by calling the processor.");
							break;
						}

					case 202:
						{
							message.Append("Expired card. You might also receive this if the expiration date you provided does not match the date the issuing bank has on file.");
							break;
						}

					case 203:
						{
							message.Append("General decline of the card. No other information provided by the issuing bank.");
							break;
						}

					case 204:
						{
							message.Append("Insufficient funds in the account.");
							break;
						}

					case 205:
						{
							message.Append("Stolen or lost card.");
							break;
						}

					case 207:
						{
							message.Append("Issuing bank unavailable.");
							break;
						}

					case 208:
						{
							message.Append("Inactive card or card not authorized for card-not-present transactions.");
							break;
						}

					case 209:
						{
							message.Append("American Express Card Identification Digits (CID) did not match.");
							break;
						}

					case 210:
						{
							message.Append("The card has reached the credit limit.");
							break;
						}

					case 211:
						{
							message.Append("Invalid card verification number.");
							break;
						}

					case 221:
						{
							message.Append("The customer matched an entry on the processor's negative file.");
							break;
						}

					case 230:
						{
							message.Append("The authorization request was approved by the issuing bank but declined by CyberSource because it did not pass the card verification (CV) check.");
							break;
						}

					case 231:
						{
							message.Append("Invalid account number.");
							break;
						}

					case 232:
						{
							message.Append("The card type is not accepted by the payment processor.");
							break;
						}

					case 233:
						{
							message.Append("General decline by the processor.");
							break;
						}

					case 234:
						{
							message.Append("There is a problem with your CyberSource merchant configuration.");
							break;
						}

					case 235:
						{
							message.Append("The requested amount exceeds the originally authorized amount. Occurs, for example, if you try to capture an amount larger than the original authorization amount.");
							break;
						}

					case 236:
						{
							message.Append("Processor failure.");
							break;
						}

					case 237:
						{
							message.Append("The authorization has already been reversed.");
							break;
						}

					case 238:
						{
							message.Append("The authorization has already been captured.");
							break;
						}

					case 239:
						{
							message.Append("The requested transaction amount must match the previous transaction amount.");
							break;
						}

					case 240:
						{
							message.Append("The card type sent is invalid or does not correlate with the credit card number.");
							break;
						}

					case 241:
						{
							message.Append("The request ID is invalid.");
							break;
						}

					case 242:
						{
							message.Append("You requested a capture, but there is no corresponding, unused authorization record. Occurs if there was not a previously successful authorization request or if the previously successful authorization has already been used by another capture request.");
							break;
						}

					case 243:
						{
							message.Append("The transaction has already been settled or reversed.");
							break;
						}

					case 246:
						{
							message.Append("The capture or credit is not voidable because the capture or credit information has already been submitted to your processor. Or, you requested a void for a type of transaction that cannot be voided.");
							break;
						}

					case 247:
						{
							message.Append("You requested a credit for a capture that was previously voided.");
							break;
						}

					case 250:
						{
							message.Append("Error - The request was received, but there was a timeout at the payment processor.");
							break;
						}

					default:
						{
							message.Append("Unknown Reason Code.");
							break;
						}
				}
			}

			response.SetText(message.GetText());
			return 0;
		}

		/// <summary>
		/// Rejects the request with CodedException 593 before building anything when field 40's
		/// value is shorter than 6 or longer than 30 characters, whatever the transaction type. It
		/// then builds the XML through Encoder.WriteElement, sends it and stores the raw reply with
		/// AddPathSegment.
		/// </summary>
		protected internal int BuildXmlRequest2()
		{
			int result = 0;
			if (base.LengthOf(GetFieldValue(40)) < 6 || base.LengthOf(GetFieldValue(40)) > 30)
				throw new CodedException(593, "InvoiceNumber must be between 6 and 30 digits.");

			TextBuffer xml = new TextBuffer();
			xml.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
			xml.Append("<Request>");
			xml.Append("<Authentication>");
			base.Encoder.WriteElement(xml, GetFieldName(0), GetFieldValue(0));
			base.Encoder.WriteElement(xml, GetFieldName(1), GetFieldValue(1));
			xml.Append("</Authentication>");
			xml.Append("<Transaction>");

			// Types 2, 5 and 3 send a HistoricTxn carrying fields 42, 41 and 35. The other types
			// send a CardTxn with the card number, expiry, the Cv2Avs address fields and an
			// optional ExtendedPolicy.
			if (GetTransactionType() == 2 || GetTransactionType() == 5 || GetTransactionType() == 3)
			{
				xml.Append("<HistoricTxn>");
				base.Encoder.WriteElement(xml, GetFieldName(42), GetFieldValue(42));
				base.Encoder.WriteElement(xml, GetFieldName(41), GetFieldValue(41));
				base.Encoder.WriteElement(xml, GetFieldName(35), GetFieldValue(35));
				xml.Append("</HistoricTxn>");
			}
			else
			{
				xml.Append("<CardTxn>");
				xml.Append("<Card>");
				base.Encoder.WriteElement(xml, GetFieldName(4), GetFieldValue(4));
				base.Encoder.WriteElement(xml, GetFieldName(2), FormatExpirationDate(2));
				xml.Append("<Cv2Avs>");
				base.Encoder.WriteElement(xml, GetFieldName(16), GetFieldValue(16));
				base.Encoder.WriteElement(xml, GetFieldName(17), GetFieldValue(17));
				base.Encoder.WriteElement(xml, GetFieldName(18), GetFieldValue(18));
				base.Encoder.WriteElement(xml, GetFieldName(19), GetFieldValue(19));
				base.Encoder.WriteElement(xml, GetFieldName(21), GetFieldValue(21));
				base.Encoder.WriteElement(xml, GetFieldName(20), GetFieldValue(20));
				base.Encoder.WriteElement(xml, GetFieldName(5), GetFieldValue(5));
				if (base.LengthOf(GetDataCashExtendedPolicyAggregate()) > 0)
				{
					base.Encoder.WriteElement(xml, "ExtendedPolicy", GetDataCashExtendedPolicyAggregate());
				}

				xml.Append("</Cv2Avs>");
				xml.Append("</Card>");
				base.Encoder.WriteElement(xml, GetFieldName(41), GetFieldValue(41));

				// For type 1 with a finality value set, field 35's element carries a final="..."
				// attribute; every other case writes the plain element.
				if (GetTransactionType() == 1 && base.LengthOf(GetDataCashAuthOnlyFinality()) > 0)
				{
					TextBuffer finalAttribute = new TextBuffer();
					finalAttribute.Set("final=\"");
					finalAttribute.Append(GetDataCashAuthOnlyFinality());
					finalAttribute.Append("\"");
					base.Encoder.WriteElementWithAttributes(xml, GetFieldName(35), GetFieldValue(35), false, finalAttribute.GetText());
				}
				else
				{
					base.Encoder.WriteElement(xml, GetFieldName(35), GetFieldValue(35));
				}

				// The secure sub-elements are collected in their own buffer and then passed as the
				// content of a single "Secure" element.
				TextBuffer secure = new TextBuffer();
				base.Encoder.WriteElement(secure, GetFieldName(45), GetFieldValue(45));
				base.Encoder.WriteElement(secure, "cardholder_registered", GetDataCash3DSCardholderRegistered());
				base.Encoder.WriteElement(secure, GetFieldName(47), GetFieldValue(47));
				base.Encoder.WriteElement(secure, GetFieldName(46), GetFieldValue(46));
				base.Encoder.WriteElement(xml, "Secure", secure.GetText());
				xml.Append("</CardTxn>");
			}

			xml.Append("<TxnDetails>");
			// The amount element is assembled by hand so that a currency attribute can be added
			// only when a currency code is set. Its value is appended directly rather than through
			// the Encoder.
			xml.Append("<");
			xml.Append(GetFieldName(36));
			if (base.LengthOf(GetCurrencyCode()) > 0)
			{
				xml.Append(" currency=\"");
				xml.Append(GetCurrencyCode());
				xml.Append("\"");
			}

			xml.Append(">");
			xml.Append(GetFieldValue(36));
			xml.Append("</");
			xml.Append(GetFieldName(36));
			xml.Append(">");
			// Field 40 is omitted only for type 5 when a reference exists in field 42; the length
			// check at the top still applies in that case.
			if (GetTransactionType() != 5 || base.LengthOf(GetFieldValue(42)) == 0)
			{
				base.Encoder.WriteElement(xml, GetFieldName(40), GetFieldValue(40));
			}

			TextBuffer details = new TextBuffer();
			base.Encoder.WriteElement(details, GetFieldName(14), GetFieldValue(14));
			base.Encoder.WriteElement(details, GetFieldName(15), GetFieldValue(15));
			base.Encoder.WriteElement(details, GetFieldName(23), GetFieldValue(23));
			base.Encoder.WriteElement(details, GetFieldName(25), GetFieldValue(25));
			base.Encoder.WriteElement(details, GetFieldName(26), GetFieldValue(26));
			base.Encoder.WriteElement(details, GetFieldName(27), GetFieldValue(27));
			base.Encoder.WriteElement(details, GetFieldName(31), GetFieldValue(31));
			base.Encoder.WriteElement(details, GetFieldName(32), GetFieldValue(32));
			base.Encoder.WriteElement(details, GetFieldName(34), GetFieldValue(34));

			// AdditionalDetails wraps the nine collected fields in one AAV element and is written
			// only when at least one of them produced output.
			if (details.GetLength() > 0)
			{
				xml.Append("<AdditionalDetails>");
				base.Encoder.WriteElement(xml, "AAV", details.GetText());
				xml.Append("</AdditionalDetails>");
			}

			// Either aggregate being non-empty triggers a reparse of both into level2Data and
			// lineItems. The output is level-2 field 1, a fixed VAT status of "1", the level-2
			// special fields, the line special fields selected by FilterSpecialFields(-1), and
			// then every mapped field of every item in map order.
			if (base.LengthOf(GetLevel2Aggregate()) > 0 || base.LengthOf(GetLevel3Aggregate()) > 0)
			{
				level2Data.ReadXml(GetLevel2Aggregate());
				lineItems.LoadLevel3Xml(GetLevel3Aggregate());
				xml.Append("<LineItemDetail>");
				base.Encoder.WriteElement(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1));
				base.Encoder.WriteElement(xml, "transactionVATstatus", "1");
				for (int i = 0; i < level2Data.GetSpecialCount(); i++)
				{
					base.Encoder.WriteElement(xml, level2Data.GetSpecialName(i), level2Data.GetSpecialValue(i));
				}

				ValueList names = new ValueList();
				ValueList values = new ValueList();
				lineItems.FilterSpecialFields(-1, names, values);
				for (int i = 0; i < names.GetCount(); i++)
				{
					base.Encoder.WriteElement(xml, names.GetItemText(i), values.GetItemText(i));
				}

				if (lineItems.GetLineItemCount() > 0)
				{
					xml.Append("<Items>");
					for (int item = 0; item < lineItems.GetLineItemCount(); item++)
					{
						xml.Append("<Item>");
						for (int field = 0; field < base.LineItemFieldMap.GetCount(); field++)
						{
							base.Encoder.WriteElement(xml, GetLevel3FieldName(field), GetLevel3FieldValue(item, field));
						}

						xml.Append("</Item>");
					}

					xml.Append("</Items>");
				}

				xml.Append("</LineItemDetail>");
			}

			xml.Append("</TxnDetails>");
			xml.Append("</Transaction>");
			xml.Append("</Request>");

			SetRequestBody(xml.GetText());
			ExecuteRequest();
			AddPathSegment(response.GetData());
			return result;
		}

		/// <summary>
		/// Sends a form post and parses an XML reply whose root-element attributes become the
		/// response's name=value pairs. The shared OperationNames entry for the type is overridden
		/// while keep-open is on and restored before sending.
		/// </summary>
		protected internal int SendOgoneRequest()
		{
			int result = 0;
			TextBuffer buffer = new TextBuffer();

			// The current operation name is saved first. With keep-open on, only types 1, 2, 5 and
			// 3 get a substitute name, and any other type throws 593 before anything is changed.
			TextBuffer originalService = new TextBuffer();
			originalService.Set(OperationNames.GetItemText(GetTransactionType()));
			if (GetBarclayKeepTransactionOpen())
			{
				if (GetTransactionType() == 1)
				{
					OperationNames.SetItem(1, "REN");
				}
				else if (GetTransactionType() == 2)
				{
					OperationNames.SetItem(2, "SAL");
				}
				else if (GetTransactionType() == 5)
				{
					OperationNames.SetItem(5, "DEL");
				}
				else if (GetTransactionType() == 3)
				{
					OperationNames.SetItem(3, "RFD");
				}
				else
					throw new CodedException(593, "Method does not support BarclayKeepTransactionOpen=True");
			}

			// The substitute name is in place while AddRequestFields builds the form fields, and
			// only after that is the saved name put back.
			AddRequestFields(false);
			AddFormField("USERID", GetUserId());

			if (level3Aggregate.GetLength() > 0)
			{
				lineItems.LoadLevel3Xml(level3Aggregate.GetText());

				// Line-item field names get a one-based item number appended, so field "sku" of
				// the first item is sent as "sku1"; empty values are skipped.
				for (int item = 0; item < lineItems.GetLineItemCount(); item++)
				{
					for (int field = 0; field < base.LineItemFieldMap.GetCount(); field++)
					{
						if (base.LengthOf(GetLevel3FieldValue(item, field)) > 0)
						{
							buffer.Set(GetLevel3FieldName(field));
							buffer.Append(item + 1);
							AddFormField(buffer.GetText(), GetLevel3FieldValue(item, field));
						}
					}
				}

				for (int i = 0; i < lineItems.GetSpecialFieldCount(); i++)
				{
					AddFormField(lineItems.GetSpecialFieldName(i), lineItems.GetSpecialFieldValue(i));
				}
			}

			// When a hash secret is set, the sorted entries are hashed with the secret after each
			// one, so entries e1 and e2 hash the text e1+secret+e2+secret. The SHA-1 result is
			// hex-encoded and upper-cased, and SHASIGN is added after the hash, so it is not part
			// of its own input.
			if (base.LengthOf(GetHashSecret()) > 0)
			{
				ValueList pairs = new ValueList();
				HashBuilder hash = new HashBuilder();
				SortNameValues(pairs);
				for (int i = 0; i < pairs.GetCount(); i++)
				{
					hash.AppendText(pairs.GetItemText(i));
					hash.AppendText(GetHashSecret());
				}

				hash.ComputeSha1();
				hash.EncodeHex();
				hash.MakeUpper();
				AddFormField("SHASIGN", hash.GetText());
			}

			buffer.Clear();
			buffer.Set(GetCardIssueNumber());

			// When the configured base ends with "/", "prod", "test" or one of the two page names,
			// a page is appended. New orders (types 0, 1 and 4 without keep-open) get
			// orderdirect.asp and everything else gets maintenancedirect.asp, so "base/" becomes
			// "base/orderdirect.asp". Any other ending is used as the full URL.
			if (buffer.EndsWith("/") || buffer.EndsWith("prod") || buffer.EndsWith("test") ||
				buffer.EndsWith("orderdirect.asp") || buffer.EndsWith("maintenancedirect.asp"))
			{
				if (!GetBarclayKeepTransactionOpen() && (GetTransactionType() == 0 || GetTransactionType() == 1 || GetTransactionType() == 4))
				{
					buffer.Append("orderdirect.asp");
				}
				else
				{
					buffer.Append("maintenancedirect.asp");
				}
			}

			// Restoring the saved name here keeps the keep-open substitution from affecting later
			// requests that read the same shared list.
			OperationNames.SetItem(GetTransactionType(), originalService.GetText());
			base.SetGatewayUrl(buffer.GetText());
			ExecuteOrSend();

			// The reply must parse and contain the expected response path, and any parse failure
			// becomes CodedException 513.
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

			buffer.Clear();
			// Each attribute of the response element becomes one "name=value" line, and the joined
			// lines go to AddNameValue.
			for (int i = 0; i < parser.GetAttributeCount(); i++)
			{
				buffer.Append(parser.GetAttributeName(i));
				buffer.Append('=');
				buffer.Append(parser.GetAttributeValue(i));
				buffer.Append('\n');
			}

			AddNameValue(buffer.GetText());
			return result;
		}
	}
}
