using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Base class for any IModelRelationshipInfo class defined in the ObjectSpace.
    /// Provides access to the handler object and the relationship info object as well.
    /// </summary>
    public abstract class BaseModelRelationshipInfoECClass : ECClass
        {
        /// <summary>
        /// This method creates the CLR object from the infomrmation grabbed in the IModelRelationshipInfo.
        /// </summary>
        /// <param name="info">The holder object which contains information about the relationship.</param>
        /// <returns></returns>
        internal abstract object CreateNewCLRObject (ModelRelationshipInfoInstance info);

        /// <summary>
        /// ctor for BaseModelRelationshipInfoECClass
        /// </summary>
        /// <param name="type">contains the type of which the base class is created.</param>
        protected BaseModelRelationshipInfoECClass (Type type)
            : base(type.Name)
            {
            }

        /// <summary>
        /// ctor for BaseModelRelationshipInfoECClass
        /// </summary>
        /// <param name="type">contains the type of which the base class is created.</param>
        /// <param name="baseClass">A hierachical inherinata information for the ECClass.</param>
        protected BaseModelRelationshipInfoECClass
            (
            Type type, BaseModelRelationshipInfoECClass baseClass
            )
            : base(type.Name, baseClass)
            {
            }
        }

    /// <summary>
    /// Generic class inherited by BaseModelRelationshipInfoECClass providing the ability to create a CLR object
    /// depending on the type given at the initialization of the object.
    /// </summary>
    /// <typeparam name="T">The type that must inherit the IModelRelationshipInfoHolder interface.</typeparam>
    public class ModelRelationshipInfoECClass<T> : BaseModelRelationshipInfoECClass
        where T : class, IModelRelationshipInfoHolder
        {
        private Func<T> m_factoryMethod;

        internal ModelRelationshipInfoECClass
            (
            Func<T> factoryMethod
            )
            : base (typeof (T))
            {
            m_factoryMethod = factoryMethod;
            }

        internal ModelRelationshipInfoECClass
            (
            Func<T> factoryMethod,
            BaseModelRelationshipInfoECClass baseClass
            )
            : base (typeof (T), baseClass)
            {
            m_factoryMethod = factoryMethod;
            }
        #region Internal methods

        internal override object CreateNewCLRObject
            (
            ModelRelationshipInfoInstance info
            )
            {
            // Each call makes a new CLR object from the factory and binds it to the given info
            // instance.
            var t = m_factoryMethod();
            t.SetModelRelationshipInfo (info);
            return t;
            }
        #endregion
        }

    /// <summary>
    /// A handle used to access information about the relationship class.
    /// </summary>
    public class ModelRelationshipInfoClassHandle
        {
        private IECClass m_formerClass;
        private IECClass m_newClass;

        #region internal methods
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="formerClass">The generic class definition.</param>
        /// <param name="newClass">The barcelona class definition.</param>
        internal ModelRelationshipInfoClassHandle
            (
            IECClass formerClass,
            IECClass newClass
            )
            {
            m_formerClass = formerClass;
            m_newClass = newClass;
            }
        #endregion

        /// <summary>
        /// Adds a property to the ECClasses. Note that at the moment only simple properties like string, int, double etc, are supported to be added.
        /// </summary>
        /// <param name="name">The name of the property. Must not conflict with anything of the base classes.</param>
        /// <param name="propType">The type of the property.</param>
        public void AddProperty
            (
            string name,
            IECType propType
            )
            {
            // The property is added to both class definitions when the second is present, so they
            // keep the same properties. Names must not clash with base class properties.
            m_formerClass.Add (new ECProperty(name, propType));
            if (m_newClass != null)
                m_newClass.Add (new ECProperty(name, propType));
            }
        }
    }
