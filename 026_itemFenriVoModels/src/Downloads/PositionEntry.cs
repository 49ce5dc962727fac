namespace item.FenriVo.Models.Downloads
{
    /// <summary>
    /// One entry of the controller's position table: the target, its motion values and the
    /// entries that follow it.
    /// </summary>
    public class PositionEntry
    {
        public int Index { get; set; }

        public int Mode { get; set; }

        public double Position { get; set; }

        public double DrivingSpeed { get; set; }

        public double Acceleration { get; set; }

        public double Deceleration { get; set; }

        public int IndexNext1 { get; set; }

        public int IndexNext2 { get; set; }
    }
}
