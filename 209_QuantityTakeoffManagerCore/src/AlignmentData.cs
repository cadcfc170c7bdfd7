/*
 * Holds one alignment's database object id, name and station range; the constructor starts the
 * name empty so it is never null.
 */
using Autodesk.AutoCAD.DatabaseServices;

namespace QuantityTakeoffManagerCore
{
    public class AlignmentData
    {
        public AlignmentData()
        {
            Name = "";
        }

        public ObjectId ObjectId { get; set; }
        public string Name { get; set; }
        public double StartingStation { get; set; }
        public double EndingStation { get; set; }
    }
}
