/*
 * Defines event argument types that carry error details, server certificate details and SSL status
 * messages to event handlers. Values sit in internal fields that are filled within the assembly
 * and exposed through read-only properties, except Accept, which handlers may set.
 */
using System;
using PaymentGateway;

namespace nsoftware.InPay
{
  public class IchargeErrorEventArgs : EventArgs{

    internal static byte[] SharedBytes;
    internal string Charset = null;
    internal int _ErrorCode = 0;
    internal string _Description = null;
    public int ErrorCode{
      get {
    return _ErrorCode;
      }
    }
    public string Description{
      get {
    return _Description;
      }
    }

    public IchargeErrorEventArgs() {}

  }
  public class IchargeSSLServerAuthenticationEventArgs : EventArgs{

    internal string Charset = null;
    internal byte[] _CertEncodedB = null;
    internal string _CertSubject = null;
    internal string _CertIssuer = null;
    internal string _Status = null;
    internal bool _Accept = false;
    public byte[] CertEncodedB{
      get {
    return _CertEncodedB;
      }
    }
    public string CertEncoded{
      get {
    // Converts the raw certificate bytes to text on every read, using the Charset held by this
    // instance.
    return EncodingHelper.GetString(CertEncodedB, Charset);
      }
    }
    public string CertSubject{
      get {
    return _CertSubject;
      }
    }
    public string CertIssuer{
      get {
    return _CertIssuer;
      }
    }
    public string Status{
      get {
    return _Status;
      }
    }
    /// <summary>
    /// Writable so a handler can pass its decision back through the same args object; it stays
    /// false unless set.
    /// </summary>
    public bool Accept{
      get {
    return _Accept;
      }
      set {
    _Accept = value;
      }
    }

    public IchargeSSLServerAuthenticationEventArgs() {}

  }
  public class IchargeSSLStatusEventArgs : EventArgs{

    internal string Charset = null;
    internal string _Message = null;
    public string Message{
      get {
    return _Message;
      }
    }

    public IchargeSSLStatusEventArgs() {}

  }
}
