/*
 * Backs the components' design-time About property: the property grid shows an ellipsis button,
 * and pressing it pops up a message box naming the product and the component, then returns the
 * value unchanged. The four protected aliases all forward to E, so derived editors may call any of
 * them.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace PaymentGateway {
  /// <summary>
  /// Base of the components' design-time "About" property editors: the ellipsis button shows the
  /// product's about box for the component id and leaves the property value unchanged.
  /// </summary>
  public abstract class TypeEditorBase : UITypeEditor {
    internal const string ProductName = "E-Payment Integrator V6 [Build 6083]";

    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) {
      // Modal makes the property grid show the ellipsis button that opens this editor.
      return UITypeEditorEditStyle.Modal;
    }

    protected object E(int componentId, ITypeDescriptorContext context, IServiceProvider provider, object value) {
      // With no context instance the id is used instead, so id 7 shows as "component 7".
      string component = context != null && context.Instance != null ? context.Instance.GetType().Name : "component " + componentId;
      MessageBox.Show(ProductName + "\r\n" + component, "About " + component);
      // Returning the value as given leaves the property unchanged.
      return value;
    }

    protected object ShowAbout(int componentId, ITypeDescriptorContext context, IServiceProvider provider, object value) {
      return E(componentId, context, provider, value);
    }

    protected object ShowAboutBox(int componentId, ITypeDescriptorContext context, IServiceProvider provider, object value) {
      return E(componentId, context, provider, value);
    }

    protected object EditAbout(int componentId, ITypeDescriptorContext context, IServiceProvider provider, object value) {
      return E(componentId, context, provider, value);
    }

    protected object EditAboutValue(int componentId, ITypeDescriptorContext context, IServiceProvider provider, object value) {
      return E(componentId, context, provider, value);
    }
  }
}
