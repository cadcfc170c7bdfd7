/*
 * Lists the features of a native surface. Each enumeration first calls Update and then returns the
 * enumerator of the managed Features list, which starts empty.
 */
using System.Collections.Generic;

namespace Bentley.InRoads.Sdk.Dtm
{
    public unsafe partial class FeatureCollection : System.Collections.IEnumerable
    {
        private CIVdtmsrf* SurfacePointer;
        private List<Feature> Features;

        #region IEnumerable implementation

        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            Update();
            return Features.GetEnumerator();
        }
        #endregion


        internal FeatureCollection(CIVdtmsrf* surface)
        {
            SurfacePointer = surface;
            Features = new List<Feature>();
        }
        /// <summary>
        /// This exposes the same surface pointer the constructor received.
        /// </summary>
        internal CIVdtmsrf* UnmanagedPointer
        {
            get { return SurfacePointer; }
        }
    }
}
