using System;
using System.Collections;
using System.Collections.Generic;

using Bentley.RalmeNo.Model;

using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Solids;

using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.Geometry.ScalableMesh;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
    /// <summary>
    /// Super elevation section named entity set
    /// </summary>
    public class SuperElevationSectionNamedEntitySet : NamedEntitySetReferencing
    {
        /// <summary>
        /// Starts with an empty holder, so ParentHolder is not null unless a caller assigns null.
        /// </summary>
        private IObjectHolder m_parentHolder = new ObjectHolder();

        /// <summary>
        /// Constructor
        /// </summary>
        protected SuperElevationSectionNamedEntitySet()
        { ;}

        internal static SuperElevationSectionNamedEntitySet Create()
        {
            return new SuperElevationSectionNamedEntitySet();
        }

        /// <summary>
        /// Add super elevation section in container
        /// </summary>
        /// <param name="name">Super elevation section name</param>
        /// <param name="section">Super elevation section</param>
        /// <returns>The object created inside container.</returns>
        public SuperElevationSectionNamedEntity
            Add(string name, SuperElevationSectionNamedEntity section)
        {
            // A base result that is null or not a section comes back as null and does not throw.
            return base.Add(name, section) as SuperElevationSectionNamedEntity;
        }

        /// <summary>
        /// Add a Superelevation Section in container and set its model.
        /// </summary>
        /// <param name="name">Superelevation Section name</param>
        /// <param name="section">Superelevation Section</param>
        /// <param name="factory">Factory used to create the feature</param>
        internal void Add(string name, SuperElevationSectionNamedEntity section, IFeatureFactory factory)
        {
            // The factory wraps the section in a feature, and the feature is what gets stored
            // under the name. Lookups by name cast with as, so they return a section only when the
            // stored object is of that type.
            FeaturizedEntity feature = factory.CreateFeature(section);
            base.Add(name, feature);
        }

        #region Enumerate

        /// <summary>
        /// Various Super elevation sections available in CivilModel
        /// </summary>
        public IEnumerable<SuperElevationSectionNamedEntity>
                   SuperElevationSections
        {
            get
            {
                // The enumerator is walked by hand so the finally block can dispose it, even when
                // the caller stops iterating early.
                IEnumerator enm = GetEnumerator();
                try
                {
                    while (enm.MoveNext())
                    {
                        // A hard cast, so an item that is not a section throws
                        // InvalidCastException during enumeration.
                        SuperElevationSectionNamedEntity section =
                                    (SuperElevationSectionNamedEntity) enm.Current;
                        yield return section;
                    }
                }
                finally
                {
                    // A non-generic IEnumerator need not implement IDisposable, so the type is
                    // checked at run time.
                    IDisposable disposable = enm as IDisposable;
                    if (disposable != null)
                        disposable.Dispose();
                }
            }
        }

        /// <summary>
        /// Gets the Super elevation section by given name.
        /// </summary>
        /// <param name="name">superelevation section name.</param>
        /// <returns>The super elevation section, or null if not found.</returns>
        public SuperElevationSectionNamedEntity
            GetSuperElevationSectionEntityByName(string name)
        {
            return base.Get(name) as SuperElevationSectionNamedEntity;
        }
        #endregion

        /// <summary>
        /// Creates empty section entities. Its suffix is null.
        /// </summary>
        private class SuperElevationSection : INamedEntityFactory
        {
            public INamedEntity CreateEntity()
            {
                return SuperElevationSectionNamedEntity.Create();
            }

            string INamedEntityFactory.Suffix
            {
                get { return null; }
            }
        }
        internal IObjectHolder ParentHolder
        {
            get { return m_parentHolder; }
            set { m_parentHolder = value; }
        }
    }
}
