/*
 * Registers terrain models (DTMEntity) as a kind of object that can be featurized, at category
 * position 2. FeaturizeEntity acts only on an unnamed DTMEntity. Once the geometric model is
 * fetched or created, it takes the next name for the prefix from the model's surface name set, has
 * the 3D space create a featurized copy with the feature factory, and persists that copy. True
 * means a copy was created and persisted; a named terrain, any other type or a null model gives
 * false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.Rail;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using SCM = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.TerrainModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
	#region TerrainObjectSettingsProvider

    public class TerrainObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "TerrainFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return TerrainObjectSettings.Create();
            }

        public override string Name
            {
            get { return "Terrain"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Terrain"); }
            }

        public override string Description
            {
            get { return "Describes a terrain object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_DTM_Complex"; }
            }

        /// <summary>
        /// Only DTMEntity is listed; a new list is built on each call.
        /// </summary>
        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> supportedTypes = new List<Type>();
            supportedTypes.Add(typeof(DTMEntity));
            return supportedTypes;
            }

        public override uint CategoryOrder
            {
            get { return 2; }
            }

        public override Type DomainClass
            {
            get { return typeof(TerrainObjectSettings); }
            }

        /// <summary>
        /// The name is fetched first because the creation call needs it. PersistChanges receives
        /// the new copy rather than the entity passed in.
        /// </summary>
        public override bool FeaturizeEntity(Entity entityObject, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectSpace)
            {
            DTMEntity terrainEntity = entityObject as DTMEntity;
            if (null != terrainEntity &&
                false == terrainEntity.IsNamed) // only unnamed terrain entity
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace);
                if (null != geometricModel)
                    {
                    // Terrain names come from the surface name set, separate from the linear set
                    // that mesh featurization draws from.
                    string name = geometricModel.SurfaceEntityNameSet.GetNextAvailableName(namePrefix);

                    DTMEntity newTerrainEntity = geometricModel.ThreeDSpace.CreateFeaturizedDTMEntityFromDTMEntity3d(name, terrainEntity, featureFactory);
                    objectSpace.PersistChanges(newTerrainEntity);

                    return true;
                    }
                }
            return false;
            }
        }
    #endregion
    }
