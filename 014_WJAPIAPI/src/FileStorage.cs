/*
 * Handles a batch upload request over POST, while GET, PUT and DELETE only return an invalid
 * response. postHandler first checks the "array" parameter as a whole, then works through each
 * entry in turn. For each entry it resolves the project, loads that project's WebDAV settings,
 * makes the file name safe and passes the file details to FileBrowser.uploadComplete through a
 * RemoteObjectRequest. Each entry adds either its own error or a success record, so one bad entry
 * does not stop the others.
 */
using System;
using System.Collections;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    /// <summary>
    /// File Storage API
    /// </summary>
    public class FileStorage : APIBase
    {
        /// <summary>
        /// Keeps the route path for the handlers; the class holds no other state of its own.
        /// </summary>
        public FileStorage(String path)
        {
            this.path = path;
        }

        public override void getHandler()
        {
            responseInvalid();
        }

        public override void postHandler()
        {
            log("Inside post handler", context.Request.HttpMethod);

            ASObject data = new ASObject();
            ASObject webDavServerData;
            ASObject errors = new ASObject();

            dynamic array = parms["array"];

            // A batch of 101 or more entries is refused outright with too-many-requests and
            // nothing is uploaded; exactly 100 entries are allowed.
            if (Convert.ToBoolean(array.Length > 100))
            {
                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-500"), "filestorage"));
                appendError(data);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            // An empty array is a bad request; the size limit is checked first, so only one of
            // these two errors can be returned.
            if (Convert.ToBoolean(array.Length == 0))
            {
                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-501"), "filestorage"));
                appendError(data);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            // A failing entry appends an error and continues, so the response can hold a mix of
            // errors and successes in input order.
            foreach (ASObject file in (IEnumerable)parms["array"])
            {
                // exit if project Key or project Number is not passed in
                if ((u.OverrideBlank(file["projectKey"]).Length == 0) && (u.OverrideBlank(file["projectNumber"]).Length == 0))
                {
                    errors.Clear();
                    errors.Add("error", responseErrors(Convert.ToInt32("-502"), "filestorage"));
                    appendError(errors);
                    continue;
                }

                // exit if fileName missing
                if (u.OverrideBlank(file["fileName"]).Length == 0)
                {
                    errors.Clear();
                    errors.Add("error", responseErrors(Convert.ToInt32("-503"), "filestorage"));
                    appendError(errors);
                    continue;
                }

                long projKey = -1;

                // When both are given, projectNumber wins and is checked against the company with
                // -1 as the fallback; otherwise the projectKey is decrypted and parsed with 0 as
                // the fallback.
                if (u.OverrideBlank(file["projectNumber"]).Length > 0)
                {
                    projKey = dw.ValidProjectNumber(companyKey, Convert.ToString(file["projectNumber"]), -1);
                }
                else
                {
                    projKey = u.OverrideBlank(Decrypt(Convert.ToString(file["projectKey"])), 0L, "");
                }

                // An unknown project number or a bad key ends up here and reports the same error
                // as a missing project identifier.
                if (projKey <= 0)
                {
                    errors.Clear();
                    errors.Add("error", responseErrors(Convert.ToInt32("-502"), "filestorage"));
                    appendError(errors);
                    continue;
                }

                ASObject @params = new ASObject();
                ASObject upload = new ASObject();
                FileBrowser fb;
                ArrayList uploadedFiles;

                // Server settings are per project, so they are loaded again for each entry.
                webDavServerData = WebDAVUtils.initWebdav(companyKey, userKey, projKey);

                // for Amazon storage, add the extra data needed
                switch (Convert.ToInt32(webDavServerData["webdavType"]))
                {
                    // Amazon storage
                    case 4:
                        @params.Add("amazonPath", webDavServerData["amazonPathPrefix"]);
                        @params.Add("projectPath", webDavServerData["projectPath"]);
                        break;
                }

                // The name is made safe using the project's server options, and that safe name is
                // the one uploaded and reported back.
                string safeFileName = WebDAV.safeFileName(Convert.ToString(file["fileName"]), new WebDAVServerOptions(Convert.ToString(webDavServerData["webDavServerOptions"])));

                @params.Add("fileName", safeFileName);
                @params.Add("fileSize", u.OverrideBlank(file["fileSize"]));

                fb = new FileBrowser();
                uploadedFiles = new ArrayList();

                RemoteObjectRequest r = new RemoteObjectRequest(companyKey, userKey);
                r.addParam("path", u.OverrideBlank(file["subfolderPath"]));
                r.addParam("comments", u.OverrideBlank(file["comments"]));
                r.addParam("description", u.OverrideBlank(file["description"]));
                r.addParam("projectKey", projKey);
                // The request carries a one-element list, so each file goes through its own
                // uploadComplete call.
                uploadedFiles.Add(@params);
                r.addParam("uploadedFiles", uploadedFiles);

                fb.uploadComplete(r);

                // The same @params object passed to the upload is returned as the success data.
                upload.Add("data", @params);
                appendSuccess(upload);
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
