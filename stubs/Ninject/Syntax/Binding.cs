// Stands in for Ninject's binding: what a service resolves to and in which scope.
using System;

namespace Ninject.Syntax
{
    internal class Binding
    {
        public Binding(Type service)
        {
            Service = service;
            Implementation = service;
        }

        public Type Service { get; }

        public Type Implementation { get; set; }

        public object Constant { get; set; }

        public bool IsSingleton { get; set; }

        public object Instance { get; set; }
    }
}
