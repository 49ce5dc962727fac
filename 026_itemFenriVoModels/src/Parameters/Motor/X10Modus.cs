namespace item.FenriVo.Models.Parameters.Motor
{
    /// <summary>
    /// How the X10 angle transmitter input evaluates its signal (bits 12 and 13 of its mode).
    /// </summary>
    public enum X10Modus
    {
        OFF,
        PEAK,
        INDUCTIVE_PEAK,
    }
}
