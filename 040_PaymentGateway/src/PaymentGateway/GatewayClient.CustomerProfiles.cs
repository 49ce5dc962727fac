/*
 * Builds gateway request bodies from the client's numbered fields, sends them and reads each reply
 * back into the response and record fields. Each builder follows the same path: it reads
 * GetTransactionKind() and field values through GetFieldName/GetFieldValue, writes XML or form
 * fields, hands the body to SetRequestBody, calls RunGatewayCall or RunFallbackCall, and then
 * passes the reply data to SetSlashDelimitedField or SetPrimaryField. The customer-profile builder
 * resets the shared payment-profile and shipping-address counts and indexes before each call.
 * After a create or read, ParseCustomerProfileResponse, LoadPaymentProfile and LoadShippingAddress
 * turn the reply into those counts, the stored ids and the customer, bankAccount and shippingInfo
 * values. The four Is…Empty helpers decide which BillTo and ShipTo blocks BuildEngineDocRequest
 * writes, and its AppendXmlElement skips any element whose value is empty.
 */
using System;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace PaymentGateway
{
	internal sealed partial class GatewayClient : GatewayFieldMap
	{
        // Methods
        private int BuildArbSubscriptionRequest()
        {
            // Writes a subscription request as one XML text, sends it and stores the reply. The
            // result is always 0; failures reach the caller only as a rethrown CodedException.
            int result = 0;
            TextBuffer request = new TextBuffer();
            TextBuffer section = new TextBuffer();
            
            // The root element takes its name from the value of field 54, and the closing tag
            // further down reads the same field, so the opening and closing names match. An empty
            // field 54 gives a nameless root element.
            request.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n");

            request.Append("<");
            request.Append(GetFieldValue(54));
            request.Append(" xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");

            // Fields 0 and 1 go inside merchantAuthentication for every transaction kind, before
            // anything else is written.
            request.Append("<merchantAuthentication>\n");
            Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
            Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));

            request.Append("\n</merchantAuthentication>\n");

            // Fields 56 and 60 are written for every kind, so a kind other than 0 or 1 sends only
            // these fields and the authentication block.
            Encoder.WriteElement(request, GetFieldName(56), GetFieldValue(56));
            Encoder.WriteElement(request, GetFieldName(60), GetFieldValue(60));

            // Only kinds 0 and 1 get a subscription element. Any other kind skips straight to the
            // closing root tag.
            if (GetTransactionKind() == 0 || GetTransactionKind() == 1)
            {
                request.Append("<subscription>\n");
                Encoder.WriteElement(request, GetFieldName(57), GetFieldValue(57));

                // The nested parent element and its children is required
                request.Append("\n<paymentSchedule>\n");

                // Kind 1 leaves out the interval element, so fields 48 and 47 are sent only for
                // kind 0. The remaining schedule fields below are written for both kinds.
                if (GetTransactionKind() != 1)
                {
                    request.Append("<interval>\n");
                    Encoder.WriteElement(request, GetFieldName(48), GetFieldValue(48));
                    Encoder.WriteElement(request, GetFieldName(47), GetFieldValue(47));
                    request.Append("\n</interval>\n");
                }
                // Fields 50, 49 and 53 are written in this order inside paymentSchedule whether or
                // not the interval element was written.
                Encoder.WriteElement(request, GetFieldName(50), GetFieldValue(50));
                Encoder.WriteElement(request, GetFieldName(49), GetFieldValue(49));
                Encoder.WriteElement(request, GetFieldName(53), GetFieldValue(53));

                request.Append("\n</paymentSchedule>\n");

                Encoder.WriteElement(request, GetFieldName(46), GetFieldValue(46));

                Encoder.WriteElement(request, GetFieldName(52), GetFieldValue(52));

                // The nested parent element and its children is required
                request.Append("\n<payment>\n");

                // A non-empty bank account number selects the bankAccount block. Otherwise the
                // creditCard block is written, so a bank account without a number is sent as card
                // data.
                if (this.LengthOf(bankAccount.GetAccountNumber()) > 0)
                {
                    request.Append("<bankAccount>\n");
                    // A type 0 account of class 1 is sent with the fixed value
                    // "businessChecking"; otherwise the stored type value is used.
                    if (bankAccount.GetAccountType() == 0 && bankAccount.GetAccountClass() == 1)
                        this.Encoder.WriteElement(request, GetFieldName(16), "businessChecking");
                    else
                        this.Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
                        
                    this.Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
                    this.Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
                    this.Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
                    this.Encoder.WriteElement(request, GetFieldName(63), GetFieldValue(63));
                    this.Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
                    request.Append("\n</bankAccount>\n");
                }
                else
                {
                    request.Append("<creditCard>\n");
                    // The expiry value comes from FormatExpirationDate(2) rather than the raw
                    // field value, while the other two card fields are sent as stored.
                    this.Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
                    this.Encoder.WriteElement(request, GetFieldName(2), this.FormatExpirationDate(2));
                    this.Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
                    request.Append("\n</creditCard>\n");
                }

                request.Append("</payment>\n");

                // The nested parent element and its children is required
                section.Clear();
                // Each group of children is first written into section, and section's text then
                // becomes the value of a single wrapping element such as order. Clearing section
                // before each group keeps the previous group's children from repeating inside the
                // next wrapper.
                this.Encoder.WriteElement(section, GetFieldName(59), this.GetFieldValue(59));
                this.Encoder.WriteElement(section, GetFieldName(58), this.GetFieldValue(58));
                this.Encoder.WriteElement(request, "order", section.GetText());

                // The nested parent element and its children is required
                section.Clear();
                // The customer wrapper collects fields 24, 33, 34 and 35 in that order.
                this.Encoder.WriteElement(section, GetFieldName(24), this.GetFieldValue(24));
                this.Encoder.WriteElement(section, GetFieldName(33), this.GetFieldValue(33));
                this.Encoder.WriteElement(section, GetFieldName(34), this.GetFieldValue(34));
                this.Encoder.WriteElement(section, GetFieldName(35), this.GetFieldValue(35));
                this.Encoder.WriteElement(request, "customer", section.GetText());

                // The nested parent element and its children is required
                section.Clear();
                // The billTo wrapper takes fields 25 to 32 but skips 28. The shipTo wrapper below
                // takes 36 to 43 but skips 39.
                this.Encoder.WriteElement(section, GetFieldName(25), this.GetFieldValue(25));
                this.Encoder.WriteElement(section, GetFieldName(26), this.GetFieldValue(26));
                this.Encoder.WriteElement(section, GetFieldName(27), this.GetFieldValue(27));
                this.Encoder.WriteElement(section, GetFieldName(29), this.GetFieldValue(29));
                this.Encoder.WriteElement(section, GetFieldName(30), this.GetFieldValue(30));
                this.Encoder.WriteElement(section, GetFieldName(31), this.GetFieldValue(31));
                this.Encoder.WriteElement(section, GetFieldName(32), this.GetFieldValue(32));
                this.Encoder.WriteElement(request, "billTo", section.GetText());

                // The nested parent element and its children is required
                section.Clear();
                Encoder.WriteElement(section, GetFieldName(36), GetFieldValue(36));
                Encoder.WriteElement(section, GetFieldName(37), GetFieldValue(37));
                Encoder.WriteElement(section, GetFieldName(38), GetFieldValue(38));
                Encoder.WriteElement(section, GetFieldName(40), GetFieldValue(40));
                Encoder.WriteElement(section, GetFieldName(41), GetFieldValue(41));
                Encoder.WriteElement(section, GetFieldName(42), GetFieldValue(42));
                Encoder.WriteElement(section, GetFieldName(43), GetFieldValue(43));
                Encoder.WriteElement(request, "shipTo", section.GetText());

                // The subscription element is closed only inside this branch, so the opening and
                // closing subscription tags are always written together.
                request.Append("</subscription>\n");
            }

            request.Append("</");
            request.Append(GetFieldValue(54));
            request.Append(">");

            // The content type and body are set before RunGatewayCall, which sends whatever body
            // is stored at that moment.
            this.SetRequestContentType("text/xml");
            SetRequestBody(request.GetText());

            try
            {
                // The reply is handed to SetSlashDelimitedField after a successful call. The catch
                // block does the same, so reply data is parsed even when the call throws.
                RunGatewayCall();
                SetSlashDelimitedField(response.GetData());
            }
            catch (CodedException ex)
            {
                // The reply data is stored before the CodedException is rethrown, so callers can
                // still read whatever the gateway returned.
                SetSlashDelimitedField(response.GetData());
                throw ex;
            }

            return result;
        }
        
        private int BuildCustomerProfileRequest()
        {
            // Builds, sends and reads one customer-profile request. The transaction kind picks
            // create, update, delete or read, and the request type picks profile, payment profile
            // or shipping address. After a create or read, the reply is turned into stored ids,
            // counts and loaded record fields.
            int result = 0;

            // Constants for identifying method being called
            int profileRequest = 0;
            int paymentProfileRequest = 1;
            int shippingAddressRequest = 2;

            // The counts restart at 0 and the indexes at 1 before every request.
            // ParseCustomerProfileResponse counts up from these zeros, and LoadPaymentProfile and
            // LoadShippingAddress read entry 1 unless the index is changed.
            authNetCIMPaymentProfileCount = 0;
            authNetCIMPaymentProfileIndex = 1;

            this.authNetCIMShippingAddressCount = 0;
            authNetCIMShippingAddressIndex = 1;

            TextBuffer requestName = new TextBuffer();
            // transactionKind picks the verb: 0 create, 1 update, 2 delete, 3 read. AuthNetCIMRequestType
            // picks the object: profile, payment profile or shipping address. Any other
            // combination leaves the name empty, which produces an element with no name.
            if (GetTransactionKind() == 0)
            {
                if (GetAuthNetCIMRequestType() == profileRequest)
                    requestName.Set("createCustomerProfileRequest");
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                    requestName.Set("createCustomerPaymentProfileRequest");
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                    requestName.Set("createCustomerShippingAddressRequest");
            }
            else if (GetTransactionKind() == 1)
            {
                if (GetAuthNetCIMRequestType() == profileRequest)
                    requestName.Set("updateCustomerProfileRequest");
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                    requestName.Set("updateCustomerPaymentProfileRequest");
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                    requestName.Set("updateCustomerShippingAddressRequest");
            }
            else if (GetTransactionKind() == 2)
            {
                if (GetAuthNetCIMRequestType() == profileRequest)
                    requestName.Set("deleteCustomerProfileRequest");
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                    requestName.Set("deleteCustomerPaymentProfileRequest");
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                    requestName.Set("deleteCustomerShippingAddressRequest");
            }
            else if (GetTransactionKind() == 3)
            {
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                    // For a profile read, an empty subscription id asks for the list of profile
                    // ids. A non-empty id asks for that one profile.
                    if (this.LengthOf(this.GetSubscriptionId()) == 0)
                        requestName.Set("getCustomerProfileIdsRequest");
                    else
                        requestName.Set("getCustomerProfileRequest");
                }
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                    requestName.Set("getCustomerPaymentProfileRequest");
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                    requestName.Set("getCustomerShippingAddressRequest");
            }
            TextBuffer request = new TextBuffer();
            TextBuffer section = new TextBuffer();

            // The root element is named by requestName, and the same text closes the document at
            // the end, so the tags always match.
            request.Append("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n");

            request.Append("<");
            request.Append(requestName.GetText());
            request.Append(" xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");

            // The authentication block is written for every kind and request type, before any
            // kind-specific content.
            request.Append("<merchantAuthentication>\n");
            Encoder.WriteElement(request, GetFieldName(0), GetFieldValue(0));
            Encoder.WriteElement(request, GetFieldName(1), GetFieldValue(1));
            request.Append("\n</merchantAuthentication>\n");

            // Field 56 is written for every kind, before the branch on transaction kind.
            Encoder.WriteElement(request, GetFieldName(56), GetFieldValue(56));

            if (GetTransactionKind() == 0)
            {
                // A profile create opens profile, writes fields 24, 58 and 33, and opens
                // paymentProfiles. Both elements are closed further down, after the billing and
                // payment content and after the shipping list.
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                    request.Append("\n<profile>\n");
                    Encoder.WriteElement(request, GetFieldName(24), GetFieldValue(24));
                    Encoder.WriteElement(request, GetFieldName(58), GetFieldValue(58));
                    Encoder.WriteElement(request, GetFieldName(33), GetFieldValue(33));
                    request.Append("\n<paymentProfiles>\n");
                }
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    // Payment-profile and shipping-address creates both start with field 57, which
                    // comes before their own content.
                    Encoder.WriteElement(request, GetFieldName(57), GetFieldValue(57));
                    request.Append("\n<paymentProfile>\n");
                }
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    Encoder.WriteElement(request, GetFieldName(57), GetFieldValue(57));
                }
                
                // The check passes for request types 0 and 1, the profile and payment-profile
                // creates, which both get customerType, billTo and payment. A shipping-address
                // create skips all three.
                if (GetAuthNetCIMRequestType() < shippingAddressRequest)
                { 
                    // The customerType value comes from the extra fields by name, not from a
                    // numbered field.
                    Encoder.WriteElement(request, "customerType", FindExtraFieldValue("customerType"));
                    section.Clear();
                    // billTo collects fields 25, 26, 23, 27, 29, 30, 31, 32, 34 and 35 in this
                    // order. The same list is repeated for the payment-profile update below.
                    Encoder.WriteElement(section, GetFieldName(25), GetFieldValue(25));
                    Encoder.WriteElement(section, GetFieldName(26), GetFieldValue(26));
                    Encoder.WriteElement(section, GetFieldName(23), GetFieldValue(23));
                    Encoder.WriteElement(section, GetFieldName(27), GetFieldValue(27));
                    Encoder.WriteElement(section, GetFieldName(29), GetFieldValue(29));
                    Encoder.WriteElement(section, GetFieldName(30), GetFieldValue(30));
                    Encoder.WriteElement(section, GetFieldName(31), GetFieldValue(31));
                    Encoder.WriteElement(section, GetFieldName(32), GetFieldValue(32));
                    Encoder.WriteElement(section, GetFieldName(34), GetFieldValue(34));
                    Encoder.WriteElement(section, GetFieldName(35), GetFieldValue(35));
                    Encoder.WriteElement(request, "billTo", section.GetText());

                    request.Append("\n<payment>\n");
                    // When HasCardOrBillingData() returns true the bankAccount block is written.
                    // Otherwise the creditCard block is written, using the same three card fields
                    // as the subscription request.
                    if (HasCardOrBillingData())
                    {
                        request.Append("<bankAccount>\n");
                        // As in the subscription request, a type 0 account of class 1 sends the
                        // fixed businessChecking text in place of field 16.
                        if (bankAccount.GetAccountType() == 0 && bankAccount.GetAccountClass() == 1)
                            this.Encoder.WriteElement(request, GetFieldName(16), "businessChecking");
                        else
                            this.Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
                            
                        this.Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
                        this.Encoder.WriteElement(request, GetFieldName(63), GetFieldValue(63));
                        this.Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
                        request.Append("\n</bankAccount>\n");
                    }
                    else
                    {
                        request.Append("<creditCard>\n");
                        this.Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.WriteElement(request, GetFieldName(2), this.FormatExpirationDate(2));
                        this.Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
                        request.Append("\n</creditCard>\n");
                    }
                    request.Append("</payment>\n");
                }

                // The closing tag matches the container opened above: paymentProfiles for a
                // profile, paymentProfile for a payment profile. A shipping-address create opened
                // neither, so it closes neither.
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                    request.Append("\n</paymentProfiles>\n");
                }
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    request.Append("\n</paymentProfile>\n");
                }

                // Profile and shipping-address creates both write a shipping block. For a shipping
                // address the block is named address; for a profile it is named shipToList, and it
                // is written inside profile after paymentProfiles closes.
                if (GetAuthNetCIMRequestType() == profileRequest || GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    section.Clear();
                    Encoder.WriteElement(section, GetFieldName(36), this.GetFieldValue(36));
                    Encoder.WriteElement(section, GetFieldName(37), this.GetFieldValue(37));
                    // company is added only when authNetShipToCompany is not empty. The shipping-address
                    // update further down never sends it.
                    if (this.authNetShipToCompany.GetLength() > 0)
                        Encoder.WriteElement(section, "company", GetAuthNetShipToCompany());
                    Encoder.WriteElement(section, GetFieldName(38), GetFieldValue(38));
                    Encoder.WriteElement(section, GetFieldName(40), GetFieldValue(40));
                    Encoder.WriteElement(section, GetFieldName(41), GetFieldValue(41));
                    Encoder.WriteElement(section, GetFieldName(42), GetFieldValue(42));
                    Encoder.WriteElement(section, GetFieldName(43), GetFieldValue(43));
                    Encoder.WriteElement(request, GetAuthNetCIMRequestType() == shippingAddressRequest ? "address" : "shipToList", section.GetText());
                }
                
                // profile closes only after the shipping list, so the shipToList element sits
                // inside it.
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                    request.Append("\n</profile>\n");
                }

                // validationMode is written only for profile and payment-profile creates, after
                // all other content.
                if (GetAuthNetCIMRequestType() < shippingAddressRequest)
                { 
                    Encoder.WriteElement(request, "validationMode", FindExtraFieldValue("validationMode"));
                }
            }
            else if (GetTransactionKind() == 1)
            {
                // A profile update puts fields 24, 58 and 33 and field 60 inside a single profile
                // element. It sends no billing, payment or shipping data.
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                    request.Append("\n<profile>\n");

                    Encoder.WriteElement(request, GetFieldName(24), GetFieldValue(24));
                    Encoder.WriteElement(request, GetFieldName(58), GetFieldValue(58));
                    Encoder.WriteElement(request, GetFieldName(33), GetFieldValue(33));

                    Encoder.WriteElement(request, GetFieldName(60), GetFieldValue(60));

                    request.Append("\n</profile>\n");
                }
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    // For a payment-profile update, field 60 comes before the paymentProfile
                    // element. The profile id is written at the end of that element, after
                    // payment.
                    Encoder.WriteElement(request, GetFieldName(60), GetFieldValue(60));

                    request.Append("\n<paymentProfile>\n");
                    Encoder.WriteElement(request, "customerType", FindExtraFieldValue("customerType"));
                    section.Clear();
                    Encoder.WriteElement(section, GetFieldName(25), GetFieldValue(25));
                    Encoder.WriteElement(section, GetFieldName(26), GetFieldValue(26));
                    Encoder.WriteElement(section, GetFieldName(23), GetFieldValue(23));
                    Encoder.WriteElement(section, GetFieldName(27), GetFieldValue(27));
                    Encoder.WriteElement(section, GetFieldName(29), GetFieldValue(29));
                    Encoder.WriteElement(section, GetFieldName(30), GetFieldValue(30));
                    Encoder.WriteElement(section, GetFieldName(31), GetFieldValue(31));
                    Encoder.WriteElement(section, GetFieldName(32), GetFieldValue(32));
                    Encoder.WriteElement(section, GetFieldName(34), GetFieldValue(34));
                    Encoder.WriteElement(section, GetFieldName(35), GetFieldValue(35));
                    Encoder.WriteElement(request, "billTo", section.GetText());

                    request.Append("\n<payment>\n");
                    if (HasCardOrBillingData())
                    {
                        request.Append("<bankAccount>\n");
                        if (bankAccount.GetAccountType() == 0 && bankAccount.GetAccountClass() == 1)
                            this.Encoder.WriteElement(request, GetFieldName(16), "businessChecking");
                        else
                            this.Encoder.WriteElement(request, GetFieldName(16), GetFieldValue(16));
                            
                        this.Encoder.WriteElement(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.WriteElement(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.WriteElement(request, GetFieldName(18), GetFieldValue(18));
                        this.Encoder.WriteElement(request, GetFieldName(63), GetFieldValue(63));
                        this.Encoder.WriteElement(request, GetFieldName(17), GetFieldValue(17));
                        request.Append("\n</bankAccount>\n");
                    }
                    else
                    {
                        request.Append("<creditCard>\n");
                        this.Encoder.WriteElement(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.WriteElement(request, GetFieldName(2), this.FormatExpirationDate(2));
                        this.Encoder.WriteElement(request, GetFieldName(5), GetFieldValue(5));
                        request.Append("\n</creditCard>\n");
                    }
                    request.Append("</payment>\n");

                    // The payment-profile id is taken from the stored id, which a previous create
                    // or load set through SetAuthNetCIMPaymentProfileId.
                    Encoder.WriteElement(request, "customerPaymentProfileId", this.GetAuthNetCIMPaymentProfileId());

                    request.Append("\n</paymentProfile>\n");
                    // validationMode follows the closed paymentProfile element, as in the create
                    // branch.
                    Encoder.WriteElement(request, "validationMode", FindExtraFieldValue("validationMode"));
                }
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    // A shipping-address update sends field 60 and then one address element. The
                    // stored address id is written as the last child of that element.
                    Encoder.WriteElement(request, GetFieldName(60), GetFieldValue(60));

                    section.Clear();
                    Encoder.WriteElement(section, GetFieldName(36), this.GetFieldValue(36));
                    Encoder.WriteElement(section, GetFieldName(37), this.GetFieldValue(37));
                    Encoder.WriteElement(section, GetFieldName(38), GetFieldValue(38));
                    Encoder.WriteElement(section, GetFieldName(40), GetFieldValue(40));
                    Encoder.WriteElement(section, GetFieldName(41), GetFieldValue(41));
                    Encoder.WriteElement(section, GetFieldName(42), GetFieldValue(42));
                    Encoder.WriteElement(section, GetFieldName(43), GetFieldValue(43));
                    Encoder.WriteElement(section, "customerAddressId", GetAuthNetCIMShippingAddressId());
                    // Inside this branch the request type is always the shipping-address one, so
                    // the element is always named address.
                    Encoder.WriteElement(request, GetAuthNetCIMRequestType() == shippingAddressRequest ? "address" : "shipTo", section.GetText());
                }
            }
            else if (GetTransactionKind() == 2)
            {
                // Deletes send field 60 and then, for a payment profile or shipping address, the
                // matching stored id. A profile delete sends only field 60.
                Encoder.WriteElement(request, GetFieldName(60), GetFieldValue(60));

                if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    Encoder.WriteElement(request, "customerPaymentProfileId", this.GetAuthNetCIMPaymentProfileId());
                }
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    Encoder.WriteElement(request, "customerAddressId", this.GetAuthNetCIMShippingAddressId());
                }
            }
            else if (GetTransactionKind() == 3)
            {
                // Reads use the same shape as deletes: field 60, plus the stored payment-profile
                // or address id when one of those is being read.
                Encoder.WriteElement(request, GetFieldName(60), GetFieldValue(60));

                if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    Encoder.WriteElement(request, "customerPaymentProfileId", this.GetAuthNetCIMPaymentProfileId());
                }
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    Encoder.WriteElement(request, "customerAddressId", this.GetAuthNetCIMShippingAddressId());
                }
            }

            // The closing tag reuses requestName, matching the opening tag even when the name is
            // empty.
            request.Append("</");
            request.Append(requestName.GetText());
            request.Append(">");

            this.SetRequestContentType("text/xml");
            SetRequestBody(request.GetText());

            try
            {
                // As in the subscription request, the reply is stored on success and before a
                // CodedException is rethrown. In the failing case the id and load steps below are
                // not reached.
                RunGatewayCall();
                SetSlashDelimitedField(response.GetData());
            }
            catch (CodedException ex)
            {
                SetSlashDelimitedField(response.GetData());
                throw ex;
            }

            // Only creates and reads are parsed further. Update and delete replies are left as
            // SetSlashDelimitedField stored them.
            if (GetTransactionKind() == 0)
            {
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                    // A profile create first sets both counts from the id lists, then stores the
                    // first id of each list ([1]) as the current payment-profile and
                    // shipping-address id.
                    ParseCustomerProfileResponse();
                    SetAuthNetCIMPaymentProfileId(TryGetProperty("/[1]/customerPaymentProfileIdList/[1]"));
                    SetAuthNetCIMShippingAddressId(TryGetProperty("/[1]/customerShippingAddressIdList/[1]"));
                }
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    // A payment-profile or shipping-address create returns a single id, which is
                    // read directly without an index.
                    SetAuthNetCIMPaymentProfileId(TryGetProperty("/[1]/customerPaymentProfileId"));
                }
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    SetAuthNetCIMShippingAddressId(TryGetProperty("/[1]/customerAddressId"));
                }
            }
            else if (GetTransactionKind() == 3)
            {
                // A profile read first counts the paymentProfiles and shipToList entries. It then
                // loads the entry at the current index, which is 1 after the reset above, into the
                // customer, bankAccount and shippingInfo fields.
                if (GetAuthNetCIMRequestType() == profileRequest)
                {
                ParseCustomerProfileResponse();
                    LoadPaymentProfile("/getCustomerProfileResponse/profile/paymentProfiles");
                    LoadShippingAddress("/getCustomerProfileResponse/profile/shipToList");
                }
                else if (GetAuthNetCIMRequestType() == paymentProfileRequest)
                {
                    // For a single payment-profile or address read, the base path names one
                    // element. LoadPaymentProfile and LoadShippingAddress add an index only for
                    // request type 0, so no index is appended here.
                    LoadPaymentProfile("/getCustomerPaymentProfileResponse/paymentProfile");
                }
                else if (GetAuthNetCIMRequestType() == shippingAddressRequest)
                {
                    LoadShippingAddress("/getCustomerShippingAddressResponse/address");
                }
            }
            // The result is always 0; parse and index failures are reported by exception.
            return result;
        }
        
        private int ParseCustomerProfileResponse(){
            
            int result = 0;
            // Parses the last reply into a tree so that paths can be checked against it. The
            // counts and error fields set here are read by the Load methods and by callers.
            MarkupParser parser = new MarkupParser(null, new object());

            try
            {
                // The tree option is set before WriteString feeds in the reply data.
                parser.SetBuildTree(true);
                parser.WriteString(response.GetData());

                bool isError;
                TextBuffer paymentPath;
                TextBuffer shipToPath;
                // A zero result from CompareIgnoreCase means the reply category matched "Error". In that case the
                // response code and text are copied into the price and tax-rate fields, and no
                // counts are read.
                isError = CompareIgnoreCase(response.GetCode(), "Error") == 0;
                if (isError == true)
                {
                    // On an error reply the text and approval code are copied into the error text
                    // and error code, and the count branches below are skipped.
                    response.SetErrorText(response.GetText());
                    response.SetErrorCode(response.GetApprovalCode());
                }
                else if (GetTransactionKind() == 0)
                {
                    // After a create, the id-list lengths become the stored counts: AuthNetCIMPaymentProfileCount
                    // for payment profiles and AuthNetCIMShippingAddressCount for shipping addresses.
                    // LoadPaymentProfile and LoadShippingAddress later check their indexes against
                    // these counts.
                    parser.ValidatePath("/createCustomerProfileResponse/customerPaymentProfileIdList");
                    // GetCurrentLength() is read right after ValidatePath, so it gives the length
                    // at the payment-profile id list path. The shipping list is read the same way
                    // next.
                    this.SetAuthNetCIMPaymentProfileCount(parser.GetCurrentLength());

                    parser.ValidatePath("/createCustomerProfileResponse/customerShippingAddressIdList");
                    this.SetAuthNetCIMShippingAddressCount(parser.GetCurrentLength());
                }
                else if (GetTransactionKind() == 3)
                {
                    // The probe path starts at index count + 1, which is [1] because the count was
                    // reset to 0 before the request.
                    paymentPath = new TextBuffer();
                    paymentPath.Set("/getCustomerProfileResponse/profile/paymentProfiles[");
                    paymentPath.Append(this.authNetCIMPaymentProfileCount + 1);
                    paymentPath.Append("]");
                    // Probes paymentProfiles[1], [2], … until one is missing, so
                    // authNetCIMPaymentProfileCount ends as the number of consecutive payment profiles in
                    // the reply. It starts from the 0 set in BuildCustomerProfileRequest, so a
                    // profile with no payment profiles leaves it at 0.
                    while (parser.HasNode(paymentPath.GetText()))
                    {
                        // With two payment profiles: [1] exists so the count becomes 1 and the
                        // path is rebuilt for [2]; [2] exists so the count becomes 2; [3] is
                        // missing and the loop ends with a count of 2.
                        this.authNetCIMPaymentProfileCount++;
                        // The last two characters are cut off before the next index and bracket
                        // are appended.
                        paymentPath.Slice(0, paymentPath.GetLength() - 2);
                        paymentPath.Append(this.authNetCIMPaymentProfileCount + 1);
                        paymentPath.Append("]");
                    }

                    shipToPath = new TextBuffer();
                    shipToPath.Set("/getCustomerProfileResponse/profile/shipToList[");
                    shipToPath.Append(this.authNetCIMShippingAddressCount + 1);
                    shipToPath.Append("]");
                    // Counts shipToList entries the same way as the payment profiles, starting
                    // from the authNetCIMShippingAddressCount of 0 set before the request. A gap in the numbering
                    // stops the count at the first missing index.
                    while (parser.HasNode(shipToPath.GetText()))
                    {
                        // Each found entry raises the count by one, and the next probe uses the
                        // count plus one.
                        this.authNetCIMShippingAddressCount++;
                        shipToPath.Slice(0, shipToPath.GetLength() - 2);
                        shipToPath.Append(this.authNetCIMShippingAddressCount + 1);
                        shipToPath.Append("]");
                    }
                }
            }
            catch (CodedException)
            {
                // Any CodedException raised while parsing is replaced with code 513 and a fixed
                // message, so the original error's details do not reach the caller.
                throw new CodedException(513, "Unable to parse response: Invalid XML");
            }
            return result;
        }

        /// <summary>
        /// Loads one stored payment profile from the last reply into the customer and bank-account
        /// fields. It also stores the profile id through SetAuthNetCIMPaymentProfileId(). It returns 0 whether or not
        /// anything was loaded.
        /// </summary>
        private int LoadPaymentProfile( string basePath )
        {
            int result = 0;

            // The index checks apply only to request type 0, a full profile whose reply holds a
            // list of payment profiles. A single payment-profile read is not checked against the
            // count.
            if (GetAuthNetCIMRequestType() == 0)
            {
                // A count of 0 returns before customer and bankAccount are cleared, so they keep
                // their earlier values.
                if (GetAuthNetCIMPaymentProfileCount() <= 0)
                    return 0;

                // The index must lie between 1 and the count. For example, with a count of 2,
                // index 3 or index 0 throws error 593.
                if (GetAuthNetCIMPaymentProfileIndex() < 1 || GetAuthNetCIMPaymentProfileIndex() > GetAuthNetCIMPaymentProfileCount())
                    throw new CodedException(593, "AuthNetCIMPaymentProfileIndex must be greater than 0 and less than or equal to AuthNetCIMPaymentProfileCount.");
            }
            
            TextBuffer profilePath = new TextBuffer();
            TextBuffer path = new TextBuffer();
            TextBuffer accountType = new TextBuffer();

            // customer is cleared before the reply is read, so any field missing from the chosen
            // entry ends up empty rather than keeping an older value.
            this.customer.ClearFields();

            profilePath.Set(basePath);
            if (GetAuthNetCIMRequestType() == 0)
            {
                // For a full profile the index selects one entry. For example, base path
                // …/paymentProfiles with index 2 becomes …/paymentProfiles[2]/.
                profilePath.Append("[");
                profilePath.Append(this.GetAuthNetCIMPaymentProfileIndex());
                profilePath.Append("]");
            }
            // The trailing slash lets each child name below be appended directly to this path.
            profilePath.Append("/");
            // Record fields are filled from paths taken relative to profilePath.
            this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, response.GetData(), profilePath.GetText(), 20);

            path.Set(profilePath.GetText());
            path.Append("customerPaymentProfileId");
            SetAuthNetCIMPaymentProfileId(TryGetProperty(path.GetText()));

            // bankAccount is reset before its values are read, so fields missing from the reply
            // stay at their reset state.
            bankAccount.Reset();
            path.Set(profilePath.GetText());
            path.Append("payment/bankAccount/accountType");
            accountType.Set(TryGetProperty(path.GetText()));
            // The account type is set only when the reply text equals item 0 or item 1 of
            // AccountTypes. Any other text leaves the type as Reset() left it.
            if (accountType.EqualsText(base.AccountTypes.GetItemText(0)) == true)
                this.bankAccount.SetAccountType(0);
            else if (accountType.EqualsText(base.AccountTypes.GetItemText(1)) == true)
                this.bankAccount.SetAccountType(1);

            path.Set(profilePath.GetText());
            path.Append("payment/bankAccount/routingNumber");
            // Routing number, account number, holder name and bank name are each read from a path
            // under payment/bankAccount. A missing node is passed on as whatever TryGetProperty
            // returns.
            bankAccount.SetRoutingNumber(TryGetProperty(path.GetText()));
            path.Set(profilePath.GetText());
            path.Append("payment/bankAccount/accountNumber");
            bankAccount.SetAccountNumber(TryGetProperty(path.GetText()));
            path.Set(profilePath.GetText());
            path.Append("payment/bankAccount/nameOnAccount");
            bankAccount.SetAccountHolderName(TryGetProperty(path.GetText()));
            path.Set(profilePath.GetText());
            path.Append("payment/bankAccount/bankName");
            bankAccount.SetBankName(TryGetProperty(path.GetText()));

            return result;
        }
        
        /// <summary>
        /// Loads one shipping address from the last reply into shippingInfo and stores its id
        /// through SetAuthNetCIMShippingAddressId(). It follows the same index rules as LoadPaymentProfile.
        /// </summary>
        private int LoadShippingAddress( string basePath )
        {
            int result = 0;

            if (GetAuthNetCIMRequestType() == 0)
            {
                // A zero count means the profile has no addresses. The method returns before
                // touching shippingInfo, so they keep their earlier values.
                if (GetAuthNetCIMShippingAddressCount() <= 0)
                    return 0;

                // For example, with a count of 3, index 4 or index 0 throws error 593. Indexes 1
                // to 3 are accepted.
                if (GetAuthNetCIMShippingAddressIndex() < 1 || GetAuthNetCIMShippingAddressIndex() > GetAuthNetCIMShippingAddressCount())
                    throw new CodedException(593, "AuthNetCIMShippingAddressIndex must be greater than 0 and less than or equal to AuthNetCIMShippingAddressCount.");
            }
            
            TextBuffer addressPath = new TextBuffer();
            TextBuffer path = new TextBuffer();
            // shippingInfo is reset only after the checks pass, so a failed check or a zero count
            // leaves the previous address untouched.
            this.shippingInfo.Reset();

            addressPath.Set(basePath);
            if (GetAuthNetCIMRequestType() == 0)
            {
                // Only a full profile read appends the index, because there the base path names a
                // list. A single address read uses the base path as is.
                addressPath.Append("[");
                addressPath.Append(this.GetAuthNetCIMShippingAddressIndex());
                addressPath.Append("]");
            }
            addressPath.Append("/");

            path.Set(addressPath.GetText());
            path.Append("customerShippingAddressId");
            // The address id is stored first, so it is updated even when the address fields below
            // are missing from the reply.
            this.SetAuthNetCIMShippingAddressId(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("firstName");
            // Each address value is read from a child path directly under the address entry and
            // copied into the matching shippingInfo setter.
            shippingInfo.SetFirstName(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("lastName");
            shippingInfo.SetLastName(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("address");
            shippingInfo.SetAddress(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("city");
            shippingInfo.SetCity(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("state");
            shippingInfo.SetState(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("zip");
            shippingInfo.SetZip(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("country");
            shippingInfo.SetCountry(TryGetProperty(path.GetText()));

            path.Set(addressPath.GetText());
            path.Append("phoneNumber");
            shippingInfo.SetPhone(TryGetProperty(path.GetText()));

            return result;
        }
        
        private int SubmitBeanstreamTransaction(){
            int result = 0;
            // Request fields are mapped first. The form fields added below are set on top of that
            // mapping.
            MapRequestFields(false);

            // Kinds 1 and 2 use the merchantId and passCode field set with serviceVersion 1.0. The
            // gateway URL is switched only when it equals the processing URL exactly, so any other
            // configured URL is kept.
            if (GetTransactionKind() == 1 || GetTransactionKind() == 2)
            {
                AddFormField("merchantId", GetFieldValue(0));
                AddFormField("passCode", GetFieldValue(1));
                AddFormField("Amount", GetFieldValue(46));
                AddFormField("serviceVersion", "1.0");
                if (CompareOrdinal(GetGatewayUrl(), "https://www.beanstream.com/scripts/process_transaction.asp") == 0)
                    base.SetGatewayUrl("https://www.beanstream.com/scripts/recurring_billing.asp");
            }
            else
            {
                // All other kinds send a purchase (trnType P) with trnRecurring set by
                // FormatBooleanField(true), along with the merchant id, username, password and
                // amount.
                AddFormField("merchant_id", GetFieldValue(0));
				AddFormField("username", GetBeanstreamUsername());
				AddFormField("password", GetFieldValue(1));
                AddFormField("trnAmount", GetFieldValue(46));
                AddFormField("trnType", "P");
                AddFormField("trnRecurring", this.FormatBooleanField(true));
            }

            // This builder sends through RunFallbackCall rather than RunGatewayCall.
            RunFallbackCall();

            if (GetTransactionKind() == 1 || GetTransactionKind() == 2)
            {
                try
                {
                    // For kinds 1 and 2, the account id, code and message are read from fixed
                    // /response paths. They are copied into the subscription id, code and text
                    // before UpdateOverrideFlag runs.
                    SetSlashDelimitedField(response.GetData());
                    response.SetSubscriptionId(GetProperty("/response/accountId"));
                    response.SetCode(GetProperty("/response/code"));
                    response.SetText(GetProperty("/response/message"));
                    UpdateOverrideFlag();
                }
                catch (CodedException)
                {
                    // A failed read of any of these paths is reported as error 513 with a fixed
                    // message.
                    throw new CodedException(513, "Unable to parse response: Invalid XML");
                }
            }
            else
            {
                // Other kinds store the reply through SetPrimaryField and then WriteFields instead
                // of path lookups.
                this.SetPrimaryField(response.GetData());
                response.WriteFields();
            }
            return result;
        }
        
        private int BuildEngineDocRequest()
        {
            // Writes an EngineDocList document with fixed DataType attributes, sends it, stores
            // the reply and clears the error fields when the reply reports approval.
            int result = 0;
            TextBuffer request = new TextBuffer();

            request.Append("<?xml version=\"1.0\" encoding=\"UTF-8\" ?> \n");

            request.Append("<EngineDocList>\n");
            request.Append("  <DocVersion DataType=\"String\">1.0</DocVersion>\n");
            request.Append("  <EngineDoc>\n");
            request.Append("    <ContentType DataType=\"String\">OrderFormDoc</ContentType>\n");
            request.Append("    <User>");
            // AppendXmlElement writes nothing for an empty value, so any of these four user
            // elements can be missing from the document.
            this.AppendXmlElement(request, "Alias", GetMerchantAlias(), "String");
            this.AppendXmlElement(request, "ClientId", GetTerminalId(), "S32");
            this.AppendXmlElement(request, GetFieldName(0), GetFieldValue(0), "String");
            this.AppendXmlElement(request, GetFieldName(1), GetFieldValue(1), "String");
            request.Append("    </User>\n");
            request.Append("    <Instructions>\n");
            request.Append("      <Pipeline DataType=\"String\">Payment</Pipeline>\n");
            request.Append("    </Instructions>\n");
            request.Append("    <OrderFormDoc>\n");

            TextBuffer mode = new TextBuffer();
            // Mode defaults to field 62, but a non-empty extra field named Mode replaces it.
            mode.Set(this.GetFieldValue(62));
            TextBuffer startDate;
            if (this.LengthOf(FindExtraFieldValue("Mode")) > 0)
                mode.Set(this.FindExtraFieldValue("Mode"));
            this.AppendXmlElement(request, GetFieldName(62), mode.GetText(), "String");
            // Kind 2 sends field 60 and no Consumer block. Every other kind sends field 56 and the
            // full Consumer block with card, billing and shipping data.
            if (GetTransactionKind() == 2)
            {
                this.AppendXmlElement(request, GetFieldName(60), GetFieldValue(60), "String");
            }
            else
            {
                this.AppendXmlElement(request, GetFieldName(56), GetFieldValue(56), "String");

                request.Append("      <Consumer>\n");
                this.AppendXmlElement(request, GetFieldName(33), GetFieldValue(33), "String");
                request.Append("        <PaymentMech>\n");
                request.Append("          <Type DataType=\"String\">CreditCard</Type>\n");
                request.Append("          <CreditCard>\n");
                // When IsKeyed() is false, fields 9 and 10 are sent in place of the card number, expiry
                // and related fields.
                if (card.IsKeyed() == false)
                {
                    this.AppendXmlElement(request, GetFieldName(9), GetFieldValue(9), "String");
                    this.AppendXmlElement(request, GetFieldName(10), GetFieldValue(10), "String");
                }
                else
                {
                    this.AppendXmlElement(request, GetFieldName(4), GetFieldValue(4), "String");
                    this.AppendXmlElement(request, GetFieldName(2), this.FormatExpirationDate(2), "ExpirationDate");
                    this.AppendXmlElement(request, GetFieldName(6), GetFieldValue(6), "String");
                    this.AppendXmlElement(request, GetFieldName(5), GetFieldValue(5), "String");
                    this.AppendXmlElement(request, GetFieldName(8), this.GetFieldValue(8), "S32");
                    this.AppendXmlElement(request, "IssueNum", this.GetCardIssueNumber(), "String");
                }
                // StartDate is written as month/year only when both parts are non-empty. Either
                // part missing leaves the element out.
                if (this.LengthOf(this.GetCardStartMonth()) > 0 && this.LengthOf(this.GetCardStartYear()) > 0)
                {
                    startDate = new TextBuffer();
                    startDate.Set(this.GetCardStartMonth());
                    startDate.Append("/");
                    startDate.Append(this.GetCardStartYear());
                    this.AppendXmlElement(request, "StartDate", startDate.GetText(), "StartDate");
                }
                request.Append("          </CreditCard>\n");
                request.Append("        </PaymentMech>\n");
                // BillTo is written when either the location or the address fields hold any value.
                // Its Address sub-block is written only when an address field is set. For example,
                // only field 33 set gives BillTo with a Location and no Address.
                if (!this.IsBillToLocationEmpty() || !this.IsBillToAddressEmpty())
                {
                    request.Append("        <BillTo>\n");
                    request.Append("          <Location>\n");
                    this.AppendXmlElement(request, GetFieldName(33), GetFieldValue(33), "String");
                    this.AppendXmlElement(request, GetFieldName(24), GetFieldValue(24), "String");
                    this.AppendXmlElement(request, GetFieldName(35), GetFieldValue(35), "String");
                    this.AppendXmlElement(request, GetFieldName(34), GetFieldValue(34), "String");
                    // The address fields are written in the same order as IsBillToAddressEmpty
                    // checks them.
                    if (!this.IsBillToAddressEmpty())
                    {
                        request.Append("            <Address>\n");
                        this.AppendXmlElement(request, GetFieldName(27), GetFieldValue(27), "String");
                        this.AppendXmlElement(request, GetFieldName(28), GetFieldValue(28), "String");
                        this.AppendXmlElement(request, GetFieldName(31), GetFieldValue(31), "String");
                        this.AppendXmlElement(request, GetFieldName(29), GetFieldValue(29), "String");
                        this.AppendXmlElement(request, GetFieldName(30), GetFieldValue(30), "String");
                        this.AppendXmlElement(request, GetFieldName(25), GetFieldValue(25), "String");
                        this.AppendXmlElement(request, GetFieldName(26), GetFieldValue(26), "String");
                        this.AppendXmlElement(request, GetFieldName(7), GetFieldValue(7), "String");
                        this.AppendXmlElement(request, GetFieldName(32), GetFieldValue(32), "String");
                        request.Append("            </Address>\n");
                    }
                    request.Append("          </Location>\n");
                    request.Append("        </BillTo>\n");
                }
                // ShipTo follows the same rule with location fields 44 and 45, and its Address
                // sub-block uses the eight fields that IsShipToAddressEmpty checks.
                if (!this.IsShipToLocationEmpty() || !this.IsShipToAddressEmpty())
                {
                    request.Append("        <ShipTo>\n");
                    request.Append("          <Location>\n");
                    this.AppendXmlElement(request, GetFieldName(44), GetFieldValue(44), "String");
                    this.AppendXmlElement(request, GetFieldName(45), GetFieldValue(45), "String");
                    if (!this.IsShipToAddressEmpty())
                    {
                        request.Append("            <Address>\n");
                        this.AppendXmlElement(request, GetFieldName(38), GetFieldValue(38), "String");
                        this.AppendXmlElement(request, GetFieldName(39), GetFieldValue(39), "String");
                        this.AppendXmlElement(request, GetFieldName(42), GetFieldValue(42), "String");
                        this.AppendXmlElement(request, GetFieldName(40), GetFieldValue(40), "String");
                        this.AppendXmlElement(request, GetFieldName(41), GetFieldValue(41), "String");
                        this.AppendXmlElement(request, GetFieldName(36), GetFieldValue(36), "String");
                        this.AppendXmlElement(request, GetFieldName(37), GetFieldValue(37), "String");
                        this.AppendXmlElement(request, GetFieldName(43), GetFieldValue(43), "String");
                        request.Append("            </Address>\n");
                    }
                    request.Append("          </Location>\n");
                    request.Append("        </ShipTo>\n");
                }
                request.Append("      </Consumer>\n");
            }
            // PbOrder and Transaction are written for every kind, including kind 2. Elements whose
            // field values are empty are left out.
            request.Append("      <PbOrder>\n");
            this.AppendXmlElement(request, GetFieldName(47), GetFieldValue(47), "String");
            this.AppendXmlElement(request, GetFieldName(48), GetFieldValue(48), "S32");
            this.AppendXmlElement(request, GetFieldName(50), GetFieldValue(50), "DateTime");
            this.AppendXmlElement(request, GetFieldName(49), GetFieldValue(49), "S32");
            request.Append("      </PbOrder>\n");
            request.Append("      <Transaction>\n");
            this.AppendXmlElement(request, GetFieldName(59), GetFieldValue(59), "String");
            this.AppendXmlElement(request, GetFieldName(54), GetFieldValue(54), "String");
            // A stored cardholderPresentCode value, when not empty, is used as CardholderPresentCode.
            // Otherwise the code is 14 when IsKeyed() is true, or 1 otherwise. The else branch sends
            // cardholderPresentCode whether or not it is empty, and AppendXmlElement then leaves out an
            // empty value.
            if (this.IsNothingToSend())
            {
                if (this.LengthOf(this.GetCardholderPresentCode()) > 0)
                {
                    this.AppendXmlElement(request, "CardholderPresentCode", GetCardholderPresentCode(), "S32");
                }
                else if (card.IsKeyed() == true)
                {
                    this.AppendXmlElement(request, "CardholderPresentCode", "14", "S32");
                }
                else
                {
                    this.AppendXmlElement(request, "CardholderPresentCode", "1", "S32");
                }
            }
            else
            {
                this.AppendXmlElement(request, "CardholderPresentCode", GetCardholderPresentCode(), "S32");
            }

            // The amount is sent only when transactionAmount is not empty.
            if (this.LengthOf(this.GetTransactionAmount()) > 0)
            {
                // The totals wrapper is written only with a non-empty amount, so an empty amount
                // sends no CurrentTotals element.
                request.Append("        <CurrentTotals>\n");
                request.Append("          <Totals>\n");
                // The Money data type makes AppendXmlElement add a Currency attribute.
                this.AppendXmlElement(request, GetFieldName(46), GetFieldValue(46), "Money");
                request.Append("          </Totals>\n");
                request.Append("        </CurrentTotals>\n");
            }
            request.Append("      </Transaction>\n");
            request.Append("    </OrderFormDoc>\n");
            request.Append("  </EngineDoc>\n");
            request.Append("</EngineDocList>\n");

            this.SetRequestBody(request.GetText());
            this.RunGatewayCall();
            // The reply is stored before the approval check, which reads the error code and text
            // set from that reply.
            this.SetSlashDelimitedField(response.GetData());
          
            // An error code of 1 with the text Approved. is cleared to empty. Any other code or
            // text is left in place for the caller.
            if (response.ErrorCode.EqualsText("1") && response.ErrorText.EqualsText("Approved."))
            {
                response.SetErrorCode("");
                response.SetErrorText("");
            }
            
            return result;
        }

        private int AppendXmlElement(TextBuffer target, string name, string value, string dataType)
        {
            // Appends one typed element to target and returns 0. An empty value appends nothing,
            // which is how optional elements are left out throughout BuildEngineDocRequest.
            int result = 0;

            if (this.LengthOf(value) == 0)
                return result;
            
            TextBuffer element = new TextBuffer();
            element.Set("<");
            element.Append(name);
            element.Append(" DataType=\"");
            element.Append(dataType);
            
            // Only Money elements get a Currency attribute. It falls back to "840" when the
            // currency code is empty. For example, name Total, value 10.00 and no currency give
            // <Total DataType="Money" Currency="840">10.00</Total> and a newline.
            if (CompareOrdinal(dataType, "Money") == 0)
            {
                element.Append("\" Currency=\"");
                element.Append(this.LengthOf(this.GetCurrencyCode()) == 0 ? "840" : this.GetCurrencyCode());
            }

            element.Append("\">");
            element.Append(value);
            element.Append("</");
            element.Append(name);
            element.Append(">\n");
            // The element is built in its own buffer and appended to target in one call.
            target.Append(element.GetText());
            return result;
        }
        
        private bool IsBillToAddressEmpty()
        {
            // True only when all nine bill-to address fields are empty. These are the same fields
            // BuildEngineDocRequest writes inside BillTo's Address block, so a single set field
            // makes the block appear.
            return (this.LengthOf(GetFieldValue(27)) == 0
                && this.LengthOf(GetFieldValue(28)) == 0
                && this.LengthOf(GetFieldValue(31)) == 0
                && this.LengthOf(GetFieldValue(29)) == 0
                && this.LengthOf(GetFieldValue(30)) == 0
                && this.LengthOf(GetFieldValue(25)) == 0
                && this.LengthOf(GetFieldValue(26)) == 0
                && this.LengthOf(GetFieldValue(7)) == 0
                && this.LengthOf(GetFieldValue(32)) == 0);
        }
        
        private bool IsBillToLocationEmpty()
        {
            // True only when fields 33, 24, 35 and 34, the ones written in BillTo's Location, are
            // all empty.
            return (this.LengthOf(GetFieldValue(33)) == 0
                    && this.LengthOf(GetFieldValue(24)) == 0
                    && this.LengthOf(GetFieldValue(35)) == 0
                    && this.LengthOf(GetFieldValue(34)) == 0);
        }
        
        private bool IsShipToAddressEmpty()
        {
            // True only when all eight ship-to address fields written in ShipTo's Address block
            // are empty.
            return (this.LengthOf(GetFieldValue(38)) == 0
                && this.LengthOf(GetFieldValue(39)) == 0
                && this.LengthOf(GetFieldValue(42)) == 0
                && this.LengthOf(GetFieldValue(40)) == 0
                && this.LengthOf(GetFieldValue(41)) == 0
                && this.LengthOf(GetFieldValue(36)) == 0
                && this.LengthOf(GetFieldValue(37)) == 0
                && this.LengthOf(GetFieldValue(43)) == 0);
        }
        
        private bool IsShipToLocationEmpty()
        {
            // True only when both ShipTo location fields, 44 and 45, are empty.
            return this.LengthOf(GetFieldValue(44)) == 0 && this.LengthOf(GetFieldValue(45)) == 0;
        }
	}
}
