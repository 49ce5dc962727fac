/*
 * Holds the version, build, changeset and product-name constants as compile-time string literals
 * for use elsewhere.
 */
namespace CYNOTEC.TPS.Version
{
    using System;

    internal sealed class VersionInfo
    {
        public const string VERSION_MAJOR = "15";
        public const string VERSION_MINOR = "6";
        public const string VERSION_MICRO = "03";
        public const string VERSION_BUILD = "11";
        public const string YEAR = "2017";
        public const string PRODUCT_VERSION_NUMERIC = "15.6";
        public const String CHANGESET = "105841";
        public const string YEAR_STRING = "2017";
        public const string VERSION_STRING = "15.6";
        public const string EDITION_STRING = "03";
        public const string BUILD_STRING = "11";
        /// <summary>
        /// Written as a literal that matches
        /// VERSION_MAJOR.VERSION_MINOR.VERSION_MICRO.VERSION_BUILD, so it does not follow changes
        /// to those constants and must be edited with them.
        /// </summary>
        public const string FILE_VERSION_STRING = "15.6.03.11";

        public const string CORE_PRODUCT_NAME = "Visual Scripting";
        public const string CORE_COMPANY_NAME = "Example Company";
        public const string CORE_LEGAL_COPYRIGHT = "Example Company 2017";
        public const string CORE_LEGAL_TRADEMARKS = "Example Company 2017";

        /// <summary>
        /// Literal combining VERSION_STRING with CHANGESET under a CS prefix, kept in step by hand.
        /// </summary>
        public const string PRODUCT_VERSION_STRING = "15.6 (CS105841)";
    }
}
