/*
 * Watches a slope entry and reports when its absolute value falls below a minimum or rises above a
 * maximum. EvaluateMonitor reads the monitored, minimum and maximum slope entries by tag and
 * checks the bounds chosen by the monitor type. For each bound it either raises or clears a
 * warning under that bound's own tag. How a warning is raised depends on the monitor state. In
 * Active state an error message is output. In Passive state a status marker is added, or moved,
 * beside the point found through the slope entry's associator rule. In InActive state nothing is
 * checked.
 */
using System;
using Bentley.RalmeNo.CadSystem.Notifications;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class SlopeMonitorRule : MonitorRuleBase
    {
        /// <summary>
        /// Defaults to checking both bounds; the internal constructor replaces it with the given
        /// option.
        /// </summary>
        private OptionEntry<MonitorType> m_monitorType = new OptionEntry<MonitorType>(MonitorType.MinMaxSlope);

        protected SlopeMonitorRule()
        {
        }

        /// <summary>
        /// Leaves all entries unset and the monitor type at its default.
        /// </summary>
        internal static SlopeMonitorRule Create()
        {
            return new SlopeMonitorRule();
        }

        internal SlopeMonitorRule(CivilModel civilModel, Entity referenceEntity, OptionEntry<MonitorType> type, SlopeEntry SlopeEntry,
            SlopeEntry minSlope,
            SlopeEntry maxSlope) : base(civilModel)
        {
            // The reference entity, minimum and maximum are each added only when non-null, while
            // the monitored slope is always added.
            if (referenceEntity != null)
                AddMandatoryTargetEntity(10u, referenceEntity);
            AddEntry((uint)EntryTag.SlopeEntry, SlopeEntry);
            if (minSlope != null)
                AddEntry((uint)EntryTag.MinSlope, minSlope);
            if (maxSlope != null)
                AddEntry((uint)EntryTag.MaxSlope, maxSlope);
            m_monitorType = type;
        }

        protected override void EvaluateMonitor(IObjectTracker objectSpace)
        {
            SlopeEntry referenceSlope = GetEntry((uint)EntryTag.SlopeEntry) as SlopeEntry;
            SlopeEntry minSlope = GetEntry((uint)EntryTag.MinSlope) as SlopeEntry;
            SlopeEntry maxSlope = GetEntry((uint)EntryTag.MaxSlope) as SlopeEntry;

            // The base message is extended with the formatted limit before each warning is raised.
            String message = Message;
                
            if (State.Value != MonitorState.InActive)
            {
                // MinMaxSlope enables both checks below; MinSlope or MaxSlope enables one each.
                if ((m_monitorType.Value == MonitorType.MinSlope) || (m_monitorType.Value == MonitorType.MinMaxSlope))
                {
                    // The comparison uses the absolute slope: with a minimum of 2, a slope of -1
                    // gives 1 < 2 and raises the too-small warning, just as +1 would.
                    if(Math.Abs(referenceSlope.Value) < minSlope.Value)
                    {
                        // The limit, not the measured slope, is formatted in the monitored entry's
                        // format by the provider registered under this key.
                        String slopeString = FormattingProvidersManager.Instance["{FBC1D0E6-22FA-4219-B464-4A605CBABD3C}"].FormatValue(minSlope.Value, referenceSlope.Format);
                        message += " - (" + slopeString + ")";
                        CreateErrorInformation(objectSpace, CivilModel, (uint)EntityTag.SlopeTooSmallWarning,message);
                    }
                    else
                    {
                        // Within range, the warning under this tag is removed, so a resolved
                        // condition stops being shown.
                        DeleteErrorInformation(objectSpace, (uint)EntityTag.SlopeTooSmallWarning);
                    }
                }

                if ((m_monitorType.Value == MonitorType.MaxSlope) || (m_monitorType.Value == MonitorType.MinMaxSlope))
                {
                    if(Math.Abs(referenceSlope.Value) > maxSlope.Value)
                    {
                        String slopeString = FormattingProvidersManager.Instance["{FBC1D0E6-22FA-4219-B464-4A605CBABD3C}"].FormatValue(maxSlope.Value, referenceSlope.Format);
                        // If both checks fail in one pass, this appends to the message already
                        // extended by the minimum check.
                        message += " - (" + slopeString + ")";
                        CreateErrorInformation(objectSpace, CivilModel, (uint)EntityTag.SlopeTooLargeWarning, message);
                    }
                    else
                    {
                        DeleteErrorInformation(objectSpace, (uint)EntityTag.SlopeTooLargeWarning);
                    }
                }
            }
        }

        private RuleEvaluationReport CreateErrorInformation(IObjectTracker objectSpace, CivilModel model, uint requiredEntityTag, string errorMessage)
        {
            // Starts as accepted; only the Active branch changes it to rejected.
            RuleEvaluationReport result = new RuleEvaluationReport(RuleProcessingStatus.Accepted);
            
            if (State.Value == MonitorState.Active)
            {
                NotificationManager.OutputErrorMessage(errorMessage);
                result.RuleProcessingStatus = RuleProcessingStatus.Rejected;
            }
            else if (State.Value == MonitorState.Passive)
            {
                GeometricObjectStatus currentStatus = null;
                // An existing status under this tag means a warning is already shown; it is then
                // only moved, so no duplicate is added.
                if (GetTargetEntity<ObjectStatus>(requiredEntityTag) != null)
                {
                    currentStatus = GetTargetEntity<GeometricObjectStatus>(requiredEntityTag);
                }

                if (currentStatus == null)
                {
                    // The marker goes beside the slope's point in the target entity's geometric
                    // space, and the change is persisted right after adding it.
                    DPoint3d sprintLocation = GetSprintLocation(objectSpace,MonitoredSlopeEntry);
                    AddGeometricObjectStatus("Slope Monitor", ObjectStatusCategory.ObjectStatusCategoryType.UnsatisfiedDesign,
                        requiredEntityTag, "Design warning","Warning", errorMessage, sprintLocation, TargetGeometricEntity.GeometricSpace);
                    objectSpace.PersistChanges(this);
                }
                else
                {
                    // Repeated evaluations keep the existing marker and only refresh its position.
                    currentStatus.SpriteLocation = GetSprintLocation(objectSpace, MonitoredSlopeEntry);
                }
            }

            return result;
        }

        private void DeleteErrorInformation(IObjectTracker objectSpace, uint requiredEntityTag)
        {
            base.RemoveObjectStatus(requiredEntityTag);
        }

        /// <summary>
        /// Searches the rules that reference the slope entry for an associator rule whose Offset
        /// points at the same object, and returns that rule's reference point raised by one unit in
        /// Y; when none matches, it returns the origin.
        /// </summary>
        static DPoint3d GetSprintLocation(IObjectTracker objectSpace, SlopeEntry SlopeEntry)
        {
            foreach (IRule containedRule in SlopeEntry.AllRuleReferences)
            {
                Pnt2dToLinElemAssociatorRule slopeConstraint = containedRule as Pnt2dToLinElemAssociatorRule;
                if (slopeConstraint != null)
                {
                    if (slopeConstraint.Offset.ReferencedObject == SlopeEntry.ReferencedObject)
                    {
                        DPoint3d spritePoint = (slopeConstraint.ReferenceEntity as PointEntity2d).Coordinates;
                        spritePoint.Y += 1.0;
                        return spritePoint;
                    }
                }
            }
            return new DPoint3d(0.0,0.0,0.0);
        }

        /// <summary>
        /// Values double as target tags for the two warning statuses.
        /// </summary>
        public enum EntityTag
        {
            SlopeTooSmallWarning,
            SlopeTooLargeWarning,
        }

        /// <summary>
        /// Specifies equivalent entries in value hierarchy.
        /// </summary>
        public enum EntryTag
        {
            MonitorType, 
            SlopeEntry,
            MinSlope,
            MaxSlope,
            MoniorState,
        }
        /// <summary>
        /// Enumerator for options
        /// </summary>
        public enum MonitorType
        {
            /// <summary>
            /// Starts at 1, so the enum's default value of zero is not a named type.
            /// </summary>
            MinMaxSlope = 1,
            MinSlope,
            MaxSlope,
        }
        /// <summary>
        /// Get the monitor type.
        /// </summary>
        public OptionEntry<MonitorType> Type
        {
            get
            {
                return m_monitorType; 
            }
        }

        /// <summary>
        /// Get the MinSlope.
        /// </summary>
        public SlopeEntry MinSlope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.MinSlope); 
            }
        }

        /// <summary>
        /// Get the maxSlope.
        /// </summary>
        public SlopeEntry MaxSlope
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.MaxSlope);
            }
        }

        /// <summary>
        /// Get the MonitoredSlopeEntry.
        /// </summary>
        public SlopeEntry MonitoredSlopeEntry
        {
            get
            {
                return (SlopeEntry)GetEntry((uint)EntryTag.SlopeEntry);
            }
        }
        /// <summary>
        /// Only the monitored slope is required; a missing minimum or maximum is not reported here.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (MonitoredSlopeEntry == null)
            {
                report.AddLog(true, this, " : Missing MonitoredSlopeEntry.");
            }
        }
        protected override uint TargetEntityTag
        {
            // Reports the too-small warning tag as this rule's target tag.
            get { return (uint)EntityTag.SlopeTooSmallWarning; }
        }
    }
}
