using System;
using System.Collections.Generic;

using Bentley.Cif;
using Bentley.Cif.SDK;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.DataAccess;
using Bentley.DgnPlatformNET.DgnEC;
using System.Linq;
using Bentley.RalmeNo.Model.DataAccess;
using Bentley.TerrainModelNET;
using System.Runtime.InteropServices;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// An entity that represents a highway alignment.
    /// </summary>
    public abstract partial class Alignment : FeaturizedModelEntity
    {

        #region Internal/Protected CTORs

        /// <summary>
        /// Protected, so only subclasses can wrap a native alignment.
        /// </summary>
        protected unsafe Alignment(Cif.GeometryModel.SDK.Alignment* native)
            :
        base((Cif.SDK.ConsensusItem*)native)
        {
        }

        #endregion

        /// <summary>
        /// Returns the raw native pointer; the caller must keep this wrapper alive while using it.
        /// </summary>
        public unsafe Cif.GeometryModel.SDK.Alignment* GetNativeP()
        {
            return (Cif.GeometryModel.SDK.Alignment*)m_native;
        }

        #region Virtual and Protected Methods

        /// <summary>
        /// Does nothing in the base; the spelling of the parameter name is kept as it stands.
        /// </summary>
        protected virtual void _SetActiveProfile(Profile profile,
            StrokingParametersInfo strokeParamaters,
            LinearEntity3d templ)
        {
        }

        /// <summary>
        /// Returns false in the base, so SetActiveProfile reports failure unless overridden.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool _SetActiveProfile(Profile profile)
        {
            return false;
        }

        /// <summary>
        /// The three SetFeatureDefinition hooks all return false in the base.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition(string featureDefinitionName)
        {
            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition(string featureDefinitionName,
            string featureName)
        {
            return false;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition(FeatureDefinition featureDefinition)
        {
            return false;
        }

        /// <summary>
        /// Does nothing in the base, so no stationing is added.
        /// </summary>
        protected virtual void _AddStationing(double startDistance,
            double startStation, StationingMethod method)
        {
        }

        protected virtual void _AddStationing(StationingMethod method)
        {
        }

        /// <summary>
        /// Returns null in the base; the byName flag is marshalled as one byte.
        /// </summary>
        protected virtual Stationing _AddStationing(double startDistance,
            double startStation, [MarshalAs(UnmanagedType.U1)] bool byName)
        {
            return null;
        }

        /// <summary>
        /// Returns null in the base, so AddStationEquation returns null unless overridden.
        /// </summary>
        protected virtual StationEquation _AddStationEquation(string AheadStation,
            double locationAlong)
        {
            return null;
        }



        protected virtual void _SetLinearGeometry(LinearElement linearElement)
        {
        }

        /// <summary>
        /// Returns null in the base, so CreateSpeedTable returns null unless overridden.
        /// </summary>
        protected virtual SpeedTable _CreateSpeedTable()
        {
            return null;
        }

        protected virtual KeyStationList _AddKeyStationList(string name)
        {
            return null;
        }

        protected virtual void _ClearActiveProfile()
        {
        }

        protected virtual void _RemoveKeyStationList(string name)
        {
        }

        /// <summary>
        /// Returns null in the base, so a rename reports no name unless overridden.
        /// </summary>
        protected virtual String _RenameKeyStationList(string oldName, string newName)
        {
            return null;
        }

        protected virtual void _SetActiveProfileEntityByTemplate(Profile profile,
            LinearEntity3d templ)
        {
        }

        protected virtual void _RemoveInterval(Alignment alignment)
        {
        }

        protected virtual void _RemoveAllIntervals()
        {
        }

        /// <summary>
        /// Returns null in the base.
        /// </summary>
        protected virtual String _SetName(string newName)
        {
            return null;
        }

        /// <summary>
        /// The three profile-creation hooks return null in the base.
        /// </summary>
        protected virtual Profile _CreateProfileByProfileElement(
            ProfileElement profileElement, [MarshalAs(UnmanagedType.U1)] bool isActive,
            [MarshalAs(UnmanagedType.U1)] bool createRuledProfile)
        {
            return null;
        }

        protected virtual Profile _CreateProfileByVerticalPIs(
            System.Collections.Generic.List<VerticalCurveInfo> curveInfoList,
            System.Collections.Generic.List<DPoint3d> pointsList,
            [MarshalAs(UnmanagedType.U1)] bool isActive)
        {
            return null;
        }

        protected virtual Profile _CreateProfileByConstElevation(double elevation,
            [MarshalAs(UnmanagedType.U1)] bool isActive)
        {
            return null;
        }

        /// <summary>
        /// Returns null in the base, so no corridor is created.
        /// </summary>
        protected virtual Corridor _CreateCorridorByAlignment(string name)
        {
            return null;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Gets a collection of 'Cant's associated with this alignment.
        /// </summary>
        public IEnumerable<GeometryModel.SDK.Cant> Cants
        {
            get
            {
                // Builds a new collection on every read, and the generator is only called when the
                // collection is enumerated.
                return new CantCollection(new CantCollection.Generator(_GetCants));
            }
        }

        /// <summary>
        /// A value indicating if the alignment is an interval corridor alignment or not.
        /// </summary>
        /// <returns>
        /// <para>True if Interval Alignment</para>
        /// <para>False if Not Interval Alignment</para>
        /// </returns>
        public unsafe bool IsIntervalAlignment
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Reads through m_native directly rather than GetNativeP; KeepAlive follows for
                // the same reason as elsewhere.
                bool result = Module1.avu((Cif.GeometryModel.SDK.Alignment*)m_native);
                GC.KeepAlive(this);
                return result;
            }
        }
        /// <summary>
        /// Gets the collection of XS Cut Points for the given model and  
        /// location along an alignment.
        /// </summary>
        /// <param name="model">
        /// Must be set to either the active stations ModelRef or a reference file. However, in 
        /// some cases it is set to the design plan ModelRef anyway. If you need a specific ModelRef,
        /// obtain it from the APIModel directly and pass it here. 
        /// </param>
        /// <param name="distAlong">Location along the alignment specifying where to cut the given XS</param>
        /// <param name="leftWidth">The maximum distance from the alignment to look on the left side</param>
        /// <param name="rightWidth">The maximum distance from the alignment to look on the right side</param>
        /// <param name="leftOffset">Offset on the left, e.g. to look for medians that are closer to the center line</param>
        /// <param name="whichFeatures">Which point to seek</param>
        /// <returns></returns>
        public XSCutPoint[] GetXSCutPoints(DgnModelRef model, double distAlong, double leftWidth, double rightWidth, double leftOffset, WhichFeatures whichFeatures)
        {
            // Passes null for the last argument of the wider overload.
            return GetXSCutPoints(model, distAlong, leftWidth, rightWidth, leftOffset, whichFeatures, null);
        }
        /// <summary>
        /// Get alignment element schema.
        /// 
        /// </summary>
        /// <returns></returns>
        public static unsafe string SchemaName
        {
            get
            {
                // Builds a new string from the native character pointer on each read.
                return new string(Module1.avg());
            }
        }

        /// <summary>
        /// Sets the active profile for the alignment.
        /// </summary>
        /// <param name="profile">
        /// The active profile entity.
        /// </param>
        /// <param name="strokeParamaters">
        /// Stroke parameters for vertical displays.
        /// </param>
        /// <param name="templ">
        /// Used to populate Name and Description if desired.
        /// </param>
        public void SetActiveProfile(Profile profile,
            StrokingParametersInfo strokeParamaters,
            LinearEntity3d templ)
        {
            _SetActiveProfile(profile, strokeParamaters, templ);
        }

        /// <summary>
        /// Sets the active profile for the alignment.
        /// </summary>
        /// <param name="profile">
        /// The active profile entity.
        /// </param>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool SetActiveProfile(Profile profile)
        {
            // The base hook returns false.
            return _SetActiveProfile(profile);
        }

        /// <summary>
        /// Sets the current feature definition for the alignment.
        /// 
        /// Will set the first occurrence feature for this definition
        /// to the active feature.
        /// </summary>
        /// <param name="featureDefinitionName">
        /// The feature defintion name.
        /// </param>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool SetFeatureDefinition(string featureDefinitionName)
        {
            return _SetFeatureDefinition(featureDefinitionName);
        }

        /// <summary>
        /// Sets the active featuredefinition along with
        /// the active feature.
        /// 
        /// The feature to make the active feature
        /// will be found by searching all feature
        /// occurrences for the feature where the
        /// feature name matches the passed in
        /// feature name.
        /// 
        /// If no match is found the first feature
        /// occurrence feature definition will
        /// become the active feature.
        /// </summary>
        /// <param name="featureDefinitionName">
        /// The feature defintion name.
        /// </param>
        /// <param name="featureName">
        /// The name of the feature.
        /// </param>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool SetFeatureDefinition(string featureDefinitionName, string featureName)
        {
            return _SetFeatureDefinition(featureDefinitionName, featureName);
        }

        /// <summary>
        /// Sets the current feature definition for the alignment.
        /// 
        /// Will set the first occurrence feature for this definition
        /// to the active feature.
        /// </summary>
        /// <param name="featureDefinition">
        /// The feature defintion.
        /// </param>
        [return: MarshalAs(UnmanagedType.U1)]
        public bool SetFeatureDefinition(FeatureDefinition featureDefinition)
        {
            return _SetFeatureDefinition(featureDefinition);
        }

        /// <summary>
        /// Adds a new stationing.
        /// </summary>
        /// <param name="startDistance">
        /// The start distance.
        /// </param>
        /// <param name="startStation">
        /// The start station.
        /// </param>
        /// <param name="method">
        /// <para>The stationing method to apply.</para>
        /// <para>The Arc length based stationing will have a start to start distance compared to true horizontal (regular) stationing.</para>
        /// </param>
        public void AddStationing(double startDistance, double startStation,
            StationingMethod method)
        {
            _AddStationing(startDistance, startStation, method);
        }

        /// <summary>
        /// Add stationing by stationing method.
        /// 
        /// The distance and station are inferred from alignment.
        /// </summary>
        /// <param name="method">
        /// The stationing method to use.
        /// </param>
        public void AddStationing(StationingMethod method)
        {
            _AddStationing(method);
        }

        /// <summary>
        /// Adds a new named stationing.
        /// </summary>
        /// <param name="startDistance">
        /// The start distance.
        /// </param>
        /// <param name="startStation">
        /// The start station.
        /// </param>
        /// <param name="byName"></param>
        public Stationing AddStationing(double startDistance, double startStation,
            [MarshalAs(UnmanagedType.U1)] bool byName)
        {
            // May return null, which is what the base hook returns.
            return _AddStationing(startDistance, startStation, byName);
        }

        /// <summary>
        /// Adds a new station equation.
        /// </summary>
        /// <param name="AheadStation">
        /// The station equation ahead or location along string.
        /// </param>
        /// <param name="locationAlong">
        /// The location along in current UOR units.
        /// 
        /// A value of 0 means use the input location 
        /// along in AheadStation (see above).
        /// 
        /// If this value is not 0.0 then the locationAlong is used.
        /// </param>
        public StationEquation AddStationEquation(string AheadStation, double locationAlong)
        {
            // Under the documented rule, a locationAlong of 0.0 means the location comes from the
            // AheadStation string.
            return _AddStationEquation(AheadStation, locationAlong);
        }



        /// <summary>
        /// Set or change linear geometry for the alignment. The linear element contain alignment pi's and vertical intersections
        /// </summary>
        /// <param name="linearElement">
        /// The linear element defines alignment and vertical PIs</param>
        public void SetLinearGeometry(LinearElement linearElement)
        {
            _SetLinearGeometry(linearElement);
        }

        /// <summary>
        /// Create a speed table entity for this alignment.
        /// </summary>
        public SpeedTable CreateSpeedTable()
        {
            // Returns null unless a subclass overrides the hook.
            return _CreateSpeedTable();
        }

        /// <summary>
        /// Adds a key station list.
        /// </summary>
        /// <param name="name">
        /// The key station list name.
        /// </param>
        public KeyStationList AddKeyStationList(string name)
        {
            return _AddKeyStationList(name);
        }

        /// <summary>
        /// Clear the active profile entity, so that it's elevation matches the computed
        /// elevation at all stations.
        /// </summary>
        public void ClearActiveProfile()
        {
            _ClearActiveProfile();
        }

        /// <summary>
        /// Removes the key station list.
        /// </summary>
        /// <param name="name">
        /// The key station list name.
        /// </param>
        public void RemoveKeyStationList(string name)
        {
            _RemoveKeyStationList(name);
        }

        /// <summary>
        /// Renames the key station list.
        /// </summary>
        /// <param name="oldName">
        /// The key station list old name.
        /// </param>
        /// <param name="newName">
        /// The key station list new name.
        /// </param>
        public String RenameKeyStationList(string oldName, string newName)
        {
            // Returns null unless a subclass overrides the hook.
            return _RenameKeyStationList(oldName, newName);
        }

        /// <summary>
        /// Sets the active profile by the template profile.
        /// </summary>
        /// <param name="profile">
        /// The profile entity to set to active profile.
        /// </param>
        /// <param name="templ">
        /// The name of the linear template used to set the corridors
        /// active profile elements name and element description.
        /// </param>
        public void SetActiveProfileEntityByTemplate(Profile profile, LinearEntity3d templ)
        {
            _SetActiveProfileEntityByTemplate(profile, templ);
        }

        /// <summary>
        /// Removes the interval.
        /// </summary>
        /// <param name="alignment">
        /// The alignment.
        /// </param>
        public void RemoveInterval(Alignment alignment)
        {
            _RemoveInterval(alignment);
        }

        /// <summary>
        /// Removes all intervals.
        /// </summary>
        public void RemoveAllIntervals()
        {
            _RemoveAllIntervals();
        }

        /// <summary>
        /// Set the name of the alignment.
        /// </summary>
        /// <param name="newName">
        /// New name of the alignment.
        /// </param>
        public String SetName(string newName)
        {
            // Returns null unless a subclass overrides the hook.
            return _SetName(newName);
        }
        /// <summary>
        /// Create a new profile entity using the profile element.
        /// </summary>
        /// <param name="profileElement">
        ///  The profile element.
        /// </param>
        /// <param name="isActive">
        /// True if this is being set to the profile entity created to the active profile after
        /// its creation.
        /// </param>
        /// <param name="createRuledProfile">
        /// Set to true to generate a ruled profile in the case of a vertical bridge.
        /// </param>
        /// <returns>
        /// A Profile entity.</returns>
        public virtual Profile CreateProfileByProfileElement(ProfileElement profileElement, [MarshalAs(UnmanagedType.U1)] bool isActive,
            [MarshalAs(UnmanagedType.U1)] bool createRuledProfile)
        {
            // Public and virtual, so a subclass may override this method or the hook behind it.
            return _CreateProfileByProfileElement(profileElement, isActive, createRuledProfile);
        }

        /// <summary>
        /// Create a new profile entity from a list of Vertical curves and their elevations.
        /// 
        /// The list of Profile Curve Infos must provide some special flags for custom PIs.
        /// </summary>
        /// <param name="curveInfoList">
        /// List of vertical curve infos.
        /// </param>
        /// <param name="pointsList">
        /// List of 3d points representing stationElevations for each PI.
        /// </param>
        /// <param name="isActive">
        /// True if this is being set to the profile entity created to the active profile after
        /// its creation.
        /// </param>
        /// <returns>
        /// Profile created.
        /// </returns>
        public virtual Profile CreateProfileByVerticalPIs(
            List<VerticalCurveInfo> curveInfoList, List<DPoint3d> pointsList,
            [MarshalAs(UnmanagedType.U1)] bool isActive)
        {
            return _CreateProfileByVerticalPIs(curveInfoList, pointsList, isActive);
        }

        /// <summary>
        /// Create a new profile entity to have a constant elevation along the entire alignment.
        /// </summary>
        /// <param name="elevation">
        /// The z value to set the PI elevations to.
        /// </param>
        /// <param name="isActive">
        /// True if this is being set to the profile entity created to the active profile after
        /// its creation.
        /// </param>
        /// <returns>
        /// Profile created</returns>
        public virtual Profile CreateProfileByConstElevation(double elevation, [MarshalAs(UnmanagedType.U1)] bool isActive)
        {
            return _CreateProfileByConstElevation(elevation, isActive);
        }

        /// <summary>
        /// Create a new corridor based on this alignment.
        /// </summary>
        /// <param name="name">
        /// The name (not label) of the corridor.
        /// </param>
        /// <returns>
        /// The corridor created.
        /// </returns>
        public virtual Corridor CreateCorridorByAlignment(string name)
        {
            return _CreateCorridorByAlignment(name);
        }
        #endregion

        /// <summary>
        /// Values 0 to 5 pick which cut points are returned; the numbers are passed on, so they
        /// must stay fixed.
        /// </summary>
        public enum WhichFeatures
        {
            All = 0, // Return all features that are found within the maximum distance given; there is no right or left
            Top = 1, // Return the highest feature that is found only on the left side
            Bottom = 2, // Return the lowest feature found only on the right side.
            TopAndBottom = 3, // Return the top feature on the left side, and the bottom feature on the right side, even if they are on opposite sides of the alignment.
            AlternateSurface = 4,
            Selection = 5
        }

    }
}
