namespace PaymentGateway
{
	using System;
	
	using System.Windows.Forms;
	
	internal sealed partial class GatewayClient : GatewayFieldMap
	{
		private int BuildRecurringRequest()
		{
			int result = 0;
			{
				TextBuffer request = new TextBuffer();

				request.E("<REQUEST KEY=\"");
				request.E(GetSecretKey());
				request.E("\" PROTOCOL=\"1\" FMT=\"1\" ENCODING=\"0\">\x0D\x0A");
				request.E("<TRANSACTION>\x0D\x0A");
				request.E("<FIELDS>\x0D\x0A");

				base.Encoder.s(request, "TERMINAL_ID", GetTerminalId());
				base.Encoder.s(request, "VERBOSE_RESPONSE", "1");
				base.Encoder.s(request, "SERVICE_TYPE", "CLIENT");
				base.Encoder.s(request, "SERVICE_FORMAT", (IsNothingToSend()) ? "1020" : "1010");
				base.Encoder.s(request, "SERVICE", "RECUR");

				TextBuffer entryMode = new TextBuffer();
				if (!IsNothingToSend())
				{
					entryMode.w("3");
				}
				else if (((CardCore)card).J())
				{
					entryMode.w("2");
				}
				else
				{
					entryMode.w("1");
				}
				if (transactionKind() == 0 || transactionKind() == 1) AppendField(request, "ENTRY_MODE", entryMode.N());

				int num;
				for (num = 0; num < base.RequestFields.GetCount(); num++)
				{
					if (this.x(this.GetFieldValue(num)) != 0 && (num != 0))
					{
						if (num == 2)
						{
							this.AppendField(request, this.GetFieldName(num), this.FormatExpirationDate(2));
						}
						else if ((num == 9) || (num == 10))
						{
							if (this.x(this.GetFieldValue(num)) > 0)
							{
								HashBuilder hash = new HashBuilder();
								this.card.O = true;
								this.card.p(this.GetFieldValue(num));
								hash.w(this.GetFieldValue(num));
								hash.d();
								this.AppendField(request, this.GetFieldName(num), hash.N());
								this.card.O = false;
							}
						}
						else if ((num == 0x31) && (this.x(this.GetFieldValue(0x31)) > 0))
						{
							this.AppendField(request, "SCHEDULE_TYPE", "END_AFTER_COUNT");
							this.AppendField(request, this.GetFieldName(num), this.GetFieldValue(num));
						}
						else if ((num == 0x33) && (this.x(this.GetFieldValue(0x33)) > 0) && (this.x(this.GetFieldValue(0x31)) == 0))
						{
							this.AppendField(request, "SCHEDULE_TYPE", "END_AFTER_DATE");
							this.AppendField(request, this.GetFieldName(num), this.GetFieldValue(num));
						}
						else if (b(this.GetFieldName(num), "NULL") != 0)
						{
							this.AppendField(request, this.GetFieldName(num), this.GetFieldValue(num));
						}
					}
				}

				this.AppendField(request, "FREQUENCY_DATE", vendor2());
				this.AppendField(request, "FREQUENCY_MONTH", channel2());
				this.AppendField(request, "ACCOUNT", HasCardOrBillingData() ? "ACH" : "CC");
				
				if ( frequencyText.tv(":") ) {
					int pos = frequencyText.tE(':');
					TextBuffer day = new TextBuffer();

					day.w( frequencyText.N() );
					
					// get day segment
					day.a(0, pos);

					request.E("<FREQUENCY_DAY TYPE=\"");
					request.E(frequencyText.tX(pos+1));
					request.E("\">");
					request.E(day.N());
					request.E("</FREQUENCY_DAY>");
					
				} else {
					this.AppendField(request, "FREQUENCY_DAY", location());
				}

				for (num = 0; num < this.GetResponseCount(); num++)
				{
					this.AppendField(request, ((PaymentMessage)this).GetResponseKey(num), base.GetResponseValue(num));
				}
				request.E("</FIELDS>\x0D\x0A");
				request.E("</TRANSACTION>\x0D\x0A");
				request.E("</REQUEST>");
				base.xU(request.M());
				this.RunGatewayCall();
				this.SetSlashDelimitedField(this.response.GetQuantity());
			}
			return result;
		}

		private int AppendField(TextBuffer buffer, string name, string value)
		{
			int result = 0;
			if (this.E(value, "REMOVE") == 0)
			{
				buffer.E("<");
				buffer.E(name);
				buffer.E(" ACTION=\"REMOVE\"></");
				buffer.E(name);
				buffer.E(">");
			}
			else
			{
				base.Encoder.s(buffer, name, value);
			}
			return result;
		}

		private int StoreResponseFields()
		{
			int result = 0;
			this.MapRequestFields(false);
			this.RunFallbackCall();
			TextBuffer content = new TextBuffer();
			content.w(this.response.GetQuantity());
			base.Encoder.af(content);
			this.SetPrimaryField(content.N());
			if (this.transactionKind() == 3)
			{
				TextBuffer expiry = new TextBuffer();
				expiry.w(base.GetProperty("exp"));
				this.OnFieldParsed(0x1e, expiry.tX(3));
				expiry.a(0, 2);
				this.OnFieldParsed(0x1d, expiry.N());
			}
			return result;
		}

		private int BuildQbmsXmlRequest()
		{
			int result = 0;
			if (this.x(this.customer.GetId()) == 0)
			{
				throw new CodedException(0x251, "The CustomerId property is required for this gateway.");
			}
			ValueList dateParts = new ValueList();
			TextBuffer timestamp = new TextBuffer();
			base.WriteFixedFields(dateParts, true, true);
			timestamp.E(dateParts.GetItemText(0));
			timestamp.E("-");
			timestamp.E(dateParts.GetItemText(1));
			timestamp.E("-");
			timestamp.E(dateParts.GetItemText(2));
			timestamp.E("\'T\'");
			timestamp.E(dateParts.GetItemText(3));
			timestamp.E(":");
			timestamp.E(dateParts.GetItemText(4));
			timestamp.E(":");
			timestamp.E(dateParts.GetItemText(5));
			TextBuffer request = new TextBuffer();
			request.E("<?xml version=\"1.0\"?>\x0D\x0A");
			request.E("<?qbmsxml version=\"4.5\"?>\x0D\x0A");
			request.E("");
			request.E("<SignonMsgsRq>\x0D\x0A");
			request.E("<SignonDesktopRq>\x0D\x0A");
			base.Encoder.s(request, "ClientDateTime", timestamp.N());
			base.Encoder.s(request, this.GetFieldName(0), this.GetFieldValue(0));
			base.Encoder.s(request, this.GetFieldName(1), this.GetFieldValue(1));
			request.E("");
			if (this.qbmsType() == 0)
			{
				if (this.HasCardOrBillingData())
				{
					if (this.transactionKind() == 0)
					{
						request.E("<CustomerCheckWalletAddRq>\x0D\x0A");
						base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						base.Encoder.s(request, this.GetFieldName(14), this.GetFieldValue(14));
						base.Encoder.s(request, this.GetFieldName(13), this.GetFieldValue(13));
						if (this.bankAccount.GetClass() == 1)
						{
							request.E("\r\n  <BusinessPaymentInfo>\x0D\x0A");
							base.Encoder.s(request, "BusinessDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.s(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.s(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.E("\r\n  </BusinessPaymentInfo>\r\n");
						}
						else
						{
							request.E("\r\n  <PersonalPaymentInfo>\x0D\x0A");
							base.Encoder.s(request, "PersonalDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.s(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.s(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.E("\r\n  </PersonalPaymentInfo>\r\n");
						}
						base.Encoder.s(request, this.GetFieldName(0x22), this.GetFieldValue(0x22));
						request.E("\x0D\x0A</CustomerCheckWalletAddRq>\x0D\x0A");
					}
					else if (this.transactionKind() == 1)
					{
						request.E("<CustomerCheckWalletModRq>\x0D\x0A");
						base.Encoder.s(request, "WalletEntryID", this.GetFieldValue(60));
						base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						base.Encoder.s(request, this.GetFieldName(14), this.GetFieldValue(14));
						base.Encoder.s(request, this.GetFieldName(13), this.GetFieldValue(13));
						if (this.bankAccount.GetClass() == 1)
						{
							request.E("\r\n  <BusinessPaymentInfo>\x0D\x0A");
							base.Encoder.s(request, "BusinessDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.s(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.s(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.E("\r\n  </BusinessPaymentInfo>\r\n");
						}
						else
						{
							request.E("\r\n  <PersonalPaymentInfo>\x0D\x0A");
							base.Encoder.s(request, "PersonalDebitAccountType", this.GetFieldValue(0x10));
							base.Encoder.s(request, this.GetFieldName(0x19), this.GetFieldValue(0x19));
							base.Encoder.s(request, this.GetFieldName(0x1a), this.GetFieldValue(0x1a));
							request.E("\r\n  </PersonalPaymentInfo>\r\n");
						}
						base.Encoder.s(request, this.GetFieldName(0x22), this.GetFieldValue(0x22));
						request.E("\x0D\x0A</CustomerCheckWalletModRq>\x0D\x0A");
					}
					else if (this.transactionKind() == 2)
					{
						request.E("<CustomerCheckWalletDelRq>\x0D\x0A");
						base.Encoder.s(request, "WalletEntryID", this.GetFieldValue(60));
						base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						request.E("\x0D\x0A</CustomerCheckWalletDelRq>\x0D\x0A");
					}
					else if (this.transactionKind() == 3)
					{
						request.E("<CustomerWalletQueryRq>\x0D\x0A");
						base.Encoder.s(request, "WalletEntryID", this.GetFieldValue(60));
						base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
						request.E("\x0D\x0A</CustomerWalletQueryRq>\x0D\x0A");
					}
				}
				else if (this.transactionKind() == 0)
				{
					request.E("<CustomerCreditCardWalletAddRq>\x0D\x0A");
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.s(request, this.GetFieldName(4), this.GetFieldValue(4));
					base.Encoder.s(request, this.GetFieldName(2), this.GetFieldValue(2));
					base.Encoder.s(request, this.GetFieldName(3), this.GetFieldValue(3));
					base.Encoder.s(request, this.GetFieldName(7), this.GetFieldValue(7));
					base.Encoder.s(request, this.GetFieldName(0x1b), this.GetFieldValue(0x1b));
					base.Encoder.s(request, this.GetFieldName(0x1d), this.GetFieldValue(0x1d));
					base.Encoder.s(request, this.GetFieldName(30), this.GetFieldValue(30));
					base.Encoder.s(request, this.GetFieldName(0x1f), this.GetFieldValue(0x1f));
					request.E("\x0D\x0A</CustomerCreditCardWalletAddRq>\x0D\x0A");
				}
				else if (this.transactionKind() == 1)
				{
					request.E("<CustomerCreditCardWalletModRq>\x0D\x0A");
					base.Encoder.s(request, "WalletEntryID", this.GetFieldValue(60));
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.s(request, this.GetFieldName(2), this.GetFieldValue(2));
					base.Encoder.s(request, this.GetFieldName(3), this.GetFieldValue(3));
					base.Encoder.s(request, this.GetFieldName(7), this.GetFieldValue(7));
					base.Encoder.s(request, this.GetFieldName(0x1b), this.GetFieldValue(0x1b));
					base.Encoder.s(request, this.GetFieldName(0x1d), this.GetFieldValue(0x1d));
					base.Encoder.s(request, this.GetFieldName(30), this.GetFieldValue(30));
					base.Encoder.s(request, this.GetFieldName(0x1f), this.GetFieldValue(0x1f));
					request.E("\x0D\x0A</CustomerCreditCardWalletModRq>\x0D\x0A");
				}
				else if (this.transactionKind() == 2)
				{
					request.E("<CustomerCreditCardWalletDelRq>\x0D\x0A");
					base.Encoder.s(request, "WalletEntryID", this.GetFieldValue(60));
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					request.E("\x0D\x0A</CustomerCreditCardWalletDelRq>\x0D\x0A");
				}
				else if (this.transactionKind() == 3)
				{
					request.E("<CustomerWalletQueryRq>\x0D\x0A");
					base.Encoder.s(request, "WalletEntryID", this.GetFieldValue(60));
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					request.E("\x0D\x0A</CustomerWalletQueryRq>\x0D\x0A");
				}
			}
			else if (this.qbmsType() == 1)
			{
				if (this.transactionKind() == 0)
				{
					request.E("<CustomerScheduledBillingAddRq>\x0D\x0A");
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.s(request, this.GetFieldName(0x38), this.GetFieldValue(0x38));
					base.Encoder.s(request, "PaymentType", this.FindResponseValue("PaymentType"));
					base.Encoder.s(request, this.GetFieldName(0x2e), this.GetFieldValue(0x2e));
					base.Encoder.s(request, this.GetFieldName(50), this.GetFieldValue(50));
					base.Encoder.s(request, this.GetFieldName(0x33), this.GetFieldValue(0x33));
					base.Encoder.s(request, this.GetFieldName(0x30), this.GetFieldValue(0x30));
					base.Encoder.s(request, "ScheduledBillingStatus", this.FindResponseValue("ScheduledBillingStatus"));
					base.Encoder.s(request, this.GetFieldName(0x3a), this.GetFieldValue(0x3a));
					request.E("\x0D\x0A</CustomerScheduledBillingAddRq>\x0D\x0A");
				}
				else if (this.transactionKind() == 1)
				{
					request.E("<CustomerScheduledBillingModRq>\x0D\x0A");
					base.Encoder.s(request, "ScheduledBillingID", this.GetFieldValue(60));
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					base.Encoder.s(request, this.GetFieldName(0x38), this.GetFieldValue(0x38));
					base.Encoder.s(request, "PaymentType", this.FindResponseValue("PaymentType"));
					base.Encoder.s(request, this.GetFieldName(0x2e), this.GetFieldValue(0x2e));
					base.Encoder.s(request, this.GetFieldName(50), this.GetFieldValue(50));
					base.Encoder.s(request, this.GetFieldName(0x33), this.GetFieldValue(0x33));
					base.Encoder.s(request, this.GetFieldName(0x2f), this.GetFieldValue(0x2f));
					base.Encoder.s(request, "ScheduledBillingStatus", this.FindResponseValue("ScheduledBillingStatus"));
					base.Encoder.s(request, this.GetFieldName(0x3a), this.GetFieldValue(0x3a));
					request.E("\x0D\x0A</CustomerScheduledBillingModRq>\x0D\x0A");
				}
				else if (this.transactionKind() == 2)
				{
					request.E("<CustomerScheduledBillingDelRq>\x0D\x0A");
					base.Encoder.s(request, "ScheduledBillingID", this.GetFieldValue(60));
					base.Encoder.s(request, this.GetFieldName(0x18), this.GetFieldValue(0x18));
					request.E("\x0D\x0A</CustomerScheduledBillingDelRq>\x0D\x0A");
				}
				else if (this.transactionKind() == 3)
				{
					request.E("<CustomerScheduledBillingQueryRq>\x0D\x0A");
					request.E("  <RelativeExpr>\x0D\x0A");
					base.Encoder.s(request, "RelativeOp", "Equals");
					base.Encoder.s(request, "Name", "ScheduledBillingID");
					base.Encoder.s(request, "Value", this.GetFieldValue(60));
					request.E("\x0D\x0A  </RelativeExpr>\x0D\x0A");
					request.E("\x0D\x0A</CustomerScheduledBillingQueryRq>\x0D\x0A");
				}
			}
			else
			{
				throw new CodedException(0x251, "Invalid QBMSTransactionType. See help for valid values.");
			}
			request.E("");
			if (this.transactionKind() == 3)
			{
				this.customer.ClearFields();
			}
			this.xA("application/x-qbmsxml");
			base.xU(request.M());
			this.RunGatewayCall();
			this.SetSlashDelimitedField(this.response.GetQuantity());
			if (this.x(this.response.GetName()) > 0)
			{
				this.response.Name.E(",");
			}
			try
			{
				this.response.Name.E(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/AVSZip"));
			}
			catch (CodedException)
			{
			}
			try
			{
				if (this.qbmsType() == 0)
				{
					this.response.SetVendor(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/WalletEntryID"));
				}
				else if (this.transactionKind() == 3)
				{
					this.response.SetCommodity(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/ScheduledBilling/ScheduledBillingID"));
					this.response.SetVendor(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/ScheduledBilling/WalletEntryID"));
				}
				else
				{
					this.response.SetCommodity(base.GetProperty("/QBMSXML/QBMSXMLMsgsRs/[1]/ScheduledBillingID"));
				}
			}
			catch (CodedException)
			{
			}
			return result;
		}

		private int ConfigureLibraryEntryPoint()
		{
			int result = 0;
			TextBuffer sq = new TextBuffer();
			sq.w(base.GetMerchantId());
			sq.Q();
			if (sq.N("evolvcc.dll"))
			{
				sq.w(base.GetMerchantId());
				if (this.transactionKind() == 1)
				{
					sq.E("?SJAPI_RecurringPaymentEdit");
				}
				else if (this.transactionKind() == 2)
				{
					sq.E("?SJAPI_RecurringPaymentDelete");
				}
				else if (this.transactionKind() == 3)
				{
					sq.E("?SJAPI_RecurringPaymentRequest");
				}
				else
				{
					sq.E("?SJAPI_RecurringPaymentAdd");
				}
			}
			base.SetMerchantId(sq.N());
			this.MapRequestFields(false);
			if (this.IsNothingToSend() && !((CardCore)this.card).J())
			{
				sq.s();
				sq.w(this.card.p());
				if (sq.G("%"))
				{
					sq.tY(1);
				}
				this.u("Trackdata", sq.N());
			}

			if (this.x(GetTerminalId()) > 0)
			{
				this.u("szDeveloperSerialNumber", GetTerminalId());
			}
			this.RunFallbackCall();
			this.ParseStatusIndex(1);
			return result;
		}

		private int ParseStatusIndex(int index)
		{
			int result = 0;
			this.FormKeys.Clear();
			if (this.transactionKind() == 3)
			{
				StringTokenizer tokens = new StringTokenizer();
				tokens.SetSource(this.response.GetQuantity(), "\x0D\x0A");
				this.SplitFields(this.ResponseFieldPaths, tokens.NextToken(), ',', true);
				if (index <= 0 || index > this.response.Url.W())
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
				this.SetDelimitedField(this.response.GetQuantity(), ',', true);
			}
			this.UpdateOverrideFlag();
			return result;
		}

		private int BuildServiceUrl()
		{
			int result = 0;
			TextBuffer sq = new TextBuffer();
			sq.w(base.GetMerchantId());
			sq.J();
			int num;
			int num3;
			if (this.transactionKind() == 3)
			{
				this.u(this.GetFieldName(0), this.GetFieldValue(0));
				this.u(this.GetFieldName(1), this.GetFieldValue(1));
				this.u(this.GetFieldName(60), this.GetFieldValue(60));
				num = sq.z("recurring.asmx");
				if (num != -1)
				{
					sq.a(0, num);
				}
				if (!sq.N("/"))
				{
					sq.E("/");
				}
				sq.E("recurring.asmx/");
				sq.E(base.ActionNames.GetItemText(this.transactionKind()));
			}
			else
			{
				if (this.HasCardOrBillingData())
				{
					this.card.J();
				}
				int index = 0;
				index = base.ResponseKeys.IndexOfItem("Type");
				if (this.HasCardOrBillingData() && (b(this.GetResponseValue(index), "CC") == 0))
				{
					if (this.bankAccount.GetType() == 1)
					{
						this.app.SetItem(index, base.AccountTypes.GetItemText(1));
					}
					else
					{
						this.app.SetItem(index, base.AccountTypes.GetItemText(0));
					}
				}

				if (this.transactionKind() == 1)
				{
					base.RequestFields.SetItem(50, "NextProcessDate");
				}
				else
				{
					base.RequestFields.SetItem(50, "StartDate");
				}
				this.MapRequestFields(false);
				if (this.x(this.FindResponseValue("RURL")) == 0)
				{
					this.u("RURL", "");
				}

				num3 = sq.z(".com");
				if (num3 != -1)
				{
					sq.a(0, num3 + 4);
				}
				if (!sq.N("/"))
				{
					sq.E("/");
				}

				sq.E("billing/transactioncentral/");
				sq.E(base.ActionNames.GetItemText(this.transactionKind()));

			}
			base.SetMerchantId(sq.N());
			this.RunFallbackCall();
			if (this.transactionKind() == 3)
			{
				this.ParseXmlFields(this.ResponseFieldPaths, this.response.GetQuantity(), "/RecurringProfile/");
				this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, this.response.GetQuantity(), "/RecurringProfile/", 20);
			}
			else
			{
				MarkupParser parser = new MarkupParser(null, new object());
				TextBuffer content = new TextBuffer();
				if (this.response.Quantity.tv("html"))
				{
					try
					{
						parser.SetBuildTree(true);
						parser.WriteString(this.response.GetQuantity());
						parser.ValidatePath("/html/body");
						content.w(parser.GetCurrentValue());
					}
					catch (CodedException)
					{
						throw new CodedException(0x201, "Unable to parse response: Invalid XML");
					}
				}
				else
				{
					content.w(this.response.GetQuantity());
				}
				this.SetPrimaryField(content.N());
				this.UpdateOverrideFlag();
			}
			if (this.x(this.response.GetCommodity()) > 1)
			{
				this.response.SetEnabled(true);
			}

			return result;
		}

		private int ApplyUmSecurityHash()
		{
			int result = 0;
			TextBuffer hashField = new TextBuffer();
			if (transactionKind() == 0)
			{
				if (this.HasCardOrBillingData())
				{
					this.u(this.GetFieldName(0x36), "check:sale");
				}
				else
				{
					this.u(this.GetFieldName(0x36), "sale");
				}
			}
			this.MapRequestFields(false);
			if (!((CardCore)this.card).J())
			{
				this.u("UMcardpresent", "true");
				if (this.x(this.FindResponseValue("UMtermtype")) > 0)
				{
					this.u("UMtermtype", this.FindResponseValue("UMtermtype"));
				}
				if (this.card.W() == 6)
				{
					this.u("UMcontactless", "yes");
				}
			}
			if (this.x(GetHashSecret()) > 0)
			{
				TextBuffer seed = new TextBuffer();
				DateValue now = new DateValue();
				now.GetDateTime();
				seed.w(now.Format(""));
				HashBuilder hash = new HashBuilder();
				hash.w(this.GetFieldValue(0x36));
				hash.E(":");
				hash.E(GetHashSecret());
				hash.E(":");
				hash.E(this.accountNumber());
				hash.E(":");
				hash.E(this.password());
				hash.E(":");
				hash.E(seed.N());
				hash.A();
				hash.T();
				hashField.s();
				hashField.w("m/");
				hashField.E(seed.N());
				hashField.E("/");
				hashField.E(hash.N());
				hashField.E("/y");
				this.u("UMhash", hashField.N());
			}
			RunFallbackCall();
			SetPrimaryField(response.GetQuantity());
			response.WriteFields();

			TextBuffer responseHash = new TextBuffer();
			responseHash.s();
			responseHash.w(GetProperty("UMresponseHash"));
			if (this.x(GetHashSecret()) > 0 && responseHash.F() > 0)
			{
				HashBuilder expected = new HashBuilder();
				responseHash.G();
				StringTokenizer parts = new StringTokenizer();
				parts.SetSource(responseHash.N(), "/");
				hashField.w(parts.NextToken());
				expected.w(GetHashSecret());
				expected.E(":");
				expected.E(GetProperty("UMresult"));
				expected.E(":");
				expected.E(response.GetVendor());
				expected.E(":");
				expected.E(parts.NextToken());
				if (b(hashField.N(), "m") == 0)
				{
					expected.A();
					expected.T();
				}
				else if (b(hashField.N(), "s") == 0)
				{
					expected.b();
					expected.T();
				}
				else
				{
					throw new CodedException(519, "Invalid Response hash algorithm returned.");
				}
				if (b(expected.N(), parts.NextToken()) != 0)
					throw new CodedException(593, "Computed hash does not match the hash value returned in the response.");
			}
		
			return result;
		}

	}
}
