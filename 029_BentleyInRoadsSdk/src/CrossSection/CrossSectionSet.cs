using System.Collections;

namespace Bentley.InRoads.Sdk.CrossSection
{
    /// <summary>
    /// Acts as its own enumerator; each enumeration walks a copy of the set with its own cursor.
    /// </summary>
    public partial class CrossSectionSet : System.Collections.IEnumerable, System.Collections.IEnumerator
    {
        // Define an enumerator for CrossSections.

        #region IEnumerable Members
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            CrossSectionSet enumerator = (CrossSectionSet)MemberwiseClone();
            enumerator.Reset();
            return enumerator;
        }
        #endregion

        #region IEnumerator Members

        public virtual bool MoveNext()
        {
            // Starting from -1, the first call moves to index 0; it returns false when Count is 0.
            return (++CurrentSectionIndex < Count);
        }

        public virtual void Reset()
        {
            CurrentSectionIndex = -1;
        }

        public virtual object Current
        {
            get
            {
                // return as a CrossSection.
                return new CrossSection(
                    SetIndex,
                    CurrentSectionIndex);
            }
        }
        #endregion
        private int Count;
        private int CurrentSectionIndex;
        private int SetIndex;
    }
}
