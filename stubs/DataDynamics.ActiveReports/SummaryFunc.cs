// Stands in for DataDynamics ActiveReports' SummaryFunc enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports
{
    public enum SummaryFunc
    {
        Sum, Avg, Count, Min, Max, Var, VarP, StdDev, StdDevP, DSum, DAvg, DCount, DVar, DVarP, DStdDev, DStdDevP
    }
}
