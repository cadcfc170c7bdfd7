using System;
using System.Diagnostics.Contracts;
using System.Runtime.InteropServices;
using Bentley.Cif;
using Bentley.Cif.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Common;
using Bentley.ECObjects.Utils;
using BCLinearElClosed = Bentley.Cif.LinearGeometry.IBcLinearElClosed;
using BCLinearComplex = Bentley.Cif.LinearGeometry.IBcLinearComplex;

namespace Bentley.RalmeNo.LinearGeometry
{
    /// <summary>
    /// Object representing a complex element. 
    /// </summary>
    public partial class ClosedLinearComplex : LinearComplex, ILinearClosed
    {
        public virtual unsafe bool IsClockWise
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // The element is viewed through its closed native interface before the orientation
                // is read.
                var val = Module1.pe((BCLinearElClosed*)Module1.sf(getBcLinearEl()));
                GC.KeepAlive(this);
                return val;
            }
        }

        /// <summary>
        /// Return the area of the element approximated using angle tolerance to decide extent of stroking
        /// </summary>
        /// <param name="strokingTolerance"> The stroking tolerance</param>
        /// <returns>The area of the element</returns>
        public virtual double GetBestApproximatedArea(double strokingTolerance)
        {
            // Uses Base.__TOL__ as the tolerance.
            return GetBestApproximatedArea(strokingTolerance, Base.__TOL__);
        }

        /// <summary>
        /// Return the area of the element approximated using angle tolerance to decide extent of stroking
        /// </summary>
        /// <param name="strokingTolerance"> The stroking tolerance</param>
        /// <param name="tol"> The tolerance </param>
        /// <returns>The area of the element</returns>
        public virtual unsafe double GetBestApproximatedArea(double strokingTolerance, double tol)
        {
            // The stroking tolerance controls how finely curves are broken into pieces before the
            // area is computed, so the result is an approximation.
            var val = Module1.pc((BCLinearElClosed*)Module1.sf(getBcLinearEl()), strokingTolerance, tol);
            GC.KeepAlive(this);
            return val;
        }

        #region ILinearElementAcceptor

        /// <summary>
        /// Accepts a <c>LinearElementVisitor</c> and handles linear element specific functionality. In
        /// this case the method calls the Visit method specific for this type.
        /// </summary>
        /// <param name="visitor">Instance of a <c>LinearElementVisitor</c> that handles the visitor
        /// pattern over <c>LinearElement</c>.</param>
        public override void Accept(LinearElementVisitor visitor)
        {
            visitor.Visit(this);
        }

        #endregion

        /// <summary>
        /// Checks if the element is closed.
        /// </summary>
        /// <returns>Always true.</returns>
        [Pure]
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool _IsClosed()
        {
            // This type is closed by definition, whatever the state of its elements.
            return true;
        }
    }
}
