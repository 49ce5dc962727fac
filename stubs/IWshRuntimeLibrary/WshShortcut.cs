// Stands in for the WSH shortcut object: Save writes the link's settings to its path as text.
using System.IO;

namespace IWshRuntimeLibrary
{
    public class WshShortcut : IWshShortcut
    {
        public WshShortcut(string fullName)
        {
            FullName = fullName;
        }

        public string FullName { get; private set; }

        public string Description { get; set; }

        public string IconLocation { get; set; }

        public string WorkingDirectory { get; set; }

        public string TargetPath { get; set; }

        public void Save()
        {
            File.WriteAllLines(FullName, new[] { "TargetPath=" + TargetPath, "WorkingDirectory=" + WorkingDirectory, "IconLocation=" + IconLocation, "Description=" + Description });
        }
    }
}
