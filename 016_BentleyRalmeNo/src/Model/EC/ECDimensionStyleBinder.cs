using System;
using System.Linq;

using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

using Bentley.RalmeNo.Annotation;
using Bentley.RalmeNo.Objects;


using Bentley.DgnPlatformNET;
namespace Bentley.RalmeNo.Model.EC
{
    /// <summary>
    /// Dimension Style EC binder
    /// </summary>
    public class ECDimensionStyleBinder
    {
        #region EC Schema handling

        private const string CLASS_DimensionStyle = "DimensionStyle";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
        {
            get
            {
                // Built lazily on first access, with no locking. The base-class and persistence
                // setup must run before any caller uses the class.
                if (m_class == null)
                {
                    // Create Model Light weight class
                    m_class = ModelLightweightClass.Create<Model.DimensionStyle>(CLASS_DimensionStyle, ECClassBinder<ECEntityBinder>.Class, () => DimensionStyle.Create());
                    m_class.SetClassIsImplicit();
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                    // Pulls in ECImplicitDgnEntityBaseBinder.Class, which builds that class too if
                    // it does not exist yet.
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
            // Only the RootFile__DimensionStyle relationship is bound. Any other relationship gets
            // null.
            if (relation.RelationshipClass.Name == "RootFile__DimensionStyle")
            {
                return ((DimensionStyle)instance).RootFileHolder;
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
            if (relation.RelationshipClass.Name == "RootFile__DimensionStyle")
            {
                ((DimensionStyle)instance).RootFileHolder = holder;
            }
        }
        #endregion

        #region Persistence operatoions
        /// <summary>
        /// Restores a loaded style by handing it the proxy stored in the bag. The cast throws if
        /// the bag is of another type.
        /// </summary>
        private static void SetPersistentProxy(object obj, PersistenceBag proxy)
        {
            var ent = (DimensionStyle)obj;
            var p = (DimensionStylePersistenceBag)proxy;
            ent.AssignDimensionStyleProxy(p.Proxy);
        }
        private static PersistenceBag GetProxyForPersistence(object obj)
        {
            return new DimensionStylePersistenceBag((DimensionStyle)obj);
        }

        /// <summary>
        /// Persistence bag of Dimension Style
        /// </summary>
        public class DimensionStylePersistenceBag : PersistenceBag
        {
            private DimensionStyle.IDimensionStyleProxy m_proxy;
            /// <summary>
            /// The date argument is ignored, and only the proxy is kept.
            /// </summary>
            public DimensionStylePersistenceBag(double date, DimensionStyle.IDimensionStyleProxy proxy)
            {
                m_proxy = proxy;
            }
            public DimensionStylePersistenceBag(DimensionStyle ent)
            {
                // Stores the entity's current proxy reference, which is what SetPersistentProxy
                // later assigns back.
                m_proxy = ent.Proxy;
            }
            public DimensionStyle.IDimensionStyleProxy Proxy { get { return m_proxy; } }
        }
        #endregion
    }
}
