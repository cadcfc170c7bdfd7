namespace Bentley.RalmeNo.LinearGeometry
    {
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using Bentley.GeometryNET;
    using Bentley.Cif.LinearGeometry;

    /// <summary>
    /// An IEnumerable container object containing sub-profiles.
    /// </summary>
    public unsafe partial class ProfileComplex : ProfileElement, IEnumerable, IReversible
    {
        private IBcVLinearComplex* GetUnmanaged()
        {
            return (IBcVLinearComplex*)this.getBcLinearEl();
        }


        #region IEnumerable Members

        /// <summary>
        /// Determines if the element is defined at the given x-value.
        /// </summary>
        /// <param name="x">The x-value</param>
        /// <param name="ptToPtTolerance">Point to point tolerance</param>
        /// <returns>True, if the element is defined at x-value</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsDefinedAtX(double x, double ptToPtTolerance)
        {
            foreach (ProfileElement e in this)
            {
                // The complex is defined at x if any child is, so gaps between children report
                // false.
                if (true == e.IsDefinedAtX(x, ptToPtTolerance))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Determines if the element is defined at the given x-value with default point to point tolerance.
        /// </summary>
        /// <param name="x">The x-value</param>
        /// <returns>True, if the element is defined at x-value</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsDefinedAtX(double x)
        {
            return IsDefinedAtX(x, Base.__TOL__);
        }

        /// <summary>
        /// Get the Enumerator itself.  For IEnumerable.
        /// </summary>
        /// <returns></returns>
        public virtual IEnumerator GetEnumerator()
        {
            return GetSubProfileElements().GetEnumerator();
        }
        /// <summary>
        /// Visitor Pattern Accept
        /// </summary>
        /// <param name="visitor"><see cref="LinearElementVisitor"/></param>
        public override void Accept(LinearElementVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion
        private ProfileElement[] SubProfileElements
        {
            get { return GetSubProfileElements(); }
        }
        private int GetNestedSubProfileElementsCount()
        {
            int count = 0;
            foreach (ProfileElement e in this.GetSubProfileElements())
            {
                // Nested complexes are counted by their leaves, never as entries of their own.
                if (e is ProfileComplex)
                    count += (e as ProfileComplex).GetNestedSubProfileElementsCount();
                else
                    count++;
            }
            return count;
        }

        /// <summary>
        /// Returns the list of element P as well as those of its descedents (if P is complex).
        /// </summary>
        /// <returns></returns>
        public ProfileElement[] GetNestedSubProfileElements()
        {
            // The array is sized from the leaf count, so it must match exactly the order of the
            // fill loop below.
            ProfileElement[] ret = new ProfileElement[GetNestedSubProfileElementsCount()];

            int index = 0;
            foreach (ProfileElement e in this.GetSubProfileElements())
            {
                if (e is ProfileComplex)
                {
                    ProfileComplex cxElem = e as ProfileComplex;
                    int nested = cxElem.GetNestedSubProfileElementsCount();
                    // The nested complex is walked a second time here, after counting, to copy its
                    // leaves.
                    ProfileElement[] nestedElements = cxElem.GetNestedSubProfileElements();

                    for (int i = 0; i < nested; i++)
                    {
                        ret[i + index] = nestedElements[i];
                    }
                    index += nested;
                }
                else
                {
                    ret[index] = e;
                    index++;
                }
            }
            return ret;
        }

        /// <summary>
        ///  Retrieve all line vertices in this profile element, some line vertices could be duplicated.
        /// </summary>
        ///<returns>If its a line, list of points; otherwise null</returns>
        public override DPoint3d[] LineStringVertices
        {
            get
            {
                int i = 0;
                List<DPoint3d> points = new List<DPoint3d>();
                ProfileElement[] subElements = GetSubProfileElements();

                for (; i < subElements.Length; i++)
                {
                    DPoint3d[] temp = subElements[i].LineStringVertices;
                    // Children without line vertices, which return null, are skipped, and shared
                    // vertices between lines stay duplicated.
                    if (temp != null)
                        points.AddRange(temp); 
                }

                // An empty result is returned as null to keep the base contract.
                if (points.Count > 0)
                    return points.ToArray();

                return null;
            }
        }
    }
}
