/*
 * Builds RepositoryConnection instances that are never reported as active, either from a CAD file
 * path and model name or from an ActiveModel. A private constructor sets the connection's
 * DataConnection properties, and the factory then opens it. The factories return null unless the
 * resulting DataConnection exposes an underlying connection.
 */
using Bentley.Collections;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    internal class WorkingRepositoryConnection : RepositoryConnection
    {
        bool m_isValid = true;
        private const string DgnRepositoryConnectionDisableAutomaticClose = "DgnRepositoryConnectionDisableAutomaticClose";
        private bool IsValid
        {
            get
            {
                return m_isValid;
            }
        }
        protected internal override bool IsActive
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// The location constructor always forces ReadOnly to true and marks the object invalid
        /// when the location is null or empty.
        /// </summary>
        private WorkingRepositoryConnection(string location, IExtendedParameters extendedParameters, RuleProcessor processor) : base(processor)
        {
            if (null == extendedParameters)
                extendedParameters = ExtendedParameters.Create();
            extendedParameters.Add(DgnRepositoryConnectionDisableAutomaticClose, 1);

            m_isValid = !string.IsNullOrEmpty(location);
            DataConnection.SetConnectionProperty(ConnectionProperty.Location, location);
            DataConnection.SetConnectionProperty(ConnectionProperty.ReadOnly, true);
        }
        /// <summary>
        /// Joins the file path and model name with a double colon, so "a.dgn" and "Default" give
        /// the location "a.dgn::Default".
        /// </summary>
        private WorkingRepositoryConnection(string cadFilePath, string modelName, RuleProcessor processor) : this(cadFilePath + "::" + modelName, (IExtendedParameters)null, processor)
        {
        }
        /// <summary>
        /// Sets no Location, so this object is only usable through OpenActive, and m_isValid keeps
        /// its initial true.
        /// </summary>
        private WorkingRepositoryConnection(bool readOnly, RuleProcessor processor) : base(processor)
        {
            DataConnection.SetConnectionProperty(ConnectionProperty.ReadOnly, readOnly);
        }
        public static WorkingRepositoryConnection Create(string cadFilePath, string modelName, RuleProcessor processor)
        {
            WorkingRepositoryConnection workingRepositoryConnection = new WorkingRepositoryConnection(cadFilePath, modelName, processor);
            if (!workingRepositoryConnection.IsValid)
                return null;

            workingRepositoryConnection.Open();
            // Null is returned when opening left the DataConnection without an ECConnection.
            if (!workingRepositoryConnection.DataConnection.IsValid)
                return null;

            return workingRepositoryConnection;
        }
        public static WorkingRepositoryConnection Create(ActiveModel model)
        {
            // Defaults to a read-only connection with no rule processor.
            return Create(model, true, null);
        }
        public static WorkingRepositoryConnection Create(ActiveModel model, bool readOnly, RuleProcessor processor)
        {
            WorkingRepositoryConnection workingRepositoryConnection = new WorkingRepositoryConnection(readOnly, processor);
            if (!workingRepositoryConnection.IsValid)
                return null;

            workingRepositoryConnection.OpenActive(model);
            if (!workingRepositoryConnection.DataConnection.IsValid)
                return null;

            return workingRepositoryConnection;
        }
    }
}
