using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    /// <summary>
    ///<para> This is the in-memory entity of a <see cref="SuperElevationSection"/>.
    ///The superelevation section defines the start and end distances along the horizontal alignment.
    /// </para>
    ///</summary>
    public abstract class SuperElevationSection : NamedModelEntity
        {
        /// <summary>Initializes a new instance of the <see cref="SuperElevationSection" /> class. This method is an internal method that is used to
        /// wrap an unmanaged pointer/address with the .NET class.</summary>
        ///
        /// <param name="native">Pointer to a native SuperElevationSection object.</param>
        protected internal unsafe SuperElevationSection (Bentley.Cif.GeometryModel.SDK.SuperElevationSection* native) : base ((Bentley.Cif.SDK.ConsensusItem*)native) {}

        /// <summary> This method returns native pointer.</summary>
        /// <returns> Pointer to a native SuperElevationSection object.</returns>
        public unsafe Bentley.Cif.GeometryModel.SDK.SuperElevationSection* GetNativeP() {return (Bentley.Cif.GeometryModel.SDK.SuperElevationSection*)m_native;}

        /// <summary> This method adds a superelevation.</summary>
        ///
        /// <param name="superElevationType">Superelevation type.</param>
        /// <param name="name">Superelevation name.</param>
        /// <param name="side">Side of the superelevation.</param>
        /// <param name="insideEdgeOffset">Inside edge offset.</param>
        /// <param name="width">Width.</param>
        /// <param name="slope">Slope.</param>
        /// <param name="startDistance">Start distance.</param>
        /// <param name="endDistance">End distance.</param>
        ///
        protected virtual Bentley.RalmeNo.GeometryModel.SDK.SuperElevation _AddSuperElevation (SuperElevationType superElevationType, string name, Side side, double insideEdgeOffset, double width, double slope, double startDistance, double endDistance) {return null;}
        /// <summary>Sets a feature definition.</summary>
        ///
        [return: MarshalAs (UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition (string featureName) {return true;}
        /// <summary>Sets a feature definition.</summary>
        ///
        [return: MarshalAs (UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition (Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition featureDefinition) {return true;}

        /// <summary>This method sets a typical section lanes.</summary>
        /// <param name="corridor">Corridor in which this lanes is applied to.</param>
        [return: MarshalAs (UnmanagedType.U1)]
        protected virtual bool _AddLanesByCorridor(Bentley.RalmeNo.GeometryModel.SDK.Corridor corridor){return true;}
        /// <summary>This method adds a typical section lanes.</summary>
        ///
        /// <param name="laneTemplate">The lane template.</param>
        [return: MarshalAs (UnmanagedType.U1)]
        protected virtual bool _AddLanesByTemplate (Bentley.RalmeNo.GeometryModel.SDK.Template laneTemplate) {return true;}

        /// <summary> This method removes all superelevations from this superelevation section.</summary>
        ///
        protected virtual void _RemoveAllSuperElevations () {}
        /// <summary>This method removes the superelevation with the given name from this superelevation section.</summary>
        protected virtual void _RemoveSuperElevation (string name) {}

        /// <summary> This method Removes all the transitions from this superelevation section.</summary>
        protected virtual void _RemoveAllTransitions () {}
        /// <summary> This method gets the names of all superelevations in this superelevation section.</summary>
        ///
        protected virtual System.Collections.Generic.IList<string > _GetSuperElevationNames () {return null;}
        /// <summary>This method gets all point transitions names in the property.</summary>
        protected virtual System.Collections.Generic.IList<string > _GetSuperElevationPointNames () {return null;}

        /// <summary> This method gets a value for a transition given a transition name and a point. </summary>
        /// <param name="name">The name of the transition for which the value is needed.</param>
        /// <param name="point">The location on the corridor for which the value is needed.</param>
        /// <param name="value">The value of the transition.</param>
        ///
        [return: MarshalAs (UnmanagedType.U1)]
        protected virtual bool _GetTransitionValue (string name, Bentley.GeometryNET.DPoint3d point, ref double value){return true;}

        /// <summary>This method adds a superelevation.</summary>
        public Bentley.RalmeNo.GeometryModel.SDK.SuperElevation AddSuperElevation (SuperElevationType superElevationType, string name, Side side, double insideEdgeOffset, double width, double slope, double startDistance, double endDistance) { return _AddSuperElevation (superElevationType, name, side, insideEdgeOffset, width, slope, startDistance, endDistance); }
        /// <summary> This method sets a feature definition.</summary>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool SetFeatureDefinition(string featureName){return _SetFeatureDefinition(featureName);}
        /// <summary> This method sets a feature definition.</summary>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool SetFeatureDefinition(Bentley.RalmeNo.GeometryModel.SDK.FeatureDefinition featureDefinition){return _SetFeatureDefinition(featureDefinition);}
        /// <summary> This method sets a typical section lanes.</summary>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool AddLanesByCorridor(Bentley.RalmeNo.GeometryModel.SDK.Corridor corridor){return  _AddLanesByCorridor(corridor);}
        /// <summary> This method adds a typical section lanes.</summary>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool AddLanesByTemplate (Bentley.RalmeNo.GeometryModel.SDK.Template laneTemplate) {return _AddLanesByTemplate(laneTemplate);}
        /// <summary> This method removes all superelevations from this superelevation section.</summary>

        public void RemoveAllSuperElevations(){_RemoveAllSuperElevations();}
        /// <summary>This method removes the superelevation with the given name from this superelevation section.</summary>
        /// <param name="name">The name of the superelevation to be removed.</param>

        public void RemoveSuperElevation(string name){_RemoveSuperElevation(name);}
        /// <summary>This method removes all the transitions from this superelevation section.</summary>
        public void RemoveAllTransitions(){_RemoveAllTransitions();}

        /// <summary>This method gets the names of all superelevations in this superelevation section.</summary>
        public System.Collections.Generic.IList<string> GetSuperElevationNames(){return _GetSuperElevationNames ();}
        /// <summary>This method gets all point transitions names in the property.</summary>
        public System.Collections.Generic.IList<string> GetSuperElevationPointNames(){return _GetSuperElevationPointNames();}

        /// <summary> This method gets a value for a transition given a transition name and a point.</summary>
        [return: MarshalAs (UnmanagedType.U1)]
        public bool GetTransitionValue(string name, Bentley.GeometryNET.DPoint3d point, ref double value){return _GetTransitionValue(name, point, ref value);}

        /// <summary>This property returns the start distance of the section.</summary>
        public unsafe double StartDistance {get {double __retVal = Module1.cpp_SDK_SuperElevationSection_get_StartDistance(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        /// <summary>This property returns the end distance of the section.</summary>
        public unsafe double EndDistance {get {double __retVal = Module1.cpp_SDK_SuperElevationSection_get_EndDistance(GetNativeP()); GC.KeepAlive (this); return __retVal;}}
        }
    }
