/*
 * Holds connection settings: five text buffers for host, credentials, path and realm, plus a retry
 * count and a timeout in seconds. Reset, which the constructor runs, clears the text and restores
 * a retry count of 21 and a timeout of 60. Only the timeout is checked when it is set.
 */
using System;
namespace PaymentGateway
{
	internal sealed class TimeoutSettings : System.ICloneable
	{
		public  System.Object Clone()
		{
			// MemberwiseClone copies the two ints; the five buffers are rebuilt so the copy keeps
			// its own text.
			TimeoutSettings copy = (TimeoutSettings) MemberwiseClone();
			copy.host = new TextBuffer(host.GetText());
			copy.username = new TextBuffer(username.GetText());
			copy.password = new TextBuffer(password.GetText());
			copy.path = new TextBuffer(path.GetText());
			copy.realm = new TextBuffer(realm.GetText());
			return copy;
		}
		private int retryCount;
		private int timeoutSeconds;
		
		private TextBuffer host = new TextBuffer();
		private TextBuffer username = new TextBuffer();
		private TextBuffer password = new TextBuffer();
		private TextBuffer path = new TextBuffer();
		private TextBuffer realm = new TextBuffer();
		
		public TimeoutSettings()
		{
			Reset();
		}
		
		public int Reset()
		{
			host.Clear();
			username.Clear();
			password.Clear();
			path.Clear();
			realm.Clear();
			retryCount = 21;
			timeoutSeconds = 60;
			return 0;
		}
		
		public int SetHost(string bstrUseProxy)
		{
			return host.Set(bstrUseProxy);
		}
		
		public int SetUsername(string bstrPassword)
		{
			return username.Set(bstrPassword);
		}
		
		public int SetPassword(string bstrProtocol)
		{
			return password.Set(bstrProtocol);
		}
		
		public int SetPath(string bstrUser)
		{
			return path.Set(bstrUser);
		}
		
		public int SetRealm(string bstrCharSet)
		{
			return realm.Set(bstrCharSet);
		}
		
		/// <summary>
		/// No range check is made: zero or negative retry counts are stored as given.
		/// </summary>
		public int SetRetryCount(int iCharSetMIB)
		{
			retryCount = iCharSetMIB;
			return 0;
		}
		
		public int SetTimeoutSeconds(int iTimeout)
		{
			// Zero and negative values throw code -1 and keep the old value; for example, 0 fails
			// while 1 is stored.
			if (iTimeout <= 0)
			{
				throw new CodedException(- 1, "Invalid timeout value.");
			}
			timeoutSeconds = iTimeout;
			return 0;
		}
		
		public  string GetHost()
		{
			return host.GetText() ;
		}
		
		
		public  string GetUsername()
		{
			return username.GetText() ;
		}
		
		
		public  string GetPassword()
		{
			return password.GetText() ;
		}
		
		
		public  string GetPath()
		{
			return path.GetText() ;
		}
		
		
		public  string GetRealm()
		{
			return realm.GetText() ;
		}
		
		public int GetRetryCount()
		{
			return  this.retryCount;
		}
		
		public int GetTimeoutSeconds()
		{
			return  this.timeoutSeconds;
		}
	}
}
