/*
 * Supplies the design-time editor for the About property: editing the value hands the context,
 * provider and current value to the base class's ShowAbout together with the constant 33, and
 * returns whatever that call yields.
 */
using System;


#region Namespace Imports

using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
#endregion

namespace nsoftware.InPay {
/// <summary>
/// Type editor used for the About property.</summary>
[ComVisibleAttribute(false)]
public class AboutCheck21TypeEditor : PaymentGateway.TypeEditorBase {

	internal static char[] CharBuffer;

	public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
		return ShowAbout(33, context, provider, value);
	}
}
}
