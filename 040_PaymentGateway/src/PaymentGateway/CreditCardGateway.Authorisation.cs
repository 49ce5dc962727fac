namespace PaymentGateway {
	internal partial class CreditCardGateway : GatewayFieldConfigurator {

		protected internal int SendAuthorisation() {
			int r_value = 0;
			TextBuffer lsm_s_clean = new TextBuffer();
			int lsm_i_i, lsm_i_j;
			TextBuffer lsm_s_seed;
			DateValue lsm_obj_date;
			HashBuilder lsm_obj_HashData;
			TextBuffer lsm_s_sendData;
			StringTokenizer lsm_obj_responseData;

			if (allowPartialAuth)
				u("UMallowPartialAuth", "Yes");

			if (ab() == 3)
				CardData.J();
			else if (ab() == 5)
				this.SetCurrencyCode("");

			AddRequestFields(false);

			if (cardPresent) {
				u("UMcardpresent", "true");

				if (base.x(aO()) > 0)
					u("UMtermtype", aO());

				if (CardData.W() == 6)
					u("UMcontactless", "yes");

				if (base.x(GetFieldValue(12)) > 0 && base.x(GetFieldValue(11)) > 0) {
					lsm_s_clean.s();
					lsm_s_clean.w(GetFieldValue(11));
					lsm_s_clean.E(GetFieldValue(12));
					u("UMdukpt", lsm_s_clean.N());
				}
			}

			AddLevel2Fields(false);

			if (itemsBuffer.F() > 0) {
				lineItems.LoadLevel3Xml(itemsBuffer.N());

				for (lsm_i_i = 0; lsm_i_i < lineItems.GetLineItemCount(); lsm_i_i++) {
					for (lsm_i_j = 0; lsm_i_j < base.History.o(); lsm_i_j++) {
						if (base.x(this.GetLevel3FieldValue(lsm_i_i, lsm_i_j)) > 0) {
							lsm_s_clean.s();
							lsm_s_clean.w("UMline");
							lsm_s_clean.p(lsm_i_i + 1);
							lsm_s_clean.E(GetLevel3FieldName(lsm_i_j));
							u(lsm_s_clean.N(), this.GetLevel3FieldValue(lsm_i_i, lsm_i_j));
						}
					}
				}
			}

			if (base.x(GetHashSecret()) > 0) {
				lsm_s_seed = new TextBuffer();
				lsm_obj_date = new DateValue();

				lsm_obj_date.GetDateTime();
				lsm_s_seed.w(lsm_obj_date.Format(""));

				lsm_obj_HashData = new HashBuilder();
				lsm_obj_HashData.w(GetFieldValue(35));
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(GetHashSecret());
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(this.Q());
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(s());
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(lsm_s_seed.N());
				lsm_obj_HashData.A();
				lsm_obj_HashData.T();

				lsm_s_clean.s();
				lsm_s_clean.w("m/");
				lsm_s_clean.E(lsm_s_seed.N());
				lsm_s_clean.E("/");
				lsm_s_clean.E(lsm_obj_HashData.N());
				lsm_s_clean.E("/y");

				u("UMhash", lsm_s_clean.N());
			}

			ExecuteOrSend();
			AddNameValue(response.GetData());

			response.WriteFields();

			lsm_s_sendData = new TextBuffer();
			lsm_s_sendData.s();
			lsm_s_sendData.w(GetProperty("UMresponseHash"));

			if (base.x(GetHashSecret()) > 0 && lsm_s_sendData.F() > 0) {
				lsm_obj_HashData = new HashBuilder();

				lsm_s_sendData.G();
				lsm_obj_responseData = new StringTokenizer();
				lsm_obj_responseData.SetSource(lsm_s_sendData.N(), "/");
				lsm_s_clean.w(lsm_obj_responseData.NextToken());

				lsm_obj_HashData.w(GetHashSecret());
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(GetProperty("UMresult"));
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(response.GetAccountNumber());
				lsm_obj_HashData.E(":");
				lsm_obj_HashData.E(lsm_obj_responseData.NextToken());

				if (b(lsm_s_clean.N(), "m") == 0) {
					lsm_obj_HashData.A();
					lsm_obj_HashData.T();
				} else if (b(lsm_s_clean.N(), "s") == 0) {
					lsm_obj_HashData.b();
					lsm_obj_HashData.T();
				} else throw new CodedException(519, "Invalid Response hash algorithm returned.");

				if (b(lsm_obj_HashData.N(), lsm_obj_responseData.NextToken()) != 0)
					throw new CodedException(593, "Computed hash does not match the hash value returned in the response.");
			}

			return r_value;
		}

		protected internal int ProcessStatusResponse() {
			int r_value = 0;

			AddRequestFields(false);
			ExecuteOrSend();
			AddNameValue(response.GetData());
			response.WriteFields();

			return r_value;
		}

		protected internal int ProcessCsvResponse() {
			int r_value = 0;

			AddRequestFields(false);
			ExecuteOrSend();

			this.AddCharField(response.GetData(), ',', true);

			return r_value;
		}
		
		protected internal int SendPaymentXml() {
			int r_value = 0;

			switch (ab()) {
			case 2:
			case 3:
			case 5:
				if (base.x(ResetState2()) > 0)
					this.x(ResetState2());
				break;
			}

			TextBuffer post_data = new TextBuffer();
			post_data.E("<?xml version=\"1.0\"?>\r\n");
			post_data.E("<!DOCTYPE paymentService PUBLIC \"-//Bibit//DTD Bibit PaymentService v1//EN\" \r\n");
			post_data.E("\"http://dtd.bibit.com/paymentService_v1.dtd\">\r\n");
			post_data.E("<paymentService version=\"1.4\"");
			post_data.E(" merchantCode=\"");
			post_data.E(base.x(NP()) > 0 ? NP() : GetSecretKey());
			post_data.E("\">\r\n");

			if (ab() == 1 || ab() == 0) {
				post_data.E("<submit>\r\n");
				post_data.E("<order");
				post_data.E(" orderCode=\"");
				post_data.E(s());
				post_data.E("\">\n");
				base.Encoder.s(post_data, "description", W());
				post_data.E("\r\n");
				post_data.E("<amount value=\"");
				post_data.E(this.Q());
				post_data.E("\" currencyCode=\"");
				post_data.E(base.x(GetCurrencyCode()) == 0 ? "USD" : GetCurrencyCode());
				post_data.E("\" exponent=\"");
				post_data.E(base.x(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());
				post_data.E("\"/>\r\n");		
				post_data.E("<paymentDetails action=\"AUTHORISE\">\r\n");
				post_data.E("<");
				post_data.E(GetFieldValue(8));
				post_data.E(">\r\n");

				if (!((CardCore)CardData).J()) {
					post_data.E("\r\n<cardSwipe>\r\n");
					post_data.E("  <track track=\"");
					if (CardData.W() == 0)
						post_data.E("1");
					else
						post_data.E("2");		
					post_data.E("\"/>\r\n");
					post_data.E(CardData.p());
					post_data.E("</cardSwipe>\r\n");
				} else {
					base.Encoder.s(post_data, "cardNumber", GetFieldValue(4));
					post_data.E("\r\n<expiryDate>\r\n");
					post_data.E("  <date month=\"");
					post_data.E(GetFieldValue(2));
					post_data.E("\" year=\"");
					post_data.E(FormatExpirationDate(3));
					post_data.E("\"/>\r\n");
					post_data.E("</expiryDate>\r\n");
					base.Encoder.s(post_data, "cardHolderName", GetFieldValue(7));

					if (base.x(Na()) > 0 && base.x(NF()) > 0) {
						post_data.E("<startDate>\r\n");
						post_data.E("  <date month=\"");
						post_data.E(Na());
						post_data.E("\" year=\"");
						post_data.E(NF());
						post_data.E("\"/>\r\n</startDate>\r\n");
					}

					base.Encoder.s(post_data, "issueNumber", Ns());
					base.Encoder.s(post_data, "cvc", GetFieldValue(5));
				}

				post_data.E("\r\n<cardAddress>\r\n");
				post_data.E("  <address>\r\n    ");
				base.Encoder.s(post_data, this.GetFieldName(14), GetFieldValue(14));
				base.Encoder.s(post_data, this.GetFieldName(15), GetFieldValue(15));
				base.Encoder.s(post_data, this.GetFieldName(16), GetFieldValue(16));
				base.Encoder.s(post_data, this.GetFieldName(17), GetFieldValue(17));
				base.Encoder.s(post_data, this.GetFieldName(20), GetFieldValue(20));
				base.Encoder.s(post_data, this.GetFieldName(18), GetFieldValue(18));
				base.Encoder.s(post_data, this.GetFieldName(19), GetFieldValue(19));
				base.Encoder.s(post_data, this.GetFieldName(21), GetFieldValue(21));
				base.Encoder.s(post_data, this.GetFieldName(23), GetFieldValue(23));
				post_data.E("\r\n  </address>\r\n");
				post_data.E("</cardAddress>\r\n");

				TextBuffer sa_params = new TextBuffer();
				base.Encoder.s(sa_params, this.GetFieldName(25), GetFieldValue(25));
				base.Encoder.s(sa_params, this.GetFieldName(26), GetFieldValue(26));
				base.Encoder.s(sa_params, this.GetFieldName(27), GetFieldValue(27));
				base.Encoder.s(sa_params, this.GetFieldName(28), GetFieldValue(28));
				base.Encoder.s(sa_params, this.GetFieldName(31), GetFieldValue(31));
				base.Encoder.s(sa_params, this.GetFieldName(29), GetFieldValue(29));
				base.Encoder.s(sa_params, this.GetFieldName(30), GetFieldValue(30));
				base.Encoder.s(sa_params, this.GetFieldName(32), GetFieldValue(32));
				base.Encoder.s(sa_params, this.GetFieldName(34), GetFieldValue(34));

				if (sa_params.F() > 0) {
					post_data.E("\r\n<shippingAddress>\r\n");
					post_data.E("  <address>\r\n    ");
					post_data.E(sa_params.N());
					post_data.E("\r\n  </address>\r\n");
					post_data.E("</shippingAddress>\r\n");
				}

				post_data.E("</");
				post_data.E(GetFieldValue(8));
				post_data.E(">\r\n");
				
				if (base.x(ax()) > 0)
					post_data.E(ax());

				post_data.E("</paymentDetails>\r\n");

				if (base.x(GetFieldValue(22)) > 0) {
					post_data.E("<shopper>\r\n  ");
					base.Encoder.s(post_data, this.GetFieldName(22), GetFieldValue(22));
					post_data.E("\r\n</shopper>\r\n");
				}

				post_data.E("</order>\r\n</submit>\r\n");
			} else {
				post_data.E("<modify>\r\n<orderModification ");
				post_data.E(" orderCode=\"");
				post_data.E(s());
				post_data.E("\">\r\n");

				if (ab() == 3 || ab() == 2) {
					post_data.E(ab() == 3 ? "<refund>\r\n" : "<capture>\r\n");
					post_data.E("<amount value=\"");
					post_data.E(this.Q());
					post_data.E("\" currencyCode=\"");
					post_data.E(base.x(GetCurrencyCode()) == 0 ? "USD" : GetCurrencyCode());
					post_data.E("\" exponent=\"");
					post_data.E(base.x(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());
					post_data.E("\"/>\r\n");
					post_data.E(ab() == 3 ? "</refund>\r\n" : "</capture>\r\n");
				} else if (ab() == 5) {
					post_data.E("<cancel/>\r\n");
				} else if (ab() == 6) {
					post_data.E("<authorise authorisationCode=\"");
					post_data.E(N());
					post_data.E("\"/>\r\n");
				}

				post_data.E("</orderModification>\r\n</modify>\r\n");
			}

			post_data.E("</paymentService>\r\n");

			xU(post_data.M());

			this.xA("text/xml");
			base.xQ(GetSecretKey());
			this.xz(GetTerminalCode());

			ExecuteRequest();

			MarkupParser lsm_obj_parser = new MarkupParser(null, new object());
			lsm_obj_parser.SetBuildTree(true);
			lsm_obj_parser.WriteString(response.GetData());

			switch (ab()) {
			case 0:
			case 1:
				if (lsm_obj_parser.HasNode("/paymentService/reply/orderStatus/error")) {
					lsm_obj_parser.ValidatePath("/paymentService/reply/orderStatus/error");
					this.OnFieldParsed(9, lsm_obj_parser.GetAttributeValueByName("code"));
					this.OnFieldParsed(10, lsm_obj_parser.GetCurrentValue());
				}
				AddPathSegment(response.GetData());
				break;
			case 2:
			case 3:
			case 5:
			case 6:
				if (lsm_obj_parser.HasNode("/paymentService/reply/ok/[1]")) {
					lsm_obj_parser.ValidatePath("/paymentService/reply/ok/[1]");
					this.OnFieldParsed(0, "ok");
					this.OnFieldParsed(6, lsm_obj_parser.GetAttributeValueByName("orderCode"));
				}
				break;
			}

			this.SetApprovedFlag();

			return r_value;
		}

		protected internal int ProcessLineResponse() {
			int r_value = 0;

			AddRequestFields(false);
			ExecuteOrSend();

			TextBuffer lsm_s_line = new TextBuffer();
			lsm_s_line.w(response.GetData());
			int lsm_i_pos = lsm_s_line.z("\n");
			if (lsm_i_pos >= 0)
				lsm_s_line.a(0, lsm_i_pos);
			AddNameValue(lsm_s_line.N());
			
			return r_value;
		}
	}
	sealed internal partial class SessionState {
		public ObjectList Parameters = new ObjectList();
		public FieldBag Errors = new FieldBag();
		public FieldBag Warnings = new FieldBag();
		public FieldBag Cookies = new FieldBag();
		public FieldBag Extras = new FieldBag();

		internal SessionState() {
			Reset();
		}

		internal int Reset() {
			Parameters = new ObjectList();
			Parameters.Clear();
			Errors.y();
			Warnings.y();
			this.Cookies.y();
			Extras.y();
			return 0;
		}
	}
}
