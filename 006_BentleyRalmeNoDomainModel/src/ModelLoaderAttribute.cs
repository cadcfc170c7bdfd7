using Bentley.RalmeNo.DomainModel;
using System;

namespace Bentley.RalmeNo.DomainModel
{
    /// <summary>
    /// The attribute to define the ModelLoader class
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class ModelLoaderAttribute : CivilPlugInAttribute
    {
    }

    /// <summary>
    /// Using multiple types to identify the models being extended
    /// </summary>
    public abstract class MultipleDependentLoaderAttribute : CivilPlugInAttribute
    {
        private Type[] m_modelNames;

        /// <summary>
        ///     Gets or sets the types of the DomainModelLoader(s) that this ECBinderLoader is dependent on 
        /// </summary>
        public Type[] ModelNames
        {
            get
            {
                return m_modelNames;
            }

            set
            {
                // A null array throws NullReferenceException here. An empty array passes and is
                // stored.
                foreach (var type in value)
                    if ((type != typeof(DomainModelLoader)) && !(type.IsSubclassOf(typeof(DomainModelLoader))))
                        throw new Exception("ModelExtensionLoaderAttribute references a type that is not a DomainModelLoader");

                m_modelNames = value;
            }
        }
    }

    /// <summary>
    /// The attribute to define a dependent model extension for the ModelLoader class
    /// </summary>
    public abstract class DependentLoaderAttribute : CivilPlugInAttribute
    {
        private Type m_modelName;

        /// <summary>
        ///     Gets or sets the type of the DomainModelLoader that this extension is referencing.
        /// </summary>
        public Type ModelName
        {
            get
            {
                return m_modelName;
            }

            set
            {
                // Only strict subclasses pass, so the DomainModelLoader base type cannot be named
                // here.
                if (!value.IsSubclassOf(typeof(DomainModelLoader)))
                    throw new Exception("ModelExtensionLoaderAttribute references a type that is not a DomainModelLoader");

                m_modelName = value;
            }
        }
    }

    /// <summary>
    /// The attribute to define a model extension for the ModelLoader class
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class ModelExtensionLoaderAttribute : DependentLoaderAttribute
    {
    }

    /// <summary>
    /// Defines the ECBinder for the models
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class ModelPersistenceECBinderLoaderAttribute : MultipleDependentLoaderAttribute
    {
    }

    /// <summary>
    /// Defines the Presentation extension for the models
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    public class ModelPresentationLoaderAttribute : DependentLoaderAttribute
    {
    }
}
