using Bentley.RalmeNo.Model;

using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner

{
    /// <summary>
    /// Named collection of TargetAlias entries. New entries are always built through
    /// TargetAliasFactory, so Add yields a TargetAlias.
    /// </summary>
    public class TargetAliasNameSet : NamedEntitySetEmbedding

    {

        /// <summary>
        /// Creates the <code>TargetAliasNameSet</code> class.
        /// </summary>

        protected TargetAliasNameSet()

        {

        }

        internal static TargetAliasNameSet Create()

        {

            return new TargetAliasNameSet();

        }

        /// <summary>

        /// Adds a <see cref="TargetAlias"/> to the name set with the specified name.

        /// <param name="name">Name of the <see cref="TargetAlias"/>.</param>
        /// </summary>

        public TargetAlias Add(string name)

        {

            return base.Add(name, new TargetAliasFactory()) as TargetAlias;

        }

        /// <summary>

        /// Gets a <see cref="TargetAlias"/> entity with the specified name.<br/>

        /// If the <see cref="TargetAlias"/> does not exist, a <code>null</code> reference is returned.

        /// <param name="name">Name of the <see cref="TargetAlias"/>.</param>
        /// </summary>

        public TargetAlias Get(string name)

        {

            return base.Get(name) as TargetAlias;

        }

        /// <summary>

        /// Gets a <see cref="TargetAlias"/> entity with the specified name.<br/>

        /// If the <see cref="TargetAlias"/> does not exist, <code>false</code> is returned and the out value is <code>null</code>.
        /// </summary>
        public bool TryGetTargetAlias(string name, out TargetAlias targetAlias)
        {
            // The name is checked first so that a missing name gives false and a null out value
            // instead of relying on what Get returns.
            if (ExistName(name))
            {

                targetAlias = Get(name);

                return true;

            }

            targetAlias = null;

            return false;



        }

        #region Private Classes



        private class TargetAliasFactory : INamedEntityFactory

        {

            public INamedEntity CreateEntity()
            {
                return TargetAlias.Create();
            }

            /// <summary>
            /// A null suffix is handed to the base name set for every alias this factory creates.
            /// </summary>
            string INamedEntityFactory.Suffix { get { return null; } }
        }

        #endregion

    }

}
