/*
 * Registers the Trace Slope object type with content management, giving its settings factory,
 * names, icon, menu order and domain class. It is kept out of the set-feature dialog, and it lists
 * no supported entity types.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using System.Runtime.CompilerServices;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    public class SlopeTraceObjectSettingsProvider : ApplicationObjectSettingsProvider
        {
        /// <summary>
        /// XmlName returns this constant unchanged.
        /// </summary>
        private const string m_xmlName = "SlopeTraceFeatureDefinition";

        public override ApplicationObjectSettings CreateApplicationObjectSettings ()
            {
            return SlopeTraceObjectSettings.Create ();
            }

        public override string Name
            {
            get
                {
                // Name and the localization key read "TraceSlope", while the XML name and the
                // settings class read "SlopeTrace".
                return "TraceSlope";
                }
            }

        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("TraceSlope");
                }
            }

        public override string Description
            {
            get
                {
                return "Describes a Trace Slope object.";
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
                return "Civil_Trace_Slope";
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
            // Returns null, not an empty list, so any caller that iterates the result must check
            // for null.
            return null;
            }
        
        public override uint CategoryOrder
            {
            get
                {
                // Order 9 is also used by the Aquaplaning and Solid providers.
                return 9;
                }
            }

        public override Type DomainClass
            {
            get
                {
                return typeof(SlopeTraceObjectSettings);
                }
            }
        }
    }
