/*
 * Runs recurring-billing subscription requests as a web server control that forwards everything to
 * a backing GatewayClient. The constructor seeds that client with defaults (gateway 0, payment
 * type 0, empty strings, test mode off, 30-second timeout) and then settles licensing. Aggregate
 * properties wrap the client's inner objects in public wrapper types on read and unwrap them on
 * write, with null passing through both ways. Subscription operations validate the stored key
 * once, if the constructor did not, before forwarding. The client calls back FireError,
 * FireSSLServerAuthentication and FireSSLStatus to raise events. Each CodedException surfaces as
 * InPayRecurringbillingException, except from the SpecialFields getter, which throws
 * InPayException.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Web.UI;
using nsoftware.InPay;
using PaymentGateway;

namespace nsoftware.InPay{
/// <summary>
/// FireError fills these values; the SSL firing methods also fill them when one of their handlers
/// throws. Because the backing fields are public, any code can also overwrite them.
/// </summary>
public class RecurringbillingErrorEventArgs : System.EventArgs {

  /// <summary>
  /// Set from the client's charset in FireError; error args built inside the SSL firing methods
  /// leave it null.
  /// </summary>
  internal string _Charset;
  public string Charset {
    get {
      return _Charset;
    }
  }

  public int _ErrorCode;
  public int ErrorCode {
    get {
      return _ErrorCode;
    }
  }
  public string _Description;
  public string Description {
    get {
      return _Description;
    }
  }
}

/// <summary>
/// Accept is the only writable member; FireSSLServerAuthentication copies it back into the caller's
/// array after the handlers run.
/// </summary>
public class RecurringbillingSSLServerAuthenticationEventArgs : System.EventArgs {

  internal string _Charset;
  public string Charset {
    get {
      return _Charset;
    }
  }

  /// <summary>
  /// Holds the byte array the client passed in, the same reference, so changes to it are visible to
  /// the caller.
  /// </summary>
  public byte[] _CertEncodedB;
  public byte[] CertEncoded {
    get {
      return _CertEncodedB;
    }
  }
  public string _CertSubject;
  public string CertSubject {
    get {
      return _CertSubject;
    }
  }
  public string _CertIssuer;
  public string CertIssuer {
    get {
      return _CertIssuer;
    }
  }
  public string _Status;
  public string Status {
    get {
      return _Status;
    }
  }
  /// <summary>
  /// Starts as the caller's accept[0], so a handler that leaves Accept alone keeps the client's own
  /// decision.
  /// </summary>
  public bool _Accept;
  public bool Accept {
    get {
      return _Accept;
    }
    set {
      _Accept = value;
    }
  }
}

public class RecurringbillingSSLStatusEventArgs : System.EventArgs {

  internal string _Charset;
  public string Charset {
    get {
      return _Charset;
    }
  }

  public string _Message;
  public string Message {
    get {
      return _Message;
    }
  }
}

/// <summary>
/// Passed to SetECheckPaymentType as its int value; ptWEB = 0 matches both the constructor seed and
/// the property's DefaultValue.
/// </summary>
public enum RecurringbillingECheckPaymentTypes { ptWEB = 0, ptCCD = 1, ptPPD = 2 } ;

/// <summary>
/// Passed to SetGatewayNumber as its int value; gwNoGateway = 0 is what the constructor seeds.
/// </summary>
public enum RecurringbillingGateways { gwNoGateway = 0, gwAuthorizeNet = 1, gwBoleto = 2, gwBridgePAY = 3, gwBucki = 4, gwCard1 = 5,     gwCBA = 6, gwCSI = 7, gwDeltaPay = 8, gwElavon = 9, gwECHO = 10, gwGateNet = 11,     gwHSBC = 12, gwIntelliPAY = 13, gwIPPAY = 14, gwiTransact = 15, gwiTransactv3 = 16, gwiTransactCurrency = 17,     gwIXOLIT = 18, gwMaverickGateway = 19, gwMcGinnIS = 20, gwMerchOne = 21, gwMerchantPartners = 22, gwMicropayment = 23,     gwLitle = 24, gwMultiCards = 25, gwNSoftware = 26, gwOmniPayment = 27, gwOmniXYZ = 28, gwPayFuse = 29,     gwPayPalHSS = 30, gwPayPalManager = 31, gwPayPalPayflowLink = 32, gwPayPalPro = 33, gwPayTrace = 34, gwPlugnPay = 35,     gwQBMS = 36, gwSECPay = 37, gwShift4 = 38, gwSterling = 39, gwSagePay = 40, gwTotal = 41,     gwTPage = 42, gwTxKey = 43, gwTransactionCentral = 44, gwTranSafe = 45, gwUSAePay = 46, gwVantivWebV2 = 47,     gwUSIO = 48, gwVantiv = 49, gwVeriCharge = 50  } ;

/// <summary>
/// LicenseManager.Validate calls in the constructor consult the provider type named here.
/// </summary>
[LicenseProvider(typeof(RecurringbillingExtraValues))]

[DefaultEvent("OnSSLStatus")]
public class Recurringbilling : System.Web.UI.Control, IProxyErrorEvents, IStatusEvents2 {    private static readonly object licenseManagerLock = new object();

    /// <summary>
    /// When non-null, GetHttpContext returns it in place of HttpContext.Current.
    /// </summary>
    private static object httpCtx = null;
    
    private static object GetHttpContextBase()
    {
      return System.Web.HttpContext.Current;
    }
    
    /// <summary>
    /// Any exception while reading the context yields null, which sends the constructor down the
    /// non-web licensing branch.
    /// </summary>
    private static object GetHttpContext()
    {
      try
      {
        return httpCtx ?? GetHttpContextBase();
      }
      catch
      {
        return null;
      }
    }

    #region RecurringbillingErrorEventHandler
    public delegate void OnErrorHandler(object sender, RecurringbillingErrorEventArgs e);
    #endregion

    #region RecurringbillingSSLServerAuthenticationEventHandler
    /// <summary>
    /// The client reports the server certificate through FireSSLServerAuthentication, which uses
    /// this delegate, and reads the accept decision back from the array.
    /// </summary>
    public delegate void OnSSLServerAuthenticationHandler(object sender, RecurringbillingSSLServerAuthenticationEventArgs e);
    #endregion

    #region RecurringbillingSSLStatusEventHandler
    public delegate void OnSSLStatusHandler(object sender, RecurringbillingSSLStatusEventArgs e);
    #endregion

    // private members

    private GatewayClient obj;
    /// <summary>
    /// Handed to GatewayClient at construction; SyncRoot reads and replaces the lock object through
    /// the client.
    /// </summary>
    private object syncObj;
    /// <summary>
    /// Runtime key, set by the constructor argument, the RuntimeLicense setter or the license
    /// provider.
    /// </summary>
    private string rtk;
    /// <summary>
    /// License from the non-web LicenseManager.Validate path; MyDispose disposes it.
    /// </summary>
    private System.ComponentModel.License lob;

    // event declarations

    private OnErrorHandler errorHandler = null;
    /// <summary>
    /// Synchronized accessors lock on this instance, so concurrent += and -= on the same event
    /// cannot drop a handler.
    /// </summary>
    [
    Description("Information about errors during data delivery.")
    ]
    public event OnErrorHandler OnError {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {errorHandler += value;}
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {errorHandler -= value;}
    }

    /// <summary>
    /// While this is null, FireSSLServerAuthentication does nothing, and accept[0] keeps the
    /// client's value.
    /// </summary>
    private OnSSLServerAuthenticationHandler sslServerAuthenticationHandler = null;
    [
    Description("Fired after the server presents its certificate to the client.")
    ]
    public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {sslServerAuthenticationHandler += value;}
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {sslServerAuthenticationHandler -= value;}
    }

    private OnSSLStatusHandler sslStatusHandler = null;
    [
    Description("Shows the progress of the secure connection.")
    ]
    public event OnSSLStatusHandler OnSSLStatus {
      [MethodImpl(MethodImplOptions.Synchronized)]
      add {sslStatusHandler += value;}
      [MethodImpl(MethodImplOptions.Synchronized)]
      remove {sslStatusHandler -= value;}
    }

    // default constructor

    public Recurringbilling():this(null, null) {
    }

    public Recurringbilling(string rtk):this(null, rtk) {
    }

    public Recurringbilling(System.ComponentModel.IContainer container):this(container, null) {
    }

    private bool rtk_pass = false;
    /// <summary>
    /// Steps run in this order: add to the container, create and seed the client, then license. An
    /// explicit key is checked immediately through LicenseHelper.O, and its exceptions leave the
    /// constructor.
    /// </summary>
    public Recurringbilling(System.ComponentModel.IContainer container, string rtk)
        :base() {

      if (container != null) {
        container.Add(this);
      }

      // A CodedException while seeding is swallowed, so obj can be null or partly seeded;
      // MyDispose guards against null.
      try {
        this.syncObj = new object();
        this.obj = new GatewayClient(this, this.syncObj);
        this.obj.SetECheckPaymentType(0);
        this.obj.SetGatewayNumber(0);
        this.obj.SetGatewayUrl("");
        this.obj.SetInvoiceNumber("");
        this.obj.SetMerchantLogin("");
        this.obj.SetMerchantPassword("");
        this.obj.SetSubscriptionDesc("");
        this.obj.SetSubscriptionName("");
        this.obj.SetTestMode(false);
        // Seeds 30 to match Timeout's DefaultValue(30), so the designer does not serialize an
        // unchanged timeout.
        this.obj.SetTimeoutSeconds(30);
        this.obj.SetTransactionId("");
      } catch (CodedException e) {}
      // When ChannelState.E() returns true, no license check runs here or later.
      if (ChannelState.E()) {
        rtk_pass = true;
      } else {

        if (rtk != null) {
          this.rtk = rtk;
          // rtk_pass is set only after LicenseHelper.O returns, so an exception leaves the flag
          // false.
          LicenseHelper.O(27, typeof(Recurringbilling), rtk);
          rtk_pass = true;
        }
        else {
          // Web runtime path: installs a RuntimeLicenseContext while LicenseManager is locked,
          // swallows any validation exception, and restores the caller's context in finally. On
          // failure rtk_pass stays false.
          if (GetHttpContext() != null && System.ComponentModel.LicenseManager.CurrentContext.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
            // CurrentContext is process-wide, so the swap and the restore are serialized on the
            // LicenseManager type.
            lock (typeof(System.ComponentModel.LicenseManager)) {
              System.ComponentModel.LicenseContext olc = System.ComponentModel.LicenseManager.CurrentContext;
              try {
                System.ComponentModel.LicenseManager.CurrentContext = new RuntimeLicenseContext();
                System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
                System.ComponentModel.LicenseManager.Validate(typeof(Recurringbilling), this);
              }
              catch (Exception ex) {
              }
              finally {
                // Unlocking must come before restoring because a locked CurrentContext cannot be
                // reassigned.
                System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
                System.ComponentModel.LicenseManager.CurrentContext = olc;
              }
            }
          }
          else {
            // Validate throws LicenseException if the provider returns null, and the constructor
            // lets that exception out.
            this.lob = System.ComponentModel.LicenseManager.Validate(typeof(Recurringbilling), this);
          }
        }
      }
    }

    /// <summary>
    /// Disposes the license and clears lob so a second call skips it; obj is disposed but not
    /// cleared.
    /// </summary>
    private void MyDispose() {
      if (this.lob != null) {
        this.lob.Dispose();
        this.lob = null;
      }
      if (this.obj != null) this.obj.Dispose();
    }

    [
    DefaultValue(""),
    Category("RecurringBilling"),
    Description("Runtime license key (derived automatically from the development license)."),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
    Browsable(false)
    ]
    public string RuntimeLicense {
      // A non-empty stored key is returned at once. Otherwise LicenseHelper.x is asked, any
      // exception is ignored, and null is reported as "".
      get {
        if (this.rtk != null && this.rtk.Length > 0) return this.rtk;

        try {
          int ignore = 0;
          this.rtk = LicenseHelper.x(27, typeof(Recurringbilling), ref ignore);
        }
        catch (Exception ex) {}
        return (this.rtk == null) ? "" : this.rtk;
      }
      // Null or "" keeps the current key; "-" is stored and then cleared to null, so the next read
      // asks LicenseHelper.x again.
      set {
        if (value != null && value.Length > 0) this.rtk = value;
        if (value == "-") this.rtk = null;
      }
    }

    /// <summary>
    /// base.Dispose runs even when MyDispose throws, and the exception still propagates after it.
    /// </summary>
    public override void Dispose() {
      try {
        MyDispose();
      }
      finally {
        base.Dispose();
      }
    }

    private static string aspxRenderTemplate = @"<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";

    /// <summary>
    /// Writes the labelled box only when there is no current HttpContext; during a live request the
    /// control renders nothing. {0} is the control's ToString and {1} its ID.
    /// </summary>
    protected override void Render(HtmlTextWriter output) {
      //see if running in design-time, no httpContext.
      if (System.Web.HttpContext.Current == null) {
        output.Write(string.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from Example Vendor - <a href='http://www.vendor.example/'>www.vendor.example</a>."));
      }
    }

    [
    Description("Information about the component. Click to visit the product web page."),
    ParenthesizePropertyName(true),
    DefaultValue("E-Payment Integrator V6 - www.vendor.example"),
    Editor(typeof(InPay.AboutRecurringbillingTypeEditor), typeof(System.Drawing.Design.UITypeEditor))
    ]
    public string About {
      // Fixed text; the empty setter lets designer assignments succeed without effect.
      get {
        return "E-Payment Integrator V6 [Build 6083]";
      }
      set {}
    }

    /// <summary>
    /// The certificate to be used during SSL negotiation.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("The certificate to be used during SSL negotiation."),
    Browsable(true),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
    Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
    ]
    public Certificate SSLCert {
      // Each read builds a new Certificate around the client's Certificate2, so two reads return
      // different wrapper objects; null stays null.
      get {
        try {
          Certificate2 val = obj.GetSslCertificate();
          return val != null ? new Certificate(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          // Null clears the client's certificate; otherwise the wrapped Certificate2 is handed
          // over.
          obj.SetSslCertificate(value != null ? value.Unwrap() : null);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// The designer calls this by naming convention to decide whether SSLCert differs from default;
    /// it reads the property, so a CodedException surfaces here too.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSSLCert() {
      return (this.SSLCert != null); 
    }

    /// <summary>
    /// The server certificate for the last established connection.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("The server certificate for the last established connection."),
    Browsable(true),
    ReadOnly(true),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
    ]
    public Certificate SSLServerCert {
      get {
        try {
          Certificate2 val = obj.GetSslServerCertificate();
          return val != null ? new Certificate(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSSLServerCert() {
      // Always false: the server certificate comes from a connection, so the designer never writes
      // it out.
      return false; 
    }

    /// <summary>
    /// Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate."),
    Browsable(true),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
    Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
    ]
    public Certificate SSLAcceptServerCert {
      get {
        try {
          // The getter reads through a ChannelBase cast while the setter calls the client
          // directly; both paths use the same accept-certificate value.
          Certificate2 val = ((ChannelBase) obj).GetSslAcceptServerCertificate();
          return val != null ? new Certificate(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetSslAcceptServerCertificate(value != null ? value.Unwrap() : null);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSSLAcceptServerCert() {
      // True only while an accept certificate is set.
      return (this.SSLAcceptServerCert != null); 
    }

    /// <summary>
    /// Gets or sets an object that can be used to synchronize access to this component.
    /// </summary>
    [
    Browsable(false),
    Description("Gets or sets an object that can be used to synchronize access to this component."),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
    ]
    public object SyncRoot {
      get {
        // Reads through a ChannelState cast and writes through a ChannelBase cast on the same
        // client object.
        return ((ChannelState) this.obj).GetSyncRoot();
      }
      set {
        ((ChannelBase) this.obj).SetSyncRoot(value);
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireError(int errorCode, string description) {
      // Raises OnError only with a handler attached. A handler exception is wrapped as a
      // CodedException with code -1 and the message prefixed "External application error: ",
      // passed to ReportError and not rethrown.
      if (errorHandler != null) {
        RecurringbillingErrorEventArgs e = new RecurringbillingErrorEventArgs();
        e._Charset = this.obj.GetCharset();
        e._ErrorCode = errorCode;
        e._Description = description;
        try { errorHandler(this, e); }
        catch (Exception ex) {
          CodedException rex = new CodedException(ex, -1, "External application error: " + ex.Message);
          this.obj.ReportError(rex);
        }

      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept) {
      if (sslServerAuthenticationHandler != null) {
        RecurringbillingSSLServerAuthenticationEventArgs e = new RecurringbillingSSLServerAuthenticationEventArgs();
        e._Charset = this.obj.GetCharset();
        e._CertEncodedB = certEncoded;
        e._CertSubject = certSubject;
        e._CertIssuer = certIssuer;
        e._Status = status;
        // Handlers see the client's current decision first and may override it.
        e._Accept = accept[0];
        try { sslServerAuthenticationHandler(this, e); }
        catch (Exception ex) {
          CodedException rex = new CodedException(ex, -1, "External application error: " + ex.Message);
          // OnError is raised directly here, not through FireError, so its args carry no charset.
          // If an OnError handler throws, the exception leaves this method and ReportError is
          // skipped.
          if (errorHandler != null) {
            RecurringbillingErrorEventArgs err = new RecurringbillingErrorEventArgs();;
            err._ErrorCode = rex.ErrorCode();
            err._Description = rex.GetDescription();
            errorHandler(this, err);
          }
          this.obj.ReportError(rex);
        }

        // Runs whether or not a handler threw, so a partial decision made before an exception is
        // kept.
        accept[0] = e._Accept;
      }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireSSLStatus(string message) {
      // Has the same shape as the SSL authentication path: OnError is raised with the wrapped code
      // and description, then ReportError, and nothing is rethrown unless OnError's own handler
      // throws.
      if (sslStatusHandler != null) {
        RecurringbillingSSLStatusEventArgs e = new RecurringbillingSSLStatusEventArgs();
        e._Charset = this.obj.GetCharset();
        e._Message = message;
        try { sslStatusHandler(this, e); }
        catch (Exception ex) {
          CodedException rex = new CodedException(ex, -1, "External application error: " + ex.Message);
          if (errorHandler != null) {
            RecurringbillingErrorEventArgs err = new RecurringbillingErrorEventArgs();;
            err._ErrorCode = rex.ErrorCode();
            err._Description = rex.GetDescription();
            errorHandler(this, err);
          }
          this.obj.ReportError(rex);
        }

      }
    }

    // properties

    /// <summary>
    /// The customer's credit card information.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Contains the customer's credit card information."),
    Browsable(false),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
    ]
    public CCCard Card {
      // Each read wraps the client's CardCore in a new CCCard; writes unwrap it, and null clears
      // the card.
      get {
        try {
          CardCore val = obj.GetCard();
          return val != null ? new CCCard(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try {
          obj.SetCard(value != null ? value.Unwrap() : null);
        }catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    /// <summary>
    /// Reads Card, so it reports true whenever the client holds a card object.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeCard() {
      return this.Card != null; 
    }

    /// <summary>
    /// The customer's name, address, and other identifying information.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Contains the customer's name, address, and other identifying information."),
    Browsable(false),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
    ]
    public EPCustomer Customer {
      get {
        try {
          // The same wrap-on-read and unwrap-on-write pattern applies here with CustomerAggregate
          // and EPCustomer.
          CustomerAggregate val = obj.GetCustomer();
          return val != null ? new EPCustomer(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try {
          obj.SetCustomer(value != null ? value.Unwrap() : null);
        }catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeCustomer() {
      return this.Customer != null; 
    }

    /// <summary>
    /// Bank account and routing information for an electronic check transaction.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Bank account and routing information for an electronic check transaction."),
    Browsable(false),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
    ]
    public EPBank ECheckBank {
      get {
        try {
          // Electronic-check bank details live in the client as AccountInfo; EPBank wraps it on
          // read.
          AccountInfo val = obj.GetBankAccount();
          return val != null ? new EPBank(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try {
          obj.SetBankAccount(value != null ? value.Unwrap() : null);
        }catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeECheckBank() {
      return this.ECheckBank != null; 
    }

    /// <summary>
    /// This property is used to specify the payment schedule for a recurring billing.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("This property is used to specify the payment schedule for a recurring billing."),
    Browsable(false),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
    ]
    public EPPaymentSchedule PaymentSchedule {
      get {
        try {
          // The schedule is stored in the client as RequestOptions and exposed as
          // EPPaymentSchedule.
          RequestOptions val = obj.GetPaymentSchedule();
          return val != null ? new EPPaymentSchedule(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try {
          obj.SetPaymentSchedule(value != null ? value.Unwrap() : null);
        }catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializePaymentSchedule() {
      return this.PaymentSchedule != null; 
    }

    /// <summary>
    /// A set of properties related to proxy access.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("A set of properties related to proxy access."),
    Browsable(true),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
    ]
    public Proxy Proxy {
      // Browsable with Content visibility, so the designer writes out the proxy's inner values
      // rather than the wrapper object.
      get {
        try {
          ProxySettings val = obj.GetProxy();
          return val != null ? new Proxy(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetProxy(value != null ? value.Unwrap() : null);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeProxy() {
      return (this.Proxy != null); 
    }

    /// <summary>
    /// The response to the recurring transaction.
    /// </summary>
    [
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
    Browsable(false),
    ReadOnly(true),
    Category("RecurringBilling"),
    Description("Contains the response to the recurring transaction.")
    ]
    public EPRecurringResponse Response {
      get {
        try {
          // Read-only; each read wraps the client's latest ItemDetails, or returns null when there
          // is none.
          ItemDetails val = obj.GetResponse();
          return val != null ? new EPRecurringResponse(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeResponse() {
      // Always false because Response holds results, not configuration.
      return false; 
    }

    /// <summary>
    /// The customer's shipping name, address, and other identifying information.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Contains the customer's shipping name, address, and other identifying information."),
    Browsable(false),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
    ]
    public EPShipInfo ShippingInfo {
      get {
        try {
          // Shipping data is held in the client as ShipToAddress and wrapped in EPShipInfo.
          ShipToAddress val = obj.GetShippingInfo();
          return val != null ? new EPShipInfo(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try {
          obj.SetShippingInfo(value != null ? value.Unwrap() : null);
        }catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeShippingInfo() {
      return this.ShippingInfo != null; 
    }

    /// <summary>
    /// Contains the recurring subscription details.
    /// </summary>
    [
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
    Browsable(false),
    ReadOnly(true),
    Category("RecurringBilling"),
    Description("Contains the recurring subscription details.")
    ]
    public EPSubscriptionDetails SubscriptionDetails {
      get {
        try {
          // Read-only view over the client's OrderContext; never serialized by the designer.
          OrderContext val = obj.GetSubscriptionDetails();
          return val != null ? new EPSubscriptionDetails(val) : null;
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSubscriptionDetails() {
      return false; 
    }

    /// <summary>
    /// The type of check payment request (commonly referred to as SEC Code).
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("The type of check payment request (commonly referred to as SEC Code)."),
    Browsable(true),
    DefaultValue(RecurringbillingECheckPaymentTypes.ptWEB)
    ]
    public RecurringbillingECheckPaymentTypes ECheckPaymentType {
      get {
        try {
          // The int from the client is cast without checking, so a value other than 0, 1 or 2
          // comes back as an unnamed enum value.
          return (RecurringbillingECheckPaymentTypes) obj.GetECheckPaymentType();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetECheckPaymentType((int) value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Gateway to process transactions with.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Gateway to process transactions with."),
    Browsable(true),
    DefaultValue(RecurringbillingGateways.gwNoGateway)
    ]
    public RecurringbillingGateways Gateway {
      get {
        try {
          // Same unchecked cast; values outside 0 to 50 come back unnamed.
          return (RecurringbillingGateways) obj.GetGatewayNumber();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetGatewayNumber((int) value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Default URL for a specific Gateway .
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Default URL for a specific Gateway ."),
    Browsable(true),
    DefaultValue("")
    ]
    public string GatewayURL {
      get {
        try {
          // Passed through unchanged; the constructor seeds "".
          return obj.GetGatewayUrl();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetGatewayUrl(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Merchant-generated invoice number.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Merchant-generated invoice number."),
    Browsable(true),
    DefaultValue("")
    ]
    public string InvoiceNumber {
      get {
        try {
          // The invoice number, like the other string properties below, goes to the client as
          // given, with no trimming or length check here.
          return obj.GetInvoiceNumber();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetInvoiceNumber(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Merchant's Gateway login.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Merchant\'s Gateway login."),
    Browsable(true),
    DefaultValue("")
    ]
    public string MerchantLogin {
      get {
        try {
          // Seeded to "" by the constructor to match DefaultValue("").
          return obj.GetMerchantLogin();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetMerchantLogin(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Merchant's Gateway password.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Merchant\'s Gateway password."),
    Browsable(true),
    DefaultValue("")
    ]
    public string MerchantPassword {
      get {
        try {
          // Returned exactly as stored in the client.
          return obj.GetMerchantPassword();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetMerchantPassword(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Description of recurring subscription.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Description of recurring subscription."),
    Browsable(true),
    DefaultValue("")
    ]
    public string SubscriptionDesc {
      get {
        try {
          return obj.GetSubscriptionDesc();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetSubscriptionDesc(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// The name of the recurring subscription or profile.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("The name of the recurring subscription or profile."),
    Browsable(true),
    DefaultValue("")
    ]
    public string SubscriptionName {
      get {
        try {
          return obj.GetSubscriptionName();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetSubscriptionName(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Turns test mode on and off for transactions sent to the current Gateway .
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Turns test mode on and off for transactions sent to the current Gateway ."),
    Browsable(true),
    DefaultValue(false)
    ]
    public bool TestMode {
      get {
        try {
          // Seeded to false by the constructor, matching DefaultValue(false).
          return obj.GetTestMode();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetTestMode(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// A timeout for the component.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("A timeout for the component."),
    Browsable(true),
    DefaultValue(30)
    ]
    public int Timeout {
      get {
        try {
          // Reads through ITimeoutProvider but writes through SetTimeoutSeconds; the constructor sets 30,
          // matching DefaultValue(30).
          return ((ITimeoutProvider) obj).GetTimeout();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          // The value goes to SetTimeoutSeconds unchanged; no range is enforced here.
          obj.SetTimeoutSeconds(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    /// <summary>
    /// Merchant-generated transaction Id used for all transactions.
    /// </summary>
    [
    Category("RecurringBilling"),
    Description("Merchant-generated transaction Id used for all transactions."),
    Browsable(true),
    DefaultValue("")
    ]
    public string TransactionId {
      get {
        try {
          // Seeded to "" by the constructor, matching DefaultValue("").
          return obj.GetTransactionId();
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
      set {
        try{
          obj.SetTransactionId(value);
        } catch (CodedException ex) {
          throw new InPayRecurringbillingException(ex);
        }
      }
    }

    // methods

    /// <summary>
    /// A list of additional fields to send in the request.
    /// </summary>
    [
    Browsable(false),
    Category("RecurringBilling"),
    Description("A list of additional fields to send in the request."),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Content)
    ]
    public EPSpecialFieldList SpecialFields {
      get {
        try {
          // Unlike every other member here, failures surface as InPayException; a new list wrapper
          // is built on each read.
          return new EPSpecialFieldList(obj.GetSpecialFields(), false);
        } catch (CodedException ex) {
          throw new InPayException(ex);
        }
      }
    }

    /// <summary>
    /// Adds a field to send in the request.
    /// </summary>
    public void AddSpecialField(string name, string val) {

    // Every public operation below repeats this lazy check: when the constructor did not pass, the
    // stored rtk, which may be null, goes to LicenseHelper.O, and the flag is set only after it
    // returns.
    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // Adds the pair to the client's list, which SpecialFields then exposes and
        // ResetSpecialFields empties.
        obj.AddSpecialField(name, val);
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// This method is used to cancel a subscription.
    /// </summary>
    public void CancelSubscription(string subscriptionId) {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // The subscription id goes to the client unchanged; the call returns nothing to the
        // caller.
        obj.CancelSubscription(subscriptionId);
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// The license is checked before the "NodeID" shortcut, so even that query needs a passing key.
    /// </summary>
    public string Config(string configurationString) {
      if(!rtk_pass) {
        LicenseHelper.O(27, typeof(Recurringbilling), rtk);
        rtk_pass = true;
      }

      // Exact, case-sensitive match; the answer comes from NodeIdentity.D() and never reaches the
      // client's Config.
      if(configurationString == "NodeID")
        return NodeIdentity.D();

      try {
        return ((ChannelState) obj).Config(configurationString);
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }    }

    /// <summary>
    /// This method is used to create a new subscription.
    /// </summary>
    public void CreateSubscription() {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // Takes no subscription id, unlike the update, cancel and status calls.
        obj.CreateSubscription();
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// This method is used to retrieve a value from the Gateway response.
    /// </summary>
    public string GetResponseVar(string name) {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // Looks the name up through the client's GetProperty and returns the result unchanged.
        return obj.GetProperty( name );
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// This method is used to retrieve the status of a subscription.
    /// </summary>
    public void GetSubscriptionStatus(string subscriptionId) {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // Returns nothing to the caller.
        obj.GetSubscriptionStatus(subscriptionId);
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// This method interrupts the component, interrupting any time consuming processing actions.
    /// </summary>
    public void Interrupt() {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        ((FormRequest) obj).SendUrlEncoded();
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// Resets the SpecialFields property to its default value.
    /// </summary>
    public void ResetSpecialFields() {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // Clears the client's special fields, including those added through AddSpecialField.
        obj.ResetSpecialFields();
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
    }

    /// <summary>
    /// This method is used to update a subscription.
    /// </summary>
    public void UpdateSubscription(string subscriptionId) {

    if (!rtk_pass) {
      LicenseHelper.O(27, typeof(Recurringbilling), rtk);
      rtk_pass = true;
    }

      try {
        // Passes the id through as-is; any rejection arrives as a CodedException and is rethrown
        // as InPayRecurringbillingException.
        obj.UpdateSubscription(subscriptionId);
      } catch (CodedException ex) {
        throw new InPayRecurringbillingException(ex);
      }
  }

}
}
