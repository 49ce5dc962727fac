/*
 * Groups three free-text strings describing an element's inputs, output and function.
 */
namespace CYNOTEC.TPS.VisualScripting.ElementInterface
{
    public struct ElementDescription
    {
        public string Inputs;
        public string Output;
        public string ElementFunction;
    }
}
