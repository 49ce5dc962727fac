namespace PaymentGateway
{
	internal sealed class CardPaymentGateway : CreditCardGateway
	{
		private IAuthErrorEvents errorEvents = null;

		public CardPaymentGateway(object A, object B) : base(A, B)
		{
			qt = true;
			//only keep the owner when it can raise events
			if (A is IAuthErrorEvents)
			{
				this.errorEvents = (IAuthErrorEvents)A;
			}
			try {
				ResetState2();
			} catch (CodedException) {}
		}

		public override void ProcessOptions(string A, bool[] B)
		{
			this.arr.w(A);
		}

		public override void FireError(int A, string B)
		{
			if (this.errorEvents != null) this.errorEvents.FireError(A, B);
		}

		public override void ProcessForm(string A, string B, string C, string D, string E, bool F)
		{
			try
			{
				base.G(A, B);
			}
			catch (CodedException)
			{}
		}

		public override int SetGatewayNumber(int A)
		{
			int result = 0;
			base.ExecuteStep(A, true);
			((PaymentMessage)this).SetMerchantId(this.Primary.N());
			if (b(this.Backlog.GetItemText(4), "NULL") != 0)
			{
				((PaymentMessage)this).SetCurrencyCode(this.Backlog.GetItemText(4));
			}
			if ((A > 0) && (b(this.Backlog.GetItemText(1), "True") != 0))
			{
				base.SetGatewayNumber(0);
				throw new CodedException(0x251, "Retail is not supported by this gateway.");
			}
			return result;
		}

		public void SetCardReader(CardCore A)
		{
			this.CardData = new CardData(A);
		}

		public void ResetState2()
		{
			base.ResetState();

			this.cardPresent = true;

			this.sR.s();

			this.DebitCardData.s();

			this.arn.s();

			this.sd.s();

			this.CardPresent = true;
			this.sT.s();

		}

		protected internal override string ResolveField(IParameterSource A)
		{
			if (A.V("CardEncrypted"))
			{
				if (A.i())
				{
					return (((CardCore)this.CardData).r() ? "True" : "False");
				}
				this.CardData.N(A.t());
				return "";
			}

			if (A.V("CardPresent"))
			{
				if (A.i())
				{
					return (this.CardPresent ? "True" : "False");
				}
				this.CardPresent = A.t(); 
				return "";
			}

			if (A.V("CardType"))
			{
				if (A.i())
				{
					return this.GetFieldValue(8);
				}
				this.CardData.r(A.W());
				return "";
			}

			if (A.V("DebitKSN"))
			{
				if (A.i())
				{
					return this.NI();
				}
				this.Cx(A.E());
				return "";
			}

			if (A.V("DebitPIN"))
			{
				if (A.i())
				{
					return this.NQ();
				}
				this.Ct(A.E());
				return "";
			}

			if (A.V("TerminalType"))
			{
				if (A.i())
				{
					return this.aO();
				}
				this.tP(A.E());
				return "";
			}

			if (A.V("TerminalCapability"))
			{
				if (A.i())
				{
					return this.aC();
				}
				this.tF(A.E());
				return "";
			}


			if (A.V("BluePayKSN"))
			{
				if (A.i())
				{
					return this.ar();
				}
				this.tY(A.E());
				return "";
			}

			if (A.V("BluePayPreEncryptedTrackLength"))
			{
				if (A.i())
				{
					return this.aD();
				}
				this.tN(A.E());
				return "";
			}

			if (A.V("LitleCardholderID"))
			{
				if (A.i())
				{
					return this.aU();
				}
				this.tQ(A.E());
				return "";
			}

			return base.ResolveField(A);
		}


	}
}
