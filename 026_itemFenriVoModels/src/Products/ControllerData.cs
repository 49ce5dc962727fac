namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// The servo controller: its series ("C3", "BL", ...), its power stage type and whether the
    /// power stage (DIN4) and controller (DIN5) enable inputs must be set before enabling.
    /// </summary>
    public class ControllerData : Product
    {
        public string Series { get; set; }

        public string ArsType { get; set; }

        public bool RequiresDin4 { get; set; }

        public bool RequiresDin5 { get; set; }

        public bool IsNotSupported { get; set; }
    }
}
