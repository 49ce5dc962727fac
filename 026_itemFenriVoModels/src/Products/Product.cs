using System.Collections.Generic;

namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// Number, name and documents of a catalogue product.
    /// </summary>
    public abstract class Product : IProduct
    {
        public int ItemNumber { get; set; }

        public LocalizedName Name { get; set; } = new LocalizedName();

        public List<Document> Documents { get; set; } = new List<Document>();
    }
}
