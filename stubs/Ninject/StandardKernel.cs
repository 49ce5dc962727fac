// Stands in for Ninject.StandardKernel: resolves bindings, injects constructors and [Inject] properties.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Ninject.Modules;
using Ninject.Syntax;

namespace Ninject
{
    public class StandardKernel : IKernel
    {
        private readonly Dictionary<Type, Binding> _bindings = new Dictionary<Type, Binding>();

        public StandardKernel(params INinjectModule[] modules)
        {
            Load(modules);
        }

        public void Load(params INinjectModule[] modules)
        {
            foreach (var module in modules)
            {
                module.OnLoad(this);
            }
        }

        internal Binding AddBinding(Type service)
        {
            var binding = new Binding(service);
            lock (_bindings)
            {
                // Binding a service again replaces its binding here, whereas Ninject keeps both
                // bindings and Get then throws ActivationException.
                _bindings[service] = binding;
            }
            return binding;
        }

        public T Get<T>() => (T)Get(typeof(T));

        public object Get(Type service)
        {
            Binding binding;
            lock (_bindings)
            {
                _bindings.TryGetValue(service, out binding);
            }
            if (binding == null)
            {
                // Like Ninject, a concrete class that has no binding resolves to itself.
                if (service.IsAbstract || service.IsInterface)
                    throw new ActivationException("No binding for " + service.FullName);
                return Create(service);
            }
            if (binding.Constant != null)
                return binding.Constant;
            if (!binding.IsSingleton)
                return Create(binding.Implementation);
            lock (binding)
            {
                return binding.Instance ?? (binding.Instance = Create(binding.Implementation));
            }
        }

        private object Create(Type type)
        {
            var constructors = type.GetConstructors();
            // Like Ninject: the [Inject] constructor, else the one with most parameters it can resolve.
            var constructor = constructors.FirstOrDefault(c => c.IsDefined(typeof(InjectAttribute), true))
                ?? constructors.Where(c => c.GetParameters().All(p => CanResolve(p.ParameterType)))
                    .OrderByDescending(c => c.GetParameters().Length).FirstOrDefault()
                ?? throw new ActivationException("No constructor to resolve on " + type.FullName);
            // A dependency cycle recurses here until the stack overflows, whereas Ninject throws
            // ActivationException.
            var arguments = constructor.GetParameters().Select(p => Get(p.ParameterType)).ToArray();
            var instance = constructor.Invoke(arguments);
            // Unlike Ninject's defaults, this stub sets non-public [Inject] properties and never
            // calls [Inject] methods.
            foreach (var property in type.GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
            {
                if (property.IsDefined(typeof(InjectAttribute), true) && property.CanWrite)
                    property.SetValue(instance, Get(property.PropertyType));
            }
            return instance;
        }

        private bool CanResolve(Type service)
        {
            lock (_bindings)
            {
                if (_bindings.ContainsKey(service))
                    return true;
            }
            return !service.IsAbstract && !service.IsInterface && !service.IsPrimitive && service != typeof(string);
        }

        public void Dispose()
        {
            lock (_bindings)
            {
                foreach (var disposable in _bindings.Values.Select(b => b.Instance).OfType<IDisposable>())
                    disposable.Dispose();
                _bindings.Clear();
            }
        }
    }
}
