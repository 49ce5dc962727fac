using System;

namespace nsoftware.InPay{
/// <summary>The arguments of the OnSSLStatus event.</summary>
public class EcheckSSLStatusEventArgs : EventArgs {

	#region Fields
	/// <summary>A message describing the current state of the connection.</summary>
	public string Message{
		get { return _Message; }
	}

	#endregion

	#region Protected Fields
	/// <summary>
	/// Set by the component and not read by this class.
	/// </summary>
	internal String Charset = null;
	/// <summary>
	/// Null until the component sets it before raising the event.
	/// </summary>
	internal String _Message = null;

	#endregion

	#region Constructors
	///<summary>Creates a new instance of EcheckSSLStatusEventArgs.</summary>
	public EcheckSSLStatusEventArgs() {
	}

	#endregion
}

}
