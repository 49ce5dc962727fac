namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// A linear unit product of the drive, by item number.
    /// </summary>
    public class LinearUnit
    {
        public int ItemNumber { get; set; }

        public double MaximalSpeed { get; set; }

        public double MaximalTorque { get; set; }
    }
}
