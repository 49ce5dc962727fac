#region Using

using System;
using System.Web.UI;
using System.Text;
using System.Net.Mail;
using System.ComponentModel;
using System.Security.Permissions;

#endregion

namespace nsoftware.InPay {
#region Event Handler Argument Types 

/// <summary>Information about the server during an SSL connection.</summary>
public class RecurringbillingSSLServerAuthenticationEventArgs : EventArgs {
	/// <summary>
	/// Charset is set internally and used only to decode CertEncoded.
	/// </summary>
	internal string Charset = null;

    /// <summary>
    /// The encoded bytes of the received certificate.
    /// </summary>
	public byte[] CertEncodedB {
		get { 
		return _CertEncodedB;
		}
	}
	internal byte[]	_CertEncodedB = null;

    /// <summary>
    /// The encoded bytes of the received certificate.
    /// </summary>
	public string CertEncoded {
		get { 
			// Decoded on each read from the raw bytes with the charset set by the sender; the two
			// properties always describe the same certificate.
			return PaymentGateway.EncodingHelper.GetString(CertEncodedB, Charset);
		}
	}

    /// <summary>
    /// The subject of the received certificate.
    /// </summary>
	public string CertSubject {
		get { 
		return _CertSubject;
		}
	}
	internal string	_CertSubject = null;

    /// <summary>
    /// The issuer of the received certificate.
    /// </summary>
	public string CertIssuer {
		get { 
		return _CertIssuer;
		}
	}
	internal string	_CertIssuer = null;

    /// <summary>
    /// The status of the certificate being presented by the server. Verification status of the server certificate in plain text.
    /// </summary>
	public string Status {
		get { 
		return _Status;
		}
	}
	internal string	_Status = null;

    /// <summary>
    /// Specifies if the certificate should be accepted or not.
    /// </summary>
	public bool Accept {
		get {
			return _Accept;
		}
		// The only writable member: a handler sets this to decide whether the server certificate
		// is accepted, and it starts false so a certificate is refused unless a handler agrees.
		set {
			_Accept = value; 
		}
	}
	internal bool _Accept = false;

}

/// <summary>Shows the progress of the secure connection.</summary>
public class RecurringbillingSSLStatusEventArgs : EventArgs {
	internal string Charset = null;

    /// <summary>
    /// Complete status message.
    /// </summary>
	public string Message {
		get { 
		return _Message;
		}
	}
	internal string	_Message = null;

}

/// <summary>Information about errors during data delivery.</summary>
public class RecurringbillingErrorEventArgs : EventArgs {
	/// <summary>
	/// ErrorCode defaults to 0 and Description to null until filled in by the sender.
	/// </summary>
	internal string Charset = null;

    /// <summary>
    /// The error code received from the component.
    /// </summary>
    public int ErrorCode {
		get { 
			return _ErrorCode;
		}
	}
	internal int _ErrorCode = 0;

    /// <summary>
    /// A description of the error received from the component.
    /// </summary>
    public string Description {
		get { 
			return _Description;
		}
	}
	internal string _Description = null;
}


#endregion

}
