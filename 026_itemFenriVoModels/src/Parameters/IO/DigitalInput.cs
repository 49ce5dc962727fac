/*
 * Holds the digital input settings: product data, an unsigned DigitalInputs word, one IntData
 * entry per input function, an IOPinUsed entry and ConfigWord224. GetInputs walks a fixed subset
 * of the function entries, so callers can handle those entries in one loop.
 */
using item.FenriVo.Models.DataObjects;
using System.Collections.Generic;

namespace item.FenriVo.Models.Parameters.IO
{
    public class DigitalInput
    {
        public ProductData ProductData { get; set; }
        public UIntData DigitalInputs { get; set; }
        public IntData PlaceHolder { get; set; }
        public IntData StartPositioning { get; set; }
        public IntData HomePosition { get; set; }
        public IntData StartPosition { get; set; }
        public IntData Start { get; set; }
        public IntData Home { get; set; }
        public IntData Next1 { get; set; }
        public IntData Next2 { get; set; }
        public IntData Stop { get; set; }
        public IntData StartStop { get; set; }
        public IntData ReferenceSwitch { get; set; }
        public IntData ReferenceStart { get; set; }
        public IntData OperationSettingMode { get; set; }
        public IntData DigitalHalt { get; set; }
        public IntData Forward { get; set; }
        public IntData Backward { get; set; }
        public IntData DigitalSample { get; set; }
        public IntData IOPinUsed { get; set; }
        public UIntData ConfigWord224 { get; set; }


        /// <summary>
        /// Yields fourteen entries in a fixed order that differs from the declaration order, for
        /// example Home before Start. PlaceHolder, HomePosition, StartPosition and IOPinUsed are
        /// never yielded. As an iterator, it reads each property only while the sequence is being
        /// enumerated, not when the method is called, so a property that was never set comes back
        /// as a null item.
        /// </summary>
        public IEnumerable<IntData> GetInputs()
        {
            yield return StartPositioning;
            yield return Home;
            yield return Start;
            yield return Next1;
            yield return Next2;
            yield return Stop;
            yield return StartStop;
            yield return ReferenceSwitch;
            yield return ReferenceStart;
            yield return OperationSettingMode;
            yield return DigitalHalt;
            yield return Forward;
            yield return Backward;
            yield return DigitalSample;  
        }
    }
}
