namespace item.FenriVo.Models.Parameters.Motor
{
    /// <summary>
    /// The synchronous encoder kind (bits 0 and 1 of the sync mode).
    /// </summary>
    public enum SyncModus
    {
        NONE,
        INCREMENTAL,
        SINCOS_INCREMENTAL,
    }
}
