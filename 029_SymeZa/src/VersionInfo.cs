/*
 * One selectable version entry of a VersionType for a WPF view, whose checkbox starts visible.
 */
using System.Windows;

namespace SymeZa
{
    public class VersionInfo : DependencyObject
    {
        public bool IsSelected { get; set; }
        public string Name { get; set; }
        public Visibility HasCheckbox { get; set; } = Visibility.Visible;
        public VersionType VersionType { get; set; }
    }
}
