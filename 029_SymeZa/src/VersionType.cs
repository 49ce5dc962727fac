namespace SymeZa
{
    /// <summary>
    /// The kinds of packages the updater installs.
    /// </summary>
    public enum VersionType
    {
        Application,
        Documentation,
        SDK
    }
}
