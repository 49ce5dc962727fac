using System.Collections.Generic;

namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// A catalogue product the drive is made of.
    /// </summary>
    public interface IProduct
    {
        int ItemNumber { get; }

        LocalizedName Name { get; }

        List<Document> Documents { get; }
    }
}
