using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    /// <summary>
    /// AnnotationGroupProvider your application class file.
    /// </summary>
    public class PlanAnnotationGroupProvider : ApplicationAnnotationGroupProvider, IApplicationAnnotationDefinitionHost
        {
        /// <summary>
        /// Extra subcategory and target pairs from Register, appended after the built-in ones in
        /// both lists.
        /// </summary>
        IList<Tuple<string, SchemaNameClassNamePair>> m_extraMembers = new List<Tuple<string, SchemaNameClassNamePair>>();

        /// <summary>
        /// Rejects a duplicate name or target so both lists stay unique and pair-aligned; returns
        /// true only when the pair is stored.
        /// </summary>
        bool IApplicationAnnotationDefinitionHost.Register(string subCategoryName, SchemaNameClassNamePair annotationId)
            {
            // Goes through the getter, so earlier registered extras count as duplicates too.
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
        /// The name of the AnnotationGroup.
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
        /// The display name of the AnnotationGroup.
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
            get
                {
                // Pairs by index with SubcategoriesTarget: Linear to Alignment, Point to
                // PointEntity2d, Linear3d to Linear3dItem, Drawing to PlanNamedBoundary; same
                // order as the plan annotation definition.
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
        /// Targets in the same order as Subcategories, built anew on each read.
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

                // Extras follow in registration order, matching Subcategories.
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
                return "Plan Annotation Group";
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
