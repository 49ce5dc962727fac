// Stands in for VVector of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
namespace CYNOTEC.TPS.Common.Model.Types
{
    public struct VVector
    {
        public VVector(double xi, double yi, double zi)
        {
            x = xi;
            y = yi;
            z = zi;
        }

        public double x { get; set; }

        public double y { get; set; }

        public double z { get; set; }
    }
}
