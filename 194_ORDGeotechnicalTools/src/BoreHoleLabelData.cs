/*
 * Per-stratum label state: top, bottom and center values, plus flags for water found and header
 * placed.
 */
namespace ORDGeotechnicalTools
{
    internal class BoreHoleLabelData
    {
        public double stratumTop { get; set; }

        public bool waterFound = false;
        public bool headerLabelPlaced = false;
        public double stratumBottom = 9999;
        public double stratumCenter = 0;
    }
}
