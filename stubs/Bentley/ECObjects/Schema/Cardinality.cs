// Stand-in for the host's cardinality of a relationship end (Bentley.ECObjects.Schema.Cardinality): lower and upper
// limits, the upper one possibly unbounded.
namespace Bentley.ECObjects.Schema
{
    public sealed class Cardinality
    {
        public const int Unbounded = int.MaxValue;

        public static readonly Cardinality ZeroOne = new Cardinality(0, 1);
        public static readonly Cardinality ZeroN = new Cardinality(0, Unbounded);
        public static readonly Cardinality OneOne = new Cardinality(1, 1);
        public static readonly Cardinality OneN = new Cardinality(1, Unbounded);

        public Cardinality(int lowerLimit, int upperLimit)
        {
            LowerLimit = lowerLimit;
            UpperLimit = upperLimit;
        }

        public int LowerLimit { get; }
        public int UpperLimit { get; }

        public static bool IsUpperLimitUnbounded(Cardinality cardinality)
        {
            return cardinality != null && cardinality.UpperLimit == Unbounded;
        }

        public override bool Equals(object obj)
        {
            Cardinality other = obj as Cardinality;
            return other != null && other.LowerLimit == LowerLimit && other.UpperLimit == UpperLimit;
        }

        public override int GetHashCode()
        {
            return LowerLimit * 31 + UpperLimit;
        }
    }
}
