// Stands in for Structure of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class Structure : ApiDataObject
    {
        // Kept as ARGB so that the class also loads where WPF is missing (Mono).
        private uint m_argb;

        public System.Windows.Media.Color Color
        {
            get { return System.Windows.Media.Color.FromArgb((byte)(m_argb >> 24), (byte)(m_argb >> 16), (byte)(m_argb >> 8), (byte)m_argb); }
            set { m_argb = ((uint)value.A << 24) | ((uint)value.R << 16) | ((uint)value.G << 8) | value.B; }
        }

        public string DicomType { get; set; }

        public bool IsEmpty { get; set; }

        /// <summary>
        /// Volume in cm3.
        /// </summary>
        public double Volume { get; set; }
    }
}
