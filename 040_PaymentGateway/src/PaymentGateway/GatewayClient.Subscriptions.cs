/*
 * Builds and sends recurring-billing requests in three wire formats, keyed on GetTransactionKind()
 * (0, 1, 2, and 3 in one method). SubmitSubscription and SubmitTransaction both collect name/value
 * form variables. The first sends them as newline-separated lines inside a SOAP body; the second
 * posts them to a script URL and reads back a comma-delimited reply. BuildRebillRequest writes a
 * SOAP call for a rebill event or rebill customer, and SubmitOrder writes an order XML document
 * that it sends over a raw socket connection. All four share the form-variable list, the numbered
 * request fields, and the `response` object, and each one parses the reply into fields before it
 * returns.
 */
namespace PaymentGateway {
  internal sealed partial class GatewayClient : GatewayFieldMap {
    /// <summary>
    /// Returns 0 when it succeeds and throws CodedException when it fails. Form variables are sent
    /// in the order they are added, so the card extras, payment method, recurring fields and run
    /// flags appear in the body in that sequence.
    /// </summary>
    private int SubmitSubscription() {
      int result = 0; TextBuffer buffer = new TextBuffer();
      // Kinds 0 and 1 add the optional issue-number and start-date variables, but only those that
      // are non-empty. Any other kind clears the card, customer and shipping data, so none of it
      // can be sent with that request.
      if(GetTransactionKind() == 0 || GetTransactionKind() == 1) {
        if (LengthOf(GetCardIssueNumber()) > 0) AddFormVariable("card_issueNumber", GetCardIssueNumber());
        if (LengthOf(GetCardStartMonth()) > 0) AddFormVariable("card_startMonth", GetCardStartMonth());
        if (LengthOf(GetCardStartYear()) > 0) AddFormVariable("card_startYear", GetCardStartYear());
      } else { card.Clear(); customer.ClearFields(); shippingInfo.Reset(); }
      if (HasCardOrBillingData()) AddFormVariable("subscription_paymentMethod", "check");
      else AddFormVariable("subscription_paymentMethod", "credit card");
      AddRecurringFields();
      buffer.Clear();
      // The action name for the current kind comes from ActionNames. If that entry is the literal
      // "NULL", no run flag is sent. For example, an action name "x" produces the variable "x_run"
      // with the formatted true value.
      if (CompareOrdinal(base.ActionNames.GetItemText(GetTransactionKind()), "NULL") != 0) {
        buffer.Set(base.ActionNames.GetItemText(GetTransactionKind())); buffer.Append("_run");
        AddFormVariable(buffer.GetText(), FormatBooleanField(true));
        // A new subscription (kind 0) with a non-empty field 52 also asks for authorization and
        // capture in the same call. Kind 2 sets the subscription status to cancel.
        if (GetTransactionKind() == 0 && LengthOf(GetFieldValue(52)) > 0) {
          AddFormVariable("ccAuthService_run", FormatBooleanField(true));
          AddFormVariable("ccCaptureService_run", FormatBooleanField(true));
        } else if (GetTransactionKind() == 2) {
          AddFormVariable("recurringSubscriptionInfo_status", "cancel");
        }
      }
      TextBuffer request = new TextBuffer();
      // The envelope carries a WS-Security username token built from the merchant login and
      // password, and the body holds the plain name=value list.
      request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
      request.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
      request.Append("  <soap:Header>\n");
      request.Append("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n"); 
      request.Append("      <wsse:UsernameToken xmlns:wsu=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd\">\n"); 
      base.Encoder.WriteElement(request, "wsse:Username", GetMerchantLogin());
      request.Append("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">"); 
      request.Append(GetMerchantPassword()); 
      request.Append("</wsse:Password>\n");
      request.Append("      </wsse:UsernameToken>\n");
      request.Append("    </wsse:Security>\n");
      request.Append("  </soap:Header>\n");
      request.Append("  <soap:Body Id=\"MsgBody\">\n");
      request.Append("    <nvpRequest xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");
      // Each variable is written as name=value, with values XML-escaped only when
      // GetCyberSourceXMLEscape() is true. A newline separates entries, and there is none after
      // the last one: two variables give "a=1\nb=2".
      for(int i = 0; i < base.FormVariableCount(); i++) {
        FormDataPart part = GetFormVariable(i);
        request.Append(part.GetDispositionName()); request.Append("=");
        if (GetCyberSourceXMLEscape()) request.AppendXmlEscaped(part.GetContentId()); else request.Append(part.GetContentId());
        if (i < base.FormVariableCount() - 1) { request.Append("\n"); }
      }
      request.Append("</nvpRequest>");
      request.Append("</soap:Body></soap:Envelope>");
      SetRequestBody(request.GetText());
      try {
        // If the call fails, whatever response data arrived is still parsed into fields before the
        // exception is rethrown, so callers can inspect a partial reply.
        RunGatewayCall();
      } catch (CodedException ex) {
        SetSlashDelimitedField(response.GetData());
        throw ex;
      }
      MarkupParser parser = new MarkupParser(null, new object());
      buffer.Clear();
      // A SOAP reply is parsed as a tree, and only the text under /Envelope/Body/nvpReply is kept.
      // Any other reply is taken as it is. A parse failure is reported as code 513.
      if(response.Data.Contains("soap:Envelope")) {
        try {
          parser.SetBuildTree(true);
          parser.WriteString(response.GetData());
          parser.ValidatePath("/Envelope/Body/nvpReply");
          buffer.Set(parser.GetCurrentValue());
        } catch(CodedException) {
          throw new CodedException(513, "Unable to parse response: Invalid XML");
        }
      }
      else buffer.Set(response.GetData());
      // The reply text is parsed into properties before the subscription ID is read. Kind 0 reads
      // the ID from the create reply, and every other kind reads it from the update reply.
      SetPrimaryField(buffer.GetText());
      if(GetTransactionKind() == 0) {
        response.SetSubscriptionId(GetProperty("paySubscriptionCreateReply_subscriptionID"));
      } else {
        response.SetSubscriptionId(GetProperty("paySubscriptionUpdateReply_subscriptionID"));
      }
      return result;
    }
    /// <summary>
    /// Copies the numbered request fields and the extra fields into form variables, and returns 0.
    /// Fields 2 and 3 pass through FormatExpirationDate and are skipped when the result is empty.
    /// </summary>
    private int AddRecurringFields() {
      int result = 0;
      for(int i = 0;i < base.RequestFields.GetCount();i++) {
        if (i == 2 || i == 3) {
          TextBuffer date = new TextBuffer();
          date.Set(FormatExpirationDate(i));
          if (date.GetLength() > 0) {
            AddFormVariable(GetFieldName(i),  date.GetText());
          }
        } else if (i == 49) {
          if (GetTransactionKind() == 1) {
            AddFormVariable("recurringSubscriptionInfo_numberOfPaymentsToAdd", GetFieldValue(i));
          } else {
            AddFormVariable("recurringSubscriptionInfo_numberOfPayments", GetFieldValue(i));
          }
        } else if (LengthOf(GetFieldValue(i)) > 0 && CompareOrdinal(GetFieldName(i), "NULL") != 0) {
          AddFormVariable(GetFieldName(i), GetFieldValue(i)); 
        }
      }
      // Extra fields added by the caller come last and are sent only when non-empty. They are sent
      // under their own names, with no "NULL" check.
      for(int i = 0;i < ExtraFieldNames.GetCount();i++) {
        if(LengthOf(GetExtraFieldValue(i)) > 0) {
          AddFormVariable(GetExtraFieldName(i), GetExtraFieldValue(i)); 
        }
      }
      return result;
    }
    /// <summary>
    /// Posts form variables to a script URL and parses a comma-delimited reply into numbered
    /// response fields. Returns 0, or throws CodedException.
    /// </summary>
    private int SubmitTransaction() {
      int result = 0;
      int i;
      // Kind 2 sends fields 0, 1, 54 and 60 plus non-empty extras. These four fields are added
      // even when they are empty.
      if(GetTransactionKind() == 2) {
        AddFormVariable(GetFieldName(0), GetFieldValue(0));
        AddFormVariable(GetFieldName(1), GetFieldValue(1));
        AddFormVariable(GetFieldName(54), GetFieldValue(54));
        AddFormVariable(GetFieldName(60), GetFieldValue(60));
        for (i = 0;i < ExtraFieldNames.GetCount();i++) {
          if(LengthOf(GetExtraFieldValue(i)) > 0) {
            AddFormVariable(GetExtraFieldName(i), GetExtraFieldValue(i)); 
          }
        }
      }
      else if (GetTransactionKind() == 1) {
        // Kind 1 sends the same four fields plus fields 4, 2 and 3, again without checking for
        // empty values.
        AddFormVariable(GetFieldName(0), GetFieldValue(0));
        AddFormVariable(GetFieldName(1), GetFieldValue(1));
        AddFormVariable(GetFieldName(54), GetFieldValue(54));
        AddFormVariable(GetFieldName(60), GetFieldValue(60));
        AddFormVariable(GetFieldName(4), GetFieldValue(4));
        AddFormVariable(GetFieldName(2), GetFieldValue(2));
        AddFormVariable(GetFieldName(3), GetFieldValue(3));
        for (i = 0;i < ExtraFieldNames.GetCount();i++) {
          if(LengthOf(GetExtraFieldValue(i)) > 0) {
            AddFormVariable(GetExtraFieldName(i), GetExtraFieldValue(i)); 
          }
        }
      }
      else {
        // Every other kind uses the general field mapping. Kind 0 adds fixed recurrence settings,
        // and a card that was not keyed is flagged as swiped.
        MapRequestFields(false);
        if(GetTransactionKind() == 0) {
          AddFormVariable("RecurMethodID", "0");
          AddFormVariable("RCRChargeWhen", "OnDayOfCycle");
        }
        if(!card.IsKeyed()) {
          AddFormVariable("Swiped", "1");
        } 
      }
      TextBuffer url = new TextBuffer();
      url.Set(GetGatewayUrl());
      // A URL already ending in "/" is used as given. Otherwise a script name is appended
      // directly: transact.pl for kind 0 and Recur.pl for other kinds.
      if(url.EndsWith("/") == false) {
        if(GetTransactionKind() == 0) url.Append("transact.pl");
        else url.Append("Recur.pl");
      }
      base.SetGatewayUrl(url.GetText());
      RunFallbackCall();
        
      MarkupParser parser = new MarkupParser(null, new object());
      TextBuffer text = new TextBuffer();
      // An HTML reply is reduced to the text of /html/body. Anything else is used as it is. Both
      // are then split on commas into FormKeys.
      if(response.Data.Contains("html")) {
        try {
          parser.SetBuildTree(true);
          parser.WriteString(response.GetData());
          parser.ValidatePath("/html/body");
          text.Set(parser.GetCurrentValue());
        } catch(CodedException) {
          throw new CodedException(513, "Unable to parse response: Invalid XML");
        }
      }
      else text.Set(response.GetData());
        
      SetDelimitedField(text.GetText(), ',', true);

      if(GetTransactionKind() == 0) {
        // Kind 0 needs at least one item, and the first item must be five or more characters long.
        // Otherwise the reply counts as truncated and throws code 512.
        if(FormKeys.GetCount() == 0 || FormKeys.GetLength(0) < 5) throw new CodedException(512, "Truncated response from Gateway.");
        TextBuffer code = new TextBuffer();
        text.Clear();
        text.Set(FormKeys.GetItemText(0));
        // The first character of the first item is the status. 'Y' maps to "0", 'N' to "1" and 'U'
        // to "2", and any other character is stored raw.
        switch(text.CharAt(0)) {
        case 'Y':
          OnFieldParsed(0, "0");
          code.Set(FormKeys.GetItemText(0));
          // When the first item contains a space after its first character, its last six
          // characters go to field 2. For a 12-character item, Slice(6, 12) keeps characters 6
          // through 11.
          if(code.IndexOf(" ") > 0) {
            text.Set(FormKeys.GetItemText(0));
            text.Slice(FormKeys.GetLength(0) - 6, FormKeys.GetLength(0));
            OnFieldParsed(2, text.GetText());
          }
          break;

        case 'N':
          OnFieldParsed(0, "1");
          break;

        case 'U':
          OnFieldParsed(0, "2");
          break;

        default:
          OnCharField(0, text.CharAt(0));
          break;
        }
        
        // UpdateOverrideFlag is called only after field 0 holds the mapped status.
        UpdateOverrideFlag();
        
        text.Set(FormKeys.GetItemText(0));
        // Field 1 gets the first item without its status character. For example, "Yabc" gives
        // "abc".
        text.Slice(1, FormKeys.GetLength(0));
        OnFieldParsed(1, text.GetText());
        
        // Items 1 and 2 longer than five characters each give their second-to-last character, to
        // fields 5 and 4 respectively. For a 7-character item, that is the character at index 5.
        if(FormKeys.GetLength(1) > 5) {
          text.Set(FormKeys.GetItemText(1));
          OnCharField(5, text.CharAt(FormKeys.GetLength(1)-2));
        }
        
        if(FormKeys.GetLength(2) > 5) {
          text.Set(FormKeys.GetItemText(2));
          OnCharField(4, text.CharAt(FormKeys.GetLength(2)-2));
        }
        
        // With exactly four items, the fourth holds the key=value pair. With more items, items 3
        // and 4 go to fields 6 and 3, and the sixth item holds the pair.
        if(FormKeys.GetCount() == 4) {
          text.Set(FormKeys.GetItemText(3));
        } else {
          OnFieldParsed(6, FormKeys.GetItemText(3));
          OnFieldParsed(3, FormKeys.GetItemText(4));
          text.Set(FormKeys.GetItemText(5));
        }
        
        // Only the text after the first '=' is stored, and only when '=' is not the first
        // character. For example, "k=v1" gives "v1".
        if(text.IndexOf("=") > 0) {
          text.RemoveStart(text.IndexOf("=") + 1);
          OnFieldParsed(12, text.GetText());
        }
      } else {
        // Other kinds map the status character the same way, without the length checks, and take
        // field 1 from the second item.
        text.Clear();
        text.Set(FormKeys.GetItemText(0));
        switch(text.CharAt(0)) {
        case 'Y':
          OnFieldParsed(0, "0");
          break;

        case 'N':
          OnFieldParsed(0, "1");
          break;

        case 'U':
          OnFieldParsed(0, "2");
          break;

        default:
          OnCharField(0, text.CharAt(0));
          break;
        }
        
        UpdateOverrideFlag();
        
        OnFieldParsed(1, FormKeys.GetItemText(1));
      }
      return result;
    }
    /// <summary>
    /// Builds a SOAP request for a rebill event (EwayTransactionType 0) or a rebill customer
    /// (EwayTransactionType 1). Kind 0 creates, kind 1 updates, kind 2 deletes and kind 3 queries.
    /// Any other combination throws code 593 before anything is sent.
    /// </summary>
    private int BuildRebillRequest() {
      int result = 0;
      TextBuffer text = new TextBuffer();
      text.Append("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">");
      text.Append("<soap:Header>\r\n");
      text.Append("  <eWAYHeader xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">\r\n");
      // The header always carries the customer ID and fields 0 and 1, whatever the operation.
      base.Encoder.WriteElement(text, "eWAYCustomerID", GetEwayCustomerID());
      base.Encoder.WriteElement(text, GetFieldName(0), GetFieldValue(0));
      base.Encoder.WriteElement(text, GetFieldName(1), GetFieldValue(1));
      text.Append("\r\n  </eWAYHeader>\r\n");
      text.Append("</soap:Header>\r\n");
      text.Append("<soap:Body>\r\n");
      if(GetEwayTransactionType() == 0) {
        // Create and update share one element list. Update first adds RebillID from field 60 to
        // identify the existing event.
        if(GetTransactionKind() == 0 || GetTransactionKind() == 1) {
          if(GetTransactionKind() == 1) {
            text.Append("  <UpdateRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
            base.Encoder.WriteElement(text, "RebillID", GetFieldValue(60), true);
          }
          else {
            text.Append("  <CreateRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          }
          base.Encoder.WriteElement(text, GetFieldName(56), GetFieldValue(56), true);
          base.Encoder.WriteElement(text, GetFieldName(59), GetFieldValue(59), true);
          base.Encoder.WriteElement(text, "RebillInvDes", GetFieldValue(58), true);
          base.Encoder.WriteElement(text, GetFieldName(7), GetFieldValue(7), true);
          base.Encoder.WriteElement(text, GetFieldName(4), GetFieldValue(4), true);
          base.Encoder.WriteElement(text, GetFieldName(2), GetFieldValue(2), true);
          base.Encoder.WriteElement(text, GetFieldName(3), GetFieldValue(3), true);
          // An empty field 52 is sent as "0", so the element always has a value.
          base.Encoder.WriteElement(text, GetFieldName(52), LengthOf(GetFieldValue(52)) > 0 ? GetFieldValue(52) : "0", true);
          // The initial date passes through ConvertDateForRequest before it is written.
          base.Encoder.WriteElement(text, "RebillInitDate", ConvertDateForRequest(GetEwayInitialDate()), true);
          base.Encoder.WriteElement(text, GetFieldName(46), GetFieldValue(46), true);
          base.Encoder.WriteElement(text, GetFieldName(50), GetFieldValue(50), true);
          base.Encoder.WriteElement(text, GetFieldName(48), GetFieldValue(48), true);
          // Field 47 is written as it is when it is empty or numeric. Otherwise the exact,
          // case-sensitive unit words are mapped: "Days" to 1, "Weeks" to 2, "Months" to 3 and
          // "Years" to 4. For example, "Weeks" is sent as "2", and "weeks" throws code 593.
          if(LengthOf(GetFieldValue(47)) == 0 || base.Encoder.IsNumeric(GetFieldValue(47))) base.Encoder.WriteElement(text, GetFieldName(47), GetFieldValue(47), true);
          else {
            if(CompareOrdinal("Days", GetFieldValue(47)) == 0) base.Encoder.WriteElement(text, GetFieldName(47), "1");
            else if(CompareOrdinal("Weeks", GetFieldValue(47)) == 0) base.Encoder.WriteElement(text, GetFieldName(47), "2");
            else if(CompareOrdinal("Months", GetFieldValue(47)) == 0) base.Encoder.WriteElement(text, GetFieldName(47), "3");
            else if(CompareOrdinal("Years", GetFieldValue(47)) == 0) base.Encoder.WriteElement(text, GetFieldName(47), "4");
            else throw new CodedException(593, "Invalid FrequencyUnit value specified.");
          }
          base.Encoder.WriteElement(text, GetFieldName(51), GetFieldValue(51), true);
          if(GetTransactionKind() == 1) {
            text.Append("\r\n  </UpdateRebillEvent>\r\n");
          } else {
            text.Append("\r\n  </CreateRebillEvent>\r\n");
          }
        } else if(GetTransactionKind() == 2) {
          // Delete and query need only the customer field 56 and the rebill ID from field 60.
          text.Append("\r\n  <DeleteRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.WriteElement(text, GetFieldName(56), GetFieldValue(56));
          base.Encoder.WriteElement(text, "RebillID", GetFieldValue(60));
          text.Append("\r\n  </DeleteRebillEvent>\r\n");
        } else if(GetTransactionKind() == 3) {
          text.Append("\r\n  <QueryRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.WriteElement(text, GetFieldName(56), GetFieldValue(56));
          base.Encoder.WriteElement(text, "RebillID", GetFieldValue(60));
          text.Append("\r\n  </QueryRebillEvent>\r\n");
        } else {
          throw new CodedException(593, "TransactionType Not Supported By Eway Gateway 'Rebill Event' Transaction Type.");
        }
      }
      else if(GetEwayTransactionType() == 1) {
        // Customer create and update send the customer fields in this fixed order. Title, second
        // phone, job description and URL are looked up among the extra fields by name, and the
        // comments come from field 58.
        if(GetTransactionKind() == 0 || GetTransactionKind() == 1) { 
          if(GetTransactionKind() == 1) {
            text.Append("  <UpdateRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
            // Update identifies the existing customer with RebillCustomerID, taken from field 60.
            base.Encoder.WriteElement(text, "RebillCustomerID", GetFieldValue(60));
          }
          else {
            text.Append("  <CreateRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          }
          base.Encoder.WriteElement(text, "customerTitle", FindExtraFieldValue("customerTitle"), true);
          base.Encoder.WriteElement(text, GetFieldName(25), GetFieldValue(25), true);
          base.Encoder.WriteElement(text, GetFieldName(26), GetFieldValue(26), true);
          base.Encoder.WriteElement(text, GetFieldName(27), GetFieldValue(27), true);
          base.Encoder.WriteElement(text, GetFieldName(29), GetFieldValue(29), true);
          base.Encoder.WriteElement(text, GetFieldName(30), GetFieldValue(30), true);
          base.Encoder.WriteElement(text, GetFieldName(23), GetFieldValue(23), true);
          base.Encoder.WriteElement(text, GetFieldName(31), GetFieldValue(31), true);
          base.Encoder.WriteElement(text, GetFieldName(32), GetFieldValue(32), true);
          base.Encoder.WriteElement(text, GetFieldName(33), GetFieldValue(33), true);
          base.Encoder.WriteElement(text, GetFieldName(35), GetFieldValue(35), true);
          base.Encoder.WriteElement(text, GetFieldName(34), GetFieldValue(34), true);
          base.Encoder.WriteElement(text, "customerPhone2", FindExtraFieldValue("customerPhone2"), true);
          base.Encoder.WriteElement(text, GetFieldName(24), GetFieldValue(24), true);
          base.Encoder.WriteElement(text, "customerJobDesc", FindExtraFieldValue("customerJobDesc"), true);
          base.Encoder.WriteElement(text, "customerComments", GetFieldValue(58), true);
          base.Encoder.WriteElement(text, "customerURL", FindExtraFieldValue("customerURL"), true);
          if(GetTransactionKind() == 1) {
            text.Append("\r\n  </UpdateRebillCustomer>\r\n");
          } else {
            text.Append("\r\n  </CreateRebillCustomer>\r\n");
          }
        } else if(GetTransactionKind() == 2) {
          // Delete and query for a customer send only RebillCustomerID from field 60.
          text.Append("\r\n  <DeleteRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.WriteElement(text, "RebillCustomerID", GetFieldValue(60));
          text.Append("\r\n  </DeleteRebillCustomer>\n");
        } else if(GetTransactionKind() == 3) {
          text.Append("\r\n  <QueryRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.WriteElement(text, "RebillCustomerID", GetFieldValue(60));
          text.Append("\r\n  </QueryRebillCustomer>\r\n");
        } else {
          throw new CodedException(593, "TransactionType Not Supported By Eway Gateway 'Rebill Customer' Transaction Type.");

        }
      } else {
        throw new CodedException(593, "Invalid EwayTransactionType.");

      }
      text.Append("</soap:Body>\r\n");
      text.Append("</soap:Envelope>\r\n");

      // The content type is set before the body and the call. The whole reply is then parsed into
      // properties, even when the request was not a query.
      SetRequestContentType("text/xml; charset=utf-8");
      SetRequestBody(text.GetText());

      RunGatewayCall();

      SetSlashDelimitedField(response.GetData());
      
      
      // A customer query (kind 3 on the customer type) copies the first reply record into the
      // customer and company fields. The customer is cleared first, so fields not read here do not
      // keep earlier values.
      if (GetTransactionKind() == 3 && GetEwayTransactionType() == 1){
        customer.ClearFields();
        customer.SetId(GetProperty("/Envelope/Body/[1]/[1]/CustomerRef"));
        customer.SetFirstName(GetProperty("/Envelope/Body/[1]/[1]/CustomerFirstName"));
        customer.SetLastName(GetProperty("/Envelope/Body/[1]/[1]/CustomerLastName"));
        companyName.Set(GetProperty("/Envelope/Body/[1]/[1]/CustomerCompany"));
        customer.SetEmail(GetProperty("/Envelope/Body/[1]/[1]/CustomerEmail"));
        customer.SetAddress(GetProperty("/Envelope/Body/[1]/[1]/CustomerAddress"));
        customer.SetCity(GetProperty("/Envelope/Body/[1]/[1]/CustomerSuburb"));
        customer.SetState(GetProperty("/Envelope/Body/[1]/[1]/CustomerState"));
        customer.SetZip(GetProperty("/Envelope/Body/[1]/[1]/CustomerPostCode"));
        customer.SetCountry(GetProperty("/Envelope/Body/[1]/[1]/CustomerCountry"));
        customer.SetPhone(GetProperty("/Envelope/Body/[1]/[1]/CustomerPhone1"));
        customer.SetFax(GetProperty("/Envelope/Body/[1]/[1]/CustomerFax"));
      }
      return result;
    }
    /// <summary>
    /// Writes an order XML document and sends it over a direct socket connection. The reply is
    /// wrapped in a root element and parsed into response fields. Returns 0 when it succeeds.
    /// </summary>
    private int SubmitOrder() {
      int result = 0;
      TextBuffer text = new TextBuffer();
      TextBuffer temp = new TextBuffer();
      text.Append("<order>\n");
      text.Append("  <merchantinfo>\n");
      base.Encoder.WriteElement(text, GetFieldName(0), GetFieldValue(0), true);
      text.Append("\n  </merchantinfo>\n");
      text.Append("  <orderoptions>\n");
      // The order type is always SALE. Field 62 is added only in test mode.
      base.Encoder.WriteElement(text, "ordertype", "SALE", true);
      if(GetTestMode()) {
        base.Encoder.WriteElement(text, GetFieldName(62), GetFieldValue(62));
      }
      text.Append("\n  </orderoptions>\n");
      text.Append("  <payment>\n");
      base.Encoder.WriteElement(text, GetFieldName(46), GetFieldValue(46), true);
      text.Append("\n  </payment>\n");
      // The credit-card block is written only when a magnetic stripe or a card number is present.
      if(LengthOf(card.GetMagneticStripe()) != 0 || LengthOf(card.GetNumber()) != 0) {
        text.Append("  <creditcard>\n");
        // When IsNothingToSend() is true and the card was not keyed, fields 9 and 10 are sent in
        // place of fields 4, 2 and 3.
        if(IsNothingToSend() && !card.IsKeyed()) {
          base.Encoder.WriteElement(text, GetFieldName(9), GetFieldValue(9));
          base.Encoder.WriteElement(text, GetFieldName(10), GetFieldValue(10));
        } else { 
          base.Encoder.WriteElement(text, GetFieldName(4), GetFieldValue(4));
          base.Encoder.WriteElement(text, GetFieldName(2), GetFieldValue(2));
          base.Encoder.WriteElement(text, GetFieldName(3), GetFieldValue(3));
          if(LengthOf(card.GetCvvData()) > 0) {
            // A CVV presence of 0 is raised to 1 before fields 5 and 6 are written, so those
            // fields are read after the change.
            if(card.GetCvvPresence() == 0) card.SetCvvPresence(1);
            base.Encoder.WriteElement(text, GetFieldName(5), GetFieldValue(5));
            base.Encoder.WriteElement(text, GetFieldName(6), GetFieldValue(6));
          }
        }
        text.Append("\n  </creditcard>\n");
      }
      text.Append("  <billing>\n");
      // A non-zero number parsed from the customer address is sent as addrnum. A result of 0
      // leaves the element out.
      int addrnum = ParseNumber(customer.GetAddress());
      if(addrnum != 0) {
        temp.Clear();
        temp.Append(addrnum);
        base.Encoder.WriteElement(text, "addrnum", temp.GetText());
      }
      base.Encoder.WriteElement(text, GetFieldName(31), GetFieldValue(31));
      base.Encoder.WriteElement(text, GetFieldName(7), GetFieldValue(7));
      base.Encoder.WriteElement(text, GetFieldName(27), GetFieldValue(27));
      base.Encoder.WriteElement(text, GetFieldName(28), GetFieldValue(28));
      base.Encoder.WriteElement(text, GetFieldName(29), GetFieldValue(29));
      base.Encoder.WriteElement(text, GetFieldName(30), GetFieldValue(30));
      base.Encoder.WriteElement(text, GetFieldName(32), GetFieldValue(32));
      base.Encoder.WriteElement(text, GetFieldName(34), GetFieldValue(34));
      base.Encoder.WriteElement(text, GetFieldName(35), GetFieldValue(35));
      base.Encoder.WriteElement(text, GetFieldName(33), GetFieldValue(33));
      base.Encoder.WriteElement(text, GetFieldName(24), GetFieldValue(24));
      text.Append("\n  </billing>\n");
      temp.Clear();
      base.Encoder.WriteElement(text, GetFieldName(36), GetFieldValue(36));
      base.Encoder.WriteElement(text, GetFieldName(38), GetFieldValue(38));
      base.Encoder.WriteElement(text, GetFieldName(39), GetFieldValue(39));
      base.Encoder.WriteElement(text, GetFieldName(40), GetFieldValue(40));
      base.Encoder.WriteElement(text, GetFieldName(41), GetFieldValue(41));
      base.Encoder.WriteElement(text, GetFieldName(42), GetFieldValue(42));
      base.Encoder.WriteElement(text, GetFieldName(43), GetFieldValue(43));
      base.Encoder.WriteElement(text, GetFieldName(45), GetFieldValue(45));
      base.Encoder.WriteElement(text, GetFieldName(44), GetFieldValue(44));
      base.Encoder.WriteElement(text, "shipping", temp.GetText());

      text.Append("  <transactiondetails>\n");
      // Kind 0 identifies the order by field 56, and every other kind uses field 60.
      if(GetTransactionKind() == 0) {
        base.Encoder.WriteElement(text, GetFieldName(56), GetFieldValue(56));
      } else {
        base.Encoder.WriteElement(text, GetFieldName(60), GetFieldValue(60));
      }
      base.Encoder.WriteElement(text, GetFieldName(59), GetFieldValue(59));
      // When IsNothingToSend() is true, the transaction is marked as RETAIL with the current
      // terminal type.
      if(IsNothingToSend()) {
        base.Encoder.WriteElement(text, "transactionorigin", "RETAIL");
        base.Encoder.WriteElement(text, "terminaltype", GetTerminalType());
      }
      text.Append("\n  </transactiondetails>\n");
      temp.Clear();
      // periodicity is the plain concatenation of fields 47 and 48, with no separator. For
      // example, "1" and "m" give "1m".
      temp.Append(GetFieldValue(47)); temp.Append(GetFieldValue(48));
      text.Append("  <periodic>\n");
      base.Encoder.WriteElement(text, GetFieldName(54), GetFieldValue(54));
      base.Encoder.WriteElement(text, GetFieldName(49), GetFieldValue(49));
      base.Encoder.WriteElement(text, "threshold", FindExtraFieldValue("threshold"));
      base.Encoder.WriteElement(text, "periodicity", temp.GetText());
      base.Encoder.WriteElement(text, GetFieldName(50), GetFieldValue(50));
      base.Encoder.WriteElement(text, GetFieldName(58), GetFieldValue(58));
      text.Append("\n  </periodic>\n");

      text.Append("</order>");

      SetRequestContentType("application/url-encoded");
      SetRequestBody(text.GetText());
        
      TextBuffer host = new TextBuffer();
      int start = 0;
      int colon = 0;
      host.Set(GetGatewayUrl());
      // The host starts after "://" when that is present, or at the start of the URL when it is
      // not. The last colon after that point separates the port, so "gw:9000" gives host "gw" and
      // port 9000. With no colon, port 1129 is used and the whole remainder is the host.
      start = host.IndexOf("://");
      start = start < 0 ? 0 : start + 3;
      host.RemoveStart(start);
      colon = host.LastIndexOf(":");
      int port = 0;

      if(colon == -1) {
        port = 1129;
      } else {
        temp.Clear();
        temp.Set(host.GetText());
        temp.RemoveStart(colon + 1);
        port = temp.ToInt();
      }
      host.Slice(0, colon == -1 ? host.GetLength() : colon);
      ((HttpRequestBase)this).transferState = 2; exchangeState = 1;
      ((ChannelBase)this).SetSslStartMode(1);
      this.SetLineEnd(ChannelState.EmptyBytes);
      Connect(host.GetText(), port);
      // If sending fails, the connection is dropped before the exception is rethrown.
      try {
        this.SendAll(GetPostData());
      } catch (CodedException e) {
        this.Disconnect(false);
        throw e;
      }
      ((FileTransferChannel)this).ReceiveAll();
      TextBuffer wrapped = new TextBuffer();
      temp.Clear();
      temp.Set(this.GetEncodedResponse());
      temp.Trim();
      // The trimmed reply is wrapped in a root element, so it parses as one document even when it
      // has several top-level elements. The fields are then read with the "/root/" prefix.
      wrapped.Set("<root>");
      wrapped.Append(temp.GetText());
      wrapped.Append("</root>");
      response.SetSubscriptionId(wrapped.GetText());
      ParseXmlFields(ResponseFieldPaths, wrapped.GetText(), "/root/");

      UpdateOverrideFlag();
      // After parsing, only the character at index 3 of the CVV result is kept, so "abcd" becomes
      // "d". Results shorter than four characters are cleared to an empty string.
      if(LengthOf(response.GetCvvResult()) >= 4) {
        temp.Set(response.GetCvvResult());
        temp.Slice(3, 4);
        response.SetCvvResult(temp.GetText());
      } else {
        response.SetCvvResult("");
      }

      return result;
    }    
  }
}
