using System;
using System.Web.UI;
using System.Threading;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Runtime.CompilerServices;

using sjp = System.Runtime.InteropServices;

namespace nsoftware.InPay {
  /// <summary>
  /// The E-Payment components are serially reusable. 
  /// After a transaction is completed successfully, the component can be reused to perform another transaction.
  /// If the voice authorization is required for a credit card that is not authorized electronically,
  /// you must call the <see cref="Icharge.Force"/> method to complete the transaction.
  /// </summary>
  [LicenseProvider(typeof(IchargeExtraValues))]
  [DefaultEvent("OnSSLStatus")]
  public class Icharge : Control, PaymentGateway.IServerErrorEvents, PaymentGateway.IStatusEvents2 {
    /// <summary>Sets or returns data associated with an object.</summary>
    [Category("ICharge")]
    [Description("Contains the customer's credit card information.")]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public EPCard Card {
      get {
        try {
          PaymentGateway.CardData val = this.obj.GetCardData();
          return val == null ? null : new EPCard(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          this.obj.SetCardData(value == null ? null : value.Unwrap());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether Card should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeCard() {
      return Card != null;
    }
    /// <summary>Sets or returns data associated with an object.</summary>
    [Category("ICharge")]
    [Description("Contains the customer's name, address, and other identifying information.")]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public EPCustomer Customer {
      get {
        try {
          PaymentGateway.CustomerAggregate val = this.obj.GetBillingAddressData();
          return val == null ? null : new EPCustomer(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          this.obj.SetBillingAddressData(value == null ? null : value.Unwrap());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether Customer should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeCustomer() {
      return Customer != null;
    }
    /// <summary>A set of properties related to proxy access.</summary>
    [Category("ICharge")]
    [Description("A set of properties related to proxy access.")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public Proxy Proxy {
      get {
        try {
          PaymentGateway.ProxySettings val = this.obj.GetProxy();
          return val == null ? null : new Proxy(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          this.obj.SetProxy(value == null ? null : value.Unwrap());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether Proxy should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeProxy() {
      return this.Proxy != null;
    }
    /// <summary>Contains the response to the authorization.</summary>
    [Category("ICharge")]
    [Description("Contains the response to the authorization.")]
    [ReadOnly(true)]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public EPResponse Response {
      get {
        try {
          PaymentGateway.PaymentData val = this.obj.GetResponse();
          return val == null ? null : new EPResponse(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether Response should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeResponse() {
      return false;
    }
    /// <summary>Contains the customer's shipping name, address, and other identifying information.</summary>
    [Category("ICharge")]
    [Description("Contains the customer's shipping name, address, and other identifying information.")]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public EPShipInfo ShippingInfo {
      get {
        try {
          PaymentGateway.ShipToAddress val = this.obj.GetShippingInfo();
          return val == null ? null : new EPShipInfo(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          this.obj.SetShippingInfo(value == null ? null : value.Unwrap());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether ShippingInfo should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeShippingInfo() {
      return ShippingInfo != null;
    }
    /// <summary>A list of additional fields to send in the request.</summary>
    [Category("ICharge")]
    [Description("A list of additional fields to send in the request.")]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public EPSpecialFieldList SpecialFields {
      get {
        try {
          return new EPSpecialFieldList(this.obj.GetSpecialFields(), false);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayException(e);
        }
      }
    }
    /// <summary>The server certificate for the connection.</summary>
    [Category("ICharge")]
    [Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.")]
    [Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public Certificate SSLAcceptServerCert {
      get {
        try {
          PaymentGateway.Certificate2 val = ((PaymentGateway.ChannelBase)this.obj).GetSslAcceptServerCertificate();
          return val == null ? null : new Certificate(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          this.obj.SetSslAcceptServerCertificate(value == null ? null : value.Unwrap());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether SSLAcceptServerCert should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSSLAcceptServerCert() {
      return SSLAcceptServerCert != null;
    }
    /// <summary>The certificate to be used during SSL negotiation.</summary>
    [Category("ICharge")]
    [Description("The certificate to be used during SSL negotiation.")]
    [Editor(typeof(CertificateUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public Certificate SSLCert {
      get {
        try {
          PaymentGateway.Certificate2 val = this.obj.GetSslCertificate();
          return val == null ? null : new Certificate(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          this.obj.SetSslCertificate(value == null ? null : value.Unwrap());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether SSLCert should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSSLCert() {
      return SSLCert != null;
    }
    /// <summary>The certificate for the current connection.</summary>
    [Category("ICharge")]
    [Description("The server certificate for the last established connection.")]
    [ReadOnly(true)]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public Certificate SSLServerCert {
      get {
        try {
          PaymentGateway.Certificate2 val = ((PaymentGateway.ChannelBase)this.obj).GetSslServerCertificate();
          return val == null ? null : new Certificate(val);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>EditorBrowsable library use only: indicates whether SSLServerCert should be serialized at designtime.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    private bool ShouldSerializeSSLServerCert() {
      return false;
    }
    /// <summary>Authorization code from a previous transaction.</summary>
    [Category("ICharge")]
    [Description("Authorization code from a previous transaction.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string AuthCode {
      get {
        try {
          return obj.GetAuthCode();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetAuthCode(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>Sets or returns a specific gateway.</summary>
    [Category("ICharge")]
    [Description("Gateway to process transactions with.")]
    [DefaultValue(IchargeGateways.gwNoGateway)]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public IchargeGateways Gateway {
      get {
        try {
          return (IchargeGateways)(obj.GetGatewayNumber());
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetGatewayNumber((int)(value));
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }
    /// <summary>Default URL for a specific Gateway .</summary>
    [Category("ICharge")]
    [Description("Default URL for a specific Gateway .")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string GatewayURL {
      get {
        try {
          return ((PaymentGateway.PaymentMessage)obj).GetGatewayUrl();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          ((PaymentGateway.PaymentMessage)obj).SetGatewayUrl(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>Sets or returns a specific property.</summary>
    [Category("ICharge")]
    [Description("Merchant-generated invoice number.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string InvoiceNumber {
      get {
        try {
          return obj.GetInvoiceNumber();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetInvoiceNumber(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>The level 2 aggregate containing the data to be sent in the request.</summary>
    [Category("ICharge")]
    [Description("The level 2 aggregate containing the data to be sent in the request.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string Level2Aggregate {
      get {
        try {
          return obj.GetLevel2Aggregate();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetLevel2Aggregate(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }


    /// <summary>The level 3 aggregate containing the data to be sent in the request.</summary>
    [Category("ICharge")]
    [Description("The level 3 aggregate containing the data to be sent in the request.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string Level3Aggregate {
      get {
        try {
          return obj.GetLevel3Aggregate();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetLevel3Aggregate(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>Sets or returns a specific property.</summary>
    [Category("ICharge")]
    [Description("Merchant's Gateway login.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string MerchantLogin {
      get {
        try {
          return obj.GetMerchantLogin();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetMerchantLogin(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }


    /// <summary>Sets or returns a specific property.</summary>
    [Category("ICharge")]
    [Description("Merchant's Gateway password.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string MerchantPassword {
      get {
        try {
          return ((PaymentGateway.PaymentMessage)obj).GetMerchantPassword();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          ((PaymentGateway.PaymentMessage)obj).SetMerchantPassword(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }


    /// <summary>Turns test mode on and off for transactions sent to the current Gateway .</summary>
    [Category("ICharge")]
    [Description("Turns test mode on and off for transactions sent to the current Gateway .")]
    [DefaultValue((bool)(false))]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public bool TestMode {
      get {
        try {
          return obj.GetTestMode();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetTestMode(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>The 30 second timeout period assures that the component will not be tied up forever.</summary>
    [Category("ICharge")]
    [Description("A timeout for the component.")]
    [DefaultValue((int)(30))]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public int Timeout {
      get {
        try {
          return ((PaymentGateway.ITimeoutProvider)obj).GetTimeout();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetTimeoutSeconds(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>Sets or returns the purchase amount for an authorization transaction.</summary>
    [Category("ICharge")]
    [Description("Purchase amount for an authorization transaction.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string TransactionAmount {
      get {
        try {
          return obj.GetTransactionAmount();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetTransactionAmount(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }


    /// <summary>Description of goods purchased.</summary>
    [Category("ICharge")]
    [Description("Description of goods purchased.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string TransactionDesc {
      get {
        try {
          return obj.GetTransactionDesc();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetTransactionDesc(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }

    /// <summary>Sets or returns the transaction Id.</summary>
    [Category("ICharge")]
    [Description("Merchant-generated transaction Id used for all transactions.")]
    [DefaultValue("")]
    [Browsable(true)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public string TransactionId {
      get {
        try {
          return obj.GetTransactionId();
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
      set {
        try {
          obj.SetTransactionId(value);
        }
        catch (PaymentGateway.CodedException e) {
          throw new InPayIchargeException(e);
        }
      }
    }


    /// <summary>
    /// Adds a special field to send to the Gateway .
    /// </summary>
    /// <param name="name"> Name of the special field. </param>
    /// <param name="val"> Value of the special field. </param>
    public void AddSpecialField(string name, string val) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.AddSpecialField(name, val);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Performs a simple Authorization of a transaction.
    /// </summary>
    public void AuthOnly() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitAuthOnly();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Performs an Address Verification Service call.
    /// </summary>
    public void AVSOnly() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitAvsOnly();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Marks an authorized transaction for capture.
    /// </summary>
    /// <param name="transactionId"> The transaction Id to capture. </param>
    /// <param name="captureAmount"> Amount to be captured. </param>
    public void Capture(string transactionId, string captureAmount) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitPriorAuthCapture(transactionId, captureAmount);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Sets or returns system-level settings for this component.
    /// </summary>
    /// <param name="configurationString"> The string to be configured for this component. </param>
    public string Config(string configurationString) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      if (configurationString == "NodeID")
      {
        return PaymentGateway.NodeIdentity.D();
      }
      try {
        return ((PaymentGateway.ChannelState)obj).Config(configurationString);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Performs a credit.
    /// </summary>
    public void Credit() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitCredit();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Charge with specific voice authorization code.
    /// </summary>
    /// <param name="voiceAuthCode"> Force code used for a voice authorization being performed. </param>
    public void Force(string voiceAuthCode) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitForceSale(voiceAuthCode);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Gets additional variable information from the response.
    /// </summary>
    /// <param name="name"> Name of the response field to return. </param>
    public string GetResponseVar(string name) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        return obj.GetProperty(name);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Ends a currently running transaction, interrupting any blocking call.
    /// </summary>
    public void Interrupt() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.Interrupt();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Marks an captured transaction to be refunded.
    /// </summary>
    /// <param name="transactionId"> The transaction Id to refund. </param>
    /// <param name="refundAmount"> Amount to be refunded. </param>
    public void Refund(string transactionId, string refundAmount) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitRefund(transactionId, refundAmount);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Resets all properties to their default values.
    /// </summary>
    public void Reset() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.ResetState();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Clears any specialfields previously sent sent to the Gateway .
    /// </summary>
    public void ResetSpecialFields() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.ResetAndProcess();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Performs an authorization and capture, and debits the account.
    /// </summary>
    public void Sale() {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitSale();
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    /// <summary>
    /// Marks an authorized OR captured transaction to be voided.
    /// </summary>
    /// <param name="transactionId"> The transaction Id to void. </param>
    public void VoidTransaction(string transactionId) {
      if (!rtk_pass) {
        PaymentGateway.LicenseHelper.O(24,typeof(Icharge),rtk);
        rtk_pass = true;
      }
      try {
        obj.SubmitVoid(transactionId);
      }
      catch (PaymentGateway.CodedException e) {
        throw new InPayIchargeException(e);
      }
    }

    private PaymentGateway.BrowserBridge obj;
    private object syncObj;
    private string rtk;
    //passed on from provider
    private License lob;

    private static readonly object licenseManagerLock = new object();
    private static object httpCtx = null;

    private static string aspxRenderTemplate = "<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'>"
      + "<b>{0}</b> - {1}<br/>{2}</div>";

    private static object GetHttpContextBase() {
      return System.Web.HttpContext.Current;
    }

    private static object GetHttpContext()
    {
        try
        {
            return httpCtx == null ? GetHttpContextBase() : httpCtx;
        }
        catch
        {
            return null;
        }
    }

    /// <summary>Creates a new Icharge component with no license key.</summary>
    public Icharge() : this((IContainer)null, (string)null) {
    }

    /// <summary>Creates a new Icharge component with a runtime license key.</summary>
    /// <param name="rtk">A valid runtime license key, provided when redistributing the component.</param>
    public Icharge(string rtk) : this((IContainer)null, rtk) {
    }

    /// <summary>Creates a new Icharge component.</summary>
    /// <param name="container">An IContainer instance.</param>
    public Icharge(IContainer container) : this(container, (string)null) {
    }

    bool rtk_pass=false;
    /// <summary>Creates a new Icharge with a user-supplied runtime key on the specified container.</summary>
    /// <param name="container">An IContainer instance.</param>
    /// <param name="rtk">A valid runtime license key to be used on the container.</param>
    public Icharge(IContainer container, string rtk) {
      if (container != null) container.Add(this);
      try {
        syncObj = new object();
        this.obj = new PaymentGateway.BrowserBridge(this,syncObj);
      obj.SetAuthCode("");
      obj.SetGatewayNumber(0);
      ((PaymentGateway.PaymentMessage)obj).SetGatewayUrl("");
      obj.SetInvoiceNumber("");
      obj.SetLevel2Aggregate("");
      obj.SetLevel3Aggregate("");
      obj.SetMerchantLogin("");
      ((PaymentGateway.PaymentMessage)obj).SetMerchantPassword("");
      obj.SetTestMode(false);
      obj.SetTimeoutSeconds(30);
      obj.SetTransactionAmount("");
      obj.SetTransactionDesc("");
      obj.SetTransactionId("");
      }
      catch (PaymentGateway.CodedException e) {} // designer in VS.NET will swallow these.
      if (PaymentGateway.ChannelState.E()) {
        rtk_pass = true;
        return;
      }
      if (rtk != null) {
        this.rtk = rtk;
        PaymentGateway.LicenseHelper.O(24, typeof(Icharge),rtk);
        rtk_pass = true;
      }
      else if (GetHttpContext() == null || System.ComponentModel.LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Designtime) {
        this.lob = LicenseManager.Validate(typeof(Icharge),this);
      }
      else {
        // License manager is not thread-safe so access needs to be synchronized
        lock (typeof(System.ComponentModel.LicenseManager)) {
          LicenseContext licenseContext = System.ComponentModel.LicenseManager.CurrentContext;
          try {
            System.ComponentModel.LicenseManager.CurrentContext = new PaymentGateway.RuntimeLicenseContext();
            System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
            System.ComponentModel.LicenseManager.Validate(typeof(Icharge),this);
          }
          catch (Exception ex) {
          }
          finally {
            System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
            System.ComponentModel.LicenseManager.CurrentContext = licenseContext;
        }
      }
    }
    }

    private void MyDispose() {
      if (lob != null) {
        lob.Dispose();
        lob = null;
      }
      if (obj != null) obj.Dispose();
    }

    /// <summary>A Runtime License for this component.</summary>
    [Category("ICharge")]
    [DefaultValue("")]
    [Description("Runtime license key (derived automatically from the development license).")]
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
    public string RuntimeLicense {
      get {
        if (rtk == null || rtk.Length <= 0)
        {
          try {
            int le=0;
            rtk = PaymentGateway.LicenseHelper.x(24, typeof(Icharge),ref le);
          }
          catch (Exception ) {}
        }
        return rtk == null ? "" : rtk;
      }
      set {
        if (null != value && value.Length > 0) rtk = value;
        if (value == "-") rtk = null; // magic auto-delete
      }
    }

    /// <summary>Closes the component and releases resources such as sockets. </summary>
    public override void Dispose() {
      try {
        MyDispose();
      }
      finally {
        base.Dispose();
      }
    }

    protected override void Render(HtmlTextWriter output) {
      if (System.Web.HttpContext.Current == null) {  // design-time rendering
        output.Write(String.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from Component Vendor - <a href='http://www.component-vendor.example/'>www.component-vendor.example</a>."));
      }
    }

    /// <summary>Information about the component. Click to visit the product web page.</summary>
    [ParenthesizePropertyName(true)]
    [Description("Information about the component. Click to visit the product web page.")]
    [DefaultValue("E-Payment Integrator V6 - www.component-vendor.example")]
    [Editor(typeof(AboutIchargeTypeEditor),typeof(System.Drawing.Design.UITypeEditor))]
    public string About  { get{ return "E-Payment Integrator V6 [Build 6083]";} set{}}

    /// <summary>Information about errors during data delivery.</summary>
    public delegate void OnErrorHandler(object sender, IchargeErrorEventArgs e);
    [Description("Information about errors during data delivery.")]
    public event OnErrorHandler OnError;
    /// <summary>Fires a OnErrorEvent event.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireError(int errorCode, string description) {
      if (this.OnError != null) {
        IchargeErrorEventArgs e = new IchargeErrorEventArgs();
        e.Charset = obj.GetCharset();
        e._ErrorCode = errorCode;
        e._Description = description;
        try {
          OnError(this,e);
        }
        catch (Exception ex) {
          PaymentGateway.CodedException se = new PaymentGateway.CodedException(ex, -1, "External application error: "+ex.Message);
          obj.ReportError(se);
        }
      }
    }

    /// <summary>Fired after the server presents its certificate to the client.</summary>
    public delegate void OnSSLServerAuthenticationHandler(object sender, IchargeSSLServerAuthenticationEventArgs e);
    [Description("Fired after the server presents its certificate to the client.")]
    public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication;
    /// <summary>Fires a OnSSLServerAuthenticationEvent event.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept) {
      if (this.OnSSLServerAuthentication != null) {
        IchargeSSLServerAuthenticationEventArgs e = new IchargeSSLServerAuthenticationEventArgs();
        e.Charset = obj.GetCharset();
        e._CertEncodedB = certEncoded;
        e._CertSubject = certSubject;
        e._CertIssuer = certIssuer;
        e._Status = status;
        e._Accept = accept[0];
        try {
          OnSSLServerAuthentication(this,e);
        }
        catch (Exception ex) {
          PaymentGateway.CodedException se = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);
          if (this.OnError != null) {
            IchargeErrorEventArgs ev = new IchargeErrorEventArgs();
            ev._ErrorCode = se.ErrorCode();
            ev._Description = se.GetDescription();
            this.OnError(this,ev);
          }
          obj.ReportError(se);
        }
        accept[0] = e._Accept;
      }
    }

    /// <summary>Shows the progress of the secure connection.</summary>
    public delegate void OnSSLStatusHandler(object sender, IchargeSSLStatusEventArgs e);
    [Description("Shows the progress of the secure connection.")]
    public event OnSSLStatusHandler OnSSLStatus;
    /// <summary>Fires a OnSSLStatusEvent event.</summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public void FireSSLStatus(string message) {
      if (this.OnSSLStatus != null) {
        IchargeSSLStatusEventArgs e = new IchargeSSLStatusEventArgs();
        e.Charset = obj.GetCharset();
        e._Message = message;
        try {
          OnSSLStatus(this,e);
        }
        catch (Exception ex) {
          PaymentGateway.CodedException se = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);
          if (this.OnError != null) {
            IchargeErrorEventArgs ev = new IchargeErrorEventArgs();
            ev._ErrorCode = se.ErrorCode();
            ev._Description = se.GetDescription();
            this.OnError(this,ev);
          }
          obj.ReportError(se);
        }
      }
    }

    /// <summary> Gets or sets an object that can be used to synchronize access to this component.</summary>
    [Browsable(false), Description("Gets or sets an object that can be used to synchronize access to this component.")]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public object SyncRoot {
      get { return ((PaymentGateway.ChannelState)this.obj).GetSyncRoot(); }
      set { ((PaymentGateway.ChannelBase)this.obj).SetSyncRoot(value); }
    }
  }

  sealed class IchargeExtraValues : LicenseProvider {
    /// <summary>An implementation of LicenseProvider.GetLicense</summary>
    public override License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions) {

      int lastError = 0;
      PaymentGateway.ByteLicense lic = null;

      if (null == context) return null;

      if (context.UsageMode == LicenseUsageMode.Runtime) {
        string isaved = null;
        try { isaved = context.GetSavedLicenseKey(type,null); }
        catch (System.Security.SecurityException ) {}
        catch (System.UriFormatException ) {}
        if (isaved != null) {
          lic = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(isaved+"\0"));
          Icharge c = (Icharge) instance;
          c.RuntimeLicense = isaved;
        }
        if (lic != null) return lic;
      }
      if (lic == null) {
        string saved = null;
        try { saved = PaymentGateway.LicenseHelper.x(24, type, ref lastError);}
        catch (Exception ) {}
        if (saved != null) context.SetSavedLicenseKey(type, saved);
      }

      return new PaymentGateway.ByteLicense(null);
    }
  }

  /// <summary>The type editor for the About property in Icharge.</summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  public class AboutIchargeTypeEditor : PaymentGateway.TypeEditorBase
  {
    public override object EditValue(ITypeDescriptorContext context, System.IServiceProvider provider, object value)
    {
      return E(24, context, provider, value);
    }
  }
}
