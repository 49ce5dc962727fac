/*
 * Runs one MHTML conversion when the program starts and prints the outcome.
 */
namespace ConsoleApplication1
{
    using ADODB;
    using CDO;
    using ConsoleApplication1.My;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;

    [StandardModule]
    internal sealed class Module1
    {
        /// <summary>
        /// CDO is a COM component, so the main thread uses a single-threaded apartment.
        /// </summary>
        [STAThread]
        public static void Main()
        {
            MHTML mhtml = new MHTML();
            if (!mhtml.GetMHTML())
            {
                // GetMHTML as written only returns true, so failures surface as exceptions
                // instead.
                Console.Write("Unable to get the page");
            }
            else
            {
                Console.Write("Succesfully converted to mhtml. Exiting");
            }
        }
    }
}
