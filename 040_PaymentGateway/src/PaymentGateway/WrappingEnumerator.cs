using System.Collections;

namespace PaymentGateway {
  /// <summary>
  /// The untyped enumerator of the component lists: moves the source enumerator and hands each
  /// stored item out through the list's Wrap delegate (null stays null).
  /// </summary>
  internal class WrappingEnumerator : IEnumerator {
    private WrapDelegate Wrap;
    private IEnumerator m_Enumerator = null;

    internal WrappingEnumerator(IEnumerator enumerator, WrapDelegate wrap) {
      m_Enumerator = enumerator;
      Wrap = wrap;
    }

    public object Current {
      get {
        object o = m_Enumerator.Current;
        return o == null ? null : Wrap(o);
      }
    }

    public bool MoveNext() {
      return m_Enumerator.MoveNext();
    }

    public void Reset() {
      m_Enumerator.Reset();
    }
  }
}
