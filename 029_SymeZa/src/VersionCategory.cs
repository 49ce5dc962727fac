/*
 * Groups VersionInfo items under one VersionType for a WPF view; the properties are plain CLR
 * properties, and the category checkbox starts collapsed.
 */
using System.Collections.ObjectModel;
using System.Windows;

namespace SymeZa
{
    public class VersionCategory : DependencyObject
    {
        public bool IsSelected { get; set; }
        public VersionType Name { get; set; }
        public ObservableCollection<VersionInfo> Versions { get; set; } = new ObservableCollection<VersionInfo>();
        public Visibility HasCheckbox { get; set; } = Visibility.Collapsed;
        public VersionCategory() { }
    }
}
