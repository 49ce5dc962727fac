/*
 * License provider tied to Check21 by its LicenseProvider attribute. At runtime, a saved key from
 * the context is wrapped in a ByteLicense with a NUL appended and copied into the instance's
 * RuntimeLicense. Otherwise the provider fetches a runtime key, saves it into the context when one
 * is found, and returns an empty ByteLicense.
 */
using System;
using System.ComponentModel;

namespace nsoftware.InPay{
	sealed internal class Check21ExtraValues : LicenseProvider{
	public override System.ComponentModel.License GetLicense(System.ComponentModel.LicenseContext context, System.Type type, object instance, bool allowExceptions) {
		int RetVal = 0;
		PaymentGateway.ByteLicense li = null;
		if (context == null) return null;
		if (context.UsageMode == System.ComponentModel.LicenseUsageMode.Runtime) {
			string key = null;
			try {
				key = context.GetSavedLicenseKey(type, null);
			} catch (System.Security.SecurityException) {
			} catch (System.UriFormatException) {
			}
			if (key != null) {
				li = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(key + "\0"));
				((Check21)instance).RuntimeLicense = key;
			}
			if (li != null) 
				return li;
		}
		if (li == null) {
			string key = null;
			try {
				key = PaymentGateway.LicenseHelper.GetRuntimeKey(33, type, ref RetVal);
			} catch (Exception) {}
			if (key != null) {
				context.SetSavedLicenseKey(type, key);
			}
		}
		return new PaymentGateway.ByteLicense(null);
	}
}
}
