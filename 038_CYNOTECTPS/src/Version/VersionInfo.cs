/*
 * String constants for version parts, build identifiers and assembly legal text. The combined
 * strings repeat the separate parts rather than being built from them, so related values must be
 * edited together.
 */
namespace CYNOTEC.TPS.Version
{
    internal sealed class VersionInfo
    {
        public const string VERSION_MAJOR = "15";
        public const string VERSION_MINOR = "6";
        public const string VERSION_MICRO = "03";
        public const string VERSION_BUILD = "11";
        public const string YEAR = "2017";
        public const string PRODUCT_VERSION_NUMERIC = "15.6";
        public const string CHANGESET = "105841";
        public const string YEAR_STRING = "2017";
        public const string VERSION_STRING = "15.6";
        public const string EDITION_STRING = "03";
        public const string BUILD_STRING = "11";
        /// <summary>
        /// Major, minor, micro and build parts joined by dots, in that order.
        /// </summary>
        public const string FILE_VERSION_STRING = "15.6.03.11";
        public const string CORE_PRODUCT_NAME = "Visual Scripting";
        public const string CORE_COMPANY_NAME = "Peltetec Medical Systems Finland Oy";
        public const string CORE_LEGAL_COPYRIGHT = "Peltetec Medical Systems Finland Oy 2017";
        public const string CORE_LEGAL_TRADEMARKS = "Peltetec Medical Systems 2017";
        /// <summary>
        /// Numeric version followed by the changeset number in parentheses, with a CS prefix.
        /// </summary>
        public const string PRODUCT_VERSION_STRING = "15.6 (CS105841)";
    }
}
