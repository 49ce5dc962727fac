/*
 * Builds requests for several card gateways, sends them and turns each reply into parsed response
 * fields and an approval result. Each method reads request values by field index through
 * GetFieldName and GetFieldValue and assembles an XML document, a query-style string or a
 * comma-separated exchange. It then sets the content type and body, executes the request and hands
 * response.GetData() to the matching parser. ComputeHmac is shared within BuildExPayRequest, both
 * to sign outgoing parameters and to check the reply's hash. Several methods use the value of
 * GetCardIssueNumber() as the gateway address or as the text the URL is derived from.
 */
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
		/// <summary>
		/// Builds the request through AddRequestFields and AddLevel2Fields, sends it and splits the
		/// comma-separated reply into FormKeys. It then maps the pieces onto response fields by
		/// position. Piece 0 carries the result letter and text, pieces 1 and 2 each yield one
		/// character, pieces 3 and 4 are copied whole, and piece 5 is reported only for the part
		/// after an '='. It always returns 0, and failures surface as CodedException.
		/// </summary>
		protected internal int ParseResponse()
		{
			int r = 0;

			// CREATE
			AddRequestFields(false);

			// PROCESS
			if (isRetail) AddFormField("Swiped", "1");

			AddLevel2Fields(false);
			ExecuteOrSend();
			// The reply text is handed to AddCharField with ',' as the separator. Every read below
			// goes through FormKeys, so this call must come after ExecuteOrSend and before the
			// length checks.
			AddCharField(response.GetData(), ',', true);

			// A reply with no pieces, or whose first piece is shorter than 5 characters, is
			// rejected with code 512 before any response field is parsed.
			if (FormKeys.GetCount() == 0 || FormKeys.GetLength(0) < 5)
				throw new CodedException(512, "Truncated response from Gateway.");

			TextBuffer sStr = new TextBuffer();
			TextBuffer rStr = new TextBuffer();

			rStr.Set(FormKeys.GetItemText(0));

			// The first character of piece 0 decides response field 0: 'Y' becomes "0", 'N' "1"
			// and 'U' "2". Any other character is passed on unchanged through OnCharField.
			switch (rStr.CharAt(0))
			{
				case 'Y':
					OnFieldParsed(0, "0");

					// Field 2 is filled only for a 'Y' result whose piece 0 holds a space after
					// its first character. Slice is given the piece length minus 6 and the length,
					// so for a 20-character piece it is called with 14 and 20.
					sStr.Set(FormKeys.GetItemText(0));
					if (sStr.IndexOf(" ") > 0)
					{
						rStr.Set(FormKeys.GetItemText(0));
						rStr.Slice(FormKeys.GetLength(0) - 6, FormKeys.GetLength(0));
						OnFieldParsed(2, rStr.GetText());
					}
					break;
				case 'N':
					OnFieldParsed(0, "1");
					break;
				case 'U':
					OnFieldParsed(0, "2");
					break;
				default:
					OnCharField(0, rStr.CharAt(0));
					break;
			}

			// The approval flag is set as soon as field 0 is known, before the remaining fields
			// are parsed.
			SetApprovedFlag();

			// Field 1 gets piece 0 sliced from position 1 to its length, which leaves out the
			// leading result letter.
			rStr.Set(FormKeys.GetItemText(0));
			rStr.Slice(1, FormKeys.GetLength(0));
			OnFieldParsed(1, rStr.GetText());

			// Pieces 1 and 2 each give one character, taken at their length minus 2, and only when
			// the piece is longer than 5. For an 8-character piece that is index 6. Shorter pieces
			// leave fields 5 and 4 unset.
			if (FormKeys.GetLength(1) > 5)
			{
				rStr.Set(FormKeys.GetItemText(1));
				OnCharField(5, rStr.CharAt(FormKeys.GetLength(1) - 2));
			}
			if (FormKeys.GetLength(2) > 5)
			{
				rStr.Set(FormKeys.GetItemText(2));
				OnCharField(4, rStr.CharAt(FormKeys.GetLength(2) - 2));
			}

			// Pieces 3 and 4 go to fields 6 and 3 as they stand, with no trimming or checks.
			OnFieldParsed(6, FormKeys.GetItemText(3));

			OnFieldParsed(3, FormKeys.GetItemText(4));

			// Piece 5 fills field 7 only when it holds an '=' after its first character.
			// RemoveStart is passed the position just past the '=', so for "ab=XY" it gets 3 and
			// field 7 receives the text after the sign.
			rStr.Set(FormKeys.GetItemText(5));
			if (rStr.IndexOf("=") > 0)
			{
				rStr.RemoveStart(rStr.IndexOf("=") + 1);
				OnFieldParsed(7, rStr.GetText());
			}

			return r;
		}

		/// <summary>
		/// Builds the eWAY XML body, whose elements depend on the transaction type from GetTransactionType(); the
		/// types handled apart are 3, 2 and 5, and all others take the full card and customer set.
		/// </summary>
		protected internal int BuildEwayRequest()
		{
			int r = 0;

			// BUILD
			TextBuffer tXML = new TextBuffer();
			// Elements are appended in a fixed order inside one ewaygateway root. Every branch
			// writes field 0 first, and every branch except type 5 writes field 36 second.
			tXML.Append("<ewaygateway>");

			if (GetTransactionType() == 3)
			{
				// Type 3 sends fields 0, 36, 2, 3 and 42, then the three ewayOption extra fields,
				// then fields 1 and 40.
				base.Encoder.WriteElement(tXML, GetFieldName(0), GetFieldValue(0), true);
				base.Encoder.WriteElement(tXML, GetFieldName(36), GetFieldValue(36), true);
				base.Encoder.WriteElement(tXML, GetFieldName(2), GetFieldValue(2), true);
				base.Encoder.WriteElement(tXML, GetFieldName(3), GetFieldValue(3), true);
				base.Encoder.WriteElement(tXML, GetFieldName(42), GetFieldValue(42), true);

				base.Encoder.WriteElement(tXML, "ewayOption1", base.FindExtraFieldValue("ewayOption1"), true);
				base.Encoder.WriteElement(tXML, "ewayOption2", base.FindExtraFieldValue("ewayOption2"), true);
				base.Encoder.WriteElement(tXML, "ewayOption3", base.FindExtraFieldValue("ewayOption3"), true);

				base.Encoder.WriteElement(tXML, GetFieldName(1), GetFieldValue(1), true);
				base.Encoder.WriteElement(tXML, GetFieldName(40), GetFieldValue(40), true);
			}
			else if (GetTransactionType() == 2)
			{
				base.Encoder.WriteElement(tXML, GetFieldName(0), GetFieldValue(0), true);
				base.Encoder.WriteElement(tXML, GetFieldName(36), GetFieldValue(36), true);
				// Types 2 and 5 carry GetOriginalTransactionId() appended directly between literal
				// tags rather than through Encoder.WriteElement.
				tXML.Append("<ewayAuthTrxnNumber>");
				tXML.Append(GetOriginalTransactionId());
				tXML.Append("</ewayAuthTrxnNumber>");
				// Unlike the other branches, fields 2 and 3 here use the three-argument
				// WriteElement call.
				base.Encoder.WriteElement(tXML, GetFieldName(2), GetFieldValue(2));
				base.Encoder.WriteElement(tXML, GetFieldName(3), GetFieldValue(3));

				base.Encoder.WriteElement(tXML, "ewayOption1", base.FindExtraFieldValue("ewayOption1"), true);
				base.Encoder.WriteElement(tXML, "ewayOption2", base.FindExtraFieldValue("ewayOption2"), true);
				base.Encoder.WriteElement(tXML, "ewayOption3", base.FindExtraFieldValue("ewayOption3"), true);
			}
			else if (GetTransactionType() == 5)
			{
				base.Encoder.WriteElement(tXML, GetFieldName(0), GetFieldValue(0), true);
				tXML.Append("<ewayAuthTrxnNumber>");
				tXML.Append(GetOriginalTransactionId());
				tXML.Append("</ewayAuthTrxnNumber>");
				base.Encoder.WriteElement(tXML, GetFieldName(36), GetFieldValue(36), true);

				base.Encoder.WriteElement(tXML, "ewayOption1", base.FindExtraFieldValue("ewayOption1"), true);
				base.Encoder.WriteElement(tXML, "ewayOption2", base.FindExtraFieldValue("ewayOption2"), true);
				base.Encoder.WriteElement(tXML, "ewayOption3", base.FindExtraFieldValue("ewayOption3"), true);
			}
			else
			{
				// Every other type, including 0 and 1, sends fields 14, 15 and 22, then 16, 20, 40
				// and 39, then 7, 4, 2, 3 and 38, then the option fields, and field 5 last.
				base.Encoder.WriteElement(tXML, GetFieldName(0), GetFieldValue(0), true);
				base.Encoder.WriteElement(tXML, GetFieldName(36), GetFieldValue(36), true);

				base.Encoder.WriteElement(tXML, GetFieldName(14), GetFieldValue(14), true);
				base.Encoder.WriteElement(tXML, GetFieldName(15), GetFieldValue(15), true);
				base.Encoder.WriteElement(tXML, GetFieldName(22), GetFieldValue(22), true);

				base.Encoder.WriteElement(tXML, GetFieldName(16), GetFieldValue(16), true);
				base.Encoder.WriteElement(tXML, GetFieldName(20), GetFieldValue(20), true);
				base.Encoder.WriteElement(tXML, GetFieldName(40), GetFieldValue(40), true);
				base.Encoder.WriteElement(tXML, GetFieldName(39), GetFieldValue(39), true);

				base.Encoder.WriteElement(tXML, GetFieldName(7), GetFieldValue(7), true);
				base.Encoder.WriteElement(tXML, GetFieldName(4), GetFieldValue(4), true);
				base.Encoder.WriteElement(tXML, GetFieldName(2), GetFieldValue(2), true);
				base.Encoder.WriteElement(tXML, GetFieldName(3), GetFieldValue(3), true);
				base.Encoder.WriteElement(tXML, GetFieldName(38), GetFieldValue(38), true);

				base.Encoder.WriteElement(tXML, "ewayOption1", base.FindExtraFieldValue("ewayOption1"), true);
				base.Encoder.WriteElement(tXML, "ewayOption2", base.FindExtraFieldValue("ewayOption2"), true);
				base.Encoder.WriteElement(tXML, "ewayOption3", base.FindExtraFieldValue("ewayOption3"), true);

				// This is the only branch that writes field 5. The same field's length later
				// decides whether the URL gets the _cvn suffix.
				base.Encoder.WriteElement(tXML, GetFieldName(5), GetFieldValue(5));
			}

			tXML.Append("</ewaygateway>");

			SetRequestContentType("application/url-encoded");

			// CONFIG
			if (CompareOrdinal(GetCardIssueNumber(), base.Endpoint.GetText()) == 0)
			{
				TextBuffer cURL = new TextBuffer();
				cURL.Set("https://www.eway.com.au/gateway");

				// The _cvn suffix is added only for types outside 3, 2 and 5 that have a non-empty
				// field 5, the same case in which the body carried field 5.
				if (GetTransactionType() != 3 && GetTransactionType() != 2 && GetTransactionType() != 5 && base.LengthOf(GetFieldValue(5)) > 0)
					cURL.Append("_cvn");

				// Test mode takes priority over every type-specific path. Otherwise types 3, 1, 2
				// and 5 each select their own path, and any other type, such as 0, gets the
				// default payment path. Example: type 0 with field 5 set and not in test mode
				// gives the base, then _cvn, then the payment path.
				if (this.GetTestMode())
					cURL.Append("/xmltest/TestPage.asp");
				else if (GetTransactionType() == 3)
					cURL.Append("/xmlpaymentrefund.asp");
				else if (GetTransactionType() == 1)
					cURL.Append("/xmlauth.asp");
				else if (GetTransactionType() == 2)
					cURL.Append("/xmlauthcomplete.asp");
				else if (GetTransactionType() == 5)
					cURL.Append("/xmlauthvoid.asp");
				else cURL.Append("/xmlpayment.asp");

				base.SetGatewayUrl(cURL.GetText());
			}

			// The body is set once the URL is settled. The reply data then goes to AddPathSegment,
			// and this method sets no approval flag itself.
			SetRequestBody(tXML.GetText());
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

			// A HashSecret is required before anything is built, because both the request hash and
			// the response check key ComputeHmac with it.
			if (base.LengthOf(GetHashSecret()) == 0)
				throw new CodedException(593, "You must set a HashSecret when using the ExPay gateway.");

			// The timestamp is captured once and later added as a form field, so it is part of the
			// signed parameter string.
			TextBuffer tFive = new TextBuffer();
			PaymentMessage.SetUnixTimestamp(tFive);

			FieldBag uURL = new FieldBag();
			// The value of GetCardIssueNumber() is the base address. A slash is added only when
			// missing, so a base with or without one yields a single slash before the method name.
			uURL.Append(GetCardIssueNumber());

			if ( ! uURL.EndsWith( "/" ) )
				uURL.Append( "/" );

			// tParams collects the method name, a '?' and then the form parts. It is used only as
			// the text to sign, while the request itself is sent from the form fields.
			TextBuffer tParams = new TextBuffer();

			// Type 1 sends initPayment and needs a service id and a transaction id; GetExPayRequest() then
			// chooses getMethods or getStatus, and anything else is refused.
			if (GetTransactionType() == 1)
			{
				if (base.LengthOf(GetExPayServiceId()) == 0)
					throw new CodedException(593, "You must set an ExPayServiceId when performing an InitPayment request for the ExPay gateway.");
				if (base.LengthOf(GetFieldValue(36)) == 0)
					throw new CodedException(593, "You must set a TransactionId when performing an InitPayment request for the ExPay gateway.");

				// The order of the AddFormField calls fixes the order of pairs in the signed
				// string: service_id, field 36, field 38, then every extra field by index.
				uURL.Append( "initPayment" );

				tParams.Append("initPayment?");
				AddFormField("service_id", GetExPayServiceId());
				AddFormField(GetFieldName(36), GetFieldValue(36));
				AddFormField(GetFieldName(38), GetFieldValue(38));

				for (int i = 0; i < GetExtraFieldCount(); i++)
					AddFormField(GetExtraFieldName(i), GetExtraFieldValue(i));
			}
			else if (this.GetExPayRequest() == 1)
			{
				uURL.Append( "getMethods" );
				tParams.Append("getMethods?");
			}
			else if (this.GetExPayRequest() == 2)
			{
				uURL.Append( "getStatus" );
				tParams.Append("getStatus?");
				AddFormField("payment_id", GetExPayPaymentId());
				AddFormField(GetFieldName(38), GetFieldValue(38));
			}
			else
				throw new CodedException(593, "ExPay TransactionType not supported.");

			// Field 0 and the timestamp are added after the branch-specific fields for every
			// accepted request kind.
			AddFormField(GetFieldName(0), GetFieldValue(0));
			AddFormField("timestamp", tFive.GetText());

			// Each form part becomes name=value, with the value URL-encoded and each '@' rewritten
			// as %40 by repeating Replace until none remains. An '&' goes between pairs but not
			// after the last. Example: parts a=1 and b=x@y give getMethods?a=1&b=x%40y.
			for (int i = 0; i < base.GetFormPartCount(); i++)
			{
				FormDataPart temp = GetFormPart(i);
				tParams.Append(temp.GetDispositionName());
				tParams.Append("=");

				TextBuffer tempStr = new TextBuffer();
				tempStr.AppendUrlEncoded( temp.GetContentId() );
				while (tempStr.IndexOf('@') >= 0)
					tempStr.Replace( "@", "%40" );

				tParams.Append(tempStr.GetText());

				if (i < base.GetFormPartCount() - 1)
					tParams.Append("&");
			}

			// The hex HMAC lands in base.ScratchBuffer and is sent as the hash field. It is added
			// after the loop, so the hash value is never part of its own input.
			ComputeHmac(tParams.GetText(), base.ScratchBuffer);

			AddFormField("hash", base.ScratchBuffer.GetText());

			base.SetGatewayUrl(uURL.GetText());
			ExecuteOrSend();
			AddJsonPath(response.GetData());

			// The reply is checked only when it contains /json/response. A reply without that path
			// is accepted with no hash check.
			if (JsonParser.HasPath("/json/response"))
			{
				try
				{
					// The selected response text is cut to start at its first '{' before hashing.
					// The result must equal /json/hash by ordinal comparison.
					tParams.Clear();
					JsonParser.ValidatePath("/json/response");

					tParams.Set(JsonParser.GetSelectedText());

					tParams.RemoveStart(tParams.IndexOf('{'));
					ComputeHmac(tParams.GetText(), base.ScratchBuffer);

					if (CompareOrdinal(TryGetProperty("/json/hash"), base.ScratchBuffer.GetText()) != 0)
						throw new CodedException(593, "Hash in the response did not match the calculated hash value.");
				}
				catch (CodedException)
				{
					// Any CodedException raised during the check, including one from ValidatePath,
					// is reported as the same hash mismatch error 593.
					throw new CodedException(593, "Hash in the response did not match the calculated hash value.");
				}
			}

			return r;
		}

		/// <summary>
		/// Computes a SHA-1 HMAC of strValString keyed with GetHashSecret() and writes it into hash
		/// as lower-case hex. Both key and message are turned into Latin-1 bytes first. SHA-1
		/// yields 20 bytes, so the result is 40 hex characters. Any failure in the cryptography
		/// call becomes CodedException 602. Because hash is cleared only after a successful
		/// computation, a failure leaves its previous contents in place.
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

			byte[] ek = BufferUtil.ToLatin1Bytes(GetHashSecret());
			byte[] em = BufferUtil.ToLatin1Bytes(strValString);

			try
			{
				tSHA.SetBytes(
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

			hash.Clear();
			tSHA.EncodeHex();
			tSHA.MakeLower();
			hash.Set(tSHA.GetText());

			return r;
		}

		/// <summary>
		/// Sends either a modification request for types 2, 3 and 5, or an authorization with card,
		/// billing and optional 3-D Secure details signed with SHA-1. For authorizations it checks
		/// the signature in the reply before the approval flag is set.
		/// </summary>
		protected internal int BuildFacAuthorizeRequest()
		{
			int r = 0;

			TextBuffer parsed = new TextBuffer();
			TextBuffer tString = new TextBuffer();
			HashBuilder tSHA = new HashBuilder();

			FieldBag uID = new FieldBag();

			// uID holds field 36 passed through SetZeroPadded with width 12. This one value is
			// used both in the XML and in the request signature, so the two always agree.
			base.Encoder.SetZeroPadded(uID, GetFieldValue(36), 12);

			if (GetTransactionType() == 2 || GetTransactionType() == 3 || GetTransactionType() == 5)
			{
				parsed.Append("<TransactionModificationRequest xmlns=\"http://schemas.firstatlanticcommerce.com/gateway/data\">");
				base.Encoder.WriteElement(parsed, "ModificationType", GetFieldValue(35));
				base.Encoder.WriteElement(parsed, "AcquirerId", base.FindExtraFieldValue("AcquirerId"));
				base.Encoder.WriteElement(parsed, GetFieldName(1), GetFieldValue(1));
				base.Encoder.WriteElement(parsed, GetFieldName(0), GetFieldValue(0));
				base.Encoder.WriteElement(parsed, GetFieldName(40), GetFieldValue(40));
				base.Encoder.WriteElement(parsed, GetFieldName(36), uID.GetText());
				// An empty GetCurrencyExponent() falls back to "2", and a set value is sent
				// unchanged. The authorization branch uses the same rule.
				base.Encoder.WriteElement(parsed, "CurrencyExponent", base.LengthOf(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());

				parsed.Append("</TransactionModificationRequest>");
			}
			else
			{
				parsed.Append("<AuthorizeRequest xmlns=\"http://schemas.firstatlanticcommerce.com/gateway/data\">");

				parsed.Append("<TransactionDetails>");
				base.Encoder.WriteElement(parsed, "AcquirerId", base.FindExtraFieldValue("AcquirerId"));
				base.Encoder.WriteElement(parsed, GetFieldName(0), GetFieldValue(0));
				base.Encoder.WriteElement(parsed, GetFieldName(40), GetFieldValue(40));

				// TransactionCode is a sum of flags. Type 7 alone gives 2. Otherwise type 0 adds
				// 8, a non-empty field 16 or 20 adds 1, and field 47 together with an
				// authentication status adds 4. Example: type 0 with field 20 and 3-D Secure data
				// gives 8 + 1 + 4 = 13, while type 1 with none of them gives 0.
				int iTxnCode = 0;

				if (GetTransactionType() == 7)
					iTxnCode += 2;
				else
				{
					if (GetTransactionType() == 0)
						iTxnCode += 8;
					if (base.LengthOf(GetFieldValue(16)) > 0 || base.LengthOf(GetFieldValue(20)) > 0)
						iTxnCode++;
					if (base.LengthOf(GetFieldValue(47)) > 0 && base.LengthOf(GetAuthenticationStatus()) > 0)
						iTxnCode += 4;
				}

				base.Encoder.WriteIntElement(parsed, "TransactionCode", iTxnCode);

				base.Encoder.WriteElement(parsed, GetFieldName(36), uID.GetText());

				base.Encoder.WriteElement(parsed, GetFieldName(37), GetFieldValue(37));

				base.Encoder.WriteElement(parsed, "CurrencyExponent", base.LengthOf(GetCurrencyExponent()) == 0 ? "2" : GetCurrencyExponent());

				// The signature input is field 1, field 0, the AcquirerId extra field, field 40,
				// the padded uID and field 37, appended in this order. It is hashed with SHA-1 and
				// Base64-encoded, so changing the order or any value changes the signature.
				tSHA.Clear();
				tSHA.AppendText(GetFieldValue(1));
				tSHA.AppendText(GetFieldValue(0));
				tSHA.AppendText(base.FindExtraFieldValue("AcquirerId"));
				tSHA.AppendText(GetFieldValue(40));
				tSHA.AppendText(uID.GetText());
				tSHA.AppendText(GetFieldValue(37));
				tSHA.ComputeSha1();
				tSHA.EncodeBase64();
				base.Encoder.WriteElement(parsed, "SignatureMethod", "SHA1");
				base.Encoder.WriteElement(parsed, "Signature", tSHA.GetText());
				parsed.Append("</TransactionDetails>");

				parsed.Append("<CardDetails>");
				base.Encoder.WriteElement(parsed, GetFieldName(4), GetFieldValue(4));
				// Field 2 is sent through FormatExpirationDate(2) rather than as its raw value.
				base.Encoder.WriteElement(parsed, GetFieldName(2), FormatExpirationDate(2));
				base.Encoder.WriteElement(parsed, GetFieldName(5), GetFieldValue(5));
				base.Encoder.WriteElement(parsed, "IssueNumber", GetCardIssueNumber());
				// The start date is GetCardStartMonth() followed directly by GetCardStartYear() with no separator.
				tString.Set(GetCardStartMonth());
				tString.Append(GetCardStartYear());
				base.Encoder.WriteElement(parsed, "DateStart", tString.GetText());
				parsed.Append("</CardDetails>");

				parsed.Append("<BillingDetails>");
				base.Encoder.WriteElement(parsed, GetFieldName(16), GetFieldValue(16));
				base.Encoder.WriteElement(parsed, GetFieldName(17), GetFieldValue(17));
				base.Encoder.WriteElement(parsed, GetFieldName(20), GetFieldValue(20));
				base.Encoder.WriteElement(parsed, GetFieldName(14), GetFieldValue(14));
				base.Encoder.WriteElement(parsed, GetFieldName(15), GetFieldValue(15));
				base.Encoder.WriteElement(parsed, GetFieldName(18), GetFieldValue(18));
				base.Encoder.WriteElement(parsed, GetFieldName(19), GetFieldValue(19));
				base.Encoder.WriteElement(parsed, GetFieldName(21), GetFieldValue(21));
				base.Encoder.WriteElement(parsed, GetFieldName(22), GetFieldValue(22));
				base.Encoder.WriteElement(parsed, GetFieldName(23), GetFieldValue(23));
				parsed.Append("</BillingDetails>");

				// This is the same test that adds 4 to TransactionCode for types other than 7. It
				// decides whether the ThreeDSecureDetails block is written.
				if (base.LengthOf(GetFieldValue(47)) > 0 && base.LengthOf(GetAuthenticationStatus()) > 0)
				{
					parsed.Append("<ThreeDSecureDetails>");
					base.Encoder.WriteElement(parsed, GetFieldName(47), GetFieldValue(47));
					base.Encoder.WriteElement(parsed, "AuthenticationResult", GetAuthenticationStatus() );
					base.Encoder.WriteElement(parsed, GetFieldName(46), GetFieldValue(46));
					base.Encoder.WriteElement(parsed, GetFieldName(45), GetFieldValue(45));
					parsed.Append("</ThreeDSecureDetails>");
				}

				parsed.Append("</AuthorizeRequest>");
			}

			// GetCardIssueNumber() is checked as the service address. Only when it ends in
			// PGServiceXML, with or without a slash, is a slash ensured and the operation name
			// appended. Any other value leaves the current gateway URL untouched.
			tString.Set( GetCardIssueNumber() );

			// CONFIG
			if (tString.EndsWith( "PGServiceXML" ) || tString.EndsWith( "PGServiceXML/" ))
			{
				if ( ! tString.EndsWith( "/" ) )
					tString.Append( "/" );

				if (GetTransactionType() == 2 || GetTransactionType() == 3 || GetTransactionType() == 5)
					tString.Append("TransactionModification");
				else
					tString.Append("Authorize");

				base.SetGatewayUrl(tString.GetText());
			}

			SetRequestContentType("application/xml");

			SetRequestBody(parsed.GetText());
			ExecuteRequest();

			// The reply is parsed into base.ResponseFieldMap under the root that matches the
			// request kind sent above.
			if (GetTransactionType() == 2 || GetTransactionType() == 3 || GetTransactionType() == 5)
			{
				ParseXmlFields(base.ResponseFieldMap, response.GetData(), "/TransactionModificationResponse/");
			}
			else
			{
				ParseXmlFields(base.ResponseFieldMap, response.GetData(), "/AuthorizeResponse/CreditCardTransactionResults/");

				// For authorizations the returned OrderNumber becomes the invoice number. The
				// expected signature is SHA-1 over field 1 and the returned MerchantId, AcquirerId
				// and OrderNumber, Base64-encoded. An empty returned Signature skips the check,
				// while a non-empty one that differs raises 593 before SetApprovedFlag runs.
				response.SetInvoiceNumber(GetProperty("/AuthorizeResponse/OrderNumber"));

				tSHA.Clear();
				tSHA.AppendText(GetFieldValue(1));
				tSHA.AppendText(GetProperty("/AuthorizeResponse/MerchantId"));
				tSHA.AppendText(GetProperty("/AuthorizeResponse/AcquirerId"));
				tSHA.AppendText(response.GetInvoiceNumber());
				tSHA.ComputeSha1();
				tSHA.EncodeBase64();

				TextBuffer tSig = new TextBuffer();
				tSig.Set(GetProperty("/AuthorizeResponse/Signature"));

				if (tSig.GetLength() > 0 && tSig.EqualsText(tSHA.GetText()) == false)
					throw new CodedException(593, "Invalid Signature value returned from the server.");
			}

			// Approval is set for both request kinds, and for authorizations only after the
			// signature check has passed.
			SetApprovedFlag();
			return r;
		}

		/// <summary>
		/// Builds an indented order XML document, opens its own connection to a host and port taken
		/// from GetCardIssueNumber(), sends the body and reads the reply. The reply is wrapped in a
		/// root element before its fields are parsed.
		/// </summary>
		protected internal int BuildOrderXml2()
		{
			int r = 0;

			TextBuffer parsed = new TextBuffer();
			TextBuffer tString = new TextBuffer();
			int parsedIndex, i;

			// For type 3, CardData is cleared first, so every card value read later in this method
			// comes from the cleared object.
			if (GetTransactionType() == 3)
				CardData.Clear();
			// A non-empty GetAuthCode() is stored with a "NEW" prefix unless it already has one, so the
			// prefix is never added twice.
			if (base.LengthOf(GetAuthCode()) > 0 && !authCode.StartsWith("NEW"))
			{
				tString.Set("NEW");
				tString.Append(GetAuthCode());
				SetAuthCode(tString.GetText());
			}

			parsed.Append("<order>\n");
			parsed.Append("  <merchantinfo>\n");
			base.Encoder.WriteElement(parsed, GetFieldName(0), GetFieldValue(0), true);
			parsed.Append("\n  </merchantinfo>\n");

			parsed.Append("  <orderoptions>\n");
			base.Encoder.WriteElement(parsed, GetFieldName(35), GetFieldValue(35), true);
			if (this.GetTestMode())
			{
				base.Encoder.WriteElement(parsed, GetFieldName(44), GetFieldValue(44));
			}
			parsed.Append("\n  </orderoptions>\n");

			parsed.Append("  <payment>\n");
			base.Encoder.WriteElement(parsed, GetFieldName(36), GetFieldValue(36), true);

			// Level 2 fields 1 and 6 go into the payment block only when a level 2 aggregate is
			// set. It is read into level2Data here and read again for the transaction details
			// block.
			if (base.LengthOf(this.GetLevel2Aggregate()) > 0)
			{
				level2Data.ReadXml(this.GetLevel2Aggregate());
				base.Encoder.WriteElement(parsed, GetLevel2FieldName(1), GetLevel2FieldValue(1));
				base.Encoder.WriteElement(parsed, GetLevel2FieldName(6), GetLevel2FieldValue(6));
			}

			parsed.Append("\n  </payment>\n");
			// The creditcard block is left out only for types 2 and 6 when CardData has neither a
			// magnetic stripe nor a number. Every other case writes it, even when its values are
			// empty.
			if (!((GetTransactionType() == 2 || GetTransactionType() == 6) &&
				base.LengthOf(CardData.GetMagneticStripe()) == 0 && base.LengthOf(CardData.GetNumber()) == 0))
			{
				parsed.Append("  <creditcard>\n");

				// Retail cards that are not keyed send fields 9 and 10 instead of the keyed set.
				if (isRetail && !CardData.IsKeyed())
				{
					base.Encoder.WriteElement(parsed, GetFieldName(9), GetFieldValue(9));
					base.Encoder.WriteElement(parsed, GetFieldName(10), GetFieldValue(10));
				}
				else 
				{
					base.Encoder.WriteElement(parsed, GetFieldName(4), GetFieldValue(4));
					base.Encoder.WriteElement(parsed, GetFieldName(2), GetFieldValue(2));
					base.Encoder.WriteElement(parsed, GetFieldName(3), GetFieldValue(3));

					if (base.LengthOf(CardData.GetCvvData()) > 0)
					{
						// A CVV presence of 0 is raised to 1 whenever CVV data exists, before
						// fields 5 and 6 are read.
						if (CardData.GetCvvPresence() == 0)
							CardData.SetCvvPresence(1);

						base.Encoder.WriteElement(parsed, GetFieldName(5), GetFieldValue(5));
						base.Encoder.WriteElement(parsed, GetFieldName(6), GetFieldValue(6));
					}

					base.Encoder.WriteElement(parsed, GetFieldName(45), GetFieldValue(45));
					base.Encoder.WriteElement(parsed, GetFieldName(47), GetFieldValue(47));
					base.Encoder.WriteElement(parsed, GetFieldName(46), GetFieldValue(46));
				}

				parsed.Append("\n  </creditcard>\n");
			}

			parsed.Append("  <billing>\n");
			// ParseNumber extracts a number from the billing address. addrnum is written only when
			// that number is non-zero, so an address yielding 0 sends no addrnum element.
			parsedIndex = ((ChannelState)this).ParseNumber(BillingAddressData.GetAddress());
			if (parsedIndex != 0)
			{
				tString.Clear();
				tString.Append(parsedIndex);
				base.Encoder.WriteElement(parsed, "addrnum", tString.GetText());
			}

			base.Encoder.WriteElement(parsed, GetFieldName(20), GetFieldValue(20));
			base.Encoder.WriteElement(parsed, GetFieldName(7), GetFieldValue(7));
			base.Encoder.WriteElement(parsed, GetFieldName(16), GetFieldValue(16));
			base.Encoder.WriteElement(parsed, GetFieldName(17), GetFieldValue(17));
			base.Encoder.WriteElement(parsed, GetFieldName(18), GetFieldValue(18));
			base.Encoder.WriteElement(parsed, GetFieldName(19), GetFieldValue(19));
			base.Encoder.WriteElement(parsed, GetFieldName(21), GetFieldValue(21));
			base.Encoder.WriteElement(parsed, GetFieldName(23), GetFieldValue(23));
			base.Encoder.WriteElement(parsed, GetFieldName(24), GetFieldValue(24));
			
			base.Encoder.WriteElement(parsed, GetFieldName(22), GetFieldValue(22));
			base.Encoder.WriteElement(parsed, GetFieldName(13), GetFieldValue(13));

			parsed.Append("\n  </billing>\n");
            
			parsed.Append("  <shipping>\n");
			base.Encoder.WriteElement(parsed, GetFieldName(25), GetFieldValue(25));
			base.Encoder.WriteElement(parsed, GetFieldName(27), GetFieldValue(27));
			base.Encoder.WriteElement(parsed, GetFieldName(28), GetFieldValue(28));
			base.Encoder.WriteElement(parsed, GetFieldName(29), GetFieldValue(29));
			base.Encoder.WriteElement(parsed, GetFieldName(30), GetFieldValue(30));
			base.Encoder.WriteElement(parsed, GetFieldName(31), GetFieldValue(31));
			base.Encoder.WriteElement(parsed, GetFieldName(32), GetFieldValue(32));
			base.Encoder.WriteElement(parsed, GetFieldName(34), GetFieldValue(34));
			base.Encoder.WriteElement(parsed, GetFieldName(33), GetFieldValue(33));
			parsed.Append("\n  </shipping>\n");			
		
			parsed.Append("  <transactiondetails>\n");
			// Types 1 and 0 send field 38, and all other types send field 42 in its place.
			if (GetTransactionType() == 1 || GetTransactionType() == 0)
			{
				base.Encoder.WriteElement(parsed, GetFieldName(38), GetFieldValue(38));
			}
			else
			{
				base.Encoder.WriteElement(parsed, GetFieldName(42), GetFieldValue(42));
			}
			base.Encoder.WriteElement(parsed, GetFieldName(41), GetFieldValue(41));
			base.Encoder.WriteElement(parsed, GetFieldName(40), GetFieldValue(40));
			if (isRetail)
			{
				base.Encoder.WriteElement(parsed, "transactionorigin", "RETAIL");
				base.Encoder.WriteElement(parsed, "terminaltype", GetTerminalType());
			}
			if (base.LengthOf(this.GetLevel2Aggregate()) > 0)
			{
				level2Data.ReadXml(this.GetLevel2Aggregate());
				base.Encoder.WriteElement(parsed, GetLevel2FieldName(2), GetLevel2FieldValue(2));
				base.Encoder.WriteElement(parsed, GetLevel2FieldName(0), GetLevel2FieldValue(0));
			}

			// Of the extra fields, only the one named tdate is copied here, found by its index in
			// ExtraFieldNames. When the lookup yields a negative index, nothing is written.
			int iTDate = ExtraFieldNames.IndexOfItem("tdate");
			if (iTDate >= 0)
			{
				base.Encoder.WriteElement(parsed, GetExtraFieldName(iTDate), GetExtraFieldValue(iTDate));
			}
			parsed.Append("\n  </transactiondetails>\n");

			// Each line item contributes level 3 fields 6, 3, 5 and 0, in that order, inside an
			// item element.
			if (base.LengthOf(this.GetLevel3Aggregate()) > 0)
			{
				lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());

				parsed.Append( "<items>" );
				for (i = 0; i < lineItems.GetLineItemCount(); i++)
				{
					parsed.Append( "<item>" );
					base.Encoder.WriteElement( parsed, GetLevel3FieldName( 6 ), GetLevel3FieldValue(i , 6 ));
					base.Encoder.WriteElement( parsed, GetLevel3FieldName( 3 ), GetLevel3FieldValue(i , 3 ));
					base.Encoder.WriteElement( parsed, GetLevel3FieldName( 5 ), GetLevel3FieldValue(i , 5 ));
					base.Encoder.WriteElement( parsed, GetLevel3FieldName( 0 ), GetLevel3FieldValue(i , 0 ));
					parsed.Append( "</item>" );
				}
				parsed.Append( "</items>" );
			}

			// The notes block appears only for a non-empty field 39.
			if (base.LengthOf(GetFieldValue(39)) > 0)
			{
				parsed.Append("  <notes>\n");
				base.Encoder.WriteElement(parsed, GetFieldName(39), GetFieldValue(39));
				parsed.Append("\n  </notes>\n");
			}

			parsed.Append("</order>");

			// The body is stored with SetRequestBody, but this method sends GetPostData() itself
			// over the connection opened below rather than calling ExecuteRequest.
			SetRequestContentType("application/url-encoded");

			SetRequestBody(parsed.GetText());

			TextBuffer tURI = new TextBuffer();

			int t = 0, tSec = 0;
			
            tURI.Set(GetCardIssueNumber());
            t = tURI.IndexOf("://");
            t = t < 0 ? 0 : t + 3 ;
            tURI.RemoveStart(t);

            tSec = tURI.LastIndexOf(":");

            int iTemp = 0;
            if (tSec == -1)
            {
                iTemp = 1129;
            }
            else
            {
                tString.Clear();
                tString.Set(tURI.GetText());
                tString.RemoveStart(tSec + 1);
                iTemp = tString.ToInt();
            }

            tURI.Slice(0, tSec == -1 ? tURI.GetLength() : tSec);

            ((HttpRequestBase)this).transferState = 2;
            // These states, the SSL start mode and the empty line ending are all set before
            // Connect, so they are in effect for this connection.
            exchangeState = 1;
            ((ChannelBase)this).SetSslStartMode(1);
			this.SetLineEnd(ChannelState.EmptyBytes);
            Connect(tURI.GetText(), iTemp);

			// If sending fails with a CodedException, the connection is closed before the
			// exception is rethrown. Failures in ReceiveAll are not caught here.
			try
			{
				this.SendAll(GetPostData());
			}
			catch (CodedException ex)
			{
				this.Disconnect(false);
				throw ex;
			}

			ReceiveAll();

            TextBuffer buffer = new TextBuffer();
            tString.Clear();
            // The trimmed reply is wrapped in a root element and stored back as response data. The
            // fields can then be read as one document under the /root/ prefix even when the reply
            // has several top-level elements.
            tString.Set(GetEncodedResponse());
            tString.Trim();

            buffer.Set("<root>");
            buffer.Append(tString.GetText());
            buffer.Append("</root>");

			response.SetData(buffer.GetText());

			ParseXmlFields(base.ResponseFieldMap, buffer.GetText(), "/root/");
			SetApprovedFlag();

			// The CVV result is kept only when it is at least 4 characters long, and it is reduced
			// to what Slice(3, 4) leaves. Shorter values are replaced with an empty string.
			if (base.LengthOf(response.GetCvvResult()) >= 4)
			{
				tString.Set(response.GetCvvResult());
				tString.Slice(3, 4);
				response.SetCvvResult(tString.GetText());
			}
			else
				response.SetCvvResult("");

			return r;
		}

		/// <summary>
		/// Builds an XML transaction, signs it with an HMAC carried in the request headers, sends
		/// it and records the approval, the returned token and the current balance.
		/// </summary>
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

            // Field 7 and a HashSecret are required up front. The secret keys the HMAC that signs
            // the request.
            if (base.LengthOf(GetFieldValue(7)) == 0)
                throw new CodedException(593, "Customer FullName must be specified.");
            if (base.LengthOf(GetHashSecret()) == 0)
                throw new CodedException(593, "HashSecret config must be specified.");
            // When GetFDMSProcessGiftCard() is set, types 1, 2, 4 and 6 are not allowed for gift card processing.
            if (this.GetFDMSProcessGiftCard() && (GetTransactionType() == 1 || GetTransactionType() == 2 || GetTransactionType() == 4 || GetTransactionType() == 6))
            {
                throw new CodedException(593, "Invalid transaction type for processing Gift Cards.");
            }

            xml = new TextBuffer();
            xml.Append("<?xml version=\"1.0\" encoding=\"utf-8\" ?>");
            xml.Append("<Transaction>");

            base.Encoder.WriteElement(xml, GetFieldName(0), GetFieldValue(0));
            base.Encoder.WriteElement(xml, GetFieldName(1), GetFieldValue(1));

            // Gift card sales use GetFDMSGiftCardTransactionType() to pick a fixed transaction code from 1 to 5; any other
            // non-zero value is refused.
            if (this.GetFDMSProcessGiftCard() && GetTransactionType() == 0 && this.GetFDMSGiftCardTransactionType() > 0)
            {
                // Only values 1 to 5 map to codes; since this branch needs a value above zero, a
                // value of 6 or more raises 593.
                if (this.GetFDMSGiftCardTransactionType() == 1)
                    base.Encoder.WriteElement(xml, GetFieldName(35), "85");
                else if (this.GetFDMSGiftCardTransactionType() == 2)
                    base.Encoder.WriteElement(xml, GetFieldName(35), "86");
                else if (this.GetFDMSGiftCardTransactionType() == 3)
                    base.Encoder.WriteElement(xml, GetFieldName(35), "88");
                else if (this.GetFDMSGiftCardTransactionType() == 4)
                    base.Encoder.WriteElement(xml, GetFieldName(35), "83");
                else if (this.GetFDMSGiftCardTransactionType() == 5)
                    base.Encoder.WriteElement(xml, GetFieldName(35), "89");
                else
                    throw new CodedException(593, "Invalid FDMSGiftCardTransactionType.");
            }
            else
            {
                // When GetAuthCode() is set, types 2, 5 and 3 use fixed follow-up codes, and the other types
                // use field 35.
                if (base.LengthOf(GetAuthCode()) > 0)
                {
                    // When an auth code is set, the fixed codes apply only to types 2, 5 and 3,
                    // and every other type still sends field 35 as set.
                    if (GetTransactionType() == 2)
                        base.Encoder.WriteElement(xml, GetFieldName(35), "32");
                    else if (GetTransactionType() == 5)
                        base.Encoder.WriteElement(xml, GetFieldName(35), "33");
                    else if (GetTransactionType() == 3)
                        base.Encoder.WriteElement(xml, GetFieldName(35), "34");
                    else
                        base.Encoder.WriteElement(xml, GetFieldName(35), GetFieldValue(35));
                }
                else
                {
                    base.Encoder.WriteElement(xml, GetFieldName(35), GetFieldValue(35));
                }
            }

            base.Encoder.WriteElement(xml, GetFieldName(36), GetFieldValue(36));
            base.Encoder.WriteElement(xml, GetFieldName(37), GetFieldValue(37));

            // Types 2, 5 and 3 with an auth code send only fields 41 and 42 after the common
            // fields. All other requests carry card data, billing values, extra fields and
            // optional level 3 data.
            if (base.LengthOf(GetAuthCode()) > 0 && (GetTransactionType() == 2 || GetTransactionType() == 5 || GetTransactionType() == 3))
            {
                base.Encoder.WriteElement(xml, GetFieldName(41), GetFieldValue(41));
                base.Encoder.WriteElement(xml, GetFieldName(42), GetFieldValue(42));
            }
            else
            {
                // A token from GetFDMSTransArmorToken() takes precedence over swiped or keyed card
                // data. Field 8 is sent as Gift whenever gift card processing is on.
                if (base.LengthOf(this.GetFDMSTransArmorToken()) > 0)
                {
                    base.Encoder.WriteElement(xml, "TransarmorToken", this.GetFDMSTransArmorToken());
                    base.Encoder.WriteElement(xml, GetFieldName(8), this.GetFDMSProcessGiftCard() ? "Gift" : GetFieldValue(8));
                    base.Encoder.WriteElement(xml, GetFieldName(2), FormatExpirationDate(2));
                    base.Encoder.WriteElement(xml, GetFieldName(7), GetFieldValue(7));
                }
                else if (isRetail && !CardData.IsKeyed())
                {
                    // For retail cards that are not keyed, entry source 0 sends field 9 and
                    // sources 1 or 6 send field 10. Any other source sends no card data element.
                    if (CardData.GetEntryDataSource() == 0)
                    {
                        base.Encoder.WriteElement(xml, GetFieldName(9), GetFieldValue(9));
                    }
                    else if (CardData.GetEntryDataSource() == 1 || CardData.GetEntryDataSource() == 6 )
                    {
                        base.Encoder.WriteElement(xml, GetFieldName(10), GetFieldValue(10));
                    }
                }
                else
                {
                    base.Encoder.WriteElement(xml, GetFieldName(4), GetFieldValue(4));
                    base.Encoder.WriteElement(xml, GetFieldName(8), this.GetFDMSProcessGiftCard() ? "Gift" : GetFieldValue(8));
                    base.Encoder.WriteElement(xml, GetFieldName(2), FormatExpirationDate(2));
                    base.Encoder.WriteElement(xml, GetFieldName(5), GetFieldValue(5));
                    base.Encoder.WriteElement(xml, GetFieldName(6), GetFieldValue(6));
                    base.Encoder.WriteElement(xml, GetFieldName(7), GetFieldValue(7));
                }

                base.Encoder.WriteElement(xml, GetFieldName(42), GetFieldValue(42));
                base.Encoder.WriteElement(xml, GetFieldName(13), GetFieldValue(13));


                // VerificationStr1 joins fields 16, 20, 18, 19 and 21 with '|'. When all five are
                // empty, the joined text is exactly "||||" and an empty value is sent instead.
                // Example: only field 16 set to A gives "A||||".
                temp = new TextBuffer();
                temp.Append(GetFieldValue(16));
                temp.Append("|");
                temp.Append(GetFieldValue(20));
                temp.Append("|");
                temp.Append(GetFieldValue(18));
                temp.Append("|");
                temp.Append(GetFieldValue(19));
                temp.Append("|");
                temp.Append(GetFieldValue(21));
                base.Encoder.WriteElement(xml, "VerificationStr1", temp.EqualsText("||||") ? "" : temp.GetText());


                base.Encoder.WriteElement(xml, GetFieldName(43), GetFieldValue(43));

                base.Encoder.WriteElement(xml, GetFieldName(46), GetFieldValue(46));
                base.Encoder.WriteElement(xml, GetFieldName(45), GetFieldValue(45));
                base.Encoder.WriteElement(xml, GetFieldName(47), GetFieldValue(47));

                // Every extra field is written as its own element, in index order.
                for (i = 0; i < GetExtraFieldCount(); i++)
                {
                    base.Encoder.WriteElement(xml, GetExtraFieldName(i), GetExtraFieldValue(i));
                }
                // If items, also add "Level3data"
                if (base.LengthOf(this.GetLevel2Aggregate()) > 0 && base.LengthOf(this.GetLevel3Aggregate()) > 0)
                {
                    // Level 3 output needs both aggregates to be set, and with only one of them
                    // nothing is added. Both set with zero line items raises 593.
                    level2Data.ReadXml(this.GetLevel2Aggregate());
                    lineItems.LoadLevel3Xml(this.GetLevel3Aggregate());
                    
                    if (lineItems.GetLineItemCount() == 0)
                        throw new CodedException(593, "You must specify at least 1 LineItem when specifying Level3 data.");

                    // Level 2 field 3 is written once before the Level3 element and again inside
                    // it.
                    base.Encoder.WriteElement(xml, GetLevel2FieldName(3), GetLevel2FieldValue(3));

                    xml.Append("<Level3>");
                    base.Encoder.WriteElement(xml, GetLevel2FieldName(1), GetLevel2FieldValue(1));
                    base.Encoder.WriteElement(xml, GetLevel2FieldName(5), GetLevel2FieldValue(5));
                    base.Encoder.WriteElement(xml, GetLevel2FieldName(6), GetLevel2FieldValue(6));
                    base.Encoder.WriteElement(xml, GetLevel2FieldName(3), GetLevel2FieldValue(3));

                    for (i = 0; i < level2Data.GetSpecialCount(); i++)
                    {
                        base.Encoder.WriteElement(xml, level2Data.GetSpecialName(i), level2Data.GetSpecialValue(i));
                    }

                    tNames = new ValueList();
                    tValues = new ValueList();
                    // FilterSpecialFields is called with -1 and its entries are written at order
                    // level, before ShipToAddress. The same two lists are passed again for each
                    // item below.
                    lineItems.FilterSpecialFields(-1, tNames, tValues);

                    for (j = 0; j < tNames.GetCount(); j++)
                    {
                        base.Encoder.WriteElement(xml, tNames.GetItemText(j), tValues.GetItemText(j));
                    }
                    xml.Append("<ShipToAddress>");
                    base.Encoder.WriteElement(xml, GetFieldName(25), GetFieldValue(25));
                    base.Encoder.WriteElement(xml, GetFieldName(27), GetFieldValue(27));
                    base.Encoder.WriteElement(xml, GetFieldName(29), GetFieldValue(29));
                    base.Encoder.WriteElement(xml, GetFieldName(30), GetFieldValue(30));
                    base.Encoder.WriteElement(xml, GetFieldName(31), GetFieldValue(31));
                    base.Encoder.WriteElement(xml, GetFieldName(32), GetFieldValue(32));
                    base.Encoder.WriteElement(xml, GetFieldName(33), GetFieldValue(33));
                    base.Encoder.WriteElement(xml, GetFieldName(34), GetFieldValue(34));
                    xml.Append("</ShipToAddress>");

                    // Each item is checked for values at level 3 indexes 3, 9, 0 and 5 before its
                    // LineItem element is opened. A missing one raises 593 and ends the whole
                    // request.
                    for (n = 0; n < lineItems.GetLineItemCount(); n++)
                    {
                        //Check for any required level 3 item fields
                        if (base.LengthOf(GetLevel3FieldValue(n, 3)) == 0)
                            throw new CodedException(593, "An ItemDescription must be specified within Level3 data.");
                        if (base.LengthOf(GetLevel3FieldValue(n, 9)) == 0)
                            throw new CodedException(593, "An ItemTotal must be specified within Level3 data.");
                        if (base.LengthOf(GetLevel3FieldValue(n, 0)) == 0)
                            throw new CodedException(593, "An ItemQuantity must be specified within Level3 data.");
                        if (base.LengthOf(GetLevel3FieldValue(n, 5)) == 0)
                            throw new CodedException(593, "An ItemUnitCost must be specified within Level3 data.");

                        xml.Append("<LineItem>");

                        // Every field of base.LineItemFieldMap is written for each item, including
                        // empty ones, followed by that item's special fields.
                        for (i = 0; i < base.LineItemFieldMap.GetCount(); i++)
                        {
                            base.Encoder.WriteElement(xml, GetLevel3FieldName(i), GetLevel3FieldValue(n, i));
                        }

                        lineItems.FilterSpecialFields(n, tNames, tValues);
                        for (j = 0; j < tNames.GetCount(); j++)
                        {
                            base.Encoder.WriteElement(xml, tNames.GetItemText(j), tValues.GetItemText(j));
                        }
                        xml.Append("</LineItem>");
                    }
                    xml.Append("</Level3>");
                }
            }
            xml.Append("</Transaction>");
            temp = new TextBuffer();
            val1 = new HashBuilder();
            url = new TextBuffer();
            tNames = new ValueList();
            buff = new TextBuffer();
            // The hex SHA-1 of the complete XML body is both part of the signed text and the
            // x-gge4-content-sha1 header. For that reason xml must not change after this point.
            val1.SetText(xml.GetText());
            val1.ComputeSha1();
            val1.EncodeHex();

            // Items 0 to 5 of tNames, filled by WriteFixedFields, are joined as 0-1-2T3:4:5Z. This
            // timestamp is signed and also sent as the x-gge4-date header.
            WriteFixedFields(tNames, false, true);
            buff.Append(tNames.GetItemText(0));
            buff.Append("-");
            buff.Append(tNames.GetItemText(1));
            buff.Append("-");
            buff.Append(tNames.GetItemText(2));
            buff.Append("T");
            buff.Append(tNames.GetItemText(3));
            buff.Append(":");
            buff.Append(tNames.GetItemText(4));
            buff.Append(":");
            buff.Append(tNames.GetItemText(5));
            buff.Append("Z");

            // The signed path is GetCardIssueNumber() with everything up to and including .com
            // removed when .com occurs after the first character. Otherwise the whole value is
            // signed.
            url.Set(GetCardIssueNumber());
            if (url.IndexOf(".com") > 0)
            {
                url.RemoveStart(url.IndexOf(".com") + 4);
            }
            
            // The string to sign has five lines: POST, the content type, the body digest, the
            // timestamp and the path. They are joined by line feeds with none after the path, and
            // the content type here matches the one set on the request below.
            temp.Set("POST\n");
            temp.Append("application/xml");
            temp.Append("\n");
            temp.Append(val1.GetText());
            temp.Append("\n");
            temp.Append(buff.GetText());
            temp.Append("\n");
            temp.Append(url.GetText());
            sq_requestDate = new TextBuffer();
			byte[] ek = BufferUtil.ToLatin1Bytes(GetHashSecret());
			byte[] em = BufferUtil.ToLatin1Bytes(temp.GetText());

            try
            {
                // The HMAC-SHA1 of that string, keyed with the HashSecret's Latin-1 bytes, is
                // Base64-encoded into sq_requestDate. Any failure becomes CodedException 602.
                sq_requestDate.Set(BufferUtil.GetString(BufferUtil.ToBase64Bytes(
                                HmacHelper.ComputeHmac(System.Security.Cryptography.HashAlgorithm.Create("SHA1"),
									HmacHelper.NormalizeKey(System.Security.Cryptography.HashAlgorithm.Create("SHA1"), ek), em))));
            }
            catch (System.Exception)
            {
                throw new CodedException(602,
                        "Cryptographic packages not available, unable to compute HMAC");
            }
            url.Clear();
            // The Authorization value is GGE4_API, a space, GetFDMSKeyID(), a colon and the Base64
            // HMAC.
            url.Set("GGE4_API ");
            url.Append(this.GetFDMSKeyID());
            url.Append(":");
            url.Append(sq_requestDate.GetText());
            SetAuthorization(url.GetText());
            url.Clear();
            // The date and digest headers reuse buff and val1, the exact values that were signed,
            // separated by CRLF.
            url.Set("x-gge4-date: ");
            url.Append(buff.GetText());
            url.Append("\r\n");
            url.Append("x-gge4-content-sha1: ");
            url.Append(val1.GetText());
            // An extra header line is appended only when GetCustomHeaders() is not empty.
            if (base.LengthOf(GetCustomHeaders()) > 0)
            {
                url.Append("\r\n");
                url.Append(GetCustomHeaders());
            }

            SetExtraHeaders(url.GetText());
            SetRequestContentType("application/xml");
            
            SetRequestBody(xml.GetText());
            ExecuteRequest();
            AddPathSegment(response.GetData());

            // The returned token is stored before the approval is read, whatever the outcome.
            SetFDMSTransArmorToken(GetProperty("/TransactionResult/TransarmorToken"));

            try
            {
                // Approval is true only when Transaction_Approved equals "true" by ordinal
                // comparison. A CodedException while reading it or the balance is swallowed, so
                // approval may stay unset and the balance unchanged.
                if (CompareOrdinal(GetProperty("/TransactionResult/Transaction_Approved"), "true") == 0)
                    response.SetApproved(true);
                else
                    response.SetApproved(false);

                SetFDMSCurrentBalance(GetProperty("/TransactionResult/CurrentBalance"));
            }
            catch (CodedException)
            {
            }

            return r;
        }
    }
}
