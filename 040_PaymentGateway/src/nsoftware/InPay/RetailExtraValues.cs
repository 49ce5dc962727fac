/*
 * Supplies Retail's license to the LicenseManager. In runtime mode it reads the key saved in the
 * context, copies it into the instance's RuntimeLicense, and returns a ByteLicense built from it.
 * When no key is saved, or outside runtime mode, it requests a key from LicenseHelper.x, saves any
 * result in the context, and returns a ByteLicense over null. A null context returns null.
 */
namespace nsoftware.InPay {
	using System;
	using System.Drawing.Design;
	using System.ComponentModel;

	/// <summary>
	/// License provider for Retail
	/// </summary>
	sealed class RetailExtraValues : LicenseProvider
	{
		/// <summary>
		/// Get a license
		/// </summary>
		/// <param name="context">Usage context</param>
		/// <param name="type">Control type</param>
		/// <param name="instance">The control instance</param>
		/// <param name="allowExceptions">True to allow exceptions</param>
		/// <returns>License provider</returns>
		public override System.ComponentModel.License GetLicense(LicenseContext context, Type type, Object instance, bool allowExceptions)
		{
			int flag1 = 0;


			PaymentGateway.ByteLicense lib = null;

			if (null == context) 
			{
				return null;
			} 
			
			if (context.UsageMode == LicenseUsageMode.Runtime) 
			{
				String rtk = null;
				try 
				{
					rtk = context.GetSavedLicenseKey(type, null);
				} 
				catch (System.Security.SecurityException) 
				{
				}
				catch (System.UriFormatException) 
				{
				}
				if (rtk != null) 
				{
					// The key is encoded with the default encoding and a terminating NUL, so "AB"
					// becomes three bytes. The instance is cast to Retail, which throws for any
					// other instance type.
					lib = new PaymentGateway.ByteLicense(System.Text.Encoding.Default.GetBytes(rtk + "\0"));
					Retail p = (Retail)(instance);
					p.RuntimeLicense = rtk;
				}

				if (lib!=null) 
				{
					return lib;
				}
			}
			
			if (lib == null) 
			{
				String rtk = null;
				
				try 
				{
					rtk = (String)(PaymentGateway.LicenseHelper.x(25, type, ref flag1));
				} 
				catch (Exception) 
				{
				}
				
				if (null != rtk) 
				{
					context.SetSavedLicenseKey(type, rtk);
				}
			}
			
			return new PaymentGateway.ByteLicense(null);
		}
	}
}
