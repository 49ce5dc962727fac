// Stands in for the WSH shell object (ProgId WScript.Shell, CLSID 72C24DD5-D70A-438B-8A42-98424B88AFB8): creates shortcuts, runs commands.
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8")]
    [ProgId("WScript.Shell")]
    public class WshShell
    {
        public IWshShortcut CreateShortcut(string pathLink) => new WshShortcut(pathLink);

        /// <summary>
        /// Starts the command (a program or a document, first word or quoted path, then its arguments) through the shell;
        /// with waitOnReturn it waits and gives the exit code, else 0.
        /// </summary>
        public int Run(string command, int windowStyle = 1, bool waitOnReturn = false)
        {
            command = (command ?? "").Trim();
            int split = command.StartsWith("\"") ? command.IndexOf('"', 1) + 1 : command.IndexOf(' ');
            if (split <= 0) split = command.Length;
            var start = new ProcessStartInfo(command.Substring(0, split).Trim('"'), command.Substring(split).Trim())
            {
                UseShellExecute = true,
                WindowStyle = windowStyle == 0 ? ProcessWindowStyle.Hidden : ProcessWindowStyle.Normal
            };
            using (var process = Process.Start(start))
            {
                if (!waitOnReturn || process == null) return 0;
                process.WaitForExit();
                return process.ExitCode;
            }
        }
    }
}
