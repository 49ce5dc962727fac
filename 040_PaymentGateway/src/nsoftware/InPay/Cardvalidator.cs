/*
 * Wraps a PaymentSession in an ASP.NET control that exposes the card number, expiry month and
 * year, and track data as properties, and reads back the card type, track type and check results
 * from the session. Each property and public method forwards to the session and rethrows any
 * CodedException as InPayCardvalidatorException. The constructor seeds the session defaults and
 * then settles licensing by one of several paths. If none of those paths sets rtk_pass, then
 * Config, Reset and ValidateCard make a late LicenseHelper call first. CardvalidatorExtraValues is
 * the license provider named in the class attribute.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.ComponentModel;
using System.Drawing.Design;
using nsoftware;
using PaymentGateway;
using Microsoft.VisualBasic;
namespace nsoftware.InPay {
[System.ComponentModel.LicenseProviderAttribute(typeof(CardvalidatorExtraValues))]
[System.ComponentModel.DefaultEvent("OnError")]
public class Cardvalidator
  : System.Web.UI.Control
  , IErrorListener
  {
  /// <summary>
  /// Holds all card state. It is created once in the constructor with this control and syncObj, and
  /// disposed by MyDispose.
  /// </summary>
  private PaymentGateway.PaymentSession obj;
  private object syncObj;
  /// <summary>
  /// Runtime license key. It is set from the constructor argument, the RuntimeLicense setter or the
  /// license provider, and the RuntimeLicense getter fills it lazily.
  /// </summary>
  private string rtk;
  /// <summary>
  /// License returned by LicenseManager.Validate on the non-web path, kept so MyDispose can dispose
  /// it and set it back to null.
  /// </summary>
  private System.ComponentModel.License lob;
  private static System.Object GetHttpContextBase() { return System.Web.HttpContext.Current; }
  /// <summary>
  /// While this is null, GetHttpContext falls back to the current request's HttpContext.
  /// </summary>
  private static System.Object httpCtx = null;
  private Cardvalidator.OnErrorHandler errorHandler;
  /// <summary>
  /// Returns null instead of throwing if reading the context fails, so the constructor then takes
  /// the plain Validate branch.
  /// </summary>
  private static System.Object GetHttpContext()
      {
      try {
          return httpCtx ?? GetHttpContextBase();
      } catch {
          return null;
      }
      }


  public Cardvalidator() : this((System.ComponentModel.IContainer)null, null) { }

  public Cardvalidator(string rtk) : this((System.ComponentModel.IContainer)null, rtk) { }

  public Cardvalidator(System.ComponentModel.IContainer container) : this(container, null) { }

  /// <summary>
  /// True once licensing is settled; Config, Reset and ValidateCard check it before touching the
  /// session.
  /// </summary>
  private bool rtk_pass=false;
  /// <summary>
  /// Registering with a non-null container lets the container dispose this control along with its
  /// other components.
  /// </summary>
  public Cardvalidator(System.ComponentModel.IContainer container, string rtk) {
    if (container != null) { container.Add((System.ComponentModel.IComponent)this); }
    try {
      syncObj = new object();
      // These seeded values match the DefaultValue attributes below: month 1, year 0, and empty
      // number and track data.
      obj = new PaymentGateway.PaymentSession(this, syncObj);
      // default for property ExpMonth
      obj.SetExpMonth(((int)(1)));
      // default for property ExpYear
      obj.SetExpYear(((int)(0)));
      // default for property Number
      obj.SetCardNumber("");
      // default for property TrackData
      obj.SetTrackData("");
    }
    catch (PaymentGateway.CodedException e) {
            }
    // Licensing is tried in order: ChannelState.E() settles it at once; otherwise an explicit key
    // goes to LicenseHelper.O; otherwise a web request at runtime validates through a
    // RuntimeLicenseContext; otherwise plain LicenseManager.Validate runs. Only the first two
    // paths set rtk_pass.
    if (PaymentGateway.ChannelState.E()) { rtk_pass=true; } else {
    if (rtk != null) {
      this.rtk = rtk; 
      PaymentGateway.LicenseHelper.O(71,typeof(Cardvalidator),rtk);
      rtk_pass = true;
    } else {
    if (GetHttpContext()!=null && System.ComponentModel.LicenseManager.UsageMode==System.ComponentModel.LicenseUsageMode.Runtime) {
        // LicenseManager.CurrentContext is process-wide, so the type lock plus LockContext stop
        // other threads from swapping it while Validate runs, and finally restores the old context
        // even when Validate throws.
        lock(typeof(System.ComponentModel.LicenseManager)) {
            System.ComponentModel.LicenseContext oldContext = System.ComponentModel.LicenseManager.CurrentContext;
            try {
                System.ComponentModel.LicenseManager.CurrentContext = (System.ComponentModel.LicenseContext)(new PaymentGateway.RuntimeLicenseContext());
                System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
                // Exceptions from Validate are swallowed here, leaving rtk_pass false so that the
                // first Config, Reset or ValidateCard call runs LicenseHelper.O.
                System.ComponentModel.LicenseManager.Validate(typeof(Cardvalidator), this);             
            } catch (Exception) {
            } finally {
                System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
                System.ComponentModel.LicenseManager.CurrentContext = oldContext;            
            }
        }
    } else {
      // On this branch an exception from Validate leaves the constructor.
      lob=System.ComponentModel.LicenseManager.Validate(typeof(Cardvalidator), this);
    }
  }
  }
    }
  /// <summary>
  /// Disposes the license before the session; each is skipped when it is null.
  /// </summary>
  private void MyDispose() {
    if (lob != null) {
      lob.Dispose();
      lob=null;
    }
    if (obj!=null) obj.Dispose();
      }

  [System.ComponentModel.Description("Runtime license key (derived automatically from the development license).")]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue("")]
  [Browsable(false)]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
  public string RuntimeLicense {
    // Returns the stored key if it is non-empty. Otherwise it asks LicenseHelper.x for one and
    // caches it in rtk, returning "" rather than null if that fails or yields nothing.
    get { if (!(rtk==null || rtk.Length<=0)) { return rtk; } else {
      try { int i=0;rtk = PaymentGateway.LicenseHelper.x(71,typeof(Cardvalidator),ref i); } catch (Exception) { } return (rtk==null)?"":rtk; } }
    // Null and empty values are ignored. "-" is non-empty, so it is first stored and then replaced
    // with null, which clears the key.
    set { if (value!=null && value.Length>0) rtk = value; if (value=="-") rtk = null; }
  }

  /// <summary>
  /// Base disposal runs even if MyDispose throws.
  /// </summary>
  public override void Dispose() {
    try { MyDispose(); }
    finally { base.Dispose(); }
      }

  /// <summary>
  /// LockContext and UnlockContext must receive this same object to pair up.
  /// </summary>
  private static readonly object licenseManagerLock = new object();
  [System.ComponentModel.Description("Information about the component. Click to visit the product web page.")]
  [Editor(typeof(AboutCardvalidatorTypeEditor), typeof(UITypeEditor))]
  [ParenthesizePropertyName(true)]
  [DefaultValue("E-Payment Integrator V6 - www.vendor.example")]
  public string About {
    // Fixed text; the setter discards anything written.
    get {
      return "E-Payment Integrator V6 [Build 6083]";
    }
    set { }
  }

  protected override void Render(System.Web.UI.HtmlTextWriter output) 
  {
    // Writes a placeholder box only when no HTTP request is current; during a live request the
    // control renders nothing. In the template, {0} is the control's ToString and {1} is its ID.
    if (System.Web.HttpContext.Current == null)
    {
       string aspxRenderTemplate = "<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";
       output.Write(String.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from Example Vendor - <a href='http://www.vendor.example/'>www.vendor.example</a>."));
    }
  }

  public delegate void OnErrorHandler(Object sender, CardvalidatorErrorEventArgs e);
  [System.ComponentModel.Description("Information about errors during data delivery.")]
  public event Cardvalidator.OnErrorHandler OnError {
    // Synchronized on the instance, so concurrent subscribe and unsubscribe calls cannot lose a
    // handler.
    [MethodImpl(MethodImplOptions.Synchronized)]
    add { errorHandler += value; }
    [MethodImpl(MethodImplOptions.Synchronized)]
    remove { errorHandler -= value; }
  } // OnError

  [System.ComponentModel.Browsable(false)]
  [System.ComponentModel.Description("Gets or sets an object that can be used to synchronize access to this component.")]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
  public object SyncRoot {
    // Casts to ChannelState to reach GetSyncRoot, while the setter goes straight to the session.
    get{ return ((ChannelState)obj).GetSyncRoot(); }
    set{ obj.SetSyncRoot(value); }
  }

  [EditorBrowsable(EditorBrowsableState.Never)]
  public void FireError(int errorCode, string description) {
    if (errorHandler != null) {
      CardvalidatorErrorEventArgs e = new CardvalidatorErrorEventArgs();
      e.Charset=obj.GetCharset();
      e._ErrorCode=errorCode;
      e._Description=description;
      try { errorHandler(this,e); }
      catch (Exception ex) { PaymentGateway.CodedException es = new PaymentGateway.CodedException(ex,-1,"External application error: " + ex.Message); obj.ReportError(es); }
    }
      } // FireError

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue(((int)(1)))]
  [System.ComponentModel.Description("Expiration month of the credit card specified in CardNumber .")]
  public int CardExpMonth {
    get {
      try { return obj.GetExpMonth(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
    set {
      try { obj.SetExpMonth(value); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue(((int)(0)))]
  [System.ComponentModel.Description("Expiration month of the credit card specified in CardNumber .")]
  public int CardExpYear {
    get {
      try { return obj.GetExpYear(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
    set {
      try { obj.SetExpYear(value); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue("")]
  [System.ComponentModel.Description("Credit card number to be validated.")]
  public string CardNumber {
    get {
      try { return obj.GetCardNumber(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
    set {
      try { obj.SetCardNumber(value); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(false)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue(CardvalidatorCardTypes.vctUnknown)]
  [System.ComponentModel.Description("Indicates the results of the Luhn Digit Check algorithm.")]
  [System.ComponentModel.ReadOnly(true)]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
  public CardvalidatorCardTypes CardType {
    get {
      try { return (CardvalidatorCardTypes)obj.GetCardType(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue("")]
  [System.ComponentModel.Description("Human-readable description of the CardType .")]
  [System.ComponentModel.ReadOnly(true)]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
  public string CardTypeDescription {
    get {
      try { return obj.GetCardTypeDescription(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue(false)]
  [System.ComponentModel.Description("Indicates whether the card is expired or not.")]
  [System.ComponentModel.ReadOnly(true)]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
  public bool DateCheckPassed {
    get {
      try { return obj.IsDateCheckPassed(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue(false)]
  [System.ComponentModel.Description("Indicates the results of the Luhn Digit Check algorithm.")]
  [System.ComponentModel.ReadOnly(true)]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
  public bool DigitCheckPassed {
    get {
      try { return obj.IsDigitCheckPassed(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(true)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue("")]
  [System.ComponentModel.Description("Magnetic stripe data read off the credit card.")]
  public string TrackData {
    get {
      try { return obj.GetTrackData(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
    set {
      try { obj.SetTrackData(value); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  [System.ComponentModel.Browsable(false)]
  [System.ComponentModel.Category("CardValidator")]
  [System.ComponentModel.DefaultValue(CardvalidatorTrackTypes.ttUnknown)]
  [System.ComponentModel.Description("Indicates the type of the specified TrackData .")]
  [System.ComponentModel.ReadOnly(true)]
  [DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
  public CardvalidatorTrackTypes TrackType {
    get {
      try { return (CardvalidatorTrackTypes)obj.GetTrackType(); }
      catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  /// <summary>
  /// "NodeID" is answered locally by NodeIdentity.D() without reaching the session, and any other
  /// string goes to obj.Config. The license check runs first in both cases.
  /// </summary>
  public string Config(string configurationString) {
      if (!rtk_pass) { PaymentGateway.LicenseHelper.O(71,typeof(Cardvalidator),rtk); rtk_pass = true; }
      if (configurationString=="NodeID") { return PaymentGateway.NodeIdentity.D(); } else {        
    try { return obj.Config( configurationString); }
    catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }
  }

  /// <summary>
  /// Calls the session's Initialize after the late license check.
  /// </summary>
  public void Reset() {
      if (!rtk_pass) { PaymentGateway.LicenseHelper.O(71,typeof(Cardvalidator),rtk); rtk_pass = true; }
    try { obj.Initialize(); }
    catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }

  /// <summary>
  /// Runs the session's Execute after the late license check.
  /// </summary>
  public void ValidateCard() {
      if (!rtk_pass) { PaymentGateway.LicenseHelper.O(71,typeof(Cardvalidator),rtk); rtk_pass = true; }
    try { obj.Execute(); }
    catch (PaymentGateway.CodedException e) { throw new InPayCardvalidatorException(e); }
    }



}

/// <summary>
/// Returns null for a null context. At runtime, a saved key is wrapped in a NUL-terminated
/// ByteLicense, copied onto the instance's RuntimeLicense and returned. Otherwise a key from
/// LicenseHelper.x is saved into the context and an empty ByteLicense is returned.
/// </summary>
internal sealed class CardvalidatorExtraValues : LicenseProvider { 
    public override System.ComponentModel.License GetLicense(LicenseContext context, Type type, Object instance, bool allowExceptions) {
        int e=0;
        PaymentGateway.ByteLicense licrtd = null;
        if (null == context) { 
            return null;
        }
        if (context.UsageMode == LicenseUsageMode.Runtime) { 
            string licrt = null;
            try {
                // Security and URI format errors count as no saved key.
                licrt = context.GetSavedLicenseKey(type, null); 
            } catch (System.Security.SecurityException) {
            } catch (System.UriFormatException) {
            }
            if (licrt != null) {
                // Uses the system default code page; the appended "\0" terminates the byte buffer.
                licrtd = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(licrt + "\0"));
                // Assumes instance is a Cardvalidator, which the class attribute ties this
                // provider to.
                Cardvalidator ctl = (Cardvalidator)instance;
                ctl.RuntimeLicense = licrt;
            } 
            if (licrtd != null) {
                return licrtd;
            }
        }
        // Reached only when no runtime key was found, or outside runtime mode.
        if (licrtd == null) {
            // get designtime license
            string lic = null; 
            try {
                lic = PaymentGateway.LicenseHelper.x(71,type,ref e);
            } catch (Exception) {
            } 
            if (lic != null) {   
                context.SetSavedLicenseKey(type, lic);                
            }            
        }
        return new PaymentGateway.ByteLicense(null); 
    }
 }

/// <summary>
/// Designer editor for the About property; it delegates to the base E method with the same code
/// used in the licensing calls.
/// </summary>
[ComVisible(false)] public class AboutCardvalidatorTypeEditor : PaymentGateway.TypeEditorBase 
{
    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    { return E(71, context, provider, value); }
    }
}
