using System;

namespace nsoftware.InPay{
/// <summary>The arguments of the OnError event.</summary>
public class EcheckErrorEventArgs : EventArgs {

	#region Fields
	/// <summary>The error code sent by the server.</summary>
	public int ErrorCode{
		get { return _ErrorCode; }
	}
	/// <summary>A description of the error.</summary>
	public string Description{
		get { return _Description; }
	}

	#endregion

	#region Protected Fields
	/// <summary>
	/// Set by the component; it is not used by any member of this class.
	/// </summary>
	internal String Charset = null;
	/// <summary>
	/// Zero and null until the component fills them in before raising the event.
	/// </summary>
	internal int _ErrorCode = 0;
	internal String _Description = null;

	#endregion

	#region Constructors
	///<summary>Creates a new instance of EcheckErrorEventArgs.</summary>
	public EcheckErrorEventArgs() {
	}

	#endregion
}

}
