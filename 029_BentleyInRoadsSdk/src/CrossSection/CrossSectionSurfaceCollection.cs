using System.Collections.Generic;
using System.Collections;
using System.Runtime.InteropServices;

namespace Bentley.InRoads.Sdk.CrossSection
{
    public partial class CrossSectionSurfaceCollection : IEnumerable, IEnumerator
    {
        int Count;
        int CurrentSurfaceIndex;
        int SectionIndex;
        int SetIndex;
        
        /// <summary>
        /// Returns itself, so only one walk can be in progress at a time and a second GetEnumerator
        /// restarts the shared position.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            Reset();
            return this;
        }
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool MoveNext()
        {
            // The first MoveNext after Reset lands on index 0.
            return ++CurrentSurfaceIndex < Count;
        }
        public virtual void Reset()
        {
            CurrentSurfaceIndex = -1;
        }
        public virtual object Current
        {
            get
            {
                // Each read builds a new surface wrapper from the three indexes.
                return new CrossSectionSurface(
                    this.SetIndex,
                    this.SectionIndex,
                    this.CurrentSurfaceIndex);
            }
        }
    }
}
