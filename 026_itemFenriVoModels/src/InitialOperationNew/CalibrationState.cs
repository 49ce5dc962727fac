namespace item.FenriVo.Models.InitialOperationNew
{
    /// <summary>
    /// The state of a calibration run; the values are those of the movement status (1 moving).
    /// </summary>
    public enum CalibrationState
    {
        Idle = 0,
        InProgress = 1,
        Finalized = 2,
        Aborted = 3,
        Error = 4,
    }
}
