/*
 * Checks a monitored distance against a minimum, a maximum or both, and reports a violation
 * according to the rule's monitor state. EvaluateMonitor reads the three distance entries stored
 * by tag and compares the absolute distance with the bound or bounds chosen by the monitor type.
 * It then raises an error, writes a geometric warning status, or clears existing statuses.
 * Warnings are placed at a point found by scanning the associator rules that reference the
 * monitored distance entry. The ValueOutOfRange tag links the status created here, the status
 * relabelled by the Message setter, the statuses removed on clearing, and TargetEntityTag.
 */
using System;
using System.Collections.Generic;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.Exceptions;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel
{
    public class DistanceMonitorRule : MonitorRuleBase
    {
        /// <summary>
        /// Tags for status entities the rule owns; DeleteErrorInformation removes one status per
        /// member, so a member added here is cleared without further changes.
        /// </summary>
        public enum EntityTag
        {
            ValueOutOfRange
        }

        /// <summary>
        /// Selects which bounds EvaluateMonitor checks; a value outside these three skips the
        /// comparison entirely.
        /// </summary>
        public enum MonitorType
        {
            MinMaxDistance = 1,
            MinDistance = 2,
            MaxDistance = 3
        }

        /// <summary>
        /// Keys under which entries are stored with AddEntry and read back with GetEntry; this
        /// class uses only DistanceEntry, MinDistance and MaxDistance.
        /// </summary>
        public enum EntryTag
        {
            MonitorType,
            DistanceEntry,
            MinDistance,
            MaxDistance,
            MoniorState
        }

        /// <summary>
        /// Key into FormattingProvidersManager for the formatter that renders the violated bound
        /// inside error messages.
        /// </summary>
        private const string DistanceFormatterGuid = "{FBC1D0E6-22FA-4219-B464-4A605CBABD3C}";

        /// <summary>
        /// Defaults to checking both bounds; the model constructor replaces this object with the
        /// caller's.
        /// </summary>
        OptionEntry<MonitorType> m_monitorType = new OptionEntry<MonitorType>(MonitorType.MinMaxDistance);

        /// <summary>
        /// Builds a rule with no entries and the default monitor type, so entries must be added
        /// before evaluation reads them.
        /// </summary>
        protected DistanceMonitorRule()
        {
        }

        /// <summary>
        /// Internal factory that exposes the protected parameterless constructor.
        /// </summary>
        internal static DistanceMonitorRule Create()
        {
            return new DistanceMonitorRule();
        }
        
        /// <summary>
        /// The monitored distance is always registered, but each bound only when non-null.
        /// MinMaxDistance reads both bounds, and MinDistance or MaxDistance reads one, so every
        /// bound the chosen type reads must be supplied. The type object is kept as given rather
        /// than stored as an entry.
        /// </summary>
        internal DistanceMonitorRule(CivilModel civilModel, OptionEntry<MonitorType> type, DistanceEntry distanceEntry, DistanceEntry minDistance, DistanceEntry maxDistance)
            : base(civilModel)
        {
            AddEntry((uint)EntryTag.DistanceEntry, distanceEntry);
            if (minDistance != null)
            {
                AddEntry((uint)EntryTag.MinDistance, minDistance);
            }
            if (maxDistance != null)
            {
                AddEntry((uint)EntryTag.MaxDistance, maxDistance);
            }
            m_monitorType = type;
        }

        protected override void EvaluateMonitor(IObjectTracker objectSpace)
        {
            DistanceEntry distanceEntry = GetEntry((uint)EntryTag.DistanceEntry) as DistanceEntry;
            DistanceEntry minDistance = GetEntry((uint)EntryTag.MinDistance) as DistanceEntry;
            DistanceEntry maxDistance = GetEntry((uint)EntryTag.MaxDistance) as DistanceEntry;

            RuleEvaluationReport report = new RuleEvaluationReport(RuleProcessingStatus.Success);
            string errMessage = Message;

            // Active and InActive clear previous statuses first; Passive keeps them so that
            // CreateErrorInformation can update an existing warning in place.
            if (State.Value != MonitorState.Passive)
            {
                DeleteErrorInformation(objectSpace);
            }

            // An InActive monitor stops here, so its only effect is clearing its statuses.
            if (State.Value != MonitorState.InActive)
            {
                if (m_monitorType.Value == MonitorType.MinMaxDistance)
                {
                    // The sign of the distance is ignored while the bounds are used as stored. For
                    // a distance of -3 with minimum 5, the absolute value 3 is below 5, so the
                    // minimum is reported. A distance equal to a bound passes because both tests
                    // are strict.
                    if (System.Math.Abs(distanceEntry.Value) < minDistance.Value)
                    {
                        // The violated bound, formatted in the monitored entry's format, is
                        // appended in parentheses after the base message.
                        string distanceString = FormattingProvidersManager.Instance[DistanceFormatterGuid].FormatValue(minDistance.Value, distanceEntry.Format);
                        errMessage = errMessage + " - (" + distanceString + ")";
                        CreateErrorInformation(objectSpace, errMessage);
                    }
                    else if (System.Math.Abs(distanceEntry.Value) > maxDistance.Value)
                    {
                        string distanceString = FormattingProvidersManager.Instance[DistanceFormatterGuid].FormatValue(maxDistance.Value, distanceEntry.Format);
                        errMessage = errMessage + " - (" + distanceString + ")";
                        CreateErrorInformation(objectSpace, errMessage);
                    }
                    else
                    {
                        // In range: remove any warning left from an earlier Passive evaluation.
                        DeleteErrorInformation(objectSpace);
                    }
                }
                else if (m_monitorType.Value == MonitorType.MinDistance)
                {
                    if (System.Math.Abs(distanceEntry.Value) < minDistance.Value)
                    {
                        string distanceString = FormattingProvidersManager.Instance[DistanceFormatterGuid].FormatValue(minDistance.Value, distanceEntry.Format);
                        errMessage = errMessage + " - (" + distanceString + ")";
                        CreateErrorInformation(objectSpace, errMessage);
                    }
                    else
                    {
                        DeleteErrorInformation(objectSpace);
                    }
                }
                else if (m_monitorType.Value == MonitorType.MaxDistance)
                {
                    if (System.Math.Abs(distanceEntry.Value) > maxDistance.Value)
                    {
                        string distanceString = FormattingProvidersManager.Instance[DistanceFormatterGuid].FormatValue(maxDistance.Value, distanceEntry.Format);
                        errMessage = errMessage + " - (" + distanceString + ")";
                        CreateErrorInformation(objectSpace, errMessage);
                    }
                    else
                    {
                        DeleteErrorInformation(objectSpace);
                    }
                }
            }
        }

        public OptionEntry<MonitorType> Type
        {
            get { return m_monitorType; }
        }

        public DistanceEntry MinDistance
        {
            get { return GetEntry((uint)EntryTag.MinDistance) as DistanceEntry; }
        }

        public DistanceEntry MaxDistance
        {
            get { return GetEntry((uint)EntryTag.MaxDistance) as DistanceEntry; }
        }

        public DistanceEntry MonitoredDistanceEntry
        {
            get { return GetEntry((uint)EntryTag.DistanceEntry) as DistanceEntry; }
        }

        /// <summary>
        /// Setting the text also updates the description of an existing ValueOutOfRange status, so
        /// a shown warning follows the new message until the next evaluation rewrites it with the
        /// bound appended.
        /// </summary>
        public override string Message
        {
            get { return base.Message; }
            set
            {
                ObjectStatus errorObjectStatus = GetTargetEntity<ObjectStatus>((uint)EntityTag.ValueOutOfRange);
                if (errorObjectStatus != null) errorObjectStatus.Description = value;

                base.Message = value;
            }
        }

        /// <summary>
        /// In the Active state the message goes to the notification output, and the exception
        /// returned by ThrowingPolicy.Apply is thrown, ending the evaluation. In the Passive state
        /// a warning status is created the first time; later calls move and relabel the existing
        /// one, and the change is persisted either way. Any other state does nothing.
        /// </summary>
        private void CreateErrorInformation(IObjectTracker objectSpace, string _errorMessage)
        {
            if (State.Value == MonitorState.Active)
            {
                NotificationManager.OutputErrorMessage(_errorMessage);
                throw ThrowingPolicy.Apply(new Exception(_errorMessage));
            }
            else if (State.Value == MonitorState.Passive)
            {
                GeometricObjectStatus geometricObjectStatus = GetTargetEntity<GeometricObjectStatus>((uint)EntityTag.ValueOutOfRange);

                if (geometricObjectStatus == null)
                {
                    DPoint3d tempPoint = GetSprintLocation(objectSpace, MonitoredDistanceEntry);

                    AddGeometricObjectStatus("Distance Monitor", ObjectStatusCategory.ObjectStatusCategoryType.Warning, (uint)EntityTag.ValueOutOfRange, "Design warning", "Warning", _errorMessage, tempPoint, TargetGeometricEntity.GeometricSpace);
                    // A new status is persisted through the rule itself, an updated one through
                    // the status object.
                    objectSpace.PersistChanges(this);
                }
                else
                {
                    geometricObjectStatus.SpriteLocation = GetSprintLocation(objectSpace, MonitoredDistanceEntry);
                    geometricObjectStatus.Description = _errorMessage;
                    objectSpace.PersistChanges(geometricObjectStatus);
                }
            }
        }

        private void DeleteErrorInformation(IObjectTracker objectSpace)
        {
            // Enum.GetValues yields every EntityTag member, so each tag's status is removed in
            // turn.
            Array notificationTags = Enum.GetValues(typeof(EntityTag));
            for (int nIndex = 0; nIndex < notificationTags.Length; nIndex++)
            {
                RemoveObjectStatus((uint)(EntityTag)notificationTags.GetValue(nIndex));
            }
        }

        /// <summary>
        /// Lazily yields each rule referencing the entry that is of type TRule, skipping all
        /// others.
        /// </summary>
        private static IEnumerable<TRule> GetRules<TRule>(DistanceEntry entry) where TRule : class
        {
            foreach (IRule rule in entry.AllRuleReferences)
            {
                TRule result = rule as TRule;
                if (result != null)
                {
                    yield return result;
                }
            }
        }

        /// <summary>
        /// Returns a point from the first associator rule, in the order of the loops below, whose
        /// matching entry refers to the same object as the monitored distance. Each returned point
        /// is shifted one unit toward negative X. With no match, the default DPoint3d at the origin
        /// is returned.
        /// </summary>
        private static DPoint3d GetSprintLocation(IObjectTracker objectSpace, DistanceEntry distanceEntry)
        {
            foreach (LinEntityToLinEntityAssociatorRule linEntityAssoc in GetRules<LinEntityToLinEntityAssociatorRule>(distanceEntry))
            {
                // Linear-to-linear associators are searched first, and the maximum-distance entry
                // is tested before the minimum for each rule.
                if (linEntityAssoc.MaxDistance.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    DPoint3d output = linEntityAssoc.MaxDistanceRefPoint.Value;
                    output.X -= 1.0;
                    return output;
                }
                if (linEntityAssoc.MinDistance.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    DPoint3d output = linEntityAssoc.MinDistanceRefPoint.PointElement.Coordinates;
                    output.X -= 1.0;
                    return output;
                }
            }
            foreach (Pnt2dToLinElemAssociatorRule linPntAssoc in GetRules<Pnt2dToLinElemAssociatorRule>(distanceEntry))
            {
                if (linPntAssoc.Offset.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    // Point-based associators use their reference entity's coordinates, which
                    // assumes that entity is of the cast point type.
                    DPoint3d output = (linPntAssoc.ReferenceEntity as PointEntity2d).Coordinates;
                    output.X -= 1.0;
                    return output;
                }
            }
            foreach (Pnt2dToPnt2dAssociatorRule r in GetRules<Pnt2dToPnt2dAssociatorRule>(distanceEntry))
            {
                if (r.Distance.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    DPoint3d output = (r.ReferenceEntity as PointEntity2d).Coordinates;
                    output.X -= 1.0;
                    return output;
                }
            }
            foreach (Pnt3dToPnt3dAssociatorRule p3topnt in GetRules<Pnt3dToPnt3dAssociatorRule>(distanceEntry))
            {
                if (p3topnt.VerticalOffset.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    DPoint3d output = (p3topnt.ReferenceEntity as PointEntity3d).Coordinates;
                    output.X -= 1.0;
                    return output;
                }
            }
            foreach (Pnt3dToDTMEntityAssociatorRule rule in GetRules<Pnt3dToDTMEntityAssociatorRule>(distanceEntry))
            {
                if (rule.MinVerticalOffset.ReferencedObject == distanceEntry.ReferencedObject || rule.MinVerticalOffset.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    DPoint3d output = (rule.ReferenceEntity as PointEntity3d).Coordinates;
                    output.X -= 1.0;
                    return output;
                }
            }
            foreach (DTMEntityToDTMEntityAssociatorRule rule in GetRules<DTMEntityToDTMEntityAssociatorRule>(distanceEntry))
            {
                if (rule.MaxCutHeight.ReferencedObject == distanceEntry.ReferencedObject || rule.MaxFillHeight.ReferencedObject == distanceEntry.ReferencedObject)
                {
                    // Surface-to-surface rules use the high corner of the reference surface's 3D
                    // range.
                    DPoint3d output = (rule.ReferenceEntity as DTMEntity).DTM.Range3d.High;
                    output.X -= 1.0;
                    return output;
                }
            }

            return new DPoint3d();
        }
        /// <summary>
        /// Logs a missing monitored distance, which both EvaluateMonitor and the warning placement
        /// read.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
        {
            if (MonitoredDistanceEntry == null)
            {
                report.AddLog(true, this, " : Missing MonitoredDistanceEntry.");
            }
        }
        /// <summary>
        /// The same tag under which the warning status is created, looked up and removed.
        /// </summary>
        protected override uint TargetEntityTag
        {
            get
            {
                return (uint)EntityTag.ValueOutOfRange;
            }
        }
    }
}
