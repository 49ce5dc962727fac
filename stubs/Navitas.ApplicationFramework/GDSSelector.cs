// Stands in for Navitas.ApplicationFramework's GDSSelector: opens a session with the named GDS.
using System;
using Navitas.ApplicationFramework.GDS;

namespace Navitas.ApplicationFramework.DependancyManager
{
    public static class GDSSelector
    {
        public static IGDS GetGDS(string gdsName)
        {
            switch (gdsName.ToUpper())
            {
                case "GALILEO":
                    return new WebServicesGDS("Galileo", GDSHost.Current);
                case "AMADEUSSPC":
                    return new WebServicesGDS("AmadeusSPC", GDSHost.Current);
                case "SABRE":
                    return new WebServicesGDS("Sabre", GDSHost.Current);
                default:
                    throw new ArgumentException("Unknown GDS " + gdsName);
            }
        }
    }
}
