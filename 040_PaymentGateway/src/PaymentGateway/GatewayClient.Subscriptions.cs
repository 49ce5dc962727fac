namespace PaymentGateway {
  internal sealed partial class GatewayClient : GatewayFieldMap {
    private int SubmitSubscription() {
      int result = 0; TextBuffer buffer = new TextBuffer();
      if(transactionKind() == 0 || transactionKind() == 1) {
        if (x(merchantCode()) > 0) AddFormVariable("card_issueNumber", merchantCode());
        if (x(referenceCode()) > 0) AddFormVariable("card_startMonth", referenceCode());
        if (x(processorId()) > 0) AddFormVariable("card_startYear", processorId());
      } else { card.J(); customer.ClearFields(); addressFields.Reset(); }
      if (HasCardOrBillingData()) AddFormVariable("subscription_paymentMethod", "check");
      else AddFormVariable("subscription_paymentMethod", "credit card");
      AddRecurringFields();
      buffer.s();
      if (b(base.ActionNames.N(transactionKind()), "NULL") != 0) {
        buffer.w(base.ActionNames.N(transactionKind())); buffer.E("_run");
        AddFormVariable(buffer.N(), FormatBooleanField(true));
        if (transactionKind() == 0 && x(GetFieldValue(52)) > 0) {
          AddFormVariable("ccAuthService_run", FormatBooleanField(true));
          AddFormVariable("ccCaptureService_run", FormatBooleanField(true));
        } else if (transactionKind() == 2) {
          AddFormVariable("recurringSubscriptionInfo_status", "cancel");
        }
      }
      TextBuffer request = new TextBuffer();
      request.E("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
      request.E("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\n");
      request.E("  <soap:Header>\n");
      request.E("    <wsse:Security mustUnderstand=\"1\" xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\">\n"); 
      request.E("      <wsse:UsernameToken xmlns:wsu=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd\">\n"); 
      base.Encoder.s(request, "wsse:Username", GetSecretKey());
      request.E("        <wsse:Password Type=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText\">"); 
      request.E(GetTerminalCode()); 
      request.E("</wsse:Password>\n");
      request.E("      </wsse:UsernameToken>\n");
      request.E("    </wsse:Security>\n");
      request.E("  </soap:Header>\n");
      request.E("  <soap:Body Id=\"MsgBody\">\n");
      request.E("    <nvpRequest xmlns=\"urn:schemas-cybersource-com:transaction-data-1.28\">\n");
      for(int i = 0; i < base.FormVariableCount(); i++) {
        FormDataPart part = GetFormVariable(i);
        request.E(part.GetDispositionName()); request.E("=");
        if (saveCard()) request.tw(part.GetContentId()); else request.E(part.GetContentId());
        if (i < base.FormVariableCount() - 1) { request.E("\n"); }
      }
      request.E("</nvpRequest>");
      request.E("</soap:Body></soap:Envelope>");
      xU(request.M());
      try {
        RunGatewayCall();
      } catch (CodedException ex) {
        SetSlashDelimitedField(response.GetQuantity());
        throw ex;
      }
      MarkupParser parser = new MarkupParser(null, new object());
      buffer.s();
      if(response.Quantity.tv("soap:Envelope")) {
        try {
          parser.SetBuildTree(true);
          parser.WriteString(response.GetQuantity());
          parser.ValidatePath("/Envelope/Body/nvpReply");
          buffer.w(parser.GetCurrentValue());
        } catch(CodedException) {
          throw new CodedException(513, "Unable to parse response: Invalid XML");
        }
      }
      else buffer.w(response.GetQuantity());
      SetPrimaryField(buffer.N());
      if(transactionKind() == 0) {
        response.SetCommodity(GetProperty("paySubscriptionCreateReply_subscriptionID"));
      } else {
        response.SetCommodity(GetProperty("paySubscriptionUpdateReply_subscriptionID"));
      }
      return result;
    }
    private int AddRecurringFields() {
      int result = 0;
      for(int i = 0;i < base.RequestFields.o();i++) {
        if (i == 2 || i == 3) {
          TextBuffer date = new TextBuffer();
          date.w(FormatExpirationDate(i));
          if (date.F() > 0) {
            AddFormVariable(GetFieldName(i),  date.N());
          }
        } else if (i == 49) {
          if (transactionKind() == 1) {
            AddFormVariable("recurringSubscriptionInfo_numberOfPaymentsToAdd", GetFieldValue(i));
          } else {
            AddFormVariable("recurringSubscriptionInfo_numberOfPayments", GetFieldValue(i));
          }
        } else if (x(GetFieldValue(i)) > 0 && b(GetFieldName(i), "NULL") != 0) {
          AddFormVariable(GetFieldName(i), GetFieldValue(i)); 
        }
      }
      for(int i = 0;i < ResponseKeys.o();i++) {
        if(x(GetResponseValue(i)) > 0) {
          AddFormVariable(((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i)); 
        }
      }
      return result;
    }
    private int SubmitTransaction() {
      int result = 0;
      int i;
      if(transactionKind() == 2) {
        AddFormVariable(GetFieldName(0), GetFieldValue(0));
        AddFormVariable(GetFieldName(1), GetFieldValue(1));
        AddFormVariable(GetFieldName(54), GetFieldValue(54));
        AddFormVariable(GetFieldName(60), GetFieldValue(60));
        for (i = 0;i < ResponseKeys.o();i++) {
          if(x(GetResponseValue(i)) > 0) {
            AddFormVariable(((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i)); 
          }
        }
      }
      else if (transactionKind() == 1) {
        AddFormVariable(GetFieldName(0), GetFieldValue(0));
        AddFormVariable(GetFieldName(1), GetFieldValue(1));
        AddFormVariable(GetFieldName(54), GetFieldValue(54));
        AddFormVariable(GetFieldName(60), GetFieldValue(60));
        AddFormVariable(GetFieldName(4), GetFieldValue(4));
        AddFormVariable(GetFieldName(2), GetFieldValue(2));
        AddFormVariable(GetFieldName(3), GetFieldValue(3));
        for (i = 0;i < ResponseKeys.o();i++) {
          if(x(GetResponseValue(i)) > 0) {
            AddFormVariable(((PaymentMessage)this).GetResponseKey(i), GetResponseValue(i)); 
          }
        }
      }
      else {
        MapRequestFields(false);
        if(transactionKind() == 0) {
          AddFormVariable("RecurMethodID", "0");
          AddFormVariable("RCRChargeWhen", "OnDayOfCycle");
        }
        if(!((CardCore)card).J()) {
          AddFormVariable("Swiped", "1");
        } 
      }
      TextBuffer url = new TextBuffer();
      url.w(GetMerchantId());
      if(url.N("/") == false) {
        if(transactionKind() == 0) url.E("transact.pl");
        else url.E("Recur.pl");
      }
      base.SetMerchantId(url.N());
      RunFallbackCall();
        
      MarkupParser parser = new MarkupParser(null, new object());
      TextBuffer text = new TextBuffer();
      if(response.Quantity.tv("html")) {
        try {
          parser.SetBuildTree(true);
          parser.WriteString(response.GetQuantity());
          parser.ValidatePath("/html/body");
          text.w(parser.GetCurrentValue());
        } catch(CodedException) {
          throw new CodedException(513, "Unable to parse response: Invalid XML");
        }
      }
      else text.w(response.GetQuantity());
        
      SetDelimitedField(text.N(), ',', true);

      if(transactionKind() == 0) {
        if(FormKeys.o() == 0 || FormKeys.r(0) < 5) throw new CodedException(512, "Truncated response from Gateway.");
        TextBuffer code = new TextBuffer();
        text.s();
        text.w(FormKeys.N(0));
        switch(text.ti(0)) {
        case 'Y':
          OnFieldParsed(0, "0");
          code.w(FormKeys.N(0));
          if(code.z(" ") > 0) {
            text.w(FormKeys.N(0));
            text.a(FormKeys.r(0) - 6, FormKeys.r(0));
            OnFieldParsed(2, text.N());
          }
          break;

        case 'N':
          OnFieldParsed(0, "1");
          break;

        case 'U':
          OnFieldParsed(0, "2");
          break;

        default:
          OnCharField(0, text.ti(0));
          break;
        }
        
        UpdateOverrideFlag();
        
        text.w(FormKeys.N(0));
        text.a(1, FormKeys.r(0));
        OnFieldParsed(1, text.N());
        
        if(FormKeys.r(1) > 5) {
          text.w(FormKeys.N(1));
          OnCharField(5, text.ti(FormKeys.r(1)-2));
        }
        
        if(FormKeys.r(2) > 5) {
          text.w(FormKeys.N(2));
          OnCharField(4, text.ti(FormKeys.r(2)-2));
        }
        
        if(FormKeys.o() == 4) {
          text.w(FormKeys.N(3));
        } else {
          OnFieldParsed(6, FormKeys.N(3));
          OnFieldParsed(3, FormKeys.N(4));
          text.w(FormKeys.N(5));
        }
        
        if(text.z("=") > 0) {
          text.s(text.z("=") + 1);
          OnFieldParsed(12, text.N());
        }
      } else {
        text.s();
        text.w(FormKeys.N(0));
        switch(text.ti(0)) {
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
          OnCharField(0, text.ti(0));
          break;
        }
        
        UpdateOverrideFlag();
        
        OnFieldParsed(1, FormKeys.N(1));
      }
      return result;
    }
    private int BuildRebillRequest() {
      int result = 0;
      TextBuffer text = new TextBuffer();
      text.E("<soap:Envelope xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\" xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">");
      text.E("<soap:Header>\r\n");
      text.E("  <eWAYHeader xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">\r\n");
      base.Encoder.s(text, "eWAYCustomerID", billingZip2());
      base.Encoder.s(text, GetFieldName(0), GetFieldValue(0));
      base.Encoder.s(text, GetFieldName(1), GetFieldValue(1));
      text.E("\r\n  </eWAYHeader>\r\n");
      text.E("</soap:Header>\r\n");
      text.E("<soap:Body>\r\n");
      if(ewayTransactionType2() == 0) {
        if(transactionKind() == 0 || transactionKind() == 1) {
          if(transactionKind() == 1) {
            text.E("  <UpdateRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
            base.Encoder.V(text, "RebillID", GetFieldValue(60), true);
          }
          else {
            text.E("  <CreateRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          }
          base.Encoder.V(text, GetFieldName(56), GetFieldValue(56), true);
          base.Encoder.V(text, GetFieldName(59), GetFieldValue(59), true);
          base.Encoder.V(text, "RebillInvDes", GetFieldValue(58), true);
          base.Encoder.V(text, GetFieldName(7), GetFieldValue(7), true);
          base.Encoder.V(text, GetFieldName(4), GetFieldValue(4), true);
          base.Encoder.V(text, GetFieldName(2), GetFieldValue(2), true);
          base.Encoder.V(text, GetFieldName(3), GetFieldValue(3), true);
          base.Encoder.V(text, GetFieldName(52), x(GetFieldValue(52)) > 0 ? GetFieldValue(52) : "0", true);
          base.Encoder.V(text, "RebillInitDate", ConvertDateForRequest(shippingZip2()), true);
          base.Encoder.V(text, GetFieldName(46), GetFieldValue(46), true);
          base.Encoder.V(text, GetFieldName(50), GetFieldValue(50), true);
          base.Encoder.V(text, GetFieldName(48), GetFieldValue(48), true);
          if(x(GetFieldValue(47)) == 0 || base.Encoder.E(GetFieldValue(47))) base.Encoder.V(text, GetFieldName(47), GetFieldValue(47), true);
          else {
            if(b("Days", GetFieldValue(47)) == 0) base.Encoder.s(text, GetFieldName(47), "1");
            else if(b("Weeks", GetFieldValue(47)) == 0) base.Encoder.s(text, GetFieldName(47), "2");
            else if(b("Months", GetFieldValue(47)) == 0) base.Encoder.s(text, GetFieldName(47), "3");
            else if(b("Years", GetFieldValue(47)) == 0) base.Encoder.s(text, GetFieldName(47), "4");
            else throw new CodedException(593, "Invalid FrequencyUnit value specified.");
          }
          base.Encoder.V(text, GetFieldName(51), GetFieldValue(51), true);
          if(transactionKind() == 1) {
            text.E("\r\n  </UpdateRebillEvent>\r\n");
          } else {
            text.E("\r\n  </CreateRebillEvent>\r\n");
          }
        } else if(transactionKind() == 2) {
          text.E("\r\n  <DeleteRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.s(text, GetFieldName(56), GetFieldValue(56));
          base.Encoder.s(text, "RebillID", GetFieldValue(60));
          text.E("\r\n  </DeleteRebillEvent>\r\n");
        } else if(transactionKind() == 3) {
          text.E("\r\n  <QueryRebillEvent xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.s(text, GetFieldName(56), GetFieldValue(56));
          base.Encoder.s(text, "RebillID", GetFieldValue(60));
          text.E("\r\n  </QueryRebillEvent>\r\n");
        } else {
          throw new CodedException(593, "TransactionType Not Supported By Eway Gateway 'Rebill Event' Transaction Type.");
        }
      }
      else if(ewayTransactionType2() == 1) {
        if(transactionKind() == 0 || transactionKind() == 1) { 
          if(transactionKind() == 1) {
            text.E("  <UpdateRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
            base.Encoder.s(text, "RebillCustomerID", GetFieldValue(60));
          }
          else {
            text.E("  <CreateRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          }
          base.Encoder.V(text, "customerTitle", FindResponseValue("customerTitle"), true);
          base.Encoder.V(text, GetFieldName(25), GetFieldValue(25), true);
          base.Encoder.V(text, GetFieldName(26), GetFieldValue(26), true);
          base.Encoder.V(text, GetFieldName(27), GetFieldValue(27), true);
          base.Encoder.V(text, GetFieldName(29), GetFieldValue(29), true);
          base.Encoder.V(text, GetFieldName(30), GetFieldValue(30), true);
          base.Encoder.V(text, GetFieldName(23), GetFieldValue(23), true);
          base.Encoder.V(text, GetFieldName(31), GetFieldValue(31), true);
          base.Encoder.V(text, GetFieldName(32), GetFieldValue(32), true);
          base.Encoder.V(text, GetFieldName(33), GetFieldValue(33), true);
          base.Encoder.V(text, GetFieldName(35), GetFieldValue(35), true);
          base.Encoder.V(text, GetFieldName(34), GetFieldValue(34), true);
          base.Encoder.V(text, "customerPhone2", FindResponseValue("customerPhone2"), true);
          base.Encoder.V(text, GetFieldName(24), GetFieldValue(24), true);
          base.Encoder.V(text, "customerJobDesc", FindResponseValue("customerJobDesc"), true);
          base.Encoder.V(text, "customerComments", GetFieldValue(58), true);
          base.Encoder.V(text, "customerURL", FindResponseValue("customerURL"), true);
          if(transactionKind() == 1) {
            text.E("\r\n  </UpdateRebillCustomer>\r\n");
          } else {
            text.E("\r\n  </CreateRebillCustomer>\r\n");
          }
        } else if(transactionKind() == 2) {
          text.E("\r\n  <DeleteRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.s(text, "RebillCustomerID", GetFieldValue(60));
          text.E("\r\n  </DeleteRebillCustomer>\n");
        } else if(transactionKind() == 3) {
          text.E("\r\n  <QueryRebillCustomer xmlns=\"http://www.eway.com.au/gateway/rebill/manageRebill\">");
          base.Encoder.s(text, "RebillCustomerID", GetFieldValue(60));
          text.E("\r\n  </QueryRebillCustomer>\r\n");
        } else {
          throw new CodedException(593, "TransactionType Not Supported By Eway Gateway 'Rebill Customer' Transaction Type.");

        }
      } else {
        throw new CodedException(593, "Invalid EwayTransactionType.");

      }
      text.E("</soap:Body>\r\n");
      text.E("</soap:Envelope>\r\n");

      xA("text/xml; charset=utf-8");
      xU(text.M());

      RunGatewayCall();

      SetSlashDelimitedField(response.GetQuantity());
      
      
      if (transactionKind() == 3 && ewayTransactionType2() == 1){
        customer.ClearFields();
        customer.SetId(GetProperty("/Envelope/Body/[1]/[1]/CustomerRef"));
        customer.SetFirstName(GetProperty("/Envelope/Body/[1]/[1]/CustomerFirstName"));
        customer.SetLastName(GetProperty("/Envelope/Body/[1]/[1]/CustomerLastName"));
        company.w(GetProperty("/Envelope/Body/[1]/[1]/CustomerCompany"));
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
    private int SubmitOrder() {
      int result = 0;
      TextBuffer text = new TextBuffer();
      TextBuffer temp = new TextBuffer();
      text.E("<order>\n");
      text.E("  <merchantinfo>\n");
      base.Encoder.V(text, GetFieldName(0), GetFieldValue(0), true);
      text.E("\n  </merchantinfo>\n");
      text.E("  <orderoptions>\n");
      base.Encoder.V(text, "ordertype", "SALE", true);
      if(testMode()) {
        base.Encoder.s(text, GetFieldName(62), GetFieldValue(62));
      }
      text.E("\n  </orderoptions>\n");
      text.E("  <payment>\n");
      base.Encoder.V(text, GetFieldName(46), GetFieldValue(46), true);
      text.E("\n  </payment>\n");
      if(x(card.p()) != 0 || x(card.b()) != 0) {
        text.E("  <creditcard>\n");
        if(IsNothingToSend() && !((CardCore)card).J()) {
          base.Encoder.s(text, GetFieldName(9), GetFieldValue(9));
          base.Encoder.s(text, GetFieldName(10), GetFieldValue(10));
        } else { 
          base.Encoder.s(text, GetFieldName(4), GetFieldValue(4));
          base.Encoder.s(text, GetFieldName(2), GetFieldValue(2));
          base.Encoder.s(text, GetFieldName(3), GetFieldValue(3));
          if(x(card.E()) > 0) {
            if(card.l() == 0) card.c(1);
            base.Encoder.s(text, GetFieldName(5), GetFieldValue(5));
            base.Encoder.s(text, GetFieldName(6), GetFieldValue(6));
          }
        }
        text.E("\n  </creditcard>\n");
      }
      text.E("  <billing>\n");
      int addrnum = H(customer.GetAddress());
      if(addrnum != 0) {
        temp.s();
        temp.p(addrnum);
        base.Encoder.s(text, "addrnum", temp.N());
      }
      base.Encoder.s(text, GetFieldName(31), GetFieldValue(31));
      base.Encoder.s(text, GetFieldName(7), GetFieldValue(7));
      base.Encoder.s(text, GetFieldName(27), GetFieldValue(27));
      base.Encoder.s(text, GetFieldName(28), GetFieldValue(28));
      base.Encoder.s(text, GetFieldName(29), GetFieldValue(29));
      base.Encoder.s(text, GetFieldName(30), GetFieldValue(30));
      base.Encoder.s(text, GetFieldName(32), GetFieldValue(32));
      base.Encoder.s(text, GetFieldName(34), GetFieldValue(34));
      base.Encoder.s(text, GetFieldName(35), GetFieldValue(35));
      base.Encoder.s(text, GetFieldName(33), GetFieldValue(33));
      base.Encoder.s(text, GetFieldName(24), GetFieldValue(24));
      text.E("\n  </billing>\n");
      temp.s();
      base.Encoder.s(text, GetFieldName(36), GetFieldValue(36));
      base.Encoder.s(text, GetFieldName(38), GetFieldValue(38));
      base.Encoder.s(text, GetFieldName(39), GetFieldValue(39));
      base.Encoder.s(text, GetFieldName(40), GetFieldValue(40));
      base.Encoder.s(text, GetFieldName(41), GetFieldValue(41));
      base.Encoder.s(text, GetFieldName(42), GetFieldValue(42));
      base.Encoder.s(text, GetFieldName(43), GetFieldValue(43));
      base.Encoder.s(text, GetFieldName(45), GetFieldValue(45));
      base.Encoder.s(text, GetFieldName(44), GetFieldValue(44));
      base.Encoder.s(text, "shipping", temp.N());

      text.E("  <transactiondetails>\n");
      if(transactionKind() == 0) {
        base.Encoder.s(text, GetFieldName(56), GetFieldValue(56));
      } else {
        base.Encoder.s(text, GetFieldName(60), GetFieldValue(60));
      }
      base.Encoder.s(text, GetFieldName(59), GetFieldValue(59));
      if(IsNothingToSend()) {
        base.Encoder.s(text, "transactionorigin", "RETAIL");
        base.Encoder.s(text, "terminaltype", company2());
      }
      text.E("\n  </transactiondetails>\n");
      temp.s();
      temp.E(GetFieldValue(47)); temp.E(GetFieldValue(48));
      text.E("  <periodic>\n");
      base.Encoder.s(text, GetFieldName(54), GetFieldValue(54));
      base.Encoder.s(text, GetFieldName(49), GetFieldValue(49));
      base.Encoder.s(text, "threshold", FindResponseValue("threshold"));
      base.Encoder.s(text, "periodicity", temp.N());
      base.Encoder.s(text, GetFieldName(50), GetFieldValue(50));
      base.Encoder.s(text, GetFieldName(58), GetFieldValue(58));
      text.E("\n  </periodic>\n");

      text.E("</order>");

      xA("application/url-encoded");
      xU(text.M());
        
      TextBuffer host = new TextBuffer();
      int start = 0;
      int colon = 0;
      host.w(GetMerchantId());
      start = host.z("://");
      start = start < 0 ? 0 : start + 3;
      host.s(start);
      colon = host.tt(":");
      int port = 0;

      if(colon == -1) {
        port = 1129;
      } else {
        temp.s();
        temp.w(host.N());
        temp.s(colon + 1);
        port = temp.W();
      }
      host.a(0, colon == -1 ? host.F() : colon);
      ((HttpRequestBase)this).i = 2; zn = 1;
      ((ChannelBase)this).T(1);
      this.Lh(ChannelState.O);
      C(host.N(), port);
      try {
        this.F(nL());
      } catch (CodedException e) {
        this.LO(false);
        throw e;
      }
      ((FileTransferChannel)this).ReceiveAll();
      TextBuffer wrapped = new TextBuffer();
      temp.s();
      temp.w(this.GetEncodedResponse());
      temp.K();
      wrapped.w("<root>");
      wrapped.E(temp.N());
      wrapped.E("</root>");
      response.SetCommodity(wrapped.N());
      ParseXmlFields(ResponseFieldPaths, wrapped.N(), "/root/");

      UpdateOverrideFlag();
      if(x(response.GetUnit()) >= 4) {
        temp.w(response.GetUnit());
        temp.a(3, 4);
        response.SetUnit(temp.N());
      } else {
        response.SetUnit("");
      }

      return result;
    }    
  }
}
