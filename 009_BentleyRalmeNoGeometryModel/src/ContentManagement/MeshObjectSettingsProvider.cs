/*
 * Registers mesh surfaces as a kind of object that can be featurized. FeaturizeEntity acts only on
 * an unnamed MeshSurfaceEntity: it fetches or creates the geometric model, takes the next name for
 * the given prefix and asks the 3D space for a featurized copy built with the feature factory. It
 * then persists that copy through the object space. It returns true only when that copy was made;
 * any other entity type, a named mesh or a null model gives false.
 */
using Tc = Bentley.RalmeNo.ContentManagementModel.ContentManagementModel;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
	#region MeshObjectSettingsProvider

    public class MeshObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "MeshFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings()
            {
            return MeshObjectSettings.Create();
            }

        public override string Name
            {
            get { return "Mesh"; }
            }

        public override string DisplayName
            {
            get { return StringLocalizer.Instance.GetLocalizedString("Mesh"); }
            }

        public override string Description
            {
            get { return "Describes a mesh object."; }
            }

        public override string XmlName
            {
            get { return m_xmlName; }
            }

        public override string IconName
            {
            get { return "Civil_DTM_Mesh"; }
            }

        /// <summary>
        /// Only MeshSurfaceEntity is listed; a new list is built on each call.
        /// </summary>
        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> supportedTypes = new List<Type>();
            supportedTypes.Add(typeof(MeshSurfaceEntity));
            return supportedTypes;
            }

        /// <summary>
        /// The name is fetched before the copy is created because the creation call takes it as an
        /// argument. PersistChanges receives the new copy, not the entity that was passed in.
        /// </summary>
        public override bool FeaturizeEntity(Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            MeshSurfaceEntity meshEntity = entity as MeshSurfaceEntity;
            if (null != meshEntity &&
                false == meshEntity.IsNamed) // only unnamed Mesh entity
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);
                if (null != geometricModel)
                    {
                    string name = geometricModel.LinearEntityNameSet.GetNextAvailableName(namePrefix);

                    MeshSurfaceEntity newMesh = geometricModel.ThreeDSpace.CreateFeaturizedMeshSurfaceEntityFromMeshSurfaceEntity(name, meshEntity, featureFactory);
                    objectspace.PersistChanges(newMesh);

                    return true;
                    }
                }
            return false;
            }

        /// <summary>
        /// Category position 9, the highest among the providers here.
        /// </summary>
        public override uint CategoryOrder
            {
            get { return 9; }
            }

        public override Type DomainClass
            {
            get { return typeof(MeshObjectSettings); }
            }
        }
    #endregion
    }
