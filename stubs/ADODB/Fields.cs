// Stands in for ADO's Fields: the field collection with Update, as CDO's configuration hands it out.
namespace ADODB
{
    public interface Fields : Fields20
    {
        void Update();
    }
}
