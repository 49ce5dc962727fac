/*
 * Returns API warehouse totals by running one stored procedure and exposing its result sets under
 * fixed names; getDetails only initialises the request and returns the response.
 */
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Warehouse : GALTEVIO.Framework.RemoteObjectHandler
    {
        public ASObject loadWarehouse(ASObject request)
        {
            if (!initRequest(request))
                return response;

            d.RemoveParameters();
            // The procedure must return nine result sets, which are mapped by position from counts
            // to company; if there are fewer, the Tables index throws.
            var data = d.ExecuteDataset("sptApiWarehouseGetTotals");
            addTable(data.Tables[0], "counts");
            addTable(data.Tables[1], "all");
            addTable(data.Tables[2], "api");
            addTable(data.Tables[3], "import");
            addTable(data.Tables[4], "get");
            addTable(data.Tables[5], "post");
            addTable(data.Tables[6], "put");
            addTable(data.Tables[7], "delete");
            addTable(data.Tables[8], "company");

            return setResponse();
        }

        public ASObject getDetails(ASObject request)
        {
            if (!initRequest(request))
                return response;

            return setResponse();
        }
    }
}
