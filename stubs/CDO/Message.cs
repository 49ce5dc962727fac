// Stands in for CDO's Message coclass interface: "new Message()" creates the MessageClass stand-in.
using System.Runtime.InteropServices;

namespace CDO
{
    [ComImport, Guid("CD000020-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(MessageClass))]
    public interface Message : IMessage
    {
    }
}
