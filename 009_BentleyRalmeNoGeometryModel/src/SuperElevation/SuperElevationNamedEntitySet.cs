/*
 * Keeps a named collection of super-elevation entities. Typed Add overloads and the name lookup
 * pass through to the base set and cast the result back with as. The parent section rule is
 * resolved lazily from an object holder and cached. A nested comparer orders entities by outside
 * edge offset, then by start distance, and a private factory builds plain super-elevation entities
 * with a null suffix.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SuperElevation
    {
    ///<summary>
    /// Represents a container of super-elevations.
    ///</summary>
    public class SuperElevationNamedEntitySet : NamedEntitySetEmbedding
        {
        private SuperElevationSectionNamedEntityRule m_superElevationSectionNamedEntityRule;
        /// <summary>
        /// Starts as an empty ObjectHolder, so the holder property returns a usable holder before
        /// any setter call.
        /// </summary>
        private IObjectHolder m_parentSuperElevationSectionNamedEntityRuleHolder = new ObjectHolder();

        #region Constructor

        ///<summary>
        /// Constructor.
        ///</summary>
        protected SuperElevationNamedEntitySet()
            {
            }

        /// <summary>
        /// The constructor is protected, so code outside this class and its subclasses creates sets
        /// only through this method.
        /// </summary>
        internal static SuperElevationNamedEntitySet Create()
            {
            SuperElevationNamedEntitySet set = new SuperElevationNamedEntitySet();
            return set;
            }
        #endregion Constructor

        public SuperElevationNamedEntity Add(string name, SuperElevationNamedEntity super)
            {
            // The cast to NamedEntity picks the base Add overload. Because the result goes through
            // as, it is null whenever the base returns an object that is not a
            // SuperElevationNamedEntity.
            return base.Add(name, (NamedEntity)super) as SuperElevationNamedEntity;
            }

        public SuperElevationControlLineNamedEntity Add(string name, SuperElevationControlLineNamedEntity super)
            {
            return base.Add(name, super) as SuperElevationControlLineNamedEntity;
            }

        public SuperElevationShoulderNamedEntity Add(string name, SuperElevationShoulderNamedEntity super)
            {
            return base.Add(name, super) as SuperElevationShoulderNamedEntity;
            }

        ///<summary>
        /// Iterates through all SuperElevationNamedEntity.
        ///</summary>
        public IEnumerable<SuperElevationNamedEntity> SuperElevations
            {
            get
                {
                foreach(SuperElevationNamedEntity e in this)
                    yield return (e);
                }
            }

        ///<summary>
        /// Given a name of a super-elevation return a corresponding super-elevation.
        ///</summary>
        ///<param name="name"> Super-elevation name</param>
        public SuperElevationNamedEntity GetSuperElevationEntityByName(string name)
            {
            // When the entity stored under the name is not a SuperElevationNamedEntity, the as
            // cast turns it into null.
            return base.Get(name) as SuperElevationNamedEntity;
            }

        /// <summary>
        /// Super-elevation section to which this SE belongs to or <c>null</c> if this SE is not part of any super-elevation section.
        /// </summary>
        public SuperElevationSectionNamedEntityRule ParentSuperElevationSectionRule
            {
            get
                {
                // Only a null cache triggers a lookup. A missing or wrongly typed holder reference
                // leaves the cache null and is retried on the next read. Once a rule is cached,
                // assigning a new holder no longer changes what this property returns.
                if (null == m_superElevationSectionNamedEntityRule)
                    {
                    m_superElevationSectionNamedEntityRule = ParentSuperElevationSectionNamedEntityRuleHolder.ObjectReference as SuperElevationSectionNamedEntityRule;
                    }
                return m_superElevationSectionNamedEntityRule;
                }
            }
        internal IObjectHolder ParentSuperElevationSectionNamedEntityRuleHolder
            {
            get { return m_parentSuperElevationSectionNamedEntityRuleHolder; }
            set { m_parentSuperElevationSectionNamedEntityRuleHolder = value; }
            }

        ///<summary>
        /// Sorts superelevation entities by outside edge offset, then by start distance.
        ///</summary>
        public class SuperelevationSorter : IComparer<SuperElevationNamedEntity>
            {

            /// <summary>
            /// Offsets that DistancesNearEqual accepts as equal fall through to start distance. For
            /// example, with offsets 3.0 and 3.0 and starts 100 and 50, the result is positive, so
            /// s2 sorts first. With offsets 2 and 5, the result is negative whatever the starts
            /// are.
            /// </summary>
            public int Compare(SuperElevationNamedEntity s1, SuperElevationNamedEntity s2)
                {
                double outsideEdgeOffset1 = s1.OutsideEdgeOffset;
                double outsideEdgeOffset2 = s2.OutsideEdgeOffset;

                if (ComparisonHelpers.DistancesNearEqual(outsideEdgeOffset1, outsideEdgeOffset2))
                    {
                    double startDistance1 = s1.StartDistance;
                    double startDistance2 = s2.StartDistance;
                    return startDistance1.CompareTo(startDistance2);
                    }
                return outsideEdgeOffset1.CompareTo(outsideEdgeOffset2);
                }
            }
        #region INamedEntityFactory factory implementation

        /// <summary>
        /// CreateEntity returns a fresh SuperElevationNamedEntity from its static Create, and the
        /// explicit Suffix implementation always returns null.
        /// </summary>
        private class SuperElevationFactory : INamedEntityFactory
            {
            #region INamedEntityFactory Members

            public INamedEntity CreateEntity()
                {
                return SuperElevationNamedEntity.Create();
                }

            string INamedEntityFactory.Suffix
                {
                get
                    {
                    return null;
                    }
                }

            #endregion
            }
        #endregion

        }
    }
