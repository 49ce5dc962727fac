// Stands in for TriniDat.AFW.Shared.PropertyName: a property's name taken from a lambda.
using System;
using System.Linq.Expressions;

namespace TriniDat.AFW.Shared
{
    public class PropertyName
    {
        public PropertyName(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }

        public static PropertyName Of<T>(Expression<Func<T>> property)
        {
            var body = property.Body;
            if (body is UnaryExpression unary)
                body = unary.Operand;
            return new PropertyName(((MemberExpression)body).Member.Name);
        }

        public bool Equals<T>(Expression<Func<T>> property) => Name == Of(property).Name;

        public override bool Equals(object obj) => obj is PropertyName other && other.Name == Name;

        public override int GetHashCode() => Name?.GetHashCode() ?? 0;

        public override string ToString() => Name;
    }
}
