using System;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    /// The end condition exception describes the behavior of the end condition within a section of a corridor.
    /// </summary>
    public abstract class EndConditionException : NamedModelEntity
        {
        /// <summary>
        /// Initializes a new instance of the <see cref="EndConditionException" /> class. This method is an internal method that is used to wrap an unmanaged pointer/address with the .NET class.
        /// </summary>
        /// <param name="native">Pointer to an ObjectModel::EndConditionException object.</param>
        protected internal unsafe EndConditionException (Bentley.Cif.GeometryModel.SDK.EndConditionException* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native) {}

        /// <summary>This method is a virtual method is called by <see cref="EndConditionException.SetDistanceDefine"/>.</summary>
        /// <param name="startDistance">Sets the starting distance along the horizontal of the start of the end condition exception.</param>
        /// <param name="endDistance">Sets the ending distance along the horizontal of the end of the end condition exception.</param>
        ///
        protected virtual void _SetDistanceDefine (double startDistance, double endDistance) {}

        /// <summary>This method returns native pointer.</summary>
        public unsafe new Bentley.Cif.GeometryModel.SDK.EndConditionException* GetNativeP() {return (Bentley.Cif.GeometryModel.SDK.EndConditionException*)m_native;}
        /// <summary>This property returns <c>true</c> if the interval is enabled.</summary>
        public unsafe bool Enabled {[return: MarshalAs (UnmanagedType.U1)] get {bool __retVal = Module1.cpp_SDK_EndConditionException_get_Enabled(GetNativeP()); GC.KeepAlive (this); return __retVal;}
            // Both the getter and the setter marshal the bool as a single byte (U1), to match the
            // native boolean.
            [param: MarshalAs (UnmanagedType.U1)] set {}}
        /// <summary>This property returns EndConditionExceptionMode of the end condition exception.</summary>
        public unsafe EndConditionExceptionMode Mode {get {int __retVal = Module1.cpp_SDK_EndConditionException_GetMode(GetNativeP()); GC.KeepAlive (this); return (EndConditionExceptionMode)__retVal;} set {}}
        /// <summary>This property sets the description.</summary>
        public string Description {set{}}
        /// <summary>This property returns the start distance.</summary>
        public unsafe double StartDistance {get {double __retVal = Module1.cpp_BaseCorridorElement_getStartDistance((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP()); GC.KeepAlive (this); return __retVal;} set {}}
        /// <summary>This property returns the end distance.</summary>
        public unsafe double EndDistance {get {double __retVal = Module1.cpp_BaseCorridorElement_getEndDistance((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP()); GC.KeepAlive (this); return __retVal;} set {}}

        /// <summary>This method sets the distance along the horizontal for the extent of this end condition exception.</summary>
        public void SetDistanceDefine (double startDistance, double endDistance ) { _SetDistanceDefine (startDistance, endDistance); }
        }
    }
