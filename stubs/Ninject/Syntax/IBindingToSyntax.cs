// Stands in for Ninject.Syntax.IBindingToSyntax: the target of a binding.
namespace Ninject.Syntax
{
    public interface IBindingToSyntax<T>
    {
        IBindingInSyntax<T> To<TImplementation>() where TImplementation : T;

        IBindingInSyntax<T> ToSelf();

        IBindingInSyntax<T> ToConstant(T value);
    }
}
