using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>Curve widening is used to change the width of a corridor over a distance range.
    ///</summary>
    public abstract class CurveWidening : NamedModelEntity
        {
        /// <summary>Initializes a new instance of the <see cref="CurveWidening" /> class. This method is an internal method that is used to wrap an unmanaged pointer/address with the .NET class.</summary>
        /// <param name="native">Pointer to an ObjectModel::CurveWidening object.</param>
        protected internal unsafe CurveWidening (Bentley.Cif.GeometryModel.SDK.CurveWidening* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native) {}
        /// <summary>Sets the distance range.</summary>
        /// <param name="startDistance">Sets the starting distance along the horizontal of the start of the widening group.</param>
        /// <param name="endDistance">Sets the ending distance along the horizontal of the end of the widening group.</param>
        ///
        protected virtual void _SetDistanceDefine (double startDistance, double endDistance) {}
        /// <summary>Sets the distance along the horizontal for the extent of this Curve Widening.</summary>
        /// <param name="distDefinition">Sets the start and end methods and distances along the horizontal for the extent of this curve widening.</param>
        protected virtual void _SetDistanceDefinition (Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition){}
        /// <summary>This property returns native pointer.</summary>
        /// <returns>Pointer to an ObjectModel::CurveWidening object.</returns>
        public unsafe Bentley.Cif.GeometryModel.SDK.CurveWidening* GetNativeP() {return (Bentley.Cif.GeometryModel.SDK.CurveWidening*)m_native;}
        /// <summary>This property returns the start distance.</summary>
        public unsafe double StartDistance {get {double __retVal = Module1.cpp_BaseCorridorElement_getStartDistance((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the end distance.</summary>
        public unsafe double EndDistance {get {double __retVal = Module1.cpp_BaseCorridorElement_getEndDistance((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns <c>true</c> if the widening is active.</summary>
        public unsafe bool Enabled {[return: MarshalAs (UnmanagedType.U1)] get {bool __retVal = Module1.cpp_SDK_CurveWidening_get_Enabled(GetNativeP()); GC.KeepAlive (this); return __retVal;}
            // The setter's value is marshalled as a single byte (U1), the same as the getter.
            [param: MarshalAs (UnmanagedType.U1)] set{}}
        /// <summary>This property sets the description of this Curve Widening.</summary>
        public string Description { set {} }
        /// <summary>This property sets the point name for the extent of this curve widening.</summary>
        public string PointName {set{}}
        /// <summary>Specifies whether spiral length (if given) is used. This length is added to the start and end widening stations.</summary>
        public unsafe bool UseSpiralLengthForTransition {[return: MarshalAs (UnmanagedType.U1)] get {bool __retVal = Module1.cpp_SDK_CurveWidening_get_UseSpiralLengthForTransition(GetNativeP()); GC.KeepAlive (this); return __retVal;}
            // When this is true, the spiral length is added to the start and end widening
            // stations.
            [param: MarshalAs (UnmanagedType.U1)] set{}}
        /// <summary>Sets the mapping logic for points falling within a widened region that already has widening applied.</summary>
        public unsafe CurveWideningOverlap Overlap {get {int __retVal = Module1.cpp_SDK_CurveWidening_GetOverlap(GetNativeP()); GC.KeepAlive (this); return (CurveWideningOverlap)__retVal;} set{}}
        /// <summary>This property sets the priority of the widening group to differentiate between widening definitions with the same point name.</summary>
        public unsafe int Priority {get {int __retVal = Module1.cpp_SDK_CurveWidening_GetPriority(GetNativeP()); GC.KeepAlive (this); return __retVal;} set{}}
        /// <summary>This property sets the widening table file.</summary>
        public string WideningTableFileName {set{}}
        /// <summary>This virtual property sets the transition on tangent.</summary>
        virtual public double TransitionOnTangent{set{}}

        /// <summary>This method sets the distance range.</summary>
        public void SetDistanceRange (Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition)
        {
        // This overload passes the methods along with the distances. The (double, double) overload
        // passes only the two distances.
        _SetDistanceDefinition (distDefinition);
        }
        /// <summary>This method sets the distance range.</summary>
        public void SetDistanceRange (double startDistance, double endDistance ) {_SetDistanceDefine (startDistance, endDistance);}
        }
    }
