/*
 * Holds the encoder and resolver settings: sync mode, encoder line count, X10 mode, and a signed
 * numerator with an unsigned denominator for each of X2A, X2B and X10. A filter time constant
 * comes last.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class AngleTransmitter
    {
        public UIntData SyncModus { get; set; }
        public UIntData EncoderLines { get; set; }
        public UIntData X10Modus { get; set; }
        public IntData ResolverNumerator_X2A { get; set; }
        public UIntData ResolverDenominator_X2A { get; set; }
        public IntData ResolverNumerator_X2B { get; set; }
        public UIntData ResolverDenominator_X2B { get; set; }
        public IntData ResolverNumerator_X10 { get; set; }
        public UIntData ResolverDenominator_X10 { get; set; }
        public DoubleData TimeConstantSynchronousFilter { get; set; }
    }
}
