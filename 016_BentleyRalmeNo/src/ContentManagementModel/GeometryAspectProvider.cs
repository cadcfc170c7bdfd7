using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects.RuleManagement;


//-================================================================
namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// GeometryAspectProvider provides methods describing and applying geometry to model
    /// </summary>
    public abstract class GeometryAspectProvider
    {
        #region Public methods and Properties

        /// <summary>
        /// Domain class of Geometry type (GeometryAspect or sub-class of it.
        /// </summary>
        public abstract System.Type DomainClass { get; }

        /// <summary>
        /// Domain class of target entity where Geometry should be applied
        /// </summary>
        public abstract System.Type TargetClass { get; }

        /// <summary>
        /// Description of Provider.
        /// </summary>
        public abstract string Description { get; }

        /// <summary>
        /// ShortDescription of Provider.
        /// </summary>
        public abstract string ShortDescription { get; }

        /// <summary>
        /// Creates a new Geometry Aspect instance
        /// </summary>
        /// <returns>GeometryAspect</returns>
        public abstract GeometryAspect CreateGeometryAspect();

        /// <summary>
        /// Applies a Geometry Aspect to a target entity, should be an instance a the target class.
        /// </summary>
        /// <param name="objectSpace">The CAD system object space associated to the object tracker</param>
        /// <param name="templatePath">The CAD system current annotation template path</param>
        /// <param name="entity">FeaturizedEntity</param>
        /// <param name="changeInfo">The ObjectChangeInfo that are triggering this evaluation</param>
        /// <param name="info">The Dependency cycle infos that are potentially information additional managment info for this process</param>
        public abstract ApplyGeometryAspectResult ApplyGeometryAspectToObject(IObjectTracker objectSpace, string templatePath, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info);

        /// <summary>
        /// Suffix name of Geometry (FeatureGeometry or CartographicGeometry for example)
        /// </summary>
        public abstract string NameSuffix { get; }

        /// <summary>
        /// List of derived types that can be directly annotated (using SetGeometryAspect API)
        /// If a class is not in this list, it means that a table should be created
        /// to convert Geometric data to ECData data model
        /// </summary>
        public abstract IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes { get; }

        /// <summary>
        /// true if the provider accepts a Null GeometryAspect
        /// </summary>
        public virtual bool AllowNoGeometryAspect { get { return true; } }

        /// <summary>
        /// Name and display name
        /// </summary>
        public abstract string Name { get; }
        /// <summary>
        /// These members are abstract, so every provider must supply them.
        /// </summary>
        public abstract string DisplayName { get; }
        public abstract string XmlName { get; }
        public abstract string IconName { get; }
        public abstract uint CategoryOrder { get; }

        /// <summary>
        /// Implement policy for filtering geometry aspects in the UI
        /// The default should be all allowed
        /// </summary>
        public virtual bool FilterGeometryAspect(GeometryAspect geometryAspect)
        {
            return true;
        }
        #endregion

        #region ECAnnotation

        /// <summary>
        /// Class that implement the annotation data
        /// </summary>
        public virtual IECClass AnnotationClass
        {
            get { return null; }
        }

        /// <summary>
        /// Returns the annotation data instance for this instance.
        /// </summary>	
        public virtual IECInstance GetAnnotationProperties(object obj)
        {
            // Only lightweight classes can build an instance; any other IECClass, or null by
            // default, gives a null result.
            LightweightClass cls = this.AnnotationClass as LightweightClass;

            if (cls != null)
                return cls.CreateInstance(obj);

            return null;
        }

        /// <summary>
        /// Returns a string that represents this element
        /// </summary>	
        public override string ToString()
        {
            // Gives Description, which derived classes provide.
            return this.Description;
        }
        #endregion


        #region Sub-Categories

        /// <summary>
        /// The list of Subcategories
        /// </summary>
        public virtual List<string> Subcategories
        {
            get
            {
                // A new empty list is built on every access, so changes made by a caller are not
                // kept.
                return new List<string>();
            }
        }


        /// <summary>
        /// The list of Subcategories pair
        /// </summary>
        public virtual List<SchemaNameClassNamePair> SubcategoriesTarget
        {
            get
            {
                return new List<SchemaNameClassNamePair>();
            }
        }

        #endregion
    }  
}
