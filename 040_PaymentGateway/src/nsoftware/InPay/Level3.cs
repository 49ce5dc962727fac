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
public class Level3ErrorEventArgs : EventArgs {
	internal string Charset = null;

    /// <summary>
    /// The error code received from the component.
    /// </summary>
    public int ErrorCode {
		get { 
			return _ErrorCode;
		}
	}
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
public class InPayLevel3Exception : InPayException {
	
	/// <summary>Initializes the exception with no message and a value of zero for ErrorCode.</summary>
	public InPayLevel3Exception() : base() {}
	
	/// <summary>Initializes the exception with the provided message and a value of zero for ErrorCode.</summary>
	/// <param name="msg">The message.</param>
	public InPayLevel3Exception(string msg) : base(msg) {}
	
	/// <summary>Initializes the exception with the provided message and inner exception.</summary>
	/// <param name="msg">The message.</param>
	/// <param name="e">The inner exception.</param>
	public InPayLevel3Exception(string msg, Exception e) : base(msg, e) {}

	protected InPayLevel3Exception(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) : base (info, context){}

	[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter = true)]
	public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context){
		base.GetObjectData(info, context);
	}

	internal InPayLevel3Exception(PaymentGateway.CodedException e):base(e){}
}
#endregion

/// <summary>
///   The Level3 control is used to provide Level 3 data for Corporate Purchasing Cards.
/// </summary>
[DefaultEvent("OnError")]
[LicenseProvider(typeof(Level3ExtraValues))]

public class Level3 : Control, PaymentGateway.IFaultListener {
	
	#region Variable Declarations
	private PaymentGateway.Level3Data obj;

	#region Event handling Declarations

    public delegate void OnErrorHandler(object sender, Level3ErrorEventArgs e);
	#endregion
	#endregion
	#region Runtime License methods and data

	private bool rtk_pass = false;
	private object syncObj;
	private string rtk;
	private License lob;
	static readonly object licenseManagerLock = new object();

	static object httpCtx = null;
	static object GetHttpContextBase() {
		return System.Web.HttpContext.Current;
	}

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
	public Level3()  : this(null, null) {} 

	/// <summary>Initializes a new instance of the control with the specified container.</summary>
	/// <param name="rtk">The runtime license key.</param>
	public Level3(string rtk): this(null, rtk) {}
    
	/// <summary>Initializes a new instance of the control with the specified container.</summary>
	/// <param name="container">The container that will contain this control.</param>
	public Level3(IContainer container): this(container, null) {}

	/// <summary>Initializes a new instance of the control with the specified container.</summary>
	/// <param name="container">The container that will contain this control.</param>
	/// <param name="rtk">The runtime license key.</param>
	static string aspxRenderTemplate = @"<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";
	public Level3(IContainer container, string rtk)  {
		//Required by the designer
		if (container != null) {
			container.Add(this);
		}

		// Unlike Level2, no default values are set on the data object here.
		try {
			
		syncObj = new object();
		obj = new PaymentGateway.Level3Data(this, syncObj);

		}
		catch (PaymentGateway.CodedException) { } // mute exceptions raised at design time
		// Same order as Level2: an active channel state skips checks, an explicit key is validated
		// immediately and can make construction throw.
		if (PaymentGateway.ChannelState.IsActive()) {rtk_pass=true;}
		else if (rtk != null) {
			this.rtk = rtk;
			PaymentGateway.LicenseHelper.ValidateKey(22, typeof(Level3), rtk);
			rtk_pass = true;
		}
		else {
		// Same run-time check as Level2, under the Level3 type; failures are swallowed and the
		// previous licence context is always restored.
		if ((GetHttpContext() != null) && (System.ComponentModel.LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Runtime)) {
			lock (typeof(System.ComponentModel.LicenseManager)) {
				LicenseContext currentContext = LicenseManager.CurrentContext;
				try {
					System.ComponentModel.LicenseManager.CurrentContext = new PaymentGateway.RuntimeLicenseContext();
					// The lock key must match the one given to UnlockContext below.
					System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
					System.ComponentModel.LicenseManager.Validate(typeof(Level3), this);
				} catch (Exception) {

				} finally {
					// Unlocked before restoring, because a locked context cannot be replaced.
					System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
					System.ComponentModel.LicenseManager.CurrentContext = currentContext;
				}
			}
		} else {
			// Design-time or non-web validation; the returned licence is kept for MyDispose and
			// failures propagate.
			lob = System.ComponentModel.LicenseManager.Validate(typeof(Level3), this);
		}
	}

	}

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
	[Category("Level3")]
	public string RuntimeLicense{
		get {
			// Derived on first read; failures leave the key null, shown as an empty string.
			if (rtk == null || rtk.Length <= 0) {
				try {
					int choice = 0;
					rtk = PaymentGateway.LicenseHelper.GetKey(22, typeof(Level3), ref choice);
				} catch (Exception) { }
			}
			if(rtk == null)
				return "";
			else
				return rtk;
		}
			set {
			// Null or empty leaves the key unchanged; only "-" clears it.
			if (value != null && value.Length > 0)
				rtk = value;
			if (value == "-")
				rtk = null;
		}
	}

	#endregion
	
	#region Dispose

    /// <summary>
    /// base.Dispose still runs if MyDispose throws.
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
	protected override void Render(HtmlTextWriter output) {
		if (System.Web.HttpContext.Current == null)  // not running on the web
			output.Write(string.Format(aspxRenderTemplate, this, ID, @"E-Payment Integrator V6 from /n software - <a href='http://www.nsoftware.com/'>www.nsoftware.com</a>."));
	}
	#endregion

	/// <summary>Information about the component.</summary>
	[Description("Information about the component. Click to visit the product web page.")]
	[ParenthesizePropertyName(true)]
	[Editor(typeof(AboutLevel3TypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
	[DefaultValue("E-Payment Integrator V6 - www.nsoftware.com")]
	public string About {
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
		get { return obj.GetSyncRoot(); }
		set { obj.SetSyncRoot(value); }
	}

	/// <exclude/>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public void FireError(int errorCode, string description) {
		if (_OnError != null)
		{
			Level3ErrorEventArgs e = new Level3ErrorEventArgs();
			e.Charset = obj.GetCharset();
			e._ErrorCode = errorCode;
			e._Description = description;
			try {
				// Handler exceptions are reported back to the data object with code -1 and never
				// rethrown.
				_OnError(this, e);
			} catch (Exception ex) {
				PaymentGateway.CodedException exception = new PaymentGateway.CodedException(ex, -1, "External application error: " + ex.Message);
				obj.ReportError(exception);
			}
		}
	}
	#endregion

	#region Public Methods

	/// <include file='doc_Level3.xml' path='docs/doc[@for="Level3.LineItems"]/*'/>
	[Browsable(true),DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	[Description("A collection of line items to be included in the Level 3 addendum.")]
	[Category("Level3")]
	public EPLineItemList LineItems{
		get {
			try {
				// A new wrapper is built on every read over the current line items.
				return new EPLineItemList(obj.GetLineItems(), false);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayException(ex);
			}
		}
	} // LineItems

	/// <include file='doc_Level3.xml' path='docs/doc[@for="Level3.SpecialFields"]/*'/>
	[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
	[Description("A list of additional fields to send in the request.")]
	[Category("Level3")]
	public EPSpecialFieldList SpecialFields {
		get {
			try {
				// Special fields are read from the line-item store of the data object, the same
				// store AddSpecialField writes to.
				return new EPSpecialFieldList(obj.GetSpecialFields(), false);
			} catch (PaymentGateway.CodedException ex) {
				throw new InPayException(ex);
			}
		}
	} // SpecialFields


	/// <include file='doc_Level3.xml' path='docs/doc[@for="Level3.AddSpecialField"]/*'/>
	public void AddSpecialField(string name, string val) {
		// Checked once; after the first success this is skipped, including when the key is null.
		if (!rtk_pass) {
			PaymentGateway.LicenseHelper.ValidateKey(22, typeof(Level3), rtk);
			rtk_pass = true;
		}

		try {
			// Fields go to the line-item store, not a separate field list.
			obj.AddLineItemField(name, val);
		} catch (PaymentGateway.CodedException ex) {
			throw new InPayLevel3Exception(ex);
		}

	}

	/// <include file='doc_Level3.xml' path='docs/doc[@for="Level3.Config"]/*'/>
	public string Config(string configurationString) {
		if (!rtk_pass) {
			PaymentGateway.LicenseHelper.ValidateKey(22, typeof(Level3), rtk);
			rtk_pass = true;
		}

		// Handled locally, never passed to the data object.
		if (configurationString == "NodeID")
		{
			return PaymentGateway.NodeIdentity.GetNodeId();
		}

		try {
			return obj.Config(configurationString);
		} catch (PaymentGateway.CodedException ex) {
			throw new InPayLevel3Exception(ex);
		}

	}

	/// <include file='doc_Level3.xml' path='docs/doc[@for="Level3.GetAggregate"]/*'/>
	public string GetAggregate() {
		if (!rtk_pass) {
			PaymentGateway.LicenseHelper.ValidateKey(22, typeof(Level3), rtk);
			rtk_pass = true;
		}

		try {
			return obj.ToXml();
		} catch (PaymentGateway.CodedException ex) {
			throw new InPayLevel3Exception(ex);
		}

	}
	#endregion
}

internal sealed class Level3ExtraValues : LicenseProvider
{
	public override License GetLicense(LicenseContext context, Type type, Object instance, bool allowExceptions)
	{
		int defType = 0;
		PaymentGateway.ByteLicense lic = null;
		string key;
		Level3 c;
		if (null == context) {
			return null;
		}

		// Prefers the key saved in a runtime context and also copies it onto the Level3 instance.
		if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
			key = null;
			try {
				key = context.GetSavedLicenseKey(type, null);
			} catch (System.Security.SecurityException) {
			} catch (UriFormatException) {
			}
			if (key != null)
			{
				// Null-terminated bytes in the system default encoding.
				lic = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(key + "\0"));
				c = (Level3)instance;
				c.RuntimeLicense = key;
			}
			if (lic != null)
			{
				return lic;
			}

		}

		if (lic == null)
		{
			key = null;
			try {
				// Looked up under the Level3 identifier; saved in the context only if found.
				key = PaymentGateway.LicenseHelper.GetKey(22, type, ref defType);
			} catch (Exception) { }
			if (key != null)
				context.SetSavedLicenseKey(type, key);
		}
		// An empty licence is returned whether or not a key was found.
		return new PaymentGateway.ByteLicense(null);
	}
}

/// <exclude/>
	[System.Runtime.InteropServices.ComVisible(false)]
    public class AboutLevel3TypeEditor : PaymentGateway.TypeEditorBase {
		public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value){
	 		return base.EditAbout(22, context, provider, value);
		}
    } // AboutLevel3TypeEditor
}
