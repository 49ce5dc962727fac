using System;
using System.Collections;
using System.IO;

#pragma warning disable 1591

namespace PaymentGateway
{
	/// <summary>
	/// Builds, sends and parses gateway requests.
	/// </summary>
	internal partial class CreditCardGateway : GatewayFieldConfigurator
	{
		protected internal int ParseResponse()
		{
			int r = 0;

			// CREATE
			AddRequestFields(false);

			// PROCESS
			if (cardPresent) u("Swiped", "1");

			AddLevel2Fields(false);
			ExecuteOrSend();
			// The reply is split on commas into FormKeys; at least one field is needed and field 0
			// must be at least 5 characters, or the parse below would read past its end.
			AddCharField(response.GetData(), ',', true);

			if (FormKeys.GetCount() == 0 || FormKeys.GetLength(0) < 5)
				throw new CodedException(512, "Truncated response from Gateway.");

			TextBuffer sStr = new TextBuffer();
			TextBuffer rStr = new TextBuffer();

			rStr.w(FormKeys.GetItemText(0));

			// The first character of field 0 is the result letter: Y maps to code 0, N to 1, U to
			// 2, and any other letter is passed through as it stands.
			switch (rStr.ti(0))
			{
				case 'Y':
					OnFieldParsed(0, "0");

					sStr.w(FormKeys.GetItemText(0));
					// On approval, a space inside field 0 means its last six characters carry a
					// further value, stored as parsed field 2; without a space nothing is stored.
					if (sStr.z(" ") > 0)
					{
						rStr.w(FormKeys.GetItemText(0));
						// Keeps the tail of field 0; for a field 20 characters long this is
						// positions 14 to 20.
						rStr.a(FormKeys.GetLength(0) - 6, FormKeys.GetLength(0));
						OnFieldParsed(2, rStr.N());
					}
					break;
				case 'N':
					OnFieldParsed(0, "1");
					break;
				case 'U':
					OnFieldParsed(0, "2");
					break;
				default:
					OnCharField(0, rStr.ti(0));
					break;
			}

			// Must run after parsed field 0 is set, since the approved flag comes from that result
			// code.
			SetApprovedFlag();

			rStr.w(FormKeys.GetItemText(0));
			// Everything after the leading result letter is kept as parsed field 1.
			rStr.a(1, FormKeys.GetLength(0));
			OnFieldParsed(1, rStr.N());

			// Fields 1 and 2 only give a character when longer than five; the character taken is
			// the one before the last, so for a length of 8 it is index 6.
			if (FormKeys.GetLength(1) > 5)
			{
				rStr.w(FormKeys.GetItemText(1));
				OnCharField(5, rStr.ti(FormKeys.GetLength(1) - 2));
			}
			if (FormKeys.GetLength(2) > 5)
			{
				rStr.w(FormKeys.GetItemText(2));
				OnCharField(4, rStr.ti(FormKeys.GetLength(2) - 2));
			}

			OnFieldParsed(6, FormKeys.GetItemText(3));

			OnFieldParsed(3, FormKeys.GetItemText(4));

			// Field 5 holds a key=value pair; only the part after the first '=' is kept, and
			// nothing is stored when no '=' appears past the first position.
			rStr.w(FormKeys.GetItemText(5));
			if (rStr.z("=") > 0)
			{
				rStr.s(rStr.z("=") + 1);
				OnFieldParsed(7, rStr.N());
			}

			return r;
		}

		/// <summary>
		/// Builds the eWAY XML body, whose elements depend on the transaction type from ab(); the
		/// types handled apart are 3, 2 and 5, and all others take the full card and customer set.
		/// </summary>
		protected internal int BuildEwayRequest()
		{
			int r = 0;

			// BUILD
			TextBuffer tXML = new TextBuffer();
			tXML.E("<ewaygateway>");

			if (ab() == 3)
			{
				base.Encoder.V(tXML, GetFieldName(0), GetFieldValue(0), true);
				base.Encoder.V(tXML, GetFieldName(36), GetFieldValue(36), true);
				base.Encoder.V(tXML, GetFieldName(2), GetFieldValue(2), true);
				base.Encoder.V(tXML, GetFieldName(3), GetFieldValue(3), true);
				base.Encoder.V(tXML, GetFieldName(42), GetFieldValue(42), true);

				base.Encoder.V(tXML, "ewayOption1", base.FindResponseValue("ewayOption1"), true);
				base.Encoder.V(tXML, "ewayOption2", base.FindResponseValue("ewayOption2"), true);
				base.Encoder.V(tXML, "ewayOption3", base.FindResponseValue("ewayOption3"), true);

				base.Encoder.V(tXML, GetFieldName(1), GetFieldValue(1), true);
				base.Encoder.V(tXML, GetFieldName(40), GetFieldValue(40), true);
			}
			else if (ab() == 2)
			{
				base.Encoder.V(tXML, GetFieldName(0), GetFieldValue(0), true);
				base.Encoder.V(tXML, GetFieldName(36), GetFieldValue(36), true);
				// The authorisation number is written as raw text between its tags, without going
				// through the encoder.
				tXML.E("<ewayAuthTrxnNumber>");
				tXML.E(ResetState2());
				tXML.E("</ewayAuthTrxnNumber>");
				base.Encoder.s(tXML, GetFieldName(2), GetFieldValue(2));
				base.Encoder.s(tXML, GetFieldName(3), GetFieldValue(3));

				base.Encoder.V(tXML, "ewayOption1", base.FindResponseValue("ewayOption1"), true);
				base.Encoder.V(tXML, "ewayOption2", base.FindResponseValue("ewayOption2"), true);
				base.Encoder.V(tXML, "ewayOption3", base.FindResponseValue("ewayOption3"), true);
			}
			else if (ab() == 5)
			{
				base.Encoder.V(tXML, GetFieldName(0), GetFieldValue(0), true);
				tXML.E("<ewayAuthTrxnNumber>");
				tXML.E(ResetState2());
				tXML.E("</ewayAuthTrxnNumber>");
				base.Encoder.V(tXML, GetFieldName(36), GetFieldValue(36), true);

				base.Encoder.V(tXML, "ewayOption1", base.FindResponseValue("ewayOption1"), true);
				base.Encoder.V(tXML, "ewayOption2", base.FindResponseValue("ewayOption2"), true);
				base.Encoder.V(tXML, "ewayOption3", base.FindResponseValue("ewayOption3"), true);
			}
			else
			{
				base.Encoder.V(tXML, GetFieldName(0), GetFieldValue(0), true);
				base.Encoder.V(tXML, GetFieldName(36), GetFieldValue(36), true);

				base.Encoder.V(tXML, GetFieldName(14), GetFieldValue(14), true);
				base.Encoder.V(tXML, GetFieldName(15), GetFieldValue(15), true);
				base.Encoder.V(tXML, GetFieldName(22), GetFieldValue(22), true);

				base.Encoder.V(tXML, GetFieldName(16), GetFieldValue(16), true);
				base.Encoder.V(tXML, GetFieldName(20), GetFieldValue(20), true);
				base.Encoder.V(tXML, GetFieldName(40), GetFieldValue(40), true);
				base.Encoder.V(tXML, GetFieldName(39), GetFieldValue(39), true);

				base.Encoder.V(tXML, GetFieldName(7), GetFieldValue(7), true);
				base.Encoder.V(tXML, GetFieldName(4), GetFieldValue(4), true);
				base.Encoder.V(tXML, GetFieldName(2), GetFieldValue(2), true);
				base.Encoder.V(tXML, GetFieldName(3), GetFieldValue(3), true);
				base.Encoder.V(tXML, GetFieldName(38), GetFieldValue(38), true);

				base.Encoder.V(tXML, "ewayOption1", base.FindResponseValue("ewayOption1"), true);
				base.Encoder.V(tXML, "ewayOption2", base.FindResponseValue("ewayOption2"), true);
				base.Encoder.V(tXML, "ewayOption3", base.FindResponseValue("ewayOption3"), true);

				base.Encoder.s(tXML, GetFieldName(5), GetFieldValue(5));
			}

			tXML.E("</ewaygateway>");

			// The content type is set before the URL so that each branch sends the XML body with
			// the same header.
			xA("application/url-encoded");

			// CONFIG
			if (b(GetMerchantId(), base.Primary.N()) == 0)
			{
				TextBuffer cURL = new TextBuffer();
				cURL.w("https://www.eway.com.au/gateway");

				// The "_cvn" endpoint is used only for payment types that carry a non-empty field
				// 5.
				if (ab() != 3 && ab() != 2 && ab() != 5 && base.x(GetFieldValue(5)) > 0)
					cURL.E("_cvn");

				// In test mode the test page is used whatever the transaction type.
				if (this.Teardown())
					cURL.E("/xmltest/TestPage.asp");
				else if (ab() == 3)
					cURL.E("/xmlpaymentrefund.asp");
				else if (ab() == 1)
					cURL.E("/xmlauth.asp");
				else if (ab() == 2)
					cURL.E("/xmlauthcomplete.asp");
				else if (ab() == 5)
					cURL.E("/xmlauthvoid.asp");
				else cURL.E("/xmlpayment.asp");

				base.SetMerchantId(cURL.N());
			}

			xU(tXML.M());
			ExecuteRequest();
			AddPathSegment(response.GetData());

			return r;
		}

		/// <summary>
		/// Builds and sends the ExPay request.
		/// </summary>
		protected internal int BuildExPayRequest()
		{
			int r = 0;

			// The hash secret keys the HMAC on both the request and the reply, so it is checked
			// before anything is built.
			if (base.x(GetHashSecret()) == 0)
				throw new CodedException(593, "You must set a HashSecret when using the ExPay gateway.");

			TextBuffer tFive = new TextBuffer();
			// The Unix timestamp is part of the signed parameter string, so it has to be set
			// before the signature.
			PaymentMessage.SetUnixTimestamp(tFive);

			FieldBag uURL = new FieldBag();
			uURL.N(GetMerchantId());

			// Makes sure the base URL ends in "/" so that the method name is appended as its own
			// path segment.
			if ( ! uURL.A( "/" ) )
				uURL.N( "/" );

			TextBuffer tParams = new TextBuffer();

			// Type 1 sends initPayment and needs a service id and a transaction id; MM() then
			// chooses getMethods or getStatus, and anything else is refused.
			if (ab() == 1)
			{
				if (base.x(art()) == 0)
					throw new CodedException(593, "You must set an ExPayServiceId when performing an InitPayment request for the ExPay gateway.");
				if (base.x(GetFieldValue(36)) == 0)
					throw new CodedException(593, "You must set a TransactionId when performing an InitPayment request for the ExPay gateway.");

				uURL.N( "initPayment" );

				tParams.E("initPayment?");
				u("service_id", art());
				u(GetFieldName(36), GetFieldValue(36));
				u(GetFieldName(38), GetFieldValue(38));

				// Every stored response key and value is added as an extra request field, in
				// stored order.
				for (int i = 0; i < GetResponseCount(); i++)
					u(GetResponseKey(i), GetResponseValue(i));
			}
			else if (this.MM() == 1)
			{
				uURL.N( "getMethods" );
				tParams.E("getMethods?");
			}
			else if (this.MM() == 2)
			{
				uURL.N( "getStatus" );
				tParams.E("getStatus?");
				u("payment_id", Ma());
				u(GetFieldName(38), GetFieldValue(38));
			}
			else
				throw new CodedException(593, "ExPay TransactionType not supported.");

			u(GetFieldName(0), GetFieldValue(0));
			u("timestamp", tFive.N());

			// The signed string has the form "method?name=value&name=value" over all fields added
			// so far, in the order they were added, so the hash field added after it is not part
			// of the signed data.
			for (int i = 0; i < base.M(); i++)
			{
				FormDataPart temp = b(i);
				tParams.E(temp.GetDispositionName());
				tParams.E("=");

				TextBuffer tempStr = new TextBuffer();
				tempStr.tH( temp.GetContentId() );
				while (tempStr.tE('@') >= 0)
					tempStr.f( "@", "%40" );

				tParams.E(tempStr.N());

				if (i < base.M() - 1)
					tParams.E("&");
			}

			ComputeHmac(tParams.N(), base.ScratchBuffer);

			u("hash", base.ScratchBuffer.N());

			base.SetMerchantId(uURL.V());
			ExecuteOrSend();
			AddJsonPath(response.GetData());

			// A reply is checked only when it has a /json/response node; the HMAC is taken over
			// that node's text starting at its first '{' and compared with /json/hash.
			if (JsonParser.HasPath("/json/response"))
			{
				try
				{
					tParams.s();
					JsonParser.ValidatePath("/json/response");

					tParams.w(JsonParser.GetSelectedText());

					tParams.s(tParams.tE('{'));
					ComputeHmac(tParams.N(), base.ScratchBuffer);

					if (b(TryGetProperty("/json/hash"), base.ScratchBuffer.N()) != 0)
						throw new CodedException(593, "Hash in the response did not match the calculated hash value.");
				}
				catch (CodedException)
				{
					throw new CodedException(593, "Hash in the response did not match the calculated hash value.");
				}
			}

			return r;
		}

		/// <summary>
		/// Computes HMAC-SHA1 of the text with the hash secret as key and writes the encoded digest
		/// into hash, replacing what was there.
		/// </summary>
		private int ComputeHmac(String strValString, TextBuffer hash)
		{
			int r = 0;

			// HMAC = hash(K XOR opad, hash((K XOR ipad), text))
			// where:
			//      K is an n byte key
			//      ipad is the byte 0x36 repeated n times
			//      opad is the byte 0x5c repeated n times
			//      text is the data being protected

			HashBuilder tSHA = new HashBuilder();

			byte[] ek = BufferUtil.nF(GetHashSecret());
			byte[] em = BufferUtil.nF(strValString);

			try
			{
				tSHA.H(
					HmacHelper.ComputeHmac(System.Security.Cryptography.HashAlgorithm.Create("SHA1"),
						HmacHelper.NormalizeKey(System.Security.Cryptography.HashAlgorithm.Create("SHA1"), ek),
						em)
						);
			}
			catch (System.Exception)
			{
				throw new CodedException(602,
						"Cryptographic packages not available, unable to compute HMAC");
			}

			hash.s();
			tSHA.T();
			tSHA.Q();
			hash.w(tSHA.N());

			return r;
		}

		protected internal int BuildFacAuthorizeRequest()
		{
			int r = 0;

			TextBuffer parsed = new TextBuffer();
			TextBuffer tString = new TextBuffer();
			HashBuilder tSHA = new HashBuilder();

			FieldBag uID = new FieldBag();

			// The transaction id is fitted to 12 characters before it goes into both the body and
			// the signature.
			base.Encoder.h(uID, GetFieldValue(36), 12);

			// Types 2, 3 and 5 change an earlier transaction and use the modification request; the
			// rest are new authorisations.
			if (ab() == 2 || ab() == 3 || ab() == 5)
			{
				parsed.E("<TransactionModificationRequest xmlns=\"http://schemas.firstatlanticcommerce.com/gateway/data\">");
				base.Encoder.s(parsed, "ModificationType", GetFieldValue(35));
				base.Encoder.s(parsed, "AcquirerId", base.FindResponseValue("AcquirerId"));
				base.Encoder.s(parsed, GetFieldName(1), GetFieldValue(1));
				base.Encoder.s(parsed, GetFieldName(0), GetFieldValue(0));
				base.Encoder.s(parsed, GetFieldName(40), GetFieldValue(40));
				base.Encoder.s(parsed, GetFieldName(36), uID.V());
				// The currency exponent is "2" when none is set.
				base.Encoder.s(parsed, "CurrencyExponent", base.x(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());

				parsed.E("</TransactionModificationRequest>");
			}
			else
			{
				parsed.E("<AuthorizeRequest xmlns=\"http://schemas.firstatlanticcommerce.com/gateway/data\">");

				parsed.E("<TransactionDetails>");
				base.Encoder.s(parsed, "AcquirerId", base.FindResponseValue("AcquirerId"));
				base.Encoder.s(parsed, GetFieldName(0), GetFieldValue(0));
				base.Encoder.s(parsed, GetFieldName(40), GetFieldValue(40));

				// TransactionCode is a sum of flags: type 7 gives 2 on its own; otherwise type 0
				// adds 8, billing data in field 16 or 20 adds 1, and 3-D Secure data adds 4, so a
				// type 0 sale with an address and 3-D Secure gives 13.
				int iTxnCode = 0;

				if (ab() == 7)
					iTxnCode += 2;
				else
				{
					if (ab() == 0)
						iTxnCode += 8;
					if (base.x(GetFieldValue(16)) > 0 || base.x(GetFieldValue(20)) > 0)
						iTxnCode++;
					if (base.x(GetFieldValue(47)) > 0 && base.x(NN()) > 0)
						iTxnCode += 4;
				}

				base.Encoder.V(parsed, "TransactionCode", iTxnCode);

				base.Encoder.s(parsed, GetFieldName(36), uID.V());

				base.Encoder.s(parsed, GetFieldName(37), GetFieldValue(37));

				base.Encoder.s(parsed, "CurrencyExponent", base.x(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());

				// The request signature is SHA1 over field 1, field 0, acquirer id, field 40, the
				// fitted id and field 37, joined in that order with no separator; changing that
				// order breaks the signature.
				tSHA.s();
				tSHA.E(GetFieldValue(1));
				tSHA.E(GetFieldValue(0));
				tSHA.E(base.FindResponseValue("AcquirerId"));
				tSHA.E(GetFieldValue(40));
				tSHA.E(uID.V());
				tSHA.E(GetFieldValue(37));
				tSHA.b();
				tSHA.d();
				base.Encoder.s(parsed, "SignatureMethod", "SHA1");
				base.Encoder.s(parsed, "Signature", tSHA.N());
				parsed.E("</TransactionDetails>");

				parsed.E("<CardDetails>");
				base.Encoder.s(parsed, GetFieldName(4), GetFieldValue(4));
				base.Encoder.s(parsed, GetFieldName(2), FormatExpirationDate(2));
				base.Encoder.s(parsed, GetFieldName(5), GetFieldValue(5));
				base.Encoder.s(parsed, "IssueNumber", Ns());
				// The start date is Na() followed directly by NF() with no separator.
				tString.w(Na());
				tString.E(NF());
				base.Encoder.s(parsed, "DateStart", tString.N());
				parsed.E("</CardDetails>");

				parsed.E("<BillingDetails>");
				base.Encoder.s(parsed, GetFieldName(16), GetFieldValue(16));
				base.Encoder.s(parsed, GetFieldName(17), GetFieldValue(17));
				base.Encoder.s(parsed, GetFieldName(20), GetFieldValue(20));
				base.Encoder.s(parsed, GetFieldName(14), GetFieldValue(14));
				base.Encoder.s(parsed, GetFieldName(15), GetFieldValue(15));
				base.Encoder.s(parsed, GetFieldName(18), GetFieldValue(18));
				base.Encoder.s(parsed, GetFieldName(19), GetFieldValue(19));
				base.Encoder.s(parsed, GetFieldName(21), GetFieldValue(21));
				base.Encoder.s(parsed, GetFieldName(22), GetFieldValue(22));
				base.Encoder.s(parsed, GetFieldName(23), GetFieldValue(23));
				parsed.E("</BillingDetails>");

				// 3-D Secure details are only sent when both field 47 and the authentication
				// result are present, matching the +4 flag above.
				if (base.x(GetFieldValue(47)) > 0 && base.x(NN()) > 0)
				{
					parsed.E("<ThreeDSecureDetails>");
					base.Encoder.s(parsed, GetFieldName(47), GetFieldValue(47));
					base.Encoder.s(parsed, "AuthenticationResult", NN() );
					base.Encoder.s(parsed, GetFieldName(46), GetFieldValue(46));
					base.Encoder.s(parsed, GetFieldName(45), GetFieldValue(45));
					parsed.E("</ThreeDSecureDetails>");
				}

				parsed.E("</AuthorizeRequest>");
			}

			tString.w( GetMerchantId() );

			// CONFIG
			if (tString.N( "PGServiceXML" ) || tString.N( "PGServiceXML/" ))
			{
				if ( ! tString.N( "/" ) )
					tString.E( "/" );

				if (ab() == 2 || ab() == 3 || ab() == 5)
					tString.E("TransactionModification");
				else
					tString.E("Authorize");

				base.SetMerchantId(tString.N());
			}

			xA("application/xml");

			xU(parsed.M());
			ExecuteRequest();

			if (ab() == 2 || ab() == 3 || ab() == 5)
			{
				ParseXmlFields(base.Queue, response.GetData(), "/TransactionModificationResponse/");
			}
			else
			{
				ParseXmlFields(base.Queue, response.GetData(), "/AuthorizeResponse/CreditCardTransactionResults/");

				response.SetCvv(GetProperty("/AuthorizeResponse/OrderNumber"));

				// The reply signature is SHA1 over field 1, merchant id, acquirer id and order
				// number; it is only checked when the reply has a signature, and a mismatch is an
				// error.
				tSHA.s();
				tSHA.E(GetFieldValue(1));
				tSHA.E(GetProperty("/AuthorizeResponse/MerchantId"));
				tSHA.E(GetProperty("/AuthorizeResponse/AcquirerId"));
				tSHA.E(response.GetCvv());
				tSHA.b();
				tSHA.d();

				TextBuffer tSig = new TextBuffer();
				tSig.w(GetProperty("/AuthorizeResponse/Signature"));

				if (tSig.F() > 0 && tSig.K(tSHA.N()) == false)
					throw new CodedException(593, "Invalid Signature value returned from the server.");
			}

			SetApprovedFlag();
			return r;
		}

		protected internal int BuildOrderXml2()
		{
			int r = 0;

			TextBuffer parsed = new TextBuffer();
			TextBuffer tString = new TextBuffer();
			int parsedIndex, i;

			// For type 3, the stored card data is cleared before anything else.
			if (ab() == 3)
				CardData.J();
			// A non-empty N() is stored with a "NEW" prefix unless it already has one, so the
			// prefix is never added twice.
			if (base.x(N()) > 0 && !OrderStatus.G("NEW"))
			{
				tString.w("NEW");
				tString.E(N());
				b(tString.N());
			}

			parsed.E("<order>\n");
			parsed.E("  <merchantinfo>\n");
			base.Encoder.V(parsed, GetFieldName(0), GetFieldValue(0), true);
			parsed.E("\n  </merchantinfo>\n");

			parsed.E("  <orderoptions>\n");
			base.Encoder.V(parsed, GetFieldName(35), GetFieldValue(35), true);
			if (this.Teardown())
			{
				base.Encoder.s(parsed, GetFieldName(44), GetFieldValue(44));
			}
			parsed.E("\n  </orderoptions>\n");

			parsed.E("  <payment>\n");
			base.Encoder.V(parsed, GetFieldName(36), GetFieldValue(36), true);

			if (base.x(this.F()) > 0)
			{
				Level3Data.ReadXml(this.F());
				base.Encoder.s(parsed, GetLevel2FieldName(1), GetLevel2FieldValue(1));
				base.Encoder.s(parsed, GetLevel2FieldName(6), GetLevel2FieldValue(6));
			}

			parsed.E("\n  </payment>\n");
			// The credit card block is left out only for types 2 and 6 when both card values are
			// empty.
			if (!((ab() == 2 || ab() == 6) &&
				base.x(CardData.p()) == 0 && base.x(CardData.b()) == 0))
			{
				parsed.E("  <creditcard>\n");

				// Swiped cards send track data; keyed cards send the number, expiry and CVV
				// fields.
				if (cardPresent && !((CardCore)CardData).J())
				{
					base.Encoder.s(parsed, GetFieldName(9), GetFieldValue(9));
					base.Encoder.s(parsed, GetFieldName(10), GetFieldValue(10));
				}
				else 
				{
					base.Encoder.s(parsed, GetFieldName(4), GetFieldValue(4));
					base.Encoder.s(parsed, GetFieldName(2), GetFieldValue(2));
					base.Encoder.s(parsed, GetFieldName(3), GetFieldValue(3));

					if (base.x(CardData.E()) > 0)
					{
						// When a card security value is present and its indicator is zero, the
						// indicator is set to 1 before it is sent.
						if (CardData.l() == 0)
							CardData.c(1);

						base.Encoder.s(parsed, GetFieldName(5), GetFieldValue(5));
						base.Encoder.s(parsed, GetFieldName(6), GetFieldValue(6));
					}

					base.Encoder.s(parsed, GetFieldName(45), GetFieldValue(45));
					base.Encoder.s(parsed, GetFieldName(47), GetFieldValue(47));
					base.Encoder.s(parsed, GetFieldName(46), GetFieldValue(46));
				}

				parsed.E("\n  </creditcard>\n");
			}

			parsed.E("  <billing>\n");
			parsedIndex = ((ChannelState)this).H(BillingAddressData.GetAddress());
			if (parsedIndex != 0)
			{
				tString.s();
				tString.p(parsedIndex);
				base.Encoder.s(parsed, "addrnum", tString.N());
			}

			base.Encoder.s(parsed, GetFieldName(20), GetFieldValue(20));
			base.Encoder.s(parsed, GetFieldName(7), GetFieldValue(7));
			base.Encoder.s(parsed, GetFieldName(16), GetFieldValue(16));
			base.Encoder.s(parsed, GetFieldName(17), GetFieldValue(17));
			base.Encoder.s(parsed, GetFieldName(18), GetFieldValue(18));
			base.Encoder.s(parsed, GetFieldName(19), GetFieldValue(19));
			base.Encoder.s(parsed, GetFieldName(21), GetFieldValue(21));
			base.Encoder.s(parsed, GetFieldName(23), GetFieldValue(23));
			base.Encoder.s(parsed, GetFieldName(24), GetFieldValue(24));
			
			base.Encoder.s(parsed, GetFieldName(22), GetFieldValue(22));
			base.Encoder.s(parsed, GetFieldName(13), GetFieldValue(13));

			parsed.E("\n  </billing>\n");
            
			parsed.E("  <shipping>\n");
			base.Encoder.s(parsed, GetFieldName(25), GetFieldValue(25));
			base.Encoder.s(parsed, GetFieldName(27), GetFieldValue(27));
			base.Encoder.s(parsed, GetFieldName(28), GetFieldValue(28));
			base.Encoder.s(parsed, GetFieldName(29), GetFieldValue(29));
			base.Encoder.s(parsed, GetFieldName(30), GetFieldValue(30));
			base.Encoder.s(parsed, GetFieldName(31), GetFieldValue(31));
			base.Encoder.s(parsed, GetFieldName(32), GetFieldValue(32));
			base.Encoder.s(parsed, GetFieldName(34), GetFieldValue(34));
			base.Encoder.s(parsed, GetFieldName(33), GetFieldValue(33));
			parsed.E("\n  </shipping>\n");			
		
			parsed.E("  <transactiondetails>\n");
			if (ab() == 1 || ab() == 0)
			{
				base.Encoder.s(parsed, GetFieldName(38), GetFieldValue(38));
			}
			else
			{
				base.Encoder.s(parsed, GetFieldName(42), GetFieldValue(42));
			}
			base.Encoder.s(parsed, GetFieldName(41), GetFieldValue(41));
			base.Encoder.s(parsed, GetFieldName(40), GetFieldValue(40));
			if (cardPresent)
			{
				base.Encoder.s(parsed, "transactionorigin", "RETAIL");
				base.Encoder.s(parsed, "terminaltype", aO());
			}
			if (base.x(this.F()) > 0)
			{
				Level3Data.ReadXml(this.F());
				base.Encoder.s(parsed, GetLevel2FieldName(2), GetLevel2FieldValue(2));
				base.Encoder.s(parsed, GetLevel2FieldName(0), GetLevel2FieldValue(0));
			}

			// A stored "tdate" response value, when present, is sent back in the transaction
			// details.
			int iTDate = ResponseKeys.IndexOfItem("tdate");
			if (iTDate >= 0)
			{
				base.Encoder.s(parsed, GetResponseKey(iTDate), GetResponseValue(iTDate));
			}
			parsed.E("\n  </transactiondetails>\n");

			if (base.x(this.K()) > 0)
			{
				lineItems.LoadLevel3Xml(this.K());

				parsed.E( "<items>" );
				for (i = 0; i < lineItems.GetLineItemCount(); i++)
				{
					parsed.E( "<item>" );
					base.Encoder.s( parsed, GetLevel3FieldName( 6 ), GetLevel3FieldValue(i , 6 ));
					base.Encoder.s( parsed, GetLevel3FieldName( 3 ), GetLevel3FieldValue(i , 3 ));
					base.Encoder.s( parsed, GetLevel3FieldName( 5 ), GetLevel3FieldValue(i , 5 ));
					base.Encoder.s( parsed, GetLevel3FieldName( 0 ), GetLevel3FieldValue(i , 0 ));
					parsed.E( "</item>" );
				}
				parsed.E( "</items>" );
			}

			if (base.x(GetFieldValue(39)) > 0)
			{
				parsed.E("  <notes>\n");
				base.Encoder.s(parsed, GetFieldName(39), GetFieldValue(39));
				parsed.E("\n  </notes>\n");
			}

			parsed.E("</order>");

			xA("application/url-encoded");

			xU(parsed.M());

			TextBuffer tURI = new TextBuffer();

			int t = 0, tSec = 0;
			
            tURI.w(GetMerchantId());
            t = tURI.z("://");
            t = t < 0 ? 0 : t + 3 ;
            tURI.s(t);

            tSec = tURI.tt(":");

            int iTemp = 0;
            if (tSec == -1)
            {
                iTemp = 1129;
            }
            else
            {
                tString.s();
                tString.w(tURI.N());
                tString.s(tSec + 1);
                iTemp = tString.W();
            }

            // The port has to be read before this cut, since cutting the string removes it.
            tURI.a(0, tSec == -1 ? tURI.F() : tSec);

            ((HttpRequestBase)this).i = 2;
            zn = 1;
            ((ChannelBase)this).T(1);
			this.Lh(ChannelState.O);
            C(tURI.N(), iTemp);

			// When the connection step fails, the channel is closed before the error is passed on.
			try
			{
				this.F(nL());
			}
			catch (CodedException ex)
			{
				this.LO(false);
				throw ex;
			}

			ReceiveAll();

            TextBuffer buffer = new TextBuffer();
            tString.s();
            tString.w(GetEncodedResponse());
            tString.K();

            // The reply is wrapped in a root element so that a reply made of several top-level
            // elements can be parsed as one document.
            buffer.w("<root>");
            buffer.E(tString.N());
            buffer.E("</root>");

			response.SetData(buffer.N());

			ParseXmlFields(base.Queue, buffer.N(), "/root/");
			SetApprovedFlag();

			// A zip value of four characters or more is cut down to its fourth character; a
			// shorter value is cleared.
			if (base.x(response.GetZipCode()) >= 4)
			{
				tString.w(response.GetZipCode());
				tString.a(3, 4);
				response.SetZipCode(tString.N());
			}
			else
				response.SetZipCode("");

			return r;
		}

		protected internal int ProcessGiftCard()
		{
			int r = 0;
			TextBuffer xml;
            TextBuffer temp, buff;
            int i, n, j;
            HashBuilder val1;
            ValueList tNames, tValues;
            TextBuffer url; 
            TextBuffer sq_requestDate;

            if (base.x(GetFieldValue(7)) == 0)
                throw new CodedException(593, "Customer FullName must be specified.");
            if (base.x(GetHashSecret()) == 0)
                throw new CodedException(593, "HashSecret config must be specified.");
            // When MI() is set, types 1, 2, 4 and 6 are not allowed for gift card processing.
            if (this.MI() && (ab() == 1 || ab() == 2 || ab() == 4 || ab() == 6))
            {
                throw new CodedException(593, "Invalid transaction type for processing Gift Cards.");
            }

            xml = new TextBuffer();
            xml.E("<?xml version=\"1.0\" encoding=\"utf-8\" ?>");
            xml.E("<Transaction>");

            base.Encoder.s(xml, GetFieldName(0), GetFieldValue(0));
            base.Encoder.s(xml, GetFieldName(1), GetFieldValue(1));

            // Gift card sales use MJ() to pick a fixed transaction code from 1 to 5; any other
            // non-zero value is refused.
            if (this.MI() && ab() == 0 && this.MJ() > 0)
            {
                if (this.MJ() == 1)
                    base.Encoder.s(xml, GetFieldName(35), "85");
                else if (this.MJ() == 2)
                    base.Encoder.s(xml, GetFieldName(35), "86");
                else if (this.MJ() == 3)
                    base.Encoder.s(xml, GetFieldName(35), "88");
                else if (this.MJ() == 4)
                    base.Encoder.s(xml, GetFieldName(35), "83");
                else if (this.MJ() == 5)
                    base.Encoder.s(xml, GetFieldName(35), "89");
                else
                    throw new CodedException(593, "Invalid FDMSGiftCardTransactionType.");
            }
            else
            {
                // When N() is set, types 2, 5 and 3 use fixed follow-up codes, and the other types
                // use field 35.
                if (base.x(N()) > 0)
                {
                    if (ab() == 2)
                        base.Encoder.s(xml, GetFieldName(35), "32");
                    else if (ab() == 5)
                        base.Encoder.s(xml, GetFieldName(35), "33");
                    else if (ab() == 3)
                        base.Encoder.s(xml, GetFieldName(35), "34");
                    else
                        base.Encoder.s(xml, GetFieldName(35), GetFieldValue(35));
                }
                else
                {
                    base.Encoder.s(xml, GetFieldName(35), GetFieldValue(35));
                }
            }

            base.Encoder.s(xml, GetFieldName(36), GetFieldValue(36));
            base.Encoder.s(xml, GetFieldName(37), GetFieldValue(37));

            if (base.x(N()) > 0 && (ab() == 2 || ab() == 5 || ab() == 3))
            {
                base.Encoder.s(xml, GetFieldName(41), GetFieldValue(41));
                base.Encoder.s(xml, GetFieldName(42), GetFieldValue(42));
            }
            else
            {
                if (base.x(this.MQ()) > 0)
                {
                    base.Encoder.s(xml, "TransarmorToken", this.MQ());
                    base.Encoder.s(xml, GetFieldName(8), this.MI() ? "Gift" : GetFieldValue(8));
                    base.Encoder.s(xml, GetFieldName(2), FormatExpirationDate(2));
                    base.Encoder.s(xml, GetFieldName(7), GetFieldValue(7));
                }
                else if (cardPresent && !((CardCore)CardData).J())
                {
                    if (CardData.W() == 0)
                    {
                        base.Encoder.s(xml, GetFieldName(9), GetFieldValue(9));
                    }
                    else if (CardData.W() == 1 || CardData.W() == 6 )
                    {
                        base.Encoder.s(xml, GetFieldName(10), GetFieldValue(10));
                    }
                }
                else
                {
                    base.Encoder.s(xml, GetFieldName(4), GetFieldValue(4));
                    base.Encoder.s(xml, GetFieldName(8), this.MI() ? "Gift" : GetFieldValue(8));
                    base.Encoder.s(xml, GetFieldName(2), FormatExpirationDate(2));
                    base.Encoder.s(xml, GetFieldName(5), GetFieldValue(5));
                    base.Encoder.s(xml, GetFieldName(6), GetFieldValue(6));
                    base.Encoder.s(xml, GetFieldName(7), GetFieldValue(7));
                }

                base.Encoder.s(xml, GetFieldName(42), GetFieldValue(42));
                base.Encoder.s(xml, GetFieldName(13), GetFieldValue(13));


                temp = new TextBuffer();
                temp.E(GetFieldValue(16));
                temp.E("|");
                temp.E(GetFieldValue(20));
                temp.E("|");
                temp.E(GetFieldValue(18));
                temp.E("|");
                temp.E(GetFieldValue(19));
                temp.E("|");
                temp.E(GetFieldValue(21));
                // The address check string joins five address fields with '|'; when all five are
                // empty it would be "||||", so an empty value is sent in its place.
                base.Encoder.s(xml, "VerificationStr1", temp.K("||||") ? "" : temp.N());


                base.Encoder.s(xml, GetFieldName(43), GetFieldValue(43));

                base.Encoder.s(xml, GetFieldName(46), GetFieldValue(46));
                base.Encoder.s(xml, GetFieldName(45), GetFieldValue(45));
                base.Encoder.s(xml, GetFieldName(47), GetFieldValue(47));

                for (i = 0; i < GetResponseCount(); i++)
                {
                    base.Encoder.s(xml, GetResponseKey(i), GetResponseValue(i));
                }
                // If items, also add "Level3data"
                if (base.x(this.F()) > 0 && base.x(this.K()) > 0)
                {
                    Level3Data.ReadXml(this.F());
                    lineItems.LoadLevel3Xml(this.K());
                    
                    // Level 3 data needs at least one line item, and every item needs a
                    // description, total, quantity and unit cost.
                    if (lineItems.GetLineItemCount() == 0)
                        throw new CodedException(593, "You must specify at least 1 LineItem when specifying Level3 data.");

                    base.Encoder.s(xml, GetLevel2FieldName(3), GetLevel2FieldValue(3));

                    xml.E("<Level3>");
                    base.Encoder.s(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1));
                    base.Encoder.s(xml, GetLevel2FieldName(5), GetLevel2FieldValue(5));
                    base.Encoder.s(xml, GetLevel2FieldName(6), GetLevel2FieldValue(6));
                    base.Encoder.s(xml, GetLevel2FieldName(3), GetLevel2FieldValue(3));

                    for (i = 0; i < Level3Data.GetSpecialCount(); i++)
                    {
                        base.Encoder.s(xml, Level3Data.GetSpecialName(i), Level3Data.GetSpecialValue(i));
                    }

                    tNames = new ValueList();
                    tValues = new ValueList();
                    lineItems.FilterSpecialFields(-1, tNames, tValues);

                    for (j = 0; j < tNames.GetCount(); j++)
                    {
                        base.Encoder.s(xml, tNames.GetItemText(j), tValues.GetItemText(j));
                    }
                    xml.E("<ShipToAddress>");
                    base.Encoder.s(xml, GetFieldName(25), GetFieldValue(25));
                    base.Encoder.s(xml, GetFieldName(27), GetFieldValue(27));
                    base.Encoder.s(xml, GetFieldName(29), GetFieldValue(29));
                    base.Encoder.s(xml, GetFieldName(30), GetFieldValue(30));
                    base.Encoder.s(xml, GetFieldName(31), GetFieldValue(31));
                    base.Encoder.s(xml, GetFieldName(32), GetFieldValue(32));
                    base.Encoder.s(xml, GetFieldName(33), GetFieldValue(33));
                    base.Encoder.s(xml, GetFieldName(34), GetFieldValue(34));
                    xml.E("</ShipToAddress>");

                    for (n = 0; n < lineItems.GetLineItemCount(); n++)
                    {
                        //Check for any required level 3 item fields
                        if (base.x(GetLevel3FieldValue(n, 3)) == 0)
                            throw new CodedException(593, "An ItemDescription must be specified within Level3 data.");
                        if (base.x(GetLevel3FieldValue(n, 9)) == 0)
                            throw new CodedException(593, "An ItemTotal must be specified within Level3 data.");
                        if (base.x(GetLevel3FieldValue(n, 0)) == 0)
                            throw new CodedException(593, "An ItemQuantity must be specified within Level3 data.");
                        if (base.x(GetLevel3FieldValue(n, 5)) == 0)
                            throw new CodedException(593, "An ItemUnitCost must be specified within Level3 data.");

                        xml.E("<LineItem>");

                        for (i = 0; i < base.History.GetCount(); i++)
                        {
                            base.Encoder.s(xml, GetLevel3FieldName(i), GetLevel3FieldValue(n, i));
                        }

                        lineItems.FilterSpecialFields(n, tNames, tValues);
                        for (j = 0; j < tNames.GetCount(); j++)
                        {
                            base.Encoder.s(xml, tNames.GetItemText(j), tValues.GetItemText(j));
                        }
                        xml.E("</LineItem>");
                    }
                    xml.E("</Level3>");
                }
            }
            xml.E("</Transaction>");
            temp = new TextBuffer();
            val1 = new HashBuilder();
            url = new TextBuffer();
            tNames = new ValueList();
            buff = new TextBuffer();
            // The SHA1 of the final XML body goes into both the signed text and the content
            // header, so the body must not change after this point.
            val1.w(xml.N());
            val1.b();
            val1.T();

            // The request date is built as YYYY-MM-DDTHH:MM:SSZ from six parts, for example
            // 2000-01-02T03:04:05Z.
            WriteFixedFields(tNames, false, true);
            buff.E(tNames.GetItemText(0));
            buff.E("-");
            buff.E(tNames.GetItemText(1));
            buff.E("-");
            buff.E(tNames.GetItemText(2));
            buff.E("T");
            buff.E(tNames.GetItemText(3));
            buff.E(":");
            buff.E(tNames.GetItemText(4));
            buff.E(":");
            buff.E(tNames.GetItemText(5));
            buff.E("Z");

            url.w(GetMerchantId());
            // Only the path after ".com" is signed; the URL is used whole when ".com" is not found
            // past the first position.
            if (url.z(".com") > 0)
            {
                url.s(url.z(".com") + 4);
            }
            
            // The signed text is, one per line: method, content type, body digest, date and path.
            temp.w("POST\n");
            temp.E("application/xml");
            temp.E("\n");
            temp.E(val1.N());
            temp.E("\n");
            temp.E(buff.N());
            temp.E("\n");
            temp.E(url.N());
            sq_requestDate = new TextBuffer();
			byte[] ek = BufferUtil.nF(GetHashSecret());
			byte[] em = BufferUtil.nF(temp.N());

            try
            {
                sq_requestDate.w(BufferUtil.nU(BufferUtil.V(
                                HmacHelper.ComputeHmac(System.Security.Cryptography.HashAlgorithm.Create("SHA1"),
									HmacHelper.NormalizeKey(System.Security.Cryptography.HashAlgorithm.Create("SHA1"), ek), em))));
            }
            catch (System.Exception)
            {
                throw new CodedException(602,
                        "Cryptographic packages not available, unable to compute HMAC");
            }
            url.s();
            // The authorisation header takes the form "GGE4_API id:signature".
            url.w("GGE4_API ");
            url.E(this.MY());
            url.E(":");
            url.E(sq_requestDate.N());
            Rh(url.N());
            url.s();
            url.w("x-gge4-date: ");
            url.E(buff.N());
            url.E("\r\n");
            url.E("x-gge4-content-sha1: ");
            url.E(val1.N());
            // An extra header line is appended only when Nl() is not empty.
            if (base.x(Nl()) > 0)
            {
                url.E("\r\n");
                url.E(Nl());
            }

            RI(url.N());
            xA("application/xml");
            
            xU(xml.M());
            ExecuteRequest();
            AddPathSegment(response.GetData());

            lx(GetProperty("/TransactionResult/TransarmorToken"));

            // A missing approved flag or balance in the reply is ignored and does not fail the
            // request.
            try
            {
                if (b(GetProperty("/TransactionResult/Transaction_Approved"), "true") == 0)
                    response.SetSwiped(true);
                else
                    response.SetSwiped(false);

                CZ(GetProperty("/TransactionResult/CurrentBalance"));
            }
            catch (CodedException)
            {
            }

            return r;
        }
    }
}
