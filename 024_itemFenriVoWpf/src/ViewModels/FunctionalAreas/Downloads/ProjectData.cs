namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Downloads;

/// <summary>
/// Data object to use for the project information page.
/// </summary>
public class ProjectData
{
    // Style
    public string? Style { get; set; }

    // 
    // Header \\
    // 

    public string? ApplicationVersion { get; set; }
    /// <summary>
    /// Each property name must match a placeholder in the templates. InsertData finds properties by
    /// name through reflection, so renaming one makes conversion throw.
    /// </summary>
    public string? FirmwareVersion { get; set; }

    // 
    // Body \\
    // 
    public string? MotorName { get; set; }
    public string? MotorNumber { get; set; }
    public string? GearBoxName { get; set; }
    public string? GearBoxNumber { get; set; }
    public string? LinearUnitName { get; set; }
    public string? LinearUnitNumber { get; set; }
    public string? LimitSwitchName { get; set; }
    public string? LimitSwitchNumber { get; set; }
    public string? ControllerName { get; set; }
    public string? ControllerNumber { get; set; }
    public string? ControllerSerial { get; set; }
    /// <summary>
    /// Holds prebuilt HTML rows. The template must use the html prefix, or the markup is encoded
    /// and shown as text.
    /// </summary>
    public string? ModulesHtml { get; set; }

    public string? NominalCurrent { get; set; }
    public string? MaximalCurrent { get; set; }
    public string? TorqueConstant { get; set; }
    public string? AngleEncoder { get; set; }
    public string? AngleEncoderOffset { get; set; }
    public string? TotalFeedConstant { get; set; }

    public string? TotalDistance { get; set; }
    public string? UsableDistance { get; set; }
    public string? MaximalTorque { get; set; }
    public string? OverrunProtectionLimit { get; set; }

    public string? DriveLimitPositive { get; set; }
    public string? DriveLimitNegative { get; set; }
    public string? ContouringErrorLimit { get; set; }
    public string? PositionAreaMaximum { get; set; }
    public string? PositionAreaMinimum { get; set; }

    public string? Direction { get; set; }
    public string? ReferenceMethod { get; set; }
    public string? ZeroPulse { get; set; }
    public string? ZeroOffset { get; set; }
    public string? GoToZeroPosition { get; set; }
    public string? ReferenceTrigger { get; set; }

    public string? PositionsHtml { get; set; }

    /// <summary>
    /// Values for one Position.html row. Its property names must match that template's
    /// placeholders.
    /// </summary>
    public class PositionData
    {
        public string? Index { get; set; }
        public string? Mode { get; set; }
        public string? Position { get; set; }
        public string? Speed { get; set; }
        public string? Acceleration { get; set; }
        public string? Deceleration { get; set; }
        public string? Next1 { get; set; }
        public string? Next2 { get; set; }
    }

    /// <summary>
    /// Values for one Module.html row, matched to its placeholders by name.
    /// </summary>
    public class ModuleData
    {
        public string? Slot { get; set; }
        public string? Name { get; set; }
        public string? Number { get; set; }
        public string? Serial { get; set; }
    }
}

public class SystemData
{
    // Style
    public string? Style { get; set; }

    /// <summary>
    /// Gets or sets the version of item FenriVo.
    /// </summary>
    public string? ApplicationVersion { get; set; }

    /// <summary>
    /// Gets or sets the firmware version of controller
    /// </summary>
    public string? FirmwareVersion { get; set; }

    /// <summary>
    /// Gets or sets the driver infos
    /// </summary>
    public string? DriverInfo { get; set; }
    
    /// <summary>
    /// Gets or sets the Operation System Name
    /// </summary>
    public string? OSName { get; set; }
    
    /// <summary>
    /// Gets or sets the Operation System Version
    /// </summary>
    public string? OSVersion { get; set; }
    
    /// <summary>
    /// Gets or sets the item FenriVo Program Directory
    /// </summary>
    public string? ProgramDirectory { get; set; }
}
