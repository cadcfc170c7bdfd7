/*
 * Registers the Cant object type with content management, supplying its settings factory, names,
 * icon, menu order and domain class. It lists CantEntity as its one supported entity type, yet
 * FeaturizeEntity throws for every entity. Through this provider, that listed type therefore has
 * no path to becoming a named feature.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.GeometryModel.Rail;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class CantObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        /// <summary>
        /// XmlName returns this constant unchanged.
        /// </summary>
        private const string m_xmlName = "CantFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return CantObjectSettings.Create ();
            }

        public override string Name
            {
            get
                {
                return "Cant";
                }
            }

        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("Cant");
                }
            }

        public override string Description
            {
            get
                {
                return "Describes a Cant object.";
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
                return "Civil_Rail_CreateCant";
                }
            }
        
        public override uint CategoryOrder
            {
            get
                {
                // Order 10 is also used by the sight visibility section provider.
                return 10;
                }
            }

        public override Type DomainClass
            {
            get
                {
                return typeof(CantObjectSettings);
                }
            }

        public override IList<Type> GetSupportedEntityTypes()
            {
            // A new list is built on each call, so a caller may change the returned list without
            // affecting later calls.
            List<Type> entities = new List<Type>( );
            entities.Add(typeof(CantEntity));
            return entities;
            }

        public override bool FeaturizeEntity (Entity entity, string namePrefix, IFeatureFactory featureFactory, IObjectSpace objectspace)
            {
            // Throws NotSupportedException for any input, including null, instead of returning
            // false.
            throw new NotSupportedException( );
            }
        }
    }
