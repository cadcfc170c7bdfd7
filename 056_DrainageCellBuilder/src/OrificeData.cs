/*
 * Mutable values for an orifice: a round flag, diameter, height and offset.
 */
namespace DrainageCellBuilder
{
    public class OrificeData
    {
        public bool isRound { get; set; }
        public double diameter { get; set; }
        public double height { get; set; }
        public double offset { get; set; }
    }
}
