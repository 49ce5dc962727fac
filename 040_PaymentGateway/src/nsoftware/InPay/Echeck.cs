/*
 * Exposes an electronic check payment client as an ASP.NET control by forwarding nearly all work
 * to an IbizPaymentGateway held in obj. The constructor creates that object with this control and
 * a fresh sync object, seeds its fields with empty strings, zeros, test mode off and a 30-second
 * timeout, then settles licensing through one of four branches. Properties wrap or unwrap the
 * gateway's values and turn its CodedException into InPayEcheckException, except SpecialFields,
 * which throws InPayException. The operations from AddSpecialField to VoidTransaction make one
 * guarded license call before their first use. EcheckExtraValues is the LicenseProvider that
 * LicenseManager.Validate consults, and AboutEcheckTypeEditor backs the About property in the
 * designer.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Security;
using System.Runtime.Versioning;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using PaymentGateway;

namespace nsoftware.InPay
{
  /**
   * The ECheck component is used to send electronic check payment requests.
   */
  [DefaultEvent("OnSSLStatus")]
  [LicenseProvider(typeof(EcheckExtraValues))]
  public class Echeck : System.Web.UI.Control, IClientErrorEvents, IStatusEvents2
  {
    /// <summary>
    /// Static key for LicenseManager.LockContext and UnlockContext, so the constructor's runtime
    /// branch locks and unlocks the process-wide license context with the same object.
    /// </summary>
    static readonly object licenseManagerLock = new object();
    /// <summary>
    /// Override consulted before HttpContext.Current; while it stays null, GetHttpContext falls
    /// back to the current request context.
    /// </summary>
    static object httpCtx = null;
    /// <summary>
    /// Gateway object that every property and operation delegates to; it is created in the
    /// constructor and receives this control and syncObj.
    /// </summary>
    IbizPaymentGateway obj;
    object syncObj;
    /// <summary>
    /// Key returned by RuntimeLicense; it is filled from the constructor argument, the
    /// RuntimeLicense setter, or EcheckExtraValues when a saved runtime key is found.
    /// </summary>
    private string rtk;
    public delegate void OnErrorHandler(object sender, EcheckErrorEventArgs e);
    public delegate void OnSSLServerAuthenticationHandler(object sender, EcheckSSLServerAuthenticationEventArgs e);
    public delegate void OnSSLStatusHandler(object sender, EcheckSSLStatusEventArgs e);
    /// <summary>
    /// Markup for Render: {0} receives the control's ToString text, {1} its ID, and {2} the about
    /// line.
    /// </summary>
    static string aspxRenderTemplate = "<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";
    /// <summary>
    /// License obtained from LicenseManager.Validate in the constructor's final branch; MyDispose
    /// releases it.
    /// </summary>
    System.ComponentModel.License lob;
    /// <summary>
    /// Backing delegates for the three events; each is null while it has no subscribers, and the
    /// Fire methods return early in that case.
    /// </summary>
    private OnErrorHandler errorHandler;
    private OnSSLServerAuthenticationHandler sslServerAuthenticationHandler;
    private OnSSLStatusHandler sslStatusHandler;
    
        static object  GetHttpContextBase() 
        {
          return System.Web.HttpContext.Current;
        }
            
        /// <summary>
        /// Prefers the static override, otherwise the current request context; any exception while
        /// reading it yields null, which the constructor treats as not running inside a web
        /// request.
        /// </summary>
        static object GetHttpContext() {
            try {
                return httpCtx != null ? httpCtx : GetHttpContextBase();
            }
            catch {
                return null;
            }
        }

    /**
     * Creates an instance of the component.
     */
    public Echeck() : this(null, null) {}

    /**
     * Creates an instance of the component.
     */
    public Echeck(string rtk) : this(null, rtk) {}

    /**
     * Creates an instance of the component.
     */
    public Echeck(System.ComponentModel.IContainer container) : this(container, null) {}

    /// <summary>
    /// Records that licensing has been handled. Each public operation checks it and, while it is
    /// false, calls LicenseHelper.O with rtk first, then sets it so later operations skip that
    /// call.
    /// </summary>
    bool rtk_pass = false;
    /**
     * Creates an instance of the component.
     */
    public Echeck(System.ComponentModel.IContainer container, string rtk) {
      // A supplied container takes this control, so disposing the container disposes the control
      // as well.
      if (container != null) container.Add(this);
      try
      {
        // The same syncObj is handed to the gateway object, and the SyncRoot property reads its
        // value back through that object.
        syncObj = new object();
        obj = new IbizPaymentGateway(this, syncObj);
        // Seeds the gateway with the starting values the properties report; the 30 passed to
        // SetTimeoutSeconds matches Timeout's DefaultValue(30). If any setter throws
        // CodedException, the setters after it are skipped and construction continues to
        // licensing.
        obj.SetCheckNumber("");
        obj.SetCompanyName("");
        obj.SetGatewayNumber(0);
        obj.SetGatewayUrl("");
        obj.SetInvoiceNumber("");
        obj.SetLicenseDOB("");
        obj.SetDriverLicenseNumber("");
        obj.SetDriverLicenseState("");
        obj.SetMerchantLogin("");
        obj.SetMerchantPassword("");
        obj.SetPaymentType(0);
        obj.SetTaxId("");
        obj.SetTestMode(false);
        obj.SetTimeoutSeconds(30);
        obj.SetTransactionAmount("");
        obj.SetTransactionDescription("");
        obj.SetTransactionId("");
      } catch (CodedException e) {}

      // Licensing takes the first branch that applies. A true ChannelState.E result marks it done
      // at once. Otherwise an explicit key is stored and passed on. Otherwise, inside a web
      // request at runtime, validation runs under a substituted context. Otherwise standard
      // validation runs, and a LicenseException from it leaves the constructor.
      if (ChannelState.E())
      {
        rtk_pass = true;
      }
      else if (rtk != null)
      {
         // Storing the explicit key lets RuntimeLicense return it without calling LicenseHelper.x;
         // the same key goes to LicenseHelper.O with the value 30 used throughout this file.
         this.rtk = rtk;
         LicenseHelper.O(30, typeof(Echeck), rtk);
         rtk_pass = true;
      }
      else if (GetHttpContext() != null && System.ComponentModel.LicenseManager.CurrentContext.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime)
      {
        // Locks on the LicenseManager type so two constructors running at once cannot interleave
        // their swaps of the shared CurrentContext.
        lock (typeof(System.ComponentModel.LicenseManager)) {
          // The caller's context is saved so the finally block can restore it whatever validation
          // does.
          System.ComponentModel.LicenseContext saveContext = System.ComponentModel.LicenseManager.CurrentContext;
          try {
            // Validation runs under a RuntimeLicenseContext. Any exception from this block is
            // swallowed, and rtk_pass stays false, so the first operation makes the license call.
            System.ComponentModel.LicenseManager.CurrentContext = new RuntimeLicenseContext();
            // While locked, LicenseManager rejects changes to CurrentContext from code that does
            // not hold licenseManagerLock, which keeps the substituted context in place during
            // Validate.
            System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
            System.ComponentModel.LicenseManager.Validate(typeof(Echeck), this);
          } catch (Exception e) {}
          finally {
            // Unlocks before restoring, because assigning CurrentContext while the context is
            // locked throws.
            System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
            System.ComponentModel.LicenseManager.CurrentContext = saveContext;
          }
        }
      }
      else
      {
        // The license is kept in lob for disposal; rtk_pass stays false, so the first operation
        // still makes the license call.
        lob = System.ComponentModel.LicenseManager.Validate(typeof(Echeck), this);
      }
    }
    
        /// <summary>
        /// Releases the license and the gateway object. lob is set to null so a second call does
        /// not dispose it again, while obj is left in place and is disposed on each call.
        /// </summary>
        void MyDispose()
        {
            if (lob != null) { lob.Dispose(); lob = null; }

            if (obj != null) obj.Dispose();
        }

    /**
     * Runtime license key (derived automatically from the development license).
     */
    [DefaultValue("")]
    [Browsable(false)]
    [Category("ECheck")]
    [Description("Runtime license key (derived automatically from the development license).")]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public string RuntimeLicense {
      get {
        // A non-empty stored key is returned as it is.
        if (rtk != null && rtk.Length > 0) return rtk;
        else
        {
          try {
            int dtClassic = 0;
            // Without a stored key, asks LicenseHelper.x for one and caches the result in rtk. An
            // exception leaves rtk unchanged, the dtClassic result is not used, and a missing key
            // reads as "" rather than null.
            rtk = LicenseHelper.x(30, typeof(Echeck), ref dtClassic);
          } catch(Exception e) {
          }
          return rtk != null ? rtk : "";
        }
      }
      set {
        // Null and empty values are ignored. A value of "-" is first stored, since its length is
        // 1, and then cleared, so the next get asks LicenseHelper.x again.
        if(value != null && value.Length > 0) rtk = value;
        if(value == "-") rtk = null;
      }
    }

        /// <summary>
        /// MyDispose runs inside try so base.Dispose still runs if disposing the license or the
        /// gateway throws.
        /// </summary>
        public override void Dispose() {
            try {
                MyDispose();
            }
            finally {
              base.Dispose();
            }
        }
    
        /// <summary>
        /// Writes the labelled box only when no request context exists, as in a designer; during a
        /// real request the control renders nothing.
        /// </summary>
        protected override void Render(System.Web.UI.HtmlTextWriter output)
        {
          if (System.Web.HttpContext.Current == null) {
            output.Write(String.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from nsoftware - <a href='http://www.nsoftware.example/'>www.nsoftware.example</a>."));
          }
        }

    /// <summary>
    /// Information about the component. Click to visit the product web page.
    /// </summary>
    [ParenthesizePropertyName(true)]
    [DefaultValue("E-Payment Integrator V6 - www.nsoftware.example")]
    [Editor(typeof(AboutEcheckTypeEditor), typeof(UITypeEditor))]
    [Description("Information about the component. Click to visit the product web page.")]
    public string About {
      // The value is fixed, and the empty setter lets the designer assign to the property without
      // effect.
      get {
        return "E-Payment Integrator V6 [Build 6083]";
      }
      set {  
      }
    }

    /// <summary>
    /// Information about errors during data delivery.
    /// </summary>
    [Description("Information about errors during data delivery.")]
    public event OnErrorHandler OnError {
      // Synchronized accessors lock on the instance, so concurrent subscribes and unsubscribes
      // cannot lose a handler from the combined delegate.
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        errorHandler += value;
      }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        errorHandler -= value;
      }
    }

    /// <summary>
    /// Fired after the server presents its certificate to the client.
    /// </summary>
    [Description("Fired after the server presents its certificate to the client.")]
    public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        sslServerAuthenticationHandler += value;
      }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        sslServerAuthenticationHandler -= value;
      }
    }

    /// <summary>
    /// Shows the progress of the secure connection.
    /// </summary>
    [Description("Shows the progress of the secure connection.")]
    public event OnSSLStatusHandler OnSSLStatus {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {
        sslStatusHandler += value;
      }
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {
        sslStatusHandler -= value;
      }
    }

    /// <summary>
    /// Gets or sets an object that can be used to synchronize access to this component.
    /// </summary>
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Description("Gets or sets an object that can be used to synchronize access to this component.")]
    public object SyncRoot {
      get {
        // Both accessors forward to the gateway object through casts; this control keeps no copy
        // of the value.
        return ((ChannelState)obj).GetSyncRoot();
      }
      set {
        ((ChannelBase)obj).SetSyncRoot(value);
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireError(int errorCode, string description)
    {
      // Returns before building event args when nobody listens. Otherwise the args carry the
      // gateway's current charset together with the code and description.
      if (errorHandler == null) return;
      EcheckErrorEventArgs e = new EcheckErrorEventArgs();
      e.Charset = obj.GetCharset();
      e._ErrorCode = errorCode;
      e._Description = description;
      try 
      {
        // An exception from a subscriber becomes a CodedException with code -1 and an "External
        // application error: " prefix, and is passed to the gateway's ReportError instead of being
        // thrown back. OnError is not raised a second time from here.
        errorHandler(this, e);
      } 
      catch(Exception ex) 
      {
        CodedException se = new CodedException(ex, -1, "External application error: " + ex.Message);
        obj.ReportError(se);
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept)
    {
      // accept is a one-element array that acts as an in/out flag. Its first element seeds
      // e._Accept, and the handler's final choice is copied back afterwards. With no subscriber
      // the method returns early and accept[0] keeps the caller's value.
      if (sslServerAuthenticationHandler == null) return;
      EcheckSSLServerAuthenticationEventArgs e = new EcheckSSLServerAuthenticationEventArgs();
      e.Charset = obj.GetCharset();
      e._CertEncodedB = certEncoded;
      e._CertSubject = certSubject;
      e._CertIssuer = certIssuer;
      e._Status = status;
      e._Accept = accept[0];

      try 
      {
        sslServerAuthenticationHandler(this, e);
      } 
      catch(Exception ex) 
      {
        CodedException se = new CodedException(ex, -1, "External application error: " + ex.Message);
        // A subscriber exception is first raised through OnError, with the wrapped code and
        // description but no charset, and then reported to the gateway. An exception thrown by the
        // OnError handler here is not caught.
        if (errorHandler != null)
        {
          EcheckErrorEventArgs errorEvent = new EcheckErrorEventArgs();
          errorEvent._ErrorCode = se.ErrorCode();
          errorEvent._Description = se.GetDescription();
          errorHandler(this, errorEvent);
        }
        obj.ReportError(se);
      }
      // The copy-back runs after the catch as well, so a value the handler set before throwing
      // still reaches the caller.
      accept[0] = e._Accept;
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireSSLStatus(string message)
    {
      // Follows the same pattern as FireSSLServerAuthentication without the accept flag: the
      // message goes to the handler, and a handler exception is raised through OnError and then
      // reported to the gateway.
      if (sslStatusHandler == null) return;
      EcheckSSLStatusEventArgs e = new EcheckSSLStatusEventArgs();
      e.Charset = obj.GetCharset();
      e._Message = message;

      try 
      {
        sslStatusHandler(this, e);
      } 
      catch(Exception ex) 
      {
        CodedException se = new CodedException(ex, -1, "External application error: " + ex.Message);
        if (errorHandler != null)
        {
          EcheckErrorEventArgs errorEvent = new EcheckErrorEventArgs();
          errorEvent._ErrorCode = se.ErrorCode();
          errorEvent._Description = se.GetDescription();
          errorHandler(this, errorEvent);
        }
        obj.ReportError(se);
      }
    }

    /**
     * Bank account and routing information for an electronic check transaction.
     */
    [Category("ECheck")]
    [Description("Bank account and routing information for an electronic check transaction.")]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public EPBank Bank {
      get {
        try
        {
          // Each read builds a new EPBank around the gateway's AccountInfo, so two reads give
          // different wrapper objects. A null account reads as null, and assigning null passes
          // null to the gateway.
          AccountInfo retVal = obj.BankAccount();
          return retVal != null ? new EPBank(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
      set {
        try
        {
          obj.SetBankAccount(value != null ? value.Unwrap() : null);
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
        }
    }
    /// <summary>
    /// The designer serializes Bank only when it is non-null. This check runs the getter, so a
    /// gateway error surfaces here as InPayEcheckException.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeBank() {
      return Bank != null;
    }

    /**
     * Contains the customer's name, address, and other identifying information.
     */
    [Category("ECheck")]
    [Description("Contains the customer's name, address, and other identifying information.")]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    [Browsable(false)]
    public EPCustomer Customer {
      get {
        try
        {
          // Follows the same wrap-on-read and unwrap-on-write pattern as Bank, using the gateway's
          // billing address aggregate.
          CustomerAggregate retVal = obj.BillingAddress();
          return retVal != null ? new EPCustomer(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
      set {
        try
        {
          obj.SetBillingAddress(value != null ? value.Unwrap() : null);
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
        }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeCustomer() {
      return Customer != null;
    }

    /**
     * A set of properties related to proxy access.
     */
    [Category("ECheck")]
    [Description("A set of properties related to proxy access.")]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    [Browsable(true)]
    public Proxy Proxy {
      get {
        try
        {
          // Proxy is visible in the property grid and serialized by content, unlike Bank and
          // Customer. It uses the same wrapping pattern.
          ProxySettings retVal = obj.GetProxy();
          return retVal != null ? new Proxy(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
      set {
        try
        {
          obj.SetProxy(value != null ? value.Unwrap() : null);
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
        }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeProxy() {
      return Proxy != null;
    }

    /**
     * Contains the response to the authorization.
     */
    [Category("ECheck")]
    [Description("Contains the response to the authorization.")]
    [ReadOnly(true)]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public EPResponse Response {
      get {
        try
        {
          // Read-only wrapper over the gateway's last payment data; it is null when the gateway
          // holds none.
          PaymentData retVal = obj.Response();
          return retVal != null ? new EPResponse(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeResponse() {
      // Response is never serialized, because the gateway fills it from a transaction rather than
      // from configuration.
      return false;
    }

    /**
     * A list of additional fields to send in the request.
     */
    [Category("ECheck")]
    [Description("A list of additional fields to send in the request.")]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public EPSpecialFieldList SpecialFields {
      get {
        try
        {
          // Returns a new wrapper over the gateway's special-field collection on each read. Errors
          // here become InPayException rather than InPayEcheckException.
          return new EPSpecialFieldList(obj.GetSpecialFields(), false);
        } catch (CodedException e) {
          throw new InPayException((CodedException)e);
        }
      }
    }

    /**
     * Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.
     */
    [Category("ECheck")]
    [Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.")]
    [Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    [Browsable(true)]
    public Certificate SSLAcceptServerCert {
      get {
        try
        {
          // The certificate properties share the wrapping pattern, with Certificate over
          // Certificate2. Null means no certificate is set.
          Certificate2 retVal = obj.GetSslAcceptServerCertificate();
          return retVal != null ? new Certificate(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
      set {
        try
        {
          obj.SetSslAcceptServerCertificate(value != null ? value.Unwrap() : null);
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
        }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeSSLAcceptServerCert() {
      return SSLAcceptServerCert != null;
    }

    /**
     * The certificate to be used during SSL negotiation.
     */
    [Category("ECheck")]
    [Description("The certificate to be used during SSL negotiation.")]
    [Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    [Browsable(true)]
    public Certificate SSLCert {
      get {
        try
        {
          Certificate2 retVal = obj.GetSslCertificate();
          return retVal != null ? new Certificate(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
      set {
        try
        {
          obj.SetSslCertificate(value != null ? value.Unwrap() : null);
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
        }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeSSLCert() {
      return SSLCert != null;
    }

    /**
     * The server certificate for the last established connection.
     */
    [Category("ECheck")]
    [Description("The server certificate for the last established connection.")]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    [ReadOnly(true)]
    [Browsable(true)]
    public Certificate SSLServerCert {
      get {
        try
        {
          Certificate2 retVal = obj.GetSslServerCertificate();
          // Reflects the certificate from the last connection that was established, so it is
          // read-only and never serialized.
          return retVal != null ? new Certificate(retVal) : null;
        } catch (CodedException e) {
          throw new InPayEcheckException(e);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    bool ShouldSerializeSSLServerCert() {
      return false;
    }

    /**
     * Indicates the check number to use for a transaction.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Indicates the check number to use for a transaction.")]
    [Browsable(true)]
    public string CheckNumber {
      get {
        try
        {
          // The scalar properties pass values straight to the gateway; converting CodedException
          // is the only work this layer adds.
          return obj.CheckNumber();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetCheckNumber(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * The Company Name.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("The Company Name.")]
    [Browsable(true)]
    public string CompanyName {
      get {
        try
        {
          return obj.CompanyName();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetCompanyName(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Gateway to process transactions with.
     */
    [Category("ECheck")]
    [Description("Gateway to process transactions with.")]
    [DefaultValue(InPay.EcheckGateways.gwNoGateway)]
    [Browsable(true)]
    public EcheckGateways Gateway {
      get {
        try
        {
          // Converts between the enum and the gateway's integer with plain casts, so an integer
          // the enum does not name passes through unchanged in either direction.
          return (EcheckGateways)obj.GatewayType();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetGatewayNumber((int)value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Default URL for a specific Gateway .
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Default URL for a specific Gateway .")]
    [Browsable(true)]
    public string GatewayURL {
      get {
        try
        {
          return obj.GetGatewayUrl();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetGatewayUrl(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Merchant-generated invoice number.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Merchant-generated invoice number.")]
    [Browsable(true)]
    public string InvoiceNumber {
      get {
        try
        {
          return obj.InvoiceNumber();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetInvoiceNumber(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Customer's Date of Birth as indicated on his driver's license.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Customer's Date of Birth as indicated on his driver's license.")]
    [Browsable(true)]
    public string LicenseDOB {
      get {
        try
        {
          return obj.LicenseDOB();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetLicenseDOB(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Customer's drivers license number.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Customer's drivers license number.")]
    [Browsable(true)]
    public string LicenseNumber {
      get {
        try
        {
          return obj.DriverLicenseNumber();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetDriverLicenseNumber(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * State in which customer's drivers license was issued.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("State in which customer's drivers license was issued.")]
    [Browsable(true)]
    public string LicenseState {
      get {
        try
        {
          return obj.DriverLicenseState();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetDriverLicenseState(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Merchant's Gateway login.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Merchant's Gateway login.")]
    [Browsable(true)]
    public string MerchantLogin {
      get {
        try
        {
          return obj.GetMerchantLogin();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetMerchantLogin(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Merchant's Gateway password.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Merchant's Gateway password.")]
    [Browsable(true)]
    public string MerchantPassword {
      get {
        try
        {
          return obj.GetMerchantPassword();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetMerchantPassword(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * The type of check payment request (commonly referred to as SEC Code).
     */
    [DefaultValue(InPay.EcheckPaymentTypes.ptWEB)]
    [Category("ECheck")]
    [Description("The type of check payment request (commonly referred to as SEC Code).")]
    [Browsable(true)]
    public EcheckPaymentTypes PaymentType {
      get {
        try
        {
          // Uses the same plain casts as Gateway, here between EcheckPaymentTypes and the
          // gateway's integer payment type.
          return (EcheckPaymentTypes)obj.PaymentType();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetPaymentType((int)value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Company's Tax Id or a Customer's Social Security Number.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Company's Tax Id or a Customer's Social Security Number.")]
    [Browsable(true)]
    public string TaxId {
      get {
        try
        {
          return obj.TaxId();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetTaxId(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Turns test mode on and off for transactions sent to the current Gateway .
     */
    [DefaultValue(false)]
    [Category("ECheck")]
    [Description("Turns test mode on and off for transactions sent to the current Gateway .")]
    [Browsable(true)]
    public bool TestMode {
      get {
        try
        {
          return obj.TestMode();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetTestMode(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * A timeout for the component.
     */
    [DefaultValue(30)]
    [Category("ECheck")]
    [Description("A timeout for the component.")]
    [Browsable(true)]
    public int Timeout {
      get {
        try
        {
          // Reads through ITimeoutProvider.GetTimeout but writes through SetTimeoutSeconds, so the
          // value is in seconds; the constructor starts it at 30.
          return ((ITimeoutProvider)obj).GetTimeout();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetTimeoutSeconds(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Purchase amount for an authorization or retry transaction. Not used for reversals.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Purchase amount for an authorization or retry transaction. Not used for reversals.")]
    [Browsable(true)]
    public string TransactionAmount {
      get {
        try
        {
          return obj.TransactionAmount();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetTransactionAmount(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Description of goods purchased.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Description of goods purchased.")]
    [Browsable(true)]
    public string TransactionDesc {
      get {
        try
        {
          return obj.TransactionDescription();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetTransactionDescription(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }

    /**
     * Merchant-generated transaction Id used for all transactions.
     */
    [DefaultValue("")]
    [Category("ECheck")]
    [Description("Merchant-generated transaction Id used for all transactions.")]
    [Browsable(true)]
    public string TransactionId {
      get {
        try
        {
          return obj.TransactionId();
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
      set {
        try
        {
          obj.SetTransactionId(value);
        } catch (CodedException e) {
          throw new InPayEcheckException((CodedException)e);
        }
      }
    }


    /**
     * Adds an arbitrary key/value pair to the request.
     */
    public void AddSpecialField(string name, string val){
      // Makes the one-time license call when neither the constructor nor an earlier operation has
      // done so, then adds the field to the gateway's request.
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        obj.AddSpecialField(name, val);
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Primary Echeck entry point. Authorizes a purchase.
     */
    public void Authorize(){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        // The gateway builds and sends the authorization, and any CodedException from that work
        // reaches the caller as InPayEcheckException.
        obj.Authorize();
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Sets or retrieves a configuration setting.
     */
    public string Config(string configurationString) {
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      // The exact, case-sensitive string "NodeID" is answered locally from NodeIdentity.D without
      // reaching the gateway; every other string goes to the gateway's Config.
      if (configurationString == "NodeID") {
        return NodeIdentity.D();
      }
      try
      {
        return ((ChannelState)obj).Config(configurationString);
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Adds to the amount of a previous transaction to account for a tip or adjust based tax.
     */
    public void Credit(string transactionId, string creditAmount){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        // Passes the earlier transaction's id and the amount through unchanged; both are strings,
        // and the gateway interprets them.
        obj.Credit(transactionId, creditAmount);
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Gets the value of a field returned in a transaction response.
     */
    public string GetResponseVar(string name){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        // Looks the field up by name through the gateway's GetProperty, which reads from the last
        // response the gateway holds.
        return obj.GetProperty(name);
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Interrupt the current method.
     */
    public void Interrupt(){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        ((FormRequest)obj).SendUrlEncoded();
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Resets the component.
     */
    public void Reset(){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        // Passes the reset to the gateway's ResetState. Licensing state in this control, rtk and
        // rtk_pass, is left as it was.
        obj.ResetState();
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Resets the value of all currently defined special fields.
     */
    public void ResetSpecialFields(){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        // Clears the values of the fields added through AddSpecialField by delegating to the
        // gateway.
        obj.ResetSpecialFields();
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    /**
     * Voids a previously authorized transaction.
     */
    public void VoidTransaction(string transactionId){
      if (!rtk_pass) {
        LicenseHelper.O(30, typeof(Echeck), rtk);
        rtk_pass = true;
      }
      try
      {
        // Sends the void for the given transaction id through the gateway.
        obj.VoidTransaction(transactionId);
      } catch (CodedException e) {
        throw new InPayEcheckException((CodedException)e);
      }
    }

    
  }

  /**
   * Provides license data to the development environment.
   */
  sealed class EcheckExtraValues : LicenseProvider
  {
      public EcheckExtraValues() : base() {}

      /// <summary>
      /// A null context yields no license. At runtime a key saved in the context becomes the
      /// license and is also copied into the instance's RuntimeLicense; the instance must be an
      /// Echeck, or the cast throws. Otherwise a key from LicenseHelper.x is saved into the
      /// context. In that fallback a ByteLicense with null data is returned even when no key was
      /// found, so Validate does not throw.
      /// </summary>
      public override System.ComponentModel.License GetLicense(System.ComponentModel.LicenseContext context, Type type, object instance, bool allowExceptions) {
        int dtClassic = 0;
        ByteLicense retVal = null;
        if (null == context)
        {
          return null;
        }
        if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
            string key = null;

            // SecurityException and UriFormatException while reading the saved key are treated as
            // no key, which sends the method to the LicenseHelper.x branch.
            try {
                key = context.GetSavedLicenseKey(type, null);
            } catch (SecurityException) {
            } catch (UriFormatException) {
            }
            if (key != null) {
                // The key is encoded with Encoding.Default and ends in a single NUL terminator, so
                // "abc" becomes four bytes.
                retVal = new ByteLicense(System.Text.Encoding.Default.GetBytes(key + "\0"));
                Echeck obI = (Echeck)instance;
                obI.RuntimeLicense = key;
            }
            if (retVal != null) {
                return retVal;
            }
        }

        if (retVal == null) {
              string key = null;
              try
              {
                  key = LicenseHelper.x(30, type, ref dtClassic);
              }
              catch (Exception ex)
              {
              }
              if (key != null)
              {
                  // Saving the key in the context lets a later runtime GetSavedLicenseKey for this
                  // type return it. Exceptions from LicenseHelper.x are swallowed, and a null key
                  // is not saved.
                  context.SetSavedLicenseKey(type, key);
              }
        }
        return new ByteLicense(null);
    }
  }

  /// <summary>
  /// Designer editor attached to the About property through its Editor attribute.
  /// </summary>
  [ComVisible(false)]
  public class AboutEcheckTypeEditor  : TypeEditorBase
  {

    public AboutEcheckTypeEditor() : base()
    {
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      // Forwards the designer call to the base class's E with the value 30, the same number this
      // file passes to LicenseHelper.
      return E(30, context, provider, value);
    }
  }
}
