using Bentley.RalmeNo;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using System;
using System.Collections;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// EntryKeys used for persisting data belonging to ComplexSlopeRule instances.
    /// </summary>
    public partial class ProfileByProjectingLinEnt3dComplexSlopeRule
    {
        ///<summary>
        /// The Keys of the rule's Entries.
        /// </summary>
        public enum EntryTag : Int32
        {
            /// <summary>
            /// These numbers are the persisted keys of the rule's entries, so changing one stops
            /// stored data from matching its entry.
            /// </summary>
            OffsetHeight                                               = 8, // DeltaZEntry
            ArcLength1                                                 = 9, // DistanceEntry
            ArcLength2                                                 = 10, // DistanceEntry
            DesignSpeed                                                = 11, // VelocityEntry
            StartCrossfall                                             = 12, // SlopeEntry
            StartVerticalOffset                                        = 13, // DeltaZEntry
            EndCrossfall                                               = 14, // SlopeEntry
            EndVerticalOffset                                          = 15, // DeltaZEntry
        }
        /// <summary>
        /// EntryKeys corresponding to the Mandatory KeyedReferenceEntities.
        /// </summary>
        enum ReferenceTag :Int32
        {
            /// <summary>
            /// Keys for the referenced entities. ThirdLinearEntity3d is only added when a third
            /// entity is supplied, so its getter can return null.
            /// </summary>
            ReferenceLinearEntity3d                                     = 3,
            SubsidiaryLinearEntity3d                                    = 4,
            ThirdLinearEntity3d                                         = 5
        }
    }   // ComplexSlopeRule 


}

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// A Simple Rule for drawing something as a Profile by projecting 
    /// an arbitrary line string along a projection line.
    /// </summary>
    public partial class ProfileByProjectingLinEnt3dComplexSlopeRule : BaseProfileByProjectingLineEnt3dRule
    {
        #region Private Fields

        /// <summary>
        /// Constant is the style until a constructor or the SlopeStyle setter replaces it.
        /// </summary>
        private OptionEntry<ComplexSlopeStyle> m_slopeStyle = new OptionEntry<ComplexSlopeStyle>(ComplexSlopeStyle.Constant);
        private IObjectHolder m_variableSlopeSetEntityHolder = new ObjectHolder();
        /// <summary>
        /// This is a plain field, not a persisted entry. It stays VerticalOffset until
        /// SetSlopeOffset changes it.
        /// </summary>
        private OptionEntry<SlopeDefinitionMethod> m_slopeMethod = new OptionEntry<SlopeDefinitionMethod>(SlopeDefinitionMethod.VerticalOffset);

        #endregion Private Fields

        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        protected ProfileByProjectingLinEnt3dComplexSlopeRule() { }

        /// <summary>
        ///  Factory Constructor, used by the Entity Factory to build a Entity while
        ///  suppressing notification. This method is required for Entity Factory support.
        /// </summary>
        internal static ProfileByProjectingLinEnt3dComplexSlopeRule Create() { return new ProfileByProjectingLinEnt3dComplexSlopeRule(); }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="civilModel">Civil Model of creation.</param>
        /// <param name="referenceLinearEntity3d">Linear Entity whose profile defines the 'reference profile'
        ///     used to compute the crossfall/vertical offset at projection points.</param>
        /// <param name="subsidiaryLinearEntity3d">Linear Entity whose geometry is used to compute the local tangent at each projection point.</param>
        /// <param name="thirdLinearEntity3d">Linear Entity used to compute the local longitudinal slope, required only when the selected SlopeStyle is SuperElevation.</param>
        /// <param name="targetLinearEntity2d">Target in plan space upon which the rule will project.</param>
        /// <param name="offsetDefinition">Start and end crossfalls or vertical offsets; if null the SlopeDefinitionMethod is set to Spline.</param>
        /// <param name="deltaz"> Any additional vertical offset that should be applied.</param>
        /// <param name="slopeStyle">Method for computing the slope at each projection, i.e. linear, biquadratic, etc.</param>
        /// <param name="factory">Contructs base geometry when required.</param>  
        /// <param name="pointSelectionOnTarget">Specifies how projection points are selected on the target.</param>
        /// <param name="profileAdjustment">Specifies the adjustment applied to the resulting profile.</param>
        /// <param name="distanceDefinition">Specifies if the distance entries are horizontal or along slope distances.</param>  
        /// 
        public ProfileByProjectingLinEnt3dComplexSlopeRule(CivilModel civilModel,
                                              LinearEntity3d referenceLinearEntity3d,
                                              LinearEntity3d subsidiaryLinearEntity3d,
                                              LinearEntity3d thirdLinearEntity3d,
                                              LinearEntity2d targetLinearEntity2d,
                                              SlopeOffsetDefinition offsetDefinition,
                                              DeltaZEntry deltaz,
                                              OptionEntry<ComplexSlopeStyle> slopeStyle,
                                              OptionEntry<PointSelectionOption> pointSelectionOnTarget,
                                              OptionEntry<ProfileAdjustment> profileAdjustment,
                                              DistanceDefinition distanceDefinition,
                                              BaseProfileEntityFactory factory)
            : base(civilModel, targetLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            // References, entries and style are all set before CreateGeometry, so the geometry is
            // built from the complete input.
            AddMandatoryReferenceEntity        ((UInt32) ReferenceTag.ReferenceLinearEntity3d,             referenceLinearEntity3d);
            AddMandatoryReferenceEntity        ((UInt32) ReferenceTag.SubsidiaryLinearEntity3d,            subsidiaryLinearEntity3d);            
            // Without a third entity, the Spline style yields no profile, and Extension measures
            // from a zero point.
            if (thirdLinearEntity3d != null) { AddMandatoryReferenceEntity((UInt32) ReferenceTag.ThirdLinearEntity3d, thirdLinearEntity3d); }

            // A null offsetDefinition switches SlopeMethod to Spline and adds no start or end
            // entries.
            SetSlopeOffset(offsetDefinition);  
            m_slopeStyle     = slopeStyle;

            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Constructor for complex horizontal slope rule with arc lengths
        /// </summary>
        /// <param name="civilModel">Civil Model of creation.</param>
        /// <param name="referenceLinearEntity3d">Linear Entity whose profile defines the 'reference profile'
        ///     used to compute the crossfall/vertical offset at projection points.</param>
        /// <param name="subsidiaryLinearEntity3d">Linear Entity whose geometry is used to compute the local tangent at each projection point.</param>
        /// <param name="thirdLinearEntity3d">Linear Entity used to compute the local longitudinal slope, required only when the selected SlopeStyle is SuperElevation.</param>
        /// <param name="targetLinearEntity2d">Target in plan space upon which the rule will project.</param>
        /// <param name="offsetDefinition">Start and end crossfalls or vertical offsets; if null the SlopeDefinitionMethod is set to Spline.</param>
        /// <param name="deltaz"> Any additional vertical offset that should be applied.</param>
        /// <param name="arcLength1">Arc length at the start of the transition.</param>
        /// <param name="arcLength2">Arc length at the end of the transition.</param>
        /// <param name="slopeStyle">Method for computing the slope at each projection, i.e. linear, biquadratic, etc.</param>
        /// <param name="factory">Contructs base geometry when required.</param>
        /// <param name="pointSelectionOnTarget">Specifies how projection points are selected on the target.</param>
        /// <param name="profileAdjustment">Specifies the adjustment applied to the resulting profile.</param>
        /// <param name="distanceDefinition">Specifies if the distance entries are horizontal or along slope distances.</param>     
        public ProfileByProjectingLinEnt3dComplexSlopeRule(CivilModel civilModel,
                                              LinearEntity3d referenceLinearEntity3d,
                                              LinearEntity3d subsidiaryLinearEntity3d,
                                              LinearEntity3d thirdLinearEntity3d,
                                              LinearEntity2d targetLinearEntity2d,
                                              SlopeOffsetDefinition offsetDefinition,
                                              DeltaZEntry deltaz,
                                              DistanceEntry arcLength1,
                                              DistanceEntry arcLength2,
                                              OptionEntry<ComplexSlopeStyle> slopeStyle,
                                              OptionEntry<PointSelectionOption> pointSelectionOnTarget,
                                              OptionEntry<ProfileAdjustment> profileAdjustment,
                                              DistanceDefinition distanceDefinition,
                                              BaseProfileEntityFactory factory)
            : base(civilModel, targetLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            AddMandatoryReferenceEntity((UInt32)ReferenceTag.ReferenceLinearEntity3d,             referenceLinearEntity3d);
            AddMandatoryReferenceEntity((UInt32)ReferenceTag.SubsidiaryLinearEntity3d,            subsidiaryLinearEntity3d);            
            if (thirdLinearEntity3d != null) { AddMandatoryReferenceEntity((UInt32)ReferenceTag.ThirdLinearEntity3d, thirdLinearEntity3d); }

            // The arc lengths are read only by the ReverseCircular style.
            AddEntry((uint)EntryTag.ArcLength1, arcLength1);
            AddEntry((uint)EntryTag.ArcLength2, arcLength2);
            SetSlopeOffset(offsetDefinition);
            m_slopeStyle = slopeStyle;

            CreateGeometry(factory, false);
        }

        /// <summary>
        /// Constructor for complex slope rule with design speed
        /// </summary>
        /// <param name="civilModel">Civil Model of creation.</param>
        /// <param name="referenceLinearEntity3d">Linear Entity whose profile defines the 'reference profile'
        ///     used to compute the crossfall/vertical offset at projection points.</param>
        /// <param name="subsidiaryLinearEntity3d">Linear Entity whose geometry is used to compute the local tangent at each projection point.</param>
        /// <param name="thirdLinearEntity3d">Linear Entity used to compute the local longitudinal slope, required only when the selected SlopeStyle is SuperElevation.</param>
        /// <param name="targetLinearEntity2d">Target in plan space upon which the rule will project.</param>
        /// <param name="offsetDefinition">Start and end crossfalls or vertical offsets; if null the SlopeDefinitionMethod is set to Spline.</param>
        /// <param name="deltaz"> Any additional vertical offset that should be applied.</param>
        /// <param name="designSpeed">Design speed for computing super elevation.</param>
        /// <param name="slopeStyle">Method for computing the slope at each projection, i.e. linear, biquadratic, etc.</param>
        /// <param name="factory">Contructs base geometry when required.</param>
        /// <param name="pointSelectionOnTarget">Specifies how projection points are selected on the target.</param>
        /// <param name="profileAdjustment">Specifies the adjustment applied to the resulting profile.</param>
        /// <param name="distanceDefinition">Specifies if the distance entries are horizontal or along slope distances.</param> 
        public ProfileByProjectingLinEnt3dComplexSlopeRule(CivilModel civilModel,
                                              LinearEntity3d referenceLinearEntity3d,
                                              LinearEntity3d subsidiaryLinearEntity3d,
                                              LinearEntity3d thirdLinearEntity3d,
                                              LinearEntity2d targetLinearEntity2d,
                                              SlopeOffsetDefinition offsetDefinition,
                                              DeltaZEntry deltaz,
                                              VelocityEntry designSpeed,
                                              OptionEntry<ComplexSlopeStyle> slopeStyle,
                                              OptionEntry<PointSelectionOption> pointSelectionOnTarget,
                                              OptionEntry<ProfileAdjustment> profileAdjustment,
                                              DistanceDefinition distanceDefinition,
                                              BaseProfileEntityFactory factory)
            : base(civilModel, targetLinearEntity2d, pointSelectionOnTarget, profileAdjustment, deltaz, distanceDefinition)
        {
            AddMandatoryReferenceEntity((UInt32)ReferenceTag.ReferenceLinearEntity3d,             referenceLinearEntity3d);
            AddMandatoryReferenceEntity((UInt32)ReferenceTag.SubsidiaryLinearEntity3d,            subsidiaryLinearEntity3d);            
            if (thirdLinearEntity3d != null) { AddMandatoryReferenceEntity((UInt32)ReferenceTag.ThirdLinearEntity3d, thirdLinearEntity3d); }

            // Design speed is read only by the SuperElevation style.
            AddEntry((uint)EntryTag.DesignSpeed,  designSpeed);
            SetSlopeOffset(offsetDefinition);
            m_slopeStyle  = slopeStyle;

            CreateGeometry(factory, false);
        }

        #endregion Constructor

        #region Public Properties
        /// <summary>
        /// First end crossfall slope, required when the selected SlopeDefinitionMethod is Crossfall.
        /// </summary>
        public SlopeEntry StartCrossfall 
        { 
            get
            {  
                // This returns null until SetSlopeOffset adds the crossfall pair. Only the pair
                // that matches the offset method is ever added.
                return (SlopeEntry)GetEntry((UInt32)EntryTag.StartCrossfall);
            } 
        }

        /// <summary>
        /// Second end crossfall slope, required when the selected SlopeDefinitionMethod is Crossfall.
        /// </summary>
        public SlopeEntry EndCrossfall
        {
            get
            {
                return (SlopeEntry)GetEntry((UInt32)EntryTag.EndCrossfall);
            }
        }

        /// <summary>
        ///  First end vertical offset, required when the selected SlopeDefinitionMethod is VerticalOffset.
        /// </summary>
        public DeltaZEntry StartVerticalOffset 
        { 
            get
            {  
                // This returns null unless SetSlopeOffset was given a VerticalOffset definition.
                return (DeltaZEntry)GetEntry((UInt32)EntryTag.StartVerticalOffset);
            } 
        }
        
        /// <summary>
        /// Second end vertical offset, required when the selected SlopeDefinitionMethod is VerticalOffset.
        /// </summary>
        public DeltaZEntry EndVerticalOffset 
        {
            get
            {  
                return (DeltaZEntry)GetEntry((UInt32)EntryTag.EndVerticalOffset);
            } 
        }

        /// <summary>
        /// Slope definition method, either Crossfall or VerticalOffset.
        /// </summary>
        public OptionEntry<SlopeDefinitionMethod> SlopeMethod
        {
            get
            { 
                // ConstructTarget branches on this value, and CheckIntegrity uses it to decide
                // which pair of entries must exist.
                return m_slopeMethod;
            }
            set 
            { 
                m_slopeMethod = value; 
            }
        }

        /// <summary>
        /// Radius from Start of Project at which to start arc for computing slopes
        /// </summary>
        public DistanceEntry ArcLength1
        {
            get 
            {
                // This is null unless the arc-length constructor was used.
                return (DistanceEntry)GetEntry((UInt32)EntryTag.ArcLength1);
            }        
        }

        /// <summary>
        /// Radius from End of project at which to start curved arc for computing slopes
        /// </summary>
        public DistanceEntry ArcLength2
        {
            get 
            {
                return (DistanceEntry)GetEntry((UInt32)EntryTag.ArcLength2);
            }        
        }

        /// <summary>
        /// Design speed for computing super elevation.
        /// </summary>
        public VelocityEntry DesignSpeed
        {
            get 
            {
                // This is null unless the design-speed constructor was used.
                return (VelocityEntry)GetEntry((UInt32)EntryTag.DesignSpeed);
            }        
        }

        /// <summary>
        /// Method for computing the slope at each projection, i.e. linear, biquadratic, etc.
        /// Set to <see cref="Bentley.RalmeNo.GeometryModel.ComplexSlopeStyle.Constant">Constant</see>
        /// if not specified during creation.
        /// </summary>
        public OptionEntry<ComplexSlopeStyle> SlopeStyle
        {
            get { return m_slopeStyle; }
            set { m_slopeStyle = value; }
        }

        /// <summary>
        /// Reference Linear Entity whose profile defines the 'reference profile'.
        /// </summary>
        public LinearEntity3d ToProjectReferenceLinearEntity3d
        {
            get
            {
                return GetReferenceEntity<LinearEntity3d>((UInt32)ReferenceTag.ReferenceLinearEntity3d);
            }
        }

        /// <summary>
        /// Featurized entity being projected.
        /// </summary>
        public override FeaturizedEntity ToProjectFeaturizedEntity
        {
            get
            {
                // The featurized entity is the reference 3D entity, read without any parent
                // lookup.
                return ToProjectReferenceLinearEntity3dDirect;
            }
        }

        /// <summary>
        /// Subsidiary Linear Entity used to compute the local tangent at each projection point.
        /// </summary>
        public LinearEntity3d ToProjectSubsidiaryLinearEntity3d
        {
            get
            {
                return GetReferenceEntity<LinearEntity3d>((UInt32)ReferenceTag.SubsidiaryLinearEntity3d);
            }
        }

        /// <summary>
        /// Third Linear Entity used to compute the local longitudinal slope.
        /// </summary>
        public LinearEntity3d ToUseLinearEntity3d
        {
            get
            {
                return GetReferenceEntity<LinearEntity3d>((UInt32)ReferenceTag.ThirdLinearEntity3d);
            }
        }
        #endregion Public Properties


        #region Protected Properties

        /// <summary>
        /// LinearEntity2dInPlan Parent. 
        /// </summary>
        protected override LinearEntity2dInPlan ToProjectReferenceLinearEntity2dParentLinearEntity2dInPlanDirect 
        {
            get
            {
                LinearEntity3d local3d = this.ToProjectReferenceLinearEntity3dDirect;

                // There is no plan parent without a reference entity, so null is returned.
                if (local3d != null) { return local3d.ParentActiveLinearEntity2dInPlan; }

                return null; 
            }
        }

        /// <summary>
        /// Reference Linear Entity, read directly.
        /// </summary>
        protected override LinearEntity3d ToProjectReferenceLinearEntity3dDirect
        {
            get
            {
                return GetReferenceEntity<LinearEntity3d>((UInt32)ReferenceTag.ReferenceLinearEntity3d);
            }
        }

        /// <summary>
        /// LinearEntity2dInPlan Parent of the subsidiary Linear Entity.
        /// </summary>
        private LinearEntity2dInPlan ToProjectSubsidiaryLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                LinearEntity3d local3d = ToProjectSubsidiaryLinearEntity3d;

                if (local3d != null) { return local3d.ParentActiveLinearEntity2dInPlan; }

                return null;
            }
        }

        /// <summary>
        /// LinearEntity2dInPlan Parent of the reference Linear Entity.
        /// </summary>
        internal override LinearEntity2dInPlan ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                LinearEntity3d local3d = ToProjectReferenceLinearEntity3dDirect;

                if (local3d != null) { return local3d.ParentActiveLinearEntity2dInPlan; }

                return null;
            }
        }

        /// <summary>
        /// LinearEntity2dInPlan Parent of the third Linear Entity.
        /// </summary>
        private LinearEntity2dInPlan ToUseLinearEntity3dParentLinearEntity2dInPlan
        {
            get
            {
                LinearEntity3d local3d = ToUseLinearEntity3d;

                if (local3d != null) { return local3d.ParentActiveLinearEntity2dInPlan; }

                return null;
            }
        }

        /// <summary>
        /// The target is not a representation of the projected element.
        /// </summary>
        protected override bool TargetIsRepresentationOfProjectedElement
        {
            get
            {
                // Returning false tells the base rule that the target is independent geometry and
                // not a copy of the projected element.
                return false;
            }
        }
       
        /// <summary>
        /// Method that forces Profile Element recomputation by an external process.
        /// </summary>
        /// <param name="closedPlanGeometry"> If true, the Plan geometry is closed in the direction of traversal, projecting
        ///                                  back on to itself. The trajectory distance interval can also be used.</param>
        /// <param name="profileSpaceRange">Range for computing projection.</param>
        /// <returns>The constructed profile element.</returns>
        protected override ProfileElement ConstructTarget(Boolean closedPlanGeometry, Double profileSpaceRange)
        {  

            LinearPointProjectionResult result = null;
            LinearPointCollection line = null;
            LinearElement subLinearElement2dInPlan = null;
            ProfileElement refProfileElement = null;
            ProfileElement subsidiaryProfileElement = null;
            ProfileElement useProfileElement = null;

            Double m = 0;
            Double n = 0;
            Double o = 0;
            Double p = 0;
            // Start and end distances may come in either order. For example, 100 and 40 give dd =
            // 60.
            Double x1 = StartDistance.Value;
            Double xn = EndDistance.Value;
            Double dd = Math.Abs(xn - x1);

            Boolean nonDecreasing = false;
            // This is true when the start lies beyond the end. It is used only to pick the lower
            // and upper bounds below.
            if (x1 > xn) { nonDecreasing = true; }
            
            if (this.ToProjectReferenceLinearEntity3dDirect != null)
            {
                line = this.ToProjectReferenceLinearEntity3dBaseGeometry.GetLinearPointCollectionFromLineString(Helpers.DefaultPointToPointTolerance);
                subLinearElement2dInPlan = this.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.BaseGeometry;
                refProfileElement = this.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveProfileGeometry;
            }

            if (this.ToProjectSubsidiaryLinearEntity3d != null)
            {
                LinearElement local1 = this.ToProjectSubsidiaryLinearEntity3d.ParentActiveLinearEntity2dInPlan.BaseGeometry;
                subsidiaryProfileElement = this.ToProjectSubsidiaryLinearEntity3dParentLinearEntity2dInPlan.ActiveProfileGeometry;
                // Without a plan base geometry or an active profile for the subsidiary entity, no
                // target can be built.
                if (local1 == null || subsidiaryProfileElement == null) { return null; } 
            }
     
            if (this.ToUseLinearEntity3d != null)
            { 
                LinearElement local2 = this.ToUseLinearEntity3d.ParentActiveLinearEntity2dInPlan.BaseGeometry;
                useProfileElement = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveProfileGeometry;
                // The same applies to the third entity when it is present.
                if (local2 == null || useProfileElement == null) { return null; } 
            }

            line.GetVertices();
           
            Double minimumProfileSpaceRange = 9999999999;
            Double maximumProfileSpaceRange = 0;    
            Double aaa = x1, bbb = xn;
            // The bounds are ordered whatever the direction. Both x1 = 40, xn = 100 and x1 = 100,
            // xn = 40 give the range 40..100.
            if (!nonDecreasing) { if (aaa < minimumProfileSpaceRange) { minimumProfileSpaceRange = aaa; } } else { if (bbb < minimumProfileSpaceRange) { minimumProfileSpaceRange = bbb; } }
	        if (!nonDecreasing) { if (bbb > maximumProfileSpaceRange) { maximumProfileSpaceRange = bbb; } } else { if (aaa > maximumProfileSpaceRange) { maximumProfileSpaceRange = aaa; } }
            
            // Points at both bound distances get their Z from the reference profile. Inserting
            // them makes the line reach the full range before it is trimmed to it.
            DPoint3d casPoint = subLinearElement2dInPlan.GetPointAtDistanceOffset(aaa, 0).Coordinates;
            casPoint.Z = refProfileElement.GetYAtX(aaa);
            DPoint3d casPoint2 = subLinearElement2dInPlan.GetPointAtDistanceOffset(bbb, 0).Coordinates;
            casPoint2.Z = refProfileElement.GetYAtX(bbb);
            
            line.InsertPoint(casPoint, false);
            line.InsertPoint(casPoint2, false);
            line.SetRangeByDistances(minimumProfileSpaceRange, maximumProfileSpaceRange);
    
            // The target points are selected on this rule's reference geometry with zero start and
            // end offsets.
            LinearPointCollection onPointCollection = this.ReferenceGeometry.GetLinearPointCollectionBySelection(this.ElementPointSelectionOption.Value, 0.0, 0.0, Helpers.DefaultCurveStroking, Helpers.DefaultPointToPointTolerance);

            // Project the selected target points onto the reference line.
            if (this.ElementPointSelectionOption.Value == PointSelectionOption.ExactPoints)
            {
                // Only ExactPoints copies the linear system back onto the projected points.
                result = line.Project(onPointCollection, ProjectionBackOption.CopyLinearSystem, true, ComparisonHelpers.DISTANCE_TOLERANCE);
            }
            else
            {
                result = line.Project(onPointCollection, ProjectionBackOption.None, true, ComparisonHelpers.DISTANCE_TOLERANCE);
            }

            ProfiledElement pe = this.ToProjectReferenceLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement;
            // The reference plan element takes its Z from the points projected onto the line.
            pe.SetPointsZ(result.PointOnThis);
            
            Int32 newlyCreatedElementsCurrentVertex = 0;
            // The two enumerators walk in step, one over points on the line and one over projected
            // points. The loop ends when either one runs out.
            System.Collections.IEnumerator originalVerticesEnum = result.PointOnThis.GetEnumerator();
            System.Collections.IEnumerator newlyCreatedElementsDerivedPointsEnum = result.PointOnProjected.GetEnumerator();

            Double aa = 0;
            Double bb = 0;

            // The Spline style builds one cubic from the third entity's profile. Without that
            // entity, there is no profile.
            if (m_slopeStyle.Value == ComplexSlopeStyle.Spline)
            {
                if (ToUseLinearEntity3d != null)
                {
                    DPoint3d pt1 = subLinearElement2dInPlan.GetPointAtDistanceOffset(x1, 0.0).Coordinates;
                    pt1.Z = refProfileElement.GetYAtX(x1);
                    DPoint3d pt2 = subLinearElement2dInPlan.GetPointAtDistanceOffset(xn, 0.0).Coordinates;
                    pt2.Z = refProfileElement.GetYAtX(xn);

                    // These are the start and end points found on the third entity's plan,
                    // measured as distances along it.
                    Double x11 = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.PlanDefinition.ProjectPointOnPerpendicular(pt1).DistanceAlong;
                    Double xn1 = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.PlanDefinition.ProjectPointOnPerpendicular(pt2).DistanceAlong;
                    Double y11 = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.GetZAtDistance(x11);
                    // The slope is sampled 0.001 before the start and 0.001 after the end, so that
                    // a grade break exactly at an end gives the outward grade.
                    Double zz1 = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.ProfileDefinition.GetSlopeAtX(x11 - 0.001);
                    Double ynn = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.GetZAtDistance(xn1);
                    Double znn = this.ToUseLinearEntity3dParentLinearEntity2dInPlan.ActiveCompoundElement.ProfileDefinition.GetSlopeAtX(xn1 + 0.001);

                    // The cubic is fitted in local distance, from 0 to xn - x1, so it is later
                    // evaluated at nn, not at the station.
                    cuban(0, y11, zz1, xn - x1, ynn, znn, ref m, ref n, ref o, ref p);
                }
                else
                {
                    return null;
                }
            }
            else
            {
                // For the other styles, aa and bb are either slopes or vertical offsets. With the
                // Spline method they both stay 0.
                switch (SlopeMethod.Value)
                {
                    case SlopeDefinitionMethod.Crossfall:
                        aa = StartCrossfall.Value;
                        bb = EndCrossfall.Value;
                        break;

                    case SlopeDefinitionMethod.VerticalOffset:
                        aa = StartVerticalOffset.Value;
                        bb = EndVerticalOffset.Value;
                        break;

                    default:
                        break;
                }
            }

            while (originalVerticesEnum.MoveNext())
            {
                // Both sequences must advance together so that index and point stay paired.
                if (!newlyCreatedElementsDerivedPointsEnum.MoveNext()) { break; }

                LinearPoint originalVertex = originalVerticesEnum.Current as LinearPoint;
                LinearPoint onVertex = newlyCreatedElementsDerivedPointsEnum.Current as LinearPoint;

                // calculate the distance where the point 'should' be
                LinearPoint onRef = ToProjectSubsidiaryLinearEntity3d.BaseGeometry.ProjectPointOnPerpendicular(originalVertex.Coordinates);
                // y11 is the subsidiary profile height at the foot of the perpendicular. It is the
                // base height that every style offsets.
                Double y11 = subsidiaryProfileElement.GetYAtX(onRef.ChordDistance);
                DPoint3d p11 = originalVertex.Coordinates;
                DPoint3d p12 = onRef.Coordinates;
                p12.Z = y11;
                DPoint3d p13 = onVertex.Coordinates;

                LinearPoint usePoint = null;
                DPoint3d p14 = DPoint3d.Zero;
                if (this.ToUseLinearEntity3d != null)
                {
                    usePoint = ToUseLinearEntity3d.BaseGeometry.ProjectPointOnPerpendicular(originalVertex.Coordinates);
                    Double y11U = useProfileElement.GetYAtX(usePoint.ChordDistance);
                    p14 = usePoint.Coordinates;
                    p14.Z = y11U;
                }
                // xnn is the horizontal distance from the subsidiary line to the projected point.
                // It is the lever arm the crossfall multiplies.
                Double xnn = p12.DistanceXY(p13);
            
                Double ddss = originalVertex.DistanceAlong;

                // Points more than 0.001 before the start are dropped. The index is not advanced,
                // because the deletion shifts the next point into this slot.
                if ((ddss + 0.001) < x1)
                {
                    result.PointOnProjected.DeletePointByIndex(newlyCreatedElementsCurrentVertex);
                    newlyCreatedElementsDerivedPointsEnum.Reset();
                    continue;
                }
                else if ((ddss - 0.001) > xn)
                {
                    result.PointOnProjected.DeletePointByIndex(newlyCreatedElementsCurrentVertex);                    
                    break;
                }
               
                // nn is the distance from the start and xxx is its fraction of the span. For
                // example, x1 = 40, dd = 60 and a station of 70 give nn = 30 and xxx = 0.5.
                Double nn = ddss - x1;
                Double xxx = nn / dd;
                Double sss = 0;

                switch (m_slopeStyle.Value)
                {
                    // Constant uses the same straight interpolation as Linear.
                    case ComplexSlopeStyle.Constant:
                        sss = aa + (xxx * (bb - aa));
                        break;

                    case ComplexSlopeStyle.Linear:
                        sss = aa + (xxx * (bb - aa));
                        break;

                    // This is the smooth S curve 3t² - 2t³, with zero rate of change at both ends.
                    // At xxx = 0.5 it gives aa + 0.5(bb - aa).
                    case ComplexSlopeStyle.ReverseSymmetrical:
                        sss = aa + (xxx * xxx * (bb - aa) * (3 - (2 * xxx)));
                        break;

                    case ComplexSlopeStyle.Spline:
                        // The Spline value is an absolute height, not an offset from the base.
                        sss = (m * nn * nn * nn) + (n * nn * nn) + (o * nn) + p;
                        break;

                    // The transition is an arc of length tttt1 at the start, a straight part, and
                    // an arc of length tttt2 at the end. c is the straight part's rate, d and e
                    // are the rises over the two arcs, and f and g are the arc radii. For example,
                    // dd = 100, tttt1 = tttt2 = 20 and slopediff = 0.04 give c = 0.0005, d = e =
                    // 0.005 and f ≈ 40000. The rises then add up as 0.005 + 0.0005·60 + 0.005 =
                    // 0.04.
                    case ComplexSlopeStyle.ReverseCircular:
                        {
                            Double tttt1 = ArcLength1.Value;
                            Double tttt2 = ArcLength2.Value;
                            Double tttt3 = dd - tttt2;
                            Double slopediff = Math.Abs(bb - aa);
                            Double c = 2 * slopediff / (2 * dd - (tttt1 + tttt2));
                            Double d = tttt1 * slopediff / (2 * dd - (tttt1 + tttt2));
                            Double e = tttt2 * slopediff / (2 * dd - (tttt1 + tttt2));
                            Double f = ((tttt1 * tttt1) + (d * d)) / (2 * d);
                            Double g = ((tttt2 * tttt2) + (e * e)) / (2 * e);
                            Double h = 0;
                            Double i = 0;
                            Double j = 0;

                            if (nn <= tttt1)
                            {
                                h = Math.Abs(f) - Math.Sqrt((f * f) - (nn * nn));
                            }

                            if (tttt1 <= nn)
                            {
                                i = d + (c * (nn - tttt1));
                            }

                            if (tttt3 <= nn)
                            {
                                j = (slopediff - (Math.Abs(g) - Math.Sqrt((g * g) - ((dd - nn) * (dd - nn)))));
                            }                           

                            // The ranges meet at their boundaries, so a later assignment wins
                            // there. The sign of bb - aa decides whether the rise is added or
                            // subtracted.
                            if (nn <= tttt1 && bb >= aa)
                            {
                                sss = aa + h;
                            }

                            if (nn <= tttt1 && bb < aa) 
                            {
                                sss = aa - h;
                            }

                            if (tttt1 <= nn && nn <= tttt3 && bb >= aa) 
                            {
                                sss = aa + i;
                            }

                            if (tttt1 <= nn && nn <= tttt3 && bb < aa) 
                            {
                                sss = aa - i;
                            }

                            if (nn >= tttt3 && bb >= aa) 
                            {
                               sss = aa + j;
                            }

                            if (nn >= tttt3 && bb < aa) 
                            {
                                sss = aa - j;
                            }                            
                        }
                        break;

                    case ComplexSlopeStyle.ReverseBiquadratic:
                        // Two parabolas meet at the midpoint. xxx = 0.25 gives aa + 0.125(bb -
                        // aa), and at xxx = 0.5 both branches give aa + 0.5(bb - aa).
                        sss = aa + (2 * xxx * xxx * (bb - aa));

                        if (xxx > 0.5) 
                        {
                            sss = aa + (bb - aa) - ((2 * (bb - aa) * ((dd - nn) * (dd - nn))) / (dd * dd));
                        } 

                        break;

                    case ComplexSlopeStyle.ReverseCubic:
                        sss = aa + (xxx * xxx * (bb - aa) * (3 - (2 * xxx)));
                        break;

                    case ComplexSlopeStyle.SuperElevation:
                        Double zzt = (Double)originalVertex.Curvature;
                        // The value grows with curvature times speed squared, and its sign is
                        // opposite to the curvature.
                        sss = -(zzt * this.DesignSpeed.Value * this.DesignSpeed.Value) / 282.8;
                        Double zet = 1d;
                        // zet is the sign of the curvature, and 1 on a straight, where the
                        // curvature is zero.
                        if (Math.Abs(zzt) > 0) { zet = Math.Abs(zzt) / zzt; } 

                        // The magnitude is held between |aa| and |bb| and takes the sign -zet. The
                        // upper bound is checked last, so it wins if the bounds cross.
                        if (Math.Abs(sss) < Math.Abs(aa)) 
                        { 
                            sss = -Math.Abs(aa) * zet; 
                        }

                        if (Math.Abs(sss) > Math.Abs(bb)) 
                        { 
                            sss = -Math.Abs(bb) * zet; 
                        }

                        break;

                    case ComplexSlopeStyle.Extension:
                        // Extension continues the grade from the subsidiary point toward the third
                        // entity's point. The lever arm is replaced by the extra distance beyond
                        // the subsidiary point.
                        xnn = p11.DistanceXY(p13) - p11.DistanceXY(p12);
                        sss = (p14.Z - p12.Z) / p12.DistanceXY(p14);
                        break;

                    default:
                        break;
                }

                // DeltaZ is added to the base height for every style except Spline.
                Double g11 = y11 + DeltaZ.Value;
                Double h11 = g11;

                // Spline replaces the height outright, so neither y11 nor DeltaZ applies.
                if (m_slopeStyle.Value == ComplexSlopeStyle.Spline)
                {
                    h11 = sss;
                }
                else if (SlopeMethod.Value == SlopeDefinitionMethod.Crossfall)
                {
                    // For example, g11 = 10, a crossfall of 0.02 and xnn = 3.5 give a height of
                    // 10.07.
                    h11 = g11 + (sss * xnn); 
                }
                else if (SlopeMethod.Value == SlopeDefinitionMethod.VerticalOffset)
                {
                    h11 = g11 + sss; 
                }
                else
                {
                    // Any other method treats the value as a vertical offset.
                    h11 = g11 + sss; 
                }
               
                // The index still matches the current point, because deletions leave it unchanged.
                result.PointOnProjected.SetZForPoint(newlyCreatedElementsCurrentVertex, h11);

                newlyCreatedElementsCurrentVertex++;
            }

            // Points within 0.001 of one another collapse into one point, so the inserted end
            // points do not leave zero-length segments.
            result.PointOnProjected.RemoveDuplicates(0.001);

            return Helpers.ApplyProfileAdjustment(result.PointOnProjected.Profile, this.ProfileAdjustmentOption.Value);
        }

        /// <summary>
        /// Sets the 'slope' strategy from the specified slopeOffset object.
        /// </summary>
        /// <remarks>
        /// If slopeOffset is null, sets SlopeDefinitionMethod to Spline, otherwise for Crossfall- and 
        /// VerticalOffset options sets the 'Slopes' and/or 'Offsets'  respectively.
        /// If the /ref Slope entry does not exist, it is added (and set to data from slopeOffset).
        /// If it does exist, the value is replaced with the value of the corresponding field in the slopeOffset object.
        /// </remarks>
        public void SetSlopeOffset(SlopeOffsetDefinition slopeOffset)
        {
            if (slopeOffset == null) 
            { 
                this.SlopeMethod.Value = SlopeDefinitionMethod.Spline;
                return;
            }                

            if (slopeOffset.SlopeOffsetMethod == SlopeOffsetDefinitionMethod.Crossfall)
            {
                if (StartCrossfall == null) 
                { 
                    // A shallow copy of the caller's entry is stored, not the caller's instance
                    // itself.
                    AddEntry((uint)EntryTag.StartCrossfall, slopeOffset.StartSlope.ShallowCopy());
                }
                else 
                { 
                    ReplaceEntry((uint)EntryTag.StartCrossfall, StartCrossfall, slopeOffset.StartSlope.ShallowCopy());
                }

                if (EndCrossfall == null) 
                { 
                    AddEntry((uint)EntryTag.EndCrossfall, slopeOffset.EndSlope.ShallowCopy());
                }
                else 
                { 
                    ReplaceEntry((uint)EntryTag.EndCrossfall, EndCrossfall, slopeOffset.EndSlope.ShallowCopy());
                }

                // The method is set only after both entries exist, so CheckIntegrity finds the
                // pair complete.
                SlopeMethod.Value = SlopeDefinitionMethod.Crossfall;
            }
            else if (slopeOffset.SlopeOffsetMethod == SlopeOffsetDefinitionMethod.VerticalOffset)
            {
                if (StartVerticalOffset == null) 
                { 
                    this.AddEntry((uint)EntryTag.StartVerticalOffset, slopeOffset.StartOffset.ShallowCopy());
                }
                else 
                { 
                    this.ReplaceEntry((uint)EntryTag.StartVerticalOffset, StartVerticalOffset, slopeOffset.StartOffset.ShallowCopy());
                }

                if (EndVerticalOffset == null) 
                { 
                    this.AddEntry((uint)EntryTag.EndVerticalOffset, slopeOffset.EndOffset.ShallowCopy());
                }
                else 
                { 
                    this.ReplaceEntry((uint)EntryTag.EndVerticalOffset, EndVerticalOffset, slopeOffset.EndOffset.ShallowCopy());
                }
                // A definition with neither method leaves both the entries and SlopeMethod
                // unchanged.
                SlopeMethod.Value = SlopeDefinitionMethod.VerticalOffset;
            }
        }

        /// <summary>
        /// This fits y = ax³ + bx² + cx + d through (x1, y1) with slope g1 and (xn, yn) with slope
        /// gn. For example, x1 = 0, y1 = 0, g1 = 0.01 and xn = 10, yn = 0, gn = -0.01 give a = 0, b
        /// = -0.001, c = 0.01, d = 0.
        /// </summary>
        static void cuban(Double x1, Double y1, Double g1, Double xn, Double yn, Double gn, ref Double a, ref Double b, ref Double c, ref Double d)
        {
            // This tolerance decides both the coincident-end case and the straight-line case.
            Double e = 0.001;

            Double t0 = (xn - x1);
            Double delta = (yn - y1);

            // End points coincide: no curve.
            if (Math.Abs(t0) < e)
            {
                a = 0;
                b = 0;
                c = 0;
                d = 0;
                return;
            }

            // Equal end slopes matching the chord slope: straight line.
            if ((Math.Abs(gn - g1) < e) && (Math.Abs((delta / t0) - g1) < e))
            {
                a = 0;
                b = 0;
                c = g1;
                d = y1 - c * x1;
                return;
            }

            // Usual cubic fit.
            a = (((-2 * delta / t0) + (g1 + gn)) / (t0 * t0));
            b = (((gn - g1) / t0) - 3 * a * (x1 + xn)) / 2;
            c = ((delta / t0) - b * (x1 + xn) - a * ((x1 * x1) + (xn * xn) + (x1 * xn)));
            // d is taken as the average of the two end equations, which keeps both ends balanced.
            d = (y1 + yn - (a * ((x1 * x1 * x1) + (xn * xn * xn))) - (b * ((x1 * x1) + (xn * xn))) - (c * (x1 + xn))) / 2;
        }       

        /// <summary>
        /// VariableSlopeSet entity holder.
        /// </summary>
        internal IObjectHolder VariableSlopeSetEntityHolder
        {
            get
            {
                return m_variableSlopeSetEntityHolder;
            }
            set
            {
                m_variableSlopeSetEntityHolder = value;
            }
        }     
       
        #endregion Protected Properties

        #region Protected Methods

        /// <summary>
        /// Performs Domain specific checks on the ModelIntegrityReport input
        /// object. 
        /// </summary>
        /// <remarks>
        /// Please append appropriate specialized output to the
        /// ModelIntegrityRepor::IntegrityStream stream to provide additional
        /// information specific to this entity's domain.
        /// </remarks>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            // The base checks run first. These checks only add logs for the slope pair required by
            // the current method.
            base.CheckIntegrity(report);

            
            // The Spline method needs neither pair, so nothing is checked for it.
            switch (SlopeMethod.Value)
            {
                case SlopeDefinitionMethod.VerticalOffset:
                    if (this.StartVerticalOffset == null)
                    {
                        report.AddLog(true, this, " : Missing StartOffset.");
                    }
                    if (this.EndVerticalOffset == null)
                    {
                        report.AddLog(true, this, " : Missing EndOffset.");
                    }
                    break;
                case SlopeDefinitionMethod.Crossfall:
                    if (this.StartCrossfall == null)
                    {
                        report.AddLog(true, this, " : Missing StartSlope.");
                    }
                    if (this.EndCrossfall == null)
                    {
                        report.AddLog(true, this, " : Missing EndSlope.");
                    }
                    break;
                default:
                    break;
            }
        }

        #endregion Protected Methods
      
    }   //ComplexSlopeRule  
}
