using System;
using nsoftware.InPay;

namespace nsoftware.InPay{
/// <summary>The arguments of the OnSSLServerAuthentication event.</summary>
public class EcheckSSLServerAuthenticationEventArgs : EventArgs {

	#region Fields
	/// <summary>The encoded server certificate.</summary>
	public byte[] CertEncodedB{
		get { return _CertEncodedB; }
	}
	/// <summary>The encoded server certificate.</summary>
	public string CertEncoded{
		// Decoded on each read using the component's charset; it can be null if CertEncodedB is
		// null.
		get { return PaymentGateway.EncodingHelper.GetString(CertEncodedB, Charset); }
	}
	/// <summary>The subject of the certificate.</summary>
	public string CertSubject{
		get { return _CertSubject; }
	}
	/// <summary>The issuer of the certificate.</summary>
	public string CertIssuer{
		get { return _CertIssuer; }
	}
	/// <summary>Status information of the certificate.</summary>
	public string Status{
		get { return _Status; }
	}
	/// <summary>Instructs the component to accept or decline the server certificate.</summary>
	public bool Accept{
		// The only settable member; the component copies its value back after the handler returns.
		get { return _Accept; }
		set { _Accept = value; }
	}

	#endregion

	#region Protected Fields
	internal String Charset = null;
	internal byte[] _CertEncodedB = null;
	internal String _CertSubject = null;
	internal String _CertIssuer = null;
	internal String _Status = null;
	/// <summary>
	/// Defaults to false, so the certificate is declined unless the component or a handler sets it
	/// to true.
	/// </summary>
	internal bool _Accept = false;

	#endregion

	#region Constructors
	///<summary>Creates a new instance of EcheckSSLServerAuthenticationEventArgs.</summary>
	public EcheckSSLServerAuthenticationEventArgs() {
	}

	#endregion
}

}
