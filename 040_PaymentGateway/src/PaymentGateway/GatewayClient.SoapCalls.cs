using System;

namespace PaymentGateway
{
  internal sealed partial class GatewayClient : GatewayFieldMap
  {
    protected internal int ExecuteSoapCall()
    {
      int iRetVal = 0;
      TextBuffer sbPostData = new TextBuffer();
      TextBuffer sbSoapAction = new TextBuffer();
      TextBuffer sbEnvelope = new TextBuffer();
      sbPostData.Append("<?xml version=\"1.0\"?>\r\n");
      sbPostData.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
      sbPostData.Append("<soap:Body>\r\n");

      if (this.workSuiteType() == 1)
      {
        switch (transactionKind())
        {
          case 0:
            sbEnvelope.Set("CreateCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/CreateCustomer");
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<createCustomerParams>\r\n");
            this.AppendCustomer(sbPostData);
            this.AppendLocation(sbPostData);
            sbPostData.Append("</createCustomerParams>\r\n");
            break;

          case 1:
            sbEnvelope.Set("UpdateCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/UpdateCustomer");
            this.customer.SetId(GetFieldValue(60));
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<updateCustomerParams>\r\n");
            this.AppendCustomer(sbPostData);
            this.AppendLocation(sbPostData);
            sbPostData.Append("</updateCustomerParams>\r\n");
            break;

          case 2:
            sbEnvelope.Set("DeleteCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/DeleteCustomer");
            this.customer.SetId(GetFieldValue(60));
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<deleteCustomerParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</deleteCustomerParams>\r\n");
            break;
          default:
            sbEnvelope.Set("GetCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/GetCustomer");
            this.customer.SetId(GetFieldValue(60));
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<getCustomerParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</getCustomerParams>\r\n");
            break;
        }
      }
      else
      {
        switch (transactionKind())
        {
          case 0:
            sbEnvelope.Set("AddStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/AddStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<addStoredCardParams>\r\n");
            this.AppendCreditCard(sbPostData);
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</addStoredCardParams>\r\n");
            break;

          case 1:
            sbEnvelope.Set("UpdateStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/UpdateStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<updateStoredCardParams>\r\n");
            this.AppendCreditCard(sbPostData);
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</updateStoredCardParams>\r\n");
            break;

          case 2:
            sbEnvelope.Set("DeleteStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/DeleteStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<deleteStoredCardParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            this.AppendElement(sbPostData, "Token", GetFieldValue(60), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
            sbPostData.Append("</deleteStoredCardParams>\r\n");
            break;
          default:
            sbEnvelope.Set("GetStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/GetStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.Text());
            sbPostData.Append("<getStoredCreditCardParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            this.AppendElement(sbPostData, "RetrieveCardNumber", FindResponseValue("RetrieveCardNumber"), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
            this.AppendElement(sbPostData, "Token", GetFieldValue(60), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
            sbPostData.Append("</getStoredCreditCardParams>\r\n");
            break;
        }
      }

      if (transactionKind() == 3)
        this.customer.ClearFields();
      TextBuffer xmlEnvelopeEnd = new TextBuffer();
      sbPostData.Append("</");
      sbPostData.Append(sbEnvelope.Text());
      sbPostData.Append(">\r\n");
      sbPostData.Append("</soap:Body>\r\n");
      sbPostData.Append("</soap:Envelope>\r\n");

      xmlEnvelopeEnd.Set("SoapAction: \"");
      xmlEnvelopeEnd.Append(sbSoapAction.Text());
      xmlEnvelopeEnd.Append("\"");
      if (this.LengthOf(firstName()) > 0)
      {
        xmlEnvelopeEnd.Append("\r\n");
        xmlEnvelopeEnd.Append(firstName());
      }
      this.SetHeaders(xmlEnvelopeEnd.Text());

      this.SetContentType("text/xml; charset=utf-8");
      this.SetPostData(sbPostData.GetContent());
      try
      {
        RunGatewayCall();
      }
      catch (CodedException e)
      {
        this.SetSlashDelimitedField(this.response.GetQuantity());
        MarkupParser localDom = new MarkupParser(null, new object());
        localDom.SetBuildTree(true);
        localDom.WriteString(this.response.GetQuantity());
        if (localDom.HasNode(""))
        {
          localDom.ValidatePath("");
          throw new CodedException(e.ErrorCode(), localDom.GetCurrentValue());
        }
        else
          throw e;
      }
      if (this.workSuiteType() == 1)
      {
        this.SetSlashDelimitedField(this.response.GetQuantity());
        UpdateOverrideFlag();

        if (transactionKind() == 3)
        {
          this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, this.response.GetQuantity(), "/Envelope/Body/[1]/[1]/Customer/", 20);

          this.FillShippingAddress("/Envelope/Body/[1]/[1]/Customer/");
        }
      }
      else
      {
        this.SetSlashDelimitedField(this.response.GetQuantity());
        UpdateOverrideFlag();

        if (transactionKind() == 3)
        {
          this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, this.response.GetQuantity(), "/Envelope/Body/[1]/[1]/CreditCard/", 20);

          this.FillShippingAddress("/Envelope/Body/[1]/[1]/CreditCard/");
        }
      }
      return iRetVal;
    }

    private int AppendElement(TextBuffer xmlData, string strName, string strValue, string strNamespace)
    {
      int iRetVal = 0;
      if (this.LengthOf(strValue) == 0)
        return 0;

      if (this.LengthOf(strNamespace) == 0)
        return base.Encoder.WriteElement(xmlData, strName, strValue);

      xmlData.Append("<");
      xmlData.Append(strName);
      xmlData.Append("");
      xmlData.Append(strNamespace);
      xmlData.Append("\">");
      xmlData.Append(strValue);
      xmlData.Append("</");
      xmlData.Append(strName);
      xmlData.Append(">\r\n");

      return iRetVal;
    }

    private int AppendClientCredentials(TextBuffer xmlData, string appendTo)
    {
      int iRetVal = 0;
      xmlData.Append("<");
      xmlData.Append(appendTo);
      xmlData.Append(" xmlns=\"http://3DSI.org/WebServices/CreditCardManagement\">\r\n");

      xmlData.Append("<clientCredentials>");
      this.AppendElement(xmlData, "ClientCode", tax2(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      this.AppendElement(xmlData, this.GetFieldName(1), GetFieldValue(1), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      this.AppendElement(xmlData, this.GetFieldName(0), GetFieldValue(0), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      xmlData.Append("</clientCredentials>");
      return iRetVal;
    }

    private int AppendCustomer(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbAddress = new TextBuffer();
      TextBuffer sbShippingAddress = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();
      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");

      xmlData.Append("<Customer xmlns=\"http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement\">");
      sbAddress.Clear();
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(27), GetFieldValue(27));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(28), GetFieldValue(28));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(29), GetFieldValue(29));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(32), GetFieldValue(32));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(31), GetFieldValue(31));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(30), GetFieldValue(30));
      this.AppendElement(xmlData, "BillingAddress", sbAddress.Text(), sbNamespace.Text());
      this.AppendElement(xmlData, "Code", GetFieldValue(24), sbNamespace.Text());
      this.AppendElement(xmlData, "DisplayTransactionInfo", FindResponseValue("DisplayTransactionInfo"), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(35), GetFieldValue(35), sbNamespace.Text());
      this.AppendElement(xmlData, "IsDefault", FindResponseValue("IsDefault"), sbNamespace.Text());
      this.AppendElement(xmlData, "IsShared", FindResponseValue("IsShared"), sbNamespace.Text());
      this.AppendElement(xmlData, "Name", GetFieldValue(7), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(34), GetFieldValue(34), sbNamespace.Text());

      sbShippingAddress.Clear();
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(38), GetFieldValue(38));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(39), GetFieldValue(39));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(40), GetFieldValue(40));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(43), GetFieldValue(43));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(42), GetFieldValue(42));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(41), GetFieldValue(41));
      this.AppendElement(xmlData, "ShippingAddress", sbShippingAddress.Text(), sbNamespace.Text());
      this.AppendElement(xmlData, "TransactionInfo", FindResponseValue("TransactionInfo"), sbNamespace.Text());
      this.AppendElement(xmlData, "Url", FindResponseValue("Url"), sbNamespace.Text());
      xmlData.Append("</Customer>");
      return iRetVal;
    }

    private int AppendCreditCard(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbAddress = new TextBuffer();
      TextBuffer sbShippingAddress = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();
      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");

      xmlData.Append("<CreditCard xmlns=\"http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement\">");
      sbAddress.Clear();
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(27), GetFieldValue(27));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(28), GetFieldValue(28));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(29), GetFieldValue(29));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(32), GetFieldValue(32));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(31), GetFieldValue(31));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(30), GetFieldValue(30));
      this.AppendElement(xmlData, "BillingAddress", sbAddress.Text(), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(4), GetFieldValue(4), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(8), GetFieldValue(8), sbNamespace.Text());
      sbAddress.Clear();
      if (this.LengthOf(GetFieldValue(33)) > 0)
      {
        sbAddress.Append("<Email>");
        base.Encoder.WriteElement(sbAddress, this.GetFieldName(33), GetFieldValue(33));
        sbAddress.Append("</Email>");
      }

      base.Encoder.WriteElement(sbAddress, this.GetFieldName(35), GetFieldValue(35));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(25), GetFieldValue(25));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(26), GetFieldValue(26));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(34), GetFieldValue(34));
      this.AppendElement(xmlData, "Cardholder", sbAddress.Text(), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(2), GetFieldValue(2), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(3), FormatExpirationDate(3), sbNamespace.Text());
      this.AppendElement(xmlData, "NameOnCard", GetFieldValue(7), sbNamespace.Text());

      sbShippingAddress.Clear();
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(38), GetFieldValue(38));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(39), GetFieldValue(39));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(40), GetFieldValue(40));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(43), GetFieldValue(43));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(42), GetFieldValue(42));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(41), GetFieldValue(41));
      this.AppendElement(xmlData, "ShippingAddress", sbShippingAddress.Text(), sbNamespace.Text());
      this.AppendElement(xmlData, "DisplayNotesDuringTransaction", FindResponseValue("DisplayNotesDuringTransaction"), sbNamespace.Text());
      this.AppendElement(xmlData, "FriendlyName", FindResponseValue("FriendlyName"), sbNamespace.Text());
      this.AppendElement(xmlData, this.GetFieldName(58), GetFieldValue(58), sbNamespace.Text());
      this.AppendElement(xmlData, "Token", GetFieldValue(60), sbNamespace.Text());
      xmlData.Append("</CreditCard>");
      return iRetVal;
    }

    private int AppendLocation(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbLocationIdentifier = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();
      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      sbLocationIdentifier.Clear();
      this.AppendElement(sbLocationIdentifier, "LocationCode", this.freight2(), sbNamespace.Text());
      this.AppendElement(sbLocationIdentifier, "MerchantCode", this.duty2(), sbNamespace.Text());
      this.AppendElement(xmlData, "LocationIdentifier", sbLocationIdentifier.Text(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");

      return iRetVal;
    }

    private int AppendCustomerIdentifier(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbCustomerIdentifier = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();

      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      sbCustomerIdentifier.Clear();
      this.AppendElement(sbCustomerIdentifier, "CustomerCode", GetFieldValue(24), sbNamespace.Text());
      this.AppendElement(sbCustomerIdentifier, "LocationCode", this.freight2(), sbNamespace.Text());
      this.AppendElement(sbCustomerIdentifier, "MerchantCode", this.duty2(), sbNamespace.Text());
      this.AppendElement(xmlData, "CustomerIdentifier", sbCustomerIdentifier.Text(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
      return iRetVal;
    }

    private int FillShippingAddress(string xpath)
    {
      int iRetVal = 0;
      TextBuffer sbTemp = new TextBuffer();

      this.addressFields.Reset();

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/AddressLine1");
      this.addressFields.SetAddress(this.TryGetProperty(sbTemp.Text()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/AddressLine2");
      this.addressFields.SetCity(this.TryGetProperty(sbTemp.Text()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/City");
      this.addressFields.SetState(this.TryGetProperty(sbTemp.Text()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/PostalCode");
      this.addressFields.SetCountry(this.TryGetProperty(sbTemp.Text()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/CountryCode");
      this.addressFields.SetZip(this.TryGetProperty(sbTemp.Text()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/StateProvinceCode");
      this.addressFields.SetPhone(this.TryGetProperty(sbTemp.Text()));

      return iRetVal;
    }

    private int BuildPayloadParameters()
    {
      int iRetVal = 0;
      TextBuffer sbData = new TextBuffer();

      AppendParameter(sbData, GetFieldName(0), GetFieldValue(0));
      AppendParameter(sbData, GetFieldName(1), GetFieldValue(1));

      AppendParameter(sbData, "TERMS", "Y");
      AppendParameter(sbData, GetFieldName(62), GetFieldValue(62));

      if (payTraceType2() == 0)
      {
        if (transactionKind() == 0 || transactionKind() == 1)
        {
          if (transactionKind() == 0)
          {
            AppendParameter(sbData, GetFieldName(54), "CreateCustomer");

            AppendParameter(sbData, "CUSTID", GetFieldValue(24));
          }
          else
          {
            AppendParameter(sbData, GetFieldName(54), "UpdateCustomer");

            AppendParameter(sbData, "CUSTID", GetFieldValue(60));

            AppendParameter(sbData, "NEWCUSTID", GetFieldValue(24));
          }

          if (HasCardOrBillingData())
          {
            AppendParameter(sbData, GetFieldName(14), GetFieldValue(14));

            AppendParameter(sbData, GetFieldName(13), GetFieldValue(13));

            AppendParameter(sbData, GetFieldName(18), GetFieldValue(18));
          }
          else
          {
            AppendParameter(sbData, GetFieldName(4), GetFieldValue(4));
            AppendParameter(sbData, GetFieldName(2), GetFieldValue(2));
            AppendParameter(sbData, GetFieldName(3), GetFieldValue(3));
            AppendParameter(sbData, GetFieldName(5), GetFieldValue(5));
            AppendParameter(sbData, GetFieldName(7), GetFieldValue(7));
            AppendParameter(sbData, GetFieldName(9), GetFieldValue(9));
            AppendParameter(sbData, GetFieldName(10), GetFieldValue(10));
          }

          AppendParameter(sbData, GetFieldName(27), GetFieldValue(27));
          AppendParameter(sbData, GetFieldName(28), GetFieldValue(28));
          AppendParameter(sbData, GetFieldName(29), GetFieldValue(29));
          AppendParameter(sbData, GetFieldName(30), GetFieldValue(30));
          AppendParameter(sbData, GetFieldName(31), GetFieldValue(31));
          AppendParameter(sbData, GetFieldName(32), GetFieldValue(32));
          AppendParameter(sbData, GetFieldName(33), GetFieldValue(33));
          AppendParameter(sbData, GetFieldName(36), GetFieldValue(36));

          AppendParameter(sbData, GetFieldName(38), GetFieldValue(38));
          AppendParameter(sbData, GetFieldName(39), GetFieldValue(39));
          AppendParameter(sbData, GetFieldName(40), GetFieldValue(40));
          AppendParameter(sbData, GetFieldName(41), GetFieldValue(41));
          AppendParameter(sbData, GetFieldName(42), GetFieldValue(42));
          AppendParameter(sbData, GetFieldName(43), GetFieldValue(43));

        }
        else if (transactionKind() == 2)
        {
          AppendParameter(sbData, GetFieldName(54), "DeleteCustomer");

          AppendParameter(sbData, "CUSTID", GetFieldValue(60));
        }
        else
          throw new CodedException(593, "Invalid Transaction Type for Customer PayTraceTransactionType.");
      }
      else if (payTraceType2() == 1)
      {
        if (transactionKind() == 0 || transactionKind() == 1)
        {
          if (transactionKind() == 0)
          {

            AppendParameter(sbData, GetFieldName(54), "CreateRecur");
            AppendParameter(sbData, "TRANXTYPE", "Sale");
            AppendParameter(sbData, "START", GetFieldValue(50));
          }
          else
          {
            AppendParameter(sbData, GetFieldName(54), "UpdateRecur");
            AppendParameter(sbData, "RECURID", GetFieldValue(60));
            AppendParameter(sbData, "NEXT", GetFieldValue(50));
          }

          AppendParameter(sbData, "CUSTID", GetFieldValue(56));

          AppendParameter(sbData, GetFieldName(48), GetFieldValue(48));
          AppendParameter(sbData, GetFieldName(49), GetFieldValue(49));
          AppendParameter(sbData, GetFieldName(46), GetFieldValue(46));
          AppendParameter(sbData, GetFieldName(58), GetFieldValue(58));
          
        }
        else if (transactionKind() == 2)
        {
          AppendParameter(sbData, GetFieldName(54), "DeleteRecur");
          if (this.LengthOf(this.loginId()) == 0)
            AppendParameter(sbData, "CUSTID", GetFieldValue(56));
          else
            AppendParameter(sbData, "RECURID", GetFieldValue(60));
        }
        else
          throw new CodedException(593, "Invalid Transaction Type for Recurring Billing PayTraceTransactionType.");
      
      }
      else
        throw new CodedException(593, "Invalid PayTraceTransactionType value specified.");

      int index;
      for (index = 0; index < GetResponseCount(); index++)
      {
        this.AppendParameter(sbData, ((PaymentMessage)this).GetResponseKey(index), GetResponseValue(index));
      }

      AppendParameter(sbData, "INTEGRATORID", this.processorTerminal());

      SetFormField("PARMLIST", sbData.Text());

      RunFallbackCall();
      ParseResponse(this.response.GetQuantity());
      UpdateOverrideFlag();
      return iRetVal;
    }

    private int AppendParameter(TextBuffer buffer, string key, string value)
    {
      int iRetVal = 0;
      
      if (this.LengthOf(value) == 0)
        return 0;

      buffer.Append(key);
      buffer.Append("~");
      buffer.Append(value);
      buffer.Append("|");
      return iRetVal;
    }

    private int ParseResponse(string response)
    {
      int iRetVal = 0;
      TextBuffer sbTemp = new TextBuffer();
      sbTemp.Set(response);

      if ((sbTemp.GetLength() <= 0) || (sbTemp.IndexOf('|') < 0) || (sbTemp.IndexOf('~') < 0))
      {
        this.OnFieldParsed(9, "-1");
        this.OnFieldParsed(10, "The response from the PayTrace API was null.");

        return 0;
      }

      ValueList names = new ValueList();
      ValueList values = new ValueList();
      int start = -1;
      int index = -1;
      int nDivider = -1;
      TextBuffer sbTemp2 = new TextBuffer();
      /* Collect the name/value pairs in the format "name~value|" */
      while (index < sbTemp.GetLength() && (start = index + 1) != -1 && (index = sbTemp.IndexOf('|', start)) != -1)
      {
        nDivider = sbTemp.IndexOf('~', start);
        sbTemp2.Set(sbTemp.Text());
        sbTemp2.Mid(start, nDivider);
        names.AddString(sbTemp2.Text());
        sbTemp2.Set(sbTemp.Text());
        sbTemp2.Mid(nDivider + 1, index);
        values.AddString(sbTemp2.Text());
      }

      nDivider = -1;
      int i;
      for (i = 0; i < names.GetCount(); i++)
      {
        if (CompareIgnoreCase("ERROR", names.GetItemText(i)) == 0)
        {
          sbTemp2.Set(values.GetItemText(i));
          nDivider = sbTemp2.IndexOf('.');
          if (nDivider > 0)
          {
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Mid(0, nDivider);
            this.OnFieldParsed(9, sbTemp2.Text());
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Mid(0, nDivider);
            this.OnFieldParsed(0, sbTemp2.Text());
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Middle(nDivider + 1);
            sbTemp2.Trim();
            this.OnFieldParsed(10, sbTemp2.Text());
          }
          else
          {
            this.OnFieldParsed(9, values.GetItemText(i));
            this.OnFieldParsed(0, values.GetItemText(i));
          }
        }
        else if (CompareIgnoreCase("RESPONSE", names.GetItemText(i)) == 0)
        {
          sbTemp2.Set(values.GetItemText(i));
          nDivider = sbTemp2.IndexOf('.');
          this.OnFieldParsed(0, "0");
          if (nDivider > 0)
          {
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Mid(0, nDivider);
            this.OnFieldParsed(8, sbTemp2.Text());
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Middle(nDivider + 1);
            sbTemp2.Trim();
            this.OnFieldParsed(1, sbTemp2.Text());
          }
          else
          {
            this.OnFieldParsed(8, values.GetItemText(i));
          }
        }
        else if (CompareIgnoreCase(ResponseFieldPaths.GetItemText(2), names.GetItemText(i)) == 0)
        {
          this.OnFieldParsed(2, values.GetItemText(i));
        }
        else if (CompareIgnoreCase(ResponseFieldPaths.GetItemText(5), names.GetItemText(i)) == 0)
        {
          this.OnFieldParsed(5, values.GetItemText(i));
        }
        else if (CompareIgnoreCase(ResponseFieldPaths.GetItemText(3), names.GetItemText(i)) == 0)
        {
          this.OnFieldParsed(3, values.GetItemText(i));
        }
        else if (CompareIgnoreCase(ResponseFieldPaths.GetItemText(12), names.GetItemText(i)) == 0)
        {
          this.OnFieldParsed(12, values.GetItemText(i));
        }
        else if (CompareIgnoreCase(ResponseFieldPaths.GetItemText(4), names.GetItemText(i)) == 0)
        {
          this.OnFieldParsed(4, values.GetItemText(i));
        }
        else if (CompareIgnoreCase(ResponseFieldPaths.GetItemText(7), names.GetItemText(i)) == 0)
        {
          this.OnFieldParsed(7, values.GetItemText(i));
        }
      }
      return iRetVal;
    }

    private int BuildRecurringRequest2()
    {
      int iRetVal = 0;

      TextBuffer sbURL = new TextBuffer();
      TextBuffer sbExtData = new TextBuffer();
      TextBuffer sbResponse = new TextBuffer();
      sbURL.Set(GetMerchantId());
      if (!sbURL.EndsWith("/"))
        sbURL.Append("/");
      if (GetGatewayNumber() != 98 && requestKind2() != 5)
        sbURL.Append("vt/");

      if (this.LengthOf(GetFieldValue(0)) == 0)
      {
        throw new CodedException(511, "This Gateway requires the MerchantLogin property to be specified.");
      }

      if (this.LengthOf(GetFieldValue(1)) == 0)
      {
        throw new CodedException(511, "This Gateway requires the MerchantPassword property to be specified.");
      }


      SetFormField(this.GetFieldName(0), GetFieldValue(0));
      SetFormField(this.GetFieldName(1), GetFieldValue(1));


      if (transactionKind() == 2 || transactionKind() == 1)
      {
        SetFormField("CustomerKey", GetFieldValue(60));
      }
      else
      {
        SetFormField("CustomerKey", customerToken());
      }


      if (requestKind2() != 5)
      {
        if (this.email2.GetLength() == 0)
        {
          throw new CodedException(511, "This Gateway requires the MerchantCode configuration setting to be specified.");
        }

        SetFormField("Vendor", email());

        switch (requestKind2())
        {
          case 0:
          case 3:
            SetFormField(GetFieldName(54), GetFieldValue(54));
            SetFormField(GetFieldName(24), GetFieldValue(24));
            SetFormField(GetFieldName(23), GetFieldValue(23));
            SetFormField(GetFieldName(25), GetFieldValue(25));
            SetFormField(GetFieldName(26), GetFieldValue(26));
            SetFormField("Title", FindResponseValue("Title"));
            SetFormField("Department", FindResponseValue("Department"));
            SetFormField(GetFieldName(27), GetFieldValue(27));
            SetFormField(GetFieldName(28), GetFieldValue(28));
            SetFormField("Street3", FindResponseValue("Street3"));
            SetFormField(GetFieldName(29), GetFieldValue(29));
            SetFormField(GetFieldName(30), GetFieldValue(30));
            SetFormField("Province", FindResponseValue("Province"));
            SetFormField(GetFieldName(32), GetFieldValue(32));
            SetFormField("DayPhone", GetFieldValue(34));
            SetFormField("NightPhone", FindResponseValue("NightPhone"));
            SetFormField(GetFieldName(33), GetFieldValue(33));
            SetFormField(GetFieldName(34), GetFieldValue(34));
            SetFormField(GetFieldName(35), GetFieldValue(35));
            SetFormField("Zip", GetFieldValue(31));
            switch (customerStatus2())
            {
              case 0:
                SetFormField("Status", "ACTIVE");
                break;
              case 1:
                SetFormField("Status", "INACTIVE");
                break;
              case 2:
                SetFormField("Status", "PENDING");
                break;
              case 3:
                SetFormField("Status", "CLOSED");
                break;
            }
            if (requestKind2() == 0)
            {
              sbURL.Append("ws/recurring.asmx/ManageCustomer?");
            }
            else
            {
              sbURL.Append("ws/recurring.asmx/ManageContract?");
              SetFormField("ContractKey", clientIp());
              if (paymentMode2() == 0)
              {
                SetFormField("PaymentType", "CC");
                SetFormField("PaymentInfoKey", expirationDate());
              }
              else
              {
                SetFormField("PaymentType", "CK");
                SetFormField("PaymentInfoKey", orderNumber());
              }
              SetFormField("ContractID", purchaseOrder());
              SetFormField(GetFieldName(57), GetFieldValue(57));
              SetFormField(GetFieldName(46), GetFieldValue(46));
              SetFormField("TaxAmt", FindResponseValue("TaxAmt"));
              SetFormField("TotalAmt", FindResponseValue("TotalAmt"));
              SetFormField(GetFieldName(50), GetFieldValue(50));
              SetFormField(GetFieldName(51), GetFieldValue(51));
              SetFormField("NextBillDt", ConvertDateForRequest(userAgent()));
              if (CompareIgnoreCase(this.amount.GetDescription(), "Weekly") == 0)
              {
                SetFormField("BillingPeriod", "WEEK");
                SetFormField(GetFieldName(48), "1");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "BiWeekly") == 0)
              {
                SetFormField("BillingPeriod", "DAY");
                SetFormField(GetFieldName(48), "14");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "FourWeeks") == 0)
              {
                SetFormField("BillingPeriod", "DAY");
                SetFormField(GetFieldName(48), "28");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "Monthly") == 0)
              {
                SetFormField("BillingPeriod", "MONTH");
                SetFormField(GetFieldName(48), "1");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "Quarterly") == 0)
              {
                SetFormField("BillingPeriod", "YEAR");
                SetFormField(GetFieldName(48), "4");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "SemiAnnually") == 0)
              {
                SetFormField("BillingPeriod", "YEAR");
                SetFormField(GetFieldName(48), "2");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "Annually") == 0)
              {
                SetFormField("BillingPeriod", "YEAR");
                SetFormField(GetFieldName(48), "1");
              }
              else if (CompareIgnoreCase(this.amount.GetDescription(), "") == 0 && transactionKind() == 2)
              {
                SetFormField("BillingPeriod", "");
                SetFormField(GetFieldName(48), "");
              }
              else
                throw new CodedException(593, "Invalid PaymentSchedule Frequency value specified.");

              SetFormField("MaxFailures", FindResponseValue("MaxFailures"));
              SetFormField("FailureInterval", FindResponseValue("FailureInterval"));
              SetFormField("EmailCustomer", FindResponseValue("EmailCustomer"));
              SetFormField("EmailMerchant", FindResponseValue("EmailMerchant"));
              SetFormField("EmailCustomerFailure", FindResponseValue("EmailCustomerFailure"));
              SetFormField("EmailMerchantFailure", FindResponseValue("EmailMerchantFailure"));
            }
            break;
          case 1:
            sbURL.Append("ws/recurring.asmx/ManageCreditCardInfo?");
            SetFormField(GetFieldName(54), GetFieldValue(54));
            SetFormField("CardInfoKey", expirationDate());
            SetFormField(GetFieldName(4), GetFieldValue(4));
            SetFormField(GetFieldName(2), FormatExpirationDate(2));
            SetFormField(GetFieldName(7), GetFieldValue(7));
            SetFormField("CcStreet", GetFieldValue(27));
            SetFormField("CCZip", GetFieldValue(31));
            break;
          case 2:
            sbURL.Append("ws/recurring.asmx/ManageCheckInfo?");
            SetFormField(GetFieldName(54), GetFieldValue(54));
            SetFormField(GetFieldName(27), GetFieldValue(27));
            SetFormField(GetFieldName(28), GetFieldValue(28));
            SetFormField("Street3", FindResponseValue("Street3"));
            SetFormField(GetFieldName(29), GetFieldValue(29));
            SetFormField(GetFieldName(30), GetFieldValue(30));
            SetFormField("Province", FindResponseValue("Province"));
            SetFormField(GetFieldName(31), GetFieldValue(31));
            SetFormField(GetFieldName(32), GetFieldValue(32));
            SetFormField("DayPhone", GetFieldValue(34));
            SetFormField(GetFieldName(33), GetFieldValue(33));
            SetFormField("CheckInfoKey", orderNumber());
            SetFormField(GetFieldName(15), GetFieldValue(15));
            SetFormField(GetFieldName(16), GetFieldValue(16));
            SetFormField("CheckNum", serviceUrl());
            SetFormField("MICR", FindResponseValue("MICR"));
            SetFormField(GetFieldName(14), GetFieldValue(14));
            SetFormField(GetFieldName(13), GetFieldValue(13));
            SetFormField("RawMICR", FindResponseValue("RawMICR"));
            SetFormField(GetFieldName(22), GetFieldValue(22));
            SetFormField(GetFieldName(21), GetFieldValue(21));
            SetFormField("BranchCity", FindResponseValue("BranchCity"));
            SetFormField(GetFieldName(19), GetFieldValue(19));
            SetFormField(GetFieldName(20), GetFieldValue(20));
            SetFormField(GetFieldName(18), GetFieldValue(18));
            break;
          case 4:
            if (transactionKind() == 0 || transactionKind() == 2)
              throw new CodedException(511, "This method is not available for this service.");
            sbURL.Append("ws/recurring.asmx/ManageContractAddDaysToNextBillDt?");
            SetFormField("ContractKey", clientIp());
            SetFormField("NumOfDays", tag2());
            break;
        }
      }
      else
      {
        if (transactionKind() == 1 || transactionKind() == 2)
          throw new CodedException(511, "This method is not available for this service.");

        if (GetGatewayNumber() == 98)
        {
          sbURL.Clear();
          sbURL.Set("https://api.repayonline.com/");
        }

        sbURL.Append("ws/cardsafe.asmx/StoreCard?");
        SetFormField("Street", GetFieldValue(27));
        SetFormField("Zip", GetFieldValue(31));
        SetFormField("CardNum", GetFieldValue(4));
        SetFormField("ExpDate", FormatExpirationDate(2));
        SetFormField("NameOnCard", GetFieldValue(7));

        if (this.tokenMode() == 0)
        {
          SetFormField("TokenMode", "DEFAULT");
        }
        else
        {
          SetFormField("TokenMode", "CARDFORMAT");
        }
      }

      SetFormField("ExtData", sbExtData.Text());
      base.SetMerchantId(sbURL.Text());

      RunFallbackCall();

      sbResponse.Set(this.response.GetQuantity());
      sbResponse.Set(PaymentGateway.BufferUtil.Convert(9, sbResponse.Text()));
      this.SetSlashDelimitedField(sbResponse.Text());

      MarkupParser legacyDom = new MarkupParser(null, new object());
      legacyDom.SetBuildTree(true);
      legacyDom.WriteString(sbResponse.Text());

      try
      {
        if (requestKind2() == 5)
        {
          if (legacyDom.HasNode("/Response/ExtData/CardSafeToken"))
          {
            token(GetProperty("/Response/ExtData/CardSafeToken"));
          }
          if (legacyDom.HasNode("/Response/RespMSG"))
          {
            this.response.SetUrl(GetProperty("/Response/RespMSG"));
          }
          if (legacyDom.HasNode("/Response/Result"))
          {
            this.response.SetCategory(GetProperty("/Response/Result"));
          }

          if (CompareText(this.response.GetCategory(), "0") == 0)
            this.response.SetEnabled(true);
          else
            this.response.SetTaxRate(GetProperty("/Response/RespMSG"));
        }
        else
        {
          if (legacyDom.HasNode("/RecurringResult/CustomerKey"))
          {
            this.customerToken(GetProperty("/RecurringResult/CustomerKey"));
          }
          if (legacyDom.HasNode("/RecurringResult/CcInfoKey"))
          {
            expirationDate(GetProperty("/RecurringResult/CcInfoKey"));
          }
          if (legacyDom.HasNode("/RecurringResult/CheckInfoKey"))
          {
            orderNumber(GetProperty("/RecurringResult/CheckInfoKey"));
          }
          if (legacyDom.HasNode("/RecurringResult/ContractKey"))
          {
            clientIp(GetProperty("/RecurringResult/ContractKey"));
          }
        }

      }
      catch (Exception) { }
      return iRetVal;
    }
  }
}
