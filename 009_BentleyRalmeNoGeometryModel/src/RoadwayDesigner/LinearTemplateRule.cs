using System;
using System.Globalization;
using System.Linq;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using System.Xml;
using Bentley.Exceptions;
using Bentley.RalmeNo.Geometry.BNA;
using Bentley.RalmeNo.GeometryModel.ContentManagement;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner
    {
    /// <summary>
    /// A rule class for Linear Templates.
    /// </summary>
    /// <remarks>Use <see cref="LinearTemplateCreationRule"/> class to create the rule.</remarks>
    /// <seealso cref="LinearTemplateCreationRule"/>
    public sealed class LinearTemplateRule : BaseCorridorRule
        {
        /// <summary>
        /// The GUID of this rule type as stored in ECData.
        /// </summary>
        public static readonly Guid TAG_LinearTemplateRule = new Guid("{1001216A-F871-4a13-BC32-BE5DE2796DE8}");

        // PROPERTIES
        private double m_exteriorArc;
        private bool m_bMirror;
        private bool m_bReflect;


        #region Construction
        // Private construction
        private LinearTemplateRule()
            : base()
            { }

        /// <summary>
        /// Factory method to create a new LinearTemplateRule rule.
        /// </summary>
        /// <remarks>This function is used by LinearTemplateCreationRule to instantiate a new and initalized LinearTemplateRule.</remarks>
        //Returns a valid LinearTemplateRule with defaults
        static internal LinearTemplateRule Create()
            {
            // The rule starts with an exterior arc of 0, mirror and reflect off, and no corridor
            // or base reference.
            return new LinearTemplateRule();
            }

        // Internal construction
        internal LinearTemplateRule(CivilModel civilModel, Corridor corridor, LinearEntity baseReference)
            : base(civilModel, corridor, baseReference)
            { }



        /// <summary>
        /// Gets or sets the exterior arc of the template.
        /// </summary>
        /// <remarks>Use this method to specifiy the exterior arc of the template.</remarks>
        public double ExteriorArc
            {
            get { return m_exteriorArc; }
            set
                {
                m_exteriorArc = value;
                }
            }


        /// <summary>
        /// Gets or sets the mirror flag of the template.
        /// </summary>
        public bool Mirror
            {
            get { return m_bMirror; }
            set
                {
                m_bMirror = value;
                }
            }

        /// <summary>
        /// Gets or sets the reflect flag of the template.
        /// </summary>
        public bool Reflect
            {
            get { return m_bReflect; }
            set
                {
                m_bReflect = value;
                }
            }

        /// <summary>
        /// Gets a <see cref="LinearTemplateObjectSettings"/> object defining additional settings for the <see cref="Corridor"/> target.
        /// </summary>
        public LinearTemplateObjectSettings Settings
            {
            get
                {
                LinearTemplateObjectSettings settings = null;
                // Returns null when there is no target corridor, when it has no object settings,
                // or when the lookup finds no LinearTemplateObjectSettings.
                TargetCorridor?.ObjectSettings?.TryGetApplicationObjectSettings(out settings);
                return settings;
                }
            }
        #endregion Construction

        #region Public methods

        /// <summary>
        /// Adds the given distance entry with the given <see cref="Template"/> to the rule.
        /// </summary>
        /// <param name="distanceDefinition">Definition of the distance entry to add to the rule.</param>
        /// <param name="template">A template to be used for the new drop.</param>
        /// <param name="objectSpace">Object tracker to bind the use of this method to objects valid in the given object tracker.</param>
        /// <param name="description">An optional description for the new drop. If a null reference is provided will the newly added drop have an empty string as its Description.</param>
        /// <returns>A reference to the <see cref="TemplateDrop"/> that has just been added to the rule.</returns>
        public TemplateDrop AddTemplateDrop(DistanceDefinition distanceDefinition, Template template, IObjectTracker objectSpace, string description)
            {
            // remove existing template drops
            while (TemplateDropList.Count > 0)
                TemplateDropList.RemoveAt(0);

            //If we have a 2d model BaseHorizontal, then get the current stroking from the 3d rule
            double stroking = Helpers.DefaultLinearStroking;

            // Only a 2d plan base takes its stroking from its active 3d rule. Any other base, or
            // one with no active 3d rule, keeps the default stroking.
            var baseHorizontal = BaseHorizontal as LinearEntity2dInPlan;
            if (baseHorizontal != null)
                {
                var alignment = baseHorizontal.CurrentActive3dRule;
                if (alignment != null)
                    stroking = alignment.LinearStroking;
                }

            // Earlier drops were cleared above, so the rule holds exactly this one drop
            // afterwards. Its spacing is the stroking, and both other distance entries are zero.
            return AddTemplateDrop(distanceDefinition, DistanceEntry.CreateForUI(stroking), template, DistanceEntry.CreateForUI(0), DistanceEntry.CreateForUI(0), objectSpace, description);
            }


        internal void EvaluateNow(IObjectTracker os)
            {
            // This gives internal callers a way to force an evaluation outside the normal change
            // handling.
            Evaluate(os);
            }
        #endregion Public methods

        #region GeometryComputationsInterface overrides

        public override string GetXml(IObjectTracker objectSpace)
            {
            XmlDocument doc = new XmlDocument();

            // The document is both the owner and the parent, so the Corridor element becomes the
            // document root.
            this.GetXml(objectSpace, doc, doc);

            return doc.OuterXml;
            }

        internal void GetXml(IObjectTracker objectSpace, XmlDocument irdDocument, XmlNode parentNode)
            {
            // Without a base horizontal nothing is appended, so the public GetXml returns the XML
            // of an empty document.
            if (this.BaseHorizontal == null)
                return;

            XmlElement binding = irdDocument.CreateElement(@"Corridor");
            // The element is attached before the overload call, so it is already in the document
            // when it is passed on.
            parentNode.AppendChild(binding);

            GetXml(objectSpace, irdDocument, parentNode, binding);

            LinearTemplateObjectSettings settings = this.Settings;
            if (settings != null)
                {
                if (settings.TopMeshObjectSettings != null)
                    {
                    binding.SetAttribute("topMesh", settings.TopMeshObjectSettings.Name);
                    }
                else
                    {
                    binding.SetAttribute("topMesh", "default");
                    }
                }
            else
                {
                // A missing settings object writes an empty name, while settings with no top mesh
                // settings write "default". Unlike the bottom mesh, the top mesh has no display
                // flag.
                binding.SetAttribute("topMesh", "");
                }

            // The bottom mesh is named only when its display flag is on. Otherwise it is written
            // empty, just as when settings are missing.
            if (settings != null && settings.BottomMeshDisplay)
                {
                if (settings.BottomMeshObjectSettings != null)
                    {
                    binding.SetAttribute("bottomMesh", settings.BottomMeshObjectSettings.Name);
                    }
                else
                    {
                    binding.SetAttribute("bottomMesh", "default");
                    }
                }
            else
                {
                binding.SetAttribute("bottomMesh", "");
                }

            //Contours
            if (settings != null && settings.MajorContourDisplay)
                {
                // The invariant culture keeps '.' as the decimal separator, so 2.5 is written as
                // "2.5" and never "2,5".
                binding.SetAttribute("majorContourInterval", settings.MajorContourInterval.ToString(CultureInfo.InvariantCulture));
                binding.SetAttribute("majorContourFeatureDefinition", settings.MajorContourObjectSettings == null ? "" : settings.MajorContourObjectSettings.Name);
                binding.SetAttribute("majorContourNamePrefix", settings.MajorContourObjectSettings == null ? "" : settings.MajorContourObjectSettings.NamePrefix);
                }
            else
                {
                // A hidden or unset major contour writes a zero interval and empty names rather
                // than leaving out the attributes.
                binding.SetAttribute("majorContourInterval", "0.0");
                binding.SetAttribute("majorContourFeatureDefinition", "");
                binding.SetAttribute("majorContourNamePrefix", "");
                }

            if (settings != null && settings.MinorContourDisplay)
                {
                binding.SetAttribute("minorContourInterval", settings.MinorContourInterval.ToString(CultureInfo.InvariantCulture));
                binding.SetAttribute("minorContourFeatureDefinition", settings.MinorContourObjectSettings == null ? "" : settings.MinorContourObjectSettings.Name);
                binding.SetAttribute("minorContourNamePrefix", settings.MinorContourObjectSettings == null ? "" : settings.MinorContourObjectSettings.NamePrefix);
                }
            else
                {
                // The minor contour attributes follow the same rule as the major ones.
                binding.SetAttribute("minorContourInterval", "0.0");
                binding.SetAttribute("minorContourFeatureDefinition", "");
                binding.SetAttribute("minorContourNamePrefix", "");
                }

            //always set to true, as we get input below
            bool applyTemplate = true;
            // Boolean ToString writes "True" or "False" with a capital letter. The same form is
            // used for mirror and reflect.
            binding.SetAttribute("applyTemplate", applyTemplate.ToString());

            // The invariant culture is used here as well, so the arc keeps '.' as its decimal
            // separator.
            binding.SetAttribute("exteriorArc", ExteriorArc.ToString(CultureInfo.InvariantCulture));
            binding.SetAttribute("mirror", Mirror.ToString());
            binding.SetAttribute("reflect", Reflect.ToString());
            }
        #endregion GeometryComputationsInterface overrides

        #region BaseRule overrides
        //Overridden to ignore embedded setting changes. These shouldn't force a re-eval.
        protected override bool HasImpact(ObjectChangeInfo changeInfo)
            {
            //If the base class says no impact, then return no impact
            if (!base.HasImpact(changeInfo))
                return false;

            //If it's our object settings, and it's embedded, and it's on the reference then it does not have impact
            if (ReferenceEquals(changeInfo.CLRObject, Settings))
                if (changeInfo.IsOnEmbedded)
                    if (changeInfo.EmbeddedObjectChange.IsOnRelationship)
                        return false;

            // Only a relationship change on the embedded part of this rule's own settings object
            // is ignored. Every other change the base class reports as impactful triggers
            // re-evaluation.
            return true;
            }
        // don't check entries
        protected override void CheckIntegrity(ModelIntegrityReport report)
            { }
        #endregion BaseRule overrides
        }
    }
