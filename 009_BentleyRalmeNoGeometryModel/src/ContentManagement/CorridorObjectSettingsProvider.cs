/*
 * Registers corridors as a kind of object that can be featurized, accepting only corridors that
 * carry a corridor rule. IsSupportedEntity rejects every other entity. FeaturizeEntity creates a
 * named, featurized copy in the 3D space only for an unnamed corridor with a rule, names it from
 * the model's geometric component name set and persists it through the object space. Unlike the
 * other providers here, FeaturizeEntity returns true even when it creates nothing.
 */
using Bentley.RalmeNo.GeometryModel.Rail;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.GeometryModel.Roadway;
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Collections;
using System.Collections.Generic;
using SCM = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;


namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
	#region  CorridorObjectSettingsProvider

    public class CorridorObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "CorridorFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return CorridorObjectSettings.Create();
            }

        public override string Name
            {
            get { return "Corridor"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Corridor"); }
            }

        public override string Description
            {
            get { return "Describes a corridor object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_Corridor_Create"; }
            }

        /// <summary>
        /// Category position 3, after alignment (1) and terrain (2).
        /// </summary>
        public override uint CategoryOrder
            {
            get { return 3; }
            }

        public override Type DomainClass
            {
            get { return typeof(CorridorObjectSettings); }
            }

        /// <summary>
        /// Only Corridor is listed; a new list is built on each call.
        /// </summary>
        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> supportedTypes = new List<Type>();
            supportedTypes.Add(typeof(Corridor));
            return supportedTypes;
            }

        /// <summary>
        /// Returns false for null, for any entity that is not a Corridor, and for a corridor whose
        /// rule is null. FeaturizeEntity tests the same rule condition, so the two agree on which
        /// corridors qualify.
        /// </summary>
        public override bool IsSupportedEntity(Entity entity, ObjectSettings objectSettings)
            {
            if (null == entity)
                return false;

            if (entity is Corridor corridorEntity)
                {
                return (null != corridorEntity.CorridorRule); // Only featurize corridor with rules.
                }
            return false;
            }

        /// <summary>
        /// A copy is made only when all three conditions hold: the entity is a Corridor, its rule
        /// is set and it has no name. For example, a named corridor with a rule skips creation and
        /// still returns true, and so do a null entity and a null geometric model.
        /// </summary>
        public override bool FeaturizeEntity(Model.Entity entity, string namePrefix, Model.IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            Corridor corridorEntity = entity as Corridor;
            if (null != corridorEntity && null != corridorEntity.CorridorRule
                && false == corridorEntity.IsNamed) // only unnamed corridor
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);
                if (null != geometricModel)
                    {
                    // Corridor names come from the geometric component name set, not from the
                    // linear or surface sets that the other providers use.
                    string name = geometricModel.GeometricComponentNameSet.GetNextAvailableName(namePrefix);

                    Corridor newCorridorEntity = geometricModel.ThreeDSpace.CreateFeaturizedCorridorFromCorridor(name, corridorEntity, featureFactory);
                    objectspace.PersistChanges(newCorridorEntity);

                    return true;
                    }
                }
            return true; // Can't featurize, but return true to force refresh for non featurized 
            }
        }
    #endregion
    }
