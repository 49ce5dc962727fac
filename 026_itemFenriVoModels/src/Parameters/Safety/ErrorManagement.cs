/*
 * Holds two integer arrays, one for the important errors and one for the minimal actions.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Safety
{
    public class ErrorManagement
    {
        public IntArrayData ImportantErrors { get; set; }
        public IntArrayData MinimalActions { get; set; }
    }
}
