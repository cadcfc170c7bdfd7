/*
 * Abstract base for a repository data connection that internal callers open either by a stored
 * location or from an ActiveModel, with subclasses supplying the actual open, the brokers, the
 * schema checks and the underlying RepositoryConnection. Settings live in a per-instance map of
 * ConnectionProperty values, read with built-in defaults. The opening and closing paths run
 * virtual start and end hooks around the subclass work. Both data brokers are created lazily and
 * reused, and the connection counts as valid once the subclass exposes a non-null ECConnection.
 */
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;
using Bentley.Exceptions;
using System;
using System.Collections.Generic;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    public abstract class DataConnection
    {
        public const string NoECPersistentDataKey = "ECInstance.NoECPersistentDataKey";
        public const string TimeStampKey = "ECInstance.TimeStamp";
        public const string ModelTagKey = "ECInstance.ModelTag";
        ObjectSpaceDataBroker m_objectSpaceDataBroker;
        ECSchemaDataBroker m_ecSchemaDataBroker;
        /// <summary>
        /// Created by the subclass factory on first access and cached, so every later read returns
        /// the same broker.
        /// </summary>
        protected internal ObjectSpaceDataBroker ObjectSpaceDataBroker
        {
            get
            {
                if (null == m_objectSpaceDataBroker)
                    m_objectSpaceDataBroker = NewObjectSpaceDataBroker();
                return m_objectSpaceDataBroker;
            }
        }
        internal ECSchemaDataBroker ECSchemaDataBroker
        {
            get
            {
                if (null == m_ecSchemaDataBroker)
                    m_ecSchemaDataBroker = NewECSchemaDataBroker();
                return m_ecSchemaDataBroker;
            }
        }
        /// <summary>
        /// Returns the stored value when the property was set. Otherwise UseActiveConnection and
        /// ReadOnly fall back to false and any other property to null, so boolean reads work
        /// without a prior set.
        /// </summary>
        private object GetConnectionProperty(ConnectionProperty connectionProperty)
        {
            object value;
            if (!m_connectionPropertyMap.TryGetValue(connectionProperty, out value))
            {
                switch (connectionProperty)
                {
                    case ConnectionProperty.UseActiveConnection:
                        return false;
                    case ConnectionProperty.ReadOnly:
                        return false;
                }
                return null;
            }
            return value;
        }
        protected internal bool IsReadOnly
        {
            get
            {
                // Casts the stored object to bool, so ReadOnly must only ever be set with a bool
                // value.
                return (bool)GetConnectionProperty(ConnectionProperty.ReadOnly);
            }
        }
        /// <summary>
        /// Overwrites any earlier value for the same property.
        /// </summary>
        internal void SetConnectionProperty(ConnectionProperty connectionProperty, object value)
        {
            m_connectionPropertyMap[connectionProperty] = value;
        }
        protected virtual void OnOpeningStart() { }
        protected virtual void OnOpeningEnd() { }
        protected virtual void OnClosingStart() { }
        protected virtual void OnClosingEnd() { }
        internal void OpenInternal(bool makeActive)
        {
            OnOpeningStart();

            // A non-empty Location is required. Without it, the exception from
            // ThrowingPolicy.Apply is thrown after OnOpeningStart has already run, and
            // OnOpeningEnd is skipped.
            string location = GetConnectionProperty(ConnectionProperty.Location) as string;
            if (!string.IsNullOrEmpty(location))
            {
                OpenByLocation(location, makeActive);
            }
            else
            {
                throw ThrowingPolicy.Apply(new ApplicationException());
            }
            OnOpeningEnd();
        }
        internal void OpenActiveInternal(ActiveModel model)
        {
            OnOpeningStart();
            // With no stored value this reads the default false, so the model-reference path is
            // taken unless UseActiveConnection was set to true.
            object ptr = GetConnectionProperty(ConnectionProperty.UseActiveConnection);
            if (ptr != null && (bool)ptr)
            {
                OpenUsingActive(model);
            }
            else
            {
                OpenUsingModelRef(model);
            }
            OnOpeningEnd();
        }
        /// <summary>
        /// Closing only runs the two hooks; any release of resources is left to subclass overrides.
        /// </summary>
        internal void CloseInternal()
        {
            OnClosingStart();
            OnClosingEnd();
        }
        internal void SuspendDependencyProcessingInternal()
        {
            SuspendDependencyProcessing();
        }
        internal void ResumeDependencyProcessingInternal()
        {
            ResumeDependencyProcessing();
        }
        internal Bentley.ECSystem.Repository.RepositoryConnection ECConnectionInternal
        {
            get
            {
                return ECConnection;
            }
        }
        public bool IsValid
        {
            get
            {
                return null != ECConnection;
            }
        }
        public T GetAs<T>() where T : DataConnection
        {
            return _GetAs<T>();
        }
        public bool SupportsSchema(IECInstance instance, IECSchema schema)
        {
            // A model lightweight schema is matched by the name of its heavyweight schema for
            // explicit classes; any other schema is matched by its own Name.
            ModelLightweightSchema mlSchema = schema as ModelLightweightSchema;
            return null != mlSchema ? _SupportsSchema(instance, mlSchema.HeavyweightSchemaForExplicitClasses.SchemaName) : _SupportsSchema(instance, schema.Name);
        }
        protected abstract bool _SupportsSchema(IECInstance instance, string schemaName);
        protected abstract ObjectSpaceDataBroker NewObjectSpaceDataBroker();
        protected abstract ECSchemaDataBroker NewECSchemaDataBroker();
        protected abstract void OpenByLocation(string location, bool makeActive);
        protected abstract void OpenUsingActive(ActiveModel model);
        protected abstract void OpenUsingModelRef(ActiveModel model);
        protected abstract void SuspendDependencyProcessing();
        protected abstract void ResumeDependencyProcessing();
        protected abstract T _GetAs<T>() where T : DataConnection;
        protected abstract Bentley.ECSystem.Repository.RepositoryConnection ECConnection { get; }
        public abstract ActiveModel Model { get; }
        /// <summary>
        /// Initialised with the instance, so property reads and writes work from construction
        /// onward, before any open.
        /// </summary>
        private Dictionary<ConnectionProperty, object> m_connectionPropertyMap = new Dictionary<ConnectionProperty, object>();
    }
}
