/*
 * Reads and writes appSettings entries in the executable's configuration file. Typed reads parse
 * the stored string with the type's TypeDescriptor converter. Writes replace the entry, save the
 * file, then refresh the cached section so later Get calls see the new value.
 */
using System;
using System.Configuration;
using System.ComponentModel;

namespace item.FenriVo.Services
{
    public static class AppSettings
    {
        public static string Get(string key)
        {
            return ConfigurationManager.AppSettings[key];
        }

        public static T Get<T>(string key)
        {
            try
            {
                var converter = TypeDescriptor.GetConverter(typeof(T));
                return (T)converter.ConvertFromString(Get(key));
            }
            catch
            {
                // Any failure gives default(T), such as a missing key or unparsable text; Get<int>
                // of "abc" returns 0.
                return default(T);
            }
        }

        public static void Set<T>(string key, T value)
        {
            var localSettings = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);

            // Removing first leaves exactly one value, because Add on an existing key does not
            // replace it.
            localSettings.AppSettings.Settings.Remove(key);
            localSettings.AppSettings.Settings.Add(key, Convert.ToString(value));

            try
            {
                localSettings.Save(ConfigurationSaveMode.Minimal);
            }
            catch
            { }
            // ConfigurationManager caches sections, so without this refresh Get would still return
            // the old value.
            ConfigurationManager.RefreshSection("appSettings");
        }
    }
}
