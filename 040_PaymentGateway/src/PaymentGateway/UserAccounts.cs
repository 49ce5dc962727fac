/*
 * Logs an account on through LogonUser and impersonates the returned token. Revert undoes the
 * impersonation and closes the token. Impersonate calls it first, and so does the finalizer, so an
 * earlier token is released before a new logon.
 */
using System;
using System.Security.Principal;
using System.Runtime.InteropServices;

namespace PaymentGateway
{
	/// <summary>Impersonate a user.</summary>
	internal sealed class UserAccounts {
		/// <summary>Destructor.</summary>
		~UserAccounts() { Revert(); }
				
		/// <summary>Impersonate a user.</summary>
		internal void Impersonate(string domain_username, string password) {
			Revert();
			
			string domain = "";
			int index = domain_username.IndexOf("\\");
			if (index > -1) {
				domain = domain_username.Substring(0, index);
				domain_username = domain_username.Substring(index+1);
			}
			
			// The logon type and provider are passed as the literals 3 and 0. A zero token after
			// the call means the logon failed.
			LogonUser(domain_username, domain, password, 3, 0, out token);
			if (token == IntPtr.Zero) {
				throw new nsoftware.Sys.Internal.Public.CSystemException();
			}
			
			impersonationContext = WindowsIdentity.Impersonate(token);
		}

		/// <summary>Undo Impersonation.</summary>
		internal void Revert() {
			if (impersonationContext != null) {
				impersonationContext.Undo();
			}
			// Both fields are reset even when already empty, so Revert can safely run any number
			// of times.
			impersonationContext = null;
			if (token != IntPtr.Zero) {
				CloseHandle(token);
			}
			token = IntPtr.Zero;
		}

		[DllImport("kernel32.dll", EntryPoint="CloseHandle", CharSet=CharSet.Auto)]
		internal static extern bool CloseHandle(IntPtr a);

		[DllImport("advapi32.dll", EntryPoint="LogonUser", SetLastError=true)]
		public static extern bool LogonUser(string a, string b, string c, int d, int e, out IntPtr f);

		private WindowsImpersonationContext impersonationContext;
		private IntPtr token = IntPtr.Zero;
	}
}
