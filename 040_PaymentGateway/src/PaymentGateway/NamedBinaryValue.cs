using System;

namespace PaymentGateway {
/// <summary>
/// Holds a name, binary data and a flag.
/// </summary>
internal sealed class NamedBinaryValue : CertificateBase {
	private string name = "";
	private byte[] data = new byte[0];
	private bool flag = false;

	public NamedBinaryValue(string valueName, byte[] valueData, bool valueFlag) {
		name = valueName;
		data = valueData;
		flag = valueFlag;
	}

	public string GetName() {
		return name;
	}

	public byte[] GetData() {
		return data;
	}

	public bool GetFlag() {
		return flag;
	}

	public void SetData(byte[] newData) {
		// The new data passes through BufferUtil.CloneOrNull first; the constructor stores its array as
		// given.
		data = BufferUtil.CloneOrNull(newData);
	}

	/// <summary>
	/// MemberwiseClone is shallow, so the clone shares the same data array.
	/// </summary>
	public override Object Clone() {
		return MemberwiseClone();
	}
} // ~class
} // ~ns
