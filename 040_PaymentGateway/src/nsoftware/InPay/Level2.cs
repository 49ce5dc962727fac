/*
 * Exposes Level 2 purchasing-card values as a web server control that keeps nothing itself and
 * forwards every value to a backing PaymentGateway.Level2Data object. The constructor creates that
 * object with a private lock object, seeds the six string values with empty strings and the
 * tax-exempt status with 0, and then settles licensing in one of three ways. Each property getter
 * and setter converts a CodedException from the backing object into an InPayLevel2Exception.
 * AddSpecialField, Config and GetAggregate first validate the stored runtime key if the
 * constructor did not already pass. The backing object raises OnError by calling FireError.
 */
#region Using

using System;
using System.Web.UI;
using System.Text;
using System.Net.Mail;
using System.ComponentModel;
using System.Security.Permissions;

#endregion

namespace nsoftware.InPay {
#region Event Handler Argument Types 


#endregion

#region ErrorEventArgs


/// <summary>Information about errors during data delivery.</summary>
public class Level2ErrorEventArgs : EventArgs {
	/// <summary>
	/// Filled by FireError from the backing object's charset before handlers run; it is internal,
	/// so handlers cannot read it.
	/// </summary>
	internal string Charset = null;

    /// <summary>
    /// The error code received from the component.
    /// </summary>
    public int ErrorCode {
		get { 
			return _ErrorCode;
		}
	}
	/// <summary>
	/// Stays 0 unless FireError assigns the code it was given.
	/// </summary>
	internal int _ErrorCode = 0;

    /// <summary>
    /// A description of the error received from the component.
    /// </summary>
    public string Description {
		get { 
			return _Description;
		}
	}
	internal string _Description = null;
}


/// <summary>The exception thrown when the component reports a user defined error condition.</summary>
[Serializable()]
public class InPayLevel2Exception : InPayException {
	
	/// <summary>Initializes the exception with no message and a value of zero for ErrorCode.</summary>
	public InPayLevel2Exception() : base() {}
	
	/// <summary>Initializes the exception with the provided message and a value of zero for ErrorCode.</summary>
	/// <param name="msg">The message.</param>
	public InPayLevel2Exception(string msg) : base(msg) {}
	
	/// <summary>Initializes the exception with the provided message and inner exception.</summary>
	/// <param name="msg">The message.</param>
	/// <param name="e">The inner exception.</param>
	public InPayLevel2Exception(string msg, Exception e) : base(msg, e) {}

	/// <summary>
	/// Serialization constructor: a [Serializable] exception needs it to be rebuilt from
	/// SerializationInfo; it only passes both arguments to the base.
	/// </summary>
	protected InPayLevel2Exception(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) : base (info, context){}

	/// <summary>
	/// Demands SerializationFormatter permission from callers and adds no state of its own, so the
	/// serialized form is exactly the base exception's.
	/// </summary>
	[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
	public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context){
		base.GetObjectData(info, context);
	}

	/// <summary>
	/// Every property and method catch block below uses this constructor to carry the backing
	/// object's CodedException out to callers.
	/// </summary>
	internal InPayLevel2Exception(PaymentGateway.CodedException e):base(e){}
}
#endregion

/// <summary>
///   The Level2 control is used to provide Level 2 data for Corporate Purchasing Cards.
/// </summary>
[DefaultEvent("OnError")]
[LicenseProvider(typeof(Level2ExtraValues))]

public class Level2 : Control, PaymentGateway.IFaultSink {
	
	#region Variable Declarations
	/// <summary>
	/// Holds every Level 2 value. If its creation in the constructor throws a CodedException, that
	/// exception is swallowed and obj stays null, so MyDispose checks for null before disposing it.
	/// </summary>
	private PaymentGateway.Level2Data obj;

	#region Event handling Declarations

    public delegate void OnErrorHandler(object sender, Level2ErrorEventArgs e);
	#endregion
	#endregion
	#region Runtime License methods and data

	/// <summary>
	/// Becomes true once any licensing path succeeds. While it is false, AddSpecialField, Config
	/// and GetAggregate call ValidateKey with rtk on each call, and they set it only after
	/// ValidateKey returns without throwing.
	/// </summary>
	private bool rtk_pass = false;
	/// <summary>
	/// Handed to the backing object at construction; SyncRoot reads and replaces the lock object
	/// through the backing object.
	/// </summary>
	private object syncObj;
	/// <summary>
	/// Runtime key, set by the constructor argument, the RuntimeLicense setter or the license
	/// provider's runtime path.
	/// </summary>
	private string rtk;
	/// <summary>
	/// License returned by LicenseManager.Validate in the non-web path; MyDispose disposes it and
	/// clears it.
	/// </summary>
	private License lob;
	/// <summary>
	/// The same object must be passed to LockContext and UnlockContext, so one static instance
	/// serves every Level2 in the process.
	/// </summary>
	static readonly object licenseManagerLock = new object();

	/// <summary>
	/// When set, GetHttpContext returns this value in place of HttpContext.Current.
	/// </summary>
	static object httpCtx = null;
	static object GetHttpContextBase() {
		return System.Web.HttpContext.Current;
	}

	/// <summary>
	/// Any exception counts as "no web context", so the constructor falls through to plain
	/// LicenseManager.Validate.
	/// </summary>
	static object GetHttpContext() {
		// Ignore exceptions generated while accessing the HttpContext.
		try {
			if (httpCtx != null)
				return httpCtx;
			return GetHttpContextBase();
		} catch {
			return null;
		}
	}

    
	/// <summary>Initializes a new instance of the control.</summary>
	public Level2()  : this(null, null) {} 

	/// <summary>Initializes a new instance of the control with the specified container.</summary>
	/// <param name="rtk">The runtime license key.</param>
	public Level2(string rtk): this(null, rtk) {}
    
	/// <summary>Initializes a new instance of the control with the specified container.</summary>
	/// <param name="container">The container that will contain this control.</param>
	public Level2(IContainer container): this(container, null) {}

	/// <summary>Initializes a new instance of the control with the specified container.</summary>
	/// <param name="container">The container that will contain this control.</param>
	/// <param name="rtk">The runtime license key.</param>
	static string aspxRenderTemplate = @"<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";
	/// <summary>
	/// Steps run in this order: register with the container, create and seed the backing object,
	/// then license. ChannelState.IsActive() skips all checks. An explicit key is validated at
	/// once, and its exceptions leave the constructor. Otherwise LicenseManager consults
	/// Level2ExtraValues.
	/// </summary>
	public Level2(IContainer container, string rtk)  {
		//Required by the designer
		if (container != null) {
			container.Add(this);
		}

		// Swallowing CodedException lets the control be created on a design surface even if
		// seeding fails.
		try {
			
		syncObj = new object();
		obj = new PaymentGateway.Level2Data(this, syncObj);
		obj.SetDutyAmount("");
		obj.SetFreightAmount("");
		obj.SetPoNumber("");
		obj.SetShipFromZip("");
		obj.SetShipToZip("");
		obj.SetTaxAmount("");
		obj.SetTaxExempt(0);

		}
		catch (PaymentGateway.CodedException) { } // mute exceptions raised at design time
		// Once this passes, no key is validated later, because every method sees rtk_pass already
		// true.
		if (PaymentGateway.ChannelState.IsActive()) {rtk_pass=true;}
		else if (rtk != null) {
			this.rtk = rtk;
			PaymentGateway.LicenseHelper.ValidateKey(21, typeof(Level2), rtk);
			rtk_pass = true;
		}
		else {
		// Runtime inside a web context: a RuntimeLicenseContext is installed temporarily. Any
		// exception is swallowed, so the control is still created, and rtk_pass stays false until
		// a later method call validates rtk.
		if ((GetHttpContext() != null) && (System.ComponentModel.LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Runtime)) {
			// LicenseManager.CurrentContext is process-wide, so the swap, the validation and the
			// restore must not interleave with another thread doing the same.
			lock (typeof(System.ComponentModel.LicenseManager)) {
				LicenseContext currentContext = LicenseManager.CurrentContext;
				try {
					System.ComponentModel.LicenseManager.CurrentContext = new PaymentGateway.RuntimeLicenseContext();
					System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
					System.ComponentModel.LicenseManager.Validate(typeof(Level2), this);
				} catch (Exception) {

				} finally {
					// Unlock comes before the restore because CurrentContext cannot be set while
					// it is locked; this finally block restores the caller's context even after a
					// failed Validate.
					System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
					System.ComponentModel.LicenseManager.CurrentContext = currentContext;
				}
			}
		} else {
			// Validate throws LicenseException if the provider returns null, which
			// Level2ExtraValues does only for a null context; the License it returns is kept for
			// disposal.
			lob = System.ComponentModel.LicenseManager.Validate(typeof(Level2), this);
		}
	}

	}

	/// <summary>
	/// Releases the license before the backing object; lob is cleared so a repeated call skips it,
	/// but obj is not cleared.
	/// </summary>
	private void MyDispose() {
		
		if (lob != null) {
			lob.Dispose();
			lob = null;
		}
		if (obj != null)
			obj.Dispose();
	}
    

	/// <include file='AdditionalInfo.xml' path='//AdditionalInfo/RuntimeLicense/*'/>
	[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Content), DefaultValue("")]
	[Description("Runtime license key (derived automatically from the development license).")]
	[Category("Level2")]
	public string RuntimeLicense{
		// Lazily asks LicenseHelper.GetKey when no key is stored; failures are ignored, so callers
		// get "" instead of null or an exception.
		get {
			if (rtk == null || rtk.Length <= 0) {
				try {
					int choice = 0;
					rtk = PaymentGateway.LicenseHelper.GetKey(21, typeof(Level2), ref choice);
				} catch (Exception) { }
			}
			if(rtk == null)
				return "";
			else
				return rtk;
		}
			// Null and "" leave the stored key unchanged. "-" is first stored and then cleared to
			// null by the second check, so the next get asks GetKey again.
			set {
			if (value != null && value.Length > 0)
				rtk = value;
			if (value == "-")
				rtk = null;
		}
	}

	#endregion
	
	#region Dispose

    /// <summary>
    /// MyDispose runs inside try so that base.Dispose still runs if releasing the license or the
    /// backing object throws.
    /// </summary>
    public override void Dispose() {
		try {
			MyDispose();
		} finally {
			base.Dispose();
		}
    }
	#endregion
	

	#region ASP.NET server control default support
	/// <summary>
	/// Draws a labelled box only when there is no current HttpContext, such as on a design surface;
	/// during a real request the control writes nothing. {0} takes the control's ToString and {1}
	/// its ID.
	/// </summary>
	protected override void Render(HtmlTextWriter output) {
		if (System.Web.HttpContext.Current == null)  // not running on the web
			output.Write(string.Format(aspxRenderTemplate, this, ID, @"E-Payment Integrator V6 from /n software - <a href='http://www.nsoftware.com/'>www.nsoftware.com</a>."));
	}
	#endregion

	/// <summary>Information about the component.</summary>
	[Description("Information about the component. Click to visit the product web page.")]
	[ParenthesizePropertyName(true)]
	[Editor(typeof(AboutLevel2TypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
	[DefaultValue("E-Payment Integrator V6 - www.nsoftware.com")]
	public string About {
		// Fixed text; the empty setter lets the designer assign the property without effect.
		get {
			return "E-Payment Integrator V6 [Build 6083]";
		}
		set {
		}
	}

	#region Events and Event Handling

	/// <summary>Information about errors during data delivery.</summary>
	[Description("Information about errors during data delivery.")]
	public event OnErrorHandler OnError {
		// Synchronized instance accessors lock on this control, so concurrent subscribe and
		// unsubscribe calls cannot lose a handler.
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add {
			_OnError = (OnErrorHandler)System.Delegate.Combine(_OnError, value);
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove {
			_OnError = (OnErrorHandler)System.Delegate.Remove(_OnError, value);
		}
	}
	private OnErrorHandler _OnError;

	/// <summary>
	/// Gets or sets an object that can be used to synchronize access to this component.
	/// </summary>
	[Description("Gets or sets an object that can be used to synchronize access to this component.")]
	[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	public object SyncRoot {
		// The constructor handed syncObj to the backing object; assigning another object here
		// routes through the backing object's setter.
		get { return obj.GetSyncRoot(); }
		set { obj.SetSyncRoot(value); }
	}

	/// <exclude/>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public void FireError(int errorCode, string description) {
		// Raises OnError only when a handler is attached. A handler exception is not rethrown: it
		// becomes a CodedException with code -1 that is passed to obj.ReportError. For example, a
		// handler throwing with message "x" yields "External application error: x".
		if (_OnError != null)
		{
			Level2ErrorEventArgs e = new Level2ErrorEventArgs();
			e.Charset = obj.GetCharset();
			e._ErrorCode = errorCode;
			e._Description = description;
			try {
				_OnError(this, e);
			} catch (Exception ex) {
				PaymentGateway.CodedException exception = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);
				obj.ReportError(exception);
			}
		}
	}
	#endregion

	#region Public Methods

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.SpecialFields"]/*'/>
	[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	[Description("A list of additional fields to send in the request.")]
	[Category("Level2")]
	public EPSpecialFieldList SpecialFields {
		get {
			try {
				// Builds a new wrapper over the backing list on each read; failures surface as
				// InPayException, not InPayLevel2Exception.
				return new EPSpecialFieldList(obj.GetSpecialFields(), false);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayException(ex);
			}
		}
	} // SpecialFields

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.DutyAmount"]/*'/>
	[Browsable(true),DefaultValue("")]
	[Description("Duty fees (if any) for imported goods.")]
	[Category("Level2")]
	public string DutyAmount {
		get {
			try {
				// Values pass through unchanged, and the class does no validation or formatting;
				// any rejection comes from the backing object as a CodedException.
				return obj.GetDutyAmount();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetDutyAmount(value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.FreightAmount"]/*'/>
	[Browsable(true),DefaultValue("")]
	[Description("Shipping charges associated with this transaction.")]
	[Category("Level2")]
	public string FreightAmount {
		get {
			try {
				return obj.GetFreightAmount();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetFreightAmount(value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.PONumber"]/*'/>
	[Browsable(true),DefaultValue("")]
	[Description("Purchase order number assigned by the merchant.")]
	[Category("Level2")]
	public string PONumber {
		get {
			try {
				return obj.GetPoNumber();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetPoNumber(value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.ShipFromZip"]/*'/>
	[Browsable(true),DefaultValue("")]
	[Description("Zip code the goods are being shipped from.")]
	[Category("Level2")]
	public string ShipFromZip {
		get {
			try {
				return obj.GetShipFromZip();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetShipFromZip(value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.ShipToZip"]/*'/>
	[Browsable(true),DefaultValue("")]
	[Description("Zip code the goods are being shipped TO.")]
	[Category("Level2")]
	public string ShipToZip {
		get {
			try {
				return obj.GetShipToZip();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetShipToZip(value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.TaxAmount"]/*'/>
	[Browsable(true),DefaultValue("")]
	[Description("Sales tax charged in addition to the original TransactionAmount.")]
	[Category("Level2")]
	public string TaxAmount {
		get {
			try {
				return obj.GetTaxAmount();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetTaxAmount(value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.TaxExempt"]/*'/>
	[Browsable(true),DefaultValue(Level2TaxExempts.teNotProvided)]
	[Description("Specifies the tax exempt status of the transaction.")]
	[Category("Level2")]
	public Level2TaxExempts TaxExempt {
		get {
			try {
				// The int is cast straight to the enum, so a value with no named member comes back
				// as an unnamed enum value instead of failing.
				return (Level2TaxExempts)obj.GetTaxExempt();
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}

		set {
			try {
				obj.SetTaxExempt((int)value);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayLevel2Exception(ex);
			}
		}
	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.AddSpecialField"]/*'/>
	public void AddSpecialField(string name, string val) {
		// rtk may still be null here when no key was supplied; a throwing ValidateKey leaves
		// rtk_pass false, so the next call tries again.
		if (!rtk_pass) {
			PaymentGateway.LicenseHelper.ValidateKey(21, typeof(Level2), rtk);
			rtk_pass = true;
		}

		try {
			// The pair is stored on the backing object and is then visible through the
			// SpecialFields list.
			obj.AddField(name, val);
		} catch (PaymentGateway.CodedException ex) {
			throw new InPayLevel2Exception(ex);
		}

	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.Config"]/*'/>
	public string Config(string configurationString) {
		if (!rtk_pass) {
			PaymentGateway.LicenseHelper.ValidateKey(21, typeof(Level2), rtk);
			rtk_pass = true;
		}

		// Exact, case-sensitive match; "NodeID" never reaches the backing object's Config.
		if (configurationString == "NodeID")
		{
			return PaymentGateway.NodeIdentity.GetNodeId();
		}

		try {
			return obj.Config(configurationString);
		} catch (PaymentGateway.CodedException ex) {
			throw new InPayLevel2Exception(ex);
		}

	}

	/// <include file='doc_Level2.xml' path='docs/doc[@for="Level2.GetAggregate"]/*'/>
	public string GetAggregate() {
		if (!rtk_pass) {
			PaymentGateway.LicenseHelper.ValidateKey(21, typeof(Level2), rtk);
			rtk_pass = true;
		}

		try {
			// Returns the backing object's XML form of all Level 2 values set so far.
			return obj.ToXml();
		} catch (PaymentGateway.CodedException ex) {
			throw new InPayLevel2Exception(ex);
		}

	}
	#endregion
}

internal sealed class Level2ExtraValues : LicenseProvider
{
	/// <summary>
	/// Returns null only for a null context, which makes Validate throw. At runtime a saved key
	/// wins: its bytes plus a terminating NUL become the license, and the key is pushed into the
	/// control. Otherwise GetKey's result is saved into the context, and a ByteLicense with no
	/// bytes is returned, so Validate still succeeds.
	/// </summary>
	public override License GetLicense(LicenseContext context, Type type, Object instance, bool allowExceptions)
	{
		int defType = 0;
		PaymentGateway.ByteLicense lic = null;
		string key;
		Level2 c;
		if (null == context) {
			return null;
		}

		if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
			key = null;
			try {
				key = context.GetSavedLicenseKey(type, null);
			} catch (System.Security.SecurityException) {
			} catch (UriFormatException) {
			}
			if (key != null)
			{
				lic = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(key + "\0"));
				// The instance must be a non-null Level2; a null instance or another type throws
				// here.
				c = (Level2)instance;
				c.RuntimeLicense = key;
			}
			if (lic != null)
			{
				return lic;
			}

		}

		// Reached at design time, or at runtime when no key was saved, so lic is still null.
		if (lic == null)
		{
			key = null;
			try {
				key = PaymentGateway.LicenseHelper.GetKey(21, type, ref defType);
			} catch (Exception) { }
			if (key != null)
				context.SetSavedLicenseKey(type, key);
		}
		return new PaymentGateway.ByteLicense(null);
	}
}

/// <exclude/>
	[System.Runtime.InteropServices.ComVisible(false)]
    public class AboutLevel2TypeEditor : PaymentGateway.TypeEditorBase {
		/// <summary>
		/// Shows the About dialog through the base editor, passing the same product number 21 used
		/// for key validation.
		/// </summary>
		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value){
	 		return base.EditAbout(21, context, provider, value);
		}
    } // AboutLevel2TypeEditor
}
