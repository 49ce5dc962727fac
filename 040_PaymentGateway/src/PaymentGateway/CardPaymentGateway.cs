/*
 * A card-present variant of the credit card gateway that turns SSL on, resets its retail fields at
 * construction and forwards errors to its owner when the owner can raise them. Named settings
 * reach ResolveField, which reads or writes card, debit and terminal values and hands any other
 * name to the base class. SetGatewayNumber runs the base step, copies the endpoint and currency
 * from the field formats, then refuses a positive number unless retail is allowed.
 */
namespace PaymentGateway
{
	internal sealed class CardPaymentGateway : CreditCardGateway
	{
		/// <summary>
		/// Stays null when the owner does not implement IAuthErrorEvents, which makes FireError do
		/// nothing.
		/// </summary>
		private IAuthErrorEvents errorEvents = null;

		public CardPaymentGateway(object owner, object target) : base(owner, target)
		{
			sslEnabled = true;
			//only keep the owner when it can raise events
			if (owner is IAuthErrorEvents)
			{
				this.errorEvents = (IAuthErrorEvents)owner;
			}
			// A CodedException raised by the reset is discarded, so construction still completes.
			try {
				ResetRetailState();
			} catch (CodedException) {}
		}

		public override void OnStatusLine(string options, bool[] flags)
		{
			this.statusLine.Set(options);
		}

		public override void FireError(int code, string description)
		{
			if (this.errorEvents != null) this.errorEvents.FireError(code, description);
		}

		/// <summary>
		/// A CodedException from SetCookie is swallowed, so one rejected cookie does not stop the
		/// caller.
		/// </summary>
		public override void OnSetCookie(string name, string value, string arg3, string arg4, string arg5, bool flag)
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
			// The base step runs before the endpoint and field formats are read below.
			base.ExecuteStep(value, true);
			((PaymentMessage)this).SetGatewayUrl(this.Endpoint.GetText());
			// The ordinal comparison matches only the exact text "NULL", so "null" would still be
			// copied as the currency code.
			if (CompareOrdinal(this.FieldFormats.GetItemText(4), "NULL") != 0)
			{
				((PaymentMessage)this).SetCurrencyCode(this.FieldFormats.GetItemText(4));
			}
			// Zero or negative values never throw; for example, value 3 with item 1 equal to
			// "False" first resets the number to 0 through the base class, then throws.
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

		/// <summary>
		/// Clears the base state first, then marks the gateway as retail and card-present and
		/// empties the debit, cardholder and terminal fields.
		/// </summary>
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

		/// <summary>
		/// Names are tested in order and the first match wins; a query returns the current value as
		/// text, while a set applies the value and returns an empty string.
		/// </summary>
		protected internal override string ResolveField(IParameterSource setting)
		{
			if (setting.HasName("CardEncrypted"))
			{
				if (setting.IsQuery())
				{
					return (this.CardData.IsEncrypted() ? "True" : "False");
				}
				this.CardData.SetEncrypted(setting.GetBool());
				return "";
			}

			if (setting.HasName("CardPresent"))
			{
				if (setting.IsQuery())
				{
					return (this.CardPresent ? "True" : "False");
				}
				this.CardPresent = setting.GetBool(); 
				return "";
			}

			if (setting.HasName("CardType"))
			{
				if (setting.IsQuery())
				{
					// A query reads field 8, while a set goes to CardData.
					return this.GetFieldValue(8);
				}
				this.CardData.SetCardType(setting.GetInt());
				return "";
			}

			if (setting.HasName("DebitKSN"))
			{
				if (setting.IsQuery())
				{
					return this.GetDebitKSN();
				}
				this.SetDebitKSN(setting.GetValue());
				return "";
			}

			if (setting.HasName("DebitPIN"))
			{
				if (setting.IsQuery())
				{
					return this.GetDebitPIN();
				}
				this.SetDebitPIN(setting.GetValue());
				return "";
			}

			if (setting.HasName("TerminalType"))
			{
				if (setting.IsQuery())
				{
					return this.GetTerminalType();
				}
				this.SetTerminalType(setting.GetValue());
				return "";
			}

			if (setting.HasName("TerminalCapability"))
			{
				if (setting.IsQuery())
				{
					return this.GetTerminalCapability();
				}
				this.SetTerminalCapability(setting.GetValue());
				return "";
			}


			if (setting.HasName("BluePayKSN"))
			{
				if (setting.IsQuery())
				{
					return this.GetBluePayKSN();
				}
				this.SetBluePayKSN(setting.GetValue());
				return "";
			}

			if (setting.HasName("BluePayPreEncryptedTrackLength"))
			{
				if (setting.IsQuery())
				{
					return this.GetBluePayPreEncryptedTrackLength();
				}
				this.SetBluePayPreEncryptedTrackLength(setting.GetValue());
				return "";
			}

			if (setting.HasName("LitleCardholderID"))
			{
				if (setting.IsQuery())
				{
					return this.GetLitleCardholderID();
				}
				this.SetLitleCardholderID(setting.GetValue());
				return "";
			}

			return base.ResolveField(setting);
		}


	}
}
