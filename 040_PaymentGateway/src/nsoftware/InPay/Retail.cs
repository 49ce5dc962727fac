/*
 * Wraps a CardPaymentGateway in an ASP.NET control that exposes the gateway's settings as
 * designer-visible properties and its transactions as methods. Most property accessors and every
 * method in the Methods region forward to the gateway and rethrow any
 * PaymentGateway.CodedException as an InPayRetailException. The Fire* methods turn arguments into
 * event-args objects and invoke subscribed handlers, and they pass handler exceptions back to the
 * gateway through ReportError. The constructor settles the license state once. Each method then
 * checks rtk_pass and, while it is still false, calls LicenseHelper.O before forwarding. Dispose
 * releases the license object and then the gateway.
 */
namespace nsoftware.InPay {
    using System;
    using System.Web;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Drawing.Design;
    using System.Runtime.CompilerServices;
    using PaymentGateway;
    using System.Web.UI;

    /// <summary>
    /// Because of this attribute, LicenseManager.Validate(typeof(Retail), this) in the constructor
    /// asks RetailExtraValues.GetLicense for a license. That provider may also write the saved key
    /// into RuntimeLicense on the instance being constructed.
    /// </summary>
    [LicenseProvider(typeof(RetailExtraValues))]
    [DefaultEvent("OnSSLStatus")]    
    
    public class Retail : System.Web.UI.Control, PaymentGateway.IAuthErrorEvents, PaymentGateway.IStatusEvents2
    {

        #region Member Declarations

        /// <summary>
        /// This is the gateway that does all the work behind the properties and methods. It is
        /// built in the constructor with this component, which implements the event interfaces
        /// served by the Fire* methods, and with syncObj.
        /// </summary>
        private CardPaymentGateway obj; // As Object
        /// <summary>
        /// This lock object is handed to the gateway at construction. SyncRoot reads the gateway's
        /// copy and replaces it there, and it never changes this field.
        /// </summary>
        private Object syncObj; // As Object

        /// <summary>
        /// Passed to LicenseManager.LockContext and UnlockContext, so that only code holding this
        /// same object can change LicenseManager.CurrentContext while the constructor validates.
        /// </summary>
        private static readonly Object licenseManagerLock = new Object();
        /// <summary>
        /// Runtime license key. It is set from the constructor argument, from the RuntimeLicense
        /// setter (which RetailExtraValues also calls), or lazily by the RuntimeLicense getter. It
        /// may stay null.
        /// </summary>
        private String rtk;
        /// <summary>
        /// Holds the license returned by the plain Validate branch of the constructor, so that
        /// MyDispose can dispose it. It stays null on every other constructor branch.
        /// </summary>
        private System.ComponentModel.License lob;
        /// <summary>
        /// When not null, GetHttpContext returns this value instead of HttpContext.Current. Because
        /// it is static, it applies to every Retail instance.
        /// </summary>
        private static Object httpCtx = null;

        /// <summary>
        /// The three handler fields back the custom event accessors below. Each is null while
        /// nobody subscribes, and the Fire* methods test for null before building event args.
        /// </summary>
        private OnErrorHandler errorHandler;
       private OnSSLServerAuthenticationHandler sslServerAuthenticationHandler;
       private OnSSLStatusHandler sslStatusHandler;

        private static Object GetHttpContextBase()
        {
            // HttpContext.Current is null outside an ASP.NET request, for example inside a
            // designer, so the constructor's runtime-license branch is skipped there.
            return HttpContext.Current;
        }

        private static Object GetHttpContext()
        {
            // Any exception while reading the context is turned into null. The constructor treats
            // that the same as having no web context and falls through to the plain Validate
            // branch.
            try
            {
                return (httpCtx != null) ? httpCtx : GetHttpContextBase();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Becomes true once the license step has completed, either in the constructor or in the
        /// first method call. If LicenseHelper.O throws, the flag stays false, the method never
        /// reaches the gateway, and the next call tries again.
        /// </summary>
        private bool rtk_pass = false;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// The three shorter constructors all chain to the four-argument one, passing null for
        /// whatever they omit.
        /// </summary>
        public Retail() : this(null, null) {
        }

        public Retail(String rtk) : this(null, rtk) {
        }

        public Retail(IContainer container) : this(container, null) {
        }

        /// <summary>
        /// The work happens in three stages: register with the container, create the gateway with
        /// its defaults, then take the first matching license branch.
        /// </summary>
        public Retail(IContainer container, String rtk)
        {
            if (null != container)
            {
                // Adding the component to the container means that disposing the container also
                // disposes this control, and with it the gateway.
                container.Add(this);
            }

            // The default assignments match the DefaultValue attributes on the properties, for
            // example Timeout 30 and TestMode false. If any setter throws a CodedException, the
            // remaining defaults are skipped and construction still succeeds.
            try
            {
                syncObj = new object();

                obj = new CardPaymentGateway(this, syncObj);
                // default values
                obj.SetAuthCode("");
                // Gateway number 0 is the value the Gateway property later casts back to
                // RetailGateways.
                obj.SetGatewayNumber(0);
                (obj as PaymentGateway.PaymentMessage).SetGatewayUrl("");
                obj.SetInvoiceNumber("");
                obj.SetLevel2Aggregate("");
                obj.SetLevel3Aggregate("");
                obj.SetMerchantLogin("");
                (obj as PaymentGateway.PaymentMessage).SetMerchantPassword("");
                obj.SetTestMode(false);
                obj.SetTimeoutSeconds((int)30);
                obj.SetTransactionAmount("");
                obj.SetTransactionDesc("");
                obj.SetTransactionId("");
            }
            catch (PaymentGateway.CodedException) {}

            // The branches are tried in order. When ChannelState.E() returns true, no key or
            // validation is used and the license counts as settled.
            if (PaymentGateway.ChannelState.E() == true)
            {
                rtk_pass = true;
            }
            else if (null != rtk)
            {
                // A key given to the constructor is stored and checked at once through
                // LicenseHelper.O, so later methods skip that check.
                this.rtk = rtk;
                PaymentGateway.LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
            else if (GetHttpContext() != null && System.ComponentModel.LicenseManager.CurrentContext.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
                // Locking on the LicenseManager type serialises Retail constructors that reach
                // this point, so they cannot interleave their swaps of CurrentContext.
                lock (typeof(System.ComponentModel.LicenseManager))
                {
                    // The caller's context is saved so that the finally block can put it back
                    // whatever Validate does.
                    System.ComponentModel.LicenseContext oldContext = System.ComponentModel.LicenseManager.CurrentContext;

                    try
                    {
                        // The PaymentGateway.RuntimeLicenseContext is swapped in before locking,
                        // because CurrentContext cannot be assigned once the context is locked.
                        System.ComponentModel.LicenseManager.CurrentContext = new PaymentGateway.RuntimeLicenseContext();
                        // The lock stops any other code, unless it holds licenseManagerLock, from
                        // replacing CurrentContext while Validate runs.
                        System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);

                        // Validate sends RetailExtraValues the temporary context. If that context
                        // holds a saved key, the provider copies it into RuntimeLicense, which is
                        // how rtk can be filled on this path.
                        System.ComponentModel.LicenseManager.Validate(typeof(Retail), this);
                    }
                    catch (System.Exception)
                    {
                    }
                    finally
                    {
                        // The context is unlocked before the old context is restored, because
                        // assigning CurrentContext while it is locked throws.
                        System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
                        System.ComponentModel.LicenseManager.CurrentContext = oldContext;
                    }
                }

            }
            else {
                // This is the designer or non-web path. Validate throws a LicenseException when
                // the provider returns null, which RetailExtraValues does only for a null context;
                // that exception leaves the constructor. Whatever license is returned is kept in
                // lob for MyDispose.
                lob = System.ComponentModel.LicenseManager.Validate(typeof(Retail), this);
            }

}
        #endregion


        #region External

        /// <summary>
        /// Disposes the license before the gateway. lob is cleared so that a second call does not
        /// dispose it twice.
        /// </summary>
        private void MyDispose()
        {
            if (lob != null)
            {
                lob.Dispose();
                lob = null;
            }
            // The null check covers a constructor that failed before obj was assigned.
            if (obj != null) obj.Dispose();
        }

        #endregion

        #region Properties

        [Description("Runtime license key (derived automatically from the development license).")]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
        [DefaultValue("")]
        [Browsable(false)]
        [Category("Retail")]
        public string RuntimeLicense
        {
            get
            {
                // If no key is stored, one is requested from LicenseHelper.x with flag 0 and
                // cached in rtk, so later reads skip the call.
                if (this.rtk == null || this.rtk.Length <= 0) {
                    // Any failure is swallowed. The getter then returns an empty string rather
                    // than null, so callers always receive a string.
                    try {
                        int flag = 0;
 
                        this.rtk = (string)(LicenseHelper.x(25, typeof(Retail), ref flag));
                    }
                    catch (System.Exception) {}
                    return (rtk == null) ? "" : rtk;
                } else return this.rtk;
            }
            set
            {
                // A null or empty value is ignored and leaves the stored key unchanged. For
                // example, assigning "" after "ABC" keeps "ABC".
                if (value != null && value.Length > 0) this.rtk = value;
                // "-" is the only way to clear the key. The line above first stores "-" because it
                // is non-empty, and this line then resets rtk to null, so the next get asks
                // LicenseHelper.x again.
                if (value == "-") this.rtk = null;
            }
        }

        #endregion
        #region Control implementation

        /// <summary>
        /// Runs the component's own cleanup first. The finally block makes sure base.Dispose still
        /// runs if MyDispose throws.
        /// </summary>
        public override void Dispose()
        {
            try
            {
                MyDispose();
            }
            finally
            {
                base.Dispose();
            }
        }

        /// <summary>
        /// Composite format string for the designer placeholder: {0} is the control itself,
        /// formatted through ToString, {1} is its ID, and {2} is the descriptive text.
        /// </summary>
        private static string aspxRenderTemplate = "<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";

        protected override void Render(HtmlTextWriter output)
        {
            // if this control is inside an ASPX page, the HttpContext is present and we expect
            // that the control will be replaced by a call to RenderControl on the server side.
            // if this control is inside the VS designer, the HttpContext is absent and we
            // display a friendly message.
            if (HttpContext.Current == null)
            {
                // The placeholder is written only when there is no current HTTP request; during a
                // request Render produces no output.
                output.Write(String.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from /n software - <a href='http://www.nsoftware.com/'>www.nsoftware.com</a>."));
            }
        }
        #endregion

        [DefaultValue("E-Payment Integrator V6 - www.nsoftware.com")]
        [Editor(typeof(AboutRetailTypeEditor), typeof(UITypeEditor))]
        [Description("Information about the component. Click to visit the product web page.")]
        [ParenthesizePropertyName(true)]
        public string About
        {
            // The getter always returns the same fixed text. The empty setter discards
            // assignments, but it makes the property writable, which lets the property grid offer
            // AboutRetailTypeEditor for it.
            get { return "E-Payment Integrator V6 [Build 6083]"; }
            set { }
        }


        #region Events

    #pragma warning disable 149
        
        /*
        * OnError Event
        * This event is fired when information about errors during
        * data delivery is available.
        */
        public delegate void OnErrorHandler(object sender, RetailErrorEventArgs e);
        
        [Description("Information about errors during data delivery.")]
        public event OnErrorHandler OnError
        {
            // With MethodImplOptions.Synchronized, add and remove lock on this instance, so
            // concurrent subscriptions cannot lose a handler through the read-modify-write on the
            // field. The Fire* methods read the field without taking that lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                // Delegate combination keeps duplicates: subscribing the same handler twice makes
                // it run twice per event, and one removal takes out only one copy.
                errorHandler += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                errorHandler -= value;
            }
        }

    #pragma warning restore 149  
 
        /*
        * OnSSLServerAuthentication Event
        * Fired after the server presents its certificate to the client.
        */
        public delegate void OnSSLServerAuthenticationHandler(object sender, RetailSSLServerAuthenticationEventArgs e);
        
        [Description("Fired after the server presents its certificate to the client.")]
        public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
               sslServerAuthenticationHandler += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
               sslServerAuthenticationHandler -= value;
            }
        }

        /*
        * OnSSLStatus Event
        * Shows the progress of the secure connection.
        */
        public delegate void OnSSLStatusHandler(object sender, RetailSSLStatusEventArgs e);
        
        [Description("Shows the progress of the secure connection.")]
        public event OnSSLStatusHandler OnSSLStatus
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
               sslStatusHandler += value;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
               sslStatusHandler -= value;
            }
        }

        #endregion

        #region Helper methods for raising events

        #region External

        [Browsable(false)]
        [Description("Gets or sets an object that can be used to synchronize access to this component.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object SyncRoot
        {
            // The getter casts obj to ChannelState and the setter casts it to ChannelBase. A value
            // set here replaces, inside the gateway, the syncObj passed at construction.
            get { return ((PaymentGateway.ChannelState)obj).GetSyncRoot(); }

            set { ((PaymentGateway.ChannelBase)obj).SetSyncRoot(value); }
        }
        
        /*
         * This method is called by the runtime to raise the
         * OnError event. Please refer to the ErrorEventArgs
         * description to learn about the information passed
         * through the class's field members.
         */
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void FireError(int errorCode, string description)
        {
             // Event args are built only when someone has subscribed. The charset is copied from
             // the gateway together with the code and description.
             if (errorHandler != null) {
                RetailErrorEventArgs e = new RetailErrorEventArgs();
                e.Charset = obj.GetCharset();
                
                e._ErrorCode = errorCode;
                e._Description = description;

                try
                {
                    // If the handler throws, the exception is wrapped with error code -1 and an
                    // "External application error" prefix and handed to obj.ReportError. Unlike
                    // the other Fire* methods, this one does not raise OnError again.
                    errorHandler.Invoke(this, e);
                }
                catch (System.Exception ex)
                {
                   PaymentGateway.CodedException smEx = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);
                   obj.ReportError(smEx);
                }

            }
        }
        /*
        * This method is called by the runtime to raise the
        * OnSSLServerAuthentication event. Please refer to the description
        * of SSLServerAuthenticationEventArgs to view a
        * list of potentially helpful member fields.
        */
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void FireSSLServerAuthentication(Byte[] certEncoded, String certSubject, String certIssuer, String status, Boolean[] accept)
        {
            // accept is used as a one-element in/out array. Its first element seeds the args, the
            // handler may change the accept value, and that value is written back afterwards. For
            // example, false goes in and the handler sets true, so accept[0] becomes true. The
            // array must have at least one element.
            if (sslServerAuthenticationHandler != null)
            {
                RetailSSLServerAuthenticationEventArgs e = new RetailSSLServerAuthenticationEventArgs();
                e.Charset = obj.GetCharset();
                e._CertEncodedB = certEncoded;
                e._CertSubject = certSubject;
                e._CertIssuer = certIssuer;
                e._Status = status;
                e._Accept = accept[0];


                try
                {
                    // When the handler throws, the error is reported through OnError, if anyone
                    // subscribed, and then through obj.ReportError. Execution continues and still
                    // copies back whatever accept value the handler left.
                    sslServerAuthenticationHandler.Invoke(this, e);
                }
                catch (System.Exception ex)
                {
                   PaymentGateway.CodedException smEx = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);

                   // These error args carry no Charset, unlike those built in FireError. An
                   // exception thrown by the OnError handler here is not caught: it leaves this
                   // method before ReportError runs and before accept[0] is written back.
                   if (errorHandler != null) {
                        RetailErrorEventArgs __ee = new RetailErrorEventArgs();
                        __ee._ErrorCode = smEx.ErrorCode();
                        __ee._Description = smEx.GetDescription();
                        errorHandler.Invoke(this, __ee);
                   }

                   obj.ReportError(smEx);
                }

                // The value is copied back even when the handler threw, so a handler that changed
                // the accept value before failing still affects the result.
                accept[0] = e._Accept;
            }
        }
        /*
        * This method is called by the runtime to raise the
        * OnSSLStatus event. Please refer to the description
        * of SSLStatusEventArgs to view a
        * list of potentially helpful member fields.
        */
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void FireSSLStatus(String message)
        {
            // Follows the same pattern as FireSSLServerAuthentication but has no output value.
            // Handler failures go first to OnError, then to obj.ReportError.
            if (sslStatusHandler != null)
            {
                RetailSSLStatusEventArgs e = new RetailSSLStatusEventArgs();
                e.Charset = obj.GetCharset();
                e._Message = message;


                try
                {
                    sslStatusHandler.Invoke(this, e);
                }
                catch (System.Exception ex)
                {
                   PaymentGateway.CodedException smEx = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);

                   if (errorHandler != null) {
                        RetailErrorEventArgs __ee = new RetailErrorEventArgs();
                        __ee._ErrorCode = smEx.ErrorCode();
                        __ee._Description = smEx.GetDescription();
                        errorHandler.Invoke(this, __ee);
                   }

                   obj.ReportError(smEx);
                }

            }
        }
        #endregion

        #endregion
        
        #region Properties

        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [Description("Contains the customer's credit card information.")]
        [Category("Retail")]
        [Browsable(false)]
        public CCCard Card
        {
            get { 
                try { 
            // Each get wraps the gateway's current card data in a new CCCard. A null result stays
            // null, so no wrapper is created when the gateway holds no card.
            PaymentGateway.CardCore r = obj.GetCardData(); return (r == null) ? null : new CCCard(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            // The setter unwraps the CCCard to the core object the gateway stores, and null passes
            // through as null.
            set { try { obj.SetCardReader((value == null) ? null : ((PaymentGateway.CardCore)value.Unwrap())); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        /// <summary>
        /// By the designer's ShouldSerialize convention, Card is written to generated code only
        /// when it is non-null. Reading Card here can throw an InPayRetailException just as the
        /// getter can.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeCard()
        {
            return (Card == null) ? false : true;
        }

        [Browsable(false)]
        [Category("Retail")]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [Description("Contains the customer's name, address, and other identifying information.")]
        public EPCustomer Customer
        {
            get { 
                try { 
            // Like Card, each get creates a new EPCustomer around the gateway's billing data, and
            // the setter hands over the unwrapped core object.
            PaymentGateway.CustomerAggregate r = obj.GetBillingAddressData(); return (r == null) ? null : new EPCustomer(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { try { obj.SetBillingAddressData((value == null) ? null : ((PaymentGateway.CustomerAggregate)value.Unwrap())); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeCustomer()
        {
            return (Customer == null) ? false : true;
        }

        [Browsable(true)]
        [Category("Retail")]
        [Description("A set of properties related to proxy access.")]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
        public Proxy Proxy
        {
            get { 
                try { 
            // A new Proxy wrapper is created on each get. Content serialization makes the designer
            // write the wrapper's own properties rather than assign a new object.
            PaymentGateway.ProxySettings r = obj.GetProxy(); return (r == null) ? null : new Proxy(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { try { obj.SetProxy((value == null) ? null : ((PaymentGateway.ProxySettings)value.Unwrap())); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeProxy()
        {
            return (this.Proxy == null) ? false : true;
        }

        [ReadOnly(true)]
        [Category("Retail")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [Description("Contains the response to the authorization.")]
        public EPResponse Response
        {
            get { 
                try { 
            PaymentGateway.PaymentData r = obj.GetResponse(); return (r == null) ? null : new EPResponse(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }
        /// <summary>
        /// Response is read-only, so its ShouldSerialize method returns false and the designer
        /// never writes it to generated code.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeResponse()
        {
            return false;
        }

        [Category("Retail")]
        [Description("Contains the customer's shipping name, address, and other identifying information.")]
        [Browsable(false)]
        [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public EPShipInfo ShippingInfo
        {
            get { 
                try { 
            // Like the other wrappers, each get creates a new EPShipInfo around the gateway's
            // shipping data, and the setter hands over the unwrapped core object.
            PaymentGateway.ShipToAddress r = obj.GetShippingInfo(); return (r == null) ? null : new EPShipInfo(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { try { obj.SetShippingInfo((value == null) ? null : ((PaymentGateway.ShipToAddress)value.Unwrap())); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeShippingInfo()
        {
            return (ShippingInfo == null) ? false : true;
        }

        [Category("Retail")]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Description("A list of additional fields to send in the request.")]
        public EPSpecialFieldList SpecialFields
        {
            get { 
                try { 
            // Each get creates a new EPSpecialFieldList over the gateway's list, passing false.
            // Failures here are rethrown as InPayException, not InPayRetailException.
            return new EPSpecialFieldList(obj.GetSpecialFields(), false); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayException(e);
                }
}
        }

        [Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.")]
        [Category("Retail")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(true)]
        [Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
        public Certificate SSLAcceptServerCert
        {
            get { 
                try { 
            // The getter reads through a cast to ChannelBase, while the setter below calls obj
            // directly.
            PaymentGateway.Certificate2 r = ((PaymentGateway.ChannelBase) obj).GetSslAcceptServerCertificate(); return (r == null) ? null : new Certificate(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { try { obj.SetSslAcceptServerCertificate((value == null) ? null : ((PaymentGateway.Certificate2)value.Unwrap())); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeSSLAcceptServerCert()
        {
            return (SSLAcceptServerCert == null) ? false : true;
        }

        [Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(true)]
        [Description("The certificate to be used during SSL negotiation.")]
        [Category("Retail")]
        public Certificate SSLCert
        {
            get { 
                try { 
            PaymentGateway.Certificate2 r = obj.GetSslCertificate(); return (r == null) ? null : new Certificate(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { try { obj.SetSslCertificate((value == null) ? null : ((PaymentGateway.Certificate2)value.Unwrap())); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeSSLCert()
        {
            return (SSLCert == null) ? false : true;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(true)]
        [Description("The server certificate for the last established connection.")]
        [Category("Retail")]
        [ReadOnly(true)]
        public Certificate SSLServerCert
        {
            get { 
                try { 
            // This value is read-only and, according to the attributes, reflects the last
            // connection, so ShouldSerializeSSLServerCert always returns false.
            PaymentGateway.Certificate2 r = ((PaymentGateway.ChannelBase) obj).GetSslServerCertificate(); return (r == null) ? null : new Certificate(r); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        private bool ShouldSerializeSSLServerCert()
        {
            return false;
        }

        [Description("Authorization code from a previous transaction.")]
        [Category("Retail")]
        [Browsable(true)]
        [DefaultValue("")]
        public String AuthCode
        {
            get { 
                try { 
            return obj.GetAuthCode(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetAuthCode(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Category("Retail")]
        [Browsable(true)]
        [Description("Gateway to process transactions with.")]
        [DefaultValue(RetailGateways.gwNoGateway)]
        public RetailGateways Gateway
        {
            get { 
                try { 
            // Casting the gateway's integer to RetailGateways never fails: a number with no named
            // member comes back as an unnamed enum value.
            return (RetailGateways)obj.GetGatewayNumber(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { try { obj.SetGatewayNumber((int)value); }
                  catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Category("Retail")]
        [Description("Default URL for a specific Gateway .")]
        [Browsable(true)]
        [DefaultValue("")]
        public String GatewayURL
        {
            get { 
                try { 
            // GatewayURL and MerchantPassword are reached through the PaymentMessage view of the
            // gateway, as are the defaults set in the constructor.
            return (obj as PaymentGateway.PaymentMessage).GetGatewayUrl(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            (obj as PaymentGateway.PaymentMessage).SetGatewayUrl(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Category("Retail")]
        [Browsable(true)]
        [Description("Merchant-generated invoice number.")]
        [DefaultValue("")]
        public String InvoiceNumber
        {
            get { 
                try { 
            return obj.GetInvoiceNumber(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetInvoiceNumber(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Description("The level 2 aggregate containing the data to be sent in the request.")]
        [Browsable(true)]
        [Category("Retail")]
        [DefaultValue("")]
        public String Level2Aggregate
        {
            get { 
                try { 
            return obj.GetLevel2Aggregate(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetLevel2Aggregate(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Browsable(true)]
        [Category("Retail")]
        [Description("The level 3 aggregate containing the data to be sent in the request.")]
        [DefaultValue("")]
        public String Level3Aggregate
        {
            get { 
                try { 
            return obj.GetLevel3Aggregate(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetLevel3Aggregate(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [DefaultValue("")]
        [Browsable(true)]
        [Category("Retail")]
        [Description("Merchant's Gateway login.")]
        public String MerchantLogin
        {
            get { 
                try { 
            return obj.GetMerchantLogin(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetMerchantLogin(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Browsable(true)]
        [Description("Merchant's Gateway password.")]
        [Category("Retail")]
        [DefaultValue("")]
        public String MerchantPassword
        {
            get { 
                try { 
            return (obj as PaymentGateway.PaymentMessage).GetMerchantPassword(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            (obj as PaymentGateway.PaymentMessage).SetMerchantPassword(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Description("Turns test mode on and off for transactions sent to the current Gateway .")]
        [Browsable(true)]
        [Category("Retail")]
        [DefaultValue(false)]
        public Boolean TestMode
        {
            get { 
                try { 
            return obj.GetTestMode(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetTestMode(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Description("A timeout for the component.")]
        [Category("Retail")]
        [Browsable(true)]
        [DefaultValue((int)30)]
        public int Timeout
        {
            get { 
                try { 
            // The value is read through ITimeoutProvider and written through SetTimeoutSeconds.
            // The constructor sets it to 30, matching the DefaultValue attribute.
            return (obj as PaymentGateway.ITimeoutProvider).GetTimeout(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetTimeoutSeconds(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Description("Purchase amount for an authorization transaction.")]
        [Category("Retail")]
        [Browsable(true)]
        [DefaultValue("")]
        public String TransactionAmount
        {
            get { 
                try { 
            // The amount is passed through as a string, with no parsing or formatting in this
            // class.
            return obj.GetTransactionAmount(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetTransactionAmount(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Description("Description of goods purchased.")]
        [Browsable(true)]
        [Category("Retail")]
        [DefaultValue("")]
        public String TransactionDesc
        {
            get { 
                try { 
            return obj.GetTransactionDesc(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetTransactionDesc(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        [Description("Merchant-generated transaction Id used for all transactions.")]
        [Browsable(true)]
        [Category("Retail")]
        [DefaultValue("")]
        public String TransactionId
        {
            get { 
                try { 
            return obj.GetTransactionId(); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
            set { 
                try { 
            obj.SetTransactionId(value); 
                }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
}
        }

        #endregion

        #region Methods

        /// <summary>
        /// Every method below begins with the same license step. rtk may still be null here if no
        /// key was ever supplied or found, and rtk_pass becomes true only after LicenseHelper.O
        /// returns.
        /// </summary>
        public void AddSpecialField(String name, String val)
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                try {  obj.AddSpecialField(name, val); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void AuthOnly()
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                try {  obj.SubmitAuthOnly(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void AVSOnly()
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                try {  obj.SubmitAvsOnly(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void Capture(String transactionId, String captureAmount)
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                // The transaction id and amount go to the gateway's prior-authorisation capture
                // unchanged, as strings.
                try {  obj.SubmitPriorAuthCapture(transactionId, captureAmount); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public String Config(String configurationString)
        {
            if (!(rtk_pass))
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
            // Only the exact, case-sensitive string "NodeID" is answered here without consulting
            // the gateway. Any other string, including "nodeid", goes to the gateway's Config
            // through the ChannelState cast.
            if (configurationString == "NodeID")
            {
                return NodeIdentity.D();
            }
            try {  return ((PaymentGateway.ChannelState)obj).Config(configurationString); }
            catch (PaymentGateway.CodedException e) {
                throw new InPayRetailException(e);
            }
        }

        public void Credit()
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                try {  obj.SubmitCredit(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void Force(String voiceAuthCode)
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                // The voice authorisation code is forwarded to the gateway's forced-sale
                // submission.
                try {  obj.SubmitForceSale(voiceAuthCode); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public String GetResponseVar(String name)
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
            // Response variables are looked up by name through the gateway's GetProperty.
            try {  return obj.GetProperty(name); }
            catch (PaymentGateway.CodedException e) {
                throw new InPayRetailException(e);
            }
        }

        public void Interrupt()
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                try {  obj.Interrupt(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void Refund(String transactionId, String refundAmount)
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                // The transaction id and refund amount are passed through unchanged.
                try {  obj.SubmitRefund(transactionId, refundAmount); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void ResetSpecialFields()
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                // Forwards to the gateway's ResetAndProcess; this class does not touch the special
                // fields itself.
                try {  obj.ResetAndProcess(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void Sale()
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                try {  obj.SubmitSale(); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        public void VoidTransaction(String transactionId)
        {
            if (rtk_pass == false)
            {
                LicenseHelper.O(25, typeof(Retail), rtk);
                rtk_pass = true;
            }
                // The transaction to void is identified only by the id passed in.
                try {  obj.SubmitVoid(transactionId); }
                catch (PaymentGateway.CodedException e) {
                    throw new InPayRetailException(e);
                }
        }

        #endregion

    }

} // nsoftware.InPay namespace
