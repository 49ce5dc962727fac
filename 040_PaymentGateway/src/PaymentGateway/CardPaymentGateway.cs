namespace PaymentGateway
{
	internal sealed class CardPaymentGateway : CreditCardGateway
	{
		private IAuthErrorEvents errorEvents = null;

		public CardPaymentGateway(object owner, object target) : base(owner, target)
		{
			sslEnabled = true;
			//only keep the owner when it can raise events
			if (owner is IAuthErrorEvents)
			{
				this.errorEvents = (IAuthErrorEvents)owner;
			}
			try {
				ResetRetailState();
			} catch (CodedException) {}
		}

		public override void ProcessOptions(string options, bool[] flags)
		{
			this.statusLine.Set(options);
		}

		public override void FireError(int code, string description)
		{
			if (this.errorEvents != null) this.errorEvents.FireError(code, description);
		}

		public override void ProcessForm(string name, string value, string arg3, string arg4, string arg5, bool flag)
		{
			try
			{
				base.SetCookie(name, value);
			}
			catch (CodedException)
			{}
		}

		public override int SetGatewayNumber(int value)
		{
			int result = 0;
			base.ExecuteStep(value, true);
			((PaymentMessage)this).SetMerchantId(this.Endpoint.GetText());
			if (CompareOrdinal(this.FieldFormats.GetItemText(4), "NULL") != 0)
			{
				((PaymentMessage)this).SetCurrencyCode(this.FieldFormats.GetItemText(4));
			}
			if ((value > 0) && (CompareOrdinal(this.FieldFormats.GetItemText(1), "True") != 0))
			{
				base.SetGatewayNumber(0);
				throw new CodedException(0x251, "Retail is not supported by this gateway.");
			}
			return result;
		}

		public void SetCardReader(CardCore card)
		{
			this.CardData = new CardData(card);
		}

		public void ResetRetailState()
		{
			base.ResetState();

			this.isRetail = true;

			this.debitKSN.Clear();

			this.debitPIN.Clear();

			this.litleCardholderID.Clear();

			this.terminalCapability.Clear();

			this.CardPresent = true;
			this.terminalType.Clear();

		}

		protected internal override string ResolveField(IParameterSource setting)
		{
			if (setting.V("CardEncrypted"))
			{
				if (setting.i())
				{
					return (this.CardData.IsEncrypted() ? "True" : "False");
				}
				this.CardData.SetEncrypted(setting.t());
				return "";
			}

			if (setting.V("CardPresent"))
			{
				if (setting.i())
				{
					return (this.CardPresent ? "True" : "False");
				}
				this.CardPresent = setting.t(); 
				return "";
			}

			if (setting.V("CardType"))
			{
				if (setting.i())
				{
					return this.GetFieldValue(8);
				}
				this.CardData.SetCardType(setting.W());
				return "";
			}

			if (setting.V("DebitKSN"))
			{
				if (setting.i())
				{
					return this.GetDebitKSN();
				}
				this.SetDebitKSN(setting.E());
				return "";
			}

			if (setting.V("DebitPIN"))
			{
				if (setting.i())
				{
					return this.GetDebitPIN();
				}
				this.SetDebitPIN(setting.E());
				return "";
			}

			if (setting.V("TerminalType"))
			{
				if (setting.i())
				{
					return this.GetTerminalType();
				}
				this.SetTerminalType(setting.E());
				return "";
			}

			if (setting.V("TerminalCapability"))
			{
				if (setting.i())
				{
					return this.GetTerminalCapability();
				}
				this.SetTerminalCapability(setting.E());
				return "";
			}


			if (setting.V("BluePayKSN"))
			{
				if (setting.i())
				{
					return this.GetBluePayKSN();
				}
				this.SetBluePayKSN(setting.E());
				return "";
			}

			if (setting.V("BluePayPreEncryptedTrackLength"))
			{
				if (setting.i())
				{
					return this.GetBluePayPreEncryptedTrackLength();
				}
				this.SetBluePayPreEncryptedTrackLength(setting.E());
				return "";
			}

			if (setting.V("LitleCardholderID"))
			{
				if (setting.i())
				{
					return this.GetLitleCardholderID();
				}
				this.SetLitleCardholderID(setting.E());
				return "";
			}

			return base.ResolveField(setting);
		}


	}
}
