/*
 * Serves admin-only remote calls that read the country and region lists and rebuild those lists
 * from the AvalaraAvaTax code lookups. Every public method here except the two overrides first
 * passes initRequest and the sys_admin right check, and returns early if either fails. Both
 * refresh methods follow one shape: fetch the codes, and only when the fetch reports no error,
 * truncate the target table and insert one row per returned item through a stored procedure. A
 * failed fetch leaves the existing table untouched and records the error text on the response.
 */
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Country : TransactionEntryBase
    {
        /// <summary>
        /// Returns both lists in one response, under the table names country and region, and sends
        /// no parameters to either procedure.
        /// </summary>
        public ASObject loadCountriesRegions(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            addTable(d.ExecuteDataTable("sptCountryGetList"), "country");
            addTable(d.ExecuteDataTable("sptRegionGetList"), "region");

            return setResponse();
        }

        public ASObject refreshCountries(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            // The AvaTaxResponse built with null is replaced at once by the result of
            // getCountryCodes; afterwards only its hasError, errorMessage and resp members are
            // read.
            AvalaraAvaTax avalaraLib = new AvalaraAvaTax();
            AvaTaxResponse resp = new AvaTaxResponse(null);
            resp = avalaraLib.getCountryCodes();

            if (resp.hasError) {
                appendError(resp.errorMessage, "row", "", "");
            } else {
                d.RemoveParameters();
                // The truncate runs only after a successful fetch, so tCountry afterwards holds
                // exactly the rows inserted by the loop below.
                d.ExecNonQuery(CommandType.Text, (@"truncate table tCountry"), true);

                ASObject c = resp.resp;
 
                // resp.resp must hold a value entry that enumerates ASObjects, each read for code,
                // alpha3Code, name, isEuropeanUnion and addressesRequireRegion.
                foreach (ASObject i in (IEnumerable)c["value"]) {
                    long displayOrder;
                    // Pins five countries to the top of the sort order: US gets 1, CA 2, GB 3, AU
                    // 4 and NZ 5; any other code, or a missing one that the as-cast turns into
                    // null, gets 100, so FR and DE tie at 100.
                    switch (i["code"] as string) {
                        case "US":
                            displayOrder = 1;
                            break;

                        case "CA":
                            displayOrder = 2;
                            break;

                        case "GB":
                            displayOrder = 3;
                            break;

                        case "AU":
                            displayOrder = 4;
                            break;

                        case "NZ":
                            displayOrder = 5;
                            break;

                        default:
                            displayOrder = 100;
                            break;
                    }
                    d.RemoveParameters();
                    d.AddParameter("@Code2", i["code"]);
                    d.AddParameter("@Code3", i["alpha3Code"]);
                    d.AddParameter("@FullName", i["name"]);
                    d.AddParameter("@IsEuropeanUnion", u.DBBoolValue(i["isEuropeanUnion"]));
                    d.AddParameter("@AddressRequiresRegion", u.DBBoolValue(i["addressesRequireRegion"]));
                    d.AddParameter("@DisplayOrder", displayOrder);
                    d.ExecNonQuery("sptCountryInsert");
                }
            }

            return setResponse();
        }

        public ASObject refreshRegions(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            AvalaraAvaTax avalaraLib = new AvalaraAvaTax();
            AvaTaxResponse resp = new AvaTaxResponse(null);
            resp = avalaraLib.getRegionCodes();

            if (resp.hasError) {
                appendError(resp.errorMessage, "row", "", "");
            } else {
                d.RemoveParameters();
                // As in refreshCountries, the truncate happens only after a successful fetch, so
                // tRegion is replaced wholesale.
                d.ExecNonQuery(CommandType.Text, (@"truncate table tRegion"), true);

                ASObject c = resp.resp;
                foreach (ASObject i in (IEnumerable)c["value"]) {
                    d.RemoveParameters();
                    // A region's countryCode is sent as @CountryCode2, the same name pattern that
                    // refreshCountries uses for @Code2.
                    d.AddParameter("@CountryCode2", i["countryCode"]);
                    d.AddParameter("@Code", i["code"]);
                    d.AddParameter("@FullName", i["name"]);
                    d.ExecNonQuery("sptRegionInsert");
                }
            }

            return setResponse();
        }

        public override ASObject updateData(ASObject request)
        {
            return setResponse();
        }

        public override ASObject deleteData(ASObject request)
        {
            return setResponse();
        }
    }
}
