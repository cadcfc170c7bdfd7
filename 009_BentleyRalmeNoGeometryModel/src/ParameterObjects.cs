using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    //=======================================================================================================
    //DeltaZParameter.cs
    //=======================================================================================================
    public class DeltaZParameter : SignedDistanceParameter
        {
        //Constructor of DeltaZParameter containing a forbidden dependent-only-on-type default constructor
        protected DeltaZParameter ()       {}
        internal static DeltaZParameter Create ()
            {
            return new DeltaZParameter ();
            }
        //Public contstructor that intializes the Z coordinate
        public DeltaZParameter (double deltaZ) : base (deltaZ) { }

        //Public DeltaZ property
        public double DeltaZ { get { return Distance;} set { Distance = value;}}
        }
    //=======================================================================================================
    //DistanceAlongParameterByPointElement2dAndLinearEntity2dRule.cs
    //=======================================================================================================
    public class DistanceAlongParameterByPointElement2dAndLinearEntity2dRule : DistanceAlongParameterRule
        {
        private enum ReferenceTag  { ReferencePoint = 0, ReferencedLinearEntity2d = 1 };
        //Constructor of DistanceAlongParameterByPointElement2dAndLinearEntity2dRule containing a forbidden dependent-only-on-type default constructor
        protected DistanceAlongParameterByPointElement2dAndLinearEntity2dRule () {}
        internal static DistanceAlongParameterByPointElement2dAndLinearEntity2dRule Create ()
            {
            return new DistanceAlongParameterByPointElement2dAndLinearEntity2dRule ();
            }

        //Public constructors to generate the distance from the specified point and linear element
        public DistanceAlongParameterByPointElement2dAndLinearEntity2dRule (PointEntry point, LinearEntity referenceElem,
                                                                           DistanceAlongParameter targetDistanceParameter, CivilModel civilModel)
                                                                         : base (targetDistanceParameter, civilModel)
            {            
            // The point entry is stored as a shallow copy, so later changes to the caller's entry
            // object itself do not reach this rule.
            this.AddEntry ((uint)ReferenceTag.ReferencePoint, point.ShallowCopy());
            AddMandatoryReferenceEntity ((uint)ReferenceTag.ReferencedLinearEntity2d, referenceElem);
            // Runs after both references are added, because ComputeDistance reads them to fill the
            // target parameter.
            ConstructTarget ();     
            }

        public override SignedDistanceParameter ConstructTarget ()
            {
            SetTargetDistanceParameter (ComputeDistance ());
            return TargetDistanceParameter;
            }

         //Public property to retrieve the referenced point
        public PointEntity2d ReferencePoint
            {
            get 
                {
                PointEntry pointEntry = (PointEntry) GetEntry ((uint) ReferenceTag.ReferencePoint);
                if (pointEntry != null)
                    return pointEntry.PointElement;
                return null;
                }
            }
        public PointEntry ReferencePointEnttry
            {
            get { return (PointEntry) GetEntry ((uint) ReferenceTag.ReferencePoint);}
            }

         //Public property to retrieve the linear element
        public LinearEntity ReferenceElement {get {return GetReferenceEntity<LinearEntity> ((uint) ReferenceTag.ReferencedLinearEntity2d);}}

        //Public method to replace the referenced linear entity with another one
        public void ReplaceReferenceElement(LinearEntity2d newReference, bool reverse)
            {
            // The reverse flag is not read here; only the entity is swapped.
            ReplaceReferenceEntity ((uint) ReferenceTag.ReferencedLinearEntity2d, ReferenceElement, newReference);
            }
        //Public method to replace the referenced point element entry with another one
        public void ReplacReferencePointeEntry(PointEntry newPointEntry)
            {
            PointEntry oldRefPointEntry = (PointEntry)this.GetEntry((uint)ReferenceTag.ReferencePoint);
            this.ReplaceEntry((uint)ReferenceTag.ReferencePoint, oldRefPointEntry, newPointEntry);
            }

       //Private method to compute the distance along and return it
        private double ComputeDistance ()
            {
            // With no reference point the rule falls back to the current target distance, and to
            // NaN when there is no target either.
            if (ReferencePoint != null)
                {
                LongSectionSpace longSectionSpace = ReferencePoint.GeometricSpace as LongSectionSpace;
                // When the point already lies in the long-section space of this same element, its
                // X coordinate is the distance along, so no projection is needed.
                if (longSectionSpace != null && longSectionSpace.LinearDefinition == ReferenceElement)
                    return ReferencePoint.Coordinates.X;
                //ReferencePoint is taken for reference point instead of targetdistanceparameter - helps user case
                if (ReferenceElement != null)
                    {
                    // The point is projected perpendicular onto the plan geometry, and the
                    // distance along is read at the foot of that perpendicular.
                    LinearPoint refPointOnLine = ReferenceElement.PlanGeometry.ProjectPointOnPerpendicular (ReferencePoint.Coordinates);
                    LinearEntity2d linearEntity2d = ReferenceElement as LinearEntity2d;
                    if (linearEntity2d == null)
                        return refPointOnLine.DistanceAlong;
                    // For a 2d entity the distance is converted from this entity's own distance
                    // along to that of its base.
                    return linearEntity2d.AdjustDistanceAlongThisToDistanceAlongBase (refPointOnLine.DistanceAlong);
                    }           
                }
             if (TargetDistanceParameter != null)
                    return TargetDistanceParameter.Distance;
             return Double.NaN;
            }
        //Function to evaluate the rule
        protected override RuleEvaluationReport Evaluate (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
           // A failed write of the target makes the rule report Failed rather than Done.
           if (SetDistanceParameter (objectSpace, ComputeDistance ()))                
                return new RuleEvaluationReport (RuleProcessingStatus.Accepted);
            else
                return new RuleEvaluationReport (RuleProcessingStatus.Failed);
            }
        } //End of DistanceAlongParameterByPointElement2dAndLinearEntity2dRule class Definition

    //=======================================================================================================
    //DistanceAlongParameter.cs
    //=======================================================================================================   
    public class DistanceAlongParameter : SignedDistanceParameter
        {      
        //Constructor of DistanceAlongParameter containing a forbidden dependent-only-on-type default constructor
        protected DistanceAlongParameter () {}
        internal static DistanceAlongParameter Create ()
            {
            return new DistanceAlongParameter ();
            }

        //Public constructor intializing the distance along, if the DistanceAlongParameter object is to be used as is just as a manual parameter without any rule references
        public DistanceAlongParameter (double distanceAlong) : base (distanceAlong) { }

        //Public DistanceAlong property 
        public double DistanceAlong { get { return Distance;} set { Distance = value;}}
        }
    //=======================================================================================================
    //DistanceParameter.cs
    //======================================================================================================= 
    //RadiusParameter - self explanatory classs cates for Radius 
    public class RadiusParameter : DistanceParameter
        {        
        //Constructor of RadiusParameter containing a forbidden dependent-only-on-type default constructor
        protected RadiusParameter () {}
        internal static RadiusParameter Create ()
            {
            return new RadiusParameter ();
            }
        //Public constructor intializing the distance,if the RadiusParameter object is to be used as is just as a manual parameter without any rule references
        public RadiusParameter (double distance) : base (distance) { }
        }
    

    //VerticalCurveParameter - self explanatory classs cates for VerticalCurveParameter 
    public class VerticalCurveParameter : DistanceParameter
        {
        //Constructor of VerticalCurveParameter containing a forbidden dependent-only-on-type default constructor
        protected VerticalCurveParameter() { }
        internal static VerticalCurveParameter Create()
            {
            return new VerticalCurveParameter();
            }
        //Public constructor intializing the distance,if the VerticalCurveParameter object is to be used as is just as a manual parameter without any rule references
        public VerticalCurveParameter(double vcparameter) : base (vcparameter) { }
        }
    //=======================================================================================================
    //FCV.cs - Free Cut and fill volume calculation classes
    //=======================================================================================================
    public class AreaParameter : Parameter
        {
        private double m_Area;

        //Constructor of AreaParameter containing a forbidden dependent-only-on-type default constructor
        protected AreaParameter ()   {}
        internal static AreaParameter Create ()
            {
            return new AreaParameter ();
            }
        //Public contstructor that intializes the Area
        public AreaParameter (double Area)
            {
            m_Area = Area;
            }

       //Public Area property
        public double Area {get {return m_Area;} set {m_Area = value;}}
        }

    public class VelocityParameter : Parameter
        {
        private double m_velocity;

        //Constructor of VelocityParameter containing a forbidden dependent-only-on-type default constructor
        protected VelocityParameter () {}
        internal static VelocityParameter Create ()
            {
            return new VelocityParameter ();
            }
        //Public constructor that intializes the Velocity
        public VelocityParameter (double velocityValue)
            {
            m_velocity = velocityValue;
            }

       //Public Velocity property
        public double Velocity {get {return m_velocity;} set {m_velocity = value;}}
        }

    public class VolumeParameter : Parameter
        {
        private double m_volume;

        //Constructor of VolumeParameter containing a forbidden dependent-only-on-type default constructor.
        protected VolumeParameter () {}
        internal static VolumeParameter Create ()
            {
            return new VolumeParameter ();
            }
        //Public constructor that intializes the Volume
        public VolumeParameter (double volume)
            {
            m_volume = volume;
            }

        //Public Volume property
        public double Volume {get {return m_volume;} set {m_volume = value;}}
        }

    /// <summary>
    /// This is the base for rules that own a single mandatory VolumeParameter target under tag 0.
    /// </summary>
    public abstract class VolumeParameterRule : GeometricEntityReferencingRule
        {
        private enum TargetTag { TargetParameter = 0 };

        //Constructor of VolumeParameterRule or a forbidden object
        internal VolumeParameterRule () {}

        //Public Construtor that intializes the target volume parameter
        public VolumeParameterRule (VolumeParameter targetVolumeParameter)
            {
            AddMandatoryTargetEntity ((uint)TargetTag.TargetParameter, targetVolumeParameter);
            }

        //Public property to retrieve the target volume parameter
        public VolumeParameter TargetVolumeParameter { get { return GetTargetEntity<VolumeParameter> ((int)TargetTag.TargetParameter); }}

        //Public method to set the target volume parameter
        public void SetTargetVolumeParameter (double volume) 
            {
            // The old target is removed first so that the tag keeps exactly one target entity.
            RemoveTargetEntities ((uint)TargetTag.TargetParameter);
            AddMandatoryTargetEntity ((uint)TargetTag.TargetParameter, new VolumeParameter (volume));
            }
        //Protected method to set the target volume parameter 
        protected void SetVolumeParameter (IObjectTracker objectSpace, double volume)
            {
            TargetVolumeParameter.Volume = volume;
            // The target is persisted after the change so that the object tracker records the new
            // volume.
            objectSpace.PersistChanges (TargetVolumeParameter);
            }

        //Protected override function to do a integrity check of the Rule so that all necessary value are present and initalised else invalid returned
        protected override void  CheckIntegrity (ModelIntegrityReport report)
            {
            if (TargetVolumeParameter == null)
                report.AddLog (true, this, " : Missing TargetVolumeParameter.");
            }
        public abstract VolumeParameter ConstructTarget ();        
        }

    public class SlopeParameterFromProfileEntityRule : SlopeParameterRule
        {
        /// <summary>
        /// Only ReferencedProfileEntity and DeltaSlope take implicit values here, 1 and 2.
        /// </summary>
        private enum ReferenceTag { StartReferencedPointEntity2d = 0, ReferencedProfileEntity, DeltaSlope };
        /// <summary>
        /// Target tags start at 10, which keeps them clear of the reference tags 0 to 2.
        /// </summary>
        private enum TargetTag    { Direction = 10 };

        //Constructor of SlopeParameterFromProfileEntityRule containing a forbidden dependent-only-on-type default constructor
        protected SlopeParameterFromProfileEntityRule () {}
        internal static SlopeParameterFromProfileEntityRule Create ()
            {
            return new SlopeParameterFromProfileEntityRule ();
            }
        //Public constructor that intializes the profile element,startref pnt2d and Deltaslope
        public SlopeParameterFromProfileEntityRule (ProfileEntity referencedElement, PointEntity2d startReferencePnt2d,
                                                   SlopeParameter deltaSlope)
            {
            AddMandatoryReferenceEntity ((uint)ReferenceTag.ReferencedProfileEntity, referencedElement);
            AddMandatoryReferenceEntity ((uint) ReferenceTag.StartReferencedPointEntity2d, startReferencePnt2d);
            AddMandatoryReferenceEntity ((uint) ReferenceTag.DeltaSlope, deltaSlope);
            }

        //Public constructor that intializes the profile element,startref pnt2d and Deltaslope and the target parameter
        public SlopeParameterFromProfileEntityRule (ProfileEntity referencedElement, PointEntity2d startReferencePnt2d,
                                                   SlopeParameter deltaSlope, SlopeParameter targetSlopeParameter)
                                                  : base (targetSlopeParameter)
            {
            AddMandatoryReferenceEntity ((uint)ReferenceTag.ReferencedProfileEntity, referencedElement);
            AddMandatoryReferenceEntity ((uint) ReferenceTag.StartReferencedPointEntity2d, startReferencePnt2d);
            AddMandatoryReferenceEntity ((uint)ReferenceTag.DeltaSlope, deltaSlope);
            // The target is given a value straight away, so a rule built with a target never holds
            // a stale slope.
            UpdateTarget ();
            }

        public override SlopeParameter ConstructTarget()
            {
            return new SlopeParameter (ComputeSlope ());
            }

        //Public method to update the slope of the target slope parameter
        public void UpdateTarget ()
            {
            TargetSlopeParameter.Slope = ComputeSlope ();
            }

        //The object that will be useful to form the remapping file which will help to edit only the necessary parts
        public PointEntity2d StartReferencePoint 
            {
            get { return this.GetReferenceEntity<PointEntity2d> ((uint) ReferenceTag.StartReferencedPointEntity2d);}  
            }

        //the object that will be useful to form the remapping file which will help to edit only the necessary parts
        public ProfileEntity ReferenceElement
            {
            get{ return this.GetReferenceEntity<ProfileEntity> ((uint) ReferenceTag.ReferencedProfileEntity);}
            }
        // property to retrieve the parameter
        public SlopeParameter DeltaSlope
            {
            get {return this.GetReferenceEntity<SlopeParameter> ((uint) ReferenceTag.DeltaSlope);}
            }

        //Does the actual evaluation and returns the computed slope
        private double ComputeSlope ()
            {
             DPoint3d pnt3d = StartReferencePoint.Coordinates;
             // The slope is the profile slope at the start point's X plus the delta. For example,
             // 0.02 plus -0.005 gives 0.015. The reference element's base geometry must be a
             // ProfileElement.
             return (ReferenceElement.BaseGeometry as ProfileElement).GetSlopeAtX (pnt3d.X) + DeltaSlope.Slope;
             }
        //Evaluation of the rule
        protected override RuleEvaluationReport Evaluate (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            SetSlopeParameter (objectSpace, ComputeSlope ());
            // The rule always reports Done, because no failure path is checked.
            return new RuleEvaluationReport (RuleProcessingStatus.Accepted); ;
            }
        //Protected override function to do a integrity check of the Rule so that all necessary value are present and initalised else invalid returned
        protected override void CheckIntegrity (ModelIntegrityReport report)
            {
            base.CheckIntegrity (report);
            if (StartReferencePoint == null)
                report.AddLog (true, this, " : Missing StartReferencePoint.");
            if (ReferenceElement == null)
                report.AddLog (true, this, " : Missing ReferenceElement.");
            if (DeltaSlope == null)
                report.AddLog (true, this, " : Missing DeltaSlope.");
            }
        }

    //This rule calculates the Cut/Fill volume between FC and the surface DTM
    public class DTMEntityToDTMEntityAssociatorRule : RuleAssociatorBase
        {
        /// <summary>
        /// Tags start at 1, and each one keys one result entry.
        /// </summary>
        public enum EntryTag { MaxCutHeight = 1, MaxFillHeight, CutVolume, FillVolume };

        //Constructor for DTMEntityToDTMEntityAssociatorRule containing a forbidden dependent-only-on-type default constructor
        protected DTMEntityToDTMEntityAssociatorRule () {}
        internal static DTMEntityToDTMEntityAssociatorRule Create ()
            {
            return new DTMEntityToDTMEntityAssociatorRule ();
            }

        //The public constructor - the values will be updated on each rule evaluation
        public DTMEntityToDTMEntityAssociatorRule (DTMEntity referenceEntity, DTMEntity associationEntity) : base (referenceEntity, associationEntity)
            {
            this.AddEntry ((uint)EntryTag.MaxCutHeight, new DistanceEntry (0));
            this.AddEntry ((uint)EntryTag.MaxFillHeight, new DistanceEntry (0));
            this.AddEntry ((uint)EntryTag.CutVolume, new VolumeEntry (0));
            this.AddEntry ((uint)EntryTag.FillVolume, new VolumeEntry (0));
            // The four entries must exist before CalculateValues, because it writes into them.
            CalculateValues ();
            }

        //Function to evaluate the rule
        protected override RuleEvaluationReport Evaluate (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            this.CalculateValues ();
            objectSpace.PersistChanges (this);
            return new RuleEvaluationReport ();
            }

        public DistanceEntry MaxCutHeight
            {
            get { return (DistanceEntry)GetEntry ((uint)EntryTag.MaxCutHeight); }
            }
        public DistanceEntry MaxFillHeight
            {
            get { return (DistanceEntry)GetEntry ((uint)EntryTag.MaxFillHeight); }
            }
        public VolumeEntry CutVolume
            {
            get { return (VolumeEntry)GetEntry ((uint)EntryTag.CutVolume); }
            }
        public VolumeEntry FillVolume
            {
            get { return (VolumeEntry)GetEntry ((uint)EntryTag.FillVolume); }
            }

        //Method to compute the cut/fill volumes and the extreme heights between both surfaces
        private void CalculateValues ()
            {
            DTMEntity refEntity = ReferenceEntity as DTMEntity;
            DTMEntity assEntity = AssociatedEntity as DTMEntity;
            // A null VolumeCriteria is passed, so the volumes cover the whole overlap of the two
            // surfaces.
            Bentley.TerrainModelNET.CutFillResult cutFillResult = refEntity.DTM.CalculateCutFillVolume (assEntity.DTM, null);
            this.CutVolume.Value = cutFillResult.CutVolume;
            this.FillVolume.Value = cutFillResult.FillVolume;
            // The low Z of the delta surface is stored as the maximum cut height and the high Z as
            // the maximum fill height. These are signed extremes, not magnitudes.
            Bentley.TerrainModelNET.DTM deltaDtm = refEntity.DTM.Delta (assEntity.DTM);
            this.MaxCutHeight.Value = deltaDtm.Range3d.Low.Z;
            this.MaxFillHeight.Value = deltaDtm.Range3d.High.Z;
            }

        //Protected override function to do a integrity check of the Rule so that all necessary value are present and initalised else invalid returned
        protected override void CheckIntegrity (ModelIntegrityReport report)
            {
            base.CheckIntegrity (report);

            if (MaxCutHeight == null)
                report.AddLog (true, this, " : Missing MaxCutHeight.");
            if (MaxFillHeight == null)
                report.AddLog (true, this, " : Missing MaxFillHeight.");
            if (CutVolume == null)
                report.AddLog (true, this, " : Missing CutVolume.");
            if (FillVolume == null)
                report.AddLog (true, this, " : Missing FillVolume.");
            }
        }

    public class LinEntityToLinEntityAssociatorRule : RuleAssociatorBase
        {
        public enum EntryTag { MinDistance = 1, MaxDistance, StartStation, EndStation, MinDistanceRefPoint, MinDistanceAssPoint, MaxDistanceRefPoint, MaxDistanceAssPoint, IntersectionPoints};

        //member variables
        private List<LinEntityToLinEntityAssociatorRuleIntersectionPoint> m_intersectionPoints = new List<LinEntityToLinEntityAssociatorRuleIntersectionPoint> ();

        //Constructor for LinearEntityToLinearEntityAssociator containing a forbidden dependent-only-on-type default constructor
        protected LinEntityToLinEntityAssociatorRule() {}
        internal static LinEntityToLinEntityAssociatorRule Create()
            {
            return new LinEntityToLinEntityAssociatorRule();
            }

        //The public constructor to be used if one has all the necessary parameters - and this values will be updated always on each rule evaluation
        public LinEntityToLinEntityAssociatorRule (LinearEntity2d referenceElement, LinearEntity2d associationElement) : base (referenceElement, associationElement)
            {
            this.AddEntry ((uint) EntryTag.MinDistance, new DistanceEntry (0));
            this.AddEntry ((uint)EntryTag.MaxDistance, new DistanceEntry (0));
            this.AddEntry((uint)EntryTag.StartStation, new StationEntry (0, referenceElement));
            this.AddEntry ((uint)EntryTag.EndStation, new StationEntry(0, referenceElement));
            // All four result points are created in the reference element's 2d space.
            TwoDSpace space = referenceElement.GeometricSpace as TwoDSpace;
            this.AddEntry ((uint)EntryTag.MinDistanceRefPoint, PointEntry.CreateInTwoDSpace(space));
            this.AddEntry ((uint)EntryTag.MaxDistanceRefPoint, PointEntry.CreateInTwoDSpace(space));
            this.AddEntry ((uint)EntryTag.MinDistanceAssPoint, PointEntry.CreateInTwoDSpace(space));
            this.AddEntry ((uint)EntryTag.MaxDistanceAssPoint, PointEntry.CreateInTwoDSpace(space));
            // The entries added above must exist first, because this call writes into every one of
            // them.
            CalculateMinMaxDistanceStartEndStations ();
            }

        //Function to evaluate the rule
        protected override RuleEvaluationReport Evaluate(IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            this.CalculateMinMaxDistanceStartEndStations();
            objectSpace.PersistChanges(this);
            return new RuleEvaluationReport();
            }


        public DistanceEntry MinDistance
            {
            get { return (DistanceEntry)GetEntry((uint)EntryTag.MinDistance); }
            }
        public DistanceEntry MaxDistance
            {
            get { return (DistanceEntry)GetEntry((uint)EntryTag.MaxDistance); }
            }
        public StationEntry StartStation
            {
            get { return (StationEntry)GetEntry((uint)EntryTag.StartStation); }
            }
        public StationEntry EndStation
            {
            get { return (StationEntry)GetEntry((uint)EntryTag.EndStation); }
            }
        public PointEntry MinDistanceRefPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.MinDistanceRefPoint); }
            }
        public PointEntry MaxDistanceRefPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.MaxDistanceRefPoint); }
            }
        public PointEntry MinDistanceAssPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.MinDistanceAssPoint); }
            }
        public PointEntry MaxDistanceAssPoint
            {
            get { return (PointEntry)GetEntry((uint)EntryTag.MaxDistanceAssPoint); }
            }

        //public APIs to manage the collection of intersection points - 
        public void RemoveIntersectionPoint (int index) {m_intersectionPoints.RemoveAt (index);}
        internal void ClearIntersectionPoints() {m_intersectionPoints.Clear ();}
        public LinEntityToLinEntityAssociatorRuleIntersectionPoint GetIntersectionPoint (int index) {return m_intersectionPoints[index];}
        public int AddIntersectionPoint (LinEntityToLinEntityAssociatorRuleIntersectionPoint intersectionPoint) 
            {m_intersectionPoints.Add (intersectionPoint); return m_intersectionPoints.Count - 1;}
        public int IntersectionPointCount {get {return m_intersectionPoints.Count;}}

        //Method to do the calculations here 
        private void CalculateMinMaxDistanceStartEndStations ()
            {
            LinearEntity2d refElem = ReferenceEntity as LinearEntity2d;
            LinearEntity2d assElem = AssociatedEntity as LinearEntity2d;
            // The starting values let the first sampled distance replace them. MinValue as the
            // start for the maximum is safe only because distances are never negative.
            double minDistance = double.MaxValue, maxDistance = double.MinValue;
            LinearPoint minDistLinPt = null, maxDistLinPt = null;
            DPoint3d minRefPntOnDist = new DPoint3d(), maxRefPntOnDist = new DPoint3d();
            DVector3d refNormal;
            // Intersections are rebuilt on every evaluation, so any points added by hand do not
            // survive it.
            this.m_intersectionPoints.Clear ();

            LinearIntersectionCollection intersectionPoints = refElem.Geometry.Intersect (assElem.Geometry);
            foreach (LinearIntersection intersectionPoint in intersectionPoints)
                {
                // The tangent of the reference element is used when the associated element's
                // tangent direction is negative, and the associated tangent is used otherwise. The
                // crossing angle is stored as the absolute difference of the two tangent
                // directions.
                if (intersectionPoint.PointOn2.TangentDirection < 0)
                    refNormal = intersectionPoint.PointOn1.TangentVector;
                else refNormal = intersectionPoint.PointOn2.TangentVector;
                m_intersectionPoints.Add (new LinEntityToLinEntityAssociatorRuleIntersectionPoint
                                            (intersectionPoint.PointOn2.DistanceAlong, Math.Abs (intersectionPoint.PointOn1.TangentDirection-intersectionPoint.PointOn2.TangentDirection), 
                                            intersectionPoint.PointOn2.Coordinates, refNormal));
                }
            // The associated element is sampled every 0.1 units, so the minimum and maximum are
            // approximations on that grid. A sampling that yields no points would leave
            // maxDistLinPt null.
            foreach (LinearPoint linPt in assElem.Geometry.StrokeByStep (0.1))
                {
                DPoint3d onLinePt3d = refElem.Geometry.ProjectPointOnPerpendicular (linPt.Coordinates).Coordinates;
                double distance = linPt.Coordinates.DistanceXY (onLinePt3d);
                
                // Once the two elements cross, the minimum is fixed at 0, so the sampled minimum
                // is tracked only when there is no crossing.
                if (intersectionPoints.Count == 0 && distance < minDistance)
                    {minDistance = distance; minRefPntOnDist = onLinePt3d; minDistLinPt = linPt;}
                if (distance > maxDistance)
                    { maxDistance = distance; 
                    maxRefPntOnDist = onLinePt3d; maxDistLinPt = linPt;}
                }

            if (intersectionPoints.Count == 0)
                {
                this.MinDistanceRefPoint.Value = minRefPntOnDist; 
                this.MinDistanceAssPoint.Value = minDistLinPt.Coordinates;
                this.MinDistance.Value = minDistance;
                }
            else
                {//The min distance is 0, with both min reference points corresponding to the first intersection point
                // The first intersection vertex serves as both ends of the zero-length minimum.
                this.MinDistanceRefPoint.Value = intersectionPoints.GetVertices ()[0];
                this.MinDistanceAssPoint.Value = this.MinDistanceRefPoint.Value;
                this.MinDistance.Value = 0;
                }
            this.MaxDistance.Value = maxDistance;
            this.MaxDistanceRefPoint.Value = maxRefPntOnDist;
            this.MaxDistanceAssPoint.Value = maxDistLinPt.Coordinates ;
            // The result points are marked as internal construction geometry.
            this.MinDistanceAssPoint.PointElement.GeometryClass = GeometryClass.InternalConstruction;
            this.MinDistanceRefPoint.PointElement.GeometryClass = GeometryClass.InternalConstruction;
            this.MaxDistanceAssPoint.PointElement.GeometryClass = GeometryClass.InternalConstruction;
            this.MaxDistanceRefPoint.PointElement.GeometryClass = GeometryClass.InternalConstruction;
            // The stations are the reference element's distance along, at the feet of the
            // perpendiculars dropped from the associated element's start and end points.
            this.StartStation.Value =  refElem.Geometry.ProjectPointOnPerpendicular (assElem.Geometry.StartPoint.Coordinates).DistanceAlong;
            this.EndStation.Value = refElem.Geometry.ProjectPointOnPerpendicular (assElem.Geometry.EndPoint.Coordinates).DistanceAlong;
            }
        //Protected override function to do a integrity check of the Rule so that all necessary value are present and initalised else invalid returned
        protected override void  CheckIntegrity (ModelIntegrityReport report)
            {
            base.CheckIntegrity (report);

            if (MinDistance == null)
                report.AddLog (true, this, " : Missing MinDistance.");
            if (MaxDistance == null)
                report.AddLog (true, this, " : Missing MaxDistance.");
            if (this.StartStation == null)
                report.AddLog (true, this, " : Missing StartStation.");
            if (this.EndStation == null)
                report.AddLog (true, this, " : Missing EndStation.");
            if (this.MinDistanceAssPoint == null)
                report.AddLog (true, this, " : Missing MinDistanceAssPoin.");
            if (this.MinDistanceRefPoint == null)
                report.AddLog (true, this, " : Missing MinDistanceRefPoint.");
            if (this.MaxDistanceAssPoint == null)
                report.AddLog (true, this, " : Missing MaxDistanceAssPoint.");
            if (this.MaxDistanceRefPoint == null)
                report.AddLog (true, this, " : Missing MaxDistanceRefPoint.");
            }
        }
    }
