using Bentley.Services.Core.PlugInSystem;

namespace Bentley.Services.Core.LinearReferencing
{
    /// <summary>
    /// A linear referencing system plug-in (found by a <see cref="SystemManager"/>); one whose dependencies are missing
    /// throws from <see cref="TestForDependencies"/> and is dropped.
    /// </summary>
    public abstract class LinearReferencingSystem : PlugInBase
    {
        /// <summary>Throws when something the system needs (a library, a service, data) is not available.</summary>
        public abstract void TestForDependencies();
    }
}
