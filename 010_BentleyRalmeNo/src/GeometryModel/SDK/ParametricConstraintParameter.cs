using System;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.Geometry.SDK;


namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// Parameters sent to add or modify a Parametric Constraint.
    /// </summary>
    /// <doc_internal/>
    public class ParametricConstraintParameter
        {
        /// <summary>
        /// The complete constructor for CMT AddParametricConstraint method.
        /// </summary>
        public ParametricConstraintParameter(double startDistance, double endDistance, string strLabel, ParametricConstraintType constraintType, double startValue, double endValue)
            {
            // Values are stored as given; nothing checks that start is below end or that the label
            // is non-null.
            mStartDistance = startDistance;
            mEndDistance = endDistance;
            mLabel = strLabel;
            mType = constraintType;
            // StartValue applies at StartDistance and EndValue at EndDistance. For example, 0 to
            // 100 with values 2 and 4 sets the constraint value to 2 at distance 0 and 4 at
            // distance 100.
            mStartValue = startValue;
            mEndValue = endValue;
            }

        /// <summary>
        /// Indicate the Parametic Constraint Type.
        /// </summary>
        public ParametricConstraintType Type
            {
            get { return mType; }
            }
        /// <summary>
        /// A description of Parametric Constraint.
        /// </summary>
        public string Label
            {
            get { return mLabel; }
            }
        /// <summary>
        /// The start distance.
        /// </summary>
        public double StartDistance
            {
            get { return mStartDistance; }
            }
        /// <summary>
        /// The end distance.
        /// </summary>
        public double EndDistance
            {
            get { return mEndDistance; }
            }
        /// <summary>
        /// The value of start distance.
        /// </summary>
        public double StartValue
            {
            get { return mStartValue; }
            }
        /// <summary>
        /// The value of end distance.
        /// </summary>
        public double EndValue
            {
            get { return mEndValue; }
            }

        /// <summary>
        /// Every field is set only in the constructor, so an instance cannot change after it is
        /// built.
        /// </summary>
        private double mStartDistance;
        private double mEndDistance;
        private string mLabel;
        private ParametricConstraintType mType;
        private double mStartValue;
        private double mEndValue;
        }

    /// <summary>
    /// Represents a parametric constraint in a corridor. 
    /// </summary>
    /// <doc_internal/>
    public abstract class ParametricConstraint : NamedModelEntity
        {
        /// <summary>
        /// Construct from a pointer to a native object.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe ParametricConstraint
            (
            Bentley.Cif.GeometryModel.SDK.ParametricConstraint* native
            ) : base((Bentley.Cif.SDK.ConsensusItem*)native)
            {
            }

        /// <doc_exclude/>
        public unsafe Bentley.Cif.GeometryModel.SDK.ParametricConstraint* GetNativeP()
            {
            // Valid only because the constructor passed a native parametric constraint into the
            // base.
            return (Bentley.Cif.GeometryModel.SDK.ParametricConstraint*)m_native;
            }

        /// <summary>
        /// Virtual method distance define. 
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="endDistance"></param>
        protected virtual void _SetDistanceDefine(double startDistance, double endDistance)
            {
            }
        /// <summary>
        /// Method to set distance define to this parametric constraint.
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="endDistance"></param>
        public void SetDistanceDefine(double startDistance, double endDistance)
            {
            _SetDistanceDefine(startDistance, endDistance);
            }
        /// <summary>
        /// Method to get/set active state of constraint.
        /// </summary>
        public unsafe bool Enabled
            {
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get
                {
                bool tmp = Module1.buc(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            [param: MarshalAsAttribute(UnmanagedType.U1)]
            set
                {
                }
            }
        /// <summary>
        /// Method to get/set value of parametric constraint type.
        /// </summary>
        public unsafe ParametricConstraintType Type
            {
            get
                {
                // Cast without validation; an unknown native value becomes an undefined
                // ParametricConstraintType.
                int tmp = Module1.bub(GetNativeP());
                GC.KeepAlive(this);
                return (ParametricConstraintType)tmp;
                }
            set
                {
                }
            }
        /// <doc_exclude/>
        public string Label
            {
            set
                {
                }
            }
        /// <doc_exclude/>
        public unsafe double StartDistance
            {
            get
                {
                // The distances are read through the shared corridor-element base, not a
                // constraint-specific accessor.
                double tmp = Module1.bji((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <doc_exclude/>
        public unsafe double EndDistance
            {
            get
                {
                double tmp = Module1.bjh((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <doc_exclude/>
        public unsafe double StartValue
            {
            get
                {
                // The native start value; the setter is empty and does nothing.
                double tmp = Module1.btz(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        /// <doc_exclude/>
        public unsafe double EndValue
            {
            get
                {
                double tmp = Module1.bty(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        }
    }
