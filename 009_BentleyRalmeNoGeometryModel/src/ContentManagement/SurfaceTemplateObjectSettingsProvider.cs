/*
 * Registers the Surface Template object type and turns DTM mesh components into named surface
 * template features. FeaturizeEntity follows the linear template provider. For an unnamed
 * DTMMeshComponent, it gets or creates the geometric model and takes a name from
 * GeometricComponentNameSet. It then has ThreeDSpace build a new featurized component from the
 * original and persists that new component. Other entity types, named components or a null model
 * give false.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.ScalableMesh;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class SurfaceTemplateObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        private const string m_xmlName = "SurfaceTemplateFeatureDefinition";
        
        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return SurfaceTemplateObjectSettings.Create ();
            }

        public override string Name
            {
            get
                {
                return "SurfaceTemplate";
                }
            }

        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("SurfaceTemplate");
                }
            }

        public override string Description
            {
            get
                {
                return "Describes a Surface Template object.";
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
                return "Civil_ObjectCreateDTMMesh";
                }
            }

        public override IList<Type> GetSupportedEntityTypes()
            {
            List<Type> entities = new List<Type>( );
            // DTMMeshComponent is the only entity type listed.
            entities.Add(typeof(DTMMeshComponent));
            return entities;
            }
        
        public override bool FeaturizeEntity (Entity entityObject, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectSpace)
            {
            DTMMeshComponent dtmMeshComponent = entityObject as DTMMeshComponent;

            // Named components and non-mesh entities, including null, skip all work and return
            // false.
            if (dtmMeshComponent != null && !dtmMeshComponent.IsNamed)
                {
                GeometricModel geometricModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace);

                // If the model cannot be obtained even after the create attempt, nothing is named
                // or created.
                if (geometricModel != null)
                    {
                    // Uses the same GeometricComponentNameSet as linear template corridors, so
                    // both kinds of feature take their names from one set.
                    string featureName = geometricModel.GeometricComponentNameSet.GetNextAvailableName(namePrefix);
                    DTMMeshComponent featurizedDtmMeshComponent = geometricModel.ThreeDSpace.CreateFeaturizedDTMMeshComponentFromDTMMeshComponent(featureName, dtmMeshComponent, featureFactory);
                    // The new component returned by ThreeDSpace is persisted; the source component
                    // is not passed to PersistChanges.
                    objectSpace.PersistChanges(featurizedDtmMeshComponent);
                    return true;
                    }
                }

            return false;
            }
        
        public override uint CategoryOrder
            {
            get
                {
                // Order 6 places it right after the linear template provider's 5 among these
                // providers.
                return 6;
                }
            }

        public override Type DomainClass
            {
            get
                {
                return typeof(SurfaceTemplateObjectSettings);
                }
            }
        }
    }
