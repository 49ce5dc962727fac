using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Security.Permissions;

namespace nsoftware.InPay {
    // The licensing class. Its only interface is the GetLicense function, which
    // returns a license for the component.
    internal sealed class RecurringbillingExtraValues : LicenseProvider {
        public override global::System.ComponentModel.License GetLicense(global::System.ComponentModel.LicenseContext context, global::System.Type type, object instance, bool allowExceptions) {
            int __ec = 0;
            PaymentGateway.ByteLicense l = null;
            string c;
            Recurringbilling o;
            if (null == context) {
                return null;
            }
            if (context.UsageMode == LicenseUsageMode.Runtime) {
                c = null;
                try {
                    c = context.GetSavedLicenseKey(type, (global::System.Reflection.Assembly)null);
                } catch (global::System.Security.SecurityException) {
                } catch (global::System.UriFormatException) {
                }
                if (c != null) {
                    l = new PaymentGateway.ByteLicense(global::System.Text.Encoding.Default.GetBytes(c + '\0'));
                    o = (Recurringbilling)instance;
                    o.RuntimeLicense = c;
                }
                if (l != null) {
                    return l;
                }
            }
            if (l == null) {
                c = null;
                try {
                    c = PaymentGateway.LicenseHelper.GetLicenseKey(27, type, ref __ec);
                } catch (global::System.Exception) {
                }
                if (c != null) {
                    context.SetSavedLicenseKey(type, c);
                }
            }
            return new PaymentGateway.ByteLicense(null);
        }
    }

    [System.Runtime.InteropServices.ComVisible(false)]    public class AboutRecurringbillingTypeEditor : PaymentGateway.TypeEditorBase {
        public override object EditValue(global::System.ComponentModel.ITypeDescriptorContext context, global::System.IServiceProvider provider, object value) {
            return ShowAboutBox(27, context, provider, value);
        }
    }

    // The RetailErrorEventArgs type is the event arguments class for the Error event.
    public class RetailErrorEventArgs : System.EventArgs {
        internal String Charset = null;
        internal int _ErrorCode = 0;
        internal String _Description = null;
        public int ErrorCode { get { return _ErrorCode; } }
        public string Description { get { return _Description; } }
    }

    // The RetailSSLServerAuthenticationEventArgs type is the event arguments class for the SSLServerAuthentication event.
    public class RetailSSLServerAuthenticationEventArgs : System.EventArgs {
        internal String Charset = null;
        internal byte[] _CertEncodedB = null;
        internal String _CertSubject = null;
        internal String _CertIssuer = null;
        internal String _Status = null;
        internal bool _Accept = false;
        public byte[]  CertEncodedB { get { return _CertEncodedB; } }
        public string CertEncoded { get { return PaymentGateway.EncodingHelper.GetString( CertEncodedB , Charset); } }
        public string CertSubject { get { return _CertSubject; } }
        public string CertIssuer { get { return _CertIssuer; } }
        public string Status { get { return _Status; } }
        public bool Accept { get { return _Accept; } set { _Accept = value; } }
    }

    // The RetailSSLStatusEventArgs type is the event arguments class for the SSLStatus event.
    public class RetailSSLStatusEventArgs : System.EventArgs {
        internal String Charset = null;
        internal String _Message = null;
        public string Message { get { return _Message; } }
    }
}
