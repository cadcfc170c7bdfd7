/*
 * Enumerates three linear element kinds with explicit values zero through two.
 */
namespace Bentley.Services.Core.LinearReferencing
{
    public enum  LinearElementType
    {
        Straight=0,
        Curve=1,
        Spiral=2
    }
}
