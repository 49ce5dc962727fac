/*
 * Validates an import row by calling an entity module's prepImport and then validateData through
 * reflection, passing both the same single argument. validateData runs only if prepImport returns
 * true. When both succeed, header and detail column values are copied from v.row back into Row.
 */
using com.TheSilentGroup.Fluorine;
using Newtonsoft.Json.Linq;
using System.Collections;
using System.Data.SqlClient;
using System.Reflection;
using System.Web;

namespace MELVOTRO.Framework.CommonObjects
{
    public partial class EDI
    {

        bool validateEntity(ImportType ImportType, ref ASObject Row, object EntityModule = null, GALTEVIO.Framework.Validation.ValidationFieldScope ValidationScope = GALTEVIO.Framework.Validation.ValidationFieldScope.HeaderFieldsOnly)
        {
            // v.row is set before the argument list is built, so both reflected calls receive it
            // through v.
            v.row = Row;
            ArrayList Args = new ArrayList();
            Args.Add(v);
            if ((bool)EntityModule.GetType().GetMethod("prepImport").Invoke(EntityModule, Args.ToArray()))
            {
                if ((bool)EntityModule.GetType().GetMethod("validateData").Invoke(EntityModule, Args.ToArray()))
                {
                    //headers
                    foreach (dynamic headerCol in v.internalColumnsHeader)
                    {
                        // Only header keys for which u.OverrideBlank returns a non-empty string
                        // are copied back into the caller's row.
                        if (u.OverrideBlank(headerCol.Key).Length > 0)
                        {
                            Row[headerCol.Key] = v.row[headerCol.Key];
                        }
                    }

                    //details
                    foreach (dynamic detailCol in v.internalColumnsDetail)
                    {
                        if (u.OverrideBlank(detailCol.Key).Length > 0)
                        {
                            if (((Hashtable)Row).ContainsKey("details"))
                            {
                                ASObject[] details = (ASObject[])(Row["details"]);
                                ASObject[] newDetails = (ASObject[])(v.row["details"]);

                                // Each index of Row's details is read from v.row's details, so
                                // that array must be at least as long. The ContainsKey check keeps
                                // columnMapValidationDetail free of duplicate keys.
                                for (int i = 0, loopTo = (int)(details.Length - 1); i <= loopTo; i++)
                                {
                                    details[i][detailCol.Key] = newDetails[i][detailCol.Key];

                                    if (!columnMapValidationDetail.ContainsKey(detailCol.Key))
                                        columnMapValidationDetail.Add(detailCol.Key, detailCol.Key);
                                }

                            }
                        }
                    }

                    return true;
                }
                else
                {
                    // A false from validateData returns without merging any values into Row.
                    return false;
                }
            }
            else
            {
                return false;
            }
        }
    }
}
