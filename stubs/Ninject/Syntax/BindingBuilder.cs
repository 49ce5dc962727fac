// Stands in for Ninject's binding builder: fills a binding from the fluent calls.
namespace Ninject.Syntax
{
    internal class BindingBuilder<T> : IBindingToSyntax<T>, IBindingInSyntax<T>
    {
        private readonly Binding _binding;

        public BindingBuilder(Binding binding)
        {
            _binding = binding;
        }

        public IBindingInSyntax<T> To<TImplementation>() where TImplementation : T
        {
            _binding.Implementation = typeof(TImplementation);
            return this;
        }

        /// <summary>
        /// Sets nothing; each binding already targets its service, as Ninject's ToSelf does.
        /// </summary>
        public IBindingInSyntax<T> ToSelf() => this;

        public IBindingInSyntax<T> ToConstant(T value)
        {
            _binding.Constant = value;
            return this;
        }

        public void InSingletonScope()
        {
            _binding.IsSingleton = true;
        }
    }
}
