/*
 * Holds the dimensions of one steel section, identified by shape type, name and an integer key. D,
 * TW, BF, TF, K, OD, ID and A can be set by any caller, while HT, B and T can be set only within
 * this assembly.
 */
namespace MileRix
    {
    class SteelShape
        {
        public string ShapeType { get; set; }
        public string Name { get; set; }
        public int Key { get; set; }
        public double D { get; set; }
        public double TW { get; set; }
        public double BF { get; set; }
        public double TF { get; set; }
        public double K { get; set; }

        public double OD { get; set; }
        public double ID { get; set; }
        public double A { get; set; }

        public double HT
            {
            get; internal set;
            }
        public double B
            {
            get; internal set;
            }
        public double T
            {
            get; internal set;
            }
        }
    }
