// Stands in for ADO's Stream: the stream type CDO's GetStream returns.
namespace ADODB
{
    public interface Stream : _Stream
    {
    }
}
