using Bentley.RalmeNo.Objects;
using System.Collections.Generic;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Represents a listener of persistency changes.
    /// </summary>
    public abstract class PersistencyChangeListener
    {
        /// <summary>
        /// This method is called once objects have been changed.
        /// </summary>
        /// <param name="changes"> An enumerator for collection of change managers each with a changed model.</param>
        protected internal abstract void OnChanges( IObjectSpace objectSpace,
                                                    IEnumerable<ObjectChangeInfo> changes  );
    }
}
