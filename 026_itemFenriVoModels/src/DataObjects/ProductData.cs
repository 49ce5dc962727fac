namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// The products (controller, motor, linear unit, gearbox, limit switch) the drive is made of.
    /// </summary>
    public class ProductData : DataObject
    {
    }
}
