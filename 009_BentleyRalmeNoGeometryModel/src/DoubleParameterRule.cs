using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
    {
    #region DoubleParameterRule

    /// <summary>
    /// This class represents the root class for rules with <code>DoubleParameter</code> as the target.
    /// </summary>
    public abstract class DoubleParameterRule : GeometricEntityReferencingRule
        {
        /// <summary>
        /// The enumeration of target tag.
        /// </summary>
        private enum TargetTag
            {
            /// <summary>
            /// The one tag the target is stored under; it must match in all the members below.
            /// </summary>
            TargetParameter = 0,
            }

        /// <summary>
        /// Constructs the target parameter.
        /// </summary>
        /// <returns>A <code>DoubleParameter</code>.</returns>
        public abstract DoubleParameter ConstructTarget();

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DoubleParameterRule</code> class.
        /// </summary>
        internal DoubleParameterRule()
            : base()
            { }

        /// <summary>
        /// Initializes a new instance of <code>Bentley.RalmeNo.GeometryModel.DoubleParameterRule</code> class.
        /// </summary>
        /// <param name="targetDoubleParameter">The target <code>DoubleParameter</code>.</param>
        public DoubleParameterRule(DoubleParameter targetDoubleParameter)
            : base()
            { AddMandatoryTargetEntity((uint)TargetTag.TargetParameter, targetDoubleParameter); }

        /// <summary>
        /// Gets the target Double parameter.
        /// </summary>
        public DoubleParameter TargetDoubleParameter
            { get { return GetTargetEntity<DoubleParameter>((uint)TargetTag.TargetParameter); } }

        /// <summary>
        /// Sets the target double value to a new value.
        /// </summary>
        /// <param name="doubleValue">The new target double value.</param>
        public void SetTargetDoubleParameter(double doubleValue)
            {
            // The old target is removed first so only one target ever exists under the tag.
            RemoveTargetEntities((uint)TargetTag.TargetParameter);
            // A new parameter object replaces the old one, so anything still holding the old
            // object no longer sees the rule's value.
            AddMandatoryTargetEntity((uint)TargetTag.TargetParameter, new DoubleParameter(doubleValue));
            }

        /// <summary>
        /// Sets the double parameter.
        /// </summary>
        /// <param name="objectSpace">The IObjectTracker used to persist the changes.</param>
        /// <param name="doubleValue">The new double parameter value.</param>
        protected void SetDoubleParameter(IObjectTracker objectSpace, double doubleValue)
            {
            // Changes the existing target in place; it must not be null at this point.
            TargetDoubleParameter.Double = doubleValue;
            // Persists the change so the object tracker records the new value.
            objectSpace.PersistChanges(TargetDoubleParameter);
            }

        /// <summary>
        /// Определяет, имеет ли заданный элемент какие либо проблемы целостности в рамках данной модели.
        /// </summary>
        /// <param name="report">The integrity report containing where the object is used.</param>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {
            // This root check reports only the target; subclasses add their own checks.
            if (null == TargetDoubleParameter)
                report.AddLog(true, this, " : Missing TargetDoubleParameter.");
            }
        }
    #endregion
    }
