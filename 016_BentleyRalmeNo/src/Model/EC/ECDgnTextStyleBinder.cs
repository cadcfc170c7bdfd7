using System;
using System.Linq;

using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Annotation;
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.Model.EC
{
    /// <summary>
    /// Dgn Text Style EC binder
    /// </summary>
    public class ECDgnTextStyleBinder
    {
        #region EC Schema handling

        private const string CLASS_DgnTextStyle = "DgnTextStyle";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                // Built lazily on first access, with no locking. It follows the same setup order
                // as the dimension style binder.
                if (m_class == null)
                {
                    // Create Model Light weight class
                    m_class = ModelLightweightClass.Create<Model.DgnTextStyle>(CLASS_DgnTextStyle, ECClassBinder<ECEntityBinder>.Class, () => DgnTextStyle.Create());
                    m_class.SetClassIsImplicit();
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    m_class.AddBaseClass(ECImplicitDgnEntityBaseBinder.Class);

                    // Persistence
                    m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
                }
                return m_class;
            }
        }
        #endregion

        #region Tree object holder... minimal one

        /// <summary>
        /// Get Object holder of an entity from an ec entity
        /// </summary>
        /// <param name="instance">light weight entity</param>
        /// <param name="relation">Directed relation from entity</param>
        /// <returns>The object holder attached</returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            // Only the RootFile__DgnTextStyle relationship is bound. Any other relationship gets
            // null.
            if (relation.RelationshipClass.Name == "RootFile__DgnTextStyle")
            {
                return ((DgnTextStyle)instance).RootFileHolder;
            }
            return holder;
        }

        /// <summary>
        /// Set object holder for entity from light weight entity
        /// </summary>
        /// <param name="instance">lightweight entity</param>
        /// <param name="relation">Directed relation from entity</param>
        /// <param name="holder">The holder to be attached</param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Check if the name of the relation is the one we want
            if (relation.RelationshipClass.Name == "RootFile__DgnTextStyle")
            {
                ((DgnTextStyle)instance).RootFileHolder = holder;
            }
        }
        #endregion

        #region Persistence operatoions
        /// <summary>
        /// Restores a loaded text style from the proxy stored in the bag. The cast throws if the
        /// bag is of another type.
        /// </summary>
        private static void SetPersistentProxy(object obj, PersistenceBag proxy)
        {
            var ent = (DgnTextStyle)obj;
            var p = (DgnTextStylePersistenceBag)proxy;
            ent.AssignDgnTextStyleProxy(p.Proxy);
        }
        private static PersistenceBag GetProxyForPersistence(object obj)
        {
            return new DgnTextStylePersistenceBag((DgnTextStyle)obj);
        }

        /// <summary>
        /// Persistence bag of Dgn Text Style
        /// </summary>
        public class DgnTextStylePersistenceBag : PersistenceBag
        {
            private DgnTextStyle.IDgnTextStyleProxy m_proxy;
            /// <summary>
            /// The date argument is ignored, and only the proxy is kept.
            /// </summary>
            public DgnTextStylePersistenceBag(double date, DgnTextStyle.IDgnTextStyleProxy proxy)
            {
                m_proxy = proxy;
            }
            public DgnTextStylePersistenceBag(DgnTextStyle ent)
            {
                // Stores the entity's current proxy reference, which is what SetPersistentProxy
                // later assigns back.
                m_proxy = ent.Proxy;
            }
            public DgnTextStyle.IDgnTextStyleProxy Proxy { get { return m_proxy; } }
        }
        #endregion
    }
}
