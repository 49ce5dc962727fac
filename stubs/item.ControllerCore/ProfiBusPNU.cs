// Stands in for item.ControllerCore.ProfiBusPNU: a PROFIBUS parameter number, usable as its number.
namespace item.ControllerCore
{
    public struct ProfiBusPNU
    {
        public static readonly ProfiBusPNU NoPNU = new ProfiBusPNU(0);

        private readonly int _value;

        private ProfiBusPNU(int value)
        {
            _value = value;
        }

        public static implicit operator int(ProfiBusPNU pnu) => pnu._value;

        public static implicit operator ProfiBusPNU(int value) => new ProfiBusPNU(value);

        public static explicit operator ProfiBusPNU(long value) => new ProfiBusPNU((int)value);

        public static bool operator ==(ProfiBusPNU a, ProfiBusPNU b) => a._value == b._value;

        public static bool operator !=(ProfiBusPNU a, ProfiBusPNU b) => a._value != b._value;

        public override bool Equals(object obj) => obj is ProfiBusPNU other && other._value == _value;

        public override int GetHashCode() => _value;

        public override string ToString() => _value.ToString();
    }
}
