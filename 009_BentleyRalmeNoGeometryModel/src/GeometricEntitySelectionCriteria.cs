/*
 * Holds the filter settings for picking geometric entities: component include and exclude lists,
 * parent entities, nested-entity criteria, a referenced-model search depth, a feature definition
 * name and several flags. Only AllowIntervals and ObjectSettingsName are checked in this class,
 * inside AcceptPreEventCheck, after the base criteria have accepted the object. The other settings
 * are only stored and exposed for code that reads them. The checks run in a fixed order and each
 * runs only while the response is still accepted, so the first rejection and its message are what
 * the caller gets.
 */
using System;
using System.Collections.Generic;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.ContentManagementModel;

namespace Bentley.RalmeNo.GeometryModel
    {
    public class GeometricEntitySelectionCriteria : ObjectSelectionCriteria
        {
        /// <summary>
        /// Sentinel values for SearchReferenceModelsDepth; the field starts at
        /// SearchAllReferencedModels (-1).
        /// </summary>
        public const int SearchAllReferencedModels = -1;
        public const int SearchNoReferencedModels = 0;

        /// <summary>
        /// All three lists start empty and are never null; Add does not check for duplicates, so
        /// the same item can appear more than once.
        /// </summary>
        private IList<GeometricComponent> m_componentsToExclude = new List<GeometricComponent> ();
        private IList<GeometricComponent> m_specificComponentsToInclude = new List<GeometricComponent> ();
        private IList<GeometricEntity> m_parentGeometricEntitiesToInclude = new List<GeometricEntity> ();
        /// <summary>
        /// Both nested criteria start as null until a caller assigns them.
        /// </summary>
        private EntitiesNestedInComponentsCriteria m_entitiesNestedInComponentsCriteria;
        private EntitiesNestedInParentGeometricEntitiesCriteria m_entitiesNestedInParentGeometricEntitiesCriteria;
        private int m_searchReferenceModelsDepth = SearchAllReferencedModels;
        private string m_objectSettingsName;
        /// <summary>
        /// AllowIntervals starts true, so intervals pass unless a caller turns it off; the other
        /// Boolean flags start false.
        /// </summary>
        private Boolean m_allowIntervals = true;
        private Boolean m_allowConstructionObjects;
        private Boolean m_byTemplatePointNames;
        private Boolean m_superelevationPointsOnly;

        public GeometricEntitySelectionCriteria ()
            {
            }

        /// <summary>
        /// The setter stores any Int32 unchecked, including values other than the two sentinels.
        /// </summary>
        public Int32 SearchReferenceModelsDepth
            {
            get
                {
                return m_searchReferenceModelsDepth;
                }
            set
                {
                m_searchReferenceModelsDepth = value;
                }
            }

        public EntitiesNestedInComponentsCriteria EntitiesNestedInComponentsCriteria
            {
            get
                {
                return m_entitiesNestedInComponentsCriteria;
                }
            set
                {
                m_entitiesNestedInComponentsCriteria = value;
                }
            }

        public EntitiesNestedInParentGeometricEntitiesCriteria EntitiesNestedInParentGeometricEntitiesCriteria
            {
            get
                {
                return m_entitiesNestedInParentGeometricEntitiesCriteria;
                }
            set
                {
                m_entitiesNestedInParentGeometricEntitiesCriteria = value;
                }
            }

        /// <summary>
        /// Returned as ICollection, so callers can add, remove or clear the live exclude list
        /// directly; the two include lists are returned as IEnumerable and change only through the
        /// Add and Clear methods.
        /// </summary>
        public ICollection<GeometricComponent> ComponentsToExclude
            {
            get
                {
                return m_componentsToExclude;
                }
            }

        public IEnumerable<GeometricComponent> SpecificComponentsToInclude
            {
            get
                {
                return m_specificComponentsToInclude;
                }
            }

        public IEnumerable<GeometricEntity> ParentGeometricEntitiesToInclude
            {
            get
                {
                return m_parentGeometricEntitiesToInclude;
                }
            }

        /// <summary>
        /// Uses List.Contains, so the match follows GeometricComponent's Equals.
        /// </summary>
        public Boolean IsComponentInSpecificComponentsToInclude (GeometricComponent testComponent)
            {
            return m_specificComponentsToInclude.Contains (testComponent);
            }

        public void AddComponentsToInclude (GeometricComponent specificComponentToInclude)
            {
            m_specificComponentsToInclude.Add (specificComponentToInclude);
            }

        /// <summary>
        /// Each item is appended in order; a null sequence makes the foreach throw
        /// NullReferenceException before anything is added.
        /// </summary>
        public void AddComponentsToInclude (IEnumerable<GeometricComponent> specificComponentsToInclude)
            {
            foreach (GeometricComponent currComponent in specificComponentsToInclude)
                {
                m_specificComponentsToInclude.Add (currComponent);
                }
            }

        public void ClearSpecificComponentsToInclude ()
            {
            m_specificComponentsToInclude.Clear ();
            }

        public void AddComponentToExclude (GeometricComponent componentToExclude)
            {
            m_componentsToExclude.Add (componentToExclude);
            }

        /// <summary>
        /// Same behaviour as the include overload: items appended one by one, duplicates kept, null
        /// sequence throws.
        /// </summary>
        public void AddComponentsToExclude (IEnumerable<GeometricComponent> componentsToExclude)
            {
            foreach (GeometricComponent currComponent in componentsToExclude)
                {
                m_componentsToExclude.Add (currComponent);
                }
            }

        public void ClearComponentsToExclude ()
            {
            m_componentsToExclude.Clear ();
            }

        /// <summary>
        /// Uses List.Contains, so the match follows GeometricEntity's Equals.
        /// </summary>
        public Boolean IsEntityInParentGeometricEntitiesToInclude (GeometricEntity testEntity)
            {
            return m_parentGeometricEntitiesToInclude.Contains (testEntity);
            }

        public void AddParentGeometricEntitiesToInclude (GeometricEntity specificParentGeometricEntitiesToInclude)
            {
            m_parentGeometricEntitiesToInclude.Add (specificParentGeometricEntitiesToInclude);
            }

        /// <summary>
        /// Appends every entity of the sequence; a null sequence throws at the foreach.
        /// </summary>
        public void AddParentGeometricEntitiesToInclude (IEnumerable<GeometricEntity> specificParentGeometricEntitiesToInclude)
            {
            foreach (GeometricEntity currEntity in specificParentGeometricEntitiesToInclude)
                {
                m_parentGeometricEntitiesToInclude.Add (currEntity);
                }
            }

        public void ClearParentGeometricEntitiesToInclude ()
            {
            m_parentGeometricEntitiesToInclude.Clear ();
            }

        /// <summary>
        /// Get or set the feature definition (ObjectSettings) name to search for. If set, objects whose feature definition name does not match it, or one of its alternate names, are rejected.
        /// Note that this filter does *not* replace the other filters.  Ultimately this filter functions as an 'and' to the others, ie,
        /// they must all be true to satisfy the search.  The exception to this is the alternate names, which are 'or'd' together.
        /// </summary>
        public String ObjectSettingsName
            {
            get
                {
                return m_objectSettingsName;
                }
            set
                {
                m_objectSettingsName = value;
                }
            }

        /// <summary>
        /// Stored only; no check in this class reads ByTemplatePointNames or
        /// SuperelevationPointsOnly.
        /// </summary>
        public Boolean ByTemplatePointNames
            {
            get
                {
                return m_byTemplatePointNames;
                }
            set
                {
                m_byTemplatePointNames = value;
                }
            }
        
        public Boolean SuperelevationPointsOnly
            {
            get
                {
                return m_superelevationPointsOnly;
                }
            set
                {
                m_superelevationPointsOnly = value;
                }
            }

        /// <summary>
        /// Read by AcceptPreEventCheck: when false, interval linear entities are rejected.
        /// </summary>
        public Boolean AllowIntervals
            {
            get
                {
                return m_allowIntervals;
                }
            set
                {
                m_allowIntervals = value;
                }
            }

        /// <summary>
        /// Stored only; no check in this class reads it.
        /// </summary>
        public Boolean AllowConstructionObjects
            {
            get
                {
                return m_allowConstructionObjects;
                }
            set
                {
                m_allowConstructionObjects = value;
                }
            }

        /// <summary>
        /// True when the entity's feature definition name equals testName or one of the alternate names
        /// returned for testName and the entity's type. A null entity, or an entity with no
        /// ObjectSettings, never matches.
        /// </summary>
        private Boolean CheckAlternateNameMatch (String testName, Model.FeaturizedEntity entity)
            {
            // A null entity or missing ObjectSettings falls through to false, so the name filter
            // rejects such objects.
            if (entity != null && entity.ObjectSettings != null)
                {
                if (entity.ObjectSettings.Name == testName)
                    return true;
                // See if test name is the other name used in new ContentManagement (FeatureDefinition.DisplayName).  Only needed for certain legacy named objects.
                foreach (String subType in ContentManagementModel.ContentManagementModel.GetAlternateNames (testName, entity.GetType ()))
                    {
                    // The exact name was already compared, so only the alternate names returned
                    // for testName and the entity's runtime type are tried here.
                    if (entity.ObjectSettings.Name == subType)
                        return true;
                    }
                }
            return false;
            }

        protected override ObjectSelectionCriteriaResponse AcceptPreEventCheck (IObjectTracker objectSpace, Object testObject)
            {
            // The base check runs first; if it rejects, both checks below are skipped and the base
            // response is returned unchanged.
            ObjectSelectionCriteriaResponse toReturn = base.AcceptPreEventCheck (objectSpace, testObject);
            if (toReturn.Accepted)
                {
                // extra block for long boolean statement
                if (!AllowIntervals)
                    {
                    // An object counts as an interval only when it is a LinearEntity2d with a
                    // non-null BaseLinearEntity2d; objects of any other type pass this check.
                    LinearEntity2d testLinear = testObject as LinearEntity2d;
                    if (testLinear != null && testLinear.BaseLinearEntity2d != null)
                        {
                        toReturn = new ObjectSelectionCriteriaResponse (false, "Can Not select Intervals");
                        }
                    }
                }
            if (toReturn.Accepted)
                {
                // A null or empty ObjectSettingsName turns the feature definition filter off.
                if (!String.IsNullOrEmpty (this.ObjectSettingsName))
                    {
                    // Example: with ObjectSettingsName set, an object that is not a
                    // FeaturizedEntity casts to null, CheckAlternateNameMatch returns false, and
                    // the object is rejected.
                    Model.FeaturizedEntity entity = testObject as Model.FeaturizedEntity;
                    // testName itself and its alternate names are compared. The match
                    // succeeds if the entity's name equals testName or appears among the alternates
                    // GetAlternateNames returns.
                    if (!CheckAlternateNameMatch (ObjectSettingsName, entity))
                        {
                        // Replaces the accepted response, so this message reaches the caller.
                        toReturn = new ObjectSelectionCriteriaResponse (false, "Object does not have correct FeatureDef");
                        }
                    }
                }
            return toReturn;
            }

        }
    }
