/*
 * Event data for an error, holding a code and a description that are set through internal fields
 * and exposed as read-only properties.
 */
using System;

namespace nsoftware.InPay {
	public class AchconverterErrorEventArgs : EventArgs {
		internal string Charset = null;
		internal int _ErrorCode = 0;
		public int ErrorCode {
			get {
				return _ErrorCode;
			}
		}

		internal string _Description = null;
		public string Description {
			get {
				return _Description;
			}
		}
	}
}
