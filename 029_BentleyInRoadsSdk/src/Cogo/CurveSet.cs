/*
 * Wraps a native alignment pointer with an index and checks whether the elements at its two ends
 * are circles or spirals.
 */
using System;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// Wrapper for spiraled curves.
    /// </summary>
    public unsafe partial class CurveSet
    {

        public bool IsValid
        {
            get
            {
                String TypeName = First.GetType().Name;
                String LastName = Last.GetType().Name;

                // Only First and Last are tested, by their runtime type names, and CompareTo
                // returning 0 means the names are equal.
                return ((TypeName.CompareTo("HorizontalCircle") == 0 || TypeName.CompareTo("HorizontalSpiral") == 0) &&
                    (LastName.CompareTo("HorizontalCircle") == 0 || LastName.CompareTo("HorizontalSpiral") == 0));
            }
        }


        internal CurveSet(ALGalign* horizontal, int index)
        {
            _Horizontal = horizontal;
            _Index = index;
        }

        ALGalign* _Horizontal;
        int _Index;
    }
}
