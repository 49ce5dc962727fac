/*
 * Holds the four text values of an origin record in a FourPartBuffer and exposes them as
 * properties. Each getter and setter forwards to one slot method and turns a CodedException into
 * an InPayException. The slots map as OriginName first, RoutingNumber second, ContactPhone third
 * and ContactName fourth. The four-argument constructor passes its values to the buffer's
 * constructor in parameter order. Clone copies through the buffer's Clone, and Dispose disposes
 * the buffer when it is disposable and then clears the field.
 */
using System;
using PaymentGateway;

namespace nsoftware.InPay
{

#region Origin
[System.ComponentModel.TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
public class Origin : ICloneable, IDisposable, IDescriptiveProps
{
  private FourPartBuffer obj = null;

  public Origin()
  {
      obj = new FourPartBuffer();
  }

  public Origin(string originName, string routingNumber, string contactName, string contactPhone)
  {
      obj = new FourPartBuffer(originName, routingNumber, contactName, contactPhone);
  }

  /// <summary>
  /// Wraps a given buffer without copying it, so changes made through this object reach whoever
  /// else holds that buffer.
  /// </summary>
  internal Origin(FourPartBuffer obj)
  {
      this.obj = obj;
  }

  internal FourPartBuffer Unwrap()
  {
      return obj;
  }

  [System.ComponentModel.DefaultValue("")]
  public string ContactName
  {
      get
      {
          try
          {
            return obj.GetFourth();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            // The setter writes through AppendFourth; what that does with an existing value is
            // decided by FourPartBuffer.
            obj.AppendFourth(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string ContactPhone
  {
      get
      {
          try
          {
            return obj.GetThird();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.AppendThird(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string OriginName
  {
      get
      {
          try
          {
            return obj.GetFirst();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.AppendFirst(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string RoutingNumber
  {
      get
      {
          try
          {
            return obj.GetSecond();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.AppendSecond(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  public void Dispose()
  {
    if(obj != null && obj is IDisposable)
    {
      ((IDisposable)(object)obj).Dispose();
    }
    // After Dispose the field is null, so property access and Clone throw a
    // NullReferenceException.
    obj = null;
  }

  public object Clone()
  {
      // The copy wraps whatever FourPartBuffer.Clone returns in a new Origin.
      return new Origin((FourPartBuffer)obj.Clone());
  }

  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  public string[] GetDescriptiveProps()
  {
    if(obj is IDescriptiveProps)
      return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
    return new string[0];
  }

  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  public bool GetShouldSerialize()
  {
    if(obj is IDescriptiveProps)
      return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
    return false;
  }
}

#endregion

} // end of namespace nsoftware.InPay
