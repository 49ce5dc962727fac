/*
 * A motor product that adds its maximal speed and an absolute-encoder flag.
 */
namespace item.FenriVo.Models.InitialOperation
{
    public class MotorData : Product
    {
        public double MaximalSpeed { get; set; }

        public bool HasAbsoluteEncoder { get; set; }
    }
}
