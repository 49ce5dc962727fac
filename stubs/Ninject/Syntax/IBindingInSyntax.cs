// Stands in for Ninject.Syntax.IBindingInSyntax: the scope of a binding.
namespace Ninject.Syntax
{
    public interface IBindingInSyntax<T>
    {
        void InSingletonScope();
    }
}
