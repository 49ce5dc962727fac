/*
 * Wraps an AccountInfo instance as a bank-account object; each property forwards to one getter or
 * setter on that instance. Property accessors turn CodedException into InPayException, while the
 * constructors call AccountInfo without that translation. The two enum properties are held by the
 * inner object as integers and cast back on read. The internal constructor and Unwrap let other
 * code adopt or reach the inner instance directly, and Clone copies it through AccountInfo.Clone.
 */
namespace nsoftware.InPay {
  using System;
  using System.ComponentModel;
  using PaymentGateway;
  
  /// <summary>
  /// ExpandableObjectConverter lets a property grid show this object as an expandable node listing
  /// its properties.
  /// </summary>
  [TypeConverter(typeof(ExpandableObjectConverter))]
  public class EPBank: ICloneable, IDisposable, IDescriptiveProps {
    private AccountInfo obj = null;

    public EPBank() {
      obj = new AccountInfo();
    }

    /// <summary>
    /// Enum arguments are cast to int for the inner constructor; a CodedException raised there is
    /// not caught, so it passes through without translation.
    /// </summary>
    public EPBank(string routingNumber, string accountNumber, AccountClass accountClass, AccountTypes accountType) {
      obj = new AccountInfo(routingNumber, accountNumber, (int) accountClass, (int) accountType);
    }

    public EPBank(string routingNumber, string accountNumber, AccountClass accountClass, AccountTypes accountType, string name, string accountHolderName) {
      obj = new AccountInfo(routingNumber, accountNumber, (int) accountClass, (int) accountType, name, accountHolderName);
    }
    
    /// <summary>
    /// Adopts the instance as it is, with no copy, so the caller and this wrapper share it.
    /// </summary>
    internal EPBank(AccountInfo obj) {
      this.obj = obj;
    }

    internal AccountInfo Unwrap() {
      return obj;
    }

    /// <summary>
    /// Reads cast the stored int back to the enum, and an int that matches no named member comes
    /// back unnamed rather than throwing.
    /// </summary>
    [DefaultValue(AccountClass.acPersonal)]
    public AccountClass AccountClass {
      get {
        try {
          return (AccountClass) obj.GetAccountClass();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetAccountClass((int) value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string AccountHolderName {
      get {
        try {
          return obj.GetAccountHolderName();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetAccountHolderName(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string AccountNumber {
      get {
        try {
          return obj.GetAccountNumber();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetAccountNumber(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue(AccountTypes.atChecking)]
    public AccountTypes AccountType {
      get {
        try {
          return (AccountTypes) obj.GetAccountType();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetAccountType((int) value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string Name {
      get {
        try {
          return obj.GetBankName();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetBankName(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string RoutingNumber {
      get {
        try {
          return obj.GetRoutingNumber();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetRoutingNumber(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Disposes through IDisposable and drops the reference, so a repeated call does nothing; any
    /// later property access throws NullReferenceException.
    /// </summary>
    public void Dispose() {
      if (obj != null && obj != null) {
        ((IDisposable) obj).Dispose();
      }
      obj = null;
    }

    /// <summary>
    /// Wraps the inner object's clone, so the result does not reuse this wrapper's obj reference.
    /// </summary>
    public object Clone() {
      return new EPBank((AccountInfo)obj.Clone());
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public string[] GetDescriptiveProps() {
      // Testing through object lets the check compile whatever AccountInfo's declared relation to
      // the interface is; when the inner object does not implement it, an empty array is returned.
      if ((object) obj is IDescriptiveProps) {
        return ((IDescriptiveProps)(object) obj).GetDescriptiveProps();
      } else
        return new string[0];
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool GetShouldSerialize() {
      if ((object) obj is IDescriptiveProps) {
        return ((IDescriptiveProps)(object) obj).GetShouldSerialize();
      } else
        return false;
    }
  }
}
