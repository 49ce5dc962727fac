// Stands in for Ninject.ActivationException: a service the kernel cannot create.
using System;

namespace Ninject
{
    public class ActivationException : Exception
    {
        public ActivationException(string message) : base(message)
        {
        }
    }
}
