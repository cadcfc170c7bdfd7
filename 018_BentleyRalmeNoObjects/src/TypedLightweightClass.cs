using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// Lightweight schema class bound to a CLR type and a factory that builds its objects. Is
    /// results are cached per base class name.
    /// </summary>
    public class TypedLightweightClass : LightweightClass
        {
        private Type m_clrType;
        private Func<object> m_factoryMethod;
        /// <summary>
        /// Keyed by "Schema::Class"; grows by one entry per distinct class queried and is never
        /// cleared, so later changes to BaseClasses are not seen by earlier answers.
        /// </summary>
        private IDictionary<String, bool> m_baseClases = new Dictionary<String, bool>();

        /// <summary>
        /// Initializes a new instance of the <see cref="TypedLightweightClass" /> class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="clrType">The CLR type.</param>
        /// <param name="factoryMethod">The factory method.</param>
        /// <exception cref="ArgumentNullException">clrType
        /// or
        /// factoryMethod</exception>
        public TypedLightweightClass (string className, Type clrType, Func<object> factoryMethod) :
            base (className)
            {
            if (null == clrType)
                {
                throw new ArgumentNullException ("clrType");
                }

            if (null == factoryMethod)
                {
                throw new ArgumentNullException ("factoryMethod");
                }

            m_clrType = clrType;
            m_factoryMethod = factoryMethod;
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="TypedLightweightClass" /> class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        /// <param name="clrType">The CLR type.</param>
        /// <param name="factoryMethod">The factory method.</param>
        /// <exception cref="ArgumentNullException">clrType
        /// or
        /// factoryMethod</exception>
        public TypedLightweightClass (string className, bool isStruct, Type clrType, Func<object> factoryMethod) :
            base (className, isStruct)
            {
            if (null == clrType)
                {
                throw new ArgumentNullException ("clrType");
                }

            if (null == factoryMethod)
                {
                throw new ArgumentNullException ("factoryMethod");
                }

            m_clrType = clrType;
            m_factoryMethod = factoryMethod;
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="TypedLightweightClass"/> class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="clrType">The CLR type.</param>
        /// <param name="factoryMethod">The factory method.</param>
        /// <exception cref="System.ArgumentNullException">
        /// clrType
        /// or
        /// factoryMethod
        /// </exception>
        /// <exception cref="System.Exception">
        /// NotATypedLightweightClass
        /// or
        /// BaseClassMismatch
        /// </exception>
        protected TypedLightweightClass (string className, IECClass baseClass, Type clrType, Func<object> factoryMethod) :
            base (className, baseClass)
            {
            if (null == clrType)
                {
                throw new ArgumentNullException ("clrType");
                }

            if (null == factoryMethod)
                {
                throw new ArgumentNullException ("factoryMethod");
                }

            m_clrType = clrType;
            m_factoryMethod = factoryMethod;
            // A base class must itself be typed, and the CLR type's direct base type must carry
            // the same full name as the base class's CLR type. Example: clrType Derived : Base
            // requires baseClass.CLRType to be Base, not a further ancestor.
            if (null != baseClass)
                {
                TypedLightweightClass otherAsTypedLightweightClass = baseClass as TypedLightweightClass;
                if (null == otherAsTypedLightweightClass)
                    {
                    throw new Exception ("NotATypedLightweightClass");
                    }

                Type derivedType = otherAsTypedLightweightClass.CLRType;
                // BaseType is null for object and interfaces, which would throw a
                // NullReferenceException here rather than the mismatch message.
                if (clrType != null && derivedType != null && clrType.BaseType.FullName != derivedType.FullName)
                    {
                    throw new Exception ("BaseClassMismatch " + clrType.BaseType.FullName + " / " + derivedType.FullName);
                    }
                }
            }

        /// <summary>
        /// Initializes a new instance of the <see cref="TypedLightweightClass" /> class.
        /// </summary>
        /// <param name="className">Name of the class.</param>
        /// <param name="baseClass">The base class.</param>
        /// <param name="isStruct">if set to <c>true</c> [is struct].</param>
        /// <param name="clrType">The CLR type.</param>
        /// <param name="factoryMethod">The factory method.</param>
        /// <exception cref="ArgumentNullException">clrType
        /// or
        /// factoryMethod</exception>
        protected TypedLightweightClass (string className, IECClass baseClass, bool isStruct, Type clrType, Func<object> factoryMethod) :
            base (className, baseClass, isStruct)
            {
            if (null == clrType)
                {
                throw new ArgumentNullException ("clrType");
                }

            if (null == factoryMethod)
                {
                throw new ArgumentNullException ("factoryMethod");
                }

            m_clrType = clrType;
            m_factoryMethod = factoryMethod;
            if (null != baseClass)
                {
                TypedLightweightClass otherAsTypedLightweightClass = baseClass as TypedLightweightClass;
                if (null == otherAsTypedLightweightClass)
                    {
                    throw new Exception ("NotATypedLightweightClass");
                    }

                Type derivedType = otherAsTypedLightweightClass.CLRType;
                if (clrType != null && derivedType != null && clrType.BaseType.FullName != derivedType.FullName)
                    {
                    throw new Exception ("BaseClassMismatch " + clrType.BaseType.FullName + " / " + derivedType.FullName);
                    }
                }
            }

        /// <summary>
        /// Creates an instance using the internal factory method.
        /// </summary>
        /// <returns>New IECInstance</returns>
        public override IECInstance CreateInstance()
            {
            // Each call runs the factory once and wraps the new object; no sync id is assigned
            // here.
            return base.CreateInstance (CreateClrInstance());
            }

        /// <summary>
        /// Gives a fresh Guid-based id only to objects implementing ISyncId; other objects are
        /// returned as the factory made them.
        /// </summary>
        public object CreateClrInstanceAndAssignNewSyncId()
            {
            object value = m_factoryMethod();
            ISyncId syncValue = value as ISyncId;
            if (null != syncValue)
                {
                syncValue.SetSyncId (SyncId.NewSyncId());
                }

            return value;
            }

        public object CreateClrInstance()
            {
            return m_factoryMethod();
            }

        /// <summary>
        /// Creates an instance from the given object
        /// Callers can overwrite this virtual method to provide smart caching of IECInstance that wrap CLR objects
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns>New IECInstance</returns>
        public override IECInstance CreateInstance (object obj)
            {
            return base.CreateInstance (obj);
            }

        /// <summary>
        /// Returns the CLR type of the object that this professional object wraps around.
        /// </summary>
        public System.Type CLRType
            {
            get
                {
                return m_clrType;
                }
            }

        /// <summary>
        /// A null class is keyed "Unknown" and a class without schema "UnknownSchema::Name".
        /// Classes with the same schema and name share one cached answer.
        /// </summary>
        private bool IsBaseClass (IECClass ecClass)
            {
            var baseClassId = ecClass == null ? "Unknown" : (ecClass.Schema == null ? "UnknownSchema" : ecClass.Schema.Name) + "::" + ecClass.Name;

            if (m_baseClases.ContainsKey (baseClassId))
                {
                return m_baseClases[baseClassId];
                }
            else
                {
                var baseClasses = this.BaseClasses;
                if (baseClasses != null)
                    {
                    // True if any direct base class Is the argument, which recurses through the
                    // hierarchy.
                    foreach (IECClass ecClassIter in baseClasses)
                        {
                        if (ecClassIter.Is (ecClass))
                            {
                            m_baseClases.Add (baseClassId, true);
                            return true;
                            }
                        }
                    }

                m_baseClases.Add (baseClassId, false);
                }

            return false;
            }

        /// <summary>
        /// Overriden to check if an ECClass is related to this one.
        /// </summary>
        /// <param name="ecClass">The class that may or may not be related to this.</param>
        /// <returns>true if the class is literally this one or a base property of the class.  false otherwise.</returns>
        public override bool Is (IECClass ecClass)
            {
            if (null == ecClass)
                {
                return false;
                }

            // Reference identity is checked first, so a class always Is itself without touching
            // the cache.
            return this == ecClass || IsBaseClass (ecClass);
            }
        }
    }
