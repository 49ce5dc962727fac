/*
 * A command-line tool that renders an HTML page, fetched from a URL or read from a local file,
 * into a Letter-size PDF using the Winnovative PdfConverter and writes it to disk. Main starts
 * from built-in defaults, overrides them with key=value arguments, and passes the resulting
 * dictionary to convertURLToPDF. That method reads every option from the dictionary, configures
 * the converter and saves the bytes. The process returns 0 on normal completion and -1 when any
 * exception escapes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using Winnovative;

namespace MelteTec
{
    class ExportToPDF
    {
        private static string LicenseKey = "YOUR_WINNOVATIVE_LICENSE_KEY";
        /// <summary>
        /// Keys into the argument dictionary, and also the names a caller types before '=' on the
        /// command line; lookups are case-sensitive, so "leftmargin" would not match LEFTMARGIN.
        /// </summary>
        private static string URL = "url";
        private static string FILE = "file";
        private static string SESSIONID = "sessionid";
        private static string OUTDIR = "outdir";
        private static string OUTFILENAME = "outfilename";
        private static string ORIENTATION = "orientation";
        private static string LEFTMARGIN = "leftMargin";
        private static string RIGHTMARGIN = "rightMargin";
        private static string TOPMARGIN = "topMargin";
        private static string BOTTOMMARGIN = "bottomMargin";
        private static string LOCALE = "locale";
        private static string JSENABLED = "JSEnabled";

        static int Main(string[] args)
        {
            try
            {
                // The defaults fill every key that convertURLToPDF reads unconditionally, so those
                // indexer reads never hit a missing key.
                Dictionary<string, string> arguments = new Dictionary<string, string>();

                arguments[URL] = "http://203.0.113.10:3333/webconsole/survey/reports/mhtml.do?file=input2.html";
                arguments[SESSIONID] = "SESSION_ID_PLACEHOLDER";
                arguments[OUTDIR] = "D:\\out";
                arguments[OUTFILENAME] = "test.pdf";
                arguments[ORIENTATION] = "Portrait";
                arguments[LEFTMARGIN] = "20";
                arguments[RIGHTMARGIN] = "20";
                arguments[TOPMARGIN] = "20";
                arguments[BOTTOMMARGIN] = "40";
                arguments[LOCALE] = "en_US";
                arguments[JSENABLED] = "false";

                // get the arguments
                foreach (string arg in args)
                {
                    string[] a = arg.Split(new char[] { '=' }, 2);
                    arguments[a[0]] = a[1];
                }

                // Because parsing requires '=', debug output is switched on only by an argument
                // such as "debug=1". It then echoes the raw arguments.
                if (arguments.ContainsKey("debug"))
                {
                    foreach (String arg in args)
                    {
                        // The session id value is masked in the echo, while every other argument
                        // prints verbatim.
                        if (arg.StartsWith(SESSIONID + "=", StringComparison.Ordinal))
                        {
                            Console.WriteLine(SESSIONID + "=***");
                        }
                        else
                        {
                            Console.WriteLine(arg);
                        }
                    }
                }

                // check if url or input directory is present
                if ((!arguments.ContainsKey(URL) && !arguments.ContainsKey(FILE)) ||
                    !arguments.ContainsKey(OUTDIR) ||
                    !arguments.ContainsKey(OUTFILENAME))
                {
                    Console.WriteLine("URL or Source File, Directory and Target Filename are required.");
                }
                else
                {
                    // The elapsed time covers option setup, the conversion and the file write.
                    DateTime startTime = System.DateTime.Now;
                    convertURLToPDF(arguments);
                    DateTime endTime = System.DateTime.Now;
                    Console.WriteLine("Time taken" + (endTime.Subtract(startTime)));
                }

            }
            catch (Exception ex)
            {
                // Any exception from parsing, conversion or writing ends here with exit code -1.
                // The required-arguments message above still falls through to exit code 0.
                Console.Error.WriteLine(ex.StackTrace);
                Console.Error.WriteLine("Error generating PDF file");
                Console.Error.WriteLine(ex);
                return -1;
            }

            Console.Out.WriteLine("Exiting...");
            return 0;
        }


        private static void convertURLToPDF(Dictionary<string, string> arguments)
        {

            string url = null;
            // When both a file and a URL are given, the file wins.
            if (arguments.ContainsKey(FILE))
            {
                url = arguments[FILE];
            }
            else
            {
                url = arguments[URL];
            }

            // The directory and file name are joined with "/", so "D:\out" and "test.pdf" give
            // "D:\out/test.pdf".
            string pdf_output_file_path = arguments[OUTDIR] + "/" + arguments[OUTFILENAME];

            // create the HTML to PDF converter
            PdfConverter htmlToPdfConverter = new PdfConverter();

            // set converter options
            htmlToPdfConverter.JavaScriptEnabled = "true".Equals(arguments[JSENABLED], StringComparison.OrdinalIgnoreCase);
            htmlToPdfConverter.MediaType = "print";
            htmlToPdfConverter.LicenseKey = LicenseKey;
            // The session id travels as a JSESSIONID cookie and the locale as the Accept-Language
            // header on the converter's requests.
            htmlToPdfConverter.HttpRequestCookies.Add("JSESSIONID", arguments[SESSIONID]);
            htmlToPdfConverter.HttpRequestHeaders.Add("Accept-Language", arguments[LOCALE]);
            htmlToPdfConverter.PdfDocumentOptions.PdfPageSize = PdfPageSize.Letter;
            htmlToPdfConverter.PdfDocumentOptions.PdfCompressionLevel = PdfCompressionLevel.Normal;
            // Any orientation value other than "landscape", in any letter case, yields portrait.
            if ("landscape".Equals(arguments[ORIENTATION], StringComparison.OrdinalIgnoreCase))
            {
                htmlToPdfConverter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Landscape;
            }
            else
            {
                htmlToPdfConverter.PdfDocumentOptions.PdfPageOrientation = PdfPageOrientation.Portrait;
            }
            // fit HTML page width to PDF page width
            htmlToPdfConverter.PdfDocumentOptions.FitWidth = true;

            // set the left,right, top and footer margins
            htmlToPdfConverter.PdfDocumentOptions.LeftMargin = (float)Convert.ToInt32(arguments[LEFTMARGIN]);
            // Convert.ToInt32 accepts only whole numbers, so a margin like "20.5" throws a
            // FormatException that reaches Main's catch.
            htmlToPdfConverter.PdfDocumentOptions.RightMargin = (float)Convert.ToInt32(arguments[RIGHTMARGIN]);
            htmlToPdfConverter.PdfDocumentOptions.TopMargin = (float)Convert.ToInt32(arguments[TOPMARGIN]);
            htmlToPdfConverter.PdfDocumentOptions.BottomMargin = (float)Convert.ToInt32(arguments[BOTTOMMARGIN]);

            // convert the HTML page at the given URL and save the returned bytes in a buffer
            byte[] outPdfBuffer = null;
            // Only the file path logs the byte count and a success line. The URL path writes
            // silently.
            if (arguments.ContainsKey(FILE))
            {

                Console.WriteLine("Getting bytes from file");
                outPdfBuffer = htmlToPdfConverter.GetPdfBytesFromHtmlFile(url);
                Console.WriteLine("bytes length: " + outPdfBuffer.Length);

                // or save the converted PDF in a file
                System.IO.File.WriteAllBytes(pdf_output_file_path, outPdfBuffer);
                Console.WriteLine("PDF created successfully");
            }
            else
            {

                Console.WriteLine("getting bytes from URL");
                // WriteAllBytes overwrites an existing file at the target path.
                outPdfBuffer = htmlToPdfConverter.GetPdfBytesFromUrl(url);
                // or save the converted PDF in a file
                System.IO.File.WriteAllBytes(pdf_output_file_path, outPdfBuffer);
            }


        }




    }


}
