/*
 * GetFilter combines graphical filter items with an object tracker, a geometric space key, a scan
 * scope and a user argument into one IGraphicalFilterResult.
 */
using System.Collections.Generic;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
{
    public interface IGraphicalFilterManager
    {
        IGraphicalFilterResult GetFilter( IEnumerable<GraphicalFilterItem> GraphicalFilter, IObjectTracker objectSpace, ObjectKey geometricSpaceKey, GraphicalFilterScanScope scope, object userArg );
    }
}
