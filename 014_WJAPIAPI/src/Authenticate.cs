/*
 * Serves an authentication endpoint: only POST is accepted, and GET, PUT and DELETE answer with
 * responseInvalid. The POST body must carry an array of exactly one parameter object. Its userId
 * and password are checked for blanks, then passed to the framework Login. On a zero ErrorCode,
 * the stored user record is loaded and its PublicUserToken is returned through appendSuccess.
 * Blank input ends in appendError with a -902 or -903 code, and other failures end in
 * responseUnauthorized.
 */
using System;
using System.Collections;
using GALTEVIO.Framework;
using Fluorine = com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework.CommonFunctions;

namespace WJAPI.API
{
    public class Authenticate : APIBase
    {
        protected Functions f = new Functions();

        public Authenticate(string path) { this.path = path; }

        public override void getHandler()
        {
            responseInvalid();
        }

        public override void postHandler()
        {
            Fluorine.ASObject _error = new Fluorine.ASObject();
            Fluorine.ASObject _results = new Fluorine.ASObject();

            // Batch input is refused: more than one entry or an empty array both end in
            // responseInvalid, so the loop below runs exactly once.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 1))
            {
                responseInvalid();
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                responseInvalid();
            }
            else
            {
                foreach (Fluorine.ASObject parameters in (IEnumerable)parms["array"])
                {
                    // OverrideBlank yields a string whose length tests presence; a missing userId
                    // is reported with -902 and the submitted parameters echoed back under data.
                    if (u.OverrideBlank(parameters["userId"]).Length == 0)
                    {
                        _results.Clear();
                        _results.Add("error", responseErrors(Convert.ToInt32("-902"), "contact", StatusCodes.FORBIDDEN));

                        _results.Add("data", parameters);
                        appendError(_results);
                    }
                    else if (u.OverrideBlank(parameters["password"]).Length == 0)
                    {
                        _results.Clear();
                        _results.Add("error",
                            responseErrors(Convert.ToInt32("-903"), "contact", StatusCodes.FORBIDDEN));

                        _results.Add("data", parameters);
                        appendError(_results);
                    }
                    else
                    {
                        var parameter = new Fluorine.ASObject();

                        // The login request wraps an empty parameters object, then addParam fills
                        // UserID and Password from the client's userId and password.
                        var request = new RemoteObjectRequest(parameter);
                        request.Add("parameters", new Fluorine.ASObject());
                        request.addParam("UserID", parameters["userId"]);
                        request.addParam("Password", parameters["password"]);

                        GALTEVIO.Framework.CommonFunctions.Login login = new Login();
                        _results = login.login(request);

                        // A nonzero ErrorCode in the login result's data leads straight to
                        // responseUnauthorized, without loading any user record.
                        var _data = _results["data"] as Fluorine.ASObject;

                        if (Convert.ToInt32(_data["ErrorCode"]) == 0)
                        {
                            _data = u.getASObjectFromDataRow(f.GetUserRow(userKey), false);
                            _data["company"] = u.getASObjectFromDataRow(f.GetUserRow(companyKey), false);

                            // The loaded record must belong to the same company as companyKey and
                            // must hold a nonblank PublicUserToken; otherwise the caller gets
                            // responseUnauthorized rather than an empty token.
                            if (Convert.ToInt32(_data["CompanyKey"]) != companyKey)
                            {
                                responseUnauthorized();
                            }
                            else if (u.OverrideBlank(_data["PublicUserToken"]).Length > 0)
                            {
                                var data = new Fluorine.ASObject();

                                data.Add("userToken", _data["PublicUserToken"]);

                                appendSuccess(data);
                            }
                            else
                            {
                                responseUnauthorized();
                            }
                        }
                        else
                        {
                            responseUnauthorized();
                        }
                    }

                }
            }
        }

        public override void putHandler()
        {
            responseInvalid();
        }

        public override void deleteHandler()
        {
            responseInvalid();
        }
    }
}
