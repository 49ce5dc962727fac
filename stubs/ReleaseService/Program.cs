// Stands in for the maker's release web service (WebRelease.asmx): starts ReleaseServer on this machine.
using System;

namespace ReleaseService
{
    public static class Program
    {
        /// <summary>ReleaseService.exe &lt;releases folder&gt; [prefix, default http://127.0.0.1:8705/]; stops on Enter or end of input.</summary>
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: ReleaseService.exe <releases folder> [http://127.0.0.1:8705/]");
                return 2;
            }
            using (var server = new ReleaseServer(args[0], args.Length > 1 ? args[1] : "http://127.0.0.1:8705/"))
            {
                server.Start();
                Console.WriteLine("Serving releases from " + args[0] + " at " + server.Prefix + "WebRelease.asmx");
                if (Console.ReadLine() == null) System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
            }
            return 0;
        }
    }
}
