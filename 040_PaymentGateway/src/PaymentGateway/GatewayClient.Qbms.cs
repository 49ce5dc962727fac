/*
 * Builds gateway requests for recurring billing, stored-wallet, scheduled-billing and card-present
 * sale operations, sends them, and loads the replies into the shared response object. Each method
 * follows the same path: it assembles a request from the indexed request fields and the extra
 * fields (as an XML body, as form fields, or by rewriting the gateway URL). It then sends it with
 * RunGatewayCall or RunFallbackCall and passes the raw reply to a parser such as
 * SetSlashDelimitedField, SetPrimaryField, SetDelimitedField or ParseXmlFields. Where a method
 * switches on GetTransactionKind for wallet, billing or recurring messages, 0 builds an add, 1 a
 * modify, 2 a delete and 3 a query. The methods share the card, bankAccount, customer and response
 * objects, so field values must be set before the call and read from response only after it.
 */
namespace PaymentGateway
{
	using System;
	
	using System.Windows.Forms;
	
	internal sealed partial class GatewayClient : GatewayFieldMap
	{
		/// <summary>
		/// Writes a REQUEST/TRANSACTION/FIELDS envelope keyed by the merchant login, followed by
		/// fixed service elements, the non-empty request fields, frequency settings and extra
		/// fields. It sends the body and parses the reply as slash-delimited fields. It always
		/// returns 0; any exception from the call or the parser propagates.
		/// </summary>
		private int BuildRecurringRequest()
		{
			int result = 0;
			{
				TextBuffer request = new TextBuffer();

				request.Append("<REQUEST KEY=\"");
				request.Append(GetMerchantLogin());
				request.Append("\" PROTOCOL=\"1\" FMT=\"1\" ENCODING=\"0\">\x0D\x0A");
				request.Append("<TRANSACTION>\x0D\x0A");
				request.Append("<FIELDS>\x0D\x0A");

				base.Encoder.WriteElement(request, "TERMINAL_ID", GetTerminalId());
				base.Encoder.WriteElement(request, "VERBOSE_RESPONSE", "1");
				base.Encoder.WriteElement(request, "SERVICE_TYPE", "CLIENT");
				// The format code depends only on IsNothingToSend: 1020 when it is true, 1010 when
				// it is false.
				base.Encoder.WriteElement(request, "SERVICE_FORMAT", (IsNothingToSend()) ? "1020" : "1010");
				base.Encoder.WriteElement(request, "SERVICE", "RECUR");

				// The entry mode is "3" whenever IsNothingToSend is false. Otherwise it is "2" for
				// a keyed card and "1" for any other card. It is written only for kinds 0 and 1.
				TextBuffer entryMode = new TextBuffer();
				if (!IsNothingToSend())
				{
					entryMode.Set("3");
				}
				else if (card.IsKeyed())
				{
					entryMode.Set("2");
				}
				else
				{
					entryMode.Set("1");
				}
				if (GetTransactionKind() == 0 || GetTransactionKind() == 1) AppendField(request, "ENTRY_MODE", entryMode.GetText());

				int num;
				// Walks every request field, skipping index 0 and any field with an empty value.
				// Index 2 goes out reformatted by FormatExpirationDate(2), and 9 and 10 go out
				// base64-encoded. Indexes 49 and 51 add a SCHEDULE_TYPE element first. Every other
				// field is written unless its name is "NULL".
				for (num = 0; num < base.RequestFields.GetCount(); num++)
				{
					if (this.LengthOf(this.GetFieldValue(num)) != 0 && (num != 0))
					{
						if (num == 2)
						{
							this.AppendField(request, this.GetFieldName(num), this.FormatExpirationDate(2));
						}
						else if ((num == 9) || (num == 10))
						{
							if (this.LengthOf(this.GetFieldValue(num)) > 0)
							{
								HashBuilder hash = new HashBuilder();
								// TrackHashed is true only while the track value is copied into
								// the card, then reset, so the flag does not leak into later card
								// use.
								this.card.TrackHashed = true;
								this.card.SetMagneticStripe(this.GetFieldValue(num));
								// The appended value is the raw field text in base64, not the text
								// itself.
								hash.SetText(this.GetFieldValue(num));
								hash.EncodeBase64();
								this.AppendField(request, this.GetFieldName(num), hash.GetText());
								this.card.TrackHashed = false;
							}
						}
						else if ((num == 0x31) && (this.LengthOf(this.GetFieldValue(0x31)) > 0))
						{
							this.AppendField(request, "SCHEDULE_TYPE", "END_AFTER_COUNT");
							this.AppendField(request, this.GetFieldName(num), this.GetFieldValue(num));
						}
						else if ((num == 0x33) && (this.LengthOf(this.GetFieldValue(0x33)) > 0) && (this.LengthOf(this.GetFieldValue(0x31)) == 0))
						{
							this.AppendField(request, "SCHEDULE_TYPE", "END_AFTER_DATE");
							this.AppendField(request, this.GetFieldName(num), this.GetFieldValue(num));
						}
						else if (CompareOrdinal(this.GetFieldName(num), "NULL") != 0)
						{
							this.AppendField(request, this.GetFieldName(num), this.GetFieldValue(num));
						}
					}
				}

				this.AppendField(request, "FREQUENCY_DATE", GetPlanetPaymentFrequencyDate());
				this.AppendField(request, "FREQUENCY_MONTH", GetPlanetPaymentFrequencyMonth());
				// HasCardOrBillingData selects "ACH"; otherwise the account is "CC".
				this.AppendField(request, "ACCOUNT", HasCardOrBillingData() ? "ACH" : "CC");
				
				// A day value containing a colon is split at its first colon into the element text
				// and a TYPE attribute. For "15:DAY" this writes <FREQUENCY_DAY
				// TYPE="DAY">15</FREQUENCY_DAY>. This branch appends the markup directly,
				// bypassing Encoder.WriteElement and the REMOVE handling in AppendField.
				if ( planetPaymentFrequencyDay.Contains(":") ) {
					int pos = planetPaymentFrequencyDay.IndexOf(':');
					TextBuffer day = new TextBuffer();

					day.Set( planetPaymentFrequencyDay.GetText() );
					
					// get day segment
					day.Slice(0, pos);

					request.Append("<FREQUENCY_DAY TYPE=\"");
					request.Append(planetPaymentFrequencyDay.Substring(pos+1));
					request.Append("\">");
					request.Append(day.GetText());
					request.Append("</FREQUENCY_DAY>");
					
				} else {
					this.AppendField(request, "FREQUENCY_DAY", GetPlanetPaymentFrequencyDay());
				}

				// Extra fields are written last and through AppendField, so an extra field whose
				// value is "REMOVE" also becomes a removal element.
				for (num = 0; num < this.GetExtraFieldCount(); num++)
				{
					this.AppendField(request, GetExtraFieldName(num), base.GetExtraFieldValue(num));
				}
				request.Append("</FIELDS>\x0D\x0A");
				request.Append("</TRANSACTION>\x0D\x0A");
				request.Append("</REQUEST>");
				base.SetRequestBody(request.GetText());
				this.RunGatewayCall();
				// The slash-delimited parse reads response data filled by RunGatewayCall, so it
				// must follow the call.
				this.SetSlashDelimitedField(this.response.GetData());
			}
			return result;
		}

		/// <summary>
		/// A value equal to "REMOVE" (case-insensitive) becomes an empty element carrying
		/// ACTION="REMOVE", for example &lt;ACCOUNT ACTION="REMOVE"&gt;&lt;/ACCOUNT&gt;. Any other
		/// value, including an empty one, is written through Encoder.WriteElement. It always
		/// returns 0.
		/// </summary>
		private int AppendField(TextBuffer buffer, string name, string value)
		{
			int result = 0;
			if (this.CompareIgnoreCase(value, "REMOVE") == 0)
			{
				buffer.Append("<");
				buffer.Append(name);
				buffer.Append(" ACTION=\"REMOVE\"></");
				buffer.Append(name);
				buffer.Append(">");
			}
			else
			{
				base.Encoder.WriteElement(buffer, name, value);
			}
			return result;
		}

		/// <summary>
		/// Sends the request fields as a form through the fallback call, decodes character entities
		/// in the reply and parses the result as the primary field.
		/// </summary>
		private int StoreResponseFields()
		{
			int result = 0;
			this.MapRequestFields(false);
			this.RunFallbackCall();
			TextBuffer content = new TextBuffer();
			content.Set(this.response.GetData());
			base.Encoder.DecodeEntities(content);
			this.SetPrimaryField(content.GetText());
			// For queries the "exp" property is split into two parsed fields: from index 3 onward
			// into field 30, and its first two characters into field 29. For "12/25" this gives 30
			// = "25" and 29 = "12". The Substring read comes before Slice because Slice changes
			// the buffer.
			if (this.GetTransactionKind() == 3)
			{
				TextBuffer expiry = new TextBuffer();
				expiry.Set(base.GetProperty("exp"));
				this.OnFieldParsed(0x1e, expiry.Substring(3));
				expiry.Slice(0, 2);
				this.OnFieldParsed(0x1d, expiry.GetText());
			}
			return result;
		}

		/// <summary>
		/// Builds and sends a QBMS XML message and fills AVS, transaction and subscription ids from
		/// the reply. A missing customer id throws CodedException 0x251 before any request is
		/// built.
		/// </summary>
		private int BuildQbmsXmlRequest()
		{
			int result = 0;
			if (this.LengthOf(this.customer.GetId()) == 0)
			{
				throw new CodedException(0x251, "The CustomerId property is required for this gateway.");
			}
			ValueList dateParts = new ValueList();
			TextBuffer timestamp = new TextBuffer();
			// WriteFixedFields fills six parts, which are joined as 0-1-2, then 'T' with its
			// apostrophes written literally, then 3:4:5 for ClientDateTime.
			base.WriteFixedFields(dateParts, true, true);
			timestamp.Append(dateParts.GetItemText(0));
			timestamp.Append("-");
			timestamp.Append(dateParts.GetItemText(1));
			timestamp.Append("-");
			timestamp.Append(dateParts.GetItemText(2));
			timestamp.Append("\'T\'");
			timestamp.Append(dateParts.GetItemText(3));
			timestamp.Append(":");
			timestamp.Append(dateParts.GetItemText(4));
			timestamp.Append(":");
			timestamp.Append(dateParts.GetItemText(5));
			TextBuffer request = new TextBuffer();
			request.Append("<?xml version=\"1.0\"?>\x0D\x0A");
			request.Append("<?qbmsxml version=\"4.5\"?>\x0D\x0A");
			request.Append("");
			request.Append("<SignonMsgsRq>\x0D\x0A");
			request.Append("<SignonDesktopRq>\x0D\x0A");
			base.Encoder.WriteElement(request, "ClientDateTime", timestamp.GetText());
			base.Encoder.WriteElement(request, this.GetFieldName(0), this.GetFieldValue(0));
			base.Encoder.WriteElement(request, this.GetFieldName(1), this.GetFieldValue(1));
			request.Append("");
			// QBMSTransactionType 0 selects wallet messages, with check-account messages when
			// HasCardOrBillingData is true and credit-card messages otherwise. Type 1 selects
			// scheduled-billing messages, and any other value throws. A kind outside 0 to 3 writes
			// no inner message, but the signon block is still sent.
			if (this.GetQBMSTransactionType() == 0)
			{
				if (this.HasCardOrBillingData())
				{
					if (this.GetTransactionKind() == 0)
					{
						request.Append("<CustomerCheckWalletAddRq>\x0D\x0A");
						base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						base.Encoder.WriteElement(request, this.GetFieldName(14), this.GetFieldValue(14));
						base.Encoder.WriteElement(request, this.GetFieldName(13), this.GetFieldValue(13));
						// Account class 1 selects the business block and any other class the
						// personal block. In both, field 16 is sent as the debit account type.
						if (this.bankAccount.GetAccountClass() == 1)
						{
							request.Append("\r\n  <BusinessPaymentInfo>\x0D\x0A");
							base.Encoder.WriteElement(request, "BusinessDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.WriteElement(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.WriteElement(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.Append("\r\n  </BusinessPaymentInfo>\r\n");
						}
						else
						{
							request.Append("\r\n  <PersonalPaymentInfo>\x0D\x0A");
							base.Encoder.WriteElement(request, "PersonalDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.WriteElement(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.WriteElement(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.Append("\r\n  </PersonalPaymentInfo>\r\n");
						}
						base.Encoder.WriteElement(request, this.GetFieldName(0x22), this.GetFieldValue(0x22));
						request.Append("\x0D\x0A</CustomerCheckWalletAddRq>\x0D\x0A");
					}
					else if (this.GetTransactionKind() == 1)
					{
						request.Append("<CustomerCheckWalletModRq>\x0D\x0A");
						// Field 60 carries the wallet entry id that identifies the entry to
						// modify, delete or query.
						base.Encoder.WriteElement(request, "WalletEntryID", this.GetFieldValue(60));
						base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						base.Encoder.WriteElement(request, this.GetFieldName(14), this.GetFieldValue(14));
						base.Encoder.WriteElement(request, this.GetFieldName(13), this.GetFieldValue(13));
						if (this.bankAccount.GetAccountClass() == 1)
						{
							request.Append("\r\n  <BusinessPaymentInfo>\x0D\x0A");
							base.Encoder.WriteElement(request, "BusinessDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.WriteElement(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.WriteElement(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.Append("\r\n  </BusinessPaymentInfo>\r\n");
						}
						else
						{
							request.Append("\r\n  <PersonalPaymentInfo>\x0D\x0A");
							base.Encoder.WriteElement(request, "PersonalDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.WriteElement(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.WriteElement(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.Append("\r\n  </PersonalPaymentInfo>\r\n");
						}
						base.Encoder.WriteElement(request, this.GetFieldName(0x22), this.GetFieldValue(0x22));
						request.Append("\x0D\x0A</CustomerCheckWalletModRq>\x0D\x0A");
					}
					else if (this.GetTransactionKind() == 2)
					{
						request.Append("<CustomerCheckWalletDelRq>\x0D\x0A");
						base.Encoder.WriteElement(request, "WalletEntryID", this.GetFieldValue(60));
						base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						request.Append("\x0D\x0A</CustomerCheckWalletDelRq>\x0D\x0A");
					}
					else if (this.GetTransactionKind() == 3)
					{
						// The check and credit-card branches send the same CustomerWalletQueryRq
						// for queries.
						request.Append("<CustomerWalletQueryRq>\x0D\x0A");
						base.Encoder.WriteElement(request, "WalletEntryID", this.GetFieldValue(60));
						base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						request.Append("\x0D\x0A</CustomerWalletQueryRq>\x0D\x0A");
					}
				}
				else if (this.GetTransactionKind() == 0)
				{
					request.Append("<CustomerCreditCardWalletAddRq>\x0D\x0A");
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.WriteElement(request, this.GetFieldName(4), this.GetFieldValue(4));
					base.Encoder.WriteElement(request, this.GetFieldName(2), this.GetFieldValue(2));
					base.Encoder.WriteElement(request, this.GetFieldName(3), this.GetFieldValue(3));
					base.Encoder.WriteElement(request, this.GetFieldName(7), this.GetFieldValue(7));
					base.Encoder.WriteElement(request, this.GetFieldName(0x1b), this.GetFieldValue(0x1b));
					base.Encoder.WriteElement(request, this.GetFieldName(0x1d), this.GetFieldValue(0x1d));
					base.Encoder.WriteElement(request, this.GetFieldName(30), this.GetFieldValue(30));
					base.Encoder.WriteElement(request, this.GetFieldName(0x1f), this.GetFieldValue(0x1f));
					request.Append("\x0D\x0A</CustomerCreditCardWalletAddRq>\x0D\x0A");
				}
				else if (this.GetTransactionKind() == 1)
				{
					request.Append("<CustomerCreditCardWalletModRq>\x0D\x0A");
					base.Encoder.WriteElement(request, "WalletEntryID", this.GetFieldValue(60));
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.WriteElement(request, this.GetFieldName(2), this.GetFieldValue(2));
					base.Encoder.WriteElement(request, this.GetFieldName(3), this.GetFieldValue(3));
					base.Encoder.WriteElement(request, this.GetFieldName(7), this.GetFieldValue(7));
					base.Encoder.WriteElement(request, this.GetFieldName(0x1b), this.GetFieldValue(0x1b));
					base.Encoder.WriteElement(request, this.GetFieldName(0x1d), this.GetFieldValue(0x1d));
					base.Encoder.WriteElement(request, this.GetFieldName(30), this.GetFieldValue(30));
					base.Encoder.WriteElement(request, this.GetFieldName(0x1f), this.GetFieldValue(0x1f));
					request.Append("\x0D\x0A</CustomerCreditCardWalletModRq>\x0D\x0A");
				}
				else if (this.GetTransactionKind() == 2)
				{
					request.Append("<CustomerCreditCardWalletDelRq>\x0D\x0A");
					base.Encoder.WriteElement(request, "WalletEntryID", this.GetFieldValue(60));
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					request.Append("\x0D\x0A</CustomerCreditCardWalletDelRq>\x0D\x0A");
				}
				else if (this.GetTransactionKind() == 3)
				{
					request.Append("<CustomerWalletQueryRq>\x0D\x0A");
					base.Encoder.WriteElement(request, "WalletEntryID", this.GetFieldValue(60));
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					request.Append("\x0D\x0A</CustomerWalletQueryRq>\x0D\x0A");
				}
			}
			else if (this.GetQBMSTransactionType() == 1)
			{
				if (this.GetTransactionKind() == 0)
				{
					// PaymentType and ScheduledBillingStatus come from extra fields looked up by
					// name, not from indexed request fields.
					request.Append("<CustomerScheduledBillingAddRq>\x0D\x0A");
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.WriteElement(request, this.GetFieldName(0x38), this.GetFieldValue(0x38));
					base.Encoder.WriteElement(request, "PaymentType", this.FindExtraFieldValue("PaymentType"));
					base.Encoder.WriteElement(request, this.GetFieldName(0x2e), this.GetFieldValue(0x2e));
					base.Encoder.WriteElement(request, this.GetFieldName(50), this.GetFieldValue(50));
					base.Encoder.WriteElement(request, this.GetFieldName(0x33), this.GetFieldValue(0x33));
					base.Encoder.WriteElement(request, this.GetFieldName(0x30), this.GetFieldValue(0x30));
					base.Encoder.WriteElement(request, "ScheduledBillingStatus", this.FindExtraFieldValue("ScheduledBillingStatus"));
					base.Encoder.WriteElement(request, this.GetFieldName(0x3a), this.GetFieldValue(0x3a));
					request.Append("\x0D\x0A</CustomerScheduledBillingAddRq>\x0D\x0A");
				}
				else if (this.GetTransactionKind() == 1)
				{
					request.Append("<CustomerScheduledBillingModRq>\x0D\x0A");
					base.Encoder.WriteElement(request, "ScheduledBillingID", this.GetFieldValue(60));
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.WriteElement(request, this.GetFieldName(0x38), this.GetFieldValue(0x38));
					base.Encoder.WriteElement(request, "PaymentType", this.FindExtraFieldValue("PaymentType"));
					base.Encoder.WriteElement(request, this.GetFieldName(0x2e), this.GetFieldValue(0x2e));
					base.Encoder.WriteElement(request, this.GetFieldName(50), this.GetFieldValue(50));
					base.Encoder.WriteElement(request, this.GetFieldName(0x33), this.GetFieldValue(0x33));
					// Modify sends field 47 where add sends field 48; the other fields match the
					// add message.
					base.Encoder.WriteElement(request, this.GetFieldName(0x2f), this.GetFieldValue(0x2f));
					base.Encoder.WriteElement(request, "ScheduledBillingStatus", this.FindExtraFieldValue("ScheduledBillingStatus"));
					base.Encoder.WriteElement(request, this.GetFieldName(0x3a), this.GetFieldValue(0x3a));
					request.Append("\x0D\x0A</CustomerScheduledBillingModRq>\x0D\x0A");
				}
				else if (this.GetTransactionKind() == 2)
				{
					request.Append("<CustomerScheduledBillingDelRq>\x0D\x0A");
					base.Encoder.WriteElement(request, "ScheduledBillingID", this.GetFieldValue(60));
					base.Encoder.WriteElement(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					request.Append("\x0D\x0A</CustomerScheduledBillingDelRq>\x0D\x0A");
				}
				else if (this.GetTransactionKind() == 3)
				{
					// The query selects the schedule whose ScheduledBillingID equals field 60,
					// using a single Equals expression.
					request.Append("<CustomerScheduledBillingQueryRq>\x0D\x0A");
					request.Append("  <RelativeExpr>\x0D\x0A");
					base.Encoder.WriteElement(request, "RelativeOp", "Equals");
					base.Encoder.WriteElement(request, "Name", "ScheduledBillingID");
					base.Encoder.WriteElement(request, "Value", this.GetFieldValue(60));
					request.Append("\x0D\x0A  </RelativeExpr>\x0D\x0A");
					request.Append("\x0D\x0A</CustomerScheduledBillingQueryRq>\x0D\x0A");
				}
			}
			else
			{
				throw new CodedException(0x251, "Invalid QBMSTransactionType. See help for valid values.");
			}
			request.Append("");
			// For queries the customer's fields are cleared before the request is sent.
			if (this.GetTransactionKind() == 3)
			{
				this.customer.ClearFields();
			}
			this.SetRequestContentType("application/x-qbmsxml");
			base.SetRequestBody(request.GetText());
			this.RunGatewayCall();
			this.SetSlashDelimitedField(this.response.GetData());
			// A comma is added only when an AVS result already exists, so the earlier value and
			// the AVSZip value end up comma-separated.
			if (this.LengthOf(this.response.GetAvsResult()) > 0)
			{
				this.response.AvsResult.Append(",");
			}
			try
			{
				// A missing AVSZip path throws CodedException, which is ignored, leaving the AVS
				// result as it was.
				this.response.AvsResult.Append(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/AVSZip"));
			}
			catch (CodedException)
			{
			}
			// Wallet replies give the WalletEntryID as the transaction id. Billing queries give
			// both ids from the ScheduledBilling element, and other billing replies give only the
			// subscription id. A lookup that throws leaves the id unchanged.
			try
			{
				if (this.GetQBMSTransactionType() == 0)
				{
					this.response.SetTransactionId(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/WalletEntryID"));
				}
				else if (this.GetTransactionKind() == 3)
				{
					this.response.SetSubscriptionId(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/ScheduledBilling/ScheduledBillingID"));
					this.response.SetTransactionId(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/ScheduledBilling/WalletEntryID"));
				}
				else
				{
					this.response.SetSubscriptionId(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/ScheduledBillingID"));
				}
			}
			catch (CodedException)
			{
			}
			return result;
		}

		/// <summary>
		/// When the gateway URL ends with "evolvcc.dll" in any case, appends a recurring-payment
		/// action chosen by kind, defaulting to add. It then posts the mapped form fields and
		/// parses record 1 of the reply.
		/// </summary>
		private int ConfigureLibraryEntryPoint()
		{
			int result = 0;
			TextBuffer sq = new TextBuffer();
			sq.Set(base.GetGatewayUrl());
			// Lowercasing is only for the suffix test. On a match the buffer is reset to the
			// stored URL before the action is appended; otherwise the lowercased URL is what gets
			// stored back.
			sq.ToLowerCase();
			if (sq.EndsWith("evolvcc.dll"))
			{
				sq.Set(base.GetGatewayUrl());
				if (this.GetTransactionKind() == 1)
				{
					sq.Append("?SJAPI_RecurringPaymentEdit");
				}
				else if (this.GetTransactionKind() == 2)
				{
					sq.Append("?SJAPI_RecurringPaymentDelete");
				}
				else if (this.GetTransactionKind() == 3)
				{
					sq.Append("?SJAPI_RecurringPaymentRequest");
				}
				else
				{
					sq.Append("?SJAPI_RecurringPaymentAdd");
				}
			}
			base.SetGatewayUrl(sq.GetText());
			this.MapRequestFields(false);
			// Track data is sent only when IsNothingToSend is true and the card is not keyed, with
			// one leading "%" removed.
			if (this.IsNothingToSend() && !this.card.IsKeyed())
			{
				sq.Clear();
				sq.Set(this.card.GetMagneticStripe());
				if (sq.StartsWith("%"))
				{
					sq.RemoveStart(1);
				}
				this.AddFormField("Trackdata", sq.GetText());
			}

			if (this.LengthOf(GetTerminalId()) > 0)
			{
				this.AddFormField("szDeveloperSerialNumber", GetTerminalId());
			}
			this.RunFallbackCall();
			this.ParseStatusIndex(1);
			return result;
		}

		/// <summary>
		/// For queries the CRLF-separated reply has a header line, split into ResponseFieldPaths,
		/// followed by one line per record. The requested record is split into RecordFieldPaths at
		/// offset 20. Any other kind is parsed as a single comma-delimited reply.
		/// </summary>
		private int ParseStatusIndex(int index)
		{
			int result = 0;
			this.FormKeys.Clear();
			if (this.GetTransactionKind() == 3)
			{
				StringTokenizer tokens = new StringTokenizer();
				tokens.SetSource(this.response.GetData(), "\x0D\x0A");
				this.SplitFields(this.ResponseFieldPaths, tokens.NextToken(), ',', true);
				// Valid indexes run from 1 to the count parsed as the response text, so this check
				// must come after the header split. For index 3, the loop skips records 1 and 2
				// and the next token is record 3.
				if (index <= 0 || index > this.response.Text.ToInt())
				{
					throw new CodedException(0x251, "SkipJackStatusIndex is out of range. It must be a value between 1 and the value returned via ResponseText.");
				}
				this.FormKeys.Clear();
				for (int i = 1; i < index; i++)
				{
					tokens.NextToken();
				}
				this.SplitFieldsWithOffset(base.RecordFieldPaths, tokens.NextToken(), ',', true, 20);
			}
			else
			{
				this.SetDelimitedField(this.response.GetData(), ',', true);
			}
			this.UpdateOverrideFlag();
			return result;
		}

		/// <summary>
		/// Rewrites the gateway URL to a service endpoint chosen by kind and posts the form. For
		/// queries the reply is XML; otherwise it is plain or HTML text. The response is marked
		/// approved when a subscription id longer than one character comes back.
		/// </summary>
		private int BuildServiceUrl()
		{
			int result = 0;
			TextBuffer sq = new TextBuffer();
			sq.Set(base.GetGatewayUrl());
			sq.Trim();
			int num;
			int num3;
			if (this.GetTransactionKind() == 3)
			{
				this.AddFormField(this.GetFieldName(0), this.GetFieldValue(0));
				this.AddFormField(this.GetFieldName(1), this.GetFieldValue(1));
				this.AddFormField(this.GetFieldName(60), this.GetFieldValue(60));
				// The URL is cut just before any existing "recurring.asmx" so the endpoint is not
				// appended twice, and a slash is ensured before the action name.
				num = sq.IndexOf("recurring.asmx");
				if (num != -1)
				{
					sq.Slice(0, num);
				}
				if (!sq.EndsWith("/"))
				{
					sq.Append("/");
				}
				sq.Append("recurring.asmx/");
				sq.Append(base.ActionNames.GetItemText(this.GetTransactionKind()));
			}
			else
			{
				// When HasCardOrBillingData is true the card is cleared. If the extra "Type" field
				// is "CC", it is also replaced by an account-type name, item 1 for account type 1
				// and item 0 otherwise.
				if (this.HasCardOrBillingData())
				{
					this.card.Clear();
				}
				int index = 0;
				index = base.ExtraFieldNames.IndexOfItem("Type");
				if (this.HasCardOrBillingData() && (CompareOrdinal(this.GetExtraFieldValue(index), "CC") == 0))
				{
					if (this.bankAccount.GetAccountType() == 1)
					{
						this.ExtraFieldValues.SetItem(index, base.AccountTypes.GetItemText(1));
					}
					else
					{
						this.ExtraFieldValues.SetItem(index, base.AccountTypes.GetItemText(0));
					}
				}

				// Renaming request field 50 has to happen before MapRequestFields, which reads the
				// field names when building the form.
				if (this.GetTransactionKind() == 1)
				{
					base.RequestFields.SetItem(50, "NextProcessDate");
				}
				else
				{
					base.RequestFields.SetItem(50, "StartDate");
				}
				this.MapRequestFields(false);
				if (this.LengthOf(this.FindExtraFieldValue("RURL")) == 0)
				{
					this.AddFormField("RURL", "");
				}

				// Everything after ".com" is dropped. If ".com" starts at index 20, Slice(0, 24)
				// keeps the host through the "m".
				num3 = sq.IndexOf(".com");
				if (num3 != -1)
				{
					sq.Slice(0, num3 + 4);
				}
				if (!sq.EndsWith("/"))
				{
					sq.Append("/");
				}

				sq.Append("billing/transactioncentral/");
				sq.Append(base.ActionNames.GetItemText(this.GetTransactionKind()));

			}
			base.SetGatewayUrl(sq.GetText());
			this.RunFallbackCall();
			if (this.GetTransactionKind() == 3)
			{
				// Query replies fill both the profile fields and the record fields at offset 20,
				// the same offset ParseStatusIndex uses.
				this.ParseXmlFields(this.ResponseFieldPaths, this.response.GetData(), "/RecurringProfile/");
				this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, this.response.GetData(), "/RecurringProfile/", 20);
			}
			else
			{
				MarkupParser parser = new MarkupParser(null, new object());
				TextBuffer content = new TextBuffer();
				// A reply containing "html" is parsed as a tree and only the /html/body text is
				// kept. A parse failure is rethrown as CodedException 0x201.
				if (this.response.Data.Contains("html"))
				{
					try
					{
						parser.SetBuildTree(true);
						parser.WriteString(this.response.GetData());
						parser.ValidatePath("/html/body");
						content.Set(parser.GetCurrentValue());
					}
					catch (CodedException)
					{
						throw new CodedException(0x201, "Unable to parse response: Invalid XML");
					}
				}
				else
				{
					content.Set(this.response.GetData());
				}
				this.SetPrimaryField(content.GetText());
				this.UpdateOverrideFlag();
			}
			if (this.LengthOf(this.response.GetSubscriptionId()) > 1)
			{
				this.response.SetApproved(true);
			}

			return result;
		}

		/// <summary>
		/// For kind 0, sets the command field 54 to "check:sale" or "sale", adds card-present
		/// fields for a card that is not keyed, and when a hash secret exists adds a signed UMhash.
		/// After the call it checks any UMresponseHash against the secret.
		/// </summary>
		private int ApplyUmSecurityHash()
		{
			int result = 0;
			TextBuffer hashField = new TextBuffer();
			if (GetTransactionKind() == 0)
			{
				if (this.HasCardOrBillingData())
				{
					this.AddFormField(this.GetFieldName(0x36), "check:sale");
				}
				else
				{
					this.AddFormField(this.GetFieldName(0x36), "sale");
				}
			}
			this.MapRequestFields(false);
			if (!this.card.IsKeyed())
			{
				this.AddFormField("UMcardpresent", "true");
				if (this.LengthOf(this.FindExtraFieldValue("UMtermtype")) > 0)
				{
					this.AddFormField("UMtermtype", this.FindExtraFieldValue("UMtermtype"));
				}
				// An entry data source of 6 adds the contactless flag; this is checked only for
				// cards that are not keyed.
				if (this.card.GetEntryDataSource() == 6)
				{
					this.AddFormField("UMcontactless", "yes");
				}
			}
			if (this.LengthOf(GetHashSecret()) > 0)
			{
				TextBuffer seed = new TextBuffer();
				DateValue now = new DateValue();
				now.GetDateTime();
				// The seed is the current time formatted with an empty pattern. It is both hashed
				// and sent in clear, so the reply can be checked against it.
				seed.Set(now.Format(""));
				HashBuilder hash = new HashBuilder();
				// The MD5 input is command:secret:amount:invoice:seed, and the field sent is "m/"
				// + seed + "/" + hex digest + "/y".
				hash.SetText(this.GetFieldValue(0x36));
				hash.AppendText(":");
				hash.AppendText(GetHashSecret());
				hash.AppendText(":");
				hash.AppendText(this.GetTransactionAmount());
				hash.AppendText(":");
				hash.AppendText(this.GetInvoiceNumber());
				hash.AppendText(":");
				hash.AppendText(seed.GetText());
				hash.ComputeMd5();
				hash.EncodeHex();
				hashField.Clear();
				hashField.Set("m/");
				hashField.Append(seed.GetText());
				hashField.Append("/");
				hashField.Append(hash.GetText());
				hashField.Append("/y");
				this.AddFormField("UMhash", hashField.GetText());
			}
			RunFallbackCall();
			SetPrimaryField(response.GetData());
			response.WriteFields();

			TextBuffer responseHash = new TextBuffer();
			responseHash.Clear();
			responseHash.Set(GetProperty("UMresponseHash"));
			// Verification runs only when both a secret and a response hash are present; otherwise
			// the reply is accepted as parsed.
			if (this.LengthOf(GetHashSecret()) > 0 && responseHash.GetLength() > 0)
			{
				HashBuilder expected = new HashBuilder();
				responseHash.Trim();
				StringTokenizer parts = new StringTokenizer();
				// The response hash is split on "/" and its tokens are read in order: the
				// algorithm letter, then the seed, then the expected digest.
				parts.SetSource(responseHash.GetText(), "/");
				hashField.Set(parts.NextToken());
				// The digest input is secret:UMresult:transaction id:seed. Letter "m" selects MD5
				// and "s" SHA-1, and any other letter throws 519.
				expected.SetText(GetHashSecret());
				expected.AppendText(":");
				expected.AppendText(GetProperty("UMresult"));
				expected.AppendText(":");
				expected.AppendText(response.GetTransactionId());
				expected.AppendText(":");
				expected.AppendText(parts.NextToken());
				if (CompareOrdinal(hashField.GetText(), "m") == 0)
				{
					expected.ComputeMd5();
					expected.EncodeHex();
				}
				else if (CompareOrdinal(hashField.GetText(), "s") == 0)
				{
					expected.ComputeSha1();
					expected.EncodeHex();
				}
				else
				{
					throw new CodedException(519, "Invalid Response hash algorithm returned.");
				}
				// A digest that differs from the third token throws 593 after the response fields
				// have already been parsed.
				if (CompareOrdinal(expected.GetText(), parts.NextToken()) != 0)
					throw new CodedException(593, "Computed hash does not match the hash value returned in the response.");
			}
		
			return result;
		}

	}
}
