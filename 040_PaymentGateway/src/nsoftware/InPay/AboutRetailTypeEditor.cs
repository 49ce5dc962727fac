namespace nsoftware.InPay {
	using System;
	using System.Drawing.Design;
	using System.Runtime.InteropServices;
	using System.ComponentModel;

	/// <summary>
	/// AboutRetailTypeEditor provides the extra About page in the property editor.
	/// </summary>
	[ComVisible(false)]
	public class AboutRetailTypeEditor : PaymentGateway.TypeEditorBase {
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, Object value) 
		{
			// The About editor delegates to the shared base, passing this product's identifier.
			return E(25, context, provider, value);
		}

	}
}
