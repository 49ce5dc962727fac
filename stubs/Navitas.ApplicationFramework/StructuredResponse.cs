// Stands in for Navitas.ApplicationFramework's structured host response.
using System.Collections.Generic;

namespace Navitas.ApplicationFramework.Shared
{
    public class StructuredResponse
    {
        public string RawResponse { get; set; } = string.Empty;
        public List<string> ErrorMessages { get; } = new List<string>();
    }
}
