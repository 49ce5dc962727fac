using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;

namespace SymeZa
{
    /// <summary>
    /// The updater's main window: the packages of the updater's config beside the exe, one category
    /// for each VersionType, ticked when they should be installed; OK saves the ticks back. A silent
    /// start closes it as soon as it is shown.
    /// </summary>
    public partial class SymeZaApp : Window
    {
        private readonly string configFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdaterConfig.xml");
        private readonly UpdaterConfig config;
        private readonly Dictionary<VersionInfo, VersionStatus> rows = new Dictionary<VersionInfo, VersionStatus>();

        public SymeZaApp(bool silent)
        {
            InitializeComponent();
            config = UpdaterConfig.DeserializeFromXML(configFile);
            List<VersionCategory> categories = Enum.GetValues(typeof(VersionType)).Cast<VersionType>()
                .Select(type => new VersionCategory { Name = type }).ToList();
            foreach (VersionStatus status in config.Versions)
            {
                // A package named after a category (Documentation, SDK) is listed under it; any other
                // belongs to the application.
                VersionCategory category = categories.FirstOrDefault(c => c.Name.ToString() == status.Name)
                    ?? categories.First(c => c.Name == VersionType.Application);
                var row = new VersionInfo
                {
                    Name = status.IsInstalled ? status.Name + " (installed)" : status.Name,
                    IsSelected = status.ShouldBeInstalled,
                    VersionType = category.Name
                };
                category.Versions.Add(row);
                rows.Add(row, status);
            }
            Categories.ItemsSource = categories;
            if (silent)
                Loaded += (sender, e) => Close();
        }

        private void OkClick(object sender, RoutedEventArgs e)
        {
            foreach (KeyValuePair<VersionInfo, VersionStatus> row in rows)
                row.Value.ShouldBeInstalled = row.Key.IsSelected;
            config.SerializeToXML(configFile);
            Close();
        }
    }
}
