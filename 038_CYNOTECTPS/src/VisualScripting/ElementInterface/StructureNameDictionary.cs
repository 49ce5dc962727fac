/*
 * A mutable generic struct holding one key and one value.
 */
namespace CYNOTEC.TPS.VisualScripting.ElementInterface
{
    public struct StructureNameDictionary<K, V>
    {
        public K Key { get; set; }

        public V Value { get; set; }
    }
}
