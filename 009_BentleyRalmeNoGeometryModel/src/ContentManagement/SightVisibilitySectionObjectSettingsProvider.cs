/*
 * Registers the sight visibility section object type and names SightVisibilitySectionNamedEntity
 * instances as features. Unlike the corridor and surface template providers, it does not build a
 * new object. For an unnamed entity, FeaturizeEntity asks the model's
 * SightVisibilitySectionNameSet for the next name for the prefix. It adds the entity to that set
 * under that name and persists the same entity. Entities that are already named, or of another
 * type, return false untouched.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.GeometryModel.SightVisibility;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class SightVisibilitySectionObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "SightVisibilitySectionFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return SightVisibilitySectionObjectSettings.Create ();
            }

        public override string Name
            {
            get
                {
                return "SightVisibility";
                }
            }

        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("SightVisibility");
                }
            }

        public override string Description
            {
            get
                {
                return "Describes a sight visibility section object.";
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
                return "Civil_SightVisibility";
                }
            }

        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> entities = new List<Type>( );
            entities.Add(typeof(SightVisibilitySectionNamedEntity));
            return entities;
            }

        public override bool FeaturizeEntity (Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            // The as-cast yields null for a null entity or any other type, so both cases reach
            // return false.
            SightVisibilitySectionNamedEntity visibilitySectionNamedEntity = entity as SightVisibilitySectionNamedEntity;

            if (visibilitySectionNamedEntity != null && !visibilitySectionNamedEntity.IsNamed)
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectspace);

                // The name is fetched before Add, so the entity is stored under the name the set
                // handed out.
                string featureName = geometricModel.SightVisibilitySectionNameSet.GetNextAvailableName(namePrefix);
                geometricModel.SightVisibilitySectionNameSet.Add(featureName, visibilitySectionNamedEntity);
                // Persisting comes after Add; the entity passed in is the object that is saved.
                objectspace.PersistChanges(visibilitySectionNamedEntity);
                return true;
                }
            return false;
            }

        public override uint CategoryOrder
            {
            get
                {
                // Order 10 is also used by the Cant provider.
                return 10;
                }
            }

        public override Type DomainClass
            {
            get
                {
                return typeof(SightVisibilitySectionObjectSettings);
                }
            }
        }                            
    }
