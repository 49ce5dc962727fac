/*
 * Returns the text of a file from the application's api folder, chosen by the last segment of the
 * request path, by storing it in pollingData and setting isPolling. The other verbs do nothing.
 */
using System;
using System.IO;
using System.Web;

namespace WJAPI.API
{
    public class Polling : APIBase
    {
        public Polling(string path)
        {
            this.path = path;
        }

        #region Event handlers
        public override void getHandler()
        {
            string polling = "";

            try
            {
                string path = HttpContext.Current.Server.MapPath("~");
                string[] pathParts = u.OverrideBlank(this.path).Split('/');

                // The segment after the last slash names the file, so a path ending in /status
                // yields status. A path with no slash is used whole, because LastIndexOf gives -1
                // and the substring starts at 0.
                polling = this.path.Substring(this.path.LastIndexOf("/") + 1);

                string apiFolder = Path.GetFullPath(path + @"\api\");
                string filePath = Path.GetFullPath(apiFolder + polling);

                // Both paths are resolved with GetFullPath before this prefix check, so a name
                // such as ..\x that resolves outside the api folder fails it.
                if (!filePath.StartsWith(apiFolder, StringComparison.OrdinalIgnoreCase))
                {
                    throw new FileNotFoundException("Could not find file '" + polling + "'.");
                }

                using (StreamReader sr = new StreamReader(filePath))
                {
                    pollingData = sr.ReadToEnd();

                }

                isPolling = true;
            }
            catch (Exception ex)
            {
                // Only a missing file records a 400 error; after that, every failure throws a new
                // Exception.
                if (ex.Message.Contains(@"Could not find file"))
                {
                    appendError("invalid request for " + polling, "", 400);
                }

                throw new Exception();
            }
        }

        public override void postHandler() { }
        
        public override void putHandler() { }

        public override void deleteHandler() { }
        #endregion
    }
}
