namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// A plug-in module of the controller and the slot it sits in.
    /// </summary>
    public class ModuleData : Product
    {
        public LocalizedName SlotName { get; set; } = new LocalizedName();
    }
}
