using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.DgnPlatformNET.Elements;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System;
using Bentley.EC.Persistence.Query;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Provides the base implementation for all presentation instances.
    /// </summary>
    public abstract class PresentationLightweightInstanceBase : LightweightInstance, IDgnECInstance
    {
        private SelectCriteria m_selectCriteria;
        private IECRelationshipInstanceCollection m_col;
        private bool m_noRelatedInstance;

        /// <summary>
        /// Triggered when the Select Clause is changed on this instance
        /// </summary>
        public event EventHandler OnSelectClauseChange;

        /// <summary>
        /// ctor defers to base class
        /// </summary>
        public PresentationLightweightInstanceBase(LightweightClass lwClass, object instanceData)
            : base(lwClass, instanceData)
        {
        }

        /// <summary>
        /// Get and set a SelectCriteria instance to use when reading or writing properties
        /// </summary>
        public virtual SelectCriteria SelectClause
        {
            get
            {
                return m_selectCriteria;
            }

            set
            {
                m_selectCriteria = value;

                // Raised on every assignment, including when the same criteria or null is set
                // again.
                if (this.OnSelectClauseChange != null)
                {
                    this.OnSelectClauseChange(this, new EventArgs());
                }
            }
        }


        /// <summary>
        /// Overrides the base implementation to provide a custom implementation for calculated relationships.
        /// </summary>
        public override IECRelationshipInstanceCollection GetRelationshipInstances()
        {
            if (m_col == null)
            {
                // Built once and cached, so the no-related-instance flag is read only at this
                // first call; calling SetAsNoRelatedInstances afterwards does not change the
                // collection already returned.
                m_col = new PresentationECRelationshipCollection(this, m_noRelatedInstance);
            }

            return m_col;
        }

        /// <summary>
        /// Allows the instance to always return an empty related instance collection
        /// </summary>
        internal void SetAsNoRelatedInstances()
        {
            // Has effect only before the first GetRelationshipInstances call, because that call
            // caches the collection built from this flag.
            m_noRelatedInstance = true;
        }

        /// <summary>
        /// Sets the Element of the instance. You should always set the element before you make changes to instance and schedule/write the changes.
        /// </summary>
        /// <param name="element"></param>
        public abstract void SetElement(Element element);

        /// <summary>
        /// The Id for the Instance needs to be set/refreshed by any call of SetElement
        /// </summary>
        protected abstract void InitializeInstanceId();

        /// <summary>
        /// Internal implementation
        /// </summary>
        internal void InititializeInstanceIdInternal()
        {
            // Gives code elsewhere in the assembly a way to refresh the Id through the protected
            // abstract method.
            this.InitializeInstanceId();
        }

        /// <summary>
        /// Schedule changes to an element using this instance.
        /// </summary>
        public abstract StatusInt ScheduleChanges(Element elementToModify);

        /// <summary>
        /// Schedule the delete of an element.
        /// </summary>
        public abstract DeleteDgnECInstanceStatus ScheduleDelete(DgnPlatformNET.Elements.Element elementToModify);


        /// <summary>
        /// Writes all scheduled changes on this instance to active selection set
        /// </summary>
        /// <returns>StatusInt.Error for error, otherwise StatusInt.Success</returns>
        public abstract StatusInt WriteChanges();

        /// <summary>
        /// Deletes the instance from the active selection set
        /// </summary>
        /// <remarks>returns StatusInt.Error for error, otherwise StatusInt.Success</remarks>
        public abstract DeleteDgnECInstanceStatus Delete();

        /// <summary>
        /// Gets the element of a instance.
        /// </summary>
        public abstract DgnPlatformNET.Elements.Element Element { get; }

        /// <summary>
        /// Does the ElementID have a non-zero pathID.
        /// </summary>
        public abstract bool HasPathBasedId { get; }



        /// <summary>
        /// The element ID of a persisted, geometric instance
        /// </summary>
        public abstract uint LocalId { get; }
        /// <summary>
        /// Gets the DgnModelRef that defines this instance's Element
        /// </summary>
        public abstract DgnModelRef ModelRef { get; }
        /// <summary>
        /// Gets the DgnModel that defines this instance's Element
        /// </summary>
        public abstract DgnModel Model { get; }

        /// <summary>
        /// Gets the DgnFile that defines this instance's Element
        /// </summary>
        public abstract DgnFile File { get; }

        /// <summary>
        /// Gets the IDs of SchemaProviders associated with this instance. 0 is always returned if no provider was explicitly set.
        /// Relationship Instances use this property to identify which element should be used to get a relateded InstanceProvider.
        /// </summary>
        public abstract ushort ProviderId { get; }

        /// <summary>
        /// Gets a flag indicating whether or not this instance's ElementID was over-ridden
        /// </summary>
        public abstract bool InstanceIdOverridden { get; }
    }

    /// <summary>
    /// Holds an object paired with the key object that stands in for it; both are set only once, in
    /// the constructor.
    /// </summary>
    public class PresentedObjectSubsitute
    {
        public PresentedObjectSubsitute(object obj,object objectKeyObject)
        {
            EffectiveObject = obj;
            ObjectKeyObject = objectKeyObject;
        }

        public object EffectiveObject { get; private set; }
        public object ObjectKeyObject { get; private set; }
    }

    /// <summary>
    /// Lightweight class implementation specialized for analytical DgnECInstance MicroStation plug-in framework integration.
    /// </summary>
    public class PresentationLightweightClass : LightweightClass
    {
        private static IECSchema s_ecDgnSchema;
        private static IECClass s_sDgnClass;


        /// <summary>
        /// Read on every use, so the base class comes from ObjectHandlerManager at the time each
        /// class is constructed.
        /// </summary>
        private static LightweightClass BasePresentationClass
        {
            get
            {
                return ObjectHandlerManager.BasePresentationClass;
            }

        }

        /// <summary>
        /// Applies the DoesNotSupportPropertyDependency CA to the LightweightClass, if it is defined
        /// in the DgnCustomAttributes schema.
        /// </summary>
        /// <param name="applyToClass"></param>
        private static void SetDoesNotSupportPropertyDependency(PresentationLightweightClass applyToClass)
        {
            // The schema lookup runs once per process when it succeeds; if the schema or class is
            // not found, the lookup is repeated on every later construction.
            if (s_sDgnClass == null)
            {
                // Looks for DgnCustomAttributes 1.0 or a later compatible version, searching only
                // the Dgn schema folder given by LocateContext.
                s_ecDgnSchema = Bentley.ECObjects.ECObjects.LocateSchema("DgnCustomAttributes", 1, 0, SchemaMatchType.LatestCompatible, null, new LocateContext());

                if (s_ecDgnSchema != null)
                {
                    s_sDgnClass = s_ecDgnSchema.GetClass("DoesNotSupportPropertyDependency");
                }
            }

            // When the custom attribute class cannot be located, the class is left without the
            // attribute and no error is raised.
            if (s_sDgnClass != null)
            {
                // Each presentation class gets its own new attribute instance built from the
                // shared class definition.
                applyToClass.SetCustomAttribute(s_sDgnClass.CreateInstance());
            }
        }

        private class LocateContext : SchemaLocaterContext
        {
            /// <summary>
            /// The search path is relative to this assembly's folder, one level up, so moving the
            /// assembly changes where the Dgn schemas are found.
            /// </summary>
            private Bentley.ECObjects.Schema.SearchPathSchemaFileLocater m_fileLocator = new Bentley.ECObjects.Schema.SearchPathSchemaFileLocater(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(typeof(LocateContext).Assembly.Location), @"..\ECSchemas\Dgn"), false);

            public override IECSchema LocateSchema(string schemaName, int versionMajor, int versionMinor, SchemaMatchType matchType)
            {
                // The matchType from the caller is passed through unchanged, so the
                // LatestCompatible rule from the lookup above still applies here.
                return m_fileLocator.LocateSchema(schemaName, versionMajor, versionMinor, matchType, null, null);
            }
        }
        /// <summary>
        /// ctor for create class by derived presentation class
        /// </summary>
        /// <param name="classname"></param>
        public PresentationLightweightClass(string classname)
            : base(classname + "_Presentation", BasePresentationClass)
        {
            SetDoesNotSupportPropertyDependency(this);
        }

        /// <summary>
        /// ctor for create class by derived presentation class
        /// </summary>
        /// <param name="classname"></param>
        public PresentationLightweightClass(string classname, IECClass baseClass)
            : base(classname + "_Presentation", baseClass)
        {
            // A model class may not serve as the base of a presentation class; this check runs
            // after the base constructor, so the object is already built when it throws.
            if (baseClass is ModelLightweightClass)
            {
                throw new Exception("bad base class");
            }

            SetDoesNotSupportPropertyDependency(this);
        }

        /// <summary>
        /// ctor for create class by derived presentation class
        /// </summary>
        /// <param name="classname"></param>
        public PresentationLightweightClass(string classname, bool isStruct)
            : base(classname + "_Presentation", BasePresentationClass, isStruct)
        {
            SetDoesNotSupportPropertyDependency(this);
        }

        /// <summary>
        /// ctor for create class by derived presentation class
        /// </summary>
        /// <param name="classname"></param>
        public PresentationLightweightClass(string classname, IECClass baseClass, bool isStruct)
            : base(classname + "_Presentation", baseClass, isStruct)
        {
            // Same rule as the two-argument constructor: a model class is rejected as base, and
            // the custom attribute is never applied to it.
            if (baseClass is ModelLightweightClass)
            {
                throw new Exception("bad base class");
            }

            SetDoesNotSupportPropertyDependency(this);
        }

        /// <summary>
        /// Creates an in-memory instance of this class.
        /// </summary>
        /// <param name="instanceData">
        /// This object contains the necessary data for the object builder to hydrate this class instance with its state.
        /// Instances shareing state will reference the same object.
        /// </param>
        /// <returns>
        ///  An in-memory instance of this class.
        /// </returns>
        public override IECInstance CreateInstance(object instanceData)
        {
            // Lightweight instances keep their state in shared instance data, so an instance
            // cannot be built without it.
            if (instanceData == null)
            {
                throw new Bentley.ECObjects.ECObjectsException.UnsupportedOperation("NeedInstanceDataForLightweight");
            }

            // All instances come from the shared presentation factory, so the concrete instance
            // type is chosen there, not by this class.
            return ObjectHandlerManager.Instance.HandlerProvider.PresentationIECInstanceFactory.CreatePresentationInstance(this, instanceData);
        }

        /// <summary>
        /// Creates an in-memory instance of this class.
        /// </summary>
        /// <returns>
        ///  An in-memory instance of this class.
        /// </returns>
        public override IECInstance CreateInstance()
        {
            // Boxes the int 0 as instance data, so the null check in CreateInstance(object) passes
            // and the factory always receives a non-null value.
            return CreateInstance(0);
        }

        /// <summary>
        /// Goes through the same factory path as CreateInstance, with the same placeholder instance
        /// data.
        /// </summary>
        public override IECInstance ForceCreateInstance()
        {
            return CreateInstance();
        }
    }
}
