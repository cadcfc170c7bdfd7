// Stand-in for the host's cardinality of a relationship end (Bentley.ECObjects.Schema.RelationshipCardinality): lower and
// upper limits, the upper one possibly unbounded.
namespace Bentley.ECObjects.Schema
{
    public sealed class RelationshipCardinality
    {
        public const int Unbounded = int.MaxValue;

        public RelationshipCardinality(int lowerLimit, int upperLimit)
        {
            LowerLimit = lowerLimit;
            UpperLimit = upperLimit;
        }

        public RelationshipCardinality(StandardCardinality standard)
            : this(standard == StandardCardinality.OneOne || standard == StandardCardinality.OneN ? 1 : 0,
                   standard == StandardCardinality.ZeroN || standard == StandardCardinality.OneN ? Unbounded : 1)
        {
        }

        public int LowerLimit { get; }
        public int UpperLimit { get; }

        public bool IsUpperLimitUnbounded()
        {
            return UpperLimit == Unbounded;
        }

        public override bool Equals(object obj)
        {
            RelationshipCardinality other = obj as RelationshipCardinality;
            return other != null && other.LowerLimit == LowerLimit && other.UpperLimit == UpperLimit;
        }

        public override int GetHashCode()
        {
            return LowerLimit * 31 + UpperLimit;
        }
    }
}
