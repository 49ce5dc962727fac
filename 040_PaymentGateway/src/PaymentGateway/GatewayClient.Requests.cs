/*
 * Builds recurring-billing requests in several wire formats, sends each one through RunGatewayCall
 * or RunFallbackCall, and loads the reply into the shared response object. Each builder reads
 * request values by index through GetFieldName and GetFieldValue, and named extras through
 * FindExtraFieldValue. It writes them into a TextBuffer or into form parts before setting the
 * request body. GetTransactionKind picks the operation inside each builder, so one method can emit
 * create, update, cancel and other request shapes. After the call, the reply is loaded with
 * SetSlashDelimitedField or SetPrimaryField before any GetProperty read of a response path; some
 * builders clear the shared card and customer state for kind 2.
 */
using System;
using System.Text;

namespace PaymentGateway {
  internal sealed partial class GatewayClient : GatewayFieldMap {
    /// <summary>
    /// Sends a plan or subscription request as one XML document: an authentication block followed
    /// by a single operation element. It then copies the subscription id, code and message from the
    /// recurring response. It returns 0 on every path that does not throw, and missing settings or
    /// unsupported combinations raise CodedException 593 before anything is sent.
    /// </summary>
    private int BuildSubscriptionRequest() {
      	int ab = 0;
	// The merchant code is checked first because it goes into the merchantId attribute of the root
	// element written just below.
	if (LengthOf(GetMerchantCode()) == 0) throw new CodedException(593, "This gateway requires the MerchantCode config be set with the merchant id supplied to you by Litle.");
	ValueList ae = new ValueList();
	TextBuffer ar = new TextBuffer();
	WriteFixedFields(ae, true, true);
	ar.Append("<litleOnlineRequest version=\"8.24\" xmlns=\"http://www.litle.com/schema\" merchantId=\"");
	ar.Append(GetMerchantCode());
	ar.Append("\">\r\n");
	ar.Append("<authentication>\r\n");
	// Indices 0 and 1 fill the authentication block.
	base.Encoder.WriteElement(ar, GetFieldName(0), GetFieldValue(0));
	base.Encoder.WriteElement(ar, GetFieldName(1), GetFieldValue(1));
	ar.Append("\r\n</authentication>\r\n");
	// GetLitleTransactionType() selects the kind of request: 0 is a plan, 1 is a subscription, and anything
	// else throws. GetTransactionKind() then selects create, update or cancel within that kind.
	if (GetLitleTransactionType() == 0) {
	  // Plan creation writes a fixed list of indexed fields, then the trial interval type and the
	  // "active" extra by name. A plan update sends only index 60 as planCode, plus "active".
	  if (GetTransactionKind() == 0) {
	    ar.Append("<createPlan>\r\n");
	    base.Encoder.WriteElement(ar, GetFieldName(56), GetFieldValue(56));
	    base.Encoder.WriteElement(ar, GetFieldName(57), GetFieldValue(57));
	    base.Encoder.WriteElement(ar, GetFieldName(58), GetFieldValue(58));
	    base.Encoder.WriteElement(ar, GetFieldName(48), GetFieldValue(48));
	    base.Encoder.WriteElement(ar, GetFieldName(46), GetFieldValue(46));
	    base.Encoder.WriteElement(ar, GetFieldName(49), GetFieldValue(49));
	    base.Encoder.WriteElement(ar, GetFieldName(53), GetFieldValue(53));
	    base.Encoder.WriteElement(ar, "trialIntervalType", GetLitleTrialFrequency());
	    base.Encoder.WriteElement(ar, "active", FindExtraFieldValue("active"));
	    ar.Append("\r\n</createPlan>\r\n");
	  } else if (GetTransactionKind() == 1) {
	    ar.Append("<updatePlan>\r\n");
	    base.Encoder.WriteElement(ar, "planCode", GetFieldValue(60));
	    base.Encoder.WriteElement(ar, "active", FindExtraFieldValue("active"));
	    ar.Append("\r\n</updatePlan>\r\n");
	  } else {
	    // Any plan kind of 2 or above reaches this throw.
	    throw new CodedException(593, "Method not supported for 'Plan' LitleTransactionType.");
	  }
	} else if (GetLitleTransactionType() == 1) {
	  if (GetTransactionKind() == 0) {
	    // A new subscription needs the description before any XML is added for this branch. The
	    // operation element's name comes from the "authType" extra and is closed again with the
	    // same value after the recurring block.
	    if (LengthOf(GetSubscriptionDesc()) == 0) throw new CodedException(593, "This gateway requires the SubscriptionDesc property for all transactions.");
	    ar.Append("<");
	    ar.Append(FindExtraFieldValue("authType"));
	    // Each attribute is added only when its value is non-empty, so an empty id, index 58 or
	    // index 24 leaves no empty attribute behind.
	    if (LengthOf(FindExtraFieldValue("id")) > 0) {
	      ar.Append(" id=\"");
	      ar.Append(FindExtraFieldValue("id"));
	      ar.Append("\"");
	    }
	    if (LengthOf(GetFieldValue(58)) > 0) {
	      ar.Append(" reportGroup=\"");
	      ar.Append(GetFieldValue(58));
	      ar.Append("\"");
	    }
	    if (LengthOf(GetFieldValue(24)) > 0) {
	      ar.Append(" customerId=\"");
	      ar.Append(GetFieldValue(24));
	      ar.Append("\"");
	    }
	    ar.Append(">\r\n  ");
	    // Index 59 is required here. The check runs after the opening tag has been appended, but
	    // the throw abandons the whole buffer, so no partial request is sent.
	    if (LengthOf(GetFieldValue(59)) == 0) throw new CodedException(593, "Litle requires the InvoiceNumber property for this type of transaction.");
	    base.Encoder.WriteElement(ar, GetFieldName(59), GetFieldValue(59));
	    base.Encoder.WriteElement(ar, GetFieldName(52), GetFieldValue(52), true);
	    // When IsNothingToSend() is true and the "orderSource" extra is "ecommerce", the order
	    // source is rewritten to "retail". Every other combination passes the extra through
	    // unchanged.
	    if (IsNothingToSend() && CompareOrdinal(FindExtraFieldValue("orderSource"), "ecommerce") == 0) {
	      base.Encoder.WriteElement(ar, "orderSource", "retail");
	    } else {
	      base.Encoder.WriteElement(ar, "orderSource", FindExtraFieldValue("orderSource"));
	    }
	    // _fcv collects the shipping fields separately so the encoder can wrap them as one
	    // shipToAddress element, rather than using literal tags as billToAddress does.
	    TextBuffer _fcv = new TextBuffer();
	    ar.Append("\r\n<billToAddress>\r\n");
	    base.Encoder.WriteElement(ar, GetFieldName(7), GetFieldValue(7));
	    base.Encoder.WriteElement(ar, GetFieldName(25), GetFieldValue(25));
	    base.Encoder.WriteElement(ar, GetFieldName(26), GetFieldValue(26));
	    base.Encoder.WriteElement(ar, GetFieldName(27), GetFieldValue(27));
	    base.Encoder.WriteElement(ar, GetFieldName(28), GetFieldValue(28));
	    base.Encoder.WriteElement(ar, GetFieldName(29), GetFieldValue(29));
	    base.Encoder.WriteElement(ar, GetFieldName(30), GetFieldValue(30));
	    base.Encoder.WriteElement(ar, GetFieldName(31), GetFieldValue(31));
	    base.Encoder.WriteElement(ar, GetFieldName(32), GetFieldValue(32));
	    base.Encoder.WriteElement(ar, GetFieldName(33), GetFieldValue(33));
	    base.Encoder.WriteElement(ar, GetFieldName(34), GetFieldValue(34));
	    ar.Append("\r\n</billToAddress>\r\n");
	    base.Encoder.WriteElement(_fcv, GetFieldName(36), GetFieldValue(36));
	    base.Encoder.WriteElement(_fcv, GetFieldName(38), GetFieldValue(38));
	    base.Encoder.WriteElement(_fcv, GetFieldName(39), GetFieldValue(39));
	    base.Encoder.WriteElement(_fcv, GetFieldName(40), GetFieldValue(40));
	    base.Encoder.WriteElement(_fcv, GetFieldName(41), GetFieldValue(41));
	    base.Encoder.WriteElement(_fcv, GetFieldName(42), GetFieldValue(42));
	    base.Encoder.WriteElement(_fcv, GetFieldName(43), GetFieldValue(43));
	    base.Encoder.WriteElement(_fcv, GetFieldName(44), GetFieldValue(44));
	    base.Encoder.WriteElement(_fcv, GetFieldName(45), GetFieldValue(45));
	    base.Encoder.WriteElement(ar, "shipToAddress", _fcv.GetText());
	    ar.Append("<card>\r\n");
	    // When IsKeyed() is false, the track data is sent. Otherwise the number and expiry are sent as
	    // keyed fields.
	    if (!card.IsKeyed()) {
	      base.Encoder.WriteElement(ar, "track", card.GetMagneticStripe());
	      } else {
	      		base.Encoder.WriteElement(ar, GetFieldName(8), GetFieldValue(8));
		base.Encoder.WriteElement(ar, GetFieldName(4), GetFieldValue(4));
		base.Encoder.WriteElement(ar, GetFieldName(2), FormatExpirationDate(2));
	    }
	    // Index 5 is written after either branch, so it is sent for both swiped and keyed cards.
	    base.Encoder.WriteElement(ar, GetFieldName(5), GetFieldValue(5));
	    ar.Append("\r\n</card>");
	    // The pos block is emitted only when IsNothingToSend() is true, which is the same
	    // condition that drives the order-source rewrite above.
	    if (IsNothingToSend()) {
	      ar.Append("<pos>");
	      // An empty terminal capability falls back to "magstripe" here. The entryMode test below
	      // still compares the raw value, so only an explicit "notused" yields entryMode
	      // "notused".
	      base.Encoder.WriteElement(ar, "capability", (LengthOf(GetTerminalCapability()) > 0 ? GetTerminalCapability() : "magstripe"));
	      // "notused" takes priority over every other entry mode. Keyed cards come next, then
	      // GetEntryDataSource() == 0 selects track1, and every other value selects track2.
	      if (CompareOrdinal(GetTerminalCapability(), "notused") == 0) {
		base.Encoder.WriteElement(ar, "entryMode", "notused");
	      } else if (card.IsKeyed()) {
		base.Encoder.WriteElement(ar, "entryMode", "keyed");
	      } else if (card.GetEntryDataSource() == 0) {
		base.Encoder.WriteElement(ar, "entryMode", "track1");
	      } else {
		base.Encoder.WriteElement(ar, "entryMode", "track2");
	      }
	      // An empty cardholder id defaults to "signature".
	      base.Encoder.WriteElement(ar, "cardholderId", (LengthOf(GetLitleCardholderID()) > 0 ? GetLitleCardholderID() : "signature"));
	      ar.Append("</pos>");
	    }
	    // The subscription block repeats indices 56, 49, 50 and 46, then appends the aggregate
	    // text without encoding it, so that text lands in the XML exactly as returned.
	    ar.Append("\r\n<recurringRequest>\r\n");
	    ar.Append("<subscription>\r\n");
	    base.Encoder.WriteElement(ar, GetFieldName(56), GetFieldValue(56));
	    base.Encoder.WriteElement(ar, GetFieldName(49), GetFieldValue(49));
	    base.Encoder.WriteElement(ar, GetFieldName(50), GetFieldValue(50));
	    base.Encoder.WriteElement(ar, GetFieldName(46), GetFieldValue(46));
	    ar.Append(this.GetLitleSubscriptionAggregate());
	    ar.Append("\r\n</subscription>\r\n");
	    ar.Append("</recurringRequest>\r\n");
	    ar.Append("</");
	    ar.Append(FindExtraFieldValue("authType"));
	    ar.Append(">\r\n");
	  } else if (GetTransactionKind() == 1) {
	    // An update sends the subscription id from index 60, then nests the billing and card data
	    // as encoded child elements built in _fcw.
	    ar.Append("<updateSubscription>\r\n");
	    base.Encoder.WriteElement(ar, "subscriptionId", GetFieldValue(60));
	    base.Encoder.WriteElement(ar, GetFieldName(56), GetFieldValue(56));
	    TextBuffer _fcw = new TextBuffer();
	    base.Encoder.WriteElement(_fcw, GetFieldName(7), GetFieldValue(7));
	    base.Encoder.WriteElement(_fcw, GetFieldName(25), GetFieldValue(25));
	    base.Encoder.WriteElement(_fcw, GetFieldName(26), GetFieldValue(26));
	    base.Encoder.WriteElement(_fcw, GetFieldName(27), GetFieldValue(27));
	    base.Encoder.WriteElement(_fcw, GetFieldName(28), GetFieldValue(28));
	    base.Encoder.WriteElement(_fcw, GetFieldName(29), GetFieldValue(29));
	    base.Encoder.WriteElement(_fcw, GetFieldName(30), GetFieldValue(30));
	    base.Encoder.WriteElement(_fcw, GetFieldName(31), GetFieldValue(31));
	    base.Encoder.WriteElement(_fcw, GetFieldName(32), GetFieldValue(32));
	    base.Encoder.WriteElement(_fcw, GetFieldName(33), GetFieldValue(33));
	    base.Encoder.WriteElement(_fcw, GetFieldName(34), GetFieldValue(34));
	    base.Encoder.WriteElement(ar, "billToAddress", _fcw.GetText());
	    // _fcw is cleared here so the card element does not also carry the billing fields just
	    // written.
	    _fcw.Clear();
	    if (!card.IsKeyed()) {
	      base.Encoder.WriteElement(_fcw, "track", card.GetMagneticStripe());
	      } else {
	      base.Encoder.WriteElement(_fcw, GetFieldName(8), GetFieldValue(8));
		base.Encoder.WriteElement(_fcw, GetFieldName(4), GetFieldValue(4));
		base.Encoder.WriteElement(_fcw, GetFieldName(2), FormatExpirationDate(2));
	    }
	    base.Encoder.WriteElement(_fcw, GetFieldName(5), GetFieldValue(5));
	    base.Encoder.WriteElement(ar, "card", _fcw.GetText());
	    base.Encoder.WriteElement(ar, "billingDate", GetFieldValue(50));
	    ar.Append(this.GetLitleSubscriptionAggregate());
	    ar.Append("</updateSubscription>\r\n");
	  } else if (GetTransactionKind() == 2) {
	    ar.Append("<cancelSubscription>\r\n");
	    base.Encoder.WriteElement(ar, "subscriptionId", GetFieldValue(60));
	    ar.Append("</cancelSubscription>\r\n");
	  }
	} else {
	  throw new CodedException(593, "LitleTransactionType must be 0 or 1.");
	}
	ar.Append("</litleOnlineRequest>");
	// The body is sent as UTF-8 XML. After the call, the reply is loaded so the response paths
	// below can be read.
	this.SetRequestContentType("text/xml; charset=utf-8");
	this.SetRequestBody(ar.GetText());
	RunGatewayCall();
	SetSlashDelimitedField(response.GetData());
	// Response fields are copied only when a recurring responseCode is present. A CodedException
	// from any lookup is swallowed, leaving whatever the response already held.
	try {
	  if (LengthOf(GetProperty("/litleOnlineResponse/[1]/recurringResponse/responseCode")) > 0) {
	    response.SetSubscriptionId(GetProperty("/litleOnlineResponse/[1]/recurringResponse/subscriptionId"));
	    response.SetCode(GetProperty("/litleOnlineResponse/[1]/recurringResponse/responseCode"));
	    response.SetText(GetProperty("/litleOnlineResponse/[1]/recurringResponse/responseMessage"));
	  }
	} catch (CodedException) {
	}
	return ab;
}
/// <summary>
/// Sends a recurring card request as an XML element whose tag name is the value at index 54,
/// wrapped in a request root. Kind 1 sends update fields and kind 2 sends a terminate flag. Every
/// other kind sends card, customer, recurrence, address-check and verification data. It returns 0
/// unless a required field is missing, which throws CodedException 511.
/// </summary>
private int BuildCardRequest() {
      	int ab = 0;
	// Login, password and the index 59 value are required for every kind, before any XML is built.
	if (LengthOf(GetFieldValue(0)) == 0) throw new CodedException(511, "Moneris requires the MerchantLogin property to be specified.");
	if (LengthOf(GetFieldValue(1)) == 0) throw new CodedException(511, "Moneris requires the MerchantPassword property to be specified.");
	if (LengthOf(GetFieldValue(59)) == 0) throw new CodedException(511, "Moneris requires the InvoiceNumber property to be specified.");
	TextBuffer ae = new TextBuffer();
	ae.Append("<request>");
	base.Encoder.WriteElement(ae, GetFieldName(0), GetFieldValue(0));
	base.Encoder.WriteElement(ae, GetFieldName(1), GetFieldValue(1));
	// The operation tag is opened from index 54 here and closed from the same index at the end, so
	// both tags carry the same name.
	ae.Append("<");
	ae.Append(GetFieldValue(54));
	ae.Append(">");
	base.Encoder.WriteElement(ae, GetFieldName(59), GetFieldValue(59));
	base.Encoder.WriteElement(ae, GetFieldName(24), GetFieldValue(24));
	if (GetTransactionKind() == 1) {
	  // Updates identify the existing recurrence by index 60 and resend indices 27 and 31 as
	  // avs_street_name and avs_zipcode.
	  base.Encoder.WriteElement(ae, GetFieldName(60), GetFieldValue(60));
	  base.Encoder.WriteElement(ae, "avs_street_name", GetFieldValue(27));
	  base.Encoder.WriteElement(ae, "avs_zipcode", GetFieldValue(31));
	  base.Encoder.WriteElement(ae, GetFieldName(46), GetFieldValue(46));
	  base.Encoder.WriteElement(ae, "add_num", FindExtraFieldValue("add_num"));
	  base.Encoder.WriteElement(ae, GetFieldName(49), GetFieldValue(49));
	  base.Encoder.WriteElement(ae, "hold", FindExtraFieldValue("hold"));
	} else if (GetTransactionKind() == 2) {
	  base.Encoder.WriteElement(ae, GetFieldName(60), GetFieldValue(60));
	  // Termination needs only the identifier at index 60, plus terminate set to "true".
	  base.Encoder.WriteElement(ae, "terminate", "true");
	} else {
	  base.Encoder.WriteElement(ae, GetFieldName(52), GetFieldValue(52));
	  base.Encoder.WriteElement(ae, GetFieldName(4), GetFieldValue(4));
	  base.Encoder.WriteElement(ae, GetFieldName(2), FormatExpirationDate(2));
	  // When GetECI() is empty, the crypt type defaults to "7".
	  base.Encoder.WriteElement(ae, "crypt_type", (LengthOf(GetECI()) > 0 ? GetECI() : "7"));
	  ae.Append("<cust_info>");
	  base.Encoder.WriteElement(ae, GetFieldName(33), GetFieldValue(33), true);
	  ae.Append("<billing>");
	  base.Encoder.WriteElement(ae, GetFieldName(25), GetFieldValue(25), true);
	  base.Encoder.WriteElement(ae, GetFieldName(26), GetFieldValue(26), true);
	  base.Encoder.WriteElement(ae, GetFieldName(27), GetFieldValue(27), true);
	  base.Encoder.WriteElement(ae, GetFieldName(29), GetFieldValue(29), true);
	  base.Encoder.WriteElement(ae, GetFieldName(30), GetFieldValue(30), true);
	  base.Encoder.WriteElement(ae, GetFieldName(31), GetFieldValue(31), true);
	  base.Encoder.WriteElement(ae, GetFieldName(32), GetFieldValue(32), true);
	  base.Encoder.WriteElement(ae, GetFieldName(34), GetFieldValue(34), true);
	  base.Encoder.WriteElement(ae, GetFieldName(35), GetFieldValue(35), true);
	  ae.Append("</billing>");
	  ae.Append("<shipping>");
	  base.Encoder.WriteElement(ae, GetFieldName(36), GetFieldValue(36), true);
	  base.Encoder.WriteElement(ae, GetFieldName(37), GetFieldValue(37), true);
	  base.Encoder.WriteElement(ae, GetFieldName(38), GetFieldValue(38), true);
	  base.Encoder.WriteElement(ae, GetFieldName(40), GetFieldValue(40), true);
	  base.Encoder.WriteElement(ae, GetFieldName(41), GetFieldValue(41), true);
	  base.Encoder.WriteElement(ae, GetFieldName(42), GetFieldValue(42), true);
	  base.Encoder.WriteElement(ae, GetFieldName(43), GetFieldValue(43), true);
	  base.Encoder.WriteElement(ae, GetFieldName(45), GetFieldValue(45), true);
	  ae.Append("</shipping>");
	  ae.Append("</cust_info>");
	  ae.Append("<recur>");
	  base.Encoder.WriteElement(ae, GetFieldName(47), GetFieldValue(47));
	  base.Encoder.WriteElement(ae, GetFieldName(50), GetFieldValue(50));
	  base.Encoder.WriteElement(ae, GetFieldName(49), GetFieldValue(49));
	  base.Encoder.WriteElement(ae, "start_now", FindExtraFieldValue("start_now"));
	  base.Encoder.WriteElement(ae, GetFieldName(48), GetFieldValue(48));
	  base.Encoder.WriteElement(ae, GetFieldName(46), GetFieldValue(46));
	  base.Encoder.WriteElement(ae, GetFieldName(52), GetFieldValue(52));
	  ae.Append("</recur>");
	  // al is reused. It first holds the two address-check fields for avs_info, then it is cleared
	  // so that cvd_info holds only indices 6 and 5.
	  TextBuffer al = new TextBuffer();
	  base.Encoder.WriteElement(al, "avs_street_name", GetFieldValue(27));
	  base.Encoder.WriteElement(al, "avs_zipcode", GetFieldValue(31));
	  base.Encoder.WriteElement(ae, "avs_info", al.GetText());
	  al.Clear();
	  base.Encoder.WriteElement(al, GetFieldName(6), GetFieldValue(6));
	  base.Encoder.WriteElement(al, GetFieldName(5), GetFieldValue(5));
	  base.Encoder.WriteElement(ae, "cvd_info", al.GetText());
	}
	ae.Append("</");
	ae.Append(GetFieldValue(54));
	ae.Append(">");
	ae.Append("</request>");
	SetRequestBody(ae.GetText());
	RunGatewayCall();
	SetSlashDelimitedField(response.GetData());
	int ar;
	// Any response field whose text is the literal "null" is replaced with an empty string through
	// OnFieldParsed, so later reads see an empty value instead.
	for (ar = 0; ar < ResponseFieldPaths.GetCount(); ar++) {
	  if (CompareOrdinal(GetResponseFieldValue(ar), "null") == 0) this.OnFieldParsed(ar, "");
	}
	try {
	  // Approval is set only for an exact "true" or "false". Any other text, or a lookup that
	  // throws CodedException, leaves the approval flag as it was. Kind 0 reads RecurSuccess, and
	  // kinds 1 and 2 read RecurUpdateSuccess.
	  if (GetTransactionKind() == 0) {
	    if (CompareOrdinal(GetProperty("/response/receipt/RecurSuccess"), "true") == 0) response.SetApproved(true);else if (CompareOrdinal(GetProperty("/response/receipt/RecurSuccess"), "false") == 0) response.SetApproved(false);
	  } else if (GetTransactionKind() == 1 || GetTransactionKind() == 2) {
	    if (CompareOrdinal(GetProperty("/response/receipt/RecurUpdateSuccess"), "true") == 0) response.SetApproved(true);else if (CompareOrdinal(GetProperty("/response/receipt/RecurUpdateSuccess"), "false") == 0) response.SetApproved(false);
	  }
	} catch (CodedException) {
	}
	return ab;
}
/// <summary>
/// Maps the request fields, adds a user id when needed, sends them through the fallback call, and
/// treats a "SUCCESS" text as approval. For kind 1 the reply is parsed a second time against the
/// record paths before the response fields are written. It always returns 0.
/// </summary>
protected internal  int ExecuteSimpleRequest() {
      	int ab = 0;
	MapRequestFields(false);
	// ssl_user_id is filled from GetMyVirtualMerchantUserId() only when the caller has not already
	// supplied it.
	if (LengthOf(FindExtraFieldValue("ssl_user_id")) == 0) {
	  AddFormField("ssl_user_id",GetMyVirtualMerchantUserId());
	}
	RunFallbackCall();
	SetPrimaryField(response.GetData());
	// QueryKeys and QueryValues are emptied before the second parse so that values from the first
	// parse do not mix with the record fields read at offset 20.
	if (GetTransactionKind() == 1) {
	  QueryKeys.Clear();
	  base.QueryValues.Clear();
	  ParseFieldsWithOffset(base.RecordFieldPaths, response.GetData(), 20);
	}
	response.WriteFields();
	// A reply that was not flagged approved but whose text is exactly "SUCCESS" is marked
	// approved. An already approved reply is not touched here.
	if (!response.IsApproved()) {
	  if (CompareOrdinal(response.GetText(), "SUCCESS") == 0) {
	    response.SetApproved(true);
	  }
	}
	return ab;
}
/// <summary>
/// Sends the mapped fields through the fallback call and writes the parsed response. For kind 2 the
/// card, customer and shipping data are cleared first, so MapRequestFields sees them empty.
/// </summary>
private int ResetConnection() {
      	int ab = 0;
	if (GetTransactionKind() == 2) {
	  card.Clear();
	  customer.ClearFields();
	  shippingInfo.Reset();
	}
	MapRequestFields(false);
	RunFallbackCall();
	SetPrimaryField(response.GetData());
	response.WriteFields();
	return ab;
}
/// <summary>
/// Builds an XML document holding a single transaction element named "ach" or "creditcard", chosen
/// by HasCardOrBillingData(), fills its inputs and sends it. Kinds 2 and 3 send a short identifying
/// set, while other kinds send the named request fields plus swipe and presence flags. For kind 3
/// the reply's decrypted expiry is split into fields 29 and 30.
/// </summary>
private int BuildInterfaceDriverRequest() {
      	int ab = 0;
	TextBuffer ae = new TextBuffer();
	ae.Append("<?xml version=\"1.0\"?>");
	ae.Append("<interface_driver>");
	ae.Append("<trans_catalog>");
	ae.Append("<transaction ");
	if (HasCardOrBillingData()) ae.Append("name=\"ach\">"); else ae.Append("name=\"creditcard\">");
	ae.Append("<inputs>");
	if (GetTransactionKind() == 2 || GetTransactionKind() == 3) {
	  // Kinds 2 and 3 send index 54, the credentials at 0 and 1, the identifier at 60 and the last
	  // four digits, and nothing more before the extras loop.
	  base.Encoder.WriteElement(ae, GetFieldName(54), GetFieldValue(54));
	  base.Encoder.WriteElement(ae, GetFieldName(0), GetFieldValue(0));
	  base.Encoder.WriteElement(ae, GetFieldName(1), GetFieldValue(1));
	  base.Encoder.WriteElement(ae, GetFieldName(60), GetFieldValue(60));
	  base.Encoder.WriteElement(ae, "last4digits", GetMerchantPartnersLast4Digits());
	} else {
	  // Every request field is written except index 24 and any field whose name is "NULL" or
	  // "FILLER". Index 63 is always written, but it carries an empty value unless
	  // HasCardOrBillingData() is true.
	  for (int i = 0; i < base.RequestFields.GetCount() ; i++) {	
	    if (i == 24) {
	      continue;
	    }
	    if (i == 63) {
	      base.Encoder.WriteElement(ae, GetFieldName(i), (HasCardOrBillingData() ? GetFieldValue(i) : ""), false);
	    }
	    else if (!(CompareOrdinal(GetFieldName(i), "NULL") == 0 || CompareOrdinal(GetFieldName(i), "FILLER") == 0)) {
	      base.Encoder.WriteElement(ae, GetFieldName(i), GetFieldValue(i), false);
	    }
	  }
	  // The magnetic stripe is URL-encoded before it is placed in the element. Encrypted stripes
	  // go in encryptedswipedata together with the reader type, and plain ones go in swipedata.
	  if (card.HasTrack1() || card.HasTrack2()) {
	    TextBuffer cmd = new TextBuffer();
	    cmd.AppendUrlEncoded(card.GetMagneticStripe());
	    if (card.IsEncrypted()) {
	      base.Encoder.WriteElement(ae, "encryptedswipedata", cmd.GetText());
	      base.Encoder.WriteIntElement(ae, "encryptedreadertype", GetMerchantPartnersReaderType());
	    }
	    else {	
	      base.Encoder.WriteElement(ae, "swipedata", cmd.GetText());
	    }
	  }
	  // cardpresent is sent when the cardPresent flag is set or either track is present.
	  // cardpresentreader depends only on the entry data source differing from 4.
	  if (cardPresent || card.HasTrack1() || card.HasTrack2()) {
	    base.Encoder.WriteElement(ae, "cardpresent", "1");
	  }
	  if(card.GetEntryDataSource() != 4) {
	    base.Encoder.WriteElement(ae, "cardpresentreader", "1");
	  }
	  // Kind 1 adds the last four digits. Other kinds in this branch add the profileactiontype
	  // extra and a recur_create value from FormatBooleanField(true).
	  if (GetTransactionKind() == 1) {
	  base.Encoder.WriteElement(ae, "last4digits", GetMerchantPartnersLast4Digits());
	  } else {
	  base.Encoder.WriteElement(ae, "profileactiontype", FindExtraFieldValue("profileactiontype"));
	  base.Encoder.WriteElement(ae, "recur_create", FormatBooleanField(true));
	  }
	}
	// All extra fields are copied except profileactiontype, which is written only in the branch
	// above, so kinds 1, 2 and 3 never send it.
	for (int i = 0; i < GetExtraFieldCount() ; i++) {
	  if (CompareOrdinal(GetExtraFieldName(i), "profileactiontype") != 0) {
	    base.Encoder.WriteElement(ae, GetExtraFieldName(i), GetExtraFieldValue(i));
	  }
	}
	ae.Append("</inputs>");
	ae.Append("</transaction>");
	ae.Append("</trans_catalog>");
	ae.Append("</interface_driver>");
	SetRequestBody(ae.GetText());
	RunGatewayCall();
	SetSlashDelimitedField(response.GetData());
	// Only kind 3 reads the expiry output. A missing path raises CodedException, which is
	// swallowed so fields 29 and 30 stay as they were.
	if (GetTransactionKind() == 3) {
	  try {
	    TextBuffer cmd = new TextBuffer();
	    cmd.Set(GetProperty("/interface_driver/trans_catalog/transaction/outputs/expdate_decrypt"));
						// Field 30 gets the text from index 2 onward. For a decrypted expiry like
						// "0527" that is "27", the year part.
						this.OnFieldParsed(30, cmd.Substring(2));
						// Substring(2) is read before Slice changes the buffer, so these two calls
						// must keep this order.
						cmd.Slice(0, 2);
			this.OnFieldParsed(29, cmd.GetText());
	  } catch (CodedException) {
	  }
	}
	return ab;
}
/// <summary>
/// Builds an XML profile request with credentials, customer fields and schedule fields, then sends
/// it with its own extra headers and content type. When HasCardOrBillingData() is true, account
/// fields are written in place of the card number and expiry. For kind 3 the returned card expiry
/// is split into fields 29 and 30.
/// </summary>
private int BuildProfileRequest() {
      	int ab = 0;
	TextBuffer ae = new TextBuffer();
	ae.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
	ae.Append("<Request>");
	ae.Append("<Profile>");
	base.Encoder.WriteElement(ae, "OrbitalConnectionUsername", orbitalConnectionUsername.GetText(), true);
	base.Encoder.WriteElement(ae, "OrbitalConnectionPassword", orbitalConnectionPassword.GetText(), true);
	base.Encoder.WriteElement(ae, GetFieldName(1), GetFieldValue(1), true);
	base.Encoder.WriteElement(ae, GetFieldName(0), GetFieldValue(0), true);
	base.Encoder.WriteElement(ae, GetFieldName(25), GetFieldValue(25));
	// Index 24 keeps its value only for kind 0. Every other kind sends that element with an empty
	// value.
	base.Encoder.WriteElement(ae, GetFieldName(24), (GetTransactionKind() == 0 ? GetFieldValue(24) : ""));
	base.Encoder.WriteElement(ae, GetFieldName(60), GetFieldValue(60));
	base.Encoder.WriteElement(ae, GetFieldName(27), GetFieldValue(27));
	base.Encoder.WriteElement(ae, GetFieldName(28), GetFieldValue(28));
	base.Encoder.WriteElement(ae, GetFieldName(29), GetFieldValue(29));
	base.Encoder.WriteElement(ae, GetFieldName(30), GetFieldValue(30));
	base.Encoder.WriteElement(ae, GetFieldName(31), GetFieldValue(31));
	base.Encoder.WriteElement(ae, GetFieldName(33), GetFieldValue(33));
	base.Encoder.WriteElement(ae, GetFieldName(34), GetFieldValue(34));
	base.Encoder.WriteElement(ae, GetFieldName(32), GetFieldValue(32));
	base.Encoder.WriteElement(ae, GetFieldName(54), GetFieldValue(54));
	base.Encoder.WriteElement(ae, "CustomerProfileOrderOverrideInd", GetOrbitalCustomerProfileOrderOverrideInd());
	base.Encoder.WriteElement(ae, "CustomerProfileFromOrderInd", GetOrbitalCustomerProfileFromOrderInd());
	base.Encoder.WriteElement(ae, GetFieldName(58), GetFieldValue(58));
	base.Encoder.WriteElement(ae, GetFieldName(46), GetFieldValue(46));
	// When HasCardOrBillingData() is true, a CustomerAccountType of "CC" is rewritten to "EC". Any
	// other value, or any case without that data, passes the extra through unchanged.
	if (HasCardOrBillingData() && CompareOrdinal(FindExtraFieldValue("CustomerAccountType"), "CC") == 0) {
	  base.Encoder.WriteElement(ae, "CustomerAccountType", "EC");
	} else {
	  base.Encoder.WriteElement(ae, "CustomerAccountType", FindExtraFieldValue("CustomerAccountType"));
	}
	base.Encoder.WriteElement(ae, "Status", FindExtraFieldValue("Status"));
	if (HasCardOrBillingData()) {
	  base.Encoder.WriteElement(ae, GetFieldName(14), GetFieldValue(14), true);
	  // When GetAccountClass() is 0, type 1 maps to "S" and any other type maps to "C". For other
	  // classes, only type 0 is accepted and maps to "X"; every other type throws.
	  if (bankAccount.GetAccountClass() == 0) {
	    if (bankAccount.GetAccountType() == 1) {
	      base.Encoder.WriteElement(ae, "ECPAccountType", "S");
	    } else {
	      base.Encoder.WriteElement(ae, "ECPAccountType", "C");
	    }
	  } else if (bankAccount.GetAccountType() == 0) {
	    base.Encoder.WriteElement(ae, "ECPAccountType", "X");
	  } else throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
	  base.Encoder.WriteElement(ae, GetFieldName(13), GetFieldValue(13), true);
	  base.Encoder.WriteElement(ae, "ECPBankPmtDlv", FindExtraFieldValue("ECPBankPmtDlv"), true);
	} else {
		// The card number is left out only when kind 3 has a non-empty GetSubscriptionId(); in every other
		// case it is written.
		if (!(GetTransactionKind() == 3 && LengthOf(GetSubscriptionId()) != 0)) {
		base.Encoder.WriteElement(ae, GetFieldName(4), GetFieldValue(4));
		}		if (LengthOf(FormatExpirationDate(2)) == 0) {
      base.Encoder.WriteElement(ae, GetFieldName(2), "0000");
	    } else if (CompareOrdinal(FormatExpirationDate(2), "0100") != 0) {
	      base.Encoder.WriteElement(ae, GetFieldName(2), FormatExpirationDate(2));
	    }
	}
	base.Encoder.WriteElement(ae, "MBType", FindExtraFieldValue("MBType"));
	base.Encoder.WriteElement(ae, "MBOrderIdGenerationMethod", FindExtraFieldValue("MBOrderIdGenerationMethod"));
	base.Encoder.WriteElement(ae, GetFieldName(50), GetFieldValue(50));
	base.Encoder.WriteElement(ae, GetFieldName(51), GetFieldValue(51));
	base.Encoder.WriteElement(ae, "MBRecurringNoEndDateFlag", FindExtraFieldValue("MBRecurringNoEndDateFlag"));
	// A negative payment count sends "~", a positive count sends the index 49 text, and zero omits
	// the element. For example, -1 gives "~" and 12 gives the field text.
	if (paymentSchedule.GetTotalPayments() < 0) {
	  base.Encoder.WriteElement(ae, GetFieldName(49), "~", true);
	} else if (paymentSchedule.GetTotalPayments() > 0) {
	  base.Encoder.WriteElement(ae, GetFieldName(49), GetFieldValue(49));
	}
	base.Encoder.WriteElement(ae, GetFieldName(48), GetFieldValue(48));
	for (int i = 0; i < ExtraFieldNames.GetCount() ; i++) {
	  // These keys were already written above from FindExtraFieldValue. They are skipped here so
	  // they do not appear twice in the profile.
	  if (!(CompareOrdinal(ExtraFieldNames.GetItemText(i), "CustomerAccountType") == 0 || CompareOrdinal(ExtraFieldNames.GetItemText(i), "MBOrderIdGenerationMethod") == 0 || CompareOrdinal(ExtraFieldNames.GetItemText(i), "ECPBankPmtDlv") == 0 || CompareOrdinal(ExtraFieldNames.GetItemText(i), "Status") == 0 || CompareOrdinal(ExtraFieldNames.GetItemText(i), "MBType") == 0 || CompareOrdinal(ExtraFieldNames.GetItemText(i), "MBRecurringNoEndDateFlag") == 0)) {
	    base.Encoder.WriteElement(ae, GetExtraFieldName(i), GetExtraFieldValue(i));
	  }
	}
	ae.Append("</Profile>");
	ae.Append("</Request>");
	// The header lines are joined with CRLF. Configured extra headers are appended after one more
	// CRLF only when they are non-empty, so no trailing separator is left otherwise.
	TextBuffer cmd = new TextBuffer();
	cmd.Append("Content-Transfer-Encoding: text\r\n");
	cmd.Append("MIME-Version: 1.0\r\n");
	cmd.Append("Request-Number: 1\r\n");
	cmd.Append("Document-Type: Request\r\n");
	cmd.Append("Interface-Version: IBiz E-Payment Integrator V6");
	if (LengthOf(GetConfiguredOtherHeaders()) > 0) {
	  cmd.Append("\r\n");
	  cmd.Append(GetConfiguredOtherHeaders());
	}
	SetExtraHeaders(cmd.GetText());
	this.SetRequestContentType("application/PTI60");
	SetRequestBody(ae.GetText());
	// If the call throws CodedException, the reply is still loaded before the exception is
	// rethrown, so response data from a failed call remains readable.
	try {
	  RunGatewayCall();
	}
	catch (CodedException exc) {
	SetSlashDelimitedField(response.GetData());
	throw exc;
	}
	SetSlashDelimitedField(response.GetData());
	// For kind 3 the expiry is split only when it is exactly four characters. For example, "0928"
	// gives "28" to field 30, and the leading part goes to field 29. Any other length leaves both
	// fields unset.
	if (GetTransactionKind() == 3) {
	    TextBuffer ff = new TextBuffer();
	    ff.Set(GetProperty("/Response/ProfileResp/CCExpireDate"));
      if (ff.GetLength() == 4) {
		  this.OnFieldParsed(30, ff.Substring(2));
		  ff.Slice(0, 2);
		  this.OnFieldParsed(29, ff.GetText());
      }
	}
	return ab;
}
/// <summary>
/// Sends the request as name=value pairs with protocol headers. It adds a fixed TRXTYPE of "R",
/// swipe data for non-keyed cards, and a USER field when none was given. After the call, the
/// address-check result is extended with AVSZIP, and for kind 3 the EXPDATE value is split into
/// fields 29 and 30.
/// </summary>
private int BuildNameValueRequest() {
      	int ab = 0;
	TextBuffer ae = new TextBuffer();
	TextBuffer al = new TextBuffer();
	this.SetRequestContentType("text/namevalue");
	ae.Set("X-VPS-VIT-CLIENT-CERTIFICATION-ID: YOUR_CERTIFICATION_ID\n");
	ae.Append("X-VPS-CLIENT-TIMEOUT: ");
	// The timeout header takes its value from this instance's ITimeoutProvider implementation.
	ae.Append(((ITimeoutProvider) this).GetTimeout());
	ae.Append("\n");
	ae.Append("X-VPS-VIT-Integration-Product: InPay\n");
	ae.Append("X-VPS-VIT-Integration-Version: 6.0");
	// The request id header is added only when a transaction id exists. The base headers are
	// separated by "\n", while configured extra headers are joined with "\r\n".
	if (LengthOf(GetTransactionId()) > 0) {
	  ae.Append("\nX-VPS-REQUEST-ID: ");
	  ae.Append(GetTransactionId());
	}
	if (LengthOf(GetConfiguredOtherHeaders()) > 0) {
	  ae.Append("\r\n");
	  ae.Append(GetConfiguredOtherHeaders());
	}
	SetExtraHeaders(ae.GetText());
	// For kind 2 the card is cleared before the fields are mapped, so that request carries no card
	// data.
	if (GetTransactionKind() == 2) {
	  card.Clear();
	}
	AddFormField("TRXTYPE", "R");
	MapRequestFields(false);
	// Non-keyed cards add a field whose name embeds the stripe length. For example, a 37-character
	// stripe becomes SWIPE[37], with the stripe as its value.
	if (!card.IsKeyed()) {
	  al.Clear();
	  al.Set("SWIPE[");
	  al.Append(LengthOf(card.GetMagneticStripe()));
	  al.Append("]");
	  AddFormField(al.GetText(), card.GetMagneticStripe());
	}
	// USER is filled from the merchant login only when the caller did not supply a USER extra
	// field.
	if (ExtraFieldNames.IndexOfItem("USER") < 0) {
	  AddFormField("USER", GetMerchantLogin());
	}
	// Parts are joined as name=value, appended as is, with "&" between them and none after the
	// last. Two parts A=1 and B=2 give "A=1&B=2".
	FieldBag format = new FieldBag();
	for (int i = 0; i < base.GetFormPartCount(); i++) {
	  FormDataPart cur = GetFormPart(i);
	  format.Append(cur.GetDispositionName());
	  format.Append("=");
	  format.Append(cur.GetContentId());
	  if (i < base.GetFormPartCount() - 1) {
	    format.Append("&");
	  }
	}
	ClearLastExchange(0);
	SetRequestBody(format.GetBytes());
	RunGatewayCall();
	SetPrimaryField(response.GetData());
	al.Clear();
	// The address-check result becomes the existing result followed directly by the AVSZIP
	// property, so "Y" and "N" give "YN".
	al.Set(response.GetAvsResult());
	al.Append(GetProperty("AVSZIP"));
	response.SetAvsResult(al.GetText());
	// Kind 3 splits EXPDATE: the text from index 2 onward goes to field 30 and the sliced leading
	// part goes to field 29.
	if (GetTransactionKind() == 3) {
	  al.Clear();
	    al.Append(GetProperty("EXPDATE"));
				this.OnFieldParsed(30, al.Substring(2));
				al.Slice(0, 2);
				this.OnFieldParsed(29, al.GetText());
	}
	return ab;
}
/// <summary>
/// Sends a URL-encoded form post ending in "endofdata&amp;". Kind 2 first clears the card,
/// customer, invoice and amount, then sends only the credentials and indices 54 and 60. Other kinds
/// send the mapped fields, and kind 0 also adds index 54 as "20" or "10".
/// </summary>
private int BuildPostRequest() {
      	int ab = 0;
	if (GetTransactionKind() == 2) {
	  card.Clear();
	  customer.ClearFields();
	  SetInvoiceNumber("");
	  SetTransactionAmount("");
	}
	// For kinds 1 and 2, or when HasCardOrBillingData() is true, an existing pg_avs_method extra
	// is adjusted. With that data, "11111" becomes "00000". Without it, the extra's name and value
	// are both blanked.
	if (GetTransactionKind() == 1 || GetTransactionKind() == 2 || HasCardOrBillingData()) {
	  int i = ExtraFieldNames.IndexOfItem("pg_avs_method");
	  if (i >= 0) {
	    if (HasCardOrBillingData()) {
	      if (CompareOrdinal(ExtraFieldValues.GetItemText(i), "11111") == 0) {
		ExtraFieldValues.SetItem(i, "00000");
	      }
	     }
	    else {
	      ExtraFieldNames.SetItem(i, "");
	      ExtraFieldValues.SetItem(i, "");
	    }
	   }
	}
	if (GetTransactionKind() == 2) {
	  AddFormField(GetFieldName(0), GetFieldValue(0));
	  AddFormField(GetFieldName(1), GetFieldValue(1));
	  AddFormField(GetFieldName(54), GetFieldValue(54));
	  AddFormField(GetFieldName(60), GetFieldValue(60));
	} else {
	  MapRequestFields(false);
	  // Kind 0 sets index 54 to "20" when HasCardOrBillingData() is true and to "10" otherwise.
	  if (GetTransactionKind() == 0) {
	    if (HasCardOrBillingData()) {
	      AddFormField(GetFieldName(54), "20");
	    } else {
	      AddFormField(GetFieldName(54), "10");
	    }
	  }
	}
	// Every name and value is URL-encoded and each pair is followed by "&", then the fixed
	// terminator is appended. Parts A=1 and B=2 give "A=1&B=2&endofdata&".
	TextBuffer format = new TextBuffer();
	for (int i = 0; i < base.GetFormPartCount(); i++) {
	  FormDataPart cur = GetFormPart(i);
	  format.AppendUrlEncoded(cur.GetDispositionName());
	  format.Append('=');
	  format.AppendUrlEncoded(cur.GetContentId());
	  format.Append('&');
	}
	format.Append("endofdata&");
	SetRequestBody(format.GetText());
	RunGatewayCall();
	SetPrimaryField(response.GetData());
	response.WriteFields();
	return ab;
}
  }
}
