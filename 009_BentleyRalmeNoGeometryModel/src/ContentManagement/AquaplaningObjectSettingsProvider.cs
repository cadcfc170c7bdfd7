/*
 * Registers the Aquaplaning object type with content management. It hands the
 * ApplicationObjectSettingsProvider base a settings factory, fixed identifying names, an icon, a
 * menu order and a domain class. It lists no supported entity types, and it keeps the type out of
 * the set-feature dialog.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class AquaplaningObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        /// <summary>
        /// XmlName returns this constant unchanged.
        /// </summary>
        private const string m_xmlName = "AquaplaningFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return AquaplaningObjectSettings.Create ();
            }

        public override string Name
            {
            get
                {
                return "Aquaplaning";
                }
            }

        public override string DisplayName
            {
            get
                {
                // The localization key is the same string that Name returns.
                return StringLocalizer.Instance.GetLocalizedString("Aquaplaning");
                }
            }

        public override string Description
            {
            get
                {
                return "Describes an Aquaplaning object.";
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
                return "civil_terrain_analysis_aquaplaning";
                }
            }
        
        public override uint CategoryOrder
            {
            get
                {
                // Order 9 is also used by the Trace Slope and Solid providers.
                return 9;
                }
            }

        public override Type DomainClass
            {
            get
                {
                return typeof(AquaplaningObjectSettings);
                }
            }

        public override bool DisplayInSetFeatureDialog
            {
            get
                {
                return false;
                }
            }

        public override IList<Type> GetSupportedEntityTypes()
            {
            // Returns null rather than an empty list, so any caller that iterates the result must
            // test for null first.
            return null;
            }
        }
    }
