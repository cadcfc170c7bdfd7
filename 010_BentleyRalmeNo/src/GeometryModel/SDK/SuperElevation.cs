using System;
using System.Collections.Generic;

using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    ///<para>This is the in-memory entity of a <see cref="SuperElevation"/>.
    ///The superelevation describes the variation of cross-section with horizontal distance.
    ///</para>
    ///</summary>
    public abstract class SuperElevation : NamedModelEntity
        {
        /// <summary>
        /// Initializes a new instance of the <see cref="SuperElevation" /> class. This method is an internal method that is used to wrap an unmanaged pointer/address with the .NET class.
        /// </summary>
        /// <param name="native">Pointer to a native SuperElevation object.</param>
        protected internal unsafe SuperElevation (Bentley.Cif.GeometryModel.SDK.SuperElevation* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native) {}

        /// <summary> This method returns native pointer.</summary>
        /// <returns> Pointer to a native SuperElevation object.</returns>
        public unsafe Bentley.Cif.GeometryModel.SDK.SuperElevation* GetNativeP() {return (Bentley.Cif.GeometryModel.SDK.SuperElevation*)m_native;}

        /// <summary> This method sets the name of this associative instance.</summary>
        ///
        protected virtual void _SetName (string name) {}
        /// <summary>This method projects a 3d point to a superelevation station.</summary>
        ///
        protected virtual Bentley.RalmeNo.LinearGeometry.LinearPoint _ProjectPointToSuperStation (Bentley.GeometryNET.DPoint3d  point){return null;}
        /// <summary>This method projects a Superelevation station to a 3d point along a linear element.</summary>
        ///
        protected virtual Bentley.RalmeNo.LinearGeometry.LinearPoint _ProjectSuperStationToLinearElement (double station, Bentley.RalmeNo.LinearGeometry.LinearElement element) {return null;}
        /// <summary>This method returns a list of <see cref="PointControl"/> related to this superelevation on the given corridor.</summary>
        ///
        protected virtual System.Collections.Generic.IList<Bentley.RalmeNo.GeometryModel.SDK.PointControl> _GetRelatedPointControls (Bentley.RalmeNo.GeometryModel.SDK.Corridor corridor) {return null;}
        /// <summary>This method adds a point control.</summary>
        ///
        protected virtual Bentley.RalmeNo.GeometryModel.SDK.PointControl _AddPointControl (string superPoint, string pivotPoint, double startDistance, double endDistance, int priority, Bentley.RalmeNo.GeometryModel.SDK.Corridor corridor) {return null;}
        /// <summary>This method adds a transition to this superelevation.</summary>
        protected virtual Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition _AddSuperElevationTransition (double distance, double slope , PivotEdgeType startPivotType, SuperElevationTransitionType startTransitionType, RDSuperPointType rDSuperPointType, double nonLinearCurveLength) {return null;}

        /// <summary>This property returns the inside edge offset of the superelevation.</summary>
        public unsafe double InsideEdgeOffset {get {double __retVal = Module1.cpp_SDK_Superelevation_get_InsideEdgeOffset(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the outside edge offset of the superelevation.</summary>
        public unsafe double OutsideEdgeOffset {get {double __retVal = Module1.cpp_SDK_Superelevation_get_OutsideEdgeOffset(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the width of the superelevation.</summary>
        public unsafe double Width {get {double __retVal = Module1.cpp_SDK_Superelevation_get_Width(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the side of the centerline of the superelevation.</summary>
        public unsafe Bentley.RalmeNo.GeometryModel.SDK.SuperElevation.SuperElevationSide SideOfCenterline {get {Bentley.Cif.GeometryModel.SDK.SuperElevation.SuperElevationSide __cif_wrapped_retVal = Module1.cpp_SDK_Superelevation_get_SideOfCenterline(GetNativeP()); GC.KeepAlive (this); return (Bentley.RalmeNo.GeometryModel.SDK.SuperElevation.SuperElevationSide)__cif_wrapped_retVal;}}
        /// <summary>This property returns the normal cross slope.</summary>
        public unsafe double NormalCrossSlope {get {double __retVal = Module1.cpp_SDK_Superelevation_get_NormalCrossSlope(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the start distance of the superelevation.</summary>
        public unsafe double StartDistance {get {double __retVal = Module1.cpp_SDK_Superelevation_GetStartDistance(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the end distance of the superelevation.</summary>
        public unsafe double EndDistance {get {double __retVal = Module1.cpp_SDK_Superelevation_GetEndDistance(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the super elevation type of the superelevation.</summary>
        public unsafe Bentley.RalmeNo.GeometryModel.SDK.SuperElevation.SuperElevationType SuperType {get {Bentley.Cif.GeometryModel.SDK.SuperElevationType __cif_wrapped_retVal = Module1.cpp_SDK_Superelevation_GetSuperType(GetNativeP()); GC.KeepAlive (this); return (Bentley.RalmeNo.GeometryModel.SDK.SuperElevation.SuperElevationType)__cif_wrapped_retVal;}}

        /// <summary>This method initializes the superelevation based on a certain parameters provided by the user.</summary>
        /// <param name="dCrestLength1">Maximum Non-linear Crest Length on Profile 1.</param>
        /// <param name="dSagLength1">Maximum Non-linear Sag Length on Profile 1.</param>
        /// <param name="dCrestLength2">Maximum Non-linear Crest Length on Profile 2.</param>
        /// <param name="dSagLength2">Maximum Non-linear Sag Length on Profile 2.</param>
        public unsafe void Initialize (double dCrestLength1, double dSagLength1, double dCrestLength2, double dSagLength2) {Module1.cpp_Superelevation_initialize(GetNativeP(), dCrestLength1, dSagLength1, dCrestLength2, dSagLength2); GC.KeepAlive (this);}
        /// <summary>This virtual property gets the base horizontal alignment.</summary>
        ///
        public virtual Bentley.RalmeNo.GeometryModel.SDK.Alignment BaseHorizontal {get{return null;}}

        /// <summary>This method sets the name of this associative instance.</summary>
        public void SetName(string name){_SetName(name);}
        /// <summary>This method projects a 3d point to a Superelevation station.</summary>
        public Bentley.RalmeNo.LinearGeometry.LinearPoint ProjectPointToSuperStation (Bentley.GeometryNET.DPoint3d  point ) {return _ProjectPointToSuperStation (point );}
        /// <summary>This method projects a Superelevation station to a 3d point along a linear element.</summary>
        public Bentley.RalmeNo.LinearGeometry.LinearPoint ProjectSuperStationToLinearElement (double station, Bentley.RalmeNo.LinearGeometry.LinearElement element) { return _ProjectSuperStationToLinearElement (station, element); }
        /// <summary>This method returns a list of <see cref="PointControl"/> related to this superelevation on the given corridor.</summary>
        ///
        public System.Collections.Generic.IList<Bentley.RalmeNo.GeometryModel.SDK.PointControl> GetRelatedPointControls (Bentley.RalmeNo.GeometryModel.SDK.Corridor corridor) { return _GetRelatedPointControls (corridor); }
        /// <summary>This method adds a point control.</summary>
        ///
        public Bentley.RalmeNo.GeometryModel.SDK.PointControl AddPointControl (string superPoint, string pivotPoint, double startDistance, double endDistance, int priority, Bentley.RalmeNo.GeometryModel.SDK.Corridor corridor) { return _AddPointControl (superPoint, pivotPoint, startDistance, endDistance, priority, corridor); }
        /// <summary>This method adds a transition to this superelevation.</summary>
        public Bentley.RalmeNo.GeometryModel.SDK.SuperElevationTransition AddSuperElevationTransition (double distance, double slope , PivotEdgeType startPivotType, SuperElevationTransitionType startTransitionType, RDSuperPointType rDSuperPointType, double nonLinearCurveLength) { return _AddSuperElevationTransition (distance , slope , startPivotType , startTransitionType , rDSuperPointType , nonLinearCurveLength); }


        /// <summary> This enumeration determines the side of the centerline in a superelevation.</summary>
        public enum SuperElevationSide: int
            {
            /// <summary>Left side.</summary>
            Left = 0,
            /// <summary>Right side.</summary>
            Right = 1,
            }
        /// <summary> This enumeration determines the type of super elevation.</summary>
        public enum SuperElevationType: int
            {
            /// <summary>Primary superelevation.</summary>
            Primary = 0,
            /// <summary>Auxiliary superelevation.</summary>
            Auxiliary = 1,
            }
        }
    }
