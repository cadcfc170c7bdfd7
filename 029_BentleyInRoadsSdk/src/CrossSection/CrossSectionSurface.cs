/*
 * Enumerates the coordinates of one surface in one cross section. Each step yields a new
 * CrossSectionSurfaceCoordinate built from the set, section and surface indexes plus the cursor.
 */
using System.Collections;

namespace Bentley.InRoads.Sdk.CrossSection
{
    public partial class CrossSectionSurface : System.Collections.IEnumerable, System.Collections.IEnumerator
    {
        // Defines an enumerator for CrossSectionSurfaceCoordinates.

        #region IEnumerable Members
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            // This returns the instance itself rather than a copy, so all enumerations of one
            // object share CurrentCoordinateIndex and each new one restarts it.
            Reset();
            return this;
        }
        #endregion

        #region IEnumerator Members

        public virtual bool MoveNext()
        {
            // The cursor starts at -1; with Count 3 it moves to 0, 1 and 2 returning true, then to
            // 3 returning false.
            return (++CurrentCoordinateIndex < Count);
        }

        public virtual void Reset()
        {
            CurrentCoordinateIndex = -1;
        }

        public virtual object Current
        {
            get
            {
                return new CrossSectionSurfaceCoordinate(
                    SetIndex,
                    SectionIndex,
                    SurfaceIndex,
                    CurrentCoordinateIndex);
            }
        }
        #endregion
        private int Count;
        private int CurrentCoordinateIndex;
        private int SetIndex;
        private int SectionIndex;
        private int SurfaceIndex;

    }
}
