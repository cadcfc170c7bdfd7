/*
 * Defines an abstract base for transition links whose flags all read false and whose component
 * count is zero by default, so derived links override only what applies. Each subclass must supply
 * the five-argument GetTransitionElement and SetType, and the Type setter forwards to SetType.
 */
using System;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.LinearGeometry.ComplexConstructions
{
    public abstract class BaseTransitionLink
    {
        public virtual bool IsComplex
        {
            get { return false; }
        }

        public virtual bool IsDefined
        {
            get { return false; }
        }

        public virtual bool IsSpiral
        {
            get { return false; }
        }

        public virtual bool IsCurve
        {
            get { return false; }
        }

        public virtual bool IsReverse
        {
            get { return false; }
            // The setter discards its value, so IsReverse stays false unless a subclass overrides
            // both accessors.
            set { }
        }

        public virtual int NumberOfComponents(double startRadius, double targetRadius)
        {
            return 0;
        }

        public abstract LinearElement GetTransitionElement(DPoint3d startPoint, double startRadius, double targetRadius, double direction, Hand hand);
        /// <summary>
        /// The getter returns None unless overridden, even after a value is set.
        /// </summary>
        public virtual TransitionLinkType Type
        {
            get { return TransitionLinkType.None; }
            set { SetType(value); }
        }
        public abstract void SetType(TransitionLinkType trType);

        /// <summary>
        /// This overload takes no start radius and returns null unless a subclass overrides it.
        /// </summary>
        public virtual LinearElement GetTransitionElement(DPoint3d startPoint, double targetRadius, double direction, Hand hand)
        {
            return null;
        }

        /// <summary>
        /// Returns a zero native pointer unless a derived link supplies one.
        /// </summary>
        internal virtual unsafe Bentley.Cif.LinearGeometry.IBcTransitionLink* GetNative() { return (Bentley.Cif.LinearGeometry.IBcTransitionLink*)0; }
    } // end class
}
