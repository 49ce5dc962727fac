// Stands in for DataDynamics ActiveReports' FetchEventArgs (report renderer stand-in).
using System;

namespace DataDynamics.ActiveReports
{
    public class FetchEventArgs : EventArgs
    {
        public bool EOF { get; set; }
    }
}
