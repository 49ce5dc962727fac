// Stands in for VRect of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
namespace CYNOTEC.TPS.Common.Model.Types
{
    public struct VRect<T>
    {
        public VRect(T x1, T y1, T x2, T y2)
        {
            X1 = x1;
            Y1 = y1;
            X2 = x2;
            Y2 = y2;
        }

        public T X1 { get; private set; }

        public T Y1 { get; private set; }

        public T X2 { get; private set; }

        public T Y2 { get; private set; }

        public static bool operator ==(VRect<T> a, VRect<T> b)
        {
            return a.Equals(b);
        }

        public static bool operator !=(VRect<T> a, VRect<T> b)
        {
            return !a.Equals(b);
        }

        public override bool Equals(object obj)
        {
            return obj is VRect<T> && Equals(X1, ((VRect<T>)obj).X1) && Equals(Y1, ((VRect<T>)obj).Y1) && Equals(X2, ((VRect<T>)obj).X2) && Equals(Y2, ((VRect<T>)obj).Y2);
        }

        public override int GetHashCode()
        {
            return X1.GetHashCode() ^ Y1.GetHashCode() ^ X2.GetHashCode() ^ Y2.GetHashCode();
        }
    }
}
