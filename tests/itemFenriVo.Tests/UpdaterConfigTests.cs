/*
 * Checks the XML round trip of UpdaterConfig in a random temporary folder, which the finally block
 * deletes even when an assert fails. Loading from a missing path creates the file with defaults,
 * two version entries named Documentation and SDK. A save and reload then keep the language, the
 * entry count and the installed flag.
 */
using System.IO;
using SymeZa;
using Xunit;

namespace itemFenriVo.Tests
{
    public class UpdaterConfigTests
    {
        [Fact]
        public void ConfigIsSavedAndLoadedAndAMissingFileGetsDefaults()
        {
            var folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            var file = Path.Combine(folder, "cfg", "UpdaterConfig.xml");
            try
            {
                // The cfg subfolder does not exist yet, so this load must create it along with the
                // file.
                var created = UpdaterConfig.DeserializeFromXML(file);
                Assert.True(File.Exists(file));
                Assert.Equal(new[] { "Documentation", "SDK" }, created.Versions.ConvertAll(v => v.Name));

                created.Language = "de";
                created.Versions[1].IsInstalled = true;
                created.Update_URL_WEB = "http://127.0.0.1";
                created.SerializeToXML(file);

                var loaded = UpdaterConfig.DeserializeFromXML(file);
                Assert.Equal("de", loaded.Language);
                Assert.Equal(2, loaded.Versions.Count);
                Assert.True(loaded.Versions[1].IsInstalled);
                // The loaded URL is the fixed value, not the one assigned before saving, so this
                // field does not survive the round trip.
                Assert.Equal("http://updater.example", loaded.Update_URL_WEB);
            }
            finally
            {
                if (Directory.Exists(folder))
                    Directory.Delete(folder, true);
            }
        }
    }
}
