using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    ///<para>The super elevation transition represent the transition of horizontal geometry along which Super elevation varies, from one section to an adjacent section.</para>
    /// </summary>
    public abstract class SuperElevationTransition : ModelEntity
        {
        /// <summary> Initializes a new instance of the <see cref="SuperElevationTransition" /> class. This method is an internal method that is used to wrap an unmanaged pointer/address with the .NET class.</summary>
        ///
        /// <param name="native">Pointer to an ObjectModel::SuperElevationTransition object.</param>
        protected internal unsafe SuperElevationTransition (Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native) {}
        /// <summary> This method returns native pointer.</summary>
        /// <returns> Pointer to a native SuperElevationTransition object.</returns>
        public unsafe Bentley.Cif.GeometryModel.SDK.SuperElevationTransition* GetNativeP() {return (Bentley.Cif.GeometryModel.SDK.SuperElevationTransition*)m_native;}

        /// <summary> This method sets the slope constraint of the super elevation transition.</summary>
        /// <param name="type">The slope constraint type.</param>
        /// <param name="transition1">The super elevation transition.</param>
        /// <param name="transition2">The super elevation transition.</param>
        /// <param name="superElevation">The super elevation to which this transition belongs.</param>
        ///
        protected virtual void _SetSlopeConstraint (SuperElevationSlopeConstraintType type, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition1, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition2, Bentley.RalmeNo.GeometryModel.SDK.SuperElevation superElevation) {}

        /// <summary> This method sets the distance constraint of the super elevation transition.</summary>
        /// <param name="type">The distance constraint type.</param>
        /// <param name="distance">The distance constraint.</param>
        /// <param name="transition1">The super elevation transition.</param>
        /// <param name="transition2">The super elevation transition.</param>
        /// <param name="superElevation">The super elevation to which this transition belongs.</param>
        ///
        protected virtual void _SetDistanceConstraint (SuperElevationDistanceConstraintType type, double distance, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition1, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition2, Bentley.RalmeNo.GeometryModel.SDK.SuperElevation superElevation) {}


        /// <summary> This method sets a slope constraint on the super elevation transition.</summary>
        ///
        public void SetSlopeConstraint (SuperElevationSlopeConstraintType type, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition  transition1, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition2, Bentley.RalmeNo.GeometryModel.SDK.SuperElevation superElevation)
            {
            // Public entry point. The behaviour lives in the virtual _SetSlopeConstraint, which
            // derived classes supply.
            _SetSlopeConstraint (type, transition1, transition2, superElevation);
            }

        /// <summary> This method sets a distance constraint on the super elevation transition.</summary>
        ///
        public void SetDistanceConstraint (SuperElevationDistanceConstraintType type, double distance, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition1, Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition transition2, Bentley.RalmeNo.GeometryModel.SDK.SuperElevation superElevation)
            {
            // Public entry point. The behaviour lives in the virtual _SetDistanceConstraint, which
            // derived classes supply.
            _SetDistanceConstraint (type, distance, transition1, transition2, superElevation);
            }


        /// <summary> This property returns the cross slope of the super elevation transition.</summary>
        ///
        public unsafe double CrossSlope {get {double __retVal = Module1.cpp_SDK_SuperElevationTransition_get_CrossSlope(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary> This property returns/sets the distance of the super elevation transition.</summary>
        ///
        public unsafe double Distance {get {double __retVal = Module1.cpp_SDK_SuperElevationTransition_get_Distance(GetNativeP()); GC.KeepAlive (this); return __retVal;} set {}}
        /// <summary> This property returns/sets the non linear curve length of the super elevation transition.</summary>
        ///
        public unsafe double NonLinearCurveLength {get {double __retVal = Module1.cpp_SDK_SuperElevationTransition_get_NonLinearCurveLength(GetNativeP()); GC.KeepAlive (this); return __retVal;} set {}}
        /// <summary> This property returns/sets the super elevation transition type.</summary>
        ///
        public unsafe SuperElevationTransitionType TransitionType {get {Bentley.Cif.GeometryModel.SDK.SuperElevationTransitionType __cif_wrapped_retVal = Module1.cpp_SDK_SuperElevationTransition_get_TransitionType(GetNativeP()); GC.KeepAlive (this); return (SuperElevationTransitionType)__cif_wrapped_retVal;} set {}}
        /// <summary> This property returns/sets the pivot edge type of the super elevation transition.</summary>
        ///
        public unsafe PivotEdgeType PivotEdge {get {Bentley.Cif.GeometryModel.SDK.PivotEdgeType __cif_wrapped_retVal = Module1.cpp_SDK_SuperElevationTransition_get_PivotEdge(GetNativeP()); GC.KeepAlive (this); return (PivotEdgeType)__cif_wrapped_retVal;} set {}}


        /// <summary> This property returns the super elevation transition point type.</summary>
        ///
        public unsafe Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition.PointType SuperElevationPointType {get {Bentley.Cif.GeometryModel.SDK.PointType __cif_wrapped_retVal = Module1.cpp_SDK_SuperElevationTransition_GetSuperElevationPointType(GetNativeP()); GC.KeepAlive (this); return (Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition.PointType)__cif_wrapped_retVal;}}
        /// <summary> This property returns the super elevation transition distance constraint type.</summary>
        ///
        public unsafe Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition.DistanceConstraintType SuperElevationDistanceConstraintType {get {Bentley.Cif.GeometryModel.SDK.DistanceConstraintType __cif_wrapped_retVal = Module1.cpp_SDK_SuperElevationTransition_GetSuperElevationDistanceConstraintType(GetNativeP()); GC.KeepAlive (this); return (Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition.DistanceConstraintType)__cif_wrapped_retVal;}}
        /// <summary> This property gets the super elevation transition slope constraint type.</summary>
        ///
        public unsafe Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition.SlopeConstraintType SuperElevationSlopeConstraintType {get {Bentley.Cif.GeometryModel.SDK.SlopeConstraintType __cif_wrapped_retVal = Module1.cpp_SDK_SuperElevationTransition_GetSuperElevationSlopeConstraintType(GetNativeP()); GC.KeepAlive (this); return (Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition.SlopeConstraintType)__cif_wrapped_retVal;}}
        /// <summary> This property returns <c>true</c> when the super elevation transition is ignored. Otherwise return <c>false</c>.</summary>
        ///
        public unsafe bool Ignore {[return: MarshalAs (UnmanagedType.U1)] get {bool __retVal = Module1.cpp_SDK_SuperElevationTransition_get_Ignore(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary> This property returns <c>true</c> when the super elevation transition ignore flag is true. Otherwise return <c>false</c>.</summary>
        ///
        public unsafe bool IgnoreFlag {[return: MarshalAs (UnmanagedType.U1)] get {bool __retVal = Module1.cpp_SDK_SuperElevationTransition_get_IgnoreFlag(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary> This property returns <c>true</c> when the super elevation transition is left pivot. Otherwise return <c>false</c>.</summary>
        ///
        public unsafe bool IsLeftPivot {[return: MarshalAs (UnmanagedType.U1)] get {bool __retVal = Module1.cpp_SDK_SuperElevationTransition_get_IsLeftPivot(GetNativeP()); GC.KeepAlive (this); return __retVal;}}

        /// <summary> This enumeration determines the type of distance constraint in a super elevation.</summary>
        ///
        public enum DistanceConstraintType: int
            {
            /// <summary>No distance constraint set.</summary>
            None = 0,
            /// <summary>Distance offset constraint.</summary>
            DistanceOffset = 1,
            /// <summary>Vector slope constraint.</summary>
            VectorSlope = 2,
            }
        /// <summary> This enumeration determines the type of point in a super elevation.</summary>
        ///
        public enum PointType: int
            {
            /// <summary>Undefined point type.</summary>
            UndefinedType = 0,
            /// <summary>Normal crown superelevation point type.</summary>
            NormalCrown = 1,
            /// <summary>Super runoff superelevation point type.</summary>
            SuperRunoff = 2,
            /// <summary>Reverse crown superelevation point type.</summary>
            ReverseCrown = 3,
            /// <summary>Full super superelevation point type.</summary>
            FullSuper = 4,
            /// <summary>Normal crown inside lane superelevation point type.</summary>
            NormalCrownIn = 5,
            /// <summary>Normal crown outside lane superelevation point type.</summary>
            NormalCrownOut = 6,
            /// <summary>Super runoff inside lane superelevation point type.</summary>
            SuperRunoffIn = 7,
            /// <summary>Super runoff outside lane superelevation point type.</summary>
            SuperRunoffOut = 8,
            /// <summary>Reverse crown inside lane superelevation point type.</summary>
            ReverseCrownIn = 9,
            /// <summary>Reverse crown outside lane superelevation point type.</summary>
            ReverseCrownOut = 10,
            /// <summary>Full super inside lane superelevation point type.</summary>
            FullSuperIn = 11,
            /// <summary>Full super outside lane superelevation point type.</summary>
            FullSuperOut = 12,
            /// <summary>Start point type.</summary>
            StartPoint = 13,
            /// <summary>End point type.</summary>
            EndPoint = 14,
            }
        /// <summary> This enumeration determines the type of slope constraint in a super elevation.</summary>
        ///
        public enum SlopeConstraintType: int
            {
            /// <summary>No slope constraint set.</summary>
            None = 0,
            /// <summary>Constant cross slope value.</summary>
            CrossSlope = 1,
            /// <summary>Mirrored cross slope.</summary>
            MirrorCrossSlope = 2,
            /// <summary>Slope must match a super elevation.</summary>
            MatchSuperElevation = 3,
            /// <summary>Vector slope constraint.</summary>
            VectorSlope = 4,
            }
        }
    }
