/*
 * Holds the takeoff objects gathered for a drawing and the baseline alignment; both are created in
 * the constructor, so neither starts null.
 */
namespace QuantityTakeoffManagerCore
{
    public class QuantityTakeoffData
    {
        public QuantityTakeoffData()
        {
            QuantityTakeoffObjectsList = new List<QuantityTakeoffObjectData>();
            BaselineAlignment = new AlignmentData();
        }

        public List<QuantityTakeoffObjectData> QuantityTakeoffObjectsList { get; set; }
        public AlignmentData BaselineAlignment { get; set; }
    }
}
