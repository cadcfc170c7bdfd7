using System.Collections.Generic;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Iterator object for enumerating alignment entries.
    /// </summary>
    public abstract class GeometricEntityIterator : System.Collections.Generic.IEnumerable<GeometricEntity>
    {
        /// <summary>
        /// Gets the iterator from the model
        /// </summary>
        /// <returns>.</returns>
        public abstract IEnumerator<GeometricEntity> GetEnumerator();

        /// <summary>
        /// Explicit implementation of IEnumerable version of GetEnumerator
        /// </summary>
        /// <returns>The IEnumerator</returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            // This forwards to the generic enumerator, so non-generic callers see the same
            // sequence. Derived iterators implement only the generic version.
            return GetEnumerator();
        }
    } ;
}
