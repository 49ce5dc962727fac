// Stands in for ADO's _Collection: the base of Fields15 (015 calls none of its members).
namespace ADODB
{
    public interface _Collection
    {
    }
}
