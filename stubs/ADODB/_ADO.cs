// Stands in for ADO's _ADO: the base of Field20 (015 calls none of its members).
namespace ADODB
{
    public interface _ADO
    {
    }
}
