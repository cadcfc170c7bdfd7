#region

using System.Collections;
using System.Collections.Generic;
using GM = Bentley.RalmeNo.GeometryModel.SDK;

#endregion

namespace Bentley.RalmeNo.SDK
{
    /// <summary>
    /// Enumerable over the feature definitions of a collection, or of a collection produced by a generator.
    /// </summary>
    internal class FeatureDefinitionEnumerable : IEnumerable<GM.FeatureDefinition>
    {
        private FeatureDefinitionEnumerator m_col;
        /// <summary>
        /// A non-null generator overrides m_col. Otherwise every enumerator shares the single
        /// stored collection.
        /// </summary>
        private Generator m_generator;

        /// <summary>
        /// Takes the collection with no generator, so each GetEnumerator call wraps this same
        /// instance.
        /// </summary>
        public FeatureDefinitionEnumerable(FeatureDefinitionEnumerator col)
        {
            m_generator = null;
            m_col = col;
        }

        public virtual IEnumerator<GM.FeatureDefinition> GetEnumeratorExp()
        {
            if (null != m_generator)
            {
                // The generator supplies a separate collection, so each enumerator walks
                // independently.
                return new FeatureDefinitionEnumerator2(m_generator());
            }
            // This path reuses m_col, so concurrent enumerators advance one shared cursor.
            return new FeatureDefinitionEnumerator2(m_col);
        }

        IEnumerator<GM.FeatureDefinition> IEnumerable<GM.FeatureDefinition>.GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Returns the same typed enumerator, so generic and non-generic iteration behave
        /// identically.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            return GetEnumeratorExp();
        }

        /// <summary>
        /// Yields a new collection for each enumeration when a generator is present.
        /// </summary>
        public delegate FeatureDefinitionEnumerator Generator();
    } // end of FeatureDefinitionEnumerable
} // end of Bentley.RalmeNo.SDK namespace
