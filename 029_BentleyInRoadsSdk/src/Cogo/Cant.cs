/*
 * Wraps a cant element pointer, adding nothing to AlignmentElement.
 */
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    public class Cant : AlignmentElement
    {
        unsafe internal Cant(ALGele* pointer)
            : base(pointer)
        { }
    }
}
