/*
 * Sends customer, stored-card and recurring-billing requests to several gateways and maps each
 * reply back onto the client's fields and response. ExecuteSoapCall builds a SOAP envelope with
 * the Append* helpers, sends it through RunGatewayCall and reads record and shipping fields out of
 * the XML reply. BuildPayloadParameters packs everything into one "KEY~VALUE|" list, sends it as
 * the PARMLIST form field through RunFallbackCall, and ParseResponse splits the reply.
 * BuildPhoeniXGateRequest builds form fields and a URL path, sends them through RunFallbackCall
 * and copies keys from the XML reply. Every path throws CodedException on bad settings before
 * anything is sent, and each reads its reply from the shared response object afterwards.
 */
using System;

namespace PaymentGateway
{
  internal sealed partial class GatewayClient : GatewayFieldMap
  {
    /// <summary>
    /// The whole body is built in sbPostData, the operation name in sbEnvelope and the action URI
    /// in sbSoapAction, and each switch branch must set all three together. Returns 0; every
    /// failure surfaces as a CodedException.
    /// </summary>
    protected internal int ExecuteSoapCall()
    {
      int iRetVal = 0;
      TextBuffer sbPostData = new TextBuffer();
      TextBuffer sbSoapAction = new TextBuffer();
      // Holds the operation name. AppendClientCredentials writes it as the opening element, and
      // the closing tag after the switches writes it again, so the two always match.
      TextBuffer sbEnvelope = new TextBuffer();
      sbPostData.Append("<?xml version=\"1.0\"?>\r\n");
      sbPostData.Append("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">\r\n");
      sbPostData.Append("<soap:Body>\r\n");

      // Type 1 picks customer operations and any other value picks stored-card operations. In both
      // groups kind 0 creates, 1 updates and 2 deletes. Every other kind, 3 included, falls into
      // the get branch.
      if (this.GetPaymentWorkSuiteTransactionType() == 1)
      {
        switch (GetTransactionKind())
        {
          case 0:
            sbEnvelope.Set("CreateCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/CreateCustomer");
            // AppendClientCredentials has to run before any parameters in every branch, because it
            // opens the operation element that the closing tag near the end of the method ends.
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<createCustomerParams>\r\n");
            this.AppendCustomer(sbPostData);
            this.AppendLocation(sbPostData);
            sbPostData.Append("</createCustomerParams>\r\n");
            break;

          case 1:
            sbEnvelope.Set("UpdateCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/UpdateCustomer");
            // Update, delete and get copy field 60 into the customer's id before the body is
            // built. Create leaves the id untouched.
            this.customer.SetId(GetFieldValue(60));
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<updateCustomerParams>\r\n");
            this.AppendCustomer(sbPostData);
            this.AppendLocation(sbPostData);
            sbPostData.Append("</updateCustomerParams>\r\n");
            break;

          case 2:
            sbEnvelope.Set("DeleteCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/DeleteCustomer");
            this.customer.SetId(GetFieldValue(60));
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<deleteCustomerParams>\r\n");
            // Delete and get send only the CustomerIdentifier block, made of field 24 and the
            // configured location and merchant codes, rather than the full Customer element.
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</deleteCustomerParams>\r\n");
            break;
          default:
            sbEnvelope.Set("GetCustomer");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/GetCustomer");
            this.customer.SetId(GetFieldValue(60));
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<getCustomerParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</getCustomerParams>\r\n");
            break;
        }
      }
      else
      {
        switch (GetTransactionKind())
        {
          case 0:
            sbEnvelope.Set("AddStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/AddStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<addStoredCardParams>\r\n");
            // The card element comes first, followed by the CustomerIdentifier of the customer
            // named by field 24.
            this.AppendCreditCard(sbPostData);
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</addStoredCardParams>\r\n");
            break;

          case 1:
            sbEnvelope.Set("UpdateStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/UpdateStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<updateStoredCardParams>\r\n");
            this.AppendCreditCard(sbPostData);
            this.AppendCustomerIdentifier(sbPostData);
            sbPostData.Append("</updateStoredCardParams>\r\n");
            break;

          case 2:
            sbEnvelope.Set("DeleteStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/DeleteStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<deleteStoredCardParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            // The card to delete is named by field 60, sent as Token. If field 60 is empty,
            // AppendElement drops the element.
            this.AppendElement(sbPostData, "Token", GetFieldValue(60), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
            sbPostData.Append("</deleteStoredCardParams>\r\n");
            break;
          default:
            sbEnvelope.Set("GetStoredCreditCard");
            sbSoapAction.Set("http://3DSI.org/WebServices/CreditCardManagement/ICreditCardManagement/GetStoredCreditCard");
            this.AppendClientCredentials(sbPostData, sbEnvelope.GetText());
            sbPostData.Append("<getStoredCreditCardParams>\r\n");
            this.AppendCustomerIdentifier(sbPostData);
            // RetrieveCardNumber comes only from the extra fields and is left out when none was
            // supplied.
            this.AppendElement(sbPostData, "RetrieveCardNumber", FindExtraFieldValue("RetrieveCardNumber"), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
            this.AppendElement(sbPostData, "Token", GetFieldValue(60), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
            sbPostData.Append("</getStoredCreditCardParams>\r\n");
            break;
        }
      }

      // Only kind 3 clears the customer's fields, and it does so before the request is sent. Kinds
      // 4 and above also reach the get branches but keep their fields and get no reply mapping
      // below.
      if (GetTransactionKind() == 3)
        this.customer.ClearFields();
      // Despite its name, this buffer holds the HTTP header text, not XML.
      TextBuffer xmlEnvelopeEnd = new TextBuffer();
      // Closes the operation element opened by AppendClientCredentials, for example
      // "</GetCustomer>", then closes Body and Envelope.
      sbPostData.Append("</");
      sbPostData.Append(sbEnvelope.GetText());
      sbPostData.Append(">\r\n");
      sbPostData.Append("</soap:Body>\r\n");
      sbPostData.Append("</soap:Envelope>\r\n");

      // Produces SoapAction: "<action>". The configured other headers are added after a CRLF only
      // when they are not empty, so no blank trailing header line is written.
      xmlEnvelopeEnd.Set("SoapAction: \"");
      xmlEnvelopeEnd.Append(sbSoapAction.GetText());
      xmlEnvelopeEnd.Append("\"");
      if (this.LengthOf(GetConfiguredOtherHeaders()) > 0)
      {
        xmlEnvelopeEnd.Append("\r\n");
        xmlEnvelopeEnd.Append(GetConfiguredOtherHeaders());
      }
      this.SetExtraHeaders(xmlEnvelopeEnd.GetText());

      // The content type and body must be set before RunGatewayCall, which sends them.
      this.SetRequestContentType("text/xml; charset=utf-8");
      this.SetRequestBody(sbPostData.GetText());
      try
      {
        RunGatewayCall();
      }
      catch (CodedException e)
      {
        // On failure the raw reply is still stored and then parsed into a tree. When the node
        // checked here exists, a new exception keeps the original error code but takes its message
        // from that node. Otherwise the original exception is thrown again.
        this.SetSlashDelimitedField(this.response.GetData());
        MarkupParser localDom = new MarkupParser(null, new object());
        localDom.SetBuildTree(true);
        localDom.WriteString(this.response.GetData());
        if (localDom.HasNode(""))
        {
          localDom.ValidatePath("");
          throw new CodedException(e.ErrorCode(), localDom.GetCurrentValue());
        }
        else
          throw e;
      }
      // Both branches store the reply and call UpdateOverrideFlag. They differ only in the result
      // element, Customer or CreditCard, under which fields are read.
      if (this.GetPaymentWorkSuiteTransactionType() == 1)
      {
        this.SetSlashDelimitedField(this.response.GetData());
        UpdateOverrideFlag();

        if (GetTransactionKind() == 3)
        {
          // Only kind 3 maps the reply. The path goes to Body's first child, then that child's
          // first child, then Customer. 20 is passed as the offset argument to
          // ParseXmlFieldsWithOffset.
          this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, this.response.GetData(), "/Envelope/Body/[1]/[1]/Customer/", 20);

          // Reuses the same prefix so that the ShippingAddress children are read from the same
          // result element.
          this.FillShippingAddress("/Envelope/Body/[1]/[1]/Customer/");
        }
      }
      else
      {
        this.SetSlashDelimitedField(this.response.GetData());
        UpdateOverrideFlag();

        if (GetTransactionKind() == 3)
        {
          this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, this.response.GetData(), "/Envelope/Body/[1]/[1]/CreditCard/", 20);

          this.FillShippingAddress("/Envelope/Body/[1]/[1]/CreditCard/");
        }
      }
      return iRetVal;
    }

    /// <summary>
    /// An empty value writes nothing and returns 0, which is how every optional element is left
    /// out. An empty namespace hands off to Encoder.WriteElement and returns its result. The value
    /// is appended as given, so callers can pass already-built child XML (BillingAddress,
    /// CustomerIdentifier) as the value. Returns 0 on its own path.
    /// </summary>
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

    /// <summary>
    /// Opens the operation element named by appendTo, with the service's default namespace, and
    /// leaves it open for ExecuteSoapCall to close. It then writes clientCredentials with the
    /// configured client code and fields 1 and 0 under their field names. Empty values are skipped.
    /// </summary>
    private int AppendClientCredentials(TextBuffer xmlData, string appendTo)
    {
      int iRetVal = 0;
      xmlData.Append("<");
      xmlData.Append(appendTo);
      xmlData.Append(" xmlns=\"http://3DSI.org/WebServices/CreditCardManagement\">\r\n");

      xmlData.Append("<clientCredentials>");
      this.AppendElement(xmlData, "ClientCode", GetPaymentWorkSuiteClientCode(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      this.AppendElement(xmlData, this.GetFieldName(1), GetFieldValue(1), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      this.AppendElement(xmlData, this.GetFieldName(0), GetFieldValue(0), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      xmlData.Append("</clientCredentials>");
      return iRetVal;
    }

    /// <summary>
    /// Writes one Customer element, with children in the fixed order written here. The billing and
    /// shipping addresses are built in separate buffers first so they can be wrapped as single
    /// elements. Returns 0.
    /// </summary>
    private int AppendCustomer(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbAddress = new TextBuffer();
      TextBuffer sbShippingAddress = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();
      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");

      xmlData.Append("<Customer xmlns=\"http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement\">");
      sbAddress.Clear();
      // Billing address children are written from fields 27, 28, 29, 32, 31 and 30 in that order.
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(27), GetFieldValue(27));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(28), GetFieldValue(28));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(29), GetFieldValue(29));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(32), GetFieldValue(32));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(31), GetFieldValue(31));
      base.Encoder.WriteElement(sbAddress, this.GetFieldName(30), GetFieldValue(30));
      // If none of the address writes added text, the buffer is empty and AppendElement leaves out
      // the whole BillingAddress element.
      this.AppendElement(xmlData, "BillingAddress", sbAddress.GetText(), sbNamespace.GetText());
      this.AppendElement(xmlData, "Code", GetFieldValue(24), sbNamespace.GetText());
      this.AppendElement(xmlData, "DisplayTransactionInfo", FindExtraFieldValue("DisplayTransactionInfo"), sbNamespace.GetText());
      this.AppendElement(xmlData, this.GetFieldName(35), GetFieldValue(35), sbNamespace.GetText());
      this.AppendElement(xmlData, "IsDefault", FindExtraFieldValue("IsDefault"), sbNamespace.GetText());
      this.AppendElement(xmlData, "IsShared", FindExtraFieldValue("IsShared"), sbNamespace.GetText());
      this.AppendElement(xmlData, "Name", GetFieldValue(7), sbNamespace.GetText());
      this.AppendElement(xmlData, this.GetFieldName(34), GetFieldValue(34), sbNamespace.GetText());

      sbShippingAddress.Clear();
      // Shipping address uses the same pattern with fields 38, 39, 40, 43, 42 and 41.
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(38), GetFieldValue(38));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(39), GetFieldValue(39));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(40), GetFieldValue(40));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(43), GetFieldValue(43));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(42), GetFieldValue(42));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(41), GetFieldValue(41));
      this.AppendElement(xmlData, "ShippingAddress", sbShippingAddress.GetText(), sbNamespace.GetText());
      this.AppendElement(xmlData, "TransactionInfo", FindExtraFieldValue("TransactionInfo"), sbNamespace.GetText());
      this.AppendElement(xmlData, "Url", FindExtraFieldValue("Url"), sbNamespace.GetText());
      xmlData.Append("</Customer>");
      return iRetVal;
    }

    /// <summary>
    /// Writes one CreditCard element. It has billing address, fields 4 and 8, a Cardholder block,
    /// fields 2 and 3, the name on the card, shipping address, two extra-field flags, field 58 and
    /// the Token from field 60. Every value is optional.
    /// </summary>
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
      this.AppendElement(xmlData, "BillingAddress", sbAddress.GetText(), sbNamespace.GetText());
      this.AppendElement(xmlData, this.GetFieldName(4), GetFieldValue(4), sbNamespace.GetText());
      this.AppendElement(xmlData, this.GetFieldName(8), GetFieldValue(8), sbNamespace.GetText());
      // sbAddress is reused for Cardholder. Its billing text has already been copied into xmlData,
      // so clearing it loses nothing.
      sbAddress.Clear();
      // The Email wrapper is written only when field 33 has a value, so an empty Email element is
      // never produced.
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
      this.AppendElement(xmlData, "Cardholder", sbAddress.GetText(), sbNamespace.GetText());
      this.AppendElement(xmlData, this.GetFieldName(2), GetFieldValue(2), sbNamespace.GetText());
      // Field 3 goes through FormatExpirationDate instead of its raw value.
      this.AppendElement(xmlData, this.GetFieldName(3), FormatExpirationDate(3), sbNamespace.GetText());
      this.AppendElement(xmlData, "NameOnCard", GetFieldValue(7), sbNamespace.GetText());

      sbShippingAddress.Clear();
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(38), GetFieldValue(38));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(39), GetFieldValue(39));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(40), GetFieldValue(40));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(43), GetFieldValue(43));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(42), GetFieldValue(42));
      base.Encoder.WriteElement(sbShippingAddress, this.GetFieldName(41), GetFieldValue(41));
      this.AppendElement(xmlData, "ShippingAddress", sbShippingAddress.GetText(), sbNamespace.GetText());
      this.AppendElement(xmlData, "DisplayNotesDuringTransaction", FindExtraFieldValue("DisplayNotesDuringTransaction"), sbNamespace.GetText());
      this.AppendElement(xmlData, "FriendlyName", FindExtraFieldValue("FriendlyName"), sbNamespace.GetText());
      this.AppendElement(xmlData, this.GetFieldName(58), GetFieldValue(58), sbNamespace.GetText());
      this.AppendElement(xmlData, "Token", GetFieldValue(60), sbNamespace.GetText());
      xmlData.Append("</CreditCard>");
      return iRetVal;
    }

    /// <summary>
    /// Writes LocationIdentifier from the configured location and merchant codes. When both are
    /// empty the inner buffer stays empty and the element is left out entirely.
    /// </summary>
    private int AppendLocation(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbLocationIdentifier = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();
      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      sbLocationIdentifier.Clear();
      this.AppendElement(sbLocationIdentifier, "LocationCode", this.GetPaymentWorkSuiteLocationCode(), sbNamespace.GetText());
      this.AppendElement(sbLocationIdentifier, "MerchantCode", this.GetPaymentWorkSuiteMerchantCode(), sbNamespace.GetText());
      this.AppendElement(xmlData, "LocationIdentifier", sbLocationIdentifier.GetText(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");

      return iRetVal;
    }

    /// <summary>
    /// Same as AppendLocation, with the customer code from field 24 added first. Used by get and
    /// delete, and by every stored-card operation, to name the customer.
    /// </summary>
    private int AppendCustomerIdentifier(TextBuffer xmlData)
    {
      int iRetVal = 0;
      TextBuffer sbCustomerIdentifier = new TextBuffer();
      TextBuffer sbNamespace = new TextBuffer();

      sbNamespace.Set("http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Definitions");
      sbCustomerIdentifier.Clear();
      this.AppendElement(sbCustomerIdentifier, "CustomerCode", GetFieldValue(24), sbNamespace.GetText());
      this.AppendElement(sbCustomerIdentifier, "LocationCode", this.GetPaymentWorkSuiteLocationCode(), sbNamespace.GetText());
      this.AppendElement(sbCustomerIdentifier, "MerchantCode", this.GetPaymentWorkSuiteMerchantCode(), sbNamespace.GetText());
      this.AppendElement(xmlData, "CustomerIdentifier", sbCustomerIdentifier.GetText(), "http://schemas.datacontract.org/2004/07/ThreeDelta.Web.Services.ECLinx.Parameters.CreditCardManagement");
      return iRetVal;
    }

    /// <summary>
    /// Resets shippingInfo and then fills it one child at a time. Each path is rebuilt from the
    /// prefix, for example the Customer prefix plus "ShippingAddress/City". sbTemp is Set again
    /// before each Append, so the paths never run together.
    /// </summary>
    private int FillShippingAddress(string xpath)
    {
      int iRetVal = 0;
      TextBuffer sbTemp = new TextBuffer();

      this.shippingInfo.Reset();

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/AddressLine1");
      this.shippingInfo.SetAddress(this.TryGetProperty(sbTemp.GetText()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/AddressLine2");
      this.shippingInfo.SetAddress2(this.TryGetProperty(sbTemp.GetText()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/City");
      this.shippingInfo.SetCity(this.TryGetProperty(sbTemp.GetText()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/PostalCode");
      this.shippingInfo.SetZip(this.TryGetProperty(sbTemp.GetText()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/CountryCode");
      this.shippingInfo.SetState(this.TryGetProperty(sbTemp.GetText()));

      sbTemp.Set(xpath);
      sbTemp.Append("ShippingAddress/StateProvinceCode");
      this.shippingInfo.SetCountry(this.TryGetProperty(sbTemp.GetText()));

      return iRetVal;
    }

    /// <summary>
    /// Builds the "KEY~VALUE|" list in this order: fields 0 and 1, TERMS~Y, field 62, the operation
    /// fields, every extra field, then INTEGRATORID. An unknown transaction type or kind throws 593
    /// before any request is sent. Returns 0.
    /// </summary>
    private int BuildPayloadParameters()
    {
      int iRetVal = 0;
      TextBuffer sbData = new TextBuffer();

      AppendParameter(sbData, GetFieldName(0), GetFieldValue(0));
      AppendParameter(sbData, GetFieldName(1), GetFieldValue(1));

      AppendParameter(sbData, "TERMS", "Y");
      AppendParameter(sbData, GetFieldName(62), GetFieldValue(62));

      if (GetPayTraceTransactionType() == 0)
      {
        if (GetTransactionKind() == 0 || GetTransactionKind() == 1)
        {
          if (GetTransactionKind() == 0)
          {
            // Create sends field 24 as CUSTID. Update sends the current id from field 60 as CUSTID
            // and field 24 as NEWCUSTID.
            AppendParameter(sbData, GetFieldName(54), "CreateCustomer");

            AppendParameter(sbData, "CUSTID", GetFieldValue(24));
          }
          else
          {
            AppendParameter(sbData, GetFieldName(54), "UpdateCustomer");

            AppendParameter(sbData, "CUSTID", GetFieldValue(60));

            AppendParameter(sbData, "NEWCUSTID", GetFieldValue(24));
          }

          // When HasCardOrBillingData is true, fields 14, 13 and 18 are sent. Otherwise fields 4,
          // 2, 3, 5, 7, 9 and 10 are sent.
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

          // Billing fields 27 to 33 and 36, then shipping fields 38 to 43, are sent in both cases.
          // Empty ones are dropped by AppendParameter.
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
        else if (GetTransactionKind() == 2)
        {
          AppendParameter(sbData, GetFieldName(54), "DeleteCustomer");

          AppendParameter(sbData, "CUSTID", GetFieldValue(60));
        }
        else
          throw new CodedException(593, "Invalid Transaction Type for Customer PayTraceTransactionType.");
      }
      else if (GetPayTraceTransactionType() == 1)
      {
        if (GetTransactionKind() == 0 || GetTransactionKind() == 1)
        {
          if (GetTransactionKind() == 0)
          {

            // Recurring create sends TRANXTYPE Sale and START from field 50. Update sends RECURID
            // from field 60 and NEXT from field 50. Both then send CUSTID from field 56, not 24.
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
        else if (GetTransactionKind() == 2)
        {
          AppendParameter(sbData, GetFieldName(54), "DeleteRecur");
          // Delete sends CUSTID from field 56 when GetSubscriptionId is empty, and RECURID from
          // field 60 otherwise.
          if (this.LengthOf(this.GetSubscriptionId()) == 0)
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
      // Extra fields are appended in index order after the built-in ones. A name that matches a
      // built-in key is written a second time, not replaced.
      for (index = 0; index < GetExtraFieldCount(); index++)
      {
        this.AppendParameter(sbData, GetExtraFieldName(index), GetExtraFieldValue(index));
      }

      AppendParameter(sbData, "INTEGRATORID", this.GetPayTraceIntegratorID());

      // The whole list goes as one form field. For example, with only TERMS and INTEGRATORID set
      // it reads "TERMS~Y|INTEGRATORID~<id>|".
      AddFormField("PARMLIST", sbData.GetText());

      // The reply is parsed only after RunFallbackCall returns. UpdateOverrideFlag runs last so it
      // sees the parsed fields.
      RunFallbackCall();
      ParseResponse(this.response.GetData());
      UpdateOverrideFlag();
      return iRetVal;
    }

    /// <summary>
    /// Skips empty values and otherwise appends key, '~', value, '|'. For example ("CUSTID", "42")
    /// adds "CUSTID~42|". Returns 0.
    /// </summary>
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

      // A reply that is empty, or that has no '|' or no '~', gets field 9 set to "-1" and field 10
      // set to a fixed message. Parsing stops there.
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
        sbTemp2.Set(sbTemp.GetText());
        sbTemp2.Slice(start, nDivider);
        names.AddString(sbTemp2.GetText());
        sbTemp2.Set(sbTemp.GetText());
        sbTemp2.Slice(nDivider + 1, index);
        values.AddString(sbTemp2.GetText());
      }

      nDivider = -1;
      int i;
      for (i = 0; i < names.GetCount(); i++)
      {
        // An ERROR value is split at its first '.'. For "1001. Bad card", fields 9 and 0 get
        // "1001" and field 10 gets the trimmed "Bad card". With no '.', or a '.' at position 0,
        // the whole value goes to fields 9 and 0 and field 10 is left alone.
        if (CompareIgnoreCase("ERROR", names.GetItemText(i)) == 0)
        {
          sbTemp2.Set(values.GetItemText(i));
          nDivider = sbTemp2.IndexOf('.');
          if (nDivider > 0)
          {
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Slice(0, nDivider);
            this.OnFieldParsed(9, sbTemp2.GetText());
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.Slice(0, nDivider);
            this.OnFieldParsed(0, sbTemp2.GetText());
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.RemoveStart(nDivider + 1);
            sbTemp2.Trim();
            this.OnFieldParsed(10, sbTemp2.GetText());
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
            sbTemp2.Slice(0, nDivider);
            this.OnFieldParsed(8, sbTemp2.GetText());
            sbTemp2.Set(values.GetItemText(i));
            sbTemp2.RemoveStart(nDivider + 1);
            sbTemp2.Trim();
            this.OnFieldParsed(1, sbTemp2.GetText());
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

    /// <summary>
    /// Builds the URL path and form fields according to GetPhoeniXGateRequestType, sends them with
    /// RunFallbackCall, and reads keys or the card token from the XML reply. Missing credentials or
    /// settings throw 511, and invalid combinations throw 511 or 593, all before sending. Returns
    /// 0.
    /// </summary>
    private int BuildPhoeniXGateRequest()
    {
      int iRetVal = 0;

      TextBuffer sbURL = new TextBuffer();
      TextBuffer sbExtData = new TextBuffer();
      TextBuffer sbResponse = new TextBuffer();
      sbURL.Set(GetGatewayUrl());
      // Makes sure the base ends in '/' and then adds "vt/" unless the gateway number is 98 or the
      // request type is 5. For example "base" becomes "base/vt/".
      if (!sbURL.EndsWith("/"))
        sbURL.Append("/");
      if (GetGatewayNumber() != 98 && GetPhoeniXGateRequestType() != 5)
        sbURL.Append("vt/");

      // Both credential checks run before any form field is added by this method.
      if (this.LengthOf(GetFieldValue(0)) == 0)
      {
        throw new CodedException(511, "This Gateway requires the MerchantLogin property to be specified.");
      }

      if (this.LengthOf(GetFieldValue(1)) == 0)
      {
        throw new CodedException(511, "This Gateway requires the MerchantPassword property to be specified.");
      }


      AddFormField(this.GetFieldName(0), GetFieldValue(0));
      AddFormField(this.GetFieldName(1), GetFieldValue(1));


      // Update and delete send field 60 as CustomerKey. Every other kind sends the configured
      // customer key.
      if (GetTransactionKind() == 2 || GetTransactionKind() == 1)
      {
        AddFormField("CustomerKey", GetFieldValue(60));
      }
      else
      {
        AddFormField("CustomerKey", GetPhoeniXGateCustomerKey());
      }


      // Every request type except 5 requires merchantCode and sends it as Vendor. The switch has
      // no default, so a type outside 0 to 4 adds no path or type-specific fields.
      if (GetPhoeniXGateRequestType() != 5)
      {
        if (this.merchantCode.GetLength() == 0)
        {
          throw new CodedException(511, "This Gateway requires the MerchantCode configuration setting to be specified.");
        }

        AddFormField("Vendor", GetMerchantCode());

        switch (GetPhoeniXGateRequestType())
        {
          // Types 0 and 3 share the customer fields. Type 0 then targets ManageCustomer, and type
          // 3 targets ManageContract and adds the contract fields.
          case 0:
          case 3:
            AddFormField(GetFieldName(54), GetFieldValue(54));
            AddFormField(GetFieldName(24), GetFieldValue(24));
            AddFormField(GetFieldName(23), GetFieldValue(23));
            AddFormField(GetFieldName(25), GetFieldValue(25));
            AddFormField(GetFieldName(26), GetFieldValue(26));
            AddFormField("Title", FindExtraFieldValue("Title"));
            AddFormField("Department", FindExtraFieldValue("Department"));
            AddFormField(GetFieldName(27), GetFieldValue(27));
            AddFormField(GetFieldName(28), GetFieldValue(28));
            AddFormField("Street3", FindExtraFieldValue("Street3"));
            AddFormField(GetFieldName(29), GetFieldValue(29));
            AddFormField(GetFieldName(30), GetFieldValue(30));
            AddFormField("Province", FindExtraFieldValue("Province"));
            AddFormField(GetFieldName(32), GetFieldValue(32));
            // Field 34 is sent both as DayPhone and under its own name, and field 31 is sent as
            // Zip.
            AddFormField("DayPhone", GetFieldValue(34));
            AddFormField("NightPhone", FindExtraFieldValue("NightPhone"));
            AddFormField(GetFieldName(33), GetFieldValue(33));
            AddFormField(GetFieldName(34), GetFieldValue(34));
            AddFormField(GetFieldName(35), GetFieldValue(35));
            AddFormField("Zip", GetFieldValue(31));
            // Status values 0 to 3 map to ACTIVE, INACTIVE, PENDING and CLOSED. Any other value
            // sends no Status field.
            switch (GetPhoeniXGateCustomerStatus())
            {
              case 0:
                AddFormField("Status", "ACTIVE");
                break;
              case 1:
                AddFormField("Status", "INACTIVE");
                break;
              case 2:
                AddFormField("Status", "PENDING");
                break;
              case 3:
                AddFormField("Status", "CLOSED");
                break;
            }
            if (GetPhoeniXGateRequestType() == 0)
            {
              sbURL.Append("ws/recurring.asmx/ManageCustomer?");
            }
            else
            {
              sbURL.Append("ws/recurring.asmx/ManageContract?");
              AddFormField("ContractKey", GetPhoeniXGateContractKey());
              // Payment type 0 sends CC with the card info key. Every other value sends CK with
              // the check info key.
              if (GetPhoeniXGatePaymentType() == 0)
              {
                AddFormField("PaymentType", "CC");
                AddFormField("PaymentInfoKey", GetPhoeniXGateCardInfoKey());
              }
              else
              {
                AddFormField("PaymentType", "CK");
                AddFormField("PaymentInfoKey", GetPhoeniXGateCheckInfoKey());
              }
              AddFormField("ContractID", GetPhoeniXGateContractId());
              AddFormField(GetFieldName(57), GetFieldValue(57));
              AddFormField(GetFieldName(46), GetFieldValue(46));
              AddFormField("TaxAmt", FindExtraFieldValue("TaxAmt"));
              AddFormField("TotalAmt", FindExtraFieldValue("TotalAmt"));
              AddFormField(GetFieldName(50), GetFieldValue(50));
              AddFormField(GetFieldName(51), GetFieldValue(51));
              AddFormField("NextBillDt", ConvertDateForRequest(GetPhoeniXGateNextBillingDate()));
              // Frequency is compared case-insensitively and mapped to a period and a count. For
              // example BiWeekly becomes DAY with 14, and Quarterly becomes YEAR with 4. An empty
              // frequency is accepted only for delete (kind 2) and sends both fields empty.
              // Anything else throws 593 after the earlier fields were already added.
              if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "Weekly") == 0)
              {
                AddFormField("BillingPeriod", "WEEK");
                AddFormField(GetFieldName(48), "1");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "BiWeekly") == 0)
              {
                AddFormField("BillingPeriod", "DAY");
                AddFormField(GetFieldName(48), "14");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "FourWeeks") == 0)
              {
                AddFormField("BillingPeriod", "DAY");
                AddFormField(GetFieldName(48), "28");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "Monthly") == 0)
              {
                AddFormField("BillingPeriod", "MONTH");
                AddFormField(GetFieldName(48), "1");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "Quarterly") == 0)
              {
                AddFormField("BillingPeriod", "YEAR");
                AddFormField(GetFieldName(48), "4");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "SemiAnnually") == 0)
              {
                AddFormField("BillingPeriod", "YEAR");
                AddFormField(GetFieldName(48), "2");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "Annually") == 0)
              {
                AddFormField("BillingPeriod", "YEAR");
                AddFormField(GetFieldName(48), "1");
              }
              else if (CompareIgnoreCase(this.paymentSchedule.GetFrequency(), "") == 0 && GetTransactionKind() == 2)
              {
                AddFormField("BillingPeriod", "");
                AddFormField(GetFieldName(48), "");
              }
              else
                throw new CodedException(593, "Invalid PaymentSchedule Frequency value specified.");

              AddFormField("MaxFailures", FindExtraFieldValue("MaxFailures"));
              AddFormField("FailureInterval", FindExtraFieldValue("FailureInterval"));
              AddFormField("EmailCustomer", FindExtraFieldValue("EmailCustomer"));
              AddFormField("EmailMerchant", FindExtraFieldValue("EmailMerchant"));
              AddFormField("EmailCustomerFailure", FindExtraFieldValue("EmailCustomerFailure"));
              AddFormField("EmailMerchantFailure", FindExtraFieldValue("EmailMerchantFailure"));
            }
            break;
          case 1:
            sbURL.Append("ws/recurring.asmx/ManageCreditCardInfo?");
            AddFormField(GetFieldName(54), GetFieldValue(54));
            AddFormField("CardInfoKey", GetPhoeniXGateCardInfoKey());
            AddFormField(GetFieldName(4), GetFieldValue(4));
            // Expiration comes from FormatExpirationDate(2), not the raw field, in the same way as
            // the StoreCard request.
            AddFormField(GetFieldName(2), FormatExpirationDate(2));
            AddFormField(GetFieldName(7), GetFieldValue(7));
            AddFormField("CcStreet", GetFieldValue(27));
            AddFormField("CCZip", GetFieldValue(31));
            break;
          case 2:
            sbURL.Append("ws/recurring.asmx/ManageCheckInfo?");
            AddFormField(GetFieldName(54), GetFieldValue(54));
            AddFormField(GetFieldName(27), GetFieldValue(27));
            AddFormField(GetFieldName(28), GetFieldValue(28));
            AddFormField("Street3", FindExtraFieldValue("Street3"));
            AddFormField(GetFieldName(29), GetFieldValue(29));
            AddFormField(GetFieldName(30), GetFieldValue(30));
            AddFormField("Province", FindExtraFieldValue("Province"));
            AddFormField(GetFieldName(31), GetFieldValue(31));
            AddFormField(GetFieldName(32), GetFieldValue(32));
            AddFormField("DayPhone", GetFieldValue(34));
            AddFormField(GetFieldName(33), GetFieldValue(33));
            AddFormField("CheckInfoKey", GetPhoeniXGateCheckInfoKey());
            AddFormField(GetFieldName(15), GetFieldValue(15));
            AddFormField(GetFieldName(16), GetFieldValue(16));
            AddFormField("CheckNum", GetCheckNumber());
            AddFormField("MICR", FindExtraFieldValue("MICR"));
            AddFormField(GetFieldName(14), GetFieldValue(14));
            AddFormField(GetFieldName(13), GetFieldValue(13));
            AddFormField("RawMICR", FindExtraFieldValue("RawMICR"));
            AddFormField(GetFieldName(22), GetFieldValue(22));
            AddFormField(GetFieldName(21), GetFieldValue(21));
            AddFormField("BranchCity", FindExtraFieldValue("BranchCity"));
            AddFormField(GetFieldName(19), GetFieldValue(19));
            AddFormField(GetFieldName(20), GetFieldValue(20));
            AddFormField(GetFieldName(18), GetFieldValue(18));
            break;
          case 4:
            // Type 4 only accepts kinds other than create (0) and delete (2).
            if (GetTransactionKind() == 0 || GetTransactionKind() == 2)
              throw new CodedException(511, "This method is not available for this service.");
            sbURL.Append("ws/recurring.asmx/ManageContractAddDaysToNextBillDt?");
            AddFormField("ContractKey", GetPhoeniXGateContractKey());
            AddFormField("NumOfDays", GetPhoeniXGateNumberOfDays());
            break;
        }
      }
      else
      {
        // The StoreCard path rejects update and delete. Gateway 98 also discards the accumulated
        // URL and restarts from a fixed host before the path is appended.
        if (GetTransactionKind() == 1 || GetTransactionKind() == 2)
          throw new CodedException(511, "This method is not available for this service.");

        if (GetGatewayNumber() == 98)
        {
          sbURL.Clear();
          sbURL.Set("https://api.repayonline.com/");
        }

        sbURL.Append("ws/cardsafe.asmx/StoreCard?");
        AddFormField("Street", GetFieldValue(27));
        AddFormField("Zip", GetFieldValue(31));
        AddFormField("CardNum", GetFieldValue(4));
        AddFormField("ExpDate", FormatExpirationDate(2));
        AddFormField("NameOnCard", GetFieldValue(7));

        // Token mode 0 sends DEFAULT and every other value sends CARDFORMAT.
        if (this.GetPhoeniXGateTokenMode() == 0)
        {
          AddFormField("TokenMode", "DEFAULT");
        }
        else
        {
          AddFormField("TokenMode", "CARDFORMAT");
        }
      }

      AddFormField("ExtData", sbExtData.GetText());
      // The URL is set on the base only after every path choice, since RunFallbackCall sends to
      // it.
      base.SetGatewayUrl(sbURL.GetText());

      RunFallbackCall();

      sbResponse.Set(this.response.GetData());
      // The raw reply is passed through BufferUtil.Convert with mode 9. That converted text is
      // what gets stored and parsed.
      sbResponse.Set(PaymentGateway.BufferUtil.Convert(9, sbResponse.GetText()));
      this.SetSlashDelimitedField(sbResponse.GetText());

      MarkupParser legacyDom = new MarkupParser(null, new object());
      legacyDom.SetBuildTree(true);
      legacyDom.WriteString(sbResponse.GetText());

      try
      {
        // For StoreCard the token, message and result code are copied only when their nodes exist.
        // The response is approved only when the code equals "0", and otherwise the RespMSG text
        // becomes the error text.
        if (GetPhoeniXGateRequestType() == 5)
        {
          if (legacyDom.HasNode("/Response/ExtData/CardSafeToken"))
          {
            SetPhoeniXGateToken(GetProperty("/Response/ExtData/CardSafeToken"));
          }
          if (legacyDom.HasNode("/Response/RespMSG"))
          {
            this.response.SetText(GetProperty("/Response/RespMSG"));
          }
          if (legacyDom.HasNode("/Response/Result"))
          {
            this.response.SetCode(GetProperty("/Response/Result"));
          }

          if (CompareText(this.response.GetCode(), "0") == 0)
            this.response.SetApproved(true);
          else
            this.response.SetErrorText(GetProperty("/Response/RespMSG"));
        }
        else
        {
          // For the other request types each returned key is copied only when its node is present.
          // A missing node leaves the key as it was.
          if (legacyDom.HasNode("/RecurringResult/CustomerKey"))
          {
            this.SetPhoeniXGateCustomerKey(GetProperty("/RecurringResult/CustomerKey"));
          }
          if (legacyDom.HasNode("/RecurringResult/CcInfoKey"))
          {
            SetPhoeniXGateCardInfoKey(GetProperty("/RecurringResult/CcInfoKey"));
          }
          if (legacyDom.HasNode("/RecurringResult/CheckInfoKey"))
          {
            SetPhoeniXGateCheckInfoKey(GetProperty("/RecurringResult/CheckInfoKey"));
          }
          if (legacyDom.HasNode("/RecurringResult/ContractKey"))
          {
            SetPhoeniXGateContractKey(GetProperty("/RecurringResult/ContractKey"));
          }
        }

      }
      catch (Exception) { }
      return iRetVal;
    }
  }
}
