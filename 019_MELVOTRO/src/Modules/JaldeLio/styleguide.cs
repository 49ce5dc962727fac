/*
 * Two minimal remote calls: load returns a response once initRequest succeeds, and test does the
 * same but first adds a fixed HiThere entry to the response.
 */
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class styleguide : RemoteObjectHandler
    {
        public ASObject load(ASObject request)
        {
            if (!initRequest(request))
                return response;

            return setResponse();
        }

        public ASObject test(ASObject request)
        {
            if (!initRequest(request))
                return response;

            response.Add("HiThere", "Some Text");

            return setResponse();
        }
    }
}
