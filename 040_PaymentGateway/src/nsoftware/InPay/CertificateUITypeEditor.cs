using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using PaymentGateway;

namespace nsoftware.InPay {
  /// <summary>
  /// Design-time editor of the components' certificate properties: the ellipsis button opens the
  /// certificate selector on the current certificate and returns the one picked (or the value
  /// unchanged when the dialog is cancelled).
  /// </summary>
  public class CertificateUITypeEditor : UITypeEditor {
    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) {
      return UITypeEditorEditStyle.Modal;
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
      using (SelectorForm form = new SelectorForm()) {
        if (value is Certificate) form.Selected = ((Certificate)value).Unwrap();
        if (form.ShowDialog() == DialogResult.OK && form.Selected != null) return new Certificate(form.Selected);
      }
      return value;
    }

    private sealed class SelectorForm : CertificateSelectorForm {
      internal Certificate2 Selected {
        get { return GetSelectedCertificate(); }
        set { SetSelectedCertificate(value); }
      }
    }
  }
}
