// Stand-in for the host's usual cardinalities of a relationship end (Bentley.ECObjects.Schema.StandardCardinality).
namespace Bentley.ECObjects.Schema
{
    public enum StandardCardinality
    {
        ZeroOne = 0,
        ZeroN = 1,
        OneOne = 2,
        OneN = 3,
        ZeroMany = ZeroN,
    }
}
