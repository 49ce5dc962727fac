/*
 * Wraps an ACH file conversion engine (PaymentGateway.AchFileConverter) as an ASP.NET control:
 * ConvertACH runs the engine's ConvertToXml and ConvertXML runs ConvertFromXml, both on the input,
 * output and verify settings held by the engine. Every property and method forwards to the single
 * engine in obj and rethrows a PaymentGateway.CodedException as InPayAchconverterException. The
 * constructor creates the engine with this control and a private lock object, then checks the
 * runtime license, either from the rtk key or through LicenseManager with AchconverterExtraValues
 * as provider. While rtk_pass is false, each public method validates the key first and then sets
 * the flag, so later calls skip the check. Dispose releases the license object and the engine.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Security.Permissions;
using System.Drawing.Design;
using System.Web.UI;
using System.Web;
using System.Web.Hosting;
using nsoftware.InPay;

namespace nsoftware.InPay {
	[DefaultEvent("OnError")]
	[LicenseProviderAttribute(typeof(AchconverterExtraValues))]
	public class Achconverter : System.Web.UI.Control, PaymentGateway.IErrorSink {

		#region Utils

		/// <summary>
		/// Token for LicenseManager.LockContext/UnlockContext, so that no other code can replace
		/// the temporary license context while the constructor validates under it.
		/// </summary>
		private static readonly object licenseManagerLock = new object();

		#endregion

		#region Runtime licensing helpers

		private static object httpCtx = null;
		
		/// <summary>
		/// Returns the current thread's request context, or null outside a request.
		/// </summary>
		private static object GetHttpContextBase() {
			return System.Web.HttpContext.Current;
		}
				
		/// <summary>
		/// Prefers httpCtx when it is non-null. Any exception gives null, and the constructor
		/// treats null as "not inside a web request".
		/// </summary>
		private static object GetHttpContext() {
			try {
				return httpCtx ?? GetHttpContextBase();
			} catch {
				return null;
			}
		}

		#endregion
		
		/// <summary>
		/// Conversion engine that every property and method forwards to; created in the constructor
		/// and disposed in MyDispose.
		/// </summary>
		private PaymentGateway.AchFileConverter obj = null;
		/// <summary>
		/// Default lock object handed to the engine at creation; SyncRoot can replace it through
		/// the engine.
		/// </summary>
		private object syncObj = null;
		/// <summary>
		/// Runtime key from the constructor or the RuntimeLicense setter; passed to
		/// ValidateRuntimeLicense on the first gated method call.
		/// </summary>
		private string rtk = null;
		/// <summary>
		/// True once licensing is disabled or a key check has returned; gates the one-time check in
		/// Config, ConvertACH, ConvertXML, Reset and the stream setters.
		/// </summary>
		private bool rtk_pass = false;
		#region Constructors and Destructor
		/// <summary>
		/// The three shorter constructors all chain here with a null container and/or null key.
		/// </summary>
		public Achconverter() : this((IContainer)null,(string)null) {
		}

		public Achconverter(string rtk) : this((IContainer)null, rtk) {
		}

		public Achconverter(IContainer container) : this(container, (string)null) {
		}

		public Achconverter(IContainer container, string rtk) {
			{
				// Registering with the container makes the container's disposal dispose this
				// control too.
				if (container != null) {
					container.Add(this);
				}
				
			}
			
			// Seeds the engine with empty input file, input string and output file and with verify
			// mode value 0 before any property is read.
			try {
				syncObj = new object();
				obj = new PaymentGateway.AchFileConverter(this, syncObj);
				obj.SetInputText("");
				obj.SetEncodedInput("");
				obj.SetOutputText("");
				obj.SetVerifyMode(0);
			} catch (PaymentGateway.CodedException ) {
			}
			


			// When licensing is disabled, rtk_pass is set here and no check ever runs later.
			if(PaymentGateway.ChannelState.IsLicensingEnabled() == false)
				rtk_pass = true;
			else
			{
			// An explicit key is validated at once; rtk_pass is set only after the call returns.
			if(rtk != null)
			{
				this.rtk = rtk;
				PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
				rtk_pass = true;
			}
			else { 
				// Inside a web request at runtime, validation runs under a RuntimeLicenseContext.
				// The License returned here is not stored in lob and its exceptions are discarded.
				if ((GetHttpContext() != null) 
					&& (System.ComponentModel.LicenseManager.CurrentContext.UsageMode == LicenseUsageMode.Runtime)) {
					// Locking on the LicenseManager type serializes this swap-validate-restore
					// sequence across all instances in the process.
					lock (typeof(System.ComponentModel.LicenseManager)) {
						LicenseContext licenseCtx = System.ComponentModel.LicenseManager.CurrentContext;
						try {				
							System.ComponentModel.LicenseManager.CurrentContext = new PaymentGateway.RuntimeLicenseContext();
							System.ComponentModel.LicenseManager.LockContext(licenseManagerLock);
							System.ComponentModel.LicenseManager.Validate(typeof(Achconverter), this);
						} catch (Exception ) {
						} finally {
							System.ComponentModel.LicenseManager.UnlockContext(licenseManagerLock);
							// Restored in finally, so other components see the original context
							// whether Validate succeeded or threw.
							System.ComponentModel.LicenseManager.CurrentContext = licenseCtx;
						}
					}
				} else {						
					// Outside a request, or at design time, LicenseManager asks the provider named
					// in the class attribute, AchconverterExtraValues; the License returned is
					// kept in lob for disposal.
					lob = System.ComponentModel.LicenseManager.Validate(typeof(Achconverter), this);
				}
			}
		}}
			
		/// <summary>
		/// Releases the license and then the engine; lob is nulled, so a second call does not
		/// dispose it again.
		/// </summary>
		private void MyDispose() {
			if (lob != null) {
				lob.Dispose();
				lob = null;
			}
			if (obj != null)
				obj.Dispose();
		}

		#endregion

				
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content )]
		[Browsable( false )]
		[DefaultValue("")]
		[Description( "Runtime license key (derived automatically from the development license)."
		)]
		[Category("ACHConverter")]
		public string RuntimeLicense {
			// Returns a cached non-empty key; otherwise asks LicenseHelper for one, caches it in
			// rtk, and returns "" when none is found. Lookup exceptions are ignored and the sta
			// status is discarded.
			get {
				if (!(this.rtk == null) && this.rtk.Length>0)
					return this.rtk ;

				try { 
				int sta = 0;
				this.rtk = PaymentGateway.LicenseHelper.GetRuntimeLicense(73,typeof(Achconverter), ref sta); } catch (Exception) { }
				return this.rtk == null ? "" : this.rtk; 
			}
			// Null or empty values leave the key unchanged. "-" clears it: it is first stored,
			// because its length is 1, and then reset to null, so the next get queries
			// LicenseHelper again.
			set {
				if (value != null && value.Length > 0)
					this.rtk = value;

				if (value == "-")
					this.rtk = null;
			}
		}
        
		/// <summary>
		/// MyDispose runs inside try so base.Dispose still runs if releasing the license or engine
		/// throws.
		/// </summary>
		public override void Dispose() {
			try {
				MyDispose();
			} finally {
				base.Dispose();
			}
		}

		/// <summary>
		/// Writes the info box only when there is no HttpContext. During a live request the control
		/// renders nothing.
		/// </summary>
		protected override void Render(System.Web.UI.HtmlTextWriter output) {
			if (System.Web.HttpContext.Current == null) {
				output.Write(string.Format(aspxRenderTemplate, this, ID, "E-Payment Integrator V6 from /n software - <a href='http://www.nsoftware.com/'>www.nsoftware.com</a>."));
			}
		}

		#region  Shared Callback Handling

		/// <summary>
		/// License from the non-web LicenseManager.Validate path; stays null on the other
		/// constructor paths.
		/// </summary>
		private System.ComponentModel.License lob = null;
		/// <summary>
		/// Placeholders: {0} is the control itself (via ToString), {1} its ID, {2} the message
		/// text.
		/// </summary>
		private static string aspxRenderTemplate = "<div style='display:inline-block;padding:4px;font:messagebox;color:buttontext;background-color:buttonface;border:solid 1px;border-color:buttonhighlight buttonshadow buttonshadow buttonhighlight;white-space:nowrap;'><b>{0}</b> - {1}<br/>{2}</div>";

		#endregion

		#region Events and Delegates

		[DefaultValue("E-Payment Integrator V6 - www.nsoftware.com")]
		[ParenthesizePropertyName(true)]
		[Description("Information about the component. Click to visit the product web page.")]
		[Editor(typeof(AboutAchconverterTypeEditor), typeof(UITypeEditor))]

		public string About {
			// Fixed text; the setter discards any value.
			get {
				return @"E-Payment Integrator V6 [Build 6083]";
			}
			set { }
		}

		/// <summary>
		/// Subscription is synchronized on the instance, so concurrent add/remove calls cannot lose
		/// a handler.
		/// </summary>
		public delegate void OnErrorHandler(object sender, AchconverterErrorEventArgs e);
		[Description("Information about errors during data delivery.")]
		public event OnErrorHandler OnError {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { m_OnError += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { m_OnError -= value; }
		}
		private OnErrorHandler m_OnError;

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Gets or sets an object that can be used to synchronize access to this component.")]
		public object SyncRoot {
			// Lock ownership lives in the engine; this property only reads and replaces it there.
			get { return obj.GetSyncRoot(); }
			set { obj.SetSyncRoot(value); }
		}

		[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public void FireError(int errorCode, string description) {
			if (m_OnError != null) {
				AchconverterErrorEventArgs e = new AchconverterErrorEventArgs();
				e.Charset = obj.GetCharset();
				e._ErrorCode = errorCode;
				e._Description = description;
				try {
					m_OnError(this, e);
				} catch (Exception evex) {
					PaymentGateway.CodedException ex = new PaymentGateway.CodedException(evex, -1, "External application error: " + evex.Message);
					obj.ReportError(ex);
				}
			}
		}

		#endregion



		#region Properties

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Total number of batches contained in the file.")]
		[ReadOnly(true)]
		[DefaultValue(0L)]
		[Category("ACHConverter")]
		public long FileBatchCount {
			// Like the other read-only totals, the value comes straight from the engine and
			// reflects whatever input it last processed.
			get {
				try {
					return obj.GetBatchCount();
				} catch (PaymentGateway.CodedException ex15) {
					throw new InPayAchconverterException(ex15);
				}
	   		}
	   	}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Total number of blocks in a file.")]
		[ReadOnly(true)]
		[DefaultValue(0L)]
		[Category("ACHConverter")]
		public long FileBlockCount {
			get {
				try {
					// The block count is read from the engine's GetFileRecordCount.
					return obj.GetFileRecordCount();
				} catch (PaymentGateway.CodedException ex14) {
					throw new InPayAchconverterException(ex14);
				}
	   		}
	   	}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Total amount credited to the merchant's bank account.")]
		[ReadOnly(true)]
		[DefaultValue("0")]
		[Category("ACHConverter")]
		public string FileCreditTotal {
			get {
				try {
					// Totals and the entry hash are returned as engine-formatted text, not
					// numbers.
					return obj.GetFileCreditTotalText();
				} catch (PaymentGateway.CodedException ex13) {
					throw new InPayAchconverterException(ex13);
				}
	   		}
	   	}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Total amount debited from the merchant's bank account.")]
		[ReadOnly(true)]
		[DefaultValue("0")]
		[Category("ACHConverter")]
		public string FileDebitTotal {
			get {
				try {
					return obj.GetFileDebitTotalText();
				} catch (PaymentGateway.CodedException ex12) {
					throw new InPayAchconverterException(ex12);
				}
	   		}
	   	}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Total number of entries in a file.")]
		[ReadOnly(true)]
		[DefaultValue(0)]
		[Category("ACHConverter")]
		public int FileEntryCount {
			get {
				try {
					return obj.GetFileEntryCount();
				} catch (PaymentGateway.CodedException ex11) {
					throw new InPayAchconverterException(ex11);
				}
	   		}
	   	}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Hash of the routing numbers from each detail record in the file.")]
		[ReadOnly(true)]
		[DefaultValue("0")]
		[Category("ACHConverter")]
		public string FileEntryHash {
			get {
				try {
					return obj.GetFileEntryHashText();
				} catch (PaymentGateway.CodedException ex10) {
					throw new InPayAchconverterException(ex10);
				}
	   		}
	   	}

		[Browsable(true)]
		[Description("Specifies the file to read data from when calling ConvertXML or ConvertACH .")]
		[DefaultValue("")]
		[Category("ACHConverter")]
		public string InputFile {
			get {
				try {
					// Input file path used by both conversions; "" after construction.
					return obj.GetInputText();
				} catch (PaymentGateway.CodedException ex9) {
					throw new InPayAchconverterException(ex9);
				}
	   		}
	   		set {
				try {
					obj.SetInputText(value);
				} catch (PaymentGateway.CodedException ex8) {
					throw new InPayAchconverterException(ex8);
				}
			}
	   	}

		[Browsable(true)]
		[Description("Data in memory to read from when calling ConvertXML or ConvertACH .")]
		[DefaultValue("")]
		[Category("ACHConverter")]
		public string InputString {
			get {
				try {
					// In-memory input, the alternative to InputFile, read by the conversions.
					return obj.GetEncodedInput();
				} catch (PaymentGateway.CodedException ex7) {
					throw new InPayAchconverterException(ex7);
				}
	   		}
	   		set {
				try {
					obj.SetEncodedInput(value);
				} catch (PaymentGateway.CodedException ex6) {
					throw new InPayAchconverterException(ex6);
				}
			}
	   	}

		[Browsable(true)]
		[Description("Specifies the file data is written to when calling ConvertXML or ConvertACH .")]
		[DefaultValue("")]
		[Category("ACHConverter")]
		public string OutputFile {
			get {
				try {
					return obj.GetOutputText();
				} catch (PaymentGateway.CodedException ex5) {
					throw new InPayAchconverterException(ex5);
				}
	   		}
	   		set {
				try {
					obj.SetOutputText(value);
				} catch (PaymentGateway.CodedException ex4) {
					throw new InPayAchconverterException(ex4);
				}
			}
	   	}

		[Browsable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Contains the results from ConvertXML or ConvertACH .")]
		[ReadOnly(true)]
		[DefaultValue("")]
		[Category("ACHConverter")]
		public string OutputString {
			get {
				try {
					// In-memory conversion result as kept by the engine.
					return obj.GetMemoryOutput();
				} catch (PaymentGateway.CodedException ex3) {
					throw new InPayAchconverterException(ex3);
				}
	   		}
	   	}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Description("Returns the XSD Schema used to create XML from ACH files.")]
		[ReadOnly(true)]
		[DefaultValue("")]
		[Category("ACHConverter")]
		public string Schema {
			get {
				try {
					return obj.GetSchemaXml();
				} catch (PaymentGateway.CodedException ex2) {
					throw new InPayAchconverterException(ex2);
				}
	   		}
	   	}

		[Browsable(true)]
		[Description("Determines how the totals in the Batch and File control records are validated.")]
		[DefaultValue(AchconverterVerifyModes.vmValidateTotals)]
		[Category("ACHConverter")]
		public AchconverterVerifyModes VerifyMode {
			get {
				try {
					// Casts the engine's int without a range check, so an unknown value shows up
					// as an undeclared enum value rather than an error.
					return (AchconverterVerifyModes) obj.GetVerifyMode();
				} catch (PaymentGateway.CodedException ex1) {
					throw new InPayAchconverterException(ex1);
				}
	   		}
	   		set {
				try {
					obj.SetVerifyMode((int) value);
				} catch (PaymentGateway.CodedException ex) {
					throw new InPayAchconverterException(ex);
				}
			}
	   	}

		#endregion

		#region Methods

		/// <summary>
		/// The string "NodeID" is answered by NodeIdentity without touching the engine; the
		/// comparison is ordinal, so "nodeid" goes to obj.Config instead.
		/// </summary>
		public string Config(string configurationString) {
		// One-time license gate shared by every public method: it validates rtk, which may be
		// null, and sets rtk_pass only after the call returns.
		if(rtk_pass == false)
		{
			PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
			rtk_pass = true;
		}

if (configurationString == "NodeID") {
			return PaymentGateway.NodeIdentity.GetNodeId();
} else {
	try {
		return  obj.Config(configurationString);
	} catch (PaymentGateway.CodedException ex26) {
		throw new InPayAchconverterException(ex26);
	}
}	}
		/// <summary>
		/// ACH input to XML output, through the engine's ConvertToXml.
		/// </summary>
		public void ConvertACH() {
		if(rtk_pass == false)
		{
			PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
			rtk_pass = true;
		}

									try {
				obj.ConvertToXml();
							} catch (PaymentGateway.CodedException ex25) {
				throw new InPayAchconverterException(ex25);
			}
		}

		/// <summary>
		/// XML input to ACH output, through the engine's ConvertFromXml.
		/// </summary>
		public void ConvertXML() {
		if(rtk_pass == false)
		{
			PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
			rtk_pass = true;
		}

									try {
				obj.ConvertFromXml();
							} catch (PaymentGateway.CodedException ex24) {
				throw new InPayAchconverterException(ex24);
			}
		}

		/// <summary>
		/// Returns the engine to its initial state through ResetState.
		/// </summary>
		public void Reset() {
		if(rtk_pass == false)
		{
			PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
			rtk_pass = true;
		}

									try {
				obj.ResetState();
							} catch (PaymentGateway.CodedException ex22) {
				throw new InPayAchconverterException(ex22);
			}
		}

		/// <summary>
		/// Hands the stream to the engine as the input source for the next conversion.
		/// </summary>
		public void SetInputStream(System.IO.Stream inputStream) {
		if(rtk_pass == false)
		{
			PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
			rtk_pass = true;
		}

									try {
				obj.SetInputStream(inputStream);
							} catch (PaymentGateway.CodedException ex21) {
				throw new InPayAchconverterException(ex21);
			}
		}

		/// <summary>
		/// Hands the stream to the engine as the destination for the next conversion.
		/// </summary>
		public void SetOutputStream(System.IO.Stream outputStream) {
		if(rtk_pass == false)
		{
			PaymentGateway.LicenseHelper.ValidateRuntimeLicense(73,typeof(Achconverter), rtk);
			rtk_pass = true;
		}

									try {
				obj.SetOutputStream(outputStream);
							} catch (PaymentGateway.CodedException ex20) {
				throw new InPayAchconverterException(ex20);
			}
		}

		#endregion
	}

	/// <summary>
	/// License provider named by the LicenseProvider attribute on Achconverter;
	/// LicenseManager.Validate calls its GetLicense.
	/// </summary>
	internal sealed class AchconverterExtraValues : LicenseProvider {
		public AchconverterExtraValues() : base() {

		}

			/// <summary>
			/// With a null context it returns null. At runtime a saved key is wrapped as the key
			/// bytes plus a NUL terminator in the system default encoding and is also pushed into
			/// the control's RuntimeLicense. In every other case it fetches a key from
			/// LicenseHelper, offers it to the context, and returns a ByteLicense with no data.
			/// </summary>
			public override System.ComponentModel.License GetLicense(System.ComponentModel.LicenseContext context, Type type, object instance, bool allowExceptions) {
				int sta = 0;
				PaymentGateway.ByteLicense licenseObj = null;

				if (null == context)
					return null;
				if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
					string key = null;
					try {
						// A SecurityException or UriFormatException is treated the same as having
						// no saved key.
						key = context.GetSavedLicenseKey(type, null);
					} catch (System.Security.SecurityException ) {
					}
					catch (System.UriFormatException ) {
					}
					if (key != null) {
					licenseObj = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(key + '\0'));
					// Expects instance to be the Achconverter being validated, since the key is
					// written back through its RuntimeLicense setter.
					nsoftware.InPay.Achconverter control = (nsoftware.InPay.Achconverter)instance;
					control.RuntimeLicense = key;
					}
					if(licenseObj != null) return licenseObj;
				}
				if(licenseObj == null) {
					string key = null;
					try { 
					key = PaymentGateway.LicenseHelper.GetRuntimeLicense(73,type, ref sta); } catch (Exception) { }
					if (key != null) {
						// The context decides whether to store the key; the base LicenseContext
						// implementation ignores it.
						context.SetSavedLicenseKey(type, key);
					}
				}
			return new PaymentGateway.ByteLicense(null);
		}
	}
	[ComVisible(false)]
	public class AboutAchconverterTypeEditor : PaymentGateway.TypeEditorBase {
		/// <summary>
		/// Passes the same numeric id used by the license calls in Achconverter to the base editor.
		/// </summary>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
			return EditAboutValue(73, context, provider, value);
		}
	}
}
