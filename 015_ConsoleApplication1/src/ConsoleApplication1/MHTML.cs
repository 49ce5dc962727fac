/*
 * Reads a session id, a page URL and an output path from the command line. It then uses CDO to
 * fetch the page as MHTML, sends the session as a JSESSIONID cookie, and writes the result to the
 * given file.
 */
namespace ConsoleApplication1
{
    using ADODB;
    using CDO;
    using ConsoleApplication1.My;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;

    public class MHTML
    {
        public string cMHTMLUrl;
        public string cSaveFile;
        private Message oMessage;

        public MHTML()
        {
            this.cMHTMLUrl = "";
            this.cSaveFile = "";
            this.oMessage = new Message();
        }

        public bool GetMHTML()
        {
            Console.WriteLine("In vb app. Commandline arguments are:");
            // Indexes 0 to 2 are read without checking the count, so fewer than three arguments
            // throw before any fetch starts.
            Console.WriteLine(MyProject.Application.CommandLineArgs[0]);
            Console.WriteLine(MyProject.Application.CommandLineArgs[1]);
            Console.WriteLine(MyProject.Application.CommandLineArgs[2]);
            Stream stream;
            string sessionId = MyProject.Application.CommandLineArgs[0];
            this.cMHTMLUrl = MyProject.Application.CommandLineArgs[1];
            this.cSaveFile = MyProject.Application.CommandLineArgs[2];
            // The cookie must be set before CreateMHTMLBody, because the body is fetched at that
            // call.
            this.oMessage.Configuration.Fields["http://schemas.microsoft.com/cdo/configuration/httpcookies"].Value = "JSESSIONID=" + sessionId;
            // Update commits the changed field to the configuration so the fetch sees the cookie.
            this.oMessage.Configuration.Fields.Update();
            this.oMessage.CreateMHTMLBody(this.cMHTMLUrl, CdoMHTMLFlags.cdoSuppressNone, "", "");
            stream = this.oMessage.GetStream();
            stream.SaveToFile(this.cSaveFile, SaveOptionsEnum.adSaveCreateOverWrite);
            // This is the only return, so it always returns true; a failing COM call throws
            // instead of returning false.
            return true;
        }
    }
}
