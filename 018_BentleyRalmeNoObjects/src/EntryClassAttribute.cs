using System;
using System.Collections.Generic;
using System.ComponentModel;

using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// The entry class attribute.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true, AllowMultiple = false)]
    public sealed class EntryClassAttribute : Attribute
        {
        /// <summary>
        /// Constructor.
        /// </summary>
        public EntryClassAttribute (IECClass ecClass)
            {
            // Because the constructor rejects null, Class is never null on a constructed
            // attribute.
            if (ecClass == null)
                throw new ArgumentNullException("ecClass");

            m_ecClass = ecClass;
            }

        /// <summary>
        /// Entry class.
        /// </summary>
        public IECClass Class
            {
            get
                {
                return m_ecClass;
                }
            }

        /// <summary>
        /// Obtain the existing Entry class attribute for a given type. 
        /// Note that this is done explicitly with the <see cref="TypeDescriptor.GetAttributes(Type)"/> method rather than using the
        /// built-in Reflection operations of the <see cref="Attribute.GetCustomAttributes(System.Reflection.MemberInfo)"/> method to avoid accidentally
        /// finding and returning a different attribute annotated within a derived class.
        /// </summary>
        /// <param name="theType">The type.</param>
        /// <returns>Entry class attribute for a given type.</returns>
        private static EntryClassAttribute GetEntryClassAttribute (Type theType)
            {
            // The first EntryClassAttribute that TypeDescriptor reports is returned. AllowMultiple
            // = false allows at most one per class.
            AttributeCollection attributes = TypeDescriptor.GetAttributes(theType);

            if (null != attributes)
                {
                foreach (Attribute attribute in attributes)
                    {
                    EntryClassAttribute entryClassAttribute = attribute as EntryClassAttribute;
                    if (null != entryClassAttribute)
                        {
                        return entryClassAttribute;
                        }
                    }
                }

            // Returns null when the type carries no EntryClassAttribute.
            return null;
            }

        /// <summary>
        /// Get entry class.
        /// </summary>
        /// <returns>Entry class</returns>
        public static IECClass GetClass (Type theType)
            {
            // The cache is created on first use and keyed by the exact Type. Once a type is
            // resolved its class is served from the cache and never looked up again.
            if (s_classes == null)
                {
                s_classes = new Dictionary<Type, IECClass>();
                }

            if (s_classes.ContainsKey(theType))
                {
                return s_classes[theType];
                }
            else
                {
                EntryClassAttribute ecClassAttribute = GetEntryClassAttribute(theType);

                s_classes.Add(theType, ecClassAttribute.Class);

                return ecClassAttribute.Class;
                }
            }

        private IECClass m_ecClass;
        private static IDictionary <Type, IECClass> s_classes;
        }
    }
