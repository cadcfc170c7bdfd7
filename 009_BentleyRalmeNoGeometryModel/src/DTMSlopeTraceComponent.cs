#pragma warning disable 1591,1573,1572,1570,0108,0109

using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.GeometryModel.ContentManagement;


namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Holds a DTM Slope Trace alignment and its pond alignments along with geometric entities 
    /// such as points and linear entities that can be associated to a DTM Slope Trace alignment. Also, 
    /// holds settings for the alignment representing the trace, alignments representing the pond at the 
    /// selected tip points and points representing low points. 
    /// </summary>
    public class DTMSlopeTraceComponent : GeometricComponent
    {
        private const String className = "Bentley.RalmeNo.GeometryModel.DTMSlopeTraceComponent";

        /// <summary>
        /// Each tag keeps one group of embedded entities apart. The getters cast by tag, so an
        /// entity filed under the trace or pond tag must be a LinearEntity3d, and one under the low
        /// point tag must be a PointEntity. Anything else throws InvalidCastException when the
        /// group is read.
        /// </summary>
        private const String TAG_TraceLinearEntity3d = "Bentley.RalmeNo.GeometryModel.DTMSlopeTraceComponent.TraceLinearEntity3d";
        private const String TAG_PondLinearEntity3d = "Bentley.RalmeNo.GeometryModel.DTMSlopeTraceComponent.PondLinearEntity3d";
        private const String TAG_LowPointEntity = "Bentley.RalmeNo.GeometryModel.DTMSlopeTraceComponent.LowPointEntity";


        /// <summary>
        /// Passing false to the base gives this instance no new sync id. It is only reached through
        /// Create.
        /// </summary>
        private DTMSlopeTraceComponent() : base(false) { }

        protected internal DTMSlopeTraceComponent(bool assignNewSyncId) : base(assignNewSyncId) { }

        internal static DTMSlopeTraceComponent Create()
        {
            return new DTMSlopeTraceComponent();
        }

        /// <summary>
        /// Unlike Create, this constructor assigns a new sync id and binds the Component to the
        /// given space.
        /// </summary>
        public DTMSlopeTraceComponent(GeometricSpace geomSpace)
              : base(geomSpace, true)
        {

        }

        ///<summary>
        ///Extracts GeometricEntity objects from this Component. 
        ///</summary>
        ///<returns>a list of GeometricEntity objects</returns>
        protected override List<Object> VirtualGetObjectsToCopy()
        {

            // The order is trace entities, then pond entities, then low points, then all embedded
            // elements. The tagged groups are themselves added through AddEmbeddedElement, so they
            // also come back from GetEmbeddedElements.
            List<Object> resultList = new List<Object>();
            // Extract GeometricEntity objects from this Component.
            foreach (LinearEntity3d entity in GetTraceLinearEntity3ds())
            {
                AddElementToResultList(entity, resultList);
            }
            foreach (LinearEntity3d entity in GetPondLinearEntity3ds())
            {
                AddElementToResultList(entity, resultList);
            }
            foreach (PointEntity entity in GetLowPointEntities())
            {
                AddElementToResultList(entity, resultList);
            }

            // Extract GeometricEntity objects that are "copied" as a part of a Component as 'Embedded Geometric Entities'. 
            foreach (GeometricEntity entity in GetEmbeddedElements())
            {
                AddElementToResultList(entity, resultList);
            }

            return resultList;
        }

        /// <summary>
        /// Feature definition used to manage application aspects of this Component.
        /// </summary>
        override public Type ApplicationFeatureDefinitionType
        {
            // This must match the type that SlopeTraceObjectSettings looks up in ObjectSettings.
            get { return typeof(ContentManagement.SlopeTraceObjectSettings); }
        }



        /// <summary>
        /// Convenience accessor for the GeometricModelRule.
        /// </summary>
        public DTMSlopeTraceRule ParentRule
        {
            get { return GetAffectingRule<DTMSlopeTraceRule>(); }
        }
        ///<summary>
        ///Adds a LinearEntity3d object to this Component.
        ///</summary>
        ///<param name="entity">the LinearEntity3d to add to the Component</param>
        internal void AddTraceLinearEntity3d(LinearEntity3d entity)
        {
            // The duplicate check only looks at entities under the trace tag, so the same entity
            // can still be filed under another tag. Each add rebuilds and scans the whole group.
            if (!TraceLinearEntity3dExists(entity))
                AddEmbeddedElement(entity, TAG_TraceLinearEntity3d);
        }

        ///<summary>
        /// Clears all LinearEntity3d objects from the Component
        ///</summary>
        internal void ClearAllTraceLinearEntity3ds()
        {
            // Only references under the trace tag are removed. Pond and low point entities stay.
            RemoveGeometricEntityReferences(TAG_TraceLinearEntity3d);
        }

        ///<summary>
        /// Gets the list of LinearEntity3d objects in the Component
        ///</summary>
        ///<returns>a list of LinearEntity3d</returns> 
        public IList<LinearEntity3d> GetTraceLinearEntity3ds()
        {
            List<LinearEntity3d> notches = new List<LinearEntity3d>();
            // This returns a new list on each call. Changing it does not change the Component, and
            // it is empty when nothing carries this tag.
            foreach (GeometricEntityReference entityReference in GetGeometricEntityReferences(TAG_TraceLinearEntity3d))
            {
                LinearEntity3d entity = (LinearEntity3d)entityReference.ReferencedGeometricEntity;
                notches.Add(entity);
            }
            return notches;
        }

        private bool TraceLinearEntity3dExists(GeometricEntity geometricEntity)
        {
            foreach (LinearEntity3d entity in GetTraceLinearEntity3ds())
            {
                // This uses ==, so it finds the same entity object, not an equal copy.
                if (entity == geometricEntity)
                    return true;
            }
            return false;
        }
        ///<summary>
        ///Adds a LinearEntity3d object to this Component.
        ///</summary>
        ///<param name="entity">the LinearEntity3d to add to the Component</param>
        internal void AddPondLinearEntity3d(LinearEntity3d entity)
        {
            // The check covers the pond group only, as with trace entities.
            if (!PondLinearEntity3dExists(entity))
                AddEmbeddedElement(entity, TAG_PondLinearEntity3d);
        }

        ///<summary>
        /// Clears all LinearEntity3d objects from the Component
        ///</summary>
        internal void ClearAllPondLinearEntity3ds()
        {
            RemoveGeometricEntityReferences(TAG_PondLinearEntity3d);
        }

        ///<summary>
        /// Gets the list of LinearEntity3d objects in the Component
        ///</summary>
        ///<returns>a list of LinearEntity3d</returns> 
        public IList<LinearEntity3d> GetPondLinearEntity3ds()
        {
            List<LinearEntity3d> notches = new List<LinearEntity3d>();
            foreach (GeometricEntityReference entityReference in GetGeometricEntityReferences(TAG_PondLinearEntity3d))
            {
                LinearEntity3d entity = (LinearEntity3d)entityReference.ReferencedGeometricEntity;
                notches.Add(entity);
            }
            return notches;
        }

        private bool PondLinearEntity3dExists(GeometricEntity geometricEntity)
        {
            foreach (LinearEntity3d entity in GetPondLinearEntity3ds())
            {
                if (entity == geometricEntity)
                    return true;
            }
            return false;
        }
        ///<summary>
        ///Adds a PointEntity object to this Component.
        ///</summary>
        ///<param name="entity">the PointEntity to add to the Component</param>
        internal void AddLowPoint(PointEntity entity)
        {
            // The check covers the low point group only, as with trace entities.
            if (!LowPointEntityExists(entity))
                AddEmbeddedElement(entity, TAG_LowPointEntity);
        }

        ///<summary>
        /// Clears all PointEntity objects from the Component
        ///</summary>
        internal void ClearAllLowPoints()
        {
            RemoveGeometricEntityReferences(TAG_LowPointEntity);
        }

        ///<summary>
        /// Gets the list of PointEntity objects in the Component
        ///</summary>
        ///<returns>a list of PointEntity</returns> 
        public IList<PointEntity> GetLowPointEntities()
        {
            List<PointEntity> notches = new List<PointEntity>();
            foreach (GeometricEntityReference entityReference in GetGeometricEntityReferences(TAG_LowPointEntity))
            {
                PointEntity entity = (PointEntity)entityReference.ReferencedGeometricEntity;
                notches.Add(entity);
            }
            return notches;
        }

        private bool LowPointEntityExists(GeometricEntity geometricEntity)
        {
            foreach (PointEntity entity in GetLowPointEntities())
            {
                if (entity == geometricEntity)
                    return true;
            }
            return false;
        }


        /// <summary>
        /// Returns settings for the LinearGeometryAspect aspect used by the horizontal alignment representing the trace. 
        /// </summary>
        virtual public LinearGeometryAspect TraceGeometryAspect
        {
            get
            {
                // The result is null when there are no settings or when the stored aspect is not a
                // LinearGeometryAspect.
                SlopeTraceObjectSettings settings = this.SlopeTraceObjectSettings;
                if (settings != null)
                    return settings.TraceGeometryAspect as LinearGeometryAspect;
                return null;
            }

        }

        /// <summary>
        /// Returns settings for the LinearGeometryAspect aspect used by the horizontal alignment representing the pond. 
        /// </summary>
        virtual public LinearGeometryAspect PondGeometryAspect
        {
            get
            {
                // The result is null when there are no settings or when the stored aspect is not a
                // LinearGeometryAspect.
                SlopeTraceObjectSettings settings = this.SlopeTraceObjectSettings;
                if (settings != null)
                    return settings.PondGeometryAspect as LinearGeometryAspect;
                return null;
            }

        }

        /// <summary>
        /// Returns settings for the PointGeometryAspect aspect used by the PointEntity representing the low points. 
        /// </summary>
        virtual public PointGeometryAspect LowPointGeometryAspect
        {
            get
            {
                // The result is null when there are no settings or when the stored aspect is not a
                // PointGeometryAspect.
                SlopeTraceObjectSettings settings = this.SlopeTraceObjectSettings;
                if (settings != null)
                    return settings.LowPointGeometryAspect as PointGeometryAspect;
                return null;
            }

        }

        /// <summary>
        /// Returns application-specific object settings for this DTMSlopeTraceComponent.
        /// </summary>
        virtual public SlopeTraceObjectSettings SlopeTraceObjectSettings
        {
            get
            {
                SlopeTraceObjectSettings definition;
                // ObjectSettings is tested first so that a Component without settings yields null
                // instead of throwing. The result is also null when no SlopeTraceObjectSettings
                // are stored.
                if (null != ObjectSettings && ObjectSettings.TryGetApplicationObjectSettings<SlopeTraceObjectSettings>(out definition))
                    return definition;
                return null;
            }
        }
    }


}
