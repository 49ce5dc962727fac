namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// The digital inputs a reference run can be triggered from; 0 is none.
    /// </summary>
    public enum DigitalInput
    {
        None = 0,
        Din0,
        Din1,
        Din2,
        Din3,
        Din8,
        Din9,
        Din10,
        Din11,
        Din_Ain1,
        Din_Ain2,
    }
}
