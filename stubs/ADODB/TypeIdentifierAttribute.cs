// Stands in for System.Runtime.InteropServices.TypeIdentifierAttribute on 015's ADO declarations compiled here: with the real one the compiler hides the types from the assemblies that reference this one (NoPIA local types), and Mono has no type equivalence.
using System;

namespace ADODB
{
    [AttributeUsage(AttributeTargets.Interface | AttributeTargets.Enum)]
    internal sealed class TypeIdentifierAttribute : Attribute
    {
        public TypeIdentifierAttribute()
        {
        }

        public TypeIdentifierAttribute(string scope, string identifier)
        {
        }
    }
}
