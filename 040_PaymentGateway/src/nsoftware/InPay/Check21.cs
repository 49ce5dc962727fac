/*
 * Wraps a component engine in an ASP.NET control that assembles X9.37 check files from a list of
 * checks and can upload them over FTP or FTPS. The constructor creates the engine with a private
 * lock object, seeds its defaults, and then settles licensing through one of four paths: an
 * already licensed channel state, an explicit runtime key, a web runtime license context, or a
 * plain LicenseManager check. Most public properties forward to a getter or setter on the engine
 * and rethrow the engine's CodedException as an InPay exception type. The five operation methods
 * first validate the runtime key once if construction left it unchecked. Engine callbacks arrive
 * through the Fire methods, which copy their data into event-argument objects and route handler
 * exceptions back to the engine as errors.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Runtime.CompilerServices;
using nsoftware.InPay;

namespace nsoftware.InPay{
	/// <summary>The InPay Check 21 control.</summary>
	/// <remarks>
	///   The Check 21 component constructs X9.37 check files for submission to banks from a list of checks and their images.
	/// </remarks>
	[DefaultEvent("OnStatus")]
	[LicenseProvider(typeof(Check21ExtraValues))]
	public class Check21 : System.Web.UI.Control, PaymentGateway.ISslEvents, PaymentGateway.IStatusEvents2 {

		#region Variables

		/// <summary>
		/// Key passed to both LicenseManager.LockContext and UnlockContext, so the temporary
		/// license context swap in the constructor is locked and released with the same object;
		/// being static, it is shared by every instance.
		/// </summary>
		private static readonly object	licenseManagerLock = new object();
		/// <summary>
		/// Engine that holds all file, check, FTP and SSL state; nearly every property and method
		/// below delegates to it, and MyDispose disposes it.
		/// </summary>
		private PaymentGateway.ComponentEngine	obj = null;
		/// <summary>
		/// Lock object handed to the engine at construction; assigning SyncRoot later replaces the
		/// object the engine uses, so the two can differ.
		/// </summary>
		private object					syncObj;

		/// <summary>
		/// Runtime license key, set by the constructor or the RuntimeLicense setter, and read
		/// whenever an operation method has to validate a key lazily.
		/// </summary>
		private string						rtk;
		/// <summary>
		/// License returned by LicenseManager.Validate on the non-web path; MyDispose releases it.
		/// </summary>
		private System.ComponentModel.License	lob;
		/// <summary>
		/// Static override for the HTTP context; while it is null, GetHttpContext falls back to
		/// HttpContext.Current.
		/// </summary>
		private static object				httpCtx = null;
		#endregion

		private static object GetHttpContextBase() {
			return System.Web.HttpContext.Current;
		}
		private static object GetHttpContext() {
			// Any exception while reading the context becomes null, which sends the constructor
			// down the plain LicenseManager.Validate path instead of the web runtime path.
			try {
				return httpCtx != null ? httpCtx : GetHttpContextBase();
			} catch { return null; }
		}

		#region Constructors

		///<summary>Creates a new instance of Check21.</summary>
		public Check21() : this((IContainer)null, (string)null) {
		}

		///<summary>Creates a new instance of Check21.</summary>
		public Check21(string rtk) : this((IContainer)null, rtk) {
		}

		///<summary>Creates a new instance of Check21.</summary>
		public Check21(IContainer container) : this (container, (string)null) {
		}

		#endregion

		/// <summary>
		/// Becomes true once licensing is satisfied. While it is false, each operation method calls
		/// ValidateRuntimeKey with rtk before touching the engine, and sets this flag only after
		/// that call returns, so a failed check is retried on the next call.
		/// </summary>
		private bool rtk_pass = false;

		#region Constructors (Main)

		///<summary>Creates a new instance of Check21.</summary>
		public Check21(IContainer container, string rtk) {
			// The instance is added before any licensing check, so the container holds it even if
			// validation below throws.
			if(container != null) container.Add(this);

			// A CodedException from creating or seeding the engine is swallowed and construction
			// continues to licensing; if the engine constructor itself threw, obj remains null.
			try {
				{
					syncObj = new Object();
					this.obj = new PaymentGateway.ComponentEngine(this, syncObj);
					// Seeds the engine: empty strings for the text properties and the integer
					// codes 1, 0 and 0 for CollectionType, RecordType and SSLStartMode.
					this.obj.SetBusinessDate("");
					this.obj.SetCashLetterId("");
					this.obj.SetCollectionType(1);
					this.obj.SetCycleNumber("");
					this.obj.SetDestinationName("");
					this.obj.SetDestinationRoutingNumber("");
					this.obj.SetDocumentationType("");
					this.obj.SetFilename("");
					this.obj.SetRecordType(0);
					this.obj.SetReturnRoutingNumber("");
					this.obj.SetSettlementDate("");
					this.obj.SetSslStartMode(0);
				}
			}
			catch (PaymentGateway.CodedException) { }

			// When the channel state already reports a license, every key check is skipped, rtk is
			// left unset and no lob is created.
			if (PaymentGateway.ChannelState.IsLicensed()) {
				rtk_pass = true;
				return;
			}

			// An explicit key is validated immediately; if ValidateRuntimeKey throws, the
			// exception propagates out of the constructor and no instance is returned.
			if(rtk != null) {
				this.rtk = rtk;
				PaymentGateway.LicenseHelper.ValidateRuntimeKey(33, typeof(Check21), rtk);
				rtk_pass = true;
			} else if(GetHttpContext() != null && System.ComponentModel.LicenseManager.CurrentContext.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
				// Web runtime path; locking on the LicenseManager type serializes the context swap
				// below across threads in this process.
				lock(typeof(System.ComponentModel.LicenseManager)) {
			System.ComponentModel.LicenseContext licenseContext = System.ComponentModel.LicenseManager.CurrentContext;
			try {
				// The current context is replaced by a RuntimeLicenseContext and the manager is
				// locked, then Validate runs through the Check21ExtraValues provider named in the
				// class attribute; the returned license is discarded and any failure is ignored,
				// so rtk_pass stays false and the key is checked again on the first operation
				// call.
				System.ComponentModel.LicenseManager.CurrentContext = new PaymentGateway.RuntimeLicenseContext();
				System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
				System.ComponentModel.LicenseManager.Validate(typeof(Check21), this);

			} catch (Exception) {
			} finally {
				// Unlocking must come before restoring CurrentContext, because LicenseManager
				// refuses to change its context while it is locked; doing both in finally restores
				// the caller's context even when Validate throws.
				System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
				System.ComponentModel.LicenseManager.CurrentContext = licenseContext;
			}
			}} else {
				// Outside a web runtime the license is kept in lob for disposal. Validate throws
				// LicenseException when no license is granted; otherwise rtk_pass still stays
				// false, so the first operation method validates rtk.
				lob = System.ComponentModel.LicenseManager.Validate(typeof(Check21), this);
			}
}
		#endregion


		#region Events

		/// <summary>Clean up the control instance.</summary>
		private void MyDispose() {
			// lob is cleared after disposal so a second call skips it.
			if (lob != null) {
				lob.Dispose();
				lob = null;
			}
			if (obj != null) obj.Dispose();
		}

		#endregion

		#region Properties (Private)
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("Check21")]
		[DefaultValue(""), Description("Runtime license key (derived automatically from the development license).")]
		public string RuntimeLicense {
		// Returns the stored key when it is non-empty; otherwise asks LicenseHelper for a key,
		// caches it in rtk, and returns an empty string if nothing was obtained or the lookup
		// threw.
		get { if(!(this.rtk == null || this.rtk.Length <= 0)) return this.rtk; else { try { int i = new int();
		this.rtk = PaymentGateway.LicenseHelper.GetRuntimeKey(33, typeof(Check21), ref i);
		} catch(System.Exception) { } return (this.rtk == null) ? "" : this.rtk; } }
		// Null and empty values leave the key unchanged. The value "-" first passes the length
		// test and is stored, then the second test clears rtk to null, so the next get derives a
		// key again.
		set { if(value != null && value.Length > 0) this.rtk = value;  if(value == "-") this.rtk = null; }
		}

		/// <summary>
		/// Format slots: {0} is the control itself via its ToString, {1} the control ID, {2} the
		/// text Render supplies.
		/// </summary>
		private static string aspxRenderTemplate = "<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";
        #endregion

		#region Events (Private)
		public override void Dispose() {
			try {
				MyDispose();
			} finally {
				base.Dispose();
			}
		}
		protected override void Render(HtmlTextWriter output) {
			// The box is written only when there is no current HTTP request; during a live request
			// the control emits no markup at all.
			if (HttpContext.Current == null) {
				output.Write(String.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from Example Vendor - <a href='http://www.vendor.example/'>www.vendor.example</a>."));
			}
		}

		#endregion

		#region Properties (Public)
		/// <summary>Information about the component. Click to visit the product web page.</summary>
		[Editor(typeof(AboutCheck21TypeEditor), typeof(UITypeEditor)), ParenthesizePropertyName(true), DefaultValue("E-Payment Integrator V6 - www.vendor.example"), Description("Information about the component. Click to visit the product web page.")]
		public string About {
			// Fixed text; the setter ignores any value assigned to it.
			get { return "E-Payment Integrator V6 [Build 6083]"; } 
			set {} 
		}
		#endregion

		#region Events (Public)
		public delegate void OnErrorHandler(object sender, Check21ErrorEventArgs e);
		/// <summary>Information about non-fatal errors encountered during file construction.</summary>
		[Description("Information about non-fatal errors encountered during file construction.")]
		public event OnErrorHandler OnError;	
		public delegate void OnSSLServerAuthenticationHandler(object sender, Check21SSLServerAuthenticationEventArgs e);
		/// <summary>Fired after the server presents its certificate to the client.</summary>
		[Description("Fired after the server presents its certificate to the client.")]
		public event OnSSLServerAuthenticationHandler OnSSLServerAuthentication;	
		public delegate void OnSSLStatusHandler(object sender, Check21SSLStatusEventArgs e);
		/// <summary>Shows the progress of the secure connection.</summary>
		[Description("Shows the progress of the secure connection.")]
		public event OnSSLStatusHandler OnSSLStatus;	
		public delegate void OnStatusHandler(object sender, Check21StatusEventArgs e);
		/// <summary>Traces the commands sent to the server, and the respective replies.</summary>
		[Description("Traces the commands sent to the server, and the respective replies.")]
		public event OnStatusHandler OnStatus;	
		/// <summary>Gets or sets an object that can be used to synchronize access to this component.</summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		[Browsable(false), Description("Gets or sets an object that can be used to synchronize access to this component.")]
		public Object SyncRoot {
			// Read through the engine's ChannelState view, while the setter calls the engine
			// directly.
			get { return ((PaymentGateway.ChannelState)this.obj).GetSyncRoot(); }
			set { this.obj.SetSyncRoot(value); }
		}

		/// <exclude/>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		public void FireError(int errorCode, string description) {
			{
				// Nothing is built when no handler is attached. A handler exception is wrapped
				// with code -1 and an "External application error: " prefix and handed to
				// obj.ReportError; unlike the other Fire methods, OnError is not raised again,
				// which would call the same failing handler.
				if(OnError != null) {
					Check21ErrorEventArgs e = new Check21ErrorEventArgs();
					e.Charset = obj.GetCharset();
					e._ErrorCode = errorCode;
					e._Description = description;
					try {
						OnError(this, e);
					} catch (Exception _ex) {
						PaymentGateway.CodedException _svse = new PaymentGateway.CodedException(_ex, -1, "External application error: " + _ex.Message);
						obj.ReportError(_svse);
					}
				}
			}
		}
		/// <exclude/>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		public void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept) {
			{
				// accept is a one-element array used as an in/out flag: element 0 seeds e.Accept,
				// and the handler's final choice is written back into it.
				if(OnSSLServerAuthentication != null) {
					Check21SSLServerAuthenticationEventArgs e = new Check21SSLServerAuthenticationEventArgs();
					e.Charset = obj.GetCharset();
					e._CertEncodedB = certEncoded;
					e._CertSubject = certSubject;
					e._CertIssuer = certIssuer;
					e._Status = status;
					e._Accept = accept[0];
					try {
						OnSSLServerAuthentication(this, e);
					} catch (Exception _ex) {
						PaymentGateway.CodedException _svse = new PaymentGateway.CodedException(_ex, -1, "External application error: " + _ex.Message);
						// A failing handler is reported first through OnError with the wrapped
						// code and description, then to the engine.
						if(OnError != null) {
							Check21ErrorEventArgs err = new Check21ErrorEventArgs();
							err._ErrorCode = _svse.ErrorCode();
							err._Description = _svse.GetDescription();
							OnError(this, err);
						}
						obj.ReportError(_svse);
						
					}
					// Copied back even when the handler threw, so an Accept change made before the
					// exception still reaches the engine.
					accept[0] = e._Accept;
				}
			}
		}
		/// <exclude/>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		public void FireSSLStatus(string message) {
			{
				// Same pattern as FireStatus: no handler means no work, and a handler exception
				// goes to OnError and then to obj.ReportError.
				if(OnSSLStatus != null) {
					Check21SSLStatusEventArgs e = new Check21SSLStatusEventArgs();
					e.Charset = obj.GetCharset();
					e._Message = message;
					try {
						OnSSLStatus(this, e);
					} catch (Exception _ex) {
						PaymentGateway.CodedException _svse = new PaymentGateway.CodedException(_ex, -1, "External application error: " + _ex.Message);
						if(OnError != null) {
							Check21ErrorEventArgs err = new Check21ErrorEventArgs();
							err._ErrorCode = _svse.ErrorCode();
							err._Description = _svse.GetDescription();
							OnError(this, err);
						}
						obj.ReportError(_svse);
						
					}
				}
			}
		}
		/// <exclude/>
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		public void FireStatus(string message) {
			{
				// Handler exceptions are wrapped with code -1, raised through OnError if attached,
				// and then reported to the engine.
				if(OnStatus != null) {
					Check21StatusEventArgs e = new Check21StatusEventArgs();
					e.Charset = obj.GetCharset();
					e._Message = message;
					try {
						OnStatus(this, e);
					} catch (Exception _ex) {
						PaymentGateway.CodedException _svse = new PaymentGateway.CodedException(_ex, -1, "External application error: " + _ex.Message);
						if(OnError != null) {
							Check21ErrorEventArgs err = new Check21ErrorEventArgs();
							err._ErrorCode = _svse.ErrorCode();
							err._Description = _svse.GetDescription();
							OnError(this, err);
						}
						obj.ReportError(_svse);
						
					}
				}
			}
		}

		#endregion	

		#region Methods (Public)

	/// <summary>Builds the file and uploads it to the bank.</summary>
	public void BuildAndUploadFile() {
		// Lazy license check for instances whose constructor did not set rtk_pass; if validation
		// throws, the flag stays false and the next call tries again.
		if (rtk_pass == false) {
			PaymentGateway.LicenseHelper.ValidateRuntimeKey(33, typeof(Check21), rtk);
			rtk_pass = true;
		}
		try {
			obj.BuildAndUploadFile();
		}
		catch(PaymentGateway.CodedException _svse) {
			// Engine errors surface as InPayCheck21Exception wrapping the original CodedException.
			throw new InPayCheck21Exception(_svse);
		}
	}

	/// <summary>Builds the X9.37 file from the current properties and checks.</summary>
	public void BuildFile() {
		if (rtk_pass == false) {
			PaymentGateway.LicenseHelper.ValidateRuntimeKey(33, typeof(Check21), rtk);
			rtk_pass = true;
		}
		try {
			// The built file is read back through FileDataB or FileData, both of which fetch the
			// engine's file data.
			obj.BuildFile();
		}
		catch(PaymentGateway.CodedException _svse) {
			throw new InPayCheck21Exception(_svse);
		}
	}

	/// <summary>Sets or retrieves a configuration setting.</summary>
	public string Config(string configurationString) {
		if (rtk_pass == false) {
			PaymentGateway.LicenseHelper.ValidateRuntimeKey(33, typeof(Check21), rtk);
			rtk_pass = true;
		}
		// The "NodeID" key is answered locally from NodeIdentity and never reaches the engine;
		// every other string is passed through unchanged. Comparison is exact and case-sensitive.
		if (configurationString == "NodeID") {
			return PaymentGateway.NodeIdentity.GetNodeId();
		}
		try {
			return obj.Config(configurationString);
		}
		catch(PaymentGateway.CodedException _svse) {
			throw new InPayCheck21Exception(_svse);
		}
	}

	/// <summary>Interrupt the current method action.</summary>
	public void Interrupt() {
		if (rtk_pass == false) {
			PaymentGateway.LicenseHelper.ValidateRuntimeKey(33, typeof(Check21), rtk);
			rtk_pass = true;
		}
		try {
			// Still subject to the license check, so on an unlicensed instance this throws before
			// the engine is touched.
			obj.Interrupt();
		}
		catch(PaymentGateway.CodedException _svse) {
			throw new InPayCheck21Exception(_svse);
		}
	}

	/// <summary>Resets the component.</summary>
	public void Reset() {
		if (rtk_pass == false) {
			PaymentGateway.LicenseHelper.ValidateRuntimeKey(33, typeof(Check21), rtk);
			rtk_pass = true;
		}
		try {
			// Engine-side reset only; rtk and rtk_pass are left as they are, so licensing is not
			// rechecked.
			obj.Reset();
		}
		catch(PaymentGateway.CodedException _svse) {
			throw new InPayCheck21Exception(_svse);
		}
	}	
		#endregion	
		#region Properties (Public)

		#region Checks Property

		/// <summary>Collection of checks to be written to the file.</summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		[Category("Check21"), Browsable (false), Description("Collection of checks to be written to the file.")]
		public CheckDetailList Checks {
			get { 
				try {
					// Each read builds a new CheckDetailList around the engine's collection;
					// engine errors here surface as the general InPayException rather than
					// InPayCheck21Exception.
					return new CheckDetailList(this.obj.GetChecks(), false);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayException(_ex);
				}
			}
		}
		#endregion	

		#region FTP Property

		/// <summary>Information about the FTP or FTPS server you're uploading to.</summary>
		[Category("Check21"), Browsable(false), Description("Information about the FTP or FTPS server you're uploading to.")]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public FTPConnection FTP {
			get { 
				try {
					// A new FTPConnection wrapper is made on each read; null maps to null in both
					// directions.
					PaymentGateway.TimeoutSettings v = obj.GetFtp();
					return (v == null) ? null : new FTPConnection(v);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				obj.SetFtp((value == null) ? null : value.Unwrap());
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		private bool ShouldSerializeFTP() {
			// Designer serialization hook: FTP is serialized only when the engine reports
			// settings; evaluating it goes through the getter and can throw.
			return !(FTP == null);			
		}
		#endregion

		#region Origin Property

		/// <summary>Contains information about the originator of this file and the checks contained within.</summary>
		[Category("Check21"), Browsable(false), Description("Contains information about the originator of this file and the checks contained within.")]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public Origin Origin {
			get { 
				try {
					// Same wrapping scheme as FTP: a new Origin per read, with null kept as null.
					PaymentGateway.FourPartBuffer v = obj.GetOrigin();
					return (v == null) ? null : new Origin(v);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				obj.SetOrigin((value == null) ? null : value.Unwrap());
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		private bool ShouldSerializeOrigin() {
			// Origin is serialized only when the engine holds one.
			return !(this.Origin == null);			
		}
		#endregion

		#region SSLAcceptServerCert Property

		/// <summary>Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.</summary>
		[Category("Check21"), Browsable(true), Description("Instructs the component to unconditionally accept the server certificate that matches the supplied certificate.")]
		[Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		public Certificate SSLAcceptServerCert {
			get { 
				try {
					// Returns a fresh Certificate wrapper per read; setting null passes null to
					// the engine.
					PaymentGateway.Certificate2 v = obj.GetSslAcceptServerCert();
					return (v == null) ? null : new Certificate(v);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				obj.SetSslAcceptServerCert((value == null) ? null : value.Unwrap());
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLAcceptServerCert() {
			// Serialized only when a certificate is set.
			return !(this.SSLAcceptServerCert == null);			
		}
		#endregion

		#region SSLCert Property

		/// <summary>The certificate to be used during SSL negotiation.</summary>
		[Category("Check21"), Browsable(true), Description("The certificate to be used during SSL negotiation.")]
		[Editor(typeof(CertificateUITypeEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		public Certificate SSLCert {
			get { 
				try {
					// Same wrapping as SSLAcceptServerCert, but for the certificate presented
					// during negotiation.
					PaymentGateway.Certificate2 v = obj.GetSslCert();
					return (v == null) ? null : new Certificate(v);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				obj.SetSslCert((value == null) ? null : value.Unwrap());
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLCert() {
			// Serialized only when a certificate is set.
			return !(this.SSLCert == null);			
		}
		#endregion

		#region SSLServerCert Property

		/// <summary>The server certificate for the last established connection.</summary>
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Content)]
		[Category("Check21"), Browsable(true), Description("The server certificate for the last established connection.")]
		[ReadOnly(true)]
		public Certificate SSLServerCert {
			get { 
				try {
					// Read-only: there is no setter, and the value comes from the engine after a
					// connection.
					PaymentGateway.Certificate2 v = obj.GetSslServerCert();
					return (v == null) ? null : new Certificate(v);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		
		[EditorBrowsableAttribute(EditorBrowsableState.Never)]
		private bool ShouldSerializeSSLServerCert() {
			// Never serialized, because the value describes the last connection rather than
			// configuration.
			return false;			
		}
		#endregion

		#region BusinessDate Property

		/// <summary>The year, month, and day that designates the business date at the Bank of First Deposit.</summary>
		[Category("Check21"), Description("The year, month, and day that designates the business date at the Bank of First Deposit.")]
		[DefaultValue(""), Browsable(true)]
		public string BusinessDate {
			get { 
				try {
					return this.obj.GetBusinessDate();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetBusinessDate(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region CashLetterId Property

		/// <summary>A code used to uniquely identify the cash letter inside the file.</summary>
		[Category("Check21"), Description("A code used to uniquely identify the cash letter inside the file.")]
		[DefaultValue(""), Browsable(true)]
		public string CashLetterId {
			get { 
				try {
					return this.obj.GetCashLetterId();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetCashLetterId(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region CollectionType Property

		/// <summary>A code that indicates the type of cash letter and bundle contained in the file.</summary>
		[Category("Check21"), Description("A code that indicates the type of cash letter and bundle contained in the file.")]
		[DefaultValue(Check21CollectionTypes.ctForwardInfo), Browsable(true)]
		public Check21CollectionTypes CollectionType {
			get { 
				try {
					// The engine's integer is cast without a range check, so a value with no
					// matching enum member still comes back as a Check21CollectionTypes.
					return (Check21CollectionTypes) this.obj.GetCollectionType();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetCollectionType((int)value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region CycleNumber Property

		/// <summary>Denotes the cycle under which the file is created.</summary>
		[Category("Check21"), Description("Denotes the cycle under which the file is created.")]
		[DefaultValue(""), Browsable(true)]
		public string CycleNumber {
			get { 
				try {
					return this.obj.GetCycleNumber();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetCycleNumber(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region DestinationName Property

		/// <summary>The short name that identifies the institution that receives the file.</summary>
		[Category("Check21"), Description("The short name that identifies the institution that receives the file.")]
		[DefaultValue(""), Browsable(true)]
		public string DestinationName {
			get { 
				try {
					return this.obj.GetDestinationName();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetDestinationName(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region DestinationRoutingNumber Property

		/// <summary>This number identifies the institution that receives the file.</summary>
		[Category("Check21"), Description("This number identifies the institution that receives the file.")]
		[DefaultValue(""), Browsable(true)]
		public string DestinationRoutingNumber {
			get { 
				try {
					return this.obj.GetDestinationRoutingNumber();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetDestinationRoutingNumber(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region DocumentationType Property

		/// <summary>A code that indicates the type of documentation that supports all Checks records in the file.</summary>
		[Category("Check21"), Description("A code that indicates the type of documentation that supports all Checks records in the file.")]
		[DefaultValue(""), Browsable(true)]
		public string DocumentationType {
			get { 
				try {
					return this.obj.GetDocumentationType();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetDocumentationType(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region FileData Property

		/// <summary>Contains the binary contents of the X9.37 file created by the BuildFile method.</summary>
		[Category("Check21"), Description("Contains the binary contents of the X9.37 file created by the BuildFile method.")]
		[ReadOnly(true), Browsable(false)]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public byte[] FileDataB {
			get { 
				try {
					// Returns the engine's byte array as is; FileData decodes the same bytes to
					// text.
					return this.obj.GetFileData();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		/// <summary>Contains the binary contents of the X9.37 file created by the BuildFile method.</summary>
		[Category("Check21"), Description("Contains the binary contents of the X9.37 file created by the BuildFile method.")]
		[DefaultValue(""), Browsable(true)]
		[DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
		public string FileData {
			get { 
				try {
					// Decoded on every read with obj.GetCharset(); FileDataB is the variant for
					// the raw binary, since a text decode of binary content may not keep every
					// byte.
					return PaymentGateway.EncodingHelper.GetString(this.obj.GetFileData(), this.obj.GetCharset());
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region Filename Property

		/// <summary> Path and name of the file to be written to disk by the BuildFile method.</summary>
		[Category("Check21"), Description("Path and name of the file to be written to disk by the BuildFile method.")]
		[DefaultValue(""), Browsable(true)]
		public string Filename {
			get { 
				try {
					return this.obj.GetFilename();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetFilename(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region RecordType Property

		/// <summary>A code that indicates the type of records contained in this file.</summary>
		[Category("Check21"), Description("A code that indicates the type of records contained in this file.")]
		[DefaultValue(Check21RecordTypes.rtNoChecks), Browsable(true)]
		public Check21RecordTypes RecordType {
			get { 
				try {
					// Unchecked cast as with CollectionType: an engine code with no enum member is
					// still returned.
					return (Check21RecordTypes) this.obj.GetRecordType();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetRecordType((int)value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region ReturnRoutingNumber Property

		/// <summary>A routing number indicating the location to which returns and return notifications should be sent.</summary>
		[Category("Check21"), Description("A routing number indicating the location to which returns and return notifications should be sent.")]
		[DefaultValue(""), Browsable(true)]
		public string ReturnRoutingNumber {
			get { 
				try {
					return this.obj.GetReturnRoutingNumber();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetReturnRoutingNumber(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region SettlementDate Property

		/// <summary>The date that the institution that created the file expects settlement.</summary>
		[Category("Check21"), Description("The date that the institution that created the file expects settlement.")]
		[DefaultValue(""), Browsable(true)]
		public string SettlementDate {
			get { 
				try {
					return this.obj.GetSettlementDate();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetSettlementDate(value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion

		#region SSLStartMode Property

		/// <summary> Determines how the component starts the SSL negotiation. </summary>
		[Category("Check21"), Description("Determines how the component starts the SSL negotiation.")]
		[DefaultValue(Check21SSLStartModes.sslAutomatic), Browsable(true)]
		public Check21SSLStartModes SSLStartMode {
			get { 
				try {
					// Read through the engine's ChannelBase view, while the setter calls the
					// engine directly; the constructor seeds this as 0.
					return (Check21SSLStartModes) ((PaymentGateway.ChannelBase)this.obj).GetSslStartMode();
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
			set {
				try {
				this.obj.SetSslStartMode((int)value);
				}
				catch(PaymentGateway.CodedException _ex) {
					throw new InPayCheck21Exception(_ex);
				}
			}
		}
		#endregion
		#endregion
    }
}
