/*
 * Registers the Solid object type and names SolidEntity instances as features. FeaturizeEntity
 * works on the entity in place and creates no new object. For an unnamed solid, it takes the next
 * name for the prefix from the model's SolidEntityNameSet. It adds the solid to that set together
 * with the feature factory, then persists the same solid. A named solid, or any other entity type,
 * returns false.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.Solids;
using Bentley.RalmeNo.GeometryModel;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class SolidObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "SolidFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return SolidObjectSettings.Create ();
            }
        
        public override string Name
            {
            get
                {
                return "Solid";
                }
            }
        
        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("Solid");
                }
            }
        
        public override string Description
            {
            get
                {
                return "Describes a solid object.";
                }
            }

        public override string XmlName 
            {
            get 
                {
                return m_xmlName;
                }
            }
        
        public override string IconName
            {
            get
                {
                return "Civil_Geometry_DesignStandards";
                }
            }
        
        public override IList<Type> GetSupportedEntityTypes()
            {
            // A fresh list is built on each call, holding SolidEntity as the only supported type.
            List<Type> entities = new List<Type>( );
            entities.Add(typeof(SolidEntity));
            return entities;
            }

        public override bool FeaturizeEntity (Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            SolidEntity solidEntity = entity as SolidEntity ;

            // Already named solids are skipped, and a null entity fails the cast and also returns
            // false.
            if (solidEntity != null && !solidEntity.IsNamed)
                {
                // Gets the geometric model, creating it in this object space if it does not exist
                // yet.
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);

                string featureName = geometricModel.SolidEntityNameSet.GetNextAvailableName(namePrefix);
                // Unlike the sight visibility name set, this Add also receives the feature
                // factory.
                geometricModel.SolidEntityNameSet.Add(featureName, solidEntity, featureFactory);
                objectspace.PersistChanges(solidEntity);
                return true;
                }
            return false;
            }
        
        public override uint CategoryOrder
            {
            get
                {
                // Order 9 is also used by the Aquaplaning and Trace Slope providers.
                return 9;
                }
            }
        
        public override Type DomainClass
            {
            get
                {
                return typeof(SolidObjectSettings);
                }
            }
        }
    }
