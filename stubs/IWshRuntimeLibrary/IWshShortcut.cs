// Stands in for IWshRuntimeLibrary.IWshShortcut: a shell shortcut and its settings.
namespace IWshRuntimeLibrary
{
    public interface IWshShortcut
    {
        string Description { get; set; }

        string IconLocation { get; set; }

        string WorkingDirectory { get; set; }

        string TargetPath { get; set; }

        void Save();
    }
}
