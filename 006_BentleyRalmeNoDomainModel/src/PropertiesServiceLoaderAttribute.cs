using Bentley.RalmeNo.Objects;
using System;

namespace Bentley.RalmeNo.DomainModel
{
    /// <summary>
    /// The attribute to define the PropertiesServiceLoader class
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class PropertiesServiceLoaderAttribute : CivilPlugInAttribute
    {
    }

    /// <summary>
    /// The attribute to define a extension for the PropertiesServiceLoader class
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class PropertiesServiceExtensionLoaderAttribute : CivilPlugInAttribute
    {
        private Type m_modelName;

        /// <summary>
        ///     Tells what PropertiesServiceLoader this extension applies to via the type of the PropertiesServiceLoader
        /// </summary>
        public Type ModelName
        {
            get
            {
                return m_modelName;
            }

            set
            {
                // Only strict subclasses pass, so the abstract PropertiesServiceDomainLoader
                // itself is rejected. A null value throws NullReferenceException before this check
                // can report anything.
                if (!value.IsSubclassOf(typeof(PropertiesServiceDomainLoader)))
                {
                    // The message names a different attribute and base type than the ones checked
                    // here, so search on the thrown text with care.
                    throw new Exception("PropertiesServiceDependentLoaderAttribute references a type that is not a DomainServiceLoader");
                }

                m_modelName = value;
            }
        }
    }
}
