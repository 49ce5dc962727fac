namespace SymeZa
{
    /// <summary>
    /// Install state of one package, kept in the updater's config file.
    /// </summary>
    public class VersionStatus
    {
        public string Name { get; set; }

        public bool ShouldBeInstalled { get; set; }

        public bool IsInstalled { get; set; }
    }
}
