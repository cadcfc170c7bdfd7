using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// The work of a navigator action on the navigator objects it was chosen for; the result is the action's status.
    /// </summary>
    public delegate int NavActionFunction(NavAction sender, IList<NavObject> actionGeneratorArrayIn);
}
