// Stands in for the Pelvirio configuration servers: gives the configuration XML stored for a token in the folder the PelvirioCustomisationFolder setting names.
using System.Configuration;
using System.IO;

namespace Pelvirio.ApplicationFramework.Shared.WebApiServices
{
    public static class ProductCustomisation
    {
        public static string GetCustomisationSpecificType(string token)
        {
            string folder = ConfigurationManager.AppSettings["PelvirioCustomisationFolder"] ?? string.Empty;
            return File.ReadAllText(Path.Combine(folder, token.Trim() + ".xml"));
        }
    }
}
