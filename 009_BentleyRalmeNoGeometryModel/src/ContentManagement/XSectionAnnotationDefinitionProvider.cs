using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    /// <summary>
    /// AnnotationDefinitionProvider your application class file.
    /// </summary>
    public class XSectionAnnotationDefinitionProvider : ApplicationAnnotationDefinitionProvider
        {
        /// <summary>
        /// The name of the AnnotationDefinition.
        /// This name will get populated in the application user interface along with the Display name
        /// </summary>
        public override string Name
            {
            get
                {
                return "XSection";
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
                return StringLocalizer.Instance.GetLocalizedString("XSection");
                }
            }

        /// <summary>
        /// Options in application UI dialog box
        /// </summary>
        public override List<string> Subcategories
            {
            // Fresh one-item list per read; Drawing pairs with XSectionNamedBoundary at the same
            // index.
            get
                {
                return new List<string>() {"Drawing"};
                }
            }

        /// <summary>
        /// Same length and order as Subcategories.
        /// </summary>
        public override List<SchemaNameClassNamePair> SubcategoriesTarget
            {
            get
                {
                return new List<SchemaNameClassNamePair>() {new SchemaNameClassNamePair("Civil", "XSectionNamedBoundary")};
                }
            }

        /// <summary>
        /// The Display Help String of the AnnotationDefinition.
        /// </summary>
        public override string Description
            {
            get
                {
                return "XSection Annotation Definition";
                }
            }

        /// <summary>
        /// The name of the image to be used by the application to denote the AnnotationDefinition. 
        /// </summary>
        public override string IconName
            {
            get
                {
                return "Civil_Geometry_CreateCrossSections";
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
                // Placed after Plan (1) and Profile (2).
                return 3;
                }
            }
        }
    }
