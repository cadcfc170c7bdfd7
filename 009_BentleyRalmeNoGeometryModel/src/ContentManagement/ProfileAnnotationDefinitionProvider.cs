using System;
using System.Collections.Generic;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.ContentManagement
    {
    /// <summary>
    /// AnnotationDefinitionProvider your application class file.
    /// </summary>
    public class ProfileAnnotationDefinitionProvider : ApplicationAnnotationDefinitionProvider, IApplicationAnnotationDefinitionHost
        {
        /// <summary>
        /// Extra subcategory and target pairs from Register, appended after the built-in ones in
        /// both lists.
        /// </summary>
        IList<Tuple<string, SchemaNameClassNamePair>> m_extraMembers = new List<Tuple<string, SchemaNameClassNamePair>>();

        /// <summary>
        /// Rejects a duplicate name or a duplicate target so the two lists stay unique and aligned
        /// by index; returns false without change in that case.
        /// </summary>
        bool IApplicationAnnotationDefinitionHost.Register(string subCategoryName, SchemaNameClassNamePair annotationId)
            {
            // Reads through the getter, which includes already registered extras.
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
                return "Profile";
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
                return StringLocalizer.Instance.GetLocalizedString("Profile");
                }
            }

        /// <summary>
        /// Options in application UI dialog box
        /// </summary>
        public override List<string> Subcategories
            {
            get
                {
                // Order pairs by index with SubcategoriesTarget: Linear to Profile, Drawing to
                // ProfileNamedBoundary, Point to ProfilePointEntity; reordering one list without
                // the other mismatches them.
                List<String> theValues = new List<string>();
                theValues.Add("Linear");
                theValues.Add("Drawing");
                theValues.Add("Point");
                foreach (var item in this.m_extraMembers)
                    {
                    theValues.Add(item.Item1);
                    }
                return theValues;
                }
            }

        /// <summary>
        /// Targets in the same order as Subcategories; a new list is built per read.
        /// </summary>
        public override List<SchemaNameClassNamePair> SubcategoriesTarget
            {
            get
                {
                List<SchemaNameClassNamePair> theValues = new List<SchemaNameClassNamePair>();
                theValues.Add(new SchemaNameClassNamePair("Civil", "Profile"));
                theValues.Add(new SchemaNameClassNamePair("Civil", "ProfileNamedBoundary"));
                theValues.Add(new SchemaNameClassNamePair("Civil", "ProfilePointEntity"));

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
                return "Profile Annotation Definition";
                }
            }

        /// <summary>
        /// The name of the image to be used by the application to denote the AnnotationDefinition. 
        /// </summary>
        public override string IconName
            {
            get
                {
                return "Civil_Geometry_Create_Profile_Space";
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
                return 2;
                }
            }
        }
    }
