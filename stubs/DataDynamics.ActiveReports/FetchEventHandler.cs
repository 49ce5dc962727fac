// Stands in for DataDynamics ActiveReports' FetchData delegate (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public delegate void FetchEventHandler(object sender, FetchEventArgs eArgs);
}
