using System.Configuration;
using item.FenriVo.Services;
using Xunit;

namespace itemFenriVo.Tests
{
    public class AppSettingsTests
    {
        // Set saves into the running program's own config file (here the test host's). Mono's
        // RefreshSection does not reload it, so Get sees the new value only at the next start.
        [Fact]
        public void SetSavesIntoTheExeConfigAndUnknownKeyGivesDefault()
        {
            try
            {
                AppSettings.Set("ProbeCount", 42);
                AppSettings.Set("ProbeCount", 43);
                var saved = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings;
                Assert.Equal("43", saved["ProbeCount"].Value);
                Assert.Equal(0, AppSettings.Get<int>("NoSuchKey"));
            }
            finally
            {
                var config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                config.AppSettings.Settings.Remove("ProbeCount");
                config.Save(ConfigurationSaveMode.Minimal);
            }
        }
    }
}
