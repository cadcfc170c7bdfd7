/*
 * Holds the data for one pipe, using plain property defaults: empty strings, zero length and
 * diameter, and isRound set to true.
 */
namespace PelteNia
{
    class PipeItem
    {
        public string name { get; set; }
        public string partSizeName { get; set; }
        public int length { get; set; }
        public string structureStartName { get; set; }
        public string structureEndName { get; set; }
        public bool isRound { get; set; }
        public int diameter { get; set; }
        public PipeItem()
        {
            name = "";
            partSizeName = "";
            length = 0;
            structureStartName = "";
            structureEndName = "";
            isRound = true;
            diameter = 0;
        }
    }
}
