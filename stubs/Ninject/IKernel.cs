// Stands in for Ninject.IKernel: the container that resolves services.
using System;
using Ninject.Modules;

namespace Ninject
{
    public interface IKernel : IDisposable
    {
        void Load(params INinjectModule[] modules);

        object Get(Type service);

        T Get<T>();
    }
}
