using System.Collections.Generic;

namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// A linear unit product of the drive, by item number.
    /// </summary>
    public class LinearUnit : IProduct
    {
        public int ItemNumber { get; set; }

        public double MaximalSpeed { get; set; }

        public double MaximalTorque { get; set; }

        public LocalizedName Name { get; set; } = new LocalizedName();

        public List<Document> Documents { get; set; } = new List<Document>();
    }
}
