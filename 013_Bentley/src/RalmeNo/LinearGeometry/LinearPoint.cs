using Bentley.RalmeNo.Common;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry
{
}
