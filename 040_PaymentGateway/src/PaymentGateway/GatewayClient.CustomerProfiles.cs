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
            int result = 0;
            TextBuffer request = new TextBuffer();
            TextBuffer section = new TextBuffer();
            
            request.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n");

            request.E("<");
            // The root element name comes from field 54, and the same value closes the document.
            // Both must read the same value for the XML to be well formed.
            request.E(GetFieldValue(54));
            request.E(" xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");

            request.E("<merchantAuthentication>\n");
            Encoder.s(request, GetFieldName(0), GetFieldValue(0));
            Encoder.s(request, GetFieldName(1), GetFieldValue(1));

            request.E("\n</merchantAuthentication>\n");

            Encoder.s(request, GetFieldName(56), GetFieldValue(56));
            Encoder.s(request, GetFieldName(60), GetFieldValue(60));

            // Only kinds 0 and 1 send a subscription body. Any other kind sends just the
            // authentication and the two id fields.
            if (transactionKind() == 0 || transactionKind() == 1)
            {
                request.E("<subscription>\n");
                Encoder.s(request, GetFieldName(57), GetFieldValue(57));

                // The nested parent element and its children is required
                request.E("\n<paymentSchedule>\n");

                // The interval block is left out for kind 1, so that request sends only the
                // remaining schedule fields.
                if (transactionKind() != 1)
                {
                    request.E("<interval>\n");
                    Encoder.s(request, GetFieldName(48), GetFieldValue(48));
                    Encoder.s(request, GetFieldName(47), GetFieldValue(47));
                    request.E("\n</interval>\n");
                }
                Encoder.s(request, GetFieldName(50), GetFieldValue(50));
                Encoder.s(request, GetFieldName(49), GetFieldValue(49));
                Encoder.s(request, GetFieldName(53), GetFieldValue(53));

                request.E("\n</paymentSchedule>\n");

                Encoder.s(request, GetFieldName(46), GetFieldValue(46));

                Encoder.s(request, GetFieldName(52), GetFieldValue(52));

                // The nested parent element and its children is required
                request.E("\n<payment>\n");

                // Bank details are chosen when the bank account code is not empty. Otherwise a
                // credit card block is sent.
                if (this.x(bankAccount.GetCode()) > 0)
                {
                    request.E("<bankAccount>\n");
                    // A type 0 account of class 1 is sent with the fixed value
                    // "businessChecking"; otherwise the stored type value is used.
                    if (bankAccount.GetType() == 0 && bankAccount.GetClass() == 1)
                        this.Encoder.s(request, GetFieldName(16), "businessChecking");
                    else
                        this.Encoder.s(request, GetFieldName(16), GetFieldValue(16));
                        
                    this.Encoder.s(request, GetFieldName(13), GetFieldValue(13));
                    this.Encoder.s(request, GetFieldName(14), GetFieldValue(14));
                    this.Encoder.s(request, GetFieldName(18), GetFieldValue(18));
                    this.Encoder.s(request, GetFieldName(63), GetFieldValue(63));
                    this.Encoder.s(request, GetFieldName(17), GetFieldValue(17));
                    request.E("\n</bankAccount>\n");
                }
                else
                {
                    request.E("<creditCard>\n");
                    this.Encoder.s(request, GetFieldName(4), GetFieldValue(4));
                    this.Encoder.s(request, GetFieldName(2), this.FormatExpirationDate(2));
                    this.Encoder.s(request, GetFieldName(5), GetFieldValue(5));
                    request.E("\n</creditCard>\n");
                }

                request.E("</payment>\n");

                // The nested parent element and its children is required
                section.s();
                this.Encoder.s(section, GetFieldName(59), this.GetFieldValue(59));
                this.Encoder.s(section, GetFieldName(58), this.GetFieldValue(58));
                // Each inner section is built in its own buffer and then added under a named
                // parent element. The buffer is cleared first so fields from the previous section
                // do not carry over.
                this.Encoder.s(request, "order", section.N());

                // The nested parent element and its children is required
                section.s();
                this.Encoder.s(section, GetFieldName(24), this.GetFieldValue(24));
                this.Encoder.s(section, GetFieldName(33), this.GetFieldValue(33));
                this.Encoder.s(section, GetFieldName(34), this.GetFieldValue(34));
                this.Encoder.s(section, GetFieldName(35), this.GetFieldValue(35));
                this.Encoder.s(request, "customer", section.N());

                // The nested parent element and its children is required
                section.s();
                this.Encoder.s(section, GetFieldName(25), this.GetFieldValue(25));
                this.Encoder.s(section, GetFieldName(26), this.GetFieldValue(26));
                this.Encoder.s(section, GetFieldName(27), this.GetFieldValue(27));
                this.Encoder.s(section, GetFieldName(29), this.GetFieldValue(29));
                this.Encoder.s(section, GetFieldName(30), this.GetFieldValue(30));
                this.Encoder.s(section, GetFieldName(31), this.GetFieldValue(31));
                this.Encoder.s(section, GetFieldName(32), this.GetFieldValue(32));
                this.Encoder.s(request, "billTo", section.N());

                // The nested parent element and its children is required
                section.s();
                Encoder.s(section, GetFieldName(36), GetFieldValue(36));
                Encoder.s(section, GetFieldName(37), GetFieldValue(37));
                Encoder.s(section, GetFieldName(38), GetFieldValue(38));
                Encoder.s(section, GetFieldName(40), GetFieldValue(40));
                Encoder.s(section, GetFieldName(41), GetFieldValue(41));
                Encoder.s(section, GetFieldName(42), GetFieldValue(42));
                Encoder.s(section, GetFieldName(43), GetFieldValue(43));
                Encoder.s(request, "shipTo", section.N());

                request.E("</subscription>\n");
            }

            request.E("</");
            request.E(GetFieldValue(54));
            request.E(">");

            // The content type must be set before the body is handed over and the call is made.
            this.xA("text/xml");
            xU(request.M());

            try
            {
                RunGatewayCall();
                // The raw reply is stored on both success and failure, then any exception is
                // rethrown so the caller still sees it.
                SetSlashDelimitedField(response.GetQuantity());
            }
            catch (CodedException ex)
            {
                SetSlashDelimitedField(response.GetQuantity());
                throw ex;
            }

            return result;
        }
        
        private int BuildCustomerProfileRequest()
        {
            int result = 0;

            // Constants for identifying method being called
            int profileRequest = 0;
            int paymentProfileRequest = 1;
            int shippingAddressRequest = 2;

            // These counters must be zeroed before each call. ParseCustomerProfileResponse counts
            // upward from them, and stale values would offset the next read.
            paymentProfileIndex = 0;
            shipToIndexBase = 1;

            this.shipToIndex = 0;
            errorNumber = 1;

            TextBuffer requestName = new TextBuffer();
            // transactionKind picks the verb: 0 create, 1 update, 2 delete, 3 read. requestType
            // picks the object: profile, payment profile or shipping address. Any other
            // combination leaves the name empty, which produces an element with no name.
            if (transactionKind() == 0)
            {
                if (requestType() == profileRequest)
                    requestName.w("createCustomerProfileRequest");
                else if (requestType() == paymentProfileRequest)
                    requestName.w("createCustomerPaymentProfileRequest");
                else if (requestType() == shippingAddressRequest)
                    requestName.w("createCustomerShippingAddressRequest");
            }
            else if (transactionKind() == 1)
            {
                if (requestType() == profileRequest)
                    requestName.w("updateCustomerProfileRequest");
                else if (requestType() == paymentProfileRequest)
                    requestName.w("updateCustomerPaymentProfileRequest");
                else if (requestType() == shippingAddressRequest)
                    requestName.w("updateCustomerShippingAddressRequest");
            }
            else if (transactionKind() == 2)
            {
                if (requestType() == profileRequest)
                    requestName.w("deleteCustomerProfileRequest");
                else if (requestType() == paymentProfileRequest)
                    requestName.w("deleteCustomerPaymentProfileRequest");
                else if (requestType() == shippingAddressRequest)
                    requestName.w("deleteCustomerShippingAddressRequest");
            }
            else if (transactionKind() == 3)
            {
                if (requestType() == profileRequest)
                {
                    // With no id set, a read of type 0 asks for the list of all profile ids
                    // instead of one profile.
                    if (this.x(this.loginId()) == 0)
                        requestName.w("getCustomerProfileIdsRequest");
                    else
                        requestName.w("getCustomerProfileRequest");
                }
                else if (requestType() == paymentProfileRequest)
                    requestName.w("getCustomerPaymentProfileRequest");
                else if (requestType() == shippingAddressRequest)
                    requestName.w("getCustomerShippingAddressRequest");
            }
            TextBuffer request = new TextBuffer();
            TextBuffer section = new TextBuffer();

            request.E("<?xml version=\"1.0\" encoding=\"utf-8\"?>\n");

            request.E("<");
            request.E(requestName.N());
            request.E(" xmlns=\"AnetApi/xml/v1/schema/AnetApiSchema.xsd\">\n");

            request.E("<merchantAuthentication>\n");
            Encoder.s(request, GetFieldName(0), GetFieldValue(0));
            Encoder.s(request, GetFieldName(1), GetFieldValue(1));
            request.E("\n</merchantAuthentication>\n");

            Encoder.s(request, GetFieldName(56), GetFieldValue(56));

            if (transactionKind() == 0)
            {
                if (requestType() == profileRequest)
                {
                    request.E("\n<profile>\n");
                    Encoder.s(request, GetFieldName(24), GetFieldValue(24));
                    Encoder.s(request, GetFieldName(58), GetFieldValue(58));
                    Encoder.s(request, GetFieldName(33), GetFieldValue(33));
                    request.E("\n<paymentProfiles>\n");
                }
                else if (requestType() == paymentProfileRequest)
                {
                    Encoder.s(request, GetFieldName(57), GetFieldValue(57));
                    request.E("\n<paymentProfile>\n");
                }
                else if (requestType() == shippingAddressRequest)
                {
                    Encoder.s(request, GetFieldName(57), GetFieldValue(57));
                }
                
                // Both the profile request and the payment-profile request carry billing and
                // payment details. A shipping-address request carries neither.
                if (requestType() < shippingAddressRequest)
                { 
                    // customerType and validationMode come from the stored response values, not
                    // from the field map. If nothing is stored there, nothing is added.
                    Encoder.s(request, "customerType", FindResponseValue("customerType"));
                    section.s();
                    Encoder.s(section, GetFieldName(25), GetFieldValue(25));
                    Encoder.s(section, GetFieldName(26), GetFieldValue(26));
                    Encoder.s(section, GetFieldName(23), GetFieldValue(23));
                    Encoder.s(section, GetFieldName(27), GetFieldValue(27));
                    Encoder.s(section, GetFieldName(29), GetFieldValue(29));
                    Encoder.s(section, GetFieldName(30), GetFieldValue(30));
                    Encoder.s(section, GetFieldName(31), GetFieldValue(31));
                    Encoder.s(section, GetFieldName(32), GetFieldValue(32));
                    Encoder.s(section, GetFieldName(34), GetFieldValue(34));
                    Encoder.s(section, GetFieldName(35), GetFieldValue(35));
                    Encoder.s(request, "billTo", section.N());

                    request.E("\n<payment>\n");
                    // Bank details are sent when HasCardOrBillingData is true. Otherwise a credit
                    // card block is sent, so only one payment type appears.
                    if (HasCardOrBillingData())
                    {
                        request.E("<bankAccount>\n");
                        // A type 0 account of class 1 is sent with the fixed value
                        // "businessChecking" in place of the stored type.
                        if (bankAccount.GetType() == 0 && bankAccount.GetClass() == 1)
                            this.Encoder.s(request, GetFieldName(16), "businessChecking");
                        else
                            this.Encoder.s(request, GetFieldName(16), GetFieldValue(16));
                            
                        this.Encoder.s(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.s(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.s(request, GetFieldName(18), GetFieldValue(18));
                        this.Encoder.s(request, GetFieldName(63), GetFieldValue(63));
                        this.Encoder.s(request, GetFieldName(17), GetFieldValue(17));
                        request.E("\n</bankAccount>\n");
                    }
                    else
                    {
                        request.E("<creditCard>\n");
                        this.Encoder.s(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.s(request, GetFieldName(2), this.FormatExpirationDate(2));
                        this.Encoder.s(request, GetFieldName(5), GetFieldValue(5));
                        request.E("\n</creditCard>\n");
                    }
                    request.E("</payment>\n");
                }

                if (requestType() == profileRequest)
                {
                    request.E("\n</paymentProfiles>\n");
                }
                else if (requestType() == paymentProfileRequest)
                {
                    request.E("\n</paymentProfile>\n");
                }

                // Shipping data goes into both the full-profile create and the address create,
                // after paymentProfiles is closed. This places it as a sibling of the payment
                // profiles within the profile.
                if (requestType() == profileRequest || requestType() == shippingAddressRequest)
                {
                    section.s();
                    Encoder.s(section, GetFieldName(36), this.GetFieldValue(36));
                    Encoder.s(section, GetFieldName(37), this.GetFieldValue(37));
                    // company is added only when cardNumber is not empty. The shipping-address
                    // update further down never sends it.
                    if (this.cardNumber.F() > 0)
                        Encoder.s(section, "company", cardNumber2());
                    Encoder.s(section, GetFieldName(38), GetFieldValue(38));
                    Encoder.s(section, GetFieldName(40), GetFieldValue(40));
                    Encoder.s(section, GetFieldName(41), GetFieldValue(41));
                    Encoder.s(section, GetFieldName(42), GetFieldValue(42));
                    Encoder.s(section, GetFieldName(43), GetFieldValue(43));
                    // A standalone shipping-address request wraps the fields in "address". Inside
                    // a full profile they go in "shipToList".
                    Encoder.s(request, requestType() == shippingAddressRequest ? "address" : "shipToList", section.N());
                }
                
                if (requestType() == profileRequest)
                {
                    request.E("\n</profile>\n");
                }

                if (requestType() < shippingAddressRequest)
                { 
                    Encoder.s(request, "validationMode", FindResponseValue("validationMode"));
                }
            }
            else if (transactionKind() == 1)
            {
                if (requestType() == profileRequest)
                {
                    request.E("\n<profile>\n");

                    Encoder.s(request, GetFieldName(24), GetFieldValue(24));
                    Encoder.s(request, GetFieldName(58), GetFieldValue(58));
                    Encoder.s(request, GetFieldName(33), GetFieldValue(33));

                    Encoder.s(request, GetFieldName(60), GetFieldValue(60));

                    request.E("\n</profile>\n");
                }
                else if (requestType() == paymentProfileRequest)
                {
                    Encoder.s(request, GetFieldName(60), GetFieldValue(60));

                    request.E("\n<paymentProfile>\n");
                    Encoder.s(request, "customerType", FindResponseValue("customerType"));
                    section.s();
                    Encoder.s(section, GetFieldName(25), GetFieldValue(25));
                    Encoder.s(section, GetFieldName(26), GetFieldValue(26));
                    Encoder.s(section, GetFieldName(23), GetFieldValue(23));
                    Encoder.s(section, GetFieldName(27), GetFieldValue(27));
                    Encoder.s(section, GetFieldName(29), GetFieldValue(29));
                    Encoder.s(section, GetFieldName(30), GetFieldValue(30));
                    Encoder.s(section, GetFieldName(31), GetFieldValue(31));
                    Encoder.s(section, GetFieldName(32), GetFieldValue(32));
                    Encoder.s(section, GetFieldName(34), GetFieldValue(34));
                    Encoder.s(section, GetFieldName(35), GetFieldValue(35));
                    Encoder.s(request, "billTo", section.N());

                    request.E("\n<payment>\n");
                    if (HasCardOrBillingData())
                    {
                        request.E("<bankAccount>\n");
                        if (bankAccount.GetType() == 0 && bankAccount.GetClass() == 1)
                            this.Encoder.s(request, GetFieldName(16), "businessChecking");
                        else
                            this.Encoder.s(request, GetFieldName(16), GetFieldValue(16));
                            
                        this.Encoder.s(request, GetFieldName(13), GetFieldValue(13));
                        this.Encoder.s(request, GetFieldName(14), GetFieldValue(14));
                        this.Encoder.s(request, GetFieldName(18), GetFieldValue(18));
                        this.Encoder.s(request, GetFieldName(63), GetFieldValue(63));
                        this.Encoder.s(request, GetFieldName(17), GetFieldValue(17));
                        request.E("\n</bankAccount>\n");
                    }
                    else
                    {
                        request.E("<creditCard>\n");
                        this.Encoder.s(request, GetFieldName(4), GetFieldValue(4));
                        this.Encoder.s(request, GetFieldName(2), this.FormatExpirationDate(2));
                        this.Encoder.s(request, GetFieldName(5), GetFieldValue(5));
                        request.E("\n</creditCard>\n");
                    }
                    request.E("</payment>\n");

                    // The stored payment profile id goes inside paymentProfile, which tells the
                    // gateway which entry to update.
                    Encoder.s(request, "customerPaymentProfileId", this.phone());

                    request.E("\n</paymentProfile>\n");
                    Encoder.s(request, "validationMode", FindResponseValue("validationMode"));
                }
                else if (requestType() == shippingAddressRequest)
                {
                    Encoder.s(request, GetFieldName(60), GetFieldValue(60));

                    section.s();
                    Encoder.s(section, GetFieldName(36), this.GetFieldValue(36));
                    Encoder.s(section, GetFieldName(37), this.GetFieldValue(37));
                    Encoder.s(section, GetFieldName(38), GetFieldValue(38));
                    Encoder.s(section, GetFieldName(40), GetFieldValue(40));
                    Encoder.s(section, GetFieldName(41), GetFieldValue(41));
                    Encoder.s(section, GetFieldName(42), GetFieldValue(42));
                    Encoder.s(section, GetFieldName(43), GetFieldValue(43));
                    Encoder.s(section, "customerAddressId", cardExpiry2());
                    Encoder.s(request, requestType() == shippingAddressRequest ? "address" : "shipTo", section.N());
                }
            }
            else if (transactionKind() == 2)
            {
                // A delete needs only the customer id, plus the payment profile or address id when
                // one of those is the target.
                Encoder.s(request, GetFieldName(60), GetFieldValue(60));

                if (requestType() == paymentProfileRequest)
                {
                    Encoder.s(request, "customerPaymentProfileId", this.phone());
                }
                else if (requestType() == shippingAddressRequest)
                {
                    Encoder.s(request, "customerAddressId", this.cardExpiry2());
                }
            }
            else if (transactionKind() == 3)
            {
                Encoder.s(request, GetFieldName(60), GetFieldValue(60));

                if (requestType() == paymentProfileRequest)
                {
                    Encoder.s(request, "customerPaymentProfileId", this.phone());
                }
                else if (requestType() == shippingAddressRequest)
                {
                    Encoder.s(request, "customerAddressId", this.cardExpiry2());
                }
            }

            request.E("</");
            request.E(requestName.N());
            request.E(">");

            this.xA("text/xml");
            xU(request.M());

            try
            {
                // The reply text is stored whether the call succeeds or throws. This keeps the raw
                // reply readable after a gateway error, and the exception is then rethrown.
                RunGatewayCall();
                SetSlashDelimitedField(response.GetQuantity());
            }
            catch (CodedException ex)
            {
                SetSlashDelimitedField(response.GetQuantity());
                throw ex;
            }

            // After a create, the new ids are stored so later update, delete or read calls can
            // address the same entries. For a full profile, only the first id in each list is
            // kept.
            if (transactionKind() == 0)
            {
                if (requestType() == profileRequest)
                {
                    ParseCustomerProfileResponse();
                    phone(TryGetProperty("/[1]/customerPaymentProfileIdList/[1]"));
                    cardExpiry2(TryGetProperty("/[1]/customerShippingAddressIdList/[1]"));
                }
                else if (requestType() == paymentProfileRequest)
                {
                    phone(TryGetProperty("/[1]/customerPaymentProfileId"));
                }
                else if (requestType() == shippingAddressRequest)
                {
                    cardExpiry2(TryGetProperty("/[1]/customerAddressId"));
                }
            }
            else if (transactionKind() == 3)
            {
                if (requestType() == profileRequest)
                {
                // The list counts have to be read before loading entries, because
                // LoadPaymentProfile and LoadShippingAddress check their indexes against those
                // counts.
                ParseCustomerProfileResponse();
                    LoadPaymentProfile("/getCustomerProfileResponse/profile/paymentProfiles");
                    LoadShippingAddress("/getCustomerProfileResponse/profile/shipToList");
                }
                else if (requestType() == paymentProfileRequest)
                {
                    LoadPaymentProfile("/getCustomerPaymentProfileResponse/paymentProfile");
                }
                else if (requestType() == shippingAddressRequest)
                {
                    LoadShippingAddress("/getCustomerShippingAddressResponse/address");
                }
            }
            return result;
        }
        
        /// <summary>
        /// Reads the gateway reply as a tree to collect profile counts, or to record the error code
        /// and text. The caller must have already stored the reply text in response before calling
        /// this.
        /// </summary>
        private int ParseCustomerProfileResponse(){
            
            int result = 0;
            // The tree build is switched on before the reply is written. Without it, ValidatePath
            // and HasNode would have no nodes to look up.
            MarkupParser parser = new MarkupParser(null, new object());

            try
            {
                parser.SetBuildTree(true);
                parser.WriteString(response.GetQuantity());

                bool isError;
                TextBuffer paymentPath;
                TextBuffer shipToPath;
                // A zero result from E means the reply category matched "Error". In that case the
                // response code and text are copied into the price and tax-rate fields, and no
                // counts are read.
                isError = E(response.GetCategory(), "Error") == 0;
                if (isError == true)
                {
                    // On an error reply, the URL value goes into the tax rate and the code goes
                    // into the price. This is the same pair that BuildEngineDocRequest clears on
                    // approval.
                    response.SetTaxRate(response.GetUrl());
                    response.SetPrice(response.GetCode());
                }
                else if (transactionKind() == 0)
                {
                    // After a create, the id-list lengths become the stored counts: recurringCount
                    // for payment profiles and submitMode for shipping addresses.
                    // LoadPaymentProfile and LoadShippingAddress later check their indexes against
                    // these counts.
                    parser.ValidatePath("/createCustomerProfileResponse/customerPaymentProfileIdList");
                    this.recurringCount(parser.GetCurrentLength());

                    parser.ValidatePath("/createCustomerProfileResponse/customerShippingAddressIdList");
                    this.submitMode(parser.GetCurrentLength());
                }
                else if (transactionKind() == 3)
                {
                    paymentPath = new TextBuffer();
                    paymentPath.w("/getCustomerProfileResponse/profile/paymentProfiles[");
                    paymentPath.p(this.paymentProfileIndex + 1);
                    paymentPath.E("]");
                    // Probes paymentProfiles[1], [2], … until one is missing, so
                    // paymentProfileIndex ends as the number of consecutive payment profiles in
                    // the reply. It starts from the 0 set in BuildCustomerProfileRequest, so a
                    // profile with no payment profiles leaves it at 0.
                    while (parser.HasNode(paymentPath.N()))
                    {
                        this.paymentProfileIndex++;
                        // Drops the last two characters of the path so the next index can go in
                        // their place. With a one-digit index, "…paymentProfiles[1]" becomes
                        // "…paymentProfiles[", and then "2]" is added to probe the next node.
                        paymentPath.a(0, paymentPath.F() - 2);
                        paymentPath.p(this.paymentProfileIndex + 1);
                        paymentPath.E("]");
                    }

                    shipToPath = new TextBuffer();
                    shipToPath.w("/getCustomerProfileResponse/profile/shipToList[");
                    shipToPath.p(this.shipToIndex + 1);
                    shipToPath.E("]");
                    // Counts shipToList entries the same way as the payment profiles, starting
                    // from the shipToIndex of 0 set before the request. A gap in the numbering
                    // stops the count at the first missing index.
                    while (parser.HasNode(shipToPath.N()))
                    {
                        this.shipToIndex++;
                        shipToPath.a(0, shipToPath.F() - 2);
                        shipToPath.p(this.shipToIndex + 1);
                        shipToPath.E("]");
                    }
                }
            }
            catch (CodedException)
            {
                // Any parse failure, whatever its code, is rethrown as code 513. Callers therefore
                // see one error for every malformed reply.
                throw new CodedException(513, "Unable to parse response: Invalid XML");
            }
            return result;
        }

        /// <summary>
        /// Loads one stored payment profile from the last reply into the customer and bank-account
        /// fields. It also stores the profile id through phone(). It returns 0 whether or not
        /// anything was loaded.
        /// </summary>
        private int LoadPaymentProfile( string basePath )
        {
            int result = 0;

            // Only a whole-profile read (request type 0) returns a list, so only then must an
            // entry be chosen. With a count of 0 this returns quietly and leaves the stored
            // customer fields as they were.
            if (requestType() == 0)
            {
                if (recurringCount() <= 0)
                    return 0;

                // The index is 1-based and must lie between 1 and the count inclusive. For
                // example, with 3 profiles, indexes 1 to 3 pass, and 0 or 4 raise 593.
                if (version() < 1 || version() > recurringCount())
                    throw new CodedException(593, "AuthNetCIMPaymentProfileIndex must be greater than 0 and less than or equal to AuthNetCIMPaymentProfileCount.");
            }
            
            TextBuffer profilePath = new TextBuffer();
            TextBuffer path = new TextBuffer();
            TextBuffer accountType = new TextBuffer();

            // Customer fields are cleared first so values from an earlier profile cannot survive
            // when the new reply omits them.
            this.customer.ClearFields();

            profilePath.w(basePath);
            // A list reply needs an XPath-style position such as "paymentProfiles[2]". A
            // single-profile reply is addressed directly through basePath.
            if (requestType() == 0)
            {
                profilePath.E("[");
                profilePath.p(this.version());
                profilePath.E("]");
            }
            // The trailing slash lets each child name be appended straight onto the path. For
            // example, "…paymentProfiles[2]/" plus "customerPaymentProfileId".
            profilePath.E("/");
            this.ParseXmlFieldsWithOffset(base.RecordFieldPaths, response.GetQuantity(), profilePath.N(), 20);

            path.w(profilePath.N());
            path.E("customerPaymentProfileId");
            phone(TryGetProperty(path.N()));

            // The bank account is reset before reading. If the reply is a card profile with no
            // bankAccount node, the bank fields then stay empty.
            bankAccount.Reset();
            path.w(profilePath.N());
            path.E("payment/bankAccount/accountType");
            accountType.w(TryGetProperty(path.N()));
            // The account type is set only when the reply text matches one of the two known
            // entries. Any other value leaves the type as Reset left it.
            if (accountType.d(base.AccountTypes.N(0)) == true)
                this.bankAccount.SetType(0);
            else if (accountType.d(base.AccountTypes.N(1)) == true)
                this.bankAccount.SetType(1);

            path.w(profilePath.N());
            path.E("payment/bankAccount/routingNumber");
            bankAccount.SetLabel(TryGetProperty(path.N()));
            path.w(profilePath.N());
            path.E("payment/bankAccount/accountNumber");
            bankAccount.SetCode(TryGetProperty(path.N()));
            path.w(profilePath.N());
            path.E("payment/bankAccount/nameOnAccount");
            bankAccount.SetName(TryGetProperty(path.N()));
            path.w(profilePath.N());
            path.E("payment/bankAccount/bankName");
            bankAccount.SetReference(TryGetProperty(path.N()));

            return result;
        }
        
        /// <summary>
        /// Loads one shipping address from the last reply into addressFields and stores its id
        /// through cardExpiry2(). It follows the same index rules as LoadPaymentProfile.
        /// </summary>
        private int LoadShippingAddress( string basePath )
        {
            int result = 0;

            if (requestType() == 0)
            {
                // A zero count means the profile has no addresses. The method returns before
                // touching addressFields, so they keep their earlier values.
                if (submitMode() <= 0)
                    return 0;

                // The index is 1-based and checked against the stored address count. For example,
                // with 2 addresses, only 1 and 2 are accepted.
                if (maxAttempts() < 1 || maxAttempts() > submitMode())
                    throw new CodedException(593, "AuthNetCIMShippingAddressIndex must be greater than 0 and less than or equal to AuthNetCIMShippingAddressCount.");
            }
            
            TextBuffer addressPath = new TextBuffer();
            TextBuffer path = new TextBuffer();
            // Address fields are reset so an address missing from the reply cannot leave old
            // values behind.
            this.addressFields.Reset();

            addressPath.w(basePath);
            if (requestType() == 0)
            {
                addressPath.E("[");
                addressPath.p(this.maxAttempts());
                addressPath.E("]");
            }
            addressPath.E("/");

            path.w(addressPath.N());
            path.E("customerShippingAddressId");
            this.cardExpiry2(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("firstName");
            addressFields.SetFirstName(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("lastName");
            addressFields.SetLastName(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("address");
            addressFields.SetAddress(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("city");
            addressFields.SetState(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("state");
            addressFields.SetZip(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("zip");
            addressFields.SetCountry(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("country");
            addressFields.SetPhone(TryGetProperty(path.N()));

            path.w(addressPath.N());
            path.E("phoneNumber");
            addressFields.SetNotes(TryGetProperty(path.N()));

            return result;
        }
        
        private int SubmitBeanstreamTransaction(){
            int result = 0;
            MapRequestFields(false);

            // Kinds 1 and 2 use the recurring-billing field names. Every other kind sends a
            // purchase with the recurring flag set.
            if (transactionKind() == 1 || transactionKind() == 2)
            {
                u("merchantId", GetFieldValue(0));
                u("passCode", GetFieldValue(1));
                u("Amount", GetFieldValue(46));
                u("serviceVersion", "1.0");
                // The endpoint is switched only when it is still the transaction-processing URL.
                // Any other configured URL is kept as it is.
                if (b(GetMerchantId(), "https://www.beanstream.com/scripts/process_transaction.asp") == 0)
                    base.SetMerchantId("https://www.beanstream.com/scripts/recurring_billing.asp");
            }
            else
            {
                u("merchant_id", GetFieldValue(0));
				u("username", cardCode());
				u("password", GetFieldValue(1));
                u("trnAmount", GetFieldValue(46));
                u("trnType", "P");
                u("trnRecurring", this.FormatBooleanField(true));
            }

            RunFallbackCall();

            // The recurring-billing reply is parsed as XML into account id, code and message. Any
            // other reply goes through the primary-field parser.
            if (transactionKind() == 1 || transactionKind() == 2)
            {
                try
                {
                    SetSlashDelimitedField(response.GetQuantity());
                    response.SetCommodity(GetProperty("/response/accountId"));
                    response.SetCategory(GetProperty("/response/code"));
                    response.SetUrl(GetProperty("/response/message"));
                    UpdateOverrideFlag();
                }
                catch (CodedException)
                {
                    // Any failure while reading the XML reply is reported as code 513.
                    throw new CodedException(513, "Unable to parse response: Invalid XML");
                }
            }
            else
            {
                this.SetPrimaryField(response.GetQuantity());
                response.WriteFields();
            }
            return result;
        }
        
        private int BuildEngineDocRequest()
        {
            int result = 0;
            TextBuffer request = new TextBuffer();

            request.E("<?xml version=\"1.0\" encoding=\"UTF-8\" ?> \n");

            request.E("<EngineDocList>\n");
            request.E("  <DocVersion DataType=\"String\">1.0</DocVersion>\n");
            request.E("  <EngineDoc>\n");
            request.E("    <ContentType DataType=\"String\">OrderFormDoc</ContentType>\n");
            request.E("    <User>");
            this.AppendXmlElement(request, "Alias", GetMerchantAlias(), "String");
            this.AppendXmlElement(request, "ClientId", GetTerminalId(), "S32");
            this.AppendXmlElement(request, GetFieldName(0), GetFieldValue(0), "String");
            this.AppendXmlElement(request, GetFieldName(1), GetFieldValue(1), "String");
            request.E("    </User>\n");
            request.E("    <Instructions>\n");
            request.E("      <Pipeline DataType=\"String\">Payment</Pipeline>\n");
            request.E("    </Instructions>\n");
            request.E("    <OrderFormDoc>\n");

            TextBuffer mode = new TextBuffer();
            mode.w(this.GetFieldValue(62));
            TextBuffer startDate;
            // A stored "Mode" response value, when not empty, takes precedence over field 62.
            if (this.x(FindResponseValue("Mode")) > 0)
                mode.w(this.FindResponseValue("Mode"));
            this.AppendXmlElement(request, GetFieldName(62), mode.N(), "String");
            // Kind 2 sends only the id from field 60 and no consumer block. Every other kind sends
            // field 56 and the full consumer details.
            if (transactionKind() == 2)
            {
                this.AppendXmlElement(request, GetFieldName(60), GetFieldValue(60), "String");
            }
            else
            {
                this.AppendXmlElement(request, GetFieldName(56), GetFieldValue(56), "String");

                request.E("      <Consumer>\n");
                this.AppendXmlElement(request, GetFieldName(33), GetFieldValue(33), "String");
                request.E("        <PaymentMech>\n");
                request.E("          <Type DataType=\"String\">CreditCard</Type>\n");
                request.E("          <CreditCard>\n");
                // When J() is false, fields 9 and 10 are sent in place of the card number, expiry
                // and related fields.
                if (((CardCore)card).J() == false)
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
                    this.AppendXmlElement(request, "IssueNum", this.merchantCode(), "String");
                }
                // StartDate is sent only when both parts are set, joined as "first/second".
                if (this.x(this.referenceCode()) > 0 && this.x(this.processorId()) > 0)
                {
                    startDate = new TextBuffer();
                    startDate.w(this.referenceCode());
                    startDate.E("/");
                    startDate.E(this.processorId());
                    this.AppendXmlElement(request, "StartDate", startDate.N(), "StartDate");
                }
                request.E("          </CreditCard>\n");
                request.E("        </PaymentMech>\n");
                // The bill-to block is written when either its location or its address has data.
                // Within it, Address is added only when its own fields are not empty.
                if (!this.IsBillToLocationEmpty() || !this.IsBillToAddressEmpty())
                {
                    request.E("        <BillTo>\n");
                    request.E("          <Location>\n");
                    this.AppendXmlElement(request, GetFieldName(33), GetFieldValue(33), "String");
                    this.AppendXmlElement(request, GetFieldName(24), GetFieldValue(24), "String");
                    this.AppendXmlElement(request, GetFieldName(35), GetFieldValue(35), "String");
                    this.AppendXmlElement(request, GetFieldName(34), GetFieldValue(34), "String");
                    if (!this.IsBillToAddressEmpty())
                    {
                        request.E("            <Address>\n");
                        this.AppendXmlElement(request, GetFieldName(27), GetFieldValue(27), "String");
                        this.AppendXmlElement(request, GetFieldName(28), GetFieldValue(28), "String");
                        this.AppendXmlElement(request, GetFieldName(31), GetFieldValue(31), "String");
                        this.AppendXmlElement(request, GetFieldName(29), GetFieldValue(29), "String");
                        this.AppendXmlElement(request, GetFieldName(30), GetFieldValue(30), "String");
                        this.AppendXmlElement(request, GetFieldName(25), GetFieldValue(25), "String");
                        this.AppendXmlElement(request, GetFieldName(26), GetFieldValue(26), "String");
                        this.AppendXmlElement(request, GetFieldName(7), GetFieldValue(7), "String");
                        this.AppendXmlElement(request, GetFieldName(32), GetFieldValue(32), "String");
                        request.E("            </Address>\n");
                    }
                    request.E("          </Location>\n");
                    request.E("        </BillTo>\n");
                }
                // Ship-to follows the same rule: an empty location and an empty address leave out
                // the whole element.
                if (!this.IsShipToLocationEmpty() || !this.IsShipToAddressEmpty())
                {
                    request.E("        <ShipTo>\n");
                    request.E("          <Location>\n");
                    this.AppendXmlElement(request, GetFieldName(44), GetFieldValue(44), "String");
                    this.AppendXmlElement(request, GetFieldName(45), GetFieldValue(45), "String");
                    if (!this.IsShipToAddressEmpty())
                    {
                        request.E("            <Address>\n");
                        this.AppendXmlElement(request, GetFieldName(38), GetFieldValue(38), "String");
                        this.AppendXmlElement(request, GetFieldName(39), GetFieldValue(39), "String");
                        this.AppendXmlElement(request, GetFieldName(42), GetFieldValue(42), "String");
                        this.AppendXmlElement(request, GetFieldName(40), GetFieldValue(40), "String");
                        this.AppendXmlElement(request, GetFieldName(41), GetFieldValue(41), "String");
                        this.AppendXmlElement(request, GetFieldName(36), GetFieldValue(36), "String");
                        this.AppendXmlElement(request, GetFieldName(37), GetFieldValue(37), "String");
                        this.AppendXmlElement(request, GetFieldName(43), GetFieldValue(43), "String");
                        request.E("            </Address>\n");
                    }
                    request.E("          </Location>\n");
                    request.E("        </ShipTo>\n");
                }
                request.E("      </Consumer>\n");
            }
            request.E("      <PbOrder>\n");
            this.AppendXmlElement(request, GetFieldName(47), GetFieldValue(47), "String");
            this.AppendXmlElement(request, GetFieldName(48), GetFieldValue(48), "S32");
            this.AppendXmlElement(request, GetFieldName(50), GetFieldValue(50), "DateTime");
            this.AppendXmlElement(request, GetFieldName(49), GetFieldValue(49), "S32");
            request.E("      </PbOrder>\n");
            request.E("      <Transaction>\n");
            this.AppendXmlElement(request, GetFieldName(59), GetFieldValue(59), "String");
            this.AppendXmlElement(request, GetFieldName(54), GetFieldValue(54), "String");
            // A stored merchantName value, when not empty, is used as CardholderPresentCode.
            // Otherwise the code is 14 when J() is true, or 1 otherwise. The else branch sends
            // merchantName whether or not it is empty, and AppendXmlElement then leaves out an
            // empty value.
            if (this.IsNothingToSend())
            {
                if (this.x(this.merchantName()) > 0)
                {
                    this.AppendXmlElement(request, "CardholderPresentCode", merchantName(), "S32");
                }
                else if (((CardCore)card).J() == true)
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
                this.AppendXmlElement(request, "CardholderPresentCode", merchantName(), "S32");
            }

            // The amount is sent only when accountNumber is not empty.
            if (this.x(this.accountNumber()) > 0)
            {
                request.E("        <CurrentTotals>\n");
                request.E("          <Totals>\n");
                this.AppendXmlElement(request, GetFieldName(46), GetFieldValue(46), "Money");
                request.E("          </Totals>\n");
                request.E("        </CurrentTotals>\n");
            }
            request.E("      </Transaction>\n");
            request.E("    </OrderFormDoc>\n");
            request.E("  </EngineDoc>\n");
            request.E("</EngineDocList>\n");

            this.xU(request.M());
            this.RunGatewayCall();
            this.SetSlashDelimitedField(response.GetQuantity());
          
            // A reply of code "1" with text "Approved." clears price and tax rate, so a success
            // leaves no error values behind.
            if (response.Price.K("1") && response.TaxRate.K("Approved."))
            {
                response.SetPrice("");
                response.SetTaxRate("");
            }
            
            return result;
        }

        private int AppendXmlElement(TextBuffer target, string name, string value, string dataType)
        {
            int result = 0;

            // An empty value adds nothing at all, not even an empty element, so every optional
            // field can be passed without checking it first.
            if (this.x(value) == 0)
                return result;
            
            TextBuffer element = new TextBuffer();
            element.w("<");
            element.E(name);
            element.E(" DataType=\"");
            element.E(dataType);
            
            // Only Money elements carry a Currency attribute. It falls back to the fixed code
            // "840" when no currency code is set.
            if (b(dataType, "Money") == 0)
            {
                element.E("\" Currency=\"");
                element.E(this.x(this.GetCurrencyCode()) == 0 ? "840" : this.GetCurrencyCode());
            }

            element.E("\">");
            // The value is added as given, with no escaping.
            element.E(value);
            element.E("</");
            element.E(name);
            element.E(">\n");
            target.E(element.N());
            return result;
        }
        
        /// <summary>
        /// This is true only when every bill-to address field is empty. The same field list is used
        /// to write the Address element.
        /// </summary>
        private bool IsBillToAddressEmpty()
        {
            return (this.x(GetFieldValue(27)) == 0
                && this.x(GetFieldValue(28)) == 0
                && this.x(GetFieldValue(31)) == 0
                && this.x(GetFieldValue(29)) == 0
                && this.x(GetFieldValue(30)) == 0
                && this.x(GetFieldValue(25)) == 0
                && this.x(GetFieldValue(26)) == 0
                && this.x(GetFieldValue(7)) == 0
                && this.x(GetFieldValue(32)) == 0);
        }
        
        private bool IsBillToLocationEmpty()
        {
            return (this.x(GetFieldValue(33)) == 0
                    && this.x(GetFieldValue(24)) == 0
                    && this.x(GetFieldValue(35)) == 0
                    && this.x(GetFieldValue(34)) == 0);
        }
        
        private bool IsShipToAddressEmpty()
        {
            return (this.x(GetFieldValue(38)) == 0
                && this.x(GetFieldValue(39)) == 0
                && this.x(GetFieldValue(42)) == 0
                && this.x(GetFieldValue(40)) == 0
                && this.x(GetFieldValue(41)) == 0
                && this.x(GetFieldValue(36)) == 0
                && this.x(GetFieldValue(37)) == 0
                && this.x(GetFieldValue(43)) == 0);
        }
        
        private bool IsShipToLocationEmpty()
        {
            return this.x(GetFieldValue(44)) == 0 && this.x(GetFieldValue(45)) == 0;
        }
	}
}
