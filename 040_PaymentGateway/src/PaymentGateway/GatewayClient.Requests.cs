using System;
using System.Text;

namespace PaymentGateway {
  internal sealed partial class GatewayClient : GatewayFieldMap {
    private int BuildSubscriptionRequest() {
      	int ab = 0;
	// The merchant id is written into the root element's attribute. It must be non-empty before
	// any XML is built.
	if (x(email()) == 0) throw new CodedException(593, "This gateway requires the MerchantCode config be set with the merchant id supplied to you by Litle.");
	ValueList ae = new ValueList();
	TextBuffer ar = new TextBuffer();
	WriteFixedFields(ae, true, true);
	ar.E("<litleOnlineRequest version=\"8.24\" xmlns=\"http://www.litle.com/schema\" merchantId=\"");
	ar.E(email());
	ar.E("\">\r\n");
	ar.E("<authentication>\r\n");
	base.Encoder.s(ar, GetFieldName(0), GetFieldValue(0));
	base.Encoder.s(ar, GetFieldName(1), GetFieldValue(1));
	ar.E("\r\n</authentication>\r\n");
	// litleType2() selects the kind of request: 0 is a plan, 1 is a subscription, and anything
	// else throws. transactionKind() then selects create, update or cancel within that kind.
	if (litleType2() == 0) {
	  if (transactionKind() == 0) {
	    ar.E("<createPlan>\r\n");
	    base.Encoder.s(ar, GetFieldName(56), GetFieldValue(56));
	    base.Encoder.s(ar, GetFieldName(57), GetFieldValue(57));
	    base.Encoder.s(ar, GetFieldName(58), GetFieldValue(58));
	    base.Encoder.s(ar, GetFieldName(48), GetFieldValue(48));
	    base.Encoder.s(ar, GetFieldName(46), GetFieldValue(46));
	    base.Encoder.s(ar, GetFieldName(49), GetFieldValue(49));
	    base.Encoder.s(ar, GetFieldName(53), GetFieldValue(53));
	    base.Encoder.s(ar, "trialIntervalType", shippingState2());
	    base.Encoder.s(ar, "active", FindResponseValue("active"));
	    ar.E("\r\n</createPlan>\r\n");
	  } else if (transactionKind() == 1) {
	    ar.E("<updatePlan>\r\n");
	    base.Encoder.s(ar, "planCode", GetFieldValue(60));
	    base.Encoder.s(ar, "active", FindResponseValue("active"));
	    ar.E("\r\n</updatePlan>\r\n");
	  } else {
	    throw new CodedException(593, "Method not supported for 'Plan' LitleTransactionType.");
	  }
	} else if (litleType2() == 1) {
	  if (transactionKind() == 0) {
	    // The SubscriptionDesc check only runs when a subscription is being created.
	    if (x(transactionKey()) == 0) throw new CodedException(593, "This gateway requires the SubscriptionDesc property for all transactions.");
	    // The opening element name comes from the authType value, and the closing tag at the end
	    // of this block reuses the same value. Both places must read the same key so the XML stays
	    // well formed.
	    ar.E("<");
	    ar.E(FindResponseValue("authType"));
	    if (x(FindResponseValue("id")) > 0) {
	      ar.E(" id=\"");
	      ar.E(FindResponseValue("id"));
	      ar.E("\"");
	    }
	    if (x(GetFieldValue(58)) > 0) {
	      ar.E(" reportGroup=\"");
	      ar.E(GetFieldValue(58));
	      ar.E("\"");
	    }
	    if (x(GetFieldValue(24)) > 0) {
	      ar.E(" customerId=\"");
	      ar.E(GetFieldValue(24));
	      ar.E("\"");
	    }
	    ar.E(">\r\n  ");
	    // The InvoiceNumber check runs after the opening tag has been written. When it throws, the
	    // partly built buffer is simply discarded.
	    if (x(GetFieldValue(59)) == 0) throw new CodedException(593, "Litle requires the InvoiceNumber property for this type of transaction.");
	    base.Encoder.s(ar, GetFieldName(59), GetFieldValue(59));
	    base.Encoder.V(ar, GetFieldName(52), GetFieldValue(52), true);
	    // When there is nothing to send and the source is "ecommerce", "retail" is sent instead.
	    // Every other combination passes the configured orderSource through.
	    if (IsNothingToSend() && b(FindResponseValue("orderSource"), "ecommerce") == 0) {
	      base.Encoder.s(ar, "orderSource", "retail");
	    } else {
	      base.Encoder.s(ar, "orderSource", FindResponseValue("orderSource"));
	    }
	    TextBuffer _fcv = new TextBuffer();
	    ar.E("\r\n<billToAddress>\r\n");
	    base.Encoder.s(ar, GetFieldName(7), GetFieldValue(7));
	    base.Encoder.s(ar, GetFieldName(25), GetFieldValue(25));
	    base.Encoder.s(ar, GetFieldName(26), GetFieldValue(26));
	    base.Encoder.s(ar, GetFieldName(27), GetFieldValue(27));
	    base.Encoder.s(ar, GetFieldName(28), GetFieldValue(28));
	    base.Encoder.s(ar, GetFieldName(29), GetFieldValue(29));
	    base.Encoder.s(ar, GetFieldName(30), GetFieldValue(30));
	    base.Encoder.s(ar, GetFieldName(31), GetFieldValue(31));
	    base.Encoder.s(ar, GetFieldName(32), GetFieldValue(32));
	    base.Encoder.s(ar, GetFieldName(33), GetFieldValue(33));
	    base.Encoder.s(ar, GetFieldName(34), GetFieldValue(34));
	    ar.E("\r\n</billToAddress>\r\n");
	    base.Encoder.s(_fcv, GetFieldName(36), GetFieldValue(36));
	    base.Encoder.s(_fcv, GetFieldName(38), GetFieldValue(38));
	    base.Encoder.s(_fcv, GetFieldName(39), GetFieldValue(39));
	    base.Encoder.s(_fcv, GetFieldName(40), GetFieldValue(40));
	    base.Encoder.s(_fcv, GetFieldName(41), GetFieldValue(41));
	    base.Encoder.s(_fcv, GetFieldName(42), GetFieldValue(42));
	    base.Encoder.s(_fcv, GetFieldName(43), GetFieldValue(43));
	    base.Encoder.s(_fcv, GetFieldName(44), GetFieldValue(44));
	    base.Encoder.s(_fcv, GetFieldName(45), GetFieldValue(45));
	    // The ship-to fields are built in their own buffer and written as one wrapped element.
	    // This gives shipToAddress the same shape as billToAddress.
	    base.Encoder.s(ar, "shipToAddress", _fcv.N());
	    ar.E("<card>\r\n");
	    // When J() is false, the track data is sent. Otherwise the number and expiry are sent as
	    // keyed fields.
	    if (!((CardCore)card).J()) {
	      base.Encoder.s(ar, "track", card.p());
	      } else {
	      		base.Encoder.s(ar, GetFieldName(8), GetFieldValue(8));
		base.Encoder.s(ar, GetFieldName(4), GetFieldValue(4));
		base.Encoder.s(ar, GetFieldName(2), FormatExpirationDate(2));
	    }
	    base.Encoder.s(ar, GetFieldName(5), GetFieldValue(5));
	    ar.E("\r\n</card>");
	    if (IsNothingToSend()) {
	      ar.E("<pos>");
	      base.Encoder.s(ar, "capability", (x(lastName()) > 0 ? lastName() : "magstripe"));
	      // "notused" takes priority over every other entry mode. Keyed cards come next, then W()
	      // == 0 selects track1, and every other value selects track2.
	      if (b(lastName(), "notused") == 0) {
		base.Encoder.s(ar, "entryMode", "notused");
	      } else if (((CardCore)card).J()) {
		base.Encoder.s(ar, "entryMode", "keyed");
	      } else if (card.W() == 0) {
		base.Encoder.s(ar, "entryMode", "track1");
	      } else {
		base.Encoder.s(ar, "entryMode", "track2");
	      }
	      base.Encoder.s(ar, "cardholderId", (x(shippingAddress2()) > 0 ? shippingAddress2() : "signature"));
	      ar.E("</pos>");
	    }
	    ar.E("\r\n<recurringRequest>\r\n");
	    ar.E("<subscription>\r\n");
	    base.Encoder.s(ar, GetFieldName(56), GetFieldValue(56));
	    base.Encoder.s(ar, GetFieldName(49), GetFieldValue(49));
	    base.Encoder.s(ar, GetFieldName(50), GetFieldValue(50));
	    base.Encoder.s(ar, GetFieldName(46), GetFieldValue(46));
	    ar.E(this.shippingCity2());
	    ar.E("\r\n</subscription>\r\n");
	    ar.E("</recurringRequest>\r\n");
	    ar.E("</");
	    ar.E(FindResponseValue("authType"));
	    ar.E(">\r\n");
	  } else if (transactionKind() == 1) {
	    ar.E("<updateSubscription>\r\n");
	    base.Encoder.s(ar, "subscriptionId", GetFieldValue(60));
	    base.Encoder.s(ar, GetFieldName(56), GetFieldValue(56));
	    TextBuffer _fcw = new TextBuffer();
	    base.Encoder.s(_fcw, GetFieldName(7), GetFieldValue(7));
	    base.Encoder.s(_fcw, GetFieldName(25), GetFieldValue(25));
	    base.Encoder.s(_fcw, GetFieldName(26), GetFieldValue(26));
	    base.Encoder.s(_fcw, GetFieldName(27), GetFieldValue(27));
	    base.Encoder.s(_fcw, GetFieldName(28), GetFieldValue(28));
	    base.Encoder.s(_fcw, GetFieldName(29), GetFieldValue(29));
	    base.Encoder.s(_fcw, GetFieldName(30), GetFieldValue(30));
	    base.Encoder.s(_fcw, GetFieldName(31), GetFieldValue(31));
	    base.Encoder.s(_fcw, GetFieldName(32), GetFieldValue(32));
	    base.Encoder.s(_fcw, GetFieldName(33), GetFieldValue(33));
	    base.Encoder.s(_fcw, GetFieldName(34), GetFieldValue(34));
	    base.Encoder.s(ar, "billToAddress", _fcw.N());
	    // The buffer is cleared and reused for the card element after the billing address has been
	    // copied out.
	    _fcw.s();
	    if (!((CardCore)card).J()) {
	      base.Encoder.s(_fcw, "track", card.p());
	      } else {
	      base.Encoder.s(_fcw, GetFieldName(8), GetFieldValue(8));
		base.Encoder.s(_fcw, GetFieldName(4), GetFieldValue(4));
		base.Encoder.s(_fcw, GetFieldName(2), FormatExpirationDate(2));
	    }
	    base.Encoder.s(_fcw, GetFieldName(5), GetFieldValue(5));
	    base.Encoder.s(ar, "card", _fcw.N());
	    base.Encoder.s(ar, "billingDate", GetFieldValue(50));
	    ar.E(this.shippingCity2());
	    ar.E("</updateSubscription>\r\n");
	  } else if (transactionKind() == 2) {
	    ar.E("<cancelSubscription>\r\n");
	    base.Encoder.s(ar, "subscriptionId", GetFieldValue(60));
	    ar.E("</cancelSubscription>\r\n");
	  }
	} else {
	  throw new CodedException(593, "LitleTransactionType must be 0 or 1.");
	}
	ar.E("</litleOnlineRequest>");
	this.xA("text/xml; charset=utf-8");
	this.xU(ar.M());
	RunGatewayCall();
	SetSlashDelimitedField(response.GetQuantity());
	try {
	  // The subscription fields are copied back only when a responseCode is present. Lookup errors
	  // are swallowed, so a reply that is missing these fields leaves them unchanged.
	  if (x(GetProperty("/litleOnlineResponse/[1]/recurringResponse/responseCode")) > 0) {
	    response.SetCommodity(GetProperty("/litleOnlineResponse/[1]/recurringResponse/subscriptionId"));
	    response.SetCategory(GetProperty("/litleOnlineResponse/[1]/recurringResponse/responseCode"));
	    response.SetUrl(GetProperty("/litleOnlineResponse/[1]/recurringResponse/responseMessage"));
	  }
	} catch (CodedException) {
	}
	return ab;
}
private int BuildCardRequest() {
      	int ab = 0;
	// Login, password and invoice number are all checked before the request is built. Field 54
	// supplies the inner element name, which is used for both the opening and closing tag.
	if (x(GetFieldValue(0)) == 0) throw new CodedException(511, "Moneris requires the MerchantLogin property to be specified.");
	if (x(GetFieldValue(1)) == 0) throw new CodedException(511, "Moneris requires the MerchantPassword property to be specified.");
	if (x(GetFieldValue(59)) == 0) throw new CodedException(511, "Moneris requires the InvoiceNumber property to be specified.");
	TextBuffer ae = new TextBuffer();
	ae.E("<request>");
	base.Encoder.s(ae, GetFieldName(0), GetFieldValue(0));
	base.Encoder.s(ae, GetFieldName(1), GetFieldValue(1));
	ae.E("<");
	ae.E(GetFieldValue(54));
	ae.E(">");
	base.Encoder.s(ae, GetFieldName(59), GetFieldValue(59));
	base.Encoder.s(ae, GetFieldName(24), GetFieldValue(24));
	if (transactionKind() == 1) {
	  base.Encoder.s(ae, GetFieldName(60), GetFieldValue(60));
	  base.Encoder.s(ae, "avs_street_name", GetFieldValue(27));
	  base.Encoder.s(ae, "avs_zipcode", GetFieldValue(31));
	  base.Encoder.s(ae, GetFieldName(46), GetFieldValue(46));
	  base.Encoder.s(ae, "add_num", FindResponseValue("add_num"));
	  base.Encoder.s(ae, GetFieldName(49), GetFieldValue(49));
	  base.Encoder.s(ae, "hold", FindResponseValue("hold"));
	} else if (transactionKind() == 2) {
	  base.Encoder.s(ae, GetFieldName(60), GetFieldValue(60));
	  base.Encoder.s(ae, "terminate", "true");
	} else {
	  base.Encoder.s(ae, GetFieldName(52), GetFieldValue(52));
	  base.Encoder.s(ae, GetFieldName(4), GetFieldValue(4));
	  base.Encoder.s(ae, GetFieldName(2), FormatExpirationDate(2));
	  // When proxyHost() is empty, the crypt type defaults to "7".
	  base.Encoder.s(ae, "crypt_type", (x(proxyHost()) > 0 ? proxyHost() : "7"));
	  ae.E("<cust_info>");
	  base.Encoder.V(ae, GetFieldName(33), GetFieldValue(33), true);
	  ae.E("<billing>");
	  base.Encoder.V(ae, GetFieldName(25), GetFieldValue(25), true);
	  base.Encoder.V(ae, GetFieldName(26), GetFieldValue(26), true);
	  base.Encoder.V(ae, GetFieldName(27), GetFieldValue(27), true);
	  base.Encoder.V(ae, GetFieldName(29), GetFieldValue(29), true);
	  base.Encoder.V(ae, GetFieldName(30), GetFieldValue(30), true);
	  base.Encoder.V(ae, GetFieldName(31), GetFieldValue(31), true);
	  base.Encoder.V(ae, GetFieldName(32), GetFieldValue(32), true);
	  base.Encoder.V(ae, GetFieldName(34), GetFieldValue(34), true);
	  base.Encoder.V(ae, GetFieldName(35), GetFieldValue(35), true);
	  ae.E("</billing>");
	  ae.E("<shipping>");
	  base.Encoder.V(ae, GetFieldName(36), GetFieldValue(36), true);
	  base.Encoder.V(ae, GetFieldName(37), GetFieldValue(37), true);
	  base.Encoder.V(ae, GetFieldName(38), GetFieldValue(38), true);
	  base.Encoder.V(ae, GetFieldName(40), GetFieldValue(40), true);
	  base.Encoder.V(ae, GetFieldName(41), GetFieldValue(41), true);
	  base.Encoder.V(ae, GetFieldName(42), GetFieldValue(42), true);
	  base.Encoder.V(ae, GetFieldName(43), GetFieldValue(43), true);
	  base.Encoder.V(ae, GetFieldName(45), GetFieldValue(45), true);
	  ae.E("</shipping>");
	  ae.E("</cust_info>");
	  ae.E("<recur>");
	  base.Encoder.s(ae, GetFieldName(47), GetFieldValue(47));
	  base.Encoder.s(ae, GetFieldName(50), GetFieldValue(50));
	  base.Encoder.s(ae, GetFieldName(49), GetFieldValue(49));
	  base.Encoder.s(ae, "start_now", FindResponseValue("start_now"));
	  base.Encoder.s(ae, GetFieldName(48), GetFieldValue(48));
	  base.Encoder.s(ae, GetFieldName(46), GetFieldValue(46));
	  base.Encoder.s(ae, GetFieldName(52), GetFieldValue(52));
	  ae.E("</recur>");
	  TextBuffer al = new TextBuffer();
	  base.Encoder.s(al, "avs_street_name", GetFieldValue(27));
	  base.Encoder.s(al, "avs_zipcode", GetFieldValue(31));
	  base.Encoder.s(ae, "avs_info", al.N());
	  // The buffer is cleared so it can be reused for the cvd_info group.
	  al.s();
	  base.Encoder.s(al, GetFieldName(6), GetFieldValue(6));
	  base.Encoder.s(al, GetFieldName(5), GetFieldValue(5));
	  base.Encoder.s(ae, "cvd_info", al.N());
	}
	ae.E("</");
	ae.E(GetFieldValue(54));
	ae.E(">");
	ae.E("</request>");
	xU(ae.M());
	RunGatewayCall();
	SetSlashDelimitedField(response.GetQuantity());
	int ar;
	// A literal "null" returned by the gateway is stored as an empty string.
	for (ar = 0; ar < ResponseFieldPaths.GetCount(); ar++) {
	  if (b(GetResponseValue3(ar), "null") == 0) this.OnFieldParsed(ar, "");
	}
	try {
	  if (transactionKind() == 0) {
	    // The success flag is set only for an exact "true" or "false". Any other value, or a
	    // missing node, leaves it unchanged.
	    if (b(GetProperty("/response/receipt/RecurSuccess"), "true") == 0) response.SetEnabled(true);else if (b(GetProperty("/response/receipt/RecurSuccess"), "false") == 0) response.SetEnabled(false);
	  } else if (transactionKind() == 1 || transactionKind() == 2) {
	    if (b(GetProperty("/response/receipt/RecurUpdateSuccess"), "true") == 0) response.SetEnabled(true);else if (b(GetProperty("/response/receipt/RecurUpdateSuccess"), "false") == 0) response.SetEnabled(false);
	  }
	} catch (CodedException) {
	}
	return ab;
}
protected internal  int ExecuteSimpleRequest() {
      	int ab = 0;
	MapRequestFields(false);
	// ssl_user_id is filled from bankRoutingNumber2() only when the caller has not already
	// supplied it.
	if (x(FindResponseValue("ssl_user_id")) == 0) {
	  u("ssl_user_id",bankRoutingNumber2());
	}
	RunFallbackCall();
	SetPrimaryField(response.GetQuantity());
	if (transactionKind() == 1) {
	  QueryKeys.Clear();
	  base.QueryValues.Clear();
	  // Update replies are parsed again, starting at offset 20, after the query lists have been
	  // cleared.
	  ParseFieldsWithOffset(base.RecordFieldPaths, response.GetQuantity(), 20);
	}
	response.WriteFields();
	// A reply that was not marked enabled but whose URL field reads "SUCCESS" is treated as a
	// success.
	if (!response.IsEnabled()) {
	  if (b(response.GetUrl(), "SUCCESS") == 0) {
	    response.SetEnabled(true);
	  }
	}
	return ab;
}
private int ResetConnection() {
      	int ab = 0;
	// Kind 2 clears the card, customer and address data before mapping, so the request does not
	// carry them.
	if (transactionKind() == 2) {
	  card.J();
	  customer.ClearFields();
	  addressFields.Reset();
	}
	MapRequestFields(false);
	RunFallbackCall();
	SetPrimaryField(response.GetQuantity());
	response.WriteFields();
	return ab;
}
private int BuildInterfaceDriverRequest() {
      	int ab = 0;
	TextBuffer ae = new TextBuffer();
	ae.E("<?xml version=\"1.0\"?>");
	ae.E("<interface_driver>");
	ae.E("<trans_catalog>");
	ae.E("<transaction ");
	// Bank data selects the "ach" transaction. Otherwise "creditcard" is used.
	if (HasCardOrBillingData()) ae.E("name=\"ach\">"); else ae.E("name=\"creditcard\">");
	ae.E("<inputs>");
	if (transactionKind() == 2 || transactionKind() == 3) {
	  base.Encoder.s(ae, GetFieldName(54), GetFieldValue(54));
	  base.Encoder.s(ae, GetFieldName(0), GetFieldValue(0));
	  base.Encoder.s(ae, GetFieldName(1), GetFieldValue(1));
	  base.Encoder.s(ae, GetFieldName(60), GetFieldValue(60));
	  base.Encoder.s(ae, "last4digits", shippingCountry2());
	} else {
	  for (int i = 0; i < base.RequestFields.GetCount() ; i++) {	
	    // Field 24 is never written in this loop. Field 63 is always written, but it is blank
	    // unless bank data is present.
	    if (i == 24) {
	      continue;
	    }
	    if (i == 63) {
	      base.Encoder.V(ae, GetFieldName(i), (HasCardOrBillingData() ? GetFieldValue(i) : ""), false);
	    }
	    else if (!(b(GetFieldName(i), "NULL") == 0 || b(GetFieldName(i), "FILLER") == 0)) {
	      base.Encoder.V(ae, GetFieldName(i), GetFieldValue(i), false);
	    }
	  }
	  if (card.lE() || card.ll()) {
	    TextBuffer cmd = new TextBuffer();
	    cmd.tH(card.p());
	    if (((CardCore)card).r()) {
	      base.Encoder.s(ae, "encryptedswipedata", cmd.N());
	      base.Encoder.V(ae, "encryptedreadertype", readerType2());
	    }
	    else {	
	      base.Encoder.s(ae, "swipedata", cmd.N());
	    }
	  }
	  if (cardPresent || card.lE() || card.ll()) {
	    base.Encoder.s(ae, "cardpresent", "1");
	  }
	  // Every reader type except 4 adds cardpresentreader.
	  if(card.W() != 4) {
	    base.Encoder.s(ae, "cardpresentreader", "1");
	  }
	  if (transactionKind() == 1) {
	  base.Encoder.s(ae, "last4digits", shippingCountry2());
	  } else {
	  base.Encoder.s(ae, "profileactiontype", FindResponseValue("profileactiontype"));
	  base.Encoder.s(ae, "recur_create", FormatBooleanField(true));
	  }
	}
	for (int i = 0; i < GetResponseCount() ; i++) {
	  // profileactiontype is excluded here because, outside kinds 2 and 3, it was already written
	  // above.
	  if (b(((PaymentMessage)this).GetResponseKey(i), "profileactiontype") != 0) {
	    base.Encoder.s(ae, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i));
	  }
	}
	ae.E("</inputs>");
	ae.E("</transaction>");
	ae.E("</trans_catalog>");
	ae.E("</interface_driver>");
	xU(ae.M());
	RunGatewayCall();
	SetSlashDelimitedField(response.GetQuantity());
	if (transactionKind() == 3) {
	  try {
	    TextBuffer cmd = new TextBuffer();
	    cmd.w(GetProperty("/interface_driver/trans_catalog/transaction/outputs/expdate_decrypt"));
						// Field 30 gets the text from index 2 onward. For a decrypted expiry like
						// "0527" that is "27", the year part.
						this.OnFieldParsed(30, cmd.tX(2));
						cmd.a(0, 2);
			// Only the first two characters are kept here; the last two were already taken as
			// field 30. For "0527", field 30 gets "27" and field 29 gets "05".
			this.OnFieldParsed(29, cmd.N());
	  } catch (CodedException) {
	  }
	}
	return ab;
}
private int BuildProfileRequest() {
      	int ab = 0;
	TextBuffer ae = new TextBuffer();
	ae.E("<?xml version=\"1.0\" encoding=\"UTF-8\" ?>");
	ae.E("<Request>");
	ae.E("<Profile>");
	base.Encoder.V(ae, "OrbitalConnectionUsername", connectionUsernameBuilder.N(), true);
	base.Encoder.V(ae, "OrbitalConnectionPassword", connectionPasswordBuilder.N(), true);
	base.Encoder.V(ae, GetFieldName(1), GetFieldValue(1), true);
	base.Encoder.V(ae, GetFieldName(0), GetFieldValue(0), true);
	base.Encoder.s(ae, GetFieldName(25), GetFieldValue(25));
	base.Encoder.s(ae, GetFieldName(24), (transactionKind() == 0 ? GetFieldValue(24) : ""));
	base.Encoder.s(ae, GetFieldName(60), GetFieldValue(60));
	base.Encoder.s(ae, GetFieldName(27), GetFieldValue(27));
	base.Encoder.s(ae, GetFieldName(28), GetFieldValue(28));
	base.Encoder.s(ae, GetFieldName(29), GetFieldValue(29));
	base.Encoder.s(ae, GetFieldName(30), GetFieldValue(30));
	base.Encoder.s(ae, GetFieldName(31), GetFieldValue(31));
	base.Encoder.s(ae, GetFieldName(33), GetFieldValue(33));
	base.Encoder.s(ae, GetFieldName(34), GetFieldValue(34));
	base.Encoder.s(ae, GetFieldName(32), GetFieldValue(32));
	base.Encoder.s(ae, GetFieldName(54), GetFieldValue(54));
	base.Encoder.s(ae, "CustomerProfileOrderOverrideInd", receiptEmail2());
	base.Encoder.s(ae, "CustomerProfileFromOrderInd", receiptOption2());
	base.Encoder.s(ae, GetFieldName(58), GetFieldValue(58));
	base.Encoder.s(ae, GetFieldName(46), GetFieldValue(46));
	// An account type of "CC" is replaced with "EC" whenever bank data is present, so that a
	// card-type default is not sent together with ECP fields.
	if (HasCardOrBillingData() && b(FindResponseValue("CustomerAccountType"), "CC") == 0) {
	  base.Encoder.s(ae, "CustomerAccountType", "EC");
	} else {
	  base.Encoder.s(ae, "CustomerAccountType", FindResponseValue("CustomerAccountType"));
	}
	base.Encoder.s(ae, "Status", FindResponseValue("Status"));
	if (HasCardOrBillingData()) {
	  base.Encoder.V(ae, GetFieldName(14), GetFieldValue(14), true);
	  // When GetClass() is 0, type 1 maps to "S" and any other type maps to "C". For other
	  // classes, only type 0 is accepted and maps to "X"; every other type throws.
	  if (bankAccount.GetClass() == 0) {
	    if (bankAccount.GetType() == 1) {
	      base.Encoder.s(ae, "ECPAccountType", "S");
	    } else {
	      base.Encoder.s(ae, "ECPAccountType", "C");
	    }
	  } else if (bankAccount.GetType() == 0) {
	    base.Encoder.s(ae, "ECPAccountType", "X");
	  } else throw new CodedException(593, "Business Savings accounts are not supported by this gateway.");
	  base.Encoder.V(ae, GetFieldName(13), GetFieldValue(13), true);
	  base.Encoder.V(ae, "ECPBankPmtDlv", FindResponseValue("ECPBankPmtDlv"), true);
	} else {
		// The card number is left out only when kind 3 has a non-empty loginId(); in every other
		// case it is written.
		if (!(transactionKind() == 3 && x(loginId()) != 0)) {
		base.Encoder.s(ae, GetFieldName(4), GetFieldValue(4));
		}		if (x(FormatExpirationDate(2)) == 0) {
      // An empty expiration is sent as "0000". The value "0100" leaves the element out entirely,
      // and any other value is passed through unchanged.
      base.Encoder.s(ae, GetFieldName(2), "0000");
	    } else if (b(FormatExpirationDate(2), "0100") != 0) {
	      base.Encoder.s(ae, GetFieldName(2), FormatExpirationDate(2));
	    }
	}
	base.Encoder.s(ae, "MBType", FindResponseValue("MBType"));
	base.Encoder.s(ae, "MBOrderIdGenerationMethod", FindResponseValue("MBOrderIdGenerationMethod"));
	base.Encoder.s(ae, GetFieldName(50), GetFieldValue(50));
	base.Encoder.s(ae, GetFieldName(51), GetFieldValue(51));
	base.Encoder.s(ae, "MBRecurringNoEndDateFlag", FindResponseValue("MBRecurringNoEndDateFlag"));
	// The sign of the amount mode decides what is sent. A negative mode sends "~" in field 49, a
	// positive mode sends the real value, and zero leaves the element out.
	if (amount.GetMode() < 0) {
	  base.Encoder.V(ae, GetFieldName(49), "~", true);
	} else if (amount.GetMode() > 0) {
	  base.Encoder.s(ae, GetFieldName(49), GetFieldValue(49));
	}
	base.Encoder.s(ae, GetFieldName(48), GetFieldValue(48));
	for (int i = 0; i < ResponseKeys.GetCount() ; i++) {
	  // These keys were already written above from FindResponseValue. They are skipped here so
	  // they do not appear twice in the profile.
	  if (!(b(ResponseKeys.GetItemText(i), "CustomerAccountType") == 0 || b(ResponseKeys.GetItemText(i), "MBOrderIdGenerationMethod") == 0 || b(ResponseKeys.GetItemText(i), "ECPBankPmtDlv") == 0 || b(ResponseKeys.GetItemText(i), "Status") == 0 || b(ResponseKeys.GetItemText(i), "MBType") == 0 || b(ResponseKeys.GetItemText(i), "MBRecurringNoEndDateFlag") == 0)) {
	    base.Encoder.s(ae, ((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i));
	  }
	}
	ae.E("</Profile>");
	ae.E("</Request>");
	TextBuffer cmd = new TextBuffer();
	cmd.E("Content-Transfer-Encoding: text\r\n");
	cmd.E("MIME-Version: 1.0\r\n");
	cmd.E("Request-Number: 1\r\n");
	cmd.E("Document-Type: Request\r\n");
	cmd.E("Interface-Version: IBiz E-Payment Integrator V6");
	if (x(firstName()) > 0) {
	  cmd.E("\r\n");
	  cmd.E(firstName());
	}
	RI(cmd.N());
	this.xA("application/PTI60");
	xU(ae.M());
	try {
	  RunGatewayCall();
	}
	catch (CodedException exc) {
	SetSlashDelimitedField(response.GetQuantity());
	throw exc;
	}
	SetSlashDelimitedField(response.GetQuantity());
	if (transactionKind() == 3) {
	    TextBuffer ff = new TextBuffer();
	    ff.w(GetProperty("/Response/ProfileResp/CCExpireDate"));
      if (ff.F() == 4) {
		  // The expiry is split only when the returned date is exactly four characters long. Field
		  // 30 takes the tail from index 2, and field 29 keeps the first two characters. Any other
		  // length leaves both fields unchanged.
		  this.OnFieldParsed(30, ff.tX(2));
		  ff.a(0, 2);
		  this.OnFieldParsed(29, ff.N());
      }
	}
	return ab;
}
private int BuildNameValueRequest() {
      	int ab = 0;
	TextBuffer ae = new TextBuffer();
	TextBuffer al = new TextBuffer();
	this.xA("text/namevalue");
	ae.w("X-VPS-VIT-CLIENT-CERTIFICATION-ID: YOUR_CERTIFICATION_ID\n");
	ae.E("X-VPS-CLIENT-TIMEOUT: ");
	ae.p(((ITimeoutProvider) this).W());
	ae.E("\n");
	ae.E("X-VPS-VIT-Integration-Product: InPay\n");
	ae.E("X-VPS-VIT-Integration-Version: 6.0");
	if (x(apiToken2()) > 0) {
	  ae.E("\nX-VPS-REQUEST-ID: ");
	  ae.E(apiToken2());
	}
	if (x(firstName()) > 0) {
	  ae.E("\r\n");
	  ae.E(firstName());
	}
	RI(ae.N());
	if (transactionKind() == 2) {
	  card.J();
	}
	// TRXTYPE is set before the fields are mapped.
	u("TRXTYPE", "R");
	MapRequestFields(false);
	if (!((CardCore)card).J()) {
	  al.s();
	  al.w("SWIPE[");
	  // The swipe key carries the length of the track data. For example, a 40-character track is
	  // sent as SWIPE[40].
	  al.p(x(card.p()));
	  al.E("]");
	  u(al.N(), card.p());
	}
	// USER falls back to the secret key only when the caller has not supplied it.
	if (ResponseKeys.IndexOfItem("USER") < 0) {
	  u("USER", GetSecretKey());
	}
	FieldBag format = new FieldBag();
	for (int i = 0; i < base.M(); i++) {
	  FormDataPart cur = b(i);
	  format.N(cur.GetDispositionName());
	  format.N("=");
	  format.N(cur.GetContentId());
	  // Pairs are joined with "&", with no separator after the last pair.
	  if (i < base.M() - 1) {
	    format.N("&");
	  }
	}
	s(0);
	xU(format.p());
	RunGatewayCall();
	SetPrimaryField(response.GetQuantity());
	al.s();
	al.w(response.GetName());
	al.E(GetProperty("AVSZIP"));
	response.SetName(al.N());
	if (transactionKind() == 3) {
	  al.s();
	    al.E(GetProperty("EXPDATE"));
				// The EXPDATE reply is split the same way as other four-character dates: field 30
				// takes the text from index 2, and the buffer is then cut to its first two
				// characters for field 29. There is no length check on this path.
				this.OnFieldParsed(30, al.tX(2));
				al.a(0, 2);
				this.OnFieldParsed(29, al.N());
	}
	return ab;
}
private int BuildPostRequest() {
      	int ab = 0;
	if (transactionKind() == 2) {
	  card.J();
	  customer.ClearFields();
	  SetTerminalCode("");
	  accountNumber("");
	}
	if (transactionKind() == 1 || transactionKind() == 2 || HasCardOrBillingData()) {
	  int i = ResponseKeys.IndexOfItem("pg_avs_method");
	  if (i >= 0) {
	    if (HasCardOrBillingData()) {
	      // When bank data is present, "11111" is replaced with "00000". Without bank data, both
	      // the key and the value are blanked.
	      if (b(app.GetItemText(i), "11111") == 0) {
		app.SetItem(i, "00000");
	      }
	     }
	    else {
	      ResponseKeys.SetItem(i, "");
	      app.SetItem(i, "");
	    }
	   }
	}
	if (transactionKind() == 2) {
	  u(GetFieldName(0), GetFieldValue(0));
	  u(GetFieldName(1), GetFieldValue(1));
	  u(GetFieldName(54), GetFieldValue(54));
	  u(GetFieldName(60), GetFieldValue(60));
	} else {
	  MapRequestFields(false);
	  if (transactionKind() == 0) {
	    if (HasCardOrBillingData()) {
	      // On create, field 54 is "20" when bank data is present and "10" when it is not.
	      u(GetFieldName(54), "20");
	    } else {
	      u(GetFieldName(54), "10");
	    }
	  }
	}
	TextBuffer format = new TextBuffer();
	for (int i = 0; i < base.M(); i++) {
	  FormDataPart cur = b(i);
	  format.tH(cur.GetDispositionName());
	  format.r('=');
	  format.tH(cur.GetContentId());
	  // Every pair ends with "&", and the body always ends with the marker "endofdata&".
	  format.r('&');
	}
	format.E("endofdata&");
	xU(format.M());
	RunGatewayCall();
	SetPrimaryField(response.GetQuantity());
	response.WriteFields();
	return ab;
}
  }
}
