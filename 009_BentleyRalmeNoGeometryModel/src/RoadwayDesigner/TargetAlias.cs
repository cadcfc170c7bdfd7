using System;

using System.Collections;


using System.Collections.Generic;



using Bentley.RalmeNo.Objects;

using Bentley.RalmeNo.Model;

using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner

{
    /// <summary>

    /// Represents a Target alias object inside Civil

    /// </summary>

    public class TargetAlias : NamedEntityEmbedded

    {

        /// <summary>
        /// Holds the aliases as untyped entries. Order matters: InsertAt and the indexer work by
        /// position, and Aliases yields the entries in list order.
        /// </summary>
        private IList m_aliasList = new ArrayList();

        private bool   m_useClosest;

        private TargetAliasType m_targetAliasType;

        /// <summary>
        /// Creates the <code>TargetAlias</code> class.
        /// </summary>

        protected TargetAlias()

        {

        }

        internal static TargetAlias Create()

        {

            return new TargetAlias();

        }

        /// <summary>
        /// The setter swaps in the caller's list as it is. Add then checks duplicates only against
        /// that list, so a list given here may already hold repeats.
        /// </summary>
        internal IList AliasList

        {

            get

            {

                return m_aliasList;

            }

            set

            {

                m_aliasList = value;

            }

        }



        /// <summary>

        /// Adds the specified alias entity to target alias.

        /// </summary>

        /// <param name="alias">The alias entity.</param>

        public void Add(Bentley.RalmeNo.Model.Entity alias)

        {
            // Adding an entity that is already present does nothing, so Add never leaves two
            // copies. InsertAt and Replace make no such check.
            if (!m_aliasList.Contains(alias))

            {
                m_aliasList.Add(alias);

            }

        }



        /// <summary>

        /// Removes the specified alias entity from target alias.

        /// </summary>

        /// <param name="alias">The alias entity.</param>

        public void Remove(Bentley.RalmeNo.Model.Entity alias)

        {
            // Matching uses reference equality on the untyped entries. Only the first match is
            // removed, and an entity not in the list leaves it unchanged.
            for (int i = 0; i < m_aliasList.Count; i++)
            {
                if (m_aliasList[i] == alias)
                {
                    RemoveAt(i);

                    break;

                }

            }

        }

        /// <summary>

        /// Removes an alias at the specified index.

        /// </summary>

        /// <param name="index">The index of the alias that needs to be removed from the TargetAlias.</param>

        public void RemoveAt(int index)

        {

            m_aliasList.RemoveAt(index);

        }



        /// <summary>

        /// Inserts an alias at the specified index.

        /// </summary>

        /// <param name="index">The index to insert the specified alias.</param>

        /// <param name="alias">The alias</param>

        public void InsertAt(int index, Bentley.RalmeNo.Model.Entity alias)

        {

            m_aliasList.Insert(index, alias);

        }

      
        /// <summary>
        /// Every occurrence is replaced, not just the first. Afterwards the list can hold
        /// newReferenceEntity twice if it was already present.
        /// </summary>
        internal void Replace(Bentley.RalmeNo.Model.Entity referencedEntity, Bentley.RalmeNo.Model.Entity newReferenceEntity)
        {
            for (int i = 0; i < m_aliasList.Count; i++)
            {
                if (m_aliasList[i] == referencedEntity)
                {
                    m_aliasList[i] = newReferenceEntity;

                }

            }

        }



        /// <summary>

        /// Gets the specified alias at the specified index.

        /// </summary>
        internal Bentley.RalmeNo.Model.Entity this[int index]
        {
            // An entry that is not an Entity comes back as null rather than throwing. An index
            // outside 0..Count-1 throws from the list.
            get { return m_aliasList[index] as Bentley.RalmeNo.Model.Entity; }
        }


        /// <summary>

        /// Gets the number of alias in the  target alias.

        /// </summary>

        /// <value>The number of alias in the  target alias.</value>

        public int Count

        {
            get { return m_aliasList.Count; }

        }

        /// <summary>

        /// Gets or sets a value indicating whether [use closest].

        /// </summary>

        /// <value><c>true</c> if [use closest]; otherwise, <c>false</c>.</value>
        public bool UseClosest
        {
            get { return m_useClosest; }

            set { m_useClosest = value; }

        }

        /// <summary>

        /// Gets or sets the type of the target alias.

        /// </summary>

        /// <value>The type of the target alias.</value>

        /// <remarks>Valid Values are:<list type="bullet"><item><term>Band</term><description>Set the Target alias type to Band</description></item>

        /// <item><term>NoBand</term><description>Set the Target alias type to NoBand</description></item></list></remarks>
        public TargetAliasType TargetAliasType
        {
            get { return m_targetAliasType; }

            set { m_targetAliasType = value; }

        }

        /// <summary>

        /// Gets the aliases.

        /// </summary>

        /// <value>The aliases.</value>

        public System.Collections.Generic.IEnumerable<Bentley.RalmeNo.Model.Entity> Aliases

        {



            get

            {

                // The foreach casts each entry to Entity, so a non-Entity entry throws when
                // iterated. Changing the list while a caller enumerates also throws.
                foreach (Bentley.RalmeNo.Model.Entity entity in m_aliasList)



                {



                    yield return entity;

                  

                }



            }

        }

    }

}
