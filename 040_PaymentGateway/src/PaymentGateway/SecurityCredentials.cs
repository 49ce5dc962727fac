/*
 * Owns one security credentials handle and frees it exactly once, either through Dispose or
 * through the finalizer. It also records the settings used to obtain the handle, so callers can
 * check with MatchesConfiguration whether it fits a new request. Equals compares the two parts of
 * the handle.
 */
using System;
using nsoftware.Sys.Internal.Public;
namespace PaymentGateway
{
	internal sealed class SecurityCredentials : IDisposable
	{
		public SecHandle GetHandle()
		{
			return handle;
		}
		private SecHandle handle = null;
		bool disposed = false;
		public SecurityCredentials(SecHandle h)
		{
			this.handle = h;
		}
		~SecurityCredentials()
		{
			Release(false);
		}
		public void Dispose()
		{
			Release(true);
			// The handle is already released, so finalization is suppressed to stop the finalizer
			// from releasing it again.
			GC.SuppressFinalize(this);
		}
		/// <summary>
		/// Frees only a live, non-null handle. Errors from the free are swallowed and the handle is
		/// cleared in finally. Setting disposed on every path makes later calls do nothing.
		/// </summary>
		private void Release(bool disposing)
		{
			if (!(disposed || handle == null))
			{
				try
				{
					SecurityBase.FreeCredentialsHandle(handle);
				}
				catch
				{
				}
				finally
				{
					handle = null;
				}
			}
			disposed = true;
		}
		public override bool Equals(object o)
		{
			if (o == null || !(o is SecurityCredentials))
				return false;
			SecurityCredentials that = o as SecurityCredentials;
			// A released handle on either side makes the objects unequal, even when an object is
			// compared with itself.
			if (this.handle == null || that.GetHandle() == null)
				return false;
			return this.handle.dwLower == that.GetHandle().dwLower &&
				this.handle.dwUpper == that.GetHandle().dwUpper;
		}
		public override int GetHashCode() 
		{     
			return base.GetHashCode();
		}
		private int protocols;
		private bool isServer;
		private bool useDefaultCredentials;
		private bool manualValidation;
		private int cipherStrength;
		private string certStoreName;
		private string certSubject;
		private IntPtr certStoreHandle;
		/// <summary>
		/// Only stores the values, for later comparison by MatchesConfiguration.
		/// </summary>
		public void Configure(int protocols, bool isServer, bool useDefaultCredentials, bool manualValidation, int cipherStrength, 
			string certStoreName, string certSubject, IntPtr certStoreHandle)
		{
			this.protocols = protocols;
			this.isServer = isServer;
			this.useDefaultCredentials = useDefaultCredentials;
			this.manualValidation = manualValidation;
			this.cipherStrength = cipherStrength;
			this.certStoreName = certStoreName;
			this.certSubject = certSubject;
			this.certStoreHandle = certStoreHandle;
		}
		/// <summary>
		/// Strings are compared null-safely: two nulls match, but null and "" do not. The store
		/// handle must be the same pointer value.
		/// </summary>
		public bool MatchesConfiguration(int protocols, bool isServer, bool useDefaultCredentials, bool manualValidation, int cipherStrength, 
			string certStoreName, string certSubject, System.IntPtr certStoreHandle)
		{
			return this.protocols == protocols &&
				this.isServer == isServer &&
				this.useDefaultCredentials == useDefaultCredentials &&
				this.manualValidation == manualValidation &&
				this.cipherStrength == cipherStrength &&
				((this.certStoreName == null && certStoreName == null) || 
				(this.certStoreName != null && this.certStoreName.Equals(certStoreName))) &&
				((this.certSubject == null && certSubject == null) ||
				(this.certSubject != null && this.certSubject.Equals(certSubject))) &&
				this.certStoreHandle == certStoreHandle;
		}
	}
}
