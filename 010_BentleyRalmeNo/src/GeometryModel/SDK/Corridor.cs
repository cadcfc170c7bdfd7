using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Model.DataAccess;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Collections;
using Bentley.RalmeNo.SDK;
using Bentley.Civil.RoadwayDesigner;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Structs;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// A Corridor element stores a Template Model, which is constructed from a set of Template elements.
    /// </summary>
    /// <group>Geometry Model</group>
    public abstract class Corridor : NamedModelEntity
    {
        /// <summary>
        /// Return the native pointer associated with this Corridor element.
        /// </summary>
        /// <group>Iinternal Use</group>
        /// <note type="Disclaimer">
        /// This method is provided for development use and is subject to
        /// change in a future release.  This method is intended for internal use only.
        /// </note>
        public unsafe Bentley.Cif.GeometryModel.SDK.Corridor* GetNativeP()
        {
            // The cast reinterprets the stored native handle as a corridor pointer. The returned
            // pointer is only valid while this wrapper is alive, so callers should keep a
            // reference to it for as long as they use the pointer.
            return (Bentley.Cif.GeometryModel.SDK.Corridor*) this.m_native;
        }
        #region Subtypes
        /// <summary>
        /// List of subtypes available for a Corridor
        /// </summary>
        /// <group>Geometry Model</group>
        public enum CorridorSubType
        {
            /// <summary>
            /// Normal Corridors
            /// </summary>
            NormalCorridor = 0,
            /// <summary>
            /// Culverts
            /// </summary>
            Culvert = 1,
            /// <summary>
            /// Trans Tunnels
            /// </summary>
            TransTunnel = 2,
        }

        #endregion

        #region XSCutPoints
        /// <summary>
        /// Returns the XSCutPointsColletion associated with the corridor.
        /// </summary>
        /// <param name="distAlong">The distance along</param>
        /// <param name="leftWidth">The left width</param>
        /// <param name="rightWidth">The right width</param>
        /// <param name="leftOffset">The left offset</param>
        /// <param name="whichFeatures">The feature options</param>
        /// <param name="namedSecondaryAlignments">The secondary alignment names</param>
        /// <returns>The XSCutPoints</returns>
        /// <group>Geometry Model</group>
        public XSCutPoint[] GetXSCutPoints(double distAlong, double leftWidth, double rightWidth, double leftOffset, Alignment.WhichFeatures whichFeatures, IEnumerable<string> namedSecondaryAlignments)
        {
            // The corridor is identified to the roadway designer by its EC object key on the
            // active connection, not by the native pointer. A corridor that is not in the active
            // connection has no key to pass here.
            ObjectKey key = DgnPersistenceManager.GetInstance().ActiveConnection.GetECObjectKey(Element);
            // whichFeatures crosses the boundary as its integer value, so the enum numbering must
            // stay aligned with what the roadway designer expects.
            object cutPoints = RDManager.Instance.GetXSCutPoints(key, distAlong, leftWidth, rightWidth, leftOffset, (int)whichFeatures, namedSecondaryAlignments);
            // "as" yields null rather than throwing when the result is not an XSCutPoint array, so
            // callers must handle a null return as well as an empty array.
            return cutPoints as XSCutPoint[];
        }

        /// <summary>
        /// Returns the XSCutPointsColletion associated with the corridor.
        /// </summary>
        /// <param name="distAlong">The distance along</param>
        /// <param name="leftWidth">The left width</param>
        /// <param name="rightWidth">The right width</param>
        /// <param name="leftOffset">The left offset</param>
        /// <param name="whichFeatures">The feature options</param>
        /// <returns>The XSCutPoints</returns>
        /// <group>Geometry Model</group>
        public XSCutPoint[] GetXSCutPoints(double distAlong, double leftWidth, double rightWidth, double leftOffset, Alignment.WhichFeatures whichFeatures)
        {
            // Passing null for the secondary alignment names is how this overload asks for no
            // named secondary alignments.
            return GetXSCutPoints(distAlong, leftWidth, rightWidth, leftOffset, whichFeatures, null);
        }

        #endregion

        #region MaximumLeftOffset

        /// <summary>
        /// Gets the maximum left offset for the Corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public unsafe double MaximumLeftOffset
        {
            get
            {
                // The value is read straight from the native corridor on every access, so repeated
                // reads can change if the model changes between them.
                double maximumLeftOffset = Module1.bhi((Bentley.Cif.GeometryModel.SDK.Corridor*) this.m_native);
                // Keeps this wrapper reachable until the native call has returned. Without it, the
                // garbage collector could collect the wrapper while its raw pointer is still in
                // use, because after the pointer is loaded nothing else refers to this.
                GC.KeepAlive(this);
                return maximumLeftOffset;
            }
        }

        #endregion
     
        #region MaximumRightOffset

        /// <summary>
        /// Gets the maximum right offset for the Corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public unsafe double MaximumRightOffset
        {
            get
            {
                // The value is read from the native corridor on every access. The same
                // reachability rule as for the left offset applies.
                double maximumRightOffset = Module1.bhh((Bentley.Cif.GeometryModel.SDK.Corridor*) this.m_native);
                // Must come after the native call so the wrapper cannot be collected while the raw
                // pointer is in use.
                GC.KeepAlive(this);
                return maximumRightOffset;
            }
        }
        #endregion
    
        #region MaximumTemplateHeight

        /// <summary>
        /// Gets the maximum template height for the Corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public unsafe double MaximumTemplateHeight
        {
            get
            {
                // The value is read from the native corridor on every access and is not cached.
                double maximumTemplateHeight = Module1.bhg((Bentley.Cif.GeometryModel.SDK.Corridor*) this.m_native);
                // Must come after the native call so the wrapper cannot be collected while the raw
                // pointer is in use.
                GC.KeepAlive(this);
                return maximumTemplateHeight;
            }
        }
        #endregion

        #region LowestTemplateProfile

        /// <summary>
        /// Gets the Lowest template profile for the Corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public unsafe double LowestTemplateProfile
        {
            get
            {
                // The value is read from the native corridor on every access and is not cached.
                double lowestTemplateProfile = Module1.bhf((Bentley.Cif.GeometryModel.SDK.Corridor*) this.m_native);
                // Must come after the native call so the wrapper cannot be collected while the raw
                // pointer is in use.
                GC.KeepAlive(this);
                return lowestTemplateProfile;
            }
        }
        #endregion  

        #region CorridorType
        /// <summary>
        /// Returns the Corridor Type associated with the Corridor object.
        /// </summary>
        /// <returns>The active Corridor Type associated with the Corridor object.</returns>
        /// <group>Geometry Model</group>
        public unsafe Corridor.CorridorSubType CorridorType
        {
            get
            {
                // The native subtype is read first and converted afterwards, so the keep-alive
                // below covers the whole native access.
                Bentley.Cif.GeometryModel.SDK.Corridor.CorridorSubType subType = Module1.bhe((Bentley.Cif.GeometryModel.SDK.Corridor*) this.m_native);
                GC.KeepAlive(this);
                // The conversion is by numeric value only. The managed values 0, 1 and 2 must keep
                // matching the native enum, or a corridor will report the wrong kind without any
                // error.
                return (Bentley.RalmeNo.GeometryModel.SDK.Corridor.CorridorSubType) subType;
            }
        }
        #endregion  

        #region GetCrossSectionStation

        /// <summary>
        /// Gets a CrossSectionStation.
        /// </summary>
        /// <group>Geometry Model</group>
        public double GetCrossSectionStation(int index)
        {
            // -1.0 is the value returned when there is no key or the designer does not write a
            // station, so it doubles as a "not found" result.
            double station = -1.0;

            // The key comes from the active connection, so the same corridor can yield no key when
            // a different connection is active.
            ObjectKey thisKey = DgnPersistenceManager.GetInstance().ActiveConnection.GetECObjectKey(Element);
            if (null != thisKey)
            {
                // The key is passed as its string form. The station is written only through the
                // ref argument, and any result status of the call is not examined.
                RDManager.Instance.GetActiveStation(index, thisKey.ToString(), ref station);
            }

            return station;
        }
        #endregion

        #region StartDistance Property

        /// <summary>
        /// Gets the start distance of the corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual double StartDistance
        {
            get
            {
                // The base class reports a zero-length corridor. A subtype must override both
                // StartDistance and EndDistance to give a real range.
                return 0;
            }
        }


        #endregion

        #region EndDistance Property

        /// <summary>
        /// Gets the end distance of the corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual double EndDistance
        {
            get
            {
                // Together with StartDistance, this gives a range of 0 to 0 unless a subtype
                // overrides it.
                return 0;
            }
        }


        #endregion

        #region FeatureName

        /// <summary>
        /// Gets or sets the name of the feature.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual string FeatureName
        {
            get
            {
                // The base class returns an empty string, never null.
                return "";
            }
            // The base setter discards the value, so a set followed by a get on the base type
            // still returns an empty string.
            set
            {
                
            }
        }

        #endregion

        #region InsideMesh Property

        /// <summary>
        /// Gets the inside mesh of the corridor.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual CorridorSurface InsideMesh
        {
            get
            {
                // The base class has no mesh and returns null, so callers must check for null
                // before using the result.
                return null;
            }
        }


        #endregion

        #region OutsideMesh Property

        /// <summary>
        /// Gets the outside mesh of the corridor
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual CorridorSurface OutsideMesh
        {
            get
            {
                // The base class returns null here as well, so callers must check for null before
                // using the result.
                return null;
            }
        }

        #endregion
        #region AddTemplateDropAtCrossSectionStation

        /// <summary>
        /// Creates a new instance of the active station at the specified distance along the alignment.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual TemplateDrop _AddTemplateDropAtCrossSectionStation(double activeStation, double activeInterval, Template templ, double activeMinStartTransition, double activeMinStopTransition, string description)
        {
            // This base hook creates nothing and returns null. The public
            // AddTemplateDropAtCrossSectionStation is not virtual, so this hook is the only place
            // a subtype can supply the behavior.
            return null;
        }
        #endregion
        #region AddTemplateDrop
        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual TemplateDrop AddTemplateDrop(DistanceDefinitionInfo distDefinition, double interval, Template templ, double minStartTransition, double minStopTransition, string description)
        {
            // Overload resolution binds this call to the DistanceDefinitionInfo hook, not the
            // DistanceDefinition one. Renaming or removing either parameter type changes which
            // hook runs.
            return _AddTemplateDrop(distDefinition, interval, templ, minStartTransition, minStopTransition, description);
        }

        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual TemplateDrop _AddTemplateDrop(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinition distDefinition, double interval, Template templ, double minStartTransition, double minStopTransition, string description)
        {
            // This base hook returns null. Every public Add method in this class returns whatever
            // its hook returns, so a null result means the subtype did not implement that hook.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual TemplateDrop _AddTemplateDrop(Bentley.RalmeNo.GeometryModel.SDK.TemplateDefinition trmplate, string xmlFragment, double startDistanceAlong, double endDistanceAlong, double interval, double minStartTransition, double minStopTransition, string strDesription)
        {
            // This base hook returns null and does not read the XML fragment or any of the
            // distances.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual TemplateDrop _AddTemplateDrop(TemplateDropParameters parameters)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual TemplateDrop _AddTemplateDrop(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition, double interval, Template templ, double minStartTransition, double minStopTransition, string description)
        {
            // This is the hook reached from the virtual AddTemplateDrop(DistanceDefinitionInfo,
            // ...). A subtype can override either that public method or this hook.
            return null;
        }
        #endregion


        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        public TemplateDrop AddTemplateDrop(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinition distDefinition, double interval, Template templ, double minStartTransition, double minStopTransition, string description)
        {
            // This public method is not virtual, so a subtype changes its behavior only by
            // overriding the DistanceDefinition hook.
            return _AddTemplateDrop(distDefinition, interval, templ, minStartTransition, minStopTransition, description);
        }

        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        public TemplateDrop AddTemplateDrop(TemplateDefinition trmplate, string xmlFragment, double startDistanceAlong, double endDistanceAlong, double interval, double minStartTransition, double minStopTransition, string strDesription)
        {
            // This public method is not virtual. It forwards every argument to the hook unchanged,
            // in the same order, so the start and end distances are not validated here.
            return _AddTemplateDrop(trmplate, xmlFragment, startDistanceAlong, endDistanceAlong, interval, minStartTransition, minStopTransition, strDesription);
        }

        /// <summary>
        /// Creates a new instance of the TemplateDrop element.
        /// </summary>
        /// <group>Geometry Model</group>
        public TemplateDrop AddTemplateDrop(TemplateDropParameters parameters)
        {
            // This public method is not virtual, and the parameters object is passed through
            // without a null check.
            return _AddTemplateDrop(parameters);
        }
        /// <summary>
        /// Creates a new instance of the active station at the specified distance along the alignment.
        /// </summary>
        /// <group>Geometry Model</group>
        public TemplateDrop AddTemplateDropAtCrossSectionStation(double activeStation,double activeInterval,Template templ,double activeMinStartTransition,double activeMinStopTransition,string description)
        {
            // This public method is not virtual. All six arguments go to the hook unchanged.
            return _AddTemplateDropAtCrossSectionStation(activeStation, activeInterval, templ, activeMinStartTransition, activeMinStopTransition, description);
        }

        #region AddTransition
        /// <summary>
        /// Creates a new instance of the Transition element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual Transition _AddTransition(TemplateDrop startTD, TemplateDrop endTD, string description)
        {
            // This base hook returns null. Neither the start nor the end drop is checked here.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the Transition element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual Transition _AddTransition(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinition distDefinition, double interval, Template startTemplate, Template stopTemplate, string description)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the Transition element.
        /// </summary>
        /// <group>Geometry Model</group>
        public Transition AddTransition(TemplateDrop startTD, TemplateDrop endTD, string description)
        {
            // This public method is not virtual, so transition creation can only be customized
            // through the hook.
            return _AddTransition(startTD, endTD, description);
        }

        /// <summary>
        /// Creates a new instance of the Transition element.
        /// </summary>
        /// <group>Geometry Model</group>
        public Transition AddTransition(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinition distDefinition, double interval, Template startTemplate, Template stopTemplate, string description)
        {
            // This public method is not virtual and forwards all arguments to the hook unchanged.
            return _AddTransition(distDefinition, interval, startTemplate, stopTemplate, description);
        }

        #endregion

        #region AddKeyStation

        /// <summary>
        /// Creates a new instance of the Keystation element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual KeyStation _AddKeyStation(double distanceAlong)
        {
            // This base hook returns null, so the base class never creates key stations.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the Keystation element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual KeyStation AddKeyStation(double distanceAlong)
        {
            // The distance is forwarded without a range check against StartDistance or
            // EndDistance.
            return _AddKeyStation(distanceAlong);
        }
        #endregion

        #region AddPointControl Methods

        /// <summary>
        /// Creates a new instance of the PointControl element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual PointControl _AddPointControl(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the PointControl element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual PointControl AddPointControl(DistanceDefinitionInfo distDefinition)
        {
            return _AddPointControl(distDefinition);
        }

        /// <summary>
        /// Creates a new instance of the PointControl element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual PointControl _AddPointControl(PointControlParameter pointCtrParameter)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the PointControl element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual PointControl AddPointControl(PointControlParameter pointCtrParameter)
        {
            return _AddPointControl(pointCtrParameter);
        }

        #endregion

        #region AddParametricConstraint

        /// <summary>
        /// Creates a new instance of the ParametricConstraint element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual ParametricConstraint _AddParametricConstraint(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition, string label, ParametricConstraintType type, double startValue, double stopValue)
        {
            // This base hook returns null. The start and stop values are not compared with each
            // other here.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the ParametricConstraint element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual ParametricConstraint AddParametricConstraint(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition, string label, ParametricConstraintType type, double startValue, double stopValue)
        {
            return _AddParametricConstraint(distDefinition, label, type, startValue, stopValue);
        }

        /// <summary>
        /// Creates a new instance of the ParametricConstraint element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual ParametricConstraint _AddParametricConstraint(ParametricConstraintParameter paramConstParameter)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the ParametricConstraint element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual ParametricConstraint AddParametricConstraint(ParametricConstraintParameter paramConstParameter)
        {
            return _AddParametricConstraint(paramConstParameter);
        }

        #endregion

        #region AddCurveWidening

        /// <summary>
        /// Creates a new instance of the CurveWidening element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual CurveWidening _AddCurveWidening(Bentley.RalmeNo.GeometryModel.SDK.DistanceDefinitionInfo distDefinition)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the CurveWidening element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual CurveWidening AddCurveWidening(DistanceDefinitionInfo distDefinition)
        {
            return _AddCurveWidening(distDefinition);
        }

        /// <summary>
        /// Creates a new instance of the CurveWidening element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual CurveWidening _AddCurveWidening(CurveWideningParameter curveWideningParameter)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the CurveWidening element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual CurveWidening AddCurveWidening(CurveWideningParameter curveWideningParameter)
        {
            return _AddCurveWidening(curveWideningParameter);
        }

        #endregion

        #region AddBooleanClippingWithMeshSurface

        /// <summary>
        /// Adds in the mesh surface. This boolean clipping is same as the regular boolean clipping. This API can be used only for clipping the corridors with mesh surfaces.
        /// </summary>
        /// <param name="surfaceEntities">The surface entities</param>
        /// <param name="surfaceNames">The surface names</param>
        /// <param name="isReverses">The isReverse(faces) parameters</param>
        /// <group>Geometry Model</group>
        protected virtual void _AddBooleanClippingWithMeshSurface(List<CorridorSurface> surfaceEntities, List<string> surfaceNames, List<bool> isReverses)
        {

        }

        /// <summary>
        /// Adds in the mesh surface. This boolean clipping is same as the regular boolean clipping. This API can be used only for clipping the corridors with mesh surfaces.
        /// </summary>
        /// <param name="surfaceEntities">The surface entities</param>
        /// <param name="surfaceNames">The surface names</param>
        /// <param name="isReverses">The isReverse(faces) parameters</param>
        /// <group>Geometry Model</group>
        public virtual void AddBooleanClippingWithMeshSurface(List<CorridorSurface> surfaceEntities, List<string> surfaceNames, List<bool> isReverses)
        {
            // The three lists are forwarded without checking that they have equal lengths. The
            // base hook does nothing with them.
            _AddBooleanClippingWithMeshSurface(surfaceEntities, surfaceNames, isReverses);
        }

        #endregion

        #region AddEndConditionException

        /// <summary>
        /// Creates a new instance of the EndConditionException element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual EndConditionException _AddEndConditionException(EndConditionExceptionParameter endConditionExceptionParameter)
        {
            // This base hook returns null.
            return null;
        }

        /// <summary>
        /// Creates a new instance of the EndConditionException element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual EndConditionException AddEndConditionException(EndConditionExceptionParameter endConditionExceptionParameter)
        {
            return _AddEndConditionException(endConditionExceptionParameter);
        }

        #endregion

        #region RemoveParametricConstraint

        /// <summary>
        /// Removes a ParametricConstraint object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveParametricConstraint(ParametricConstraint parametricConstraint)
        {

        }

        /// <summary>
        /// Removes a ParametricConstraint object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemoveParametricConstraint(ParametricConstraint parametricConstraint)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemoveParametricConstraint(parametricConstraint);
        }

        #endregion

        #region RemovePointControl

        /// <summary>
        /// Removes a PointControl object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemovePointControl(PointControl pointControl)
        {

        }

        /// <summary>
        /// Removes a PointControl object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemovePointControl(PointControl pointControl)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemovePointControl(pointControl);
        }

        #endregion
        #region RemoveTransition

        /// <summary>
        /// Removes a transition in a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveTransition(RalmeNo.GeometryModel.SDK.Transition transition)
        {

        }

        /// <summary>
        /// Removes a transition in a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemoveTransition(RalmeNo.GeometryModel.SDK.Transition transition)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemoveTransition(transition);
        }

        #endregion
        #region RemoveTemplateDrop

        /// <summary>
        /// Removes a templatedrop in a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveTemplateDrop(RalmeNo.GeometryModel.SDK.TemplateDrop templateDrop)
        {

        }

        /// <summary>
        /// Removes a templatedrop in a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public void RemoveTemplateDrop(RalmeNo.GeometryModel.SDK.TemplateDrop templateDrop)
        {
            // This public method is not virtual. Only the hook can be overridden to change what
            // removal does.
            _RemoveTemplateDrop(templateDrop);
        }

        #endregion
        #region SetCrossSectionStation

        /// <summary>
        /// Sets the CrossSectionStation
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _SetCrossSectionStation(int index, Double station)
        {

        }

        /// <summary>
        /// Sets the CrossSectionStation
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void SetCrossSectionStation(int index, Double station)
        {
            // The base hook does nothing, so a later GetCrossSectionStation does not reflect a
            // value set through the base class.
            _SetCrossSectionStation(index, station);
        }

        #endregion

        #region AddEndConditionExceptions
        /// <summary>
        /// AddEndConditionExceptions()
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual EndConditionException _AddEndConditionExceptions(DistanceDefinitionInfo distDefinition, string label, EndConditionExceptionsMode mode)
        {
            // This base hook returns null.
            return null;
        }
        /// <summary>
        /// AddEndConditionExceptions()
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual EndConditionException AddEndConditionExceptions(DistanceDefinitionInfo distDefinition, string label, EndConditionExceptionsMode mode)
        {
            // The mode is forwarded unchanged to the hook.
            return _AddEndConditionExceptions(distDefinition, label, mode);
        }
        #endregion;

        #region AddKeyStationEX Methods

        /// <summary>
        /// Creates a new instance of the KeyStationEx element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual KeyStation _AddKeyStationEx(double distance)
        {
            // This base hook returns null.
            return null;
        }
        /// <summary>
        /// Creates a new instance of the KeyStationEx element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual KeyStation AddKeyStationEx(double distance)
        {
            // This forwards to a hook separate from _AddKeyStation, so a subtype that overrides
            // only one of the two still gets null from the other.
            return _AddKeyStationEx(distance);
        }

        #endregion;

        #region AddSecondaryAlignment

        /// <summary>
        /// Adds a SecondaryAlignment
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual SecondaryAlignment _AddSecondaryAlignment(DistanceDefinitionInfo distDefinition, Alignment alignment, double startOffset, double endOffset)
        {
            // This base hook returns null. The start and end offsets are not checked here.
            return null;
        }
        /// <summary>
        /// Adds a SecondaryAlignment.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual SecondaryAlignment AddSecondaryAlignment(DistanceDefinitionInfo distDefinition, Alignment alignment, double startOffset, double endOffset)
        {
            // The alignment and the distance definition are forwarded without null checks.
            return _AddSecondaryAlignment(distDefinition, alignment, startOffset, endOffset);
        }

        #endregion

        #region RemoveCurveWidening
        /// <summary>
        /// Removes an CurveWidening object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveCurveWidening(CurveWidening curveWidening)
        {

        }

        /// <summary>
        /// Removes an CurveWidening object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemoveCurveWidening(CurveWidening curveWidening)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemoveCurveWidening(curveWidening);
        }
        #endregion

        #region RemoveEndConditExceptionsions

        /// <summary>
        /// Removes an EndConditionException object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveEndConditionExceptions(EndConditionException endConditionException)
        {

        }

        /// <summary>
        /// Removes an EndConditionException object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemoveEndConditionExceptions(EndConditionException endConditionException)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemoveEndConditionExceptions(endConditionException);
        }
        #endregion

        #region RemoveKeyStation

        /// <summary>
        /// Removes an KeyStation object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveKeyStation(KeyStation keyStation)
        {

        }

        /// <summary>
        /// Removes an KeyStation object from a Corridor element.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemoveKeyStation(KeyStation keyStation)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemoveKeyStation(keyStation);
        }
        #endregion

        #region RemoveSecondaryAlignment
        /// <summary>
        /// Removes a SecondaryAlignment.
        /// </summary>
        /// <group>Geometry Model</group>
        protected virtual void _RemoveSecondaryAlignment(SecondaryAlignment secondaryAlignment)
        {

        }

        /// <summary>
        /// Removes a SecondaryAlignment.
        /// </summary>
        /// <group>Geometry Model</group>
        public virtual void RemoveSecondaryAlignment(SecondaryAlignment secondaryAlignment)
        {
            // The base hook does nothing, so removal has no effect unless a subtype overrides it.
            _RemoveSecondaryAlignment(secondaryAlignment);
        }
        #endregion

        /// <summary>
        /// Persistent element affecting feature constructor taking in a raw pointer
        /// </summary>
        /// <group>Geometry Model</group>
        protected internal unsafe Corridor( Bentley.Cif.GeometryModel.SDK.Corridor* native) : base((Bentley.Cif.SDK.ConsensusItem*) native)
        {
        }
    }


}

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// This adds no behavior of its own. It exists so that a native collection pointer can be
    /// wrapped by NativeCollection.
    /// </summary>
    class CorridorAdaptor: NativeCollection
    {
        /// <summary>
        /// The pointer goes to the base class, which treats null as an empty collection.
        /// </summary>
        public unsafe CorridorAdaptor(Bentley.Cif.SDK.ko* col) : base(col)
        {

        }
    }
}
