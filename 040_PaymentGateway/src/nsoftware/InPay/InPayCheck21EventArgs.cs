/*
 * Event argument classes for a check component, covering errors, SSL server certificate checks and
 * status messages. The raising code fills the internal fields and handlers read them through
 * public getters. Accept is the only value a handler can write back. CertEncoded decodes the raw
 * certificate bytes with the Charset stored alongside them.
 */
using System;
namespace nsoftware.InPay {
public class Check21ErrorEventArgs : EventArgs {
  public int ErrorCode {
    get {
      return _ErrorCode;
    }
  }

  public string Description {
    get {
      return _Description;
    }
  }

  /// <summary>
  /// Set by the raising code and used for decoding text.
  /// </summary>
  internal string Charset = null;

  internal Int32 _ErrorCode = 0;
  internal string _Description = null;
}
public class Check21SSLServerAuthenticationEventArgs : EventArgs {
  public byte[] CertEncodedB {
    get {
      return _CertEncodedB;
    }
  }

  public string CertEncoded {
    get {
      // Decodes CertEncodedB on every read, using the Charset assigned when the event was raised.
      return PaymentGateway.EncodingHelper.GetString((byte[])CertEncodedB, Charset);
    }
  }

  public string CertSubject {
    get {
      return _CertSubject;
    }
  }

  public string CertIssuer {
    get {
      return _CertIssuer;
    }
  }

  public string Status {
    get {
      return _Status;
    }
  }

  /// <summary>
  /// Starts false, so the certificate counts as rejected unless a handler sets it to true.
  /// </summary>
  public bool Accept {
    get {
      return _Accept;
    }
    set {
      _Accept = value;
    }
  }

  internal string Charset = null;

  internal byte[] _CertEncodedB = null;
  internal string _CertSubject = null;
  internal string _CertIssuer = null;
  internal string _Status = null;
  internal bool _Accept = false;
}
public class Check21SSLStatusEventArgs : EventArgs {
  public string Message {
    get {
      return _Message;
    }
  }

  internal string Charset = null;

  internal string _Message = null;
}
public class Check21StatusEventArgs : EventArgs {
  public string Message {
    get {
      return _Message;
    }
  }

  internal string Charset = null;

  internal string _Message = null;
}
}
