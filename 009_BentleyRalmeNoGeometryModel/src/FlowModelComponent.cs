/*
 * Groups flow-line embeddings, each tying a LinearEntity3d to a water-depth formula and rainfall
 * value, and DTM embeddings under separate string tags, and returns them as typed collections.
 * FlowLineEntity rebuilds its line geometry in four steps: it takes the line's vertices, drapes
 * them onto the DTM that the parent rule references, passes the draped points through the rule's
 * water-depth calculation, and then persists the new LineString3d. The parent rule is the first
 * FlowModelFromDTMAnalysisRule among the parent component's affecting rules. The DTM is the first
 * DTMEntity among that rule's referenced entities. If any link in that chain is missing,
 * recalculation simply does nothing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Geometry.ParametricCell;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Component whose embeddings are told apart only by the TAG_ constants, so every add and
    /// lookup must use the matching tag.
    /// </summary>
    public class FlowModelComponent : GeometricComponent
    {
        /// <summary>
        /// Passes false to the base, the same flag the protected constructor names assignNewSyncId.
        /// Create is the caller shown here.
        /// </summary>
        private FlowModelComponent()
            : base(false)
        {
        }

        protected internal FlowModelComponent(bool assignNewSyncId)
        : base(assignNewSyncId)
        {
        }

        internal static FlowModelComponent Create()
        {
            return new FlowModelComponent();
        }



        Objects.IObjectHolder m_ruleHolder = new Bentley.RalmeNo.Objects.ObjectHolder();

        /// <summary>
        /// Unlike the other constructors, this one attaches the component to a geometric space and
        /// asks the base for a new sync id.
        /// </summary>
        public FlowModelComponent(GeometricSpace geomSpace)
            : base(geomSpace, true)
        {
        }

        const string className = "Bentley.RalmeNo.GeometryModel.FlowModelComponent";
        /// <summary>
        /// FlowLineEntity passes an identical string to its base, and GetFinalLinearEntities and
        /// GetLinearEntity3ds filter on this value.
        /// </summary>
        const string TAG_FlowLineEntity = "Bentley.RalmeNo.GeometryModel.FlowModelComponent.FlowLineEntity";
        /// <summary>
        /// Used both when adding DTM embeddings and when GetDeltaDTMEntitys reads them back.
        /// </summary>
        const string TAG_DTMEntity = "Bentley.RalmeNo.GeometryModel.FlowModelComponent.DTMEntity";


        public FlowModelFromDTMAnalysisRule ParentRule
        {
            get
            {
                // Resolves the rule through the base's generic lookup, whereas
                // FlowLineEntity.GetParentRule scans AllAffectingRules itself for the first
                // matching rule.
                return GetAffectingRule<FlowModelFromDTMAnalysisRule>();
            }
        }

        /// <summary>
        /// Add a flow line entity to this component.
        /// </summary>
        /// <param name="flowLineEntity"></param>
        /// <param name="le"></param>
        public void Add(FlowLineEntity flowLineEntity, LinearEntity3d le)
        {
            // The linear entity is passed with the embedding, so each flow line is tied to the
            // geometry that RecalculateGeometry later overwrites.
            AddEmbedding(flowLineEntity, le, TAG_FlowLineEntity);
        }

        /// <summary>
        /// Add  DTM entity to this component
        /// </summary>
        /// <param name="dtmEntity"></param>
        public void Add(DTMEntity dtmEntity)
        {
            // DTM embeddings carry no linear entity, only the tag that separates them from flow
            // lines.
            AddEmbedding(dtmEntity, TAG_DTMEntity);
        }

        /// <summary>
        /// Remove a flow line entity
        /// </summary>
        /// <param name="le"></param>
        public void RemoveLinear(LinearEntity3d le)
        {
            // Removal is keyed on the linear entity, not on the FlowLineEntity that wraps it.
            RemoveEmbedded(le);
        }

        /// <summary>
        /// Holds a list of FlowLinksAndDTMPointsProperty.  This is is the link between the non-existent(at the time) dtm points
        /// and an existing FlowLineEntity
        /// </summary>
        IList m_dtmPropertiesLink = new System.Collections.ArrayList();

        /// <summary>
        /// Used by parent Rule(FlowModelFromDTMAnalysisRule) to save holding link when it has to be updated.
        /// </summary>
        internal IList DTMPropertiesLink
        {
            get
            {
                return m_dtmPropertiesLink;
            }
            set
            {
                // Replaces the whole list reference instead of copying its items, so the caller's
                // list becomes the stored one.
                m_dtmPropertiesLink = value;
            }
        }

        /// <summary>
        /// Get all the flow line entities connected to this component
        /// </summary>
        public IEnumerable<FlowLineEntity> FlowLineEntities
        {
            get
            {
                return this.GetEmbeddedElements() as List<FlowLineEntity>;
            }
        }

        /// <summary>
        /// Get all the linearEntity3ds along which the flow lines exist. 
        /// </summary>
        /// <returns></returns>
        public IEnumerable<LinearEntity3d> GetFinalLinearEntities()
        {
            // Lazy iteration: references whose target is not a LinearEntity3d are skipped
            // silently.
            foreach (var flowLine in GetGeometricEntityReferences(TAG_FlowLineEntity))
            {
                var lEntity = flowLine.ReferencedGeometricEntity as LinearEntity3d;
                if (lEntity != null)
                    yield return lEntity;
            }
        }

        /// <summary>
        /// Get all the linearEntity3ds along which the flow lines exist. 
        /// </summary>
        /// <returns></returns>
        public IList<LinearEntity3d> GetLinearEntity3ds()
        {
            var linearEntities = new List<LinearEntity3d>();
            foreach (var flowLine in GetGeometricEntityReferences(TAG_FlowLineEntity))
            {
                // A hard cast, so unlike GetFinalLinearEntities this throws InvalidCastException
                // on a reference of another type instead of skipping it. The list is built
                // eagerly.
                var lEntity = (LinearEntity3d)flowLine.ReferencedGeometricEntity;

                linearEntities.Add(lEntity);
            }
            return linearEntities;
        }

        /// <summary>
        /// Get All the DTM's connected to this DTM entity.
        /// </summary>
        /// <returns></returns>
        public IList<DTMEntity> GetDeltaDTMEntitys()
        {
            var dtmEntities = new List<DTMEntity>();
            foreach (var dtmEntity in GetGeometricEntityReferences(TAG_DTMEntity))
            {
                // The same hard cast applied to DTM references, so a non-DTMEntity under this tag
                // throws.
                var dEntity = (DTMEntity)dtmEntity.ReferencedGeometricEntity;

                dtmEntities.Add(dEntity);
            }
            return dtmEntities;
        }

        public override Type ApplicationFeatureDefinitionType
        {
            get { return typeof(Bentley.RalmeNo.GeometryModel.ContentManagement.AquaplaningObjectSettings); }
        }
    }

    /// <summary>
    /// An embedding that stores its formula and rainfall as named object properties, which Register
    /// declares in the schema.
    /// </summary>
    public class FlowLineEntity : Bentley.RalmeNo.Model.QualifiedRelationEmbedding
    {
        public Bentley.RalmeNo.LinearGeometry.LinearElement elementGeometry;
        const string className = "Bentley.RalmeNo.GeometryModel.FlowModelComponent";
        /// <summary>
        /// Same value as the component's TAG_FlowLineEntity, which the component filters on.
        /// </summary>
        const string TAG_FlowLineEntity = "Bentley.RalmeNo.GeometryModel.FlowModelComponent.FlowLineEntity";

        /// <summary>
        /// Parameterless constructor used by the factory lambda in Register.
        /// </summary>
        public FlowLineEntity()
        {
        }

        Bentley.RalmeNo.Objects.IObjectHolder m_geomHolder = new Objects.ObjectHolder();

        public FlowLineEntity(LinearEntity3d linearEntity, RalmeNo.GeometryModel.ContentManagement.FlowLineWaterDepthFormulaOption formula,
            double rainfallIntensity, int index)
            : base(linearEntity, TAG_FlowLineEntity, index)
        {
            // Written through the property setters, so both values land in the "Formula" and
            // "Rainfall" object properties.
            this.WaterDepthFormulaUsed = formula;
            this.RainfallIntensity = rainfallIntensity;
        }

        internal static void Register(ECObjects.Schema.IECSchema schema)
        {
            // The property names declared here must match the keys used by WaterDepthFormulaUsed
            // and RainfallIntensity.
            var classInfo = Bentley.RalmeNo.Objects.ModelRelationshipInfoInstance.AddClass<FlowLineEntity>(
                schema, () => { return new FlowLineEntity(); });
            classInfo.AddProperty("Formula", ECObjects.ECObjects.IntegerType);
            classInfo.AddProperty("Rainfall", ECObjects.ECObjects.DoubleType);
        }

        public void RecalculateGeometry(IObjectSpace objectSpace)
        {
            // Only a LinearEntity3d target can be recalculated; any other target returns early.
            var linearEntity3d = this.ReferencedEntity as LinearEntity3d;
            if (linearEntity3d == null)
                return;

            // Null when no FlowModelFromDTMAnalysisRule affects the parent; nothing is recalculated then.
            var rule = this.GetParentRule();
            if (rule == null)
                return;

            // Returns null when no DTM is reachable; nothing is recalculated then.
            var drapedPontsForBestFitline = GetDrapedGeometryForLine(linearEntity3d);
            if (drapedPontsForBestFitline == null)
                return;

            bool cappingApplied = true;
            bool  easlopeused = rule.UseEASlope.Value;
            // The rule turns the draped points into water-depth-adjusted points. It uses the
            // rule's texture depth, EA-slope flag and maximum slope, plus this flow line's own
            // rainfall and formula.
            var fl = new Bentley.RalmeNo.LinearGeometry.LineString3d(rule.CalculateWaterDepthsForFlowline(drapedPontsForBestFitline.ToArray(),
                       rule.TextureDepth, this.RainfallIntensity, this.WaterDepthFormulaUsed, easlopeused, rule.MaximumSlope.Value,ref cappingApplied));
            (this.ReferencedEntity as LinearEntity3d).AssignGeometry(fl);
            // Called after AssignGeometry, so the new geometry is saved through the supplied
            // object space.
            objectSpace.PersistChanges(this.ReferencedEntity);
        }

        public FlowModelFromDTMAnalysisRule GetParentRule()
        {
            if (this.ParentComponent == null)
                return null;

            // Returns the first matching rule; any later FlowModelFromDTMAnalysisRule on the
            // component is ignored.
            foreach (var re in this.ParentComponent.AllAffectingRules)
            {
                var fr = re as FlowModelFromDTMAnalysisRule;
                if (fr != null)
                    return fr;
            }

            return null;
        }

        /// <summary>
        /// For the linearEntity3d passed to this API get the draped geometry using the reference DTM Entity for the parent rule
        /// </summary>
        /// <param name="linEnt3d"></param>
        /// <returns></returns>
        public List<Bentley.GeometryNET.DPoint3d> GetDrapedGeometryForLine(LinearEntity3d linEnt3d)
        {
            // Null here, rather than an empty list, is what RecalculateGeometry treats as nothing
            // to do.
            if (linEnt3d == null || linEnt3d.BaseGeometry == null)
                return null;

            var points = new List<Bentley.GeometryNET.DPoint3d>();
            var ls3d = linEnt3d.BaseGeometry as Bentley.RalmeNo.LinearGeometry.LineString3d;
            // A LineString3d keeps all its vertices in order. For example, a five-vertex line
            // gives five points to drape.
            if (ls3d != null)
            {
                points.AddRange(ls3d.Vertices);
            }
            else
            {
                // Any other base geometry, whatever its shape, is reduced to just its start and
                // end points.
                points.Add(linEnt3d.BaseGeometry.StartPoint.Coordinates);
                points.Add(linEnt3d.BaseGeometry.EndPoint.Coordinates);
            }
            return GetDrapedGeometryForPoints(points);
        }

        /// <summary>
        /// Returns a list of Draped points on the DTM for the given points
        /// </summary>
        /// <param name="existingPoints"></param>
        /// <returns></returns>
        private List<Bentley.GeometryNET.DPoint3d> GetDrapedGeometryForPoints(List<Bentley.GeometryNET.DPoint3d> existingPoints)
        {
            // The result holds one draped point per input point, in the same order.
            var drapedPontsForBestFitline = new System.Collections.Generic.List<Bentley.GeometryNET.DPoint3d>();

            // The DTM comes from the parent rule's referenced entities, not from this component's
            // DTM embeddings.
            var dtmEntity = this.GetReferenceDTMEntity();
            Bentley.TerrainModelNET.DTM dtm = null;
            if (dtmEntity == null)
                return null;
            else
                dtm = dtmEntity.DTM;
            if (dtm == null)
                return null;

            foreach (var existingPoint in existingPoints)
            {
                // Each point is draped separately onto the DTM surface, and only its coordinates
                // are kept.
                var drapedPoint = dtm.DrapePoint(existingPoint);
                drapedPontsForBestFitline.Add(drapedPoint.Coordinates);
            }
            return drapedPontsForBestFitline;
        }

        /// <summary>
        /// A caller that already holds the rule can pass it in to skip the scan in GetParentRule.
        /// </summary>
        public DTMEntity GetReferenceDTMEntity(FlowModelFromDTMAnalysisRule parentRule = null)
        {
            if (parentRule == null)
                parentRule = this.GetParentRule();

            if (parentRule == null)
                return null;

            // Only the first DTMEntity among the rule's referenced entities is used.
            foreach (var entity in parentRule.ReferencedEntities)
            {
                if (entity is DTMEntity)
                    return (entity as DTMEntity);
            }
            return null;
        }

        /// <summary>
        /// Get the attribute used to calculate the water depth on the flowline
        /// </summary>
        public RalmeNo.GeometryModel.ContentManagement.FlowLineWaterDepthFormulaOption WaterDepthFormulaUsed
        {
            get
            {
                // The stored integer is cast straight to the enum, matching the int cast in the
                // setter.
                return (RalmeNo.GeometryModel.ContentManagement.FlowLineWaterDepthFormulaOption)this.GetIntProperty("Formula");
            }


            set
            {
                this.SetIntProperty("Formula", (int)value);
            }
        }

        /// <summary>
        /// Get the rainfall intensity
        /// </summary>
        public double RainfallIntensity
        {
            get
            {
                var value = this.GetDoubleProperty("Rainfall");
                // A non-positive stored value counts as unset. For example, with 0.0 stored and a
                // rule rainfall intensity of 50, the getter returns 50 and writes 50 back, so
                // later reads skip the rule. With no rule, the non-positive value is returned
                // unchanged.
                if (value <= 0.0)
                {
                    var rule = this.GetParentRule();
                    if (rule != null)
                    {
                        value = rule.RainfallIntensity.Value;
                        this.SetDoubleProperty("Rainfall", value);
                    }
                }
                return value;
            }

            set
            {
                this.SetDoubleProperty("Rainfall", value);
            }
        }
    }
};
