using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    /// <summary>
    /// AnnotationDefinitionProvider your application class file.
    /// </summary>
    public class PlanAnnotationDefinitionProvider : ApplicationAnnotationDefinitionProvider, IApplicationAnnotationDefinitionHost
        {
        /// <summary>
        /// Extra subcategory and target pairs added through Register; they are appended after the
        /// built-in ones, keeping positions aligned with the target list.
        /// </summary>
        IList<Tuple<string, SchemaNameClassNamePair>> m_extraMembers = new List<Tuple<string, SchemaNameClassNamePair>>();

        /// <summary>
        /// Refuses a name or target already present, built-in or registered, so both lists stay
        /// free of duplicates and stay pair-aligned; returns true only when the pair is added.
        /// </summary>
        bool IApplicationAnnotationDefinitionHost.Register(string subCategoryName, SchemaNameClassNamePair annotationId)
            {
            // Each check rebuilds the full list through the property getter, so registered extras
            // are included.
            if (this.Subcategories.Contains(subCategoryName))
                {
                return false;
                }
            if (this.SubcategoriesTarget.Contains(annotationId))
                {
                return false;
                }
            this.m_extraMembers.Add(new Tuple<string, SchemaNameClassNamePair>(subCategoryName, annotationId));
            return true;
            }

        /// <summary>
        /// The name of the AnnotationDefinition.
        /// This name will get populated in the application user interface along with the Display name
        /// </summary>
        public override string Name
            {
            get
                {
                return "Plan";
                }
            }

        /// <summary>
        /// The display name of the AnnotationDefinition.
        /// This name will get populated in the application user interface
        /// along with the name of the AnnotationDefinition passed in property Name.
        /// </summary>
        public override string DisplayName
            {
            get
                {
                return StringLocalizer.Instance.GetLocalizedString("Plan");
                }
            }

        /// <summary>
        /// Options in application UI dialog box
        /// </summary>
        public override List<string> Subcategories
            {
            // Built anew on every read, so callers can change the result without affecting the
            // provider.
            get
                {
                // Index i here matches index i in SubcategoriesTarget: Linear to Alignment, Point
                // to PointEntity2d, Linear3d to Linear3dItem, Drawing to PlanNamedBoundary; keep
                // both orders in step.
                List<String> theValues = new List<string>();
                theValues.Add("Linear");
                theValues.Add("Point");
                theValues.Add("Linear3d");
                theValues.Add("Drawing");
                foreach (var item in this.m_extraMembers)
                    {
                    theValues.Add(item.Item1);
                    }
                return theValues;
                }
            }

        /// <summary>
        /// Classes targeted by each subcategory, in the same order as Subcategories.
        /// </summary>
        public override List<SchemaNameClassNamePair> SubcategoriesTarget
            {
            get
                {
                List<SchemaNameClassNamePair> theValues = new List<SchemaNameClassNamePair>();
                theValues.Add(new SchemaNameClassNamePair("Civil", "Alignment"));
                theValues.Add(new SchemaNameClassNamePair("Civil", "PointEntity2d"));
                theValues.Add(new SchemaNameClassNamePair("Civil", "Linear3dItem"));
                theValues.Add(new SchemaNameClassNamePair("Civil", "PlanNamedBoundary"));

                // Extras are appended in registration order, matching the names appended in
                // Subcategories.
                foreach (var item in this.m_extraMembers)
                    {
                    theValues.Add(item.Item2);
                    }
                return theValues;
                }
            }

        /// <summary>
        /// The Display Help String of the AnnotationDefinition.
        /// </summary>
        public override string Description
            {
            get
                {
                return "Plan Annotation Definition";
                }
            }

        /// <summary>
        /// The name of the image to be used by the application to denote the AnnotationDefinition. 
        /// </summary>
        public override string IconName
            {
            get
                {
                return "Civil_NamedBoundary_Plan";
                }
            }

        /// <summary>
        /// Placement order of the annotations of this annotation definition in
        /// the specified annotation menu.
        /// </summary>
        public override uint CategoryOrder
            {
            get
                {
                return 1;
                }
            }
        }
    }
