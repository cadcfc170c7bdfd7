/*
 * Declares ConvertType as a public class with no members.
 */
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Common
{
    public class ConvertType
    {
    }
}
